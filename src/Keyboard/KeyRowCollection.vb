' Keeps an ordered list of KeyButton objects and gives each added key the collection's owner as
' its keyboard host. It re-raises every key's RefreshKeyRequired as the collection's own event, so
' a listener needs only one subscription.
Namespace Keyboard

	Public Class KeyRowCollection
		Inherits CollectionBase

#Region "Members and properties"
		Friend Event RefreshKeyRequired As ProgressHandler

		Protected Overridable Sub OnRefreshKeyRequired(ByVal e As KeyItemEventArgs)
			RaiseEvent RefreshKeyRequired(Me, e)
		End Sub

		Friend _owner As IRefreshable
#End Region


		Public Sub AddKey(ByVal key As KeyButton)
			AddHandler key.RefreshKeyRequired, AddressOf KeyButton_RefreshKeyRequired
			' The host is copied at add time, so keys added before _owner is set keep no host.
			If _owner IsNot Nothing Then
				key._keyboardHost = _owner
			End If

			Me.List.Add(key)
		End Sub

		Private Sub KeyButton_RefreshKeyRequired(ByVal sender As Object, ByVal e As KeyItemEventArgs)
			OnRefreshKeyRequired(e)
		End Sub

		Public Sub RemoveKeyAt(ByVal index As Integer)
			' Throws IndexOutOfRangeException rather than the ArgumentOutOfRangeException that
			' List.RemoveAt would raise.
			If index > Count - 1 OrElse index < 0 Then
				Throw New System.IndexOutOfRangeException()
			Else
				If List(index) IsNot Nothing AndAlso TypeOf List(index) Is KeyButton Then
					Dim key As KeyButton = TryCast(List(index), KeyButton)

					If key IsNot Nothing Then
						'UnRegister properly
						RemoveHandler key.RefreshKeyRequired, AddressOf KeyButton_RefreshKeyRequired
						key._keyboardHost = Nothing
					End If
				End If
				List.RemoveAt(index)
			End If
		End Sub

		Default Public Property Item(ByVal index As Integer) As KeyButton
			Get
				Return CType(List(index), KeyButton)
			End Get
			Set(ByVal value As KeyButton)
				' Stores the key directly, without the event and host wiring that AddKey performs.
				List(index) = value
			End Set
		End Property

		Public Function IndexOfKey(ByVal item As KeyButton) As Integer
			Return List.IndexOf(item)
		End Function
	End Class
End Namespace
