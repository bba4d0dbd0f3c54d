' Lays out and paints the items of an ItemStore inside a rectangle. HorizontalLayout.Arrange puts
' items side by side and VerticalLayout.Arrange stacks them. Each writes every enabled item's
' ControlRectangle and draws the items whose edges fall inside the container. Painting for one
' item goes through DrawItem: back fill, the optional DrawFace callback, a rounded border when
' there is no label image, the image placed by GetImageBounds, then the text placed by
' GetAlignedPosition. One nine-point ToolbarMode value sets where the whole run of items sits
' (_alignment), and per-item values set where image and text sit inside each item. Image sizes are
' multiplied by ToolbarControl.ScaleFactor unless an item's scale setting is Original.
Imports System.Drawing.Imaging

Namespace DesignerSupport

    Friend MustInherit Class ItemLayout

        ''' <summary>
        ''' Starts as an empty store in both constructors and is replaced wholesale by SetItems. The
        ''' layouts read it by index on every Arrange.
        ''' </summary>
        Protected _items As ItemStore
        ''' <summary>
        ''' HostHeight, HostWidth and IsDesignMode dereference this, so they need SetHost or the
        ''' control constructor to have run first.
        ''' </summary>
        Private MyControl As Control
        ''' <summary>
        ''' Labellar arasi seciliyi gostermek icin tanimlanmistir.
        ''' </summary>
        Protected _selectedItem As ToolbarItem
        ''' <summary>
        ''' Set by the subclass constructors to tell the two layouts apart.
        ''' </summary>
        Protected _orientation As ToolbarLayout
        ''' <summary>
        ''' Chooses where the whole run of items sits on the main axis, and through LabelRecPlus
        ''' where each item sits on the cross axis.
        ''' </summary>
        Protected _alignment As ToolbarMode
        ''' <summary>
        ''' Size of the corner ellipses passed to DrawBorder; fixed at 20x20 by both constructors.
        ''' </summary>
        Private LabelSize As Drawing.Size
        ''' <summary>
        ''' When set, draws what stands behind each item's image, over its BackColor fill.
        ''' </summary>
        Friend DrawFace As Action(Of Graphics, Rectangle, ToolbarItem)

        ''' <summary>
        ''' Implementations write each enabled item's ControlRectangle. They return a rectangle at
        ''' 0,0 whose main-axis length is the sum of the item lengths and whose other side matches
        ''' the container.
        ''' </summary>
        Public MustOverride Function Arrange(ByVal g As Graphics, ByVal rec As Rectangle, ByVal zoom As Integer) As Rectangle

        Public Function GetAlignment() As ToolbarMode
            Return _alignment
        End Function

        Public Sub SetAlignment(ByVal value As ToolbarMode)
            _alignment = value
        End Sub

        Public Function GetHost() As Control
            Return MyControl
        End Function

        Public Sub SetHost(ByVal value As Control)
            MyControl = value
        End Sub

        Private ReadOnly Property HostHeight As Integer
            Get
                Return MyControl.Height
            End Get
        End Property

        Private ReadOnly Property HostWidth As Integer
            Get
                Return MyControl.Width
            End Get
        End Property

        Public Function GetItems() As ItemStore
            Return _items
        End Function

        Public Sub SetItems(ByVal value As ItemStore)
            _items = value
        End Sub

        Public Sub New()
            _items = New ItemStore()
            LabelSize = New Drawing.Size(20, 20)
        End Sub

        Public Sub New(ByVal control As Control)
            _items = New ItemStore()
            LabelSize = New Drawing.Size(20, 20)
            MyControl = control
        End Sub

        Private Function IsDesignMode() As Boolean
            ' Without a site the control is treated as not in design mode.
            If Not (MyControl.Site Is Nothing) Then
                Return MyControl.Site.DesignMode
            End If
            Return False
        End Function

        ''' <summary>
        ''' Steps paint over one another in order: background fill, DrawFace, border, image, text.
        ''' The border appears only for ShowBorder items without a LabelImage. LabelImage is drawn
        ''' only with ShowBorder; otherwise LabelImageDisabled is drawn when present.
        ''' </summary>
        Protected Sub DrawItem(ByVal g As Graphics, ByVal rec As Rectangle, ByVal item As ToolbarItem, ByVal draw As Boolean)
            If item.BackColor <> Color.Transparent Then
                Using brush As New SolidBrush(item.BackColor)
                    g.FillRectangle(brush, rec)
                End Using
            End If
            If DrawFace IsNot Nothing Then DrawFace(g, rec, item)
            If item.LabelImage Is Nothing AndAlso item.ShowBorder Then
                Dim r As Rectangle = rec
                ' Shrinking by one pixel on each side keeps the ellipse outlines inside rec; a
                ' 100x30 rectangle at 0,0 becomes 98x28 at 1,1.
                r.Inflate(-1, -1)
                Using pen As New Pen(item.BorderColor)
                    DrawBorder(g, pen, item.BorderColor, r, LabelSize)
                End Using
            End If
            If Not item.LabelImage Is Nothing AndAlso item.ShowBorder Then
                DrawItemImage(g, item, item.LabelImage, rec)
            ElseIf Not item.LabelImageDisabled Is Nothing Then
                DrawItemImage(g, item, item.LabelImageDisabled, rec)
            End If
            ' An image item's Text names it and is not drawn.
            If item.MemberType <> ItemStyle.Image Then DrawItemText(g, item, rec)
        End Sub

        ''' <summary>
        ''' Builds a rounded rectangle from four straight edges and four corner circles, each
        ''' LabelSize in size, filled and outlined. It then fills the octagon through the points
        ''' where the corners meet the edges, so the whole interior takes the color. For rect
        ''' 0,0,100,40 with a 20x20 size, the octagon is
        ''' (10,1),(90,1),(100,10),(100,30),(90,40),(10,40),(1,30),(1,10).
        ''' </summary>
        Public Shared Sub DrawBorder(ByVal g As Graphics, ByVal p As Pen, ByVal color As Color, ByVal rect As Rectangle, ByVal LabelSize As Drawing.Size)
            Dim points(7) As Point
            points(0).X = rect.Left + LabelSize.Width \ 2
            points(0).Y = rect.Top + 1
            points(1).X = rect.Right - LabelSize.Width \ 2
            points(1).Y = rect.Top + 1
            points(2).X = rect.Right
            points(2).Y = rect.Top + LabelSize.Height \ 2
            points(3).X = rect.Right
            points(3).Y = rect.Bottom - LabelSize.Height \ 2
            points(4).X = rect.Right - LabelSize.Width \ 2
            points(4).Y = rect.Bottom
            points(5).X = rect.Left + LabelSize.Width \ 2
            points(5).Y = rect.Bottom
            points(6).X = rect.Left + 1
            points(6).Y = rect.Bottom - LabelSize.Height \ 2
            points(7).X = rect.Left + 1
            points(7).Y = rect.Top + LabelSize.Height \ 2
            Dim b As Brush = New SolidBrush(color)
            g.DrawLine(p, rect.Left + LabelSize.Width \ 2, rect.Top, rect.Right - LabelSize.Width \ 2, rect.Top)
            g.FillEllipse(b, rect.Right - LabelSize.Width, rect.Top, LabelSize.Width, LabelSize.Height)
            g.DrawEllipse(p, rect.Right - LabelSize.Width, rect.Top, LabelSize.Width, LabelSize.Height)
            g.DrawLine(p, rect.Right, rect.Top + LabelSize.Height \ 2, rect.Right, rect.Bottom - LabelSize.Height \ 2)
            g.FillEllipse(b, rect.Right - LabelSize.Width, rect.Bottom - LabelSize.Height, LabelSize.Width, LabelSize.Height)
            g.DrawEllipse(p, rect.Right - LabelSize.Width, rect.Bottom - LabelSize.Height, LabelSize.Width, LabelSize.Height)
            g.DrawLine(p, rect.Right - LabelSize.Width \ 2, rect.Bottom, rect.Left + LabelSize.Width \ 2, rect.Bottom)
            g.FillEllipse(b, rect.Left, rect.Bottom - LabelSize.Height, LabelSize.Width, LabelSize.Height)
            g.DrawEllipse(p, rect.Left, rect.Bottom - LabelSize.Height, LabelSize.Width, LabelSize.Height)
            g.DrawLine(p, rect.Left, rect.Bottom - LabelSize.Height \ 2, rect.Left, rect.Top + LabelSize.Height \ 2)
            g.FillEllipse(b, rect.Left, rect.Top, LabelSize.Width, LabelSize.Height)
            g.DrawEllipse(p, rect.Left, rect.Top, LabelSize.Width, LabelSize.Height)
            g.FillPolygon(b, points)
            ' The brush is created here rather than passed in, so it is released here.
            b.Dispose()
            b = Nothing
        End Sub

        ''' <summary>
        ''' Uses the same image choice as DrawItem, so the measured size matches the image that will
        ''' be drawn. It returns Size.Empty when neither image applies, which gives Scaled and
        ''' Original items zero size.
        ''' </summary>
        Protected Function GetItemImageSize(ByVal item As ToolbarItem) As Size
            Dim return_size As Size = Size.Empty
            If Not item.LabelImage Is Nothing AndAlso item.ShowBorder Then
                return_size = item.LabelImage.Size
            ElseIf Not item.LabelImageDisabled Is Nothing Then
                return_size = item.LabelImageDisabled.Size
            End If
            Return return_size
        End Function

        ''' <summary>
        ''' With draw_backcolor set, the color of the image's top-left pixel becomes transparent
        ''' through a color key whose low and high bounds are that one color. Otherwise the whole
        ''' source image is drawn scaled into rec.
        ''' </summary>
        Protected Sub DrawImage(ByVal g As Graphics, ByVal Image As Image, ByVal rec As Rectangle, ByVal draw_backcolor As Boolean)
            Dim imageAttributes As ImageAttributes
            Dim backColor As Color
            If draw_backcolor Then
                imageAttributes = New ImageAttributes()
                backColor = GetTransparentColor(Image)
                imageAttributes.SetColorKey(backColor, backColor)
                g.DrawImage(Image, rec, 0, 0, Image.Width, Image.Height, GraphicsUnit.Pixel, imageAttributes)
                imageAttributes.Dispose()
                Return
            End If
            Dim r As New Rectangle(0, 0, Image.Width, Image.Height)
            g.DrawImage(Image, rec, r, GraphicsUnit.Pixel)
        End Sub

        Private Function DrawItemImage(ByVal g As Graphics, ByVal item As ToolbarItem, ByVal Image As Image, ByVal r As Rectangle) As Rectangle
            ' GetImageBounds gives a position relative to the item, so adding r's location turns
            ' it into surface coordinates.
            Dim rec As Rectangle = GetImageBounds(item, Image)
            rec.X = rec.X + r.X
            rec.Y = rec.Y + r.Y
            DrawImage(g, Image, rec, item.UseTransparentColor)
            Return rec
        End Function

        ''' <summary>
        ''' With StretchImage, the image takes the full size of the item's ControlRectangle at
        ''' offset 0,0. Otherwise the image size, scaled unless Original, is aligned inside
        ''' ControlRectangle by LabelImagePosition. For example, a 16x16 Original image in a 64x32
        ''' item at MiddleCenter gets X=(64-16)\2=24 and Y=(32-16)\2=8.
        ''' </summary>
        Private Function GetImageBounds(ByVal item As ToolbarItem, ByVal Image As Image) As Rectangle
            Dim size1 As Size
            Dim return_rec As Rectangle
            If item.StretchImage Then
                return_rec = New Rectangle(0, 0, item.ControlRectangle.Width, item.ControlRectangle.Height)
            Else
                size1 = Image.Size
                If item.LabelImageScale <> ItemStyle.Original Then
                    size1.Height = CInt(Fix(size1.Height * ToolbarControl.ScaleFactor.Height))
                    size1.Width = CInt(Fix(size1.Width * ToolbarControl.ScaleFactor.Width))
                End If
                Dim X1, Y1 As Integer
                GetAlignedOrigin(item.LabelImagePosition, item.ControlRectangle, size1, X1, Y1)
                return_rec = New Rectangle(X1, Y1, size1.Width, size1.Height)
            End If
            Return return_rec
        End Function

        ''' <summary>
        ''' Converts the integer size to SizeF so that image and text alignment share one
        ''' calculation.
        ''' </summary>
        Protected Sub GetAlignedOrigin(ByVal orientation As ToolbarMode, ByVal r As Rectangle, ByVal sizet As Size, ByRef X As Integer, ByRef Y As Integer)
            GetAlignedPosition(orientation, r, New SizeF(CSng(sizet.Width), CSng(sizet.Height)), X, Y)
        End Sub

        Protected Function GetTransparentColor(ByVal a As Image) As Color
            ' Copying into a Bitmap lets GetPixel read any Image type; the copy is disposed as
            ' soon as the pixel is read.
            Using bitmap As New Bitmap(a)
                Return bitmap.GetPixel(0, 0)
            End Using
        End Function

        Protected Function GetTransparentColor(ByVal a As Bitmap) As Color
            Return a.GetPixel(0, 0)
        End Function

        ''' <summary>
        ''' Returns early for null or empty text, so items without text skip measuring and clipping.
        ''' </summary>
        Protected Sub DrawItemText(ByVal g As Graphics, ByVal item As ToolbarItem, ByVal rec As Rectangle)
            If item.Text Is Nothing OrElse item.Text.Length = 0 Then
                Return
            End If
            Dim brush As New SolidBrush(item.TextColor)
            ' The two-character sequence backslash followed by n becomes a CRLF. Any remaining
            ' backslash then splits the text into separate rows, so "A\B" is drawn as two rows.
            Dim text As String = item.Text.Replace("\n", vbCrLf)
            Dim strs() As String = text.Split("\"c)
            Dim sze As SizeF = New SizeF(0, 0), finalwidth As Single = 0, finalheight As Single = 0
            Dim i As Integer
            For i = 0 To strs.Length - 1
                sze = g.MeasureString(strs(i), item.TextFont)
                If finalwidth < sze.Width Then
                    finalwidth = sze.Width
                End If
                If finalheight < sze.Height Then
                    finalheight = sze.Height
                End If
            Next
            ' The text block is as wide as the widest row and as tall as the tallest row times the
            ' row count; three rows with a tallest height of 15 give a 45-pixel block.
            sze = New SizeF(finalwidth, finalheight * strs.Length)
            Dim X1, Y1 As Integer
            GetTextOrigin(item, rec, sze, X1, Y1)
            Dim tmpr As Rectangle = New Rectangle(rec.X + X1, rec.Y + Y1, CInt(Fix(sze.Width)) + 1, CInt(Fix(sze.Height)) + 1)
            ' Each row gets a rectangle as wide as the block plus one and as tall as the tallest
            ' row, and the loop below moves it down by that height for each row.
            tmpr.Height = CInt(Fix(finalheight))
            ' Clipping to the item keeps overlong text from painting over neighbouring items;
            ' ResetClip restores the surface for the next item.
            g.SetClip(rec)
            Dim k As Integer
            For k = 0 To strs.Length - 1
                g.DrawString(strs(k), item.TextFont, brush, tmpr)
                tmpr.Y = tmpr.Y + CInt(Fix(finalheight))
            Next
            g.ResetClip()
            brush.Dispose()
            brush = Nothing
        End Sub

        Protected Sub GetTextOrigin(ByVal item As ToolbarItem, ByVal rec As Rectangle, ByVal size As SizeF, ByRef X As Integer, ByRef Y As Integer)
            GetAlignedPosition(item.TextAlignment, rec, size, X, Y)
        End Sub

        ''' <summary>
        ''' Returns offsets relative to rec's origin, not surface coordinates. Left and top edges
        ''' use a 1-pixel inset, right and bottom use 2, and centers use integer halving after Fix
        ''' truncates. For rec 100x30 and size 40x12 at BottomRight, X=100-40-2=58 and Y=30-12-2=16.
        ''' Content larger than rec gives negative offsets.
        ''' </summary>
        Protected Sub GetAlignedPosition(ByVal orientation As ToolbarMode, ByVal rec As Rectangle, ByVal sizet As SizeF, ByRef X As Integer, ByRef Y As Integer)
            Dim _border As Integer = 2
            Dim _verticalborder As Integer = 2
            Select Case orientation
                Case ToolbarMode.TopLeft
                    Y = 1
                    X = 1
                    Return
                Case ToolbarMode.TopCenter
                    Y = 1
                    X = CInt(Fix(rec.Width - sizet.Width)) \ 2
                    Return
                Case ToolbarMode.TopRight
                    Y = 1
                    X = CInt(Fix(rec.Width - sizet.Width)) - _border
                    Return
                Case ToolbarMode.MiddleLeft
                    Y = CInt(Fix(rec.Height - sizet.Height)) \ 2
                    X = 1
                    Return
                Case ToolbarMode.MiddleCenter
                    X = CInt(Fix(rec.Width - sizet.Width)) \ 2
                    Y = CInt(Fix(rec.Height - sizet.Height)) \ 2
                    Return
                Case ToolbarMode.MiddleRight
                    Y = CInt(Fix(rec.Height - sizet.Height)) \ 2
                    X = CInt(Fix(rec.Width - sizet.Width)) - _border
                    Return
                Case ToolbarMode.BottomLeft
                    Y = CInt(Fix(rec.Height - sizet.Height)) - _verticalborder
                    X = 1
                    Return
                Case ToolbarMode.BottomCenter
                    Y = CInt(Fix(rec.Height - sizet.Height)) - _verticalborder
                    X = CInt(Fix(rec.Width - sizet.Width)) \ 2
                    Return
                Case ToolbarMode.BottomRight
                    Y = CInt(Fix(rec.Height - sizet.Height)) - _verticalborder
                    X = CInt(Fix(rec.Width - sizet.Width)) - _border
                    Return
            End Select
            ' Any ToolbarMode value not listed above is centered on both axes.
            X = CInt(Fix(rec.Width - sizet.Width)) \ 2
            Y = CInt(Fix(rec.Height - sizet.Height)) \ 2
        End Sub

    End Class

    ''' <summary>
    ''' Lays items left to right in store order.
    ''' </summary>
    Friend Class HorizontalLayout
        Inherits ItemLayout

        Public Sub New()
            _orientation = ToolbarLayout.Horizontal
        End Sub

        Public Overrides Function Arrange(ByVal g As Graphics, ByVal rec As Rectangle, ByVal zoom As Integer) As Rectangle
            ' Uses the two-pass method that applies _alignment.
            Return ArrangeHorizontalItems(g, rec, zoom)
        End Function

        ''' <summary>
        ''' Butun labellar yan yana dogru olacak sekilde cizilecektir.
        ''' </summary>
        Public Function ArrangeItemsLegacyHorizontal(ByVal g As Graphics, ByVal rec As Rectangle, ByVal zoom As Integer) As Rectangle
            ' Sizes, places and draws in a single pass with no alignment offset. zoom is
            ' subtracted from the start X, shifting every item left by that many pixels.
            Dim Selected As Boolean = False
            Dim size1 As Size
            Dim return_rec As New Rectangle(0, 0, 0, rec.Height)
            Dim startpoint As New Point(rec.Location.X - zoom, rec.Location.Y)
            Dim i As Integer, count As Integer = _items.Count
            For i = 0 To count - 1
                Dim item As ToolbarItem = _items.Item(i)
                If Not item.Enable Then
                    Continue For
                End If
                If Not _selectedItem Is Nothing Then
                    Selected = _selectedItem.Equals(item)
                End If
                ' Scaled uses the drawn image's size times ScaleFactor, Original uses it as is,
                ' and any other value uses LabelImageSize times ScaleFactor. With a factor of 1.5,
                ' a 16x16 Scaled image becomes 24x24 after Fix.
                If item.LabelImageScale = ItemStyle.Scaled Then
                    size1 = GetItemImageSize(item)
                    size1 = New Size(CInt(Fix(size1.Width * ToolbarControl.ScaleFactor.Width)), CInt(Fix(size1.Height * ToolbarControl.ScaleFactor.Height)))
                ElseIf item.LabelImageScale = ItemStyle.Original Then
                    size1 = GetItemImageSize(item)
                Else
                    size1 = item.LabelImageSize
                    size1 = New Size(CInt(Fix(size1.Width * ToolbarControl.ScaleFactor.Width)), CInt(Fix(size1.Height * ToolbarControl.ScaleFactor.Height)))
                End If
                Dim rec1 As New Rectangle(startpoint.X, startpoint.Y, size1.Width, size1.Height)
                item.ControlRectangle = rec1
                ' An item is drawn when its left or right edge lies within rec's horizontal span,
                ' so items scrolled partly out of view are still painted.
                If (rec1.X <= rec.Right AndAlso rec1.X >= rec.X) OrElse (rec1.Right >= rec.X AndAlso rec1.Right <= rec.Right) Then
                    DrawItem(g, rec1, item, Selected)
                End If
                startpoint = New Point(rec1.Right, rec1.Y)
                return_rec.Width = return_rec.Width + rec1.Width
            Next
            Return return_rec
        End Function

        ''' <summary>
        ''' Runs in two passes. The first lays enabled items end to end from rec.X minus zoom and
        ''' sums their widths. The second shifts each by the alignment offset and its own vertical
        ''' position, then draws. The second pass reads the ControlRectangle written by the first,
        ''' so their order matters. Disabled items keep whatever ControlRectangle they had.
        ''' </summary>
        Public Function ArrangeHorizontalItems(ByVal g As Graphics, ByVal rec As Rectangle, ByVal zoom As Integer) As Rectangle
            Dim Selected As Boolean = False
            Dim size1 As Size
            Dim rec1 As Rectangle
            Dim return_rec As New Rectangle(0, 0, 0, rec.Height)
            Dim startpoint As New Point(rec.Location.X - zoom, rec.Location.Y)
            Dim i As Integer, count As Integer = _items.Count
            For i = 0 To count - 1
                Dim item As ToolbarItem = _items.Item(i)
                If Not item.Enable Then
                    Continue For
                End If
                If item.LabelImageScale = ItemStyle.Scaled Then
                    size1 = GetItemImageSize(item)
                    size1 = New Size(CInt(Fix(size1.Width * ToolbarControl.ScaleFactor.Width)), CInt(Fix(size1.Height * ToolbarControl.ScaleFactor.Height)))
                ElseIf item.LabelImageScale = ItemStyle.Original Then
                    size1 = GetItemImageSize(item)
                Else
                    size1 = item.LabelImageSize
                    size1 = New Size(CInt(Fix(size1.Width * ToolbarControl.ScaleFactor.Width)), CInt(Fix(size1.Height * ToolbarControl.ScaleFactor.Height)))
                End If
                rec1 = New Rectangle(startpoint.X, startpoint.Y, size1.Width, size1.Height)
                item.ControlRectangle = rec1
                startpoint = New Point(rec1.Right, rec1.Y)
                return_rec.Width = return_rec.Width + rec1.Width
            Next
            ' Needs the full width from the first pass. For a container width of 300 and a total
            ' of 180, Center gives 60 and Right gives 120.
            Dim offset As Integer = 0
            Select Case _alignment
                Case ToolbarMode.TopCenter, ToolbarMode.MiddleCenter, ToolbarMode.BottomCenter
                    offset = (rec.Width - return_rec.Width) \ 2
                Case ToolbarMode.TopRight, ToolbarMode.MiddleRight, ToolbarMode.BottomRight
                    offset = rec.Width - return_rec.Width
            End Select
            ' When the items are wider than the container, clamping keeps the run starting at the
            ' left edge instead of moving it off to the left.
            If offset < 0 Then
                offset = 0
            End If
            Dim ii As Integer, alignedItem As ToolbarItem
            For ii = 0 To count - 1
                alignedItem = _items.Item(ii)
                If alignedItem.Enable Then
                    rec1 = LabelRecPlus(alignedItem.ControlRectangle, offset, rec)
                    alignedItem.ControlRectangle = rec1
                    If (rec1.X <= rec.Right AndAlso rec1.X >= rec.X) OrElse (rec1.Right >= rec.X AndAlso rec1.Right <= rec.Right) Then
                        DrawItem(g, rec1, alignedItem, Selected)
                    End If
                End If
            Next
            Return return_rec
        End Function

        ''' <summary>
        ''' Adds the horizontal offset xx and a vertical offset based on the container height.
        ''' Middle centers the item and Bottom aligns its bottom edge. For a container 40 high and
        ''' an item 24 high, Middle gives yy=8; Top rows leave Y unchanged.
        ''' </summary>
        Private Function LabelRecPlus(ByVal labelrecs As Rectangle, ByVal xx As Integer, ByVal containerrec As Rectangle) As Rectangle
            Dim rec As Rectangle = labelrecs
            Dim yy As Integer = 0
            Select Case _alignment
                Case ToolbarMode.MiddleLeft, ToolbarMode.MiddleCenter, ToolbarMode.MiddleRight
                    yy = (containerrec.Height - labelrecs.Height) \ 2
                Case ToolbarMode.BottomLeft, ToolbarMode.BottomCenter, ToolbarMode.BottomRight
                    yy = containerrec.Height - labelrecs.Height
            End Select
            rec.Location = New Point(rec.Location.X + xx, rec.Location.Y + yy)
            Return rec
        End Function

    End Class

    ''' <summary>
    ''' Stacks items top to bottom in store order.
    ''' </summary>
    Friend Class VerticalLayout
        Inherits ItemLayout

        Public Sub New()
            _orientation = ToolbarLayout.Vertical
        End Sub

        Public Overrides Function Arrange(ByVal g As Graphics, ByVal rec As Rectangle, ByVal zoom As Integer) As Rectangle
            ' Uses the two-pass method that applies _alignment.
            Return Me.ArrangeVerticalItems(g, rec, zoom)
        End Function

        Public Function ArrangeItemsLegacyVertical(ByVal g As Graphics, ByVal rec As Rectangle, ByVal zoom As Integer) As Rectangle
            ' The single-pass vertical counterpart of the legacy horizontal layout; zoom is
            ' subtracted from the start Y, moving every item up.
            Dim Selected As Boolean = False
            Dim size1 As Size
            Dim return_rec As New Rectangle(0, 0, rec.Width, 0)
            Dim startpoint As New Point(rec.Location.X, rec.Location.Y - zoom)
            Dim i As Integer, count As Integer = _items.Count
            For i = 0 To count - 1
                Dim item As ToolbarItem = _items.Item(i)
                If Not item.Enable Then
                    Continue For
                End If
                If Not _selectedItem Is Nothing Then
                    Selected = _selectedItem.Equals(item)
                End If
                If item.LabelImageScale = ItemStyle.Scaled Then
                    size1 = GetItemImageSize(item)
                    size1 = New Size(CInt(Fix(size1.Width * ToolbarControl.ScaleFactor.Width)), CInt(Fix(size1.Height * ToolbarControl.ScaleFactor.Height)))
                ElseIf item.LabelImageScale = ItemStyle.Original Then
                    size1 = GetItemImageSize(item)
                Else
                    size1 = item.LabelImageSize
                    size1 = New Size(CInt(Fix(size1.Width * ToolbarControl.ScaleFactor.Width)), CInt(Fix(size1.Height * ToolbarControl.ScaleFactor.Height)))
                End If
                Dim rec1 As New Rectangle(startpoint.X, startpoint.Y, size1.Width, size1.Height)
                item.ControlRectangle = rec1
                ' An item is drawn when its top or bottom edge lies within rec's vertical span.
                If (rec1.Y <= rec.Bottom AndAlso rec1.Y >= rec.Y) OrElse (rec1.Bottom >= rec.Y AndAlso rec1.Bottom <= rec.Bottom) Then
                    DrawItem(g, rec1, item, Selected)
                End If
                startpoint = New Point(rec1.X, rec1.Bottom)
                return_rec.Height = return_rec.Height + rec1.Height
            Next
            Return return_rec
        End Function

        ''' <summary>
        ''' Butun labellar alt alta cizilecektir.
        ''' </summary>
        Public Function ArrangeVerticalItems(ByVal g As Graphics, ByVal rec As Rectangle, ByVal zoom As Integer) As Rectangle
            ' The same two passes as the horizontal version with the axes swapped. Heights are
            ' summed first, then the Middle and Bottom alignments shift the whole column and
            ' LabelRecPlus positions each item across the width.
            Dim Selected As Boolean = False
            Dim size1 As Size
            Dim rec1 As Rectangle
            Dim return_rec As New Rectangle(0, 0, rec.Width, 0)
            Dim startpoint As New Point(rec.Location.X, rec.Location.Y - zoom)
            Dim i As Integer, count As Integer = _items.Count
            For i = 0 To count - 1
                Dim item As ToolbarItem = _items.Item(i)
                If Not item.Enable Then
                    Continue For
                End If
                If Not _selectedItem Is Nothing Then
                    Selected = _selectedItem.Equals(item)
                End If
                If item.LabelImageScale = ItemStyle.Scaled Then
                    size1 = GetItemImageSize(item)
                    size1 = New Size(CInt(Fix(size1.Width * ToolbarControl.ScaleFactor.Width)), CInt(Fix(size1.Height * ToolbarControl.ScaleFactor.Height)))
                ElseIf item.LabelImageScale = ItemStyle.Original Then
                    size1 = GetItemImageSize(item)
                Else
                    size1 = item.LabelImageSize
                    size1 = New Size(CInt(Fix(size1.Width * ToolbarControl.ScaleFactor.Width)), CInt(Fix(size1.Height * ToolbarControl.ScaleFactor.Height)))
                End If
                rec1 = New Rectangle(startpoint.X, startpoint.Y, size1.Width, size1.Height)
                item.ControlRectangle = rec1
                startpoint = New Point(rec1.X, rec1.Bottom)
                return_rec.Height = return_rec.Height + rec1.Height
            Next
            ' For a container height of 200 and a total of 120, Middle gives 40 and Bottom gives
            ' 80; a negative result is clamped to 0 below.
            Dim offset As Integer = 0
            Select Case _alignment
                Case ToolbarMode.MiddleLeft, ToolbarMode.MiddleCenter, ToolbarMode.MiddleRight
                    offset = (rec.Height - return_rec.Height) \ 2
                Case ToolbarMode.BottomLeft, ToolbarMode.BottomCenter, ToolbarMode.BottomRight
                    offset = rec.Height - return_rec.Height
            End Select
            If offset < 0 Then
                offset = 0
            End If
            Dim ii As Integer, alignedItem As ToolbarItem
            For ii = 0 To count - 1
                alignedItem = _items.Item(ii)
                If alignedItem.Enable Then
                    rec1 = LabelRecPlus(alignedItem.ControlRectangle, offset, rec)
                    alignedItem.ControlRectangle = rec1
                    If (rec1.Y <= rec.Bottom AndAlso rec1.Y >= rec.Y) OrElse (rec1.Bottom >= rec.Y AndAlso rec1.Bottom <= rec.Bottom) Then
                        DrawItem(g, rec1, alignedItem, Selected)
                    End If
                End If
            Next
            Return return_rec
        End Function

        ''' <summary>
        ''' Adds the vertical offset yy and a horizontal offset from the container width. Center
        ''' gives half the spare width, Right all of it, and Left none; a 24-wide item in a 40-wide
        ''' container at Center gets xx=8.
        ''' </summary>
        Private Function LabelRecPlus(ByVal labelrecs As Rectangle, ByVal yy As Integer, ByVal containerrec As Rectangle) As Rectangle
            Dim rec As Rectangle = labelrecs
            Dim xx As Integer = 0
            Select Case _alignment
                Case ToolbarMode.TopCenter, ToolbarMode.MiddleCenter, ToolbarMode.BottomCenter
                    xx = (containerrec.Width - labelrecs.Width) \ 2
                Case ToolbarMode.TopRight, ToolbarMode.MiddleRight, ToolbarMode.BottomRight
                    xx = containerrec.Width - labelrecs.Width
            End Select
            rec.Location = New Point(rec.Location.X + xx, rec.Location.Y + yy)
            Return rec
        End Function

    End Class

End Namespace
