Imports DesignerSupport

Namespace Tests
    Public Class ToolbarTests
        ''' <summary>
        ''' Builds a 50×50 image item, aligned to the right when right is True.
        ''' </summary>
        Private Shared Function Item(ByVal text As String, Optional ByVal right As Boolean = False) As ToolbarItem
            Dim it As New ToolbarItem()
            it.Text = text
            it.Size = New Size(50, 50)
            it.MemberType = ItemStyle.Image
            If right Then it.Alignement = ItemAlignment.Right
            Return it
        End Function

        <Fact>
        Public Sub ItemsAreLaidOutInOrderAndAClickSelectsOnce()
            Dim bar As New ToolbarControl()
            bar.Size = New Size(400, 50)
            ' On a 400-wide bar, the left items a and b start at 0 and 50. The right items c and d
            ' are packed against the far edge: 400 − 2×50 = 300, then 350.
            Dim a As ToolbarItem = Item("a"), b As ToolbarItem = Item("b"), c As ToolbarItem = Item("c", True), d As ToolbarItem = Item("d", True)
            b.Enabled = False
            d.trackMousePress = False
            For Each it As ToolbarItem In {a, b, c, d}
                bar.ButtonCol.Add(it)
            Next
            ' Records SelectedIndex at each SelectedIndexChanged, so the list shows both how often
            ' the event fired and its order.
            Dim raised As New List(Of Integer)
            AddHandler bar.SelectedIndexChanged, Sub(s, e) raised.Add(bar.SelectedIndex)

            ' The rectangles are checked only after a paint, which lays the items out.
            Ui.Paint(bar)
            Assert.Equal(0, a.ControlRectangle.X)
            Assert.Equal(50, b.ControlRectangle.X)
            Assert.Equal(300, c.ControlRectangle.X)
            Assert.Equal(350, d.ControlRectangle.X)

            Ui.Click(bar, 25, 25)
            Assert.Equal({0}, raised)
            ' A click on the disabled b (x=75), a click on d (x=375), which has trackMousePress
            ' off, and setting the index already selected (0) must all leave the list at {0}.
            Ui.Click(bar, 75, 25)
            Ui.Click(bar, 375, 25)
            bar.SelectedIndex = 0
            Assert.Equal({0}, raised)
            ' A click at x=325 hits c and adds 2. Setting the index to -1 then adds -1.
            Ui.Click(bar, 325, 25)
            bar.SelectedIndex = -1
            Assert.Equal({0, 2, -1}, raised)
        End Sub

        <Fact>
        Public Sub VerticalBarPacksRightItemsAtTheBottom()
            Dim bar As New ToolbarControl()
            bar.Size = New Size(50, 300)
            ' Vertically, the left items stack from the top and the right ones sit at the bottom:
            ' b starts at 300 − 50 = 250.
            bar.Cloture_Option = ToolbarLayout.Vertical
            Dim a As ToolbarItem = Item("a"), b As ToolbarItem = Item("b", True)
            bar.ButtonCol.Add(a)
            bar.ButtonCol.Add(b)
            Ui.Paint(bar)
            Assert.Equal(New Rectangle(0, 0, 50, 50), a.ControlRectangle)
            Assert.Equal(New Rectangle(0, 250, 50, 50), b.ControlRectangle)
        End Sub

        <Fact>
        Public Sub GraphicBarsDrawTheirButtonImagesAndPlainBarsTheirShapes()
            Dim bar As New ToolbarControl()
            bar.Size = New Size(100, 50)
            ' A black bar, so pixels outside b's ellipse can be told apart from its red fill.
            bar.BackColor = Color.Black
            Dim up As New Bitmap(4, 4), down As New Bitmap(4, 4)
            Using g As Graphics = Graphics.FromImage(up)
                g.Clear(Color.Green)
            End Using
            Using g As Graphics = Graphics.FromImage(down)
                g.Clear(Color.Yellow)
            End Using
            bar.ButtonImageUp = up
            bar.ButtonImageDown = down
            Dim a As ToolbarItem = Item("a"), b As ToolbarItem = Item("b")
            b.BackgroundColor = Color.Red
            b.ButtonShape = ToolbarMode.Ellipse
            bar.ButtonCol.Add(a)
            bar.ButtonCol.Add(b)
            ' In graphic mode, the unselected a is drawn with ButtonImageUp (green) and the
            ' selected b with ButtonImageDown (yellow).
            bar.SelectedIndex = 1

            Dim shown As Bitmap = Ui.Paint(bar)
            Assert.True(Near(Color.Green, shown.GetPixel(25, 25)))
            Assert.True(Near(Color.Yellow, shown.GetPixel(75, 25)))

            bar.SelectedIndex = -1
            ' Plain mode draws shapes instead of images: a comes out white, and b comes out as a
            ' red ellipse in its BackgroundColor. Pixel (52,2) is just inside the top-left corner
            ' of b's 50–100 column.
            bar.SetGraphique(False)
            shown = Ui.Paint(bar)
            Assert.True(Near(Color.White, shown.GetPixel(25, 25)))
            Assert.True(Near(Color.Red, shown.GetPixel(75, 25)))
            ' An ellipse leaves the corners of its item in the bar's colour.
            Assert.True(Near(Color.Black, shown.GetPixel(52, 2)))
        End Sub

        <Fact>
        Public Sub TabHostShowsThePanelOfTheClickedTab()
            Using f As New Form()
                Dim host As New ItemHost()
                host.Dock = DockStyle.Fill
                f.ClientSize = New Size(300, 200)
                f.Controls.Add(host)
                Dim one As New TabPanel(), two As New TabPanel(), three As New TabPanel()
                one.GetTabItem().Text = "One"
                two.GetTabItem().Text = "Two"
                three.GetTabItem().Text = "Three"
                host.TabPanels.AddItem(one)
                host.TabPanels.AddItem(two)
                host.TabPanels.AddItem(three)
                f.Show()
                ' Removing a panel takes it out of both the collection and the host's controls.
                host.TabPanels.RemoveItem(one)
                Assert.Equal(2, host.TabPanels.Count)
                Assert.False(host.Controls.Contains(one))

                Ui.Paint(host)
                ' With one removed, x=10 falls on the first tab (two) and x=100 on the second
                ' (three). Only the clicked tab's panel is visible.
                Ui.Click(host, 100, 10)
                Assert.False(two.GetPanelVisible())
                Assert.True(three.GetPanelVisible())
                Ui.Click(host, 10, 10)
                Assert.True(two.GetPanelVisible())
                Assert.False(three.GetPanelVisible())
                ' The panels fill what the strip of tabs leaves.
                Assert.Equal(25, two.Top)

                ' A replaced panel leaves the host, and its tab shows the new one.
                host.TabPanels.SetItem(1, one)
                ' Replacing index 1 (three) with one removes three from the host. A click on that
                ' tab position then shows one.
                Assert.False(host.Controls.Contains(three))
                Ui.Paint(host)
                Ui.Click(host, 100, 10)
                Assert.True(one.GetPanelVisible())
            End Using
        End Sub

        <Fact>
        Public Sub AGradientFallsBackToAPlainFillAfterTheBrushesAreDisposed()
            Using bmp As New Bitmap(10, 10), g As Graphics = Graphics.FromImage(bmp)
                Dim red As New GradientSettings(Color.Red, Color.Blue)
                GradientRenderer.DrawGradient(g, New Rectangle(0, 0, 10, 10), red)
                ' DisposeBrushes is called on a fresh instance, yet the next Shared DrawGradient
                ' must fall back to a plain fill of the first colour. The pixel at (5,5) is
                ' therefore exactly red, not a blend.
                Call New GradientRenderer().DisposeBrushes()
                GradientRenderer.DrawGradient(g, New Rectangle(0, 0, 10, 10), red)
                Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(5, 5).ToArgb())
            End Using
        End Sub

        ''' <summary>
        ''' A designer's container, whose sites answer through a ServiceContainer first.
        ''' </summary>
        Private Class DesignContainer
            Inherits System.ComponentModel.Container
            Public ReadOnly Services As New System.ComponentModel.Design.ServiceContainer()

            Protected Overrides Function GetService(ByVal service As Type) As Object
                ' Services registered in Services win. Otherwise the lookup falls through to
                ' Container's own answer.
                Return If(Services.GetService(service), MyBase.GetService(service))
            End Function
        End Class

        <Fact>
        Public Sub LoadersWithADesignerSiteAddNewImageListsToItsContainer()
            Dim container As New DesignContainer()
            Dim owner As New System.ComponentModel.Component()
            ' Adding the component gives it a Site whose Container is the DesignContainer.
            container.Add(owner)
            Dim design As New DesignPropertyLoader(owner.Site, Nothing)
            Dim fallback As New FallbackPropertyLoader(owner.Site, Nothing)
            ' Each loader, given that site, creates an ImageList under the requested name and adds
            ' it to the site's container. Assert.Same proves the returned list is the very
            ' component stored there.
            Assert.Same(design.GetImageList("icons"), container.Components("icons"))
            Assert.Same(fallback.GetImageList("stamps"), container.Components("stamps"))
        End Sub
    End Class
End Namespace
