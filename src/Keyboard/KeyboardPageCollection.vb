' Stores the KeyPad pages of a keyboard, rejects any other value, and funnels each page's refresh,
' key-refresh and resize events into the collection's own events. A current index picks the single
' page that is painted and that receives key presses and releases. AddPage and InsertPage hook a
' page's events and set its Skin to the owner, while RemovePage and Dispose unhook them.
' KeyFlagTable, also declared here, fills a shared table from the members of its KeyFlags
' enumeration when the type is first used.
Namespace Keyboard

	Public Class KeyboardPageCollection
		Inherits CollectionBase

#Region "Members and events"
		Friend _owner As IRefreshable

		Friend Event KeyRefreshRequired As ProgressHandler

		Protected Overridable Sub OnRefreshKeyRequired(ByVal e As KeyItemEventArgs)
			RaiseEvent KeyRefreshRequired(Me, e)
		End Sub

		Friend Event RefreshRequired As EventHandler

		Protected Overridable Sub OnRefreshRequired()
			RaiseEvent RefreshRequired(Me, System.EventArgs.Empty)
		End Sub

		Friend Event ResizeRequired As EventHandler

		Protected Overridable Sub OnResizeRequired()
			RaiseEvent ResizeRequired(Me, System.EventArgs.Empty)
		End Sub
#End Region


		Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
			' CollectionBase calls this before every insert made through List, including Add.
			' Nothing fails the type test and is rejected as well.
			If Not GetType(KeyPad).IsInstanceOfType(value) Then
				Throw New System.ArgumentException("Value must be of type TabItem!")
			End If

			MyBase.OnInsert(index, value)
		End Sub

		Protected Overrides Sub OnValidate(ByVal value As Object)
			' Covers the other list operations that validate their value, such as replacing an
			' item by index.
			If Not GetType(KeyPad).IsInstanceOfType(value) Then
				Throw New System.ArgumentException("Value must be of type TabItem!")
			End If

			MyBase.OnValidate(value)
		End Sub


		Default Public Property Item(ByVal index As Integer) As KeyPad
			Get
				' An out-of-range index throws ArgumentOutOfRangeException in both get and set,
				' for example index 3 in a three-page collection.
				If index >= 0 AndAlso index < List.Count Then
					Return CType(List(index), KeyPad)
				Else
					Throw New System.ArgumentOutOfRangeException()
				End If
			End Get
			Set(ByVal value As KeyPad)
				If index >= 0 AndAlso index < List.Count Then
					List(index) = value
				Else
					Throw New System.ArgumentOutOfRangeException()
				End If
			End Set
		End Property


		''' <summary>
		''' Defaults to 0 and is never range-checked when set. DrawCurrentPage tolerates an
		''' out-of-range value, but the press and release methods do not.
		''' </summary>
		Private currentIndex As Integer

		Friend Function GetCurrentIndex() As Integer
			Return currentIndex
		End Function

		Friend Sub SetCurrentIndex(ByVal value As Integer)
			currentIndex = value
		End Sub

		Friend Sub DrawCurrentPage(ByVal g As System.Drawing.Graphics, ByVal cliprect As System.Drawing.Rectangle)
			' An empty collection or a stale index draws nothing instead of throwing.
			If currentIndex < 0 OrElse currentIndex >= List.Count Then
				Return
			End If
			Dim page As KeyPad = TryCast(List(currentIndex), KeyPad)
			If page Is Nothing Then
				Return
			End If
			page.Paint(g, cliprect)
		End Sub

		Friend Function PressKeyAtCurrent(ByVal e As System.Windows.Forms.MouseEventArgs) As KeyButton
			' There is no range check here, so callers must keep currentIndex within 0 to Count -
			' 1.
			Dim page As KeyPad = TryCast(List(currentIndex), KeyPad)
			If page Is Nothing Then
				Return Nothing
			End If
			Return page.PressKeyAt(e)
		End Function

		Friend Function ReleaseKeyAtCurrent(ByVal e As System.Windows.Forms.MouseEventArgs) As KeyButton
			Dim page As KeyPad = TryCast(List(currentIndex), KeyPad)
			If page Is Nothing Then
				Return Nothing
			End If
			Return page.ReleaseKeyAt(e)
		End Function

		Private Sub RegisterPageEvents(ByVal page As KeyPad)
			AddHandler page.RefreshRequired, AddressOf Page_RefreshRequired
			AddHandler page.RefreshKeyRequired, AddressOf Page_RefreshKeyRequired
			AddHandler page.ResizeRequired, AddressOf Page_ResizeRequired
		End Sub

		Private Sub UnregisterPageEvents(ByVal page As KeyPad)
			RemoveHandler page.RefreshRequired, AddressOf Page_RefreshRequired
			RemoveHandler page.RefreshKeyRequired, AddressOf Page_RefreshKeyRequired
			RemoveHandler page.ResizeRequired, AddressOf Page_ResizeRequired
		End Sub

		Public Overridable Sub Dispose()
			' Each page's events are unhooked before the page is disposed, so nothing the page
			' raises while being torn down is forwarded. Clear then empties the list.
			For i As Integer = 0 To Count - 1
				Dim page As KeyPad = Me(i)
				If page IsNot Nothing Then
					UnregisterPageEvents(page)
					If page IsNot Nothing Then
						page.Dispose()
						page = Nothing
					End If
				End If
			Next
			Clear()
		End Sub

		Private Sub Page_ResizeRequired(ByVal sender As Object, ByVal e As System.EventArgs)
			OnResizeRequired()
		End Sub

		Private Sub Page_RefreshKeyRequired(ByVal sender As Object, ByVal e As KeyItemEventArgs)
			OnRefreshKeyRequired(e)
		End Sub

		Private Sub Page_RefreshRequired(ByVal sender As Object, ByVal e As System.EventArgs)
			OnRefreshRequired()
		End Sub

		Public Sub AddPage(ByVal page As KeyPad)
			RegisterPageEvents(page)
			If _owner IsNot Nothing Then
				' The owner is copied at add time, so pages added before _owner is set keep their
				' existing Skin.
				page.Skin = _owner
			End If

			MyBase.List.Add(page)
		End Sub

		Public Function GetPage(ByVal index As Integer) As KeyPad
			Return Me(index)
		End Function

		Public Function IndexOfPage(ByVal page As KeyPad) As Integer
			Return List.IndexOf(page)
		End Function


		Public Sub InsertPage(ByVal index As Integer, ByVal page As KeyPad)
			RegisterPageEvents(page)
			If _owner IsNot Nothing Then
				page.Skin = _owner
			End If

			MyBase.List.Insert(index, page)
		End Sub

		Public Sub RemovePage(ByVal page As KeyPad)
			UnregisterPageEvents(page)

			List.Remove(page)
		End Sub

		Public Function ContainsPage(ByVal page As KeyPad) As Boolean
			Return List.Contains(page)
		End Function
	End Class

	Partial Friend Class KeyFlagTable
		Friend Shared _keyFlagValues As UInteger() = {46UI}

		''' <summary>
		''' The field initializer runs before this body, so the single-entry array is replaced
		''' before any code can read it. Each public shared field of an enum is one member, which
		''' gives one entry per member in the order GetFields returns them. Convert.ToUInt32 throws
		''' OverflowException for a negative member value.
		''' </summary>
		Shared Sub New()
			Dim flagsEnumType As Type = GetType(KeyFlagTable.KeyFlags)

			Dim fields As System.Reflection.FieldInfo() = flagsEnumType.GetFields(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Static)
			_keyFlagValues = New UInteger(fields.Length - 1) {}
			For i As Integer = 0 To fields.Length - 1
				_keyFlagValues(i) = Convert.ToUInt32(fields(i).GetValue(Nothing))
			Next
		End Sub
	End Class
End Namespace
