Namespace DesignerSupport

    ''' <summary>
    ''' Nine positions inside an item, then the three shapes a button can be drawn in.
    ''' </summary>
    Public Enum ToolbarMode
        TopLeft
        TopCenter
        TopRight
        MiddleLeft
        MiddleCenter
        MiddleRight
        BottomLeft
        BottomCenter
        BottomRight
        Rectangle
        RoundRectangle
        Ellipse
    End Enum

    ''' <summary>
    ''' Chosen through ToolbarControl.Cloture_Option; OnPaint picks a VerticalLayout or a
    ''' HorizontalLayout from it.
    ''' </summary>
    Public Enum ToolbarLayout
        Horizontal
        Vertical
    End Enum

    Public Enum ItemStyle
        Image
        Text
        Scaled
        Original
    End Enum

    ''' <summary>
    ''' OnPaint sorts items by this value into two groups drawn separately, so a Right item is
    ''' placed with the far group whatever its position in ButtonCol.
    ''' </summary>
    Public Enum ItemAlignment
        Left
        Right
    End Enum

    ''' <summary>
    ''' One button of a ToolbarControl, or one tab of an ItemHost. Where the toolbar's name and the
    ''' layout's name mean the same thing they read and write one value.
    ''' </summary>
    Public Class ToolbarItem
        ''' <summary>
        ''' One bitmap backs m_Img_Up, LabelImage and LabelImageDisabled, so setting any of them
        ''' changes what the other two return.
        ''' </summary>
        Private _image As Bitmap
        Private _font As Font = Control.DefaultFont
        Private _foreColor As Color = Color.Black
        ''' <summary>
        ''' Starts at 75 by 25; Size and LabelImageSize both read and write this one value.
        ''' </summary>
        Private _size As New Size(75, 25)
        ''' <summary>
        ''' Shared by MemberType and LabelImageScale, starting as Text.
        ''' </summary>
        Private _style As ItemStyle = ItemStyle.Text
        ''' <summary>
        ''' DrawButtonFace fills an unselected item with this colour when no button image is drawn;
        ''' BorderColor writes the same field.
        ''' </summary>
        Private _backgroundColor As Color = Color.White
        ''' <summary>
        ''' Backs Enable as well as GetVisible and SetVisible, so all three read and write one flag.
        ''' </summary>
        Private _visible As Boolean = True

        Public Property Text As String
        Public Property Tips As String
        Public Property BackColor As Color = Color.Transparent
        Public Property involeBoutonFixe As Boolean
        ''' <summary>
        ''' Whether the item can be pressed; Enable decides whether it takes a place at all.
        ''' </summary>
        Public Property Enabled As Boolean = True
        Public Property Alignement As ItemAlignment = ItemAlignment.Left
        Public Property trackMousePress As Boolean = True
        ''' <summary>
        ''' Nothing draws the item in its bar's shape.
        ''' </summary>
        Public Property ButtonShape As ToolbarMode?
        Public Property Valeur_logique As Object
        Public Property LabelImagePosition As ToolbarMode = ToolbarMode.MiddleCenter
        Public Property TextAlignment As ToolbarMode = ToolbarMode.MiddleCenter
        Public Property ShowBorder As Boolean
        Public Property UseTransparentColor As Boolean
        Public Property StretchImage As Boolean
        ''' <summary>
        ''' HitTest matches clicks against this rectangle, so it must hold the item's drawn bounds
        ''' in client coordinates for a click to find the item.
        ''' </summary>
        Public Property ControlRectangle As Rectangle

        Public Property m_Img_Up As Bitmap
            Get
                Return _image
            End Get
            Set(ByVal value As Bitmap)
                _image = value
            End Set
        End Property

        Public Property LabelImage As Bitmap
            Get
                Return _image
            End Get
            Set(ByVal value As Bitmap)
                _image = value
            End Set
        End Property

        Public Property LabelImageDisabled As Bitmap
            Get
                Return _image
            End Get
            Set(ByVal value As Bitmap)
                _image = value
            End Set
        End Property

        Public Property m_Font As Font
            Get
                Return _font
            End Get
            Set(ByVal value As Font)
                _font = value
            End Set
        End Property

        Public Property TextFont As Font
            Get
                Return _font
            End Get
            Set(ByVal value As Font)
                _font = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(ByVal value As Color)
                _foreColor = value
            End Set
        End Property

        Public Property TextColor As Color
            Get
                Return _foreColor
            End Get
            Set(ByVal value As Color)
                _foreColor = value
            End Set
        End Property

        Public Property Size As Size
            Get
                Return _size
            End Get
            Set(ByVal value As Size)
                _size = value
            End Set
        End Property

        Public Property LabelImageSize As Size
            Get
                Return _size
            End Get
            Set(ByVal value As Size)
                _size = value
            End Set
        End Property

        Public Property MemberType As ItemStyle
            Get
                Return _style
            End Get
            Set(ByVal value As ItemStyle)
                _style = value
            End Set
        End Property

        Public Property LabelImageScale As ItemStyle
            Get
                Return _style
            End Get
            Set(ByVal value As ItemStyle)
                _style = value
            End Set
        End Property

        Public Property BackgroundColor As Color
            Get
                Return _backgroundColor
            End Get
            Set(ByVal value As Color)
                _backgroundColor = value
            End Set
        End Property

        Public Property BorderColor As Color
            Get
                Return _backgroundColor
            End Get
            Set(ByVal value As Color)
                _backgroundColor = value
            End Set
        End Property

        ''' <summary>
        ''' While False the item is skipped by HitTest, so clicks pass through to any item behind
        ''' it.
        ''' </summary>
        Public Property Enable As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
            End Set
        End Property

        Public Function GetVisible() As Boolean
            Return _visible
        End Function

        Public Sub SetVisible(ByVal value As Boolean)
            _visible = value
        End Sub
    End Class

    ''' <summary>
    ''' The ordered items of a toolbar or of a tab strip.
    ''' </summary>
    Public Class ItemStore
        ''' <summary>
        ''' The order here is the order OnPaint hands items to the layouts and the order HitTest
        ''' searches, so an earlier item wins where rectangles overlap.
        ''' </summary>
        Private _list As New List(Of ToolbarItem)

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ''' <summary>
        ''' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the underlying
        ''' list.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As ToolbarItem
            Get
                Return _list(index)
            End Get
        End Property

        Public Sub Add(ByVal item As ToolbarItem)
            _list.Add(item)
        End Sub

        Public Sub Clear()
            _list.Clear()
        End Sub

        ''' <summary>
        ''' index may run from 0 to Count; the toolbar's SelectedIndex is a bare position, so with 2
        ''' selected, an insert at 0 leaves 2 naming the item that was at 1.
        ''' </summary>
        Public Sub InsertLabelImages(ByVal index As Integer, ByVal item As ToolbarItem)
            _list.Insert(index, item)
        End Sub

        ''' <summary>
        ''' Removes only the first occurrence, compared by reference since ToolbarItem does not
        ''' override Equals; an item not in the store is ignored.
        ''' </summary>
        Public Sub RemoveLabelImages(ByVal item As ToolbarItem)
            _list.Remove(item)
        End Sub
    End Class

    ''' <summary>
    ''' A bar of ToolbarItems laid out and drawn through ItemLayout, items aligned Right packed at
    ''' the far end. A click on an item that can be pressed selects it.
    ''' </summary>
    Public Class ToolbarControl
        Inherits Control

        Public Shared ScaleFactor As SizeF = New SizeF(1, 1)

        Public Event SelectedIndexChanged As EventHandler

        ''' <summary>
        ''' The same store for the control's whole life; ButtonCol hands it out, so callers edit it
        ''' in place, and adding or removing items does not repaint by itself.
        ''' </summary>
        Private _items As New ItemStore
        Private _selectedIndex As Integer = -1
        Private _graphique As Boolean = True
        Private _layoutMode As ToolbarLayout = ToolbarLayout.Horizontal

        Public Property ButtonImageUp As Bitmap
        Public Property ButtonImageDown As Bitmap
        Public Property ButtonShape As ToolbarMode = ToolbarMode.Rectangle
        Public Property ReselectCurentItemOnClosing As Boolean
        Public Property Timer_Delais As Integer

        Public Sub New()
            ' All painting is left to OnPaint and double-buffered, which is why OnPaint clears the
            ' surface itself.
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            ' The bar does not take focus when clicked.
            SetStyle(ControlStyles.Selectable, False)
        End Sub

        Public ReadOnly Property ButtonCol As ItemStore
            Get
                Return _items
            End Get
        End Property

        Public Property Cloture_Option As ToolbarLayout
            Get
                Return _layoutMode
            End Get
            Set(ByVal value As ToolbarLayout)
                _layoutMode = value
                ' Repaints so OnPaint picks the matching layout class.
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' -1 selects nothing. Only a change raises SelectedIndexChanged.
        ''' </summary>
        Public Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(ByVal value As Integer)
                ' Invalidate runs before the equality test, so assigning the current index still
                ' repaints but raises no event; the value is not range-checked, and DrawButtonFace
                ' then shows no item as selected.
                Invalidate()
                If value = _selectedIndex Then Return
                _selectedIndex = value
                RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>
        ''' False draws the items plainly in their colours and shapes instead of the button images.
        ''' </summary>
        Public Sub SetGraphique(ByVal value As Boolean)
            _graphique = value
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.Clear(BackColor)
            ' Splits by Alignement into two new stores, keeping relative order: items A Left, B
            ' Right, C Left give near = A, C and far = B; positions in these stores differ from
            ' ButtonCol's, so HitTest and SelectedIndex use _items instead.
            Dim near As New ItemStore, far As New ItemStore
            For i As Integer = 0 To _items.Count - 1
                If _items(i).Alignement = ItemAlignment.Right Then far.Add(_items(i)) Else near.Add(_items(i))
            Next
            ' Each group is arranged over the whole ClientRectangle with its own alignment, the
            ' near group toward the start of the bar's axis and the far group toward its end.
            If _layoutMode = ToolbarLayout.Vertical Then
                Arrange(e.Graphics, New VerticalLayout, near, ToolbarMode.TopCenter)
                Arrange(e.Graphics, New VerticalLayout, far, ToolbarMode.BottomCenter)
            Else
                Arrange(e.Graphics, New HorizontalLayout, near, ToolbarMode.MiddleLeft)
                Arrange(e.Graphics, New HorizontalLayout, far, ToolbarMode.MiddleRight)
            End If
            ' The base call raises Paint after the items are drawn, so handlers draw on top of
            ' them.
            MyBase.OnPaint(e)
        End Sub

        Private Sub Arrange(ByVal g As Graphics, ByVal layout As ItemLayout, ByVal items As ItemStore, ByVal alignment As ToolbarMode)
            ' A fresh layout is fully configured before Arrange runs; DrawFace points at this
            ' control's DrawButtonFace so each item's face is drawn through it.
            layout.SetHost(Me)
            layout.SetItems(items)
            layout.SetAlignment(alignment)
            layout.DrawFace = AddressOf DrawButtonFace
            layout.Arrange(g, ClientRectangle, 0)
        End Sub

        ''' <summary>
        ''' Draws what stands behind an item's image: the bar's button image (the down one for the
        ''' selected item) while graphic drawing is on, else the item's shape in its colour.
        ''' </summary>
        Private Sub DrawButtonFace(ByVal g As Graphics, ByVal rec As Rectangle, ByVal item As ToolbarItem)
            ' Identity, not position, decides selection, so one item object added twice shows as
            ' selected at both places; the range test keeps an out-of-range SelectedIndex from
            ' throwing.
            Dim selected As Boolean = _selectedIndex >= 0 AndAlso _selectedIndex < _items.Count AndAlso _items(_selectedIndex) Is item
            Dim face As Bitmap = If(selected, ButtonImageDown, ButtonImageUp)
            ' A face image is used only while graphic drawing is on and the needed image exists; a
            ' missing down image makes only the selected item fall back to its shape.
            If _graphique AndAlso face IsNot Nothing Then
                g.DrawImage(face, rec)
                Return
            End If
            Dim r As Rectangle = rec
            ' Shrinks by one pixel on each side: a 75 by 25 rec at 0, 0 gives a 73 by 23 area at
            ' 1, 1.
            r.Inflate(-1, -1)
            ' The selected item is filled with its ForeColor, the others with BackgroundColor.
            Dim colour As Color = If(selected, item.ForeColor, item.BackgroundColor)
            Using b As New SolidBrush(colour)
                ' The item's own shape wins; Nothing takes the bar's ButtonShape, which starts as
                ' Rectangle, and Rectangle or any of the nine positions falls to the plain fill.
                Select Case If(item.ButtonShape, ButtonShape)
                    Case ToolbarMode.Ellipse
                        g.FillEllipse(b, r)
                    Case ToolbarMode.RoundRectangle
                        Using p As New Pen(colour)
                            ' Corner size is capped at 20 and at the area itself: 73 by 23 gives
                            ' 20 by 20, while 12 by 8 gives 12 by 8.
                            ItemLayout.DrawBorder(g, p, colour, r, New Size(Math.Min(20, r.Width), Math.Min(20, r.Height)))
                        End Using
                    Case Else
                        g.FillRectangle(b, r)
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' The item under the point among those laid out, or -1.
        ''' </summary>
        Friend Shared Function HitTest(ByVal items As ItemStore, ByVal location As Point) As Integer
            ' Returns the first item with Enable set whose rectangle holds the point, as a
            ' position in the store passed in.
            For i As Integer = 0 To items.Count - 1
                If items(i).Enable AndAlso items(i).ControlRectangle.Contains(location) Then Return i
            Next
            Return -1
        End Function

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            Dim index As Integer = HitTest(_items, e.Location)
            ' A hit on an item that cannot be pressed, or does not track presses, leaves the
            ' selection as it is.
            If index >= 0 AndAlso _items(index).Enabled AndAlso _items(index).trackMousePress Then
                SelectedIndex = index
            End If
            MyBase.OnMouseClick(e)
        End Sub
    End Class

End Namespace
