' Draws a keyboard-style pad of keys onto a Graphics surface and tracks which key the mouse is
' pressing. The layout mode decides the rendering: picture mode copies pressed-key areas from a
' second bitmap over the skin bitmap, while the other modes paint each key's fill, border and
' text. Size changes raise ResizeRequired and appearance changes raise RefreshRequired; per-key
' refresh requests from the key collection are re-raised as the pad's own event. The host is
' expected to call Paint for drawing and PressKeyAt and ReleaseKeyAt in mouse order. The shared
' ShowGrid and UseImageAttributes flags affect every pad at once.
Imports App.Resources2

Namespace Keyboard

Public Class KeyPad : Implements IDisposable

#Region "Constructors"

    ''' <summary>
    ''' Starts with an empty key collection, a zero text offset and the unscaled default size of 240
    ''' by 100, in the default layout mode.
    ''' </summary>
    Public Sub New()

        ' The initial name comes from ProcessMemoryHelper.ReadEncodedString, so ToString returns
        ' that value until Name is reassigned.
        Me._name = ProcessMemoryHelper.ReadEncodedString(14162)
        ' The handler attached just below is moved to any collection later assigned through Keys,
        ' so the pad only ever listens to its current collection.
        _keyList = New KeyRowCollection
        TextOffset = New Point(0, 0)

        ' Add a handler.
        AddHandler _keyList.RefreshKeyRequired, AddressOf KeyList_RefreshKeyRequired

    End Sub

#End Region

    ''' <summary>
    ''' Releases the resources of the key pad.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        ' When ProcessMemoryHelper.MatchesSignature(272) returns True, the method returns at once
        ' and none of the bitmaps or keys are released.
        If ProcessMemoryHelper.MatchesSignature(272) Then
            Exit Sub
        End If

        ' The pad disposes the bitmaps assigned to NormalImage and PressedImage, so callers must
        ' not keep using them after disposal. Each field is set to Nothing, so a second Dispose
        ' call skips it.
        If Not Me._pictureOnSkin Is Nothing Then
            Me._pictureOnSkin.Dispose()
            Me._pictureOnSkin = Nothing
        End If

        If Not Me._pictureAboveSkin Is Nothing Then
            Me._pictureAboveSkin.Dispose()
            Me._pictureAboveSkin = Nothing
        End If

        If Not Me._pictureAboveSkinNoKey Is Nothing Then
            Me._pictureAboveSkinNoKey.Dispose()
            Me._pictureAboveSkinNoKey = Nothing
        End If

        ' Every non-null key is disposed before the list is emptied, so after Dispose the
        ' collection is still usable but holds no keys.
        If Not Me._keyList Is Nothing Then
            Dim ctmKey As KeyButton
            Dim i As Integer

            For i = 0 To Me._keyList.Count - 1
                ctmKey = _keyList.Item(i)
                If Not ctmKey Is Nothing Then
                    ctmKey.Dispose()
                    ctmKey = Nothing
                End If
            Next
            Me._keyList.Clear()
        End If

    End Sub

#Region "Properties"

    ''' <summary>
    ''' Gets or sets the skin that owns the keys.
    ''' </summary>
    Friend Property Skin() As IRefreshable
        Get
            Return Me._skin
        End Get
        Set(ByVal Value As IRefreshable)
            ' Setting the skin also hands it to the current key collection as owner; a collection
            ' assigned later through Keys receives it as well.
            Me._skin = Value
            Me._keyList._owner = Me._skin
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value that indicates whether enable to draw the text of the keys on the skin.
    ''' </summary>
    Public Property EnableTextOnSkin() As Boolean
        Get
            Return Me._enableTextOnSkin
        End Get
        Set(ByVal Value As Boolean)

            ' No event is raised when the value is unchanged.
            If Me._enableTextOnSkin <> Value Then

                Me._enableTextOnSkin = Value

                ' Only the picture-mode text pass reads this flag, so other layouts need no
                ' redraw.
                If Me._layoutMode = KeyboardLayout.PictureMode Then
                    Me.RequestRedraw()
                End If

            End If

        End Set
    End Property

    ''' <summary>
    ''' Returns True only when the flag is set, so the False default is never serialized.
    ''' </summary>
    Protected Overridable Function ShouldSerializeEnableTextOnSkin() As Boolean

        Return Me._enableTextOnSkin

    End Function

    ''' <summary>
    ''' Gets or sets a value of the name of the key pad.
    ''' </summary>
    Public Property Name() As String
        Get
            Return Me._name
        End Get
        Set(ByVal Value As String)

            Me._name = Value

        End Set
    End Property

    ''' <summary>
    ''' A null or empty name is not serialized; any other value is.
    ''' </summary>
    Protected Overridable Function ShouldSerializeName() As Boolean

        If Me._name Is Nothing OrElse Me._name.Length = 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Gets or sets a value of the key list
    ''' </summary>
    Public Property Keys() As KeyRowCollection
        Get
            Return Me._keyList
        End Get
        Set(ByVal Value As KeyRowCollection)
            ' The handler is moved from the old collection to the new one, and the skin is passed
            ' on as owner. Assigning Nothing makes the owner assignment throw a
            ' NullReferenceException after the old handler is already removed.
            RemoveHandler Me._keyList.RefreshKeyRequired, AddressOf KeyList_RefreshKeyRequired
            Me._keyList = Value
            Me._keyList._owner = Me._skin
            AddHandler Me._keyList.RefreshKeyRequired, AddressOf KeyList_RefreshKeyRequired
        End Set
    End Property

    ''' <summary>
    ''' Reports False for a missing or empty key collection, True once it holds at least one key.
    ''' </summary>
    Protected Overridable Function ShouldSerializeKeyList() As Boolean

        If Me._keyList Is Nothing OrElse Me._keyList.Count = 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Gets the scaled width of the key pad, or sets its unscaled width.
    ''' </summary>
    Public Property Width() As Integer
        Get
            ' The pad stores an unscaled width and reports it scaled, truncated: 240 at a scale of
            ' 1.25 reads as 300. A value that is set is therefore read back unchanged only at
            ' scale 1.
            Return CInt(Fix(Me._width * KeyButton._scaleFactor.Width))
        End Get
        Set(ByVal Value As Integer)

            ' ResizeRequired is raised only when the stored width changes.
            If Me._width <> Value Then
                Me._width = Value

                Me.OnResizeRequired()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Width and Height are always serialized, even at their defaults.
    ''' </summary>
    Protected Overridable Function ShouldSerializeWidth() As Boolean

        Return True

    End Function

    ''' <summary>
    ''' Gets the scaled height of the key pad, or sets its unscaled height.
    ''' </summary>
    Public Property Height() As Integer
        Get
            ' The stored unscaled height is scaled and truncated: 100 at a scale of 1.33 reads as
            ' 133.
            Return CInt(Fix(Me._height * KeyButton._scaleFactor.Height))
        End Get
        Set(ByVal Value As Integer)

            If Me._height <> Value Then
                Me._height = Value

                Me.OnResizeRequired()
            End If

        End Set
    End Property

    Protected Overridable Function ShouldSerializeHeight() As Boolean

        Return True

    End Function

    ''' <summary>
    ''' Always False, so no pressed text offset is ever serialized.
    ''' </summary>
    Protected Overridable Function ShouldSerializePressedTextOffset() As Boolean

        Return False

    End Function

    ''' <summary>
    ''' Gets or sets the picture drawn as the skin in picture mode.
    ''' </summary>
    Public Property NormalImage() As Bitmap
        Get
            Return Me._pictureOnSkin
        End Get
        Set(ByVal Value As Bitmap)
            ' The old bitmap is not disposed here; a redraw is requested at once.
            Me._pictureOnSkin = Value
            Me.RequestRedraw()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the picture drawn over pressed keys in picture mode.
    ''' </summary>
    Public Property PressedImage() As Bitmap
        Get
            Return Me._pictureAboveSkin
        End Get
        Set(ByVal Value As Bitmap)
            Me._pictureAboveSkin = Value

            ' Drops the cached copy of the previous pressed picture so the next picture-mode paint
            ' rebuilds it from the new bitmap. No redraw is requested.
            If Not Me._pictureAboveSkinNoKey Is Nothing Then
                Me._pictureAboveSkinNoKey.Dispose()
                Me._pictureAboveSkinNoKey = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value that indicates the layout behavior of the key pad.
    ''' </summary>
    Public Property Layout() As KeyboardLayout
        Get
            Return Me._layoutMode
        End Get
        Set(ByVal Value As KeyboardLayout)

            If Me._layoutMode <> Value Then

                Me._layoutMode = Value
                Me.RequestRedraw()
            End If

        End Set
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' Re-raised from the key collection's event with the same arguments, but with the pad as
    ''' sender.
    ''' </summary>
    Friend Event RefreshKeyRequired As ProgressHandler

    Protected Overridable Sub OnRefreshKeyRequired(ByVal e As KeyItemEventArgs)

        RaiseEvent RefreshKeyRequired(Me, e)

    End Sub

    Friend Event RefreshRequired As EventHandler

    Protected Overridable Sub OnRefreshRequired()

        RaiseEvent RefreshRequired(Me, EventArgs.Empty)

    End Sub

    Friend Event ResizeRequired As EventHandler

    Protected Overridable Sub OnResizeRequired()

        RaiseEvent ResizeRequired(Me, EventArgs.Empty)

    End Sub

    Private Sub KeyList_RefreshKeyRequired(ByVal sender As Object, ByVal e As KeyItemEventArgs)

        OnRefreshKeyRequired(e)

    End Sub

#End Region

#Region "Painting"

    ''' <summary>
    ''' Dispatches on the layout mode; any value other than the three named modes is drawn by
    ''' DrawDefaultMode.
    ''' </summary>
    Friend Sub Paint(ByVal g As Graphics, ByVal r As Rectangle)

        Select Case Me._layoutMode
            Case KeyboardLayout.PictureMode

                DrawPictureMode(g, r)

            Case KeyboardLayout.BasicMode

                DrawBasicMode(g, r)

            Case KeyboardLayout.KeysMode

                DrawKeysMode(g, r)

            Case Else

                DrawDefaultMode(g, r)

        End Select

    End Sub

    ''' <summary>
    ''' Keys are drawn in list order, so a later key overlapping an earlier one paints over it; the
    ''' grid overlay from DrawBorder comes last.
    ''' </summary>
    Private Sub DrawKeysMode(ByVal g As Graphics, ByVal r As Rectangle)

        If Me._keyList Is Nothing OrElse Me._keyList.Count = 0 Then
            Exit Sub

        End If

        Dim i As Integer
        Dim cnt As Integer
        Dim k As KeyButton

        cnt = Me._keyList.Count

        For i = 0 To cnt - 1
            k = Me._keyList.Item(i)

            If Not k Is Nothing Then
                DrawKey(g, k)

            End If
        Next

        DrawBorder(g)

    End Sub

    Private Sub DrawKey(ByVal g As Graphics, ByVal ctmKey As KeyButton)

        If ProcessMemoryHelper.MatchesSignature(276) Then Exit Sub

        Dim textColor As Color

        ' Pressed keys use the selected text colour; the fill below swaps gradient colours instead
        ' of using a selected back colour.
        textColor = If(ctmKey.IsPressed = True, ctmKey.SelectedForeColor, ctmKey.ForeColor)

        Dim r2 As Rectangle = ctmKey.Bounds
        ' Shrinks the key by one pixel on each side: bounds (10,10,40,30) become (11,11,38,28),
        ' and the gradient fills only that inner area.
        r2.Inflate(-1, -1)

        ' Draw gradient region
        Dim g2 As New KeyColorScheme(ctmKey.Gradient.GetPrimaryColor(), ctmKey.Gradient.GetSecondaryColor(), ctmKey.Gradient.GetFillStyle())


        If g2 Is Nothing Then
            Using bsh As New SolidBrush(ctmKey.BackColor)

                g.FillRectangle(bsh, ctmKey.Bounds)

            End Using
        Else
            Dim tempColor As Color

            ' Swapping primary and secondary colours reverses the gradient direction, which is how
            ' a pressed key is shown.
            If ctmKey.IsPressed Then
                tempColor = g2.GetPrimaryColor()
                g2.SetPrimaryColor(g2.GetSecondaryColor())
                g2.SetSecondaryColor(tempColor)
            End If

            KeyGradientRenderer.DrawKeyGradient(g, r2, g2)

        End If


        ' Draw border
        Using p As New Pen(ctmKey.BorderColor)
            ' The four lines trace the outermost pixel ring of the key bounds but leave out the
            ' corners: for bounds (10,10,40,30) the top runs at y=10 from x=11 to 48 and the right
            ' at x=49, the last column inside the bounds.
            g.DrawLine(p, r2.X, r2.Y - 1, r2.X + r2.Width - 1, r2.Y - 1)
            g.DrawLine(p, r2.X, r2.Y + r2.Height, r2.X + r2.Width - 1, r2.Y + r2.Height)
            g.DrawLine(p, r2.X - 1, r2.Y, r2.X - 1, r2.Y + r2.Height - 1)
            g.DrawLine(p, r2.X + r2.Width, r2.Y, r2.X + r2.Width, r2.Y + r2.Height - 1)
        End Using


        ' Draw Text
        Dim rf As RectangleF = ctmKey.Bounds

        DrawTextOnSkin(g, ctmKey.Text, ctmKey.Font, textColor, rf, ctmKey.Alignment)

        ' Draw inner rectangle
        DrawBorderRectangle(g, ctmKey.InnerRectangle)

    End Sub

    ''' <summary>
    ''' Same loop as keys mode, but each key gets a two-tone fill from DrawKeyRectangle instead of a
    ''' gradient.
    ''' </summary>
    Private Sub DrawBasicMode(ByVal g As Graphics, ByVal r As Rectangle)

        Dim i As Integer
        Dim cnt As Integer
        Dim k As KeyButton

        If Me._keyList Is Nothing OrElse Me._keyList.Count = 0 Then Exit Sub

        cnt = Me._keyList.Count

        For i = 0 To cnt - 1

            k = Me._keyList.Item(i)
            If Not k Is Nothing Then
                DrawKeyRectangle(g, k)

            End If
        Next

        DrawBorder(g)

    End Sub

    Private Sub DrawKeyRectangle(ByVal g As Graphics, ByVal ctmKey As KeyButton)

        If ProcessMemoryHelper.MatchesSignature(280) Then Exit Sub

        Dim textColor As Color
        Dim fillColor As Color

        textColor = If(ctmKey.IsPressed = True, ctmKey.SelectedForeColor, ctmKey.ForeColor)
        ' The pressed state picks both the fill and the text colour, unlike DrawKey, which uses
        ' the gradient.
        fillColor = If(ctmKey.IsPressed = True, ctmKey.SelectedBackColor, ctmKey.BackColor)

        Dim r2 As Rectangle = ctmKey.Bounds
        r2.Inflate(-1, -1)

        ' Fills only the one-pixel-inset rectangle; the border lines below cover the ring around
        ' it.
        KeyGradientRenderer.DrawKeyTwoToneGradient(g, fillColor, r2)

        Using p As New Pen(ctmKey.BorderColor)
            g.DrawLine(p, r2.X, r2.Y - 1, r2.X + r2.Width - 1, r2.Y - 1)
            g.DrawLine(p, r2.X, r2.Y + r2.Height, r2.X + r2.Width - 1, r2.Y + r2.Height)
            g.DrawLine(p, r2.X - 1, r2.Y, r2.X - 1, r2.Y + r2.Height - 1)
            g.DrawLine(p, r2.X + r2.Width, r2.Y, r2.X + r2.Width, r2.Y + r2.Height - 1)
        End Using


        ' Draw Text
        Dim rf As RectangleF = ctmKey.Bounds

        DrawTextOnSkin(g, ctmKey.Text, ctmKey.Font, textColor, rf, ctmKey.Alignment)

        ' Draw inner rectangle
        DrawBorderRectangle(g, ctmKey.InnerRectangle)

    End Sub

    ''' <summary>
    ''' Draws possibly multi-line text clipped to r and aligned inside it, using a copy of the given
    ''' font that is disposed afterwards.
    ''' </summary>
    Private Sub DrawTextOnSkin(ByVal g As Graphics, ByVal s As String, ByVal ft As Font, _
        ByVal c As Color, ByVal r As RectangleF, ByVal ta As ButtonShape)

        ' Text is drawn only when ProcessMemoryHelper.MatchesSignature(284) returns True;
        ' otherwise nothing happens. Null or empty text also draws nothing.
        If ProcessMemoryHelper.MatchesSignature(284) Then

            If s Is Nothing OrElse s.Length = 0 Then Exit Sub

            Dim ft2 As New Font(ft.Name, ft.Size, ft.Style)
            Dim clipold As Region = g.Clip
            Dim clipnw As New Region(New Rectangle(CInt(Fix(r.X)), CInt(Fix(r.Y)), CInt(Fix(r.Width)), CInt(Fix(r.Height))))
            g.Clip = clipnw

            Dim bsh As New SolidBrush(c)

            Dim newtext() As String

            ' When the text contains the string from ReadEncodedString(14178), the string from
            ' ReadEncodedString(14186) is replaced by the one from ReadEncodedString(14194), and
            ' the result is split on backslashes into separate lines. Otherwise the text stays one
            ' line.
            If s.IndexOf(ProcessMemoryHelper.ReadEncodedString(14178)) > -1 Then
                Dim newstr As String

                newstr = s.Replace(ProcessMemoryHelper.ReadEncodedString(14186), ProcessMemoryHelper.ReadEncodedString(14194))
                newtext = newstr.Split(CChar("\"))

            Else
                ReDim newtext(0)
                newtext(0) = s
            End If

            Dim sf As SizeF

            sf = New SizeF(0, 0)

            Dim maxWidth, maxHeight As Single

            maxWidth = 0
            maxHeight = 0

            Dim i As Integer

            ' Finds the widest and the tallest line; every line is then given the tallest line's
            ' height.
            For i = 0 To newtext.Length - 1

                sf = g.MeasureString(newtext(i), ft2)

                If maxWidth < sf.Width Then
                    maxWidth = sf.Width
                End If
                If maxHeight < sf.Height Then
                    maxHeight = sf.Height
                End If
            Next

            Dim sf2 As New SizeF(maxWidth, maxHeight * newtext.Length)
            Dim s2 As New Size(CInt(Fix(r.Width)), CInt(Fix(r.Height)))

            Dim x As Integer
            Dim y As Integer

            ' The block is positioned against the truncated size of r, not its position; the
            ' offsets are added to r's origin below.
            GetTextAlignmentOffset(ta, sf2, s2, x, y)

            ' Each line gets a rectangle as wide as the block plus one pixel and exactly one line
            ' high, so lines wider than the key are cut off by the clip.
            Dim fillRectangle As Rectangle = New Rectangle(CInt(Fix(r.X)) + x, CInt(Fix(r.Y)) + y, CInt(Fix(sf2.Width)) + 1, CInt(Fix(sf2.Height)) + 1)
            fillRectangle.Height = CInt(Fix(maxHeight))

            ' Lines are stacked downward by the truncated maxHeight, so a fractional line height
            ' drifts by up to one pixel per line.
            For i = 0 To newtext.Length - 1

                g.DrawString(newtext(i), ft2, bsh, fillRectangle)

                fillRectangle.Y += CInt(Fix(maxHeight))

            Next

            ' The earlier clip is restored before the temporary region, brush and font are
            ' disposed.
            g.Clip = clipold
            clipold.Dispose()

            clipnw.Dispose()
            clipnw = Nothing

            bsh.Dispose()
            bsh = Nothing

            ft2.Dispose()
            ft2 = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Computes where a text block of textSize goes inside areaSize. Top and left edges use a fixed
    ''' inset of 1; right and bottom edges use the margin of 2.
    ''' </summary>
    Private Sub GetTextAlignmentOffset(ByVal ta As ButtonShape, ByVal textSize As SizeF, ByVal areaSize As Size, _
        ByRef x As Integer, ByRef y As Integer)

        ' When ProcessMemoryHelper.MatchesSignature(288) returns True, x and y keep the values
        ' passed in, which are 0 from DrawTextOnSkin.
        If ProcessMemoryHelper.MatchesSignature(288) Then Exit Sub

        Dim marginX As Integer = 2
        Dim marginY As Integer = 2

        Select Case ta
            Case ButtonShape.TopLeft
                y = 1
                x = 1
            Case ButtonShape.TopCenter
                y = 1
                ' Centring truncates the gap, then halves it by integer division: area 40 and text
                ' 20.6 give Fix(19.4)=19, then 9.
                x = CInt(Fix(areaSize.Width - textSize.Width)) \ 2
            Case ButtonShape.TopRight
                y = 1
                ' Right alignment leaves the margin: 40 - 20.6 truncates to 19, minus 2 gives 17.
                ' Text wider than the area gives a negative offset.
                x = CInt(Fix(areaSize.Width - textSize.Width)) - marginX
            Case ButtonShape.MiddleLeft
                y = CInt(Fix(areaSize.Height - textSize.Height)) \ 2
                x = 1
            Case ButtonShape.MiddleCenter
                x = CInt(Fix(areaSize.Width - textSize.Width)) \ 2
                y = CInt(Fix(areaSize.Height - textSize.Height)) \ 2
            Case ButtonShape.MiddleRight
                y = CInt(Fix(areaSize.Height - textSize.Height)) \ 2
                x = CInt(Fix(areaSize.Width - textSize.Width)) - marginX
            Case ButtonShape.BottomLeft
                y = CInt(Fix(areaSize.Height - textSize.Height)) - marginY
                x = 1
            Case ButtonShape.BottomCenter
                y = CInt(Fix(areaSize.Height - textSize.Height)) - marginY
                x = CInt(Fix(areaSize.Width - textSize.Width)) \ 2
            Case ButtonShape.BottomRight
                y = CInt(Fix(areaSize.Height - textSize.Height)) - marginY
                x = CInt(Fix(areaSize.Width - textSize.Width)) - marginX
            ' Any alignment not listed is centred both ways, the same as MiddleCenter.
            Case Else
                x = CInt(Fix(areaSize.Width - textSize.Width)) \ 2
                y = CInt(Fix(areaSize.Height - textSize.Height)) \ 2
        End Select

    End Sub

    ''' <summary>
    ''' Draws the skin bitmap, then over each pressed key the matching area of the pressed picture,
    ''' then key text and the grid overlay.
    ''' </summary>
    Private Sub DrawPictureMode(ByVal g As Graphics, ByVal r As Rectangle)

        ' Picture mode draws only when ProcessMemoryHelper.MatchesSignature(292) returns True, and
        ' only if a normal image is set.
        If ProcessMemoryHelper.MatchesSignature(292) Then

            If Me.NormalImage Is Nothing Then Exit Sub

            ' Without image attributes the skin is drawn at its own size at the origin; with them
            ' it is stretched to fill r.
            If KeyPad.UseImageAttributes = False Then
                g.DrawImage(Me._pictureOnSkin, 0, 0)
            Else

                Dim ia As New Imaging.ImageAttributes

                g.DrawImage(Me._pictureOnSkin, r, 0, 0, Me._pictureOnSkin.Width, Me._pictureOnSkin.Height, GraphicsUnit.Pixel, ia)
                ia.Dispose()

            End If

            ' Draw pressed keys
            If Not Me.PressedImage Is Nothing Then

                ' The cached pressed picture is built only the first time a key is found pressed;
                ' if no key is pressed it is never created.
                Dim ia2 As New Imaging.ImageAttributes
                Dim cnt As Integer = Me._keyList.Count
                Dim i As Integer

                For i = 0 To cnt - 1

                    Dim k As KeyButton = Me._keyList.Item(i)

                    If k.IsPressed Then

                        Dim x, y, keyWidth, keyHeight As Integer

                        x = k.Bounds.X
                        y = k.Bounds.Y
                        keyWidth = k.Bounds.Width
                        keyHeight = k.Bounds.Height

                        ' The cache is rebuilt only after PressedImage is set; a later paint with
                        ' a different r reuses the copy made for the earlier one.
                        If Me._pictureAboveSkinNoKey Is Nothing Then

                            Me._pictureAboveSkinNoKey = CreatePictureAdjustedTo(Me._pictureAboveSkin, r)

                        End If

                        ' Source and destination use the same key bounds, so the pressed picture
                        ' must line up pixel for pixel with the drawn skin for the copied patch to
                        ' match the key.
                        g.DrawImage(Me._pictureAboveSkinNoKey, k.Bounds, x, y, keyWidth, keyHeight, GraphicsUnit.Pixel, ia2)

                    End If

                Next
                ia2.Dispose()

            End If

            ' DrawTextOnSkinEx adds text only when enabled and the grid is off; DrawBorder adds
            ' the grid, with its own text, only when the grid is on. So text is drawn once either
            ' way.
            Me.DrawTextOnSkinEx(g)
            Me.DrawBorder(g)

        End If

    End Sub

    ''' <summary>
    ''' Returns a new bitmap that the caller owns: a stretched copy of pic when image attributes are
    ''' on, otherwise a same-size copy.
    ''' </summary>
    Private Function CreatePictureAdjustedTo(ByVal pic As Bitmap, ByVal r As Rectangle) As Bitmap

        Dim newPicture As Bitmap
        Dim g As Graphics = Nothing

        ' The new bitmap has r's size, and pic is drawn into it at r's position and size.
        If KeyPad.UseImageAttributes Then

            ' Adjust the picture by stretching it
            newPicture = New Bitmap(r.Width, r.Height)
            g = Graphics.FromImage(newPicture)

            Dim ia As New Imaging.ImageAttributes
            g.DrawImage(pic, r, 0, 0, pic.Width, pic.Height, GraphicsUnit.Pixel, ia)
            ia.Dispose()

        Else

            ' Without image attributes no Graphics is created, so the disposal step below is
            ' skipped.
            newPicture = New Bitmap(pic)

        End If

        ' Dispose
        If g IsNot Nothing Then
            g.Dispose()
            g = Nothing
        End If

        Return newPicture


    End Function

    ''' <summary>
    ''' Draws every key's text in picture mode using its normal fore colour, not the selected one.
    ''' </summary>
    Private Sub DrawTextOnSkinEx(ByVal g As Graphics)

        ' When ProcessMemoryHelper.MatchesSignature(296) returns True, no text is drawn.
        If ProcessMemoryHelper.MatchesSignature(296) Then Exit Sub

        ' Skipped when text is disabled, when the grid is shown (DrawBorder then draws the text),
        ' or outside picture mode.
        If Not Me._enableTextOnSkin OrElse KeyPad.ShowGrid OrElse Me._layoutMode <> KeyboardLayout.PictureMode Then Exit Sub

        Dim i As Integer
        Dim cnt As Integer = Me._keyList.Count

        For i = 0 To cnt - 1

            Dim k As KeyButton

            k = Me._keyList.Item(i)

            Dim rd As RectangleF = k.Bounds

            ' Only pressed keys are shifted, by TextOffset: with an offset of (1,1) a pressed
            ' key's text moves one pixel right and down to follow the pressed picture.
            If k.IsPressed Then

                rd.X += Me.TextOffset.X
                rd.Y += Me.TextOffset.Y

            End If

            ' Draw text
            Me.DrawTextOnSkin(g, k.Text, k.Font, k.ForeColor, rd, k.Alignment)

        Next

    End Sub

    ''' <summary>
    ''' Draws a grid overlay of key outlines, text and inner rectangles, only while the shared
    ''' ShowGrid flag is on.
    ''' </summary>
    Private Sub DrawBorder(ByVal g As Graphics)

        ' When ProcessMemoryHelper.MatchesSignature(300) returns True, no grid is drawn.
        If ProcessMemoryHelper.MatchesSignature(300) Then
            Exit Sub

        End If


        Dim i As Integer
        Dim cnt As Integer
        Dim k As KeyButton

        If KeyPad.ShowGrid Then

            cnt = Me._keyList.Count

            For i = 0 To cnt - 1

                k = Me._keyList.Item(i)

                Dim p As New Pen(k.BorderColor, k.BorderWidth)
                g.DrawRectangle(p, k.Bounds)

                ' Draw text
                Dim rd As RectangleF = k.Bounds

                ' Basic and keys modes have already drawn each key's text, so it is repeated only
                ' for picture and default modes.
                If Me.Layout <> KeyboardLayout.BasicMode AndAlso Me.Layout <> KeyboardLayout.KeysMode Then
                    DrawTextOnSkin(g, k.Text, k.Font, k.ForeColor, rd, k.Alignment)

                End If

                ' Draw border rectangle
                DrawBorderRectangle(g, k.InnerRectangle)

                p.Dispose()

            Next

        End If

    End Sub

    ''' <summary>
    ''' Unlike the other modes this draws no grid overlay. An empty collection draws nothing, but a
    ''' null collection throws.
    ''' </summary>
    Private Sub DrawDefaultMode(ByVal g As Graphics, ByVal r As Rectangle)

        Dim i As Integer
        Dim cnt As Integer
        Dim k As KeyButton

        cnt = Me._keyList.Count

        For i = 0 To cnt - 1

            k = Me._keyList.Item(i)
            If Not k Is Nothing Then
                DrawDefaultKey(g, k)

            End If
        Next

    End Sub

    ''' <summary>
    ''' Fills the whole key bounds, then adds a border chosen by BorderStyle, then text and the
    ''' inner rectangle.
    ''' </summary>
    Private Sub DrawDefaultKey(ByVal g As Graphics, ByVal ctmKey As KeyButton)

        ' When ProcessMemoryHelper.MatchesSignature(304) returns True, the key is not drawn.
        If ProcessMemoryHelper.MatchesSignature(304) Then Exit Sub

        Dim textColor As Color
        Dim fillColor As Color

        textColor = If(ctmKey.IsPressed = True, ctmKey.SelectedForeColor, ctmKey.ForeColor)
        fillColor = If(ctmKey.IsPressed = True, ctmKey.SelectedBackColor, ctmKey.BackColor)

        Using bsh As New SolidBrush(fillColor)

            g.FillRectangle(bsh, ctmKey.Bounds)

        End Using

        ' Draw border
        Dim p As Pen

        ' FixedSingle draws a plain outline at the key's border width, Fixed3D a bevel, and any
        ' other style no border.
        If ctmKey.BorderStyle = BorderStyle.FixedSingle Then
            p = New Pen(ctmKey.BorderColor, ctmKey.BorderWidth)
            g.DrawRectangle(p, ctmKey.Bounds)
            p.Dispose()
        ElseIf ctmKey.BorderStyle = BorderStyle.Fixed3D Then
            Draw3DBorder(g, ctmKey)
        End If

        ' Draw Text
        Dim rf As RectangleF = ctmKey.Bounds

        DrawTextOnSkin(g, ctmKey.Text, ctmKey.Font, textColor, rf, ctmKey.Alignment)

        ' Draw inner rectangle
        DrawBorderRectangle(g, ctmKey.InnerRectangle)

    End Sub

    ''' <summary>
    ''' Draws a sunken bevel: mid and dark grey lines along the top and left, white and light grey
    ''' along the bottom and right.
    ''' </summary>
    Private Shared Sub Draw3DBorder(ByVal g As Graphics, ByVal ctmKey As KeyButton)

        ' When ProcessMemoryHelper.MatchesSignature(308) returns True, no bevel is drawn.
        If ProcessMemoryHelper.MatchesSignature(308) Then Exit Sub

        Dim lightColor As Color = Color.FromArgb(227, 227, 227)
        Dim darkColor As Color = Color.FromArgb(106, 106, 106)
        Dim midColor As Color = Color.FromArgb(166, 166, 166)

        Dim whitePen As New Pen(Color.White, 1.0F)
        Dim lightPen As New Pen(lightColor, 1.0F)
        Dim darkPen As New Pen(darkColor, 1.0F)
        Dim midPen As New Pen(midColor, 1.0F)

        ' Top
        Dim x1 As Integer = ctmKey.Bounds.X
        Dim y1 As Integer = ctmKey.Bounds.Y
        Dim x2 As Integer = ctmKey.Bounds.X + ctmKey.Bounds.Width - 1
        Dim y2 As Integer = ctmKey.Bounds.Y

        ' The outer line sits on the key's edge and the inner one a pixel inside it, shortened by
        ' one at each end.
        g.DrawLine(midPen, x1, y1, x2, y2)
        g.DrawLine(darkPen, x1 + 1, y1 + 1, x2 - 1, y2 + 1)

        ' Bottom
        x1 = ctmKey.Bounds.X
        y1 = ctmKey.Bounds.Y + ctmKey.Bounds.Height
        x2 = ctmKey.Bounds.X + ctmKey.Bounds.Width
        y2 = ctmKey.Bounds.Y + ctmKey.Bounds.Height

        ' The bottom and right outer lines lie at Y+Height and X+Width, one pixel outside the
        ' bounds: for bounds (0,0,40,30) the white bottom line is at y=30.
        g.DrawLine(whitePen, x1, y1, x2, y2)
        g.DrawLine(lightPen, x1 + 1, y1 - 1, x2 - 1, y2 - 1)

        ' Left
        x1 = ctmKey.Bounds.X
        y1 = ctmKey.Bounds.Y
        x2 = ctmKey.Bounds.X
        y2 = ctmKey.Bounds.Y + ctmKey.Bounds.Height - 1

        g.DrawLine(midPen, x1, y1, x2, y2)
        g.DrawLine(darkPen, x1 + 1, y1 + 1, x2 + 1, y2 - 1)

        ' Right
        x1 = ctmKey.Bounds.X + ctmKey.Bounds.Width
        y1 = ctmKey.Bounds.Y
        x2 = ctmKey.Bounds.X + ctmKey.Bounds.Width
        y2 = ctmKey.Bounds.Y + ctmKey.Bounds.Height

        g.DrawLine(whitePen, x1, y1, x2, y2)
        g.DrawLine(lightPen, x1 - 1, y1 + 1, x2 - 1, y2 - 1)

        whitePen.Dispose()
        lightPen.Dispose()
        darkPen.Dispose()
        midPen.Dispose()

    End Sub

    ''' <summary>
    ''' Marks a key's inner rectangle with a white outline under black two-pixel dashes.
    ''' </summary>
    Private Sub DrawBorderRectangle(ByVal g As Graphics, ByVal r As Rectangle)

        ' Drawn only when ProcessMemoryHelper.MatchesSignature(312) returns True and the shared
        ' grid flag is on.
        If ProcessMemoryHelper.MatchesSignature(312) AndAlso KeyPad.ShowGrid Then

            Using p As New Pen(Color.White)

                g.DrawRectangle(p, r)

            End Using

            Using p2 As New Pen(Color.Black)

                ' Dotted horizontal lines
                Dim hRight As Integer = r.X + r.Width
                Dim hTop As Integer = r.Y
                Dim hBottom As Integer = r.Y + r.Height
                Dim x As Integer

                ' Dashes start every 3 pixels and cover two: from X=10 with width 9, dashes cover
                ' 10-11, 13-14 and 16-17.
                For x = r.X To hRight - 1 Step 3
                    g.DrawLine(p2, x, hTop, x + 1, hTop)
                    g.DrawLine(p2, x, hBottom, x + 1, hBottom)
                Next

                ' Dotted vertical lines
                Dim vBottom As Integer = r.Y + r.Height
                Dim vLeft As Integer = r.X
                Dim vRight As Integer = r.X + r.Width
                Dim y As Integer

                ' The vertical loop includes the bottom edge, while the horizontal loop stops one
                ' pixel before the right edge.
                For y = r.Y To vBottom Step 3
                    g.DrawLine(p2, vLeft, y, vLeft, y + 1)
                    g.DrawLine(p2, vRight, y, vRight, y + 1)
                Next

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Marks as pressed the first key, in list order, whose bounds contain the mouse point, and
    ''' returns it, or Nothing if no key is hit. No redraw is requested here.
    ''' </summary>
    Friend Function PressKeyAt(ByVal e As MouseEventArgs) As KeyButton

        Dim location As Point
        location = New Point(e.X, e.Y)

        Dim i As Integer
        Dim cnt As Integer
        Dim k As KeyButton

        cnt = Me._keyList.Count

        ' With overlapping keys the earlier one in the list wins.
        For i = 0 To cnt - 1
            k = Me._keyList.Item(i)

            If Not k Is Nothing Then
                If k.Bounds.Contains(location) Then
                    k.SetIsPressed(True)
                    Return k
                End If
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Releases pressed keys and returns the released key that lies under the mouse point, or
    ''' Nothing if the release happened off every pressed key.
    ''' </summary>
    Friend Function ReleaseKeyAt(ByVal e As MouseEventArgs) As KeyButton

        Dim location As Point
        location = New Point(e.X, e.Y)

        Dim i As Integer
        Dim cnt As Integer
        Dim k As KeyButton

        cnt = Me._keyList.Count

        For i = 0 To cnt - 1

            k = Me._keyList.Item(i)

            ' Each pressed key reached is unpressed even when the point is outside it, so
            ' releasing away from a key cancels it.
            If Not k Is Nothing AndAlso k.IsPressed = True Then

                k.SetIsPressed(False)

                ' The search stops at the first pressed key under the point; pressed keys later in
                ' the list stay pressed.
                If k.Bounds.Contains(location) Then
                    Return k
                End If

            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Requests a redraw of the key pad.
    ''' </summary>
    Public Sub RequestRedraw()

        OnRefreshRequired()

    End Sub

    ''' <summary>
    ''' Returns the name when it is set and non-empty; otherwise the default type name.
    ''' </summary>
    Public Overrides Function ToString() As String

        If Not Me._name Is Nothing AndAlso Me._name.Length > 0 Then
            Return Me._name

        End If

        Return MyBase.ToString

    End Function

    Private _skin As IRefreshable
    ''' <summary>
    ''' Shared by all pads: when set, DrawBorder shows the grid and picture-mode text moves from
    ''' DrawTextOnSkinEx to DrawBorder.
    ''' </summary>
    Friend Shared ShowGrid As Boolean
    Private _name As String
    ''' <summary>
    ''' The unscaled default size, scaled by KeyButton._scaleFactor when read.
    ''' </summary>
    Private _width As Integer = 240
    Private _height As Integer = 100
    Private _pictureOnSkin As Bitmap
    Private _pictureAboveSkin As Bitmap
    ''' <summary>
    ''' Lazily built copy of the pressed picture used for pressed keys; cleared when PressedImage
    ''' changes and disposed with the pad.
    ''' </summary>
    Private _pictureAboveSkinNoKey As Bitmap
    Private _layoutMode As KeyboardLayout
    Private _keyList As KeyRowCollection
    ''' <summary>
    ''' Shared by all pads: chooses between stretching the pictures to the paint rectangle and
    ''' drawing them at their own size.
    ''' </summary>
    Friend Shared UseImageAttributes As Boolean
    Private _enableTextOnSkin As Boolean

    ''' <summary>
    ''' Added to a pressed key's text position in picture mode only.
    ''' </summary>
    Public TextOffset As Point

#End Region

End Class

''' <summary>
''' Carries the key that a refresh request concerns; the pad forwards it unchanged from its key
''' collection.
''' </summary>
Public Class KeyItemEventArgs
    Inherits EventArgs

    Private _key As KeyButton

    Public Sub New(ByVal item As KeyButton)
        _key = item
    End Sub

    Public ReadOnly Property Key() As KeyButton
        Get
            Return _key
        End Get
    End Property

End Class

End Namespace
