' Pairs a panel with a ToolbarItem that represents its tab and with a caption string, and finds
' its host by casting the parent to ItemHost.
Namespace DesignerSupport
	Partial Public Class TabPanel

		Private tabItem As ToolbarItem
		Private caption As String

		Public Sub New()
			Text = ""
			' Created here so the tab-visibility accessors always have an item to work on; calling
			' SetTabItem(Nothing) removes that guarantee.
			tabItem = New ToolbarItem()
		End Sub

		Public Function GetTabItem() As ToolbarItem
			Return tabItem
		End Function

		Public Sub SetTabItem(ByVal value As ToolbarItem)
			tabItem = value
		End Sub

		Protected Overridable Function ShouldSerializeTabItem() As Boolean
			Return Not (tabItem Is Nothing)
		End Function

		Public Function GetTabHost() As ItemHost
			' Returns Nothing when the panel has no parent or the parent is not an ItemHost.
			Return TryCast(Parent, ItemHost)
		End Function

		Public Function GetTabItemVisible() As Boolean
			Return tabItem.GetVisible()
		End Function

		Public Sub SetTabItemVisible(ByVal value As Boolean)
			' Whatever value is given, the panel itself is hidden afterwards.
			tabItem.SetVisible(value)
			SetPanelVisible(False)
		End Sub

		Protected Overridable Function ShouldSerializeVisible() As Boolean
			Return True
		End Function

		Friend Function GetPanelVisible() As Boolean
			Return MyBase.Visible
		End Function

		Friend Sub SetPanelVisible(ByVal value As Boolean)
			MyBase.Visible = value
		End Sub

		Protected Overridable Function ShouldSerializeVisiblePanel() As Boolean
			Return True
		End Function

		Public Function GetCaption() As String
			Return caption
		End Function

		Public Sub SetCaption(ByVal value As String)
			caption = value
		End Sub

	End Class
End Namespace
