Namespace DesignerSupport

    ''' <summary>
    ''' The tab host: it holds TabPanels and draws a strip of their tab items along its top. A
    ''' click on a tab shows that tab's panel and hides the others.
    ''' </summary>
    Public Class ItemHost
        Inherits Control

        Public Delegate Sub FontCreatedHandler(ByVal sender As Object, ByVal e As Object)

        Private _store As New ItemStore
        Private _panels As ControlItemCollection
        Private _layout As New HorizontalLayout

        Public Sub New()
            _panels = New ControlItemCollection(Me, _store)
            _layout.SetHost(Me)
            _layout.SetItems(_store)
            _layout.SetAlignment(ToolbarMode.TopLeft)
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub

        Public ReadOnly Property TabPanels As ControlItemCollection
            Get
                Return _panels
            End Get
        End Property

        Private ReadOnly Property StripHeight As Integer
            Get
                Dim h As Integer = 0
                For i As Integer = 0 To _store.Count - 1
                    If _store(i).Enable Then h = Math.Max(h, CInt(Fix(_store(i).LabelImageSize.Height * ToolbarControl.ScaleFactor.Height)))
                Next
                Return h
            End Get
        End Property

        ''' <summary>
        ''' The panels fill what the strip leaves.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Dim h As Integer = Math.Min(StripHeight, ClientSize.Height)
                Return New Rectangle(0, h, ClientSize.Width, ClientSize.Height - h)
            End Get
        End Property

        ''' <summary>
        ''' Lays the strip out again and redraws it.
        ''' </summary>
        Public Sub Render()
            PerformLayout()
            Refresh()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.Clear(BackColor)
            _layout.Arrange(e.Graphics, New Rectangle(0, 0, ClientSize.Width, StripHeight), 0)
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            Dim index As Integer = ToolbarControl.HitTest(_store, e.Location)
            If index >= 0 Then
                For i As Integer = 0 To _panels.Count - 1
                    _panels.GetItem(i).SetPanelVisible(i = index)
                Next
            End If
            MyBase.OnMouseClick(e)
        End Sub
    End Class

End Namespace
