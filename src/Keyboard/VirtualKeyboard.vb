' Paints the selected page of a KeyboardPageCollection through an off-screen bitmap, and turns
' mouse presses on its keys into keyboard input for the window that had focus when the press
' began. A press raises KeyPressing and a release raises KeyPressed, and a handler that sets
' _handled stops sending. Normal-mode text goes out on release as WM_CHAR and WM_KEYUP, or through
' KeySender on Windows CE; keys in other modes also get WM_KEYDOWN on press. XML layouts load
' through LoadLayoutFromReader, ReadLayouts, ReadLayout and ReadKey, which share _deserializer and
' _elementLoadHandler for one load only.
Imports System.Runtime.InteropServices
Imports App.Resources2

Namespace Keyboard
    ''' <summary>
    ''' This is the main control used by devs to show the on-screen keyboard on their own Windows Forms
    ''' </summary>
    Partial Public Class VirtualKeyboard
        Implements IRefreshable

#Region "Raw Dll Imports for Sendkey"
        ''' <summary>
        ''' Both platforms' SendMessage and GetFocus are imported; SendWindowMessage and
        ''' GetFocusWindow pick coredll.dll on Windows CE and user32.dll elsewhere.
        ''' </summary>
        <DllImport("coredll.dll", EntryPoint:="SendMessage")>
        Private Shared Function SendMessageCE(ByVal hWnd As IntPtr, ByVal msg As UInteger, ByVal wParam As UInteger, ByVal lParam As UInteger) As Integer
        End Function

        <DllImport("coredll.dll", EntryPoint:="SendMessage")>
        Private Shared Function SendMessagePtrCE(ByVal hWnd As IntPtr, ByVal msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        End Function

        <DllImport("user32.dll", EntryPoint:="SendMessage")>
        Private Shared Function SendMessageDesktop(ByVal hWnd As IntPtr, ByVal msg As UInteger, ByVal wParam As UInteger, ByVal lParam As UInteger) As Integer
        End Function

        <DllImport("user32.dll", EntryPoint:="SendMessage")>
        Private Shared Function SendMessageIntDesktop(ByVal hWnd As IntPtr, ByVal msg As UInteger, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        End Function

        <DllImport("coredll.dll", EntryPoint:="GetFocus")>
        Private Shared Function GetFocusCE() As IntPtr
        End Function

        <DllImport("user32.dll", EntryPoint:="GetFocus")>
        Private Shared Function GetFocusDesktop() As IntPtr
        End Function
#End Region

#Region "Member and Event declarations"
        ''' <summary>
        ''' Standard Win32 message IDs for key down, key up and character input.
        ''' </summary>
        Public Const WmKeyDown As Integer = &H100
        Public Const WmKeyUp As Integer = &H101
        Public Const WmChar As Integer = &H102

        ''' <summary>
        ''' KeyPressing fires on a press and KeyPressed on a release, each with a
        ''' KeyActionEventArgs, before any message is sent.
        ''' </summary>
        Public Event KeyPressing As FailureHandler
        Public Event KeyPressed As FailureHandler

        ''' <summary>
        ''' Set only during LoadLayoutFile(fileName, handler); ReadLayout and ReadKey call it with
        ''' each new page or key before its name or caption is applied.
        ''' </summary>
        Private _elementLoadHandler As ElementLoadHandler
        ''' <summary>
        ''' Back buffer sized to the client area by OnResize; OnPaint draws into it and then copies
        ''' it to the screen in one step.
        ''' </summary>
        Private _offscreen As Bitmap
        Private _offscreenGraphics As Graphics
        Private _layouts As KeyboardPageCollection
        Private _autoCorrectForVga As Boolean
        ''' <summary>
        ''' Focus target captured at each mouse press; every message for that press and its release
        ''' goes to this window.
        ''' </summary>
        Private _focusWindow As IntPtr
        ''' <summary>
        ''' Exists only while ReadLayouts runs, and ReadLayout, ReadKey and ReadImage depend on it.
        ''' </summary>
        Private _deserializer As ValueDeserializer

        Public Delegate Sub ElementLoadHandler(ByVal sender As Object, ByVal e As Object)

        Public Sub New()
            MyBase.New()

            ' Created before InitializeComponent and UpdateLayoutSize, so the control has a
            ' collection even before any layout is loaded.
            _layouts = New KeyboardPageCollection
            _autoCorrectForVga = True

            ' This call is required by the Windows Form Designer.
            Me.InitializeComponent()

            Me.Width = 240

            Using g As Graphics = Me.CreateGraphics
                ' 192 DPI selects KeyButton version 2 and any other DPI selects version 1; the
                ' field is shared, so this affects every KeyButton.
                KeyButton._defaultVersion = If(g.DpiX = 192.0F, 2, 1)
            End Using
            Me.TabStop = False 'this turns off the Focus
            ' Sizes the control to the selected page, then hooks the collection's refresh and
            ' resize events.
            UpdateLayoutSize()
            Subscribe()
        End Sub
#End Region

#Region "ActionBeginEnd Event Methods and Events"

        Private Sub OnKeyPressing(ByVal e As KeyActionEventArgs)
            RaiseEvent KeyPressing(Me, e)
        End Sub

        Private Sub OnKeyPressed(ByVal e As KeyActionEventArgs)
            RaiseEvent KeyPressed(Me, e)
        End Sub

#End Region

#Region "Additional Public Properties and accessor functions"

        ''' <summary>
        ''' Reads and writes a shared KeyPad setting, so it affects all pages; the control repaints
        ''' only when the value changes.
        ''' </summary>
        Public Property StretchImage() As Boolean
            Get
                Return KeyPad.UseImageAttributes
            End Get
            Set(ByVal Value As Boolean)
                If KeyPad.UseImageAttributes <> Value Then
                    KeyPad.UseImageAttributes = Value
                    Invalidate()
                End If
            End Set
        End Property

        Protected Overridable Function ShouldSerializeStretchImage() As Boolean
            Return KeyPad.UseImageAttributes
        End Function

        ''' <summary>
        ''' True for any version other than 1. Unlike AutoCorrectForVga, setting this neither reads
        ''' the screen DPI nor repaints.
        ''' </summary>
        Public Property IsVgaDevice() As Boolean
            Get
                Return KeyButton._defaultVersion <> 1
            End Get
            Set(ByVal Value As Boolean)
                KeyButton._defaultVersion = If(Value, 2, 1)
            End Set
        End Property

        Protected Overridable Function ShouldSerializeIsVgaDevice() As Boolean
            Return Not KeyButton._defaultVersion = 1
        End Function

        Public Property AutoCorrectForVga() As Boolean
            Get
                Return _autoCorrectForVga
            End Get
            Set(ByVal Value As Boolean)
                _autoCorrectForVga = Value
                ' True re-detects the DPI at once. False forces version 1 and resets the shared
                ' scale factor to 1,1, and ScaleControl then stops recording factors.
                If _autoCorrectForVga Then
                    Using g As Graphics = Me.CreateGraphics
                        KeyButton._defaultVersion = If(g.DpiX = 192.0F, 2, 1)
                    End Using
                Else
                    KeyButton._defaultVersion = 1
                    KeyButton._scaleFactor = New SizeF(1, 1)
                End If
            End Set
        End Property

        Protected Overridable Function ShouldSerializeAutoCorrectForVgaDevice() As Boolean
            Return Not _autoCorrectForVga
        End Function

        Public Property KeyboardLayouts() As KeyboardPageCollection
            Get
                Return _layouts
            End Get
            Set(ByVal Value As KeyboardPageCollection)
                ' Handlers come off the old collection before going onto the new one, so the old
                ' collection no longer repaints or resizes this control; a Nothing value leaves no
                ' handlers attached.
                Unsubscribe()
                _layouts = Value
                Subscribe()
            End Set
        End Property

        Protected Overridable Function ShouldSerializeKeyboardLayouts() As Boolean
            ' The designer persists the collection only when it holds pages.
            Return Not _layouts Is Nothing AndAlso _layouts.Count <> 0
        End Function

        Public Property KeyFeedback() As Boolean
            Get
                Return KeyPad.ShowGrid
            End Get
            Set(ByVal Value As Boolean)
                ' Toggles the shared KeyPad.ShowGrid and repaints every time, even when the value
                ' is unchanged.
                KeyPad.ShowGrid = Value
                Invalidate()
            End Set
        End Property

        Public Property SelectedLayoutIndex() As Integer
            Get
                Return _layouts.GetCurrentIndex()
            End Get
            Set(ByVal Value As Integer)
                ' Resizing and repainting happen only on a real change of index.
                If _layouts.GetCurrentIndex() <> Value Then
                    _layouts.SetCurrentIndex(Value)
                    UpdateLayoutSize()
                    Invalidate()
                End If
            End Set
        End Property

        Public Property ControlSize() As Size
            Get
                Return MyBase.Size
            End Get
            Set(ByVal Value As Size)
                ' Works in the opposite direction to UpdateLayoutSize: the new control size is
                ' written back into the current page, so a later UpdateLayoutSize keeps it.
                MyBase.Size = Value
                If Not _layouts Is Nothing AndAlso _layouts.Count > 0 Then
                    If _layouts.GetPage(_layouts.GetCurrentIndex()).Width <> Value.Width Then
                        _layouts.GetPage(_layouts.GetCurrentIndex()).Width = Value.Width
                    End If
                    If _layouts.GetPage(_layouts.GetCurrentIndex()).Height <> Value.Height Then
                        _layouts.GetPage(_layouts.GetCurrentIndex()).Height = Value.Height
                    End If
                End If
            End Set
        End Property

#End Region

#Region "Layout subscription"

        Public Sub ForceRefresh() Implements IRefreshable.ForceRefresh
            ' Refresh repaints at once rather than waiting for the next paint message.
            Me.Refresh()
        End Sub

        Private Sub Subscribe()
            If _layouts Is Nothing Then
                Exit Sub
            End If

            ' Gives the collection a back-reference to this control.
            _layouts._owner = Me
            AddHandler _layouts.RefreshRequired, AddressOf OnLayoutRefreshRequired
            AddHandler _layouts.ResizeRequired, AddressOf OnLayoutResizeRequired
            AddHandler _layouts.KeyRefreshRequired, AddressOf OnKeyRefreshRequired
        End Sub

        Private Sub Unsubscribe()
            If _layouts Is Nothing Then
                Exit Sub
            End If
            RemoveHandler _layouts.RefreshRequired, AddressOf OnLayoutRefreshRequired
            RemoveHandler _layouts.ResizeRequired, AddressOf OnLayoutResizeRequired
            RemoveHandler _layouts.KeyRefreshRequired, AddressOf OnKeyRefreshRequired
        End Sub

        Private Sub OnLayoutRefreshRequired(ByVal s As Object, ByVal e As EventArgs)
            ' A page-level change repaints the whole control.
            Me.Refresh()
        End Sub

        Private Sub OnKeyRefreshRequired(ByVal s As Object, ByVal e As KeyItemEventArgs)
            ' A single-key change also repaints the whole control.
            Me.Refresh()
        End Sub

        Private Sub OnLayoutResizeRequired(ByVal s As Object, ByVal e As EventArgs)
            ' Resize requests come back through UpdateLayoutSize, so the control follows the page
            ' size.
            UpdateLayoutSize()
        End Sub

        Private Sub UpdateLayoutSize()
            ' Exits when no page is selected or the index is outside the pages (for example, index
            ' 0 with Count 0), so GetPage is called only with an index below Count.
            If SelectedLayoutIndex >= _layouts.Count OrElse SelectedLayoutIndex < 0 Then
                Exit Sub
            End If
            Dim layout As KeyPad = _layouts.GetPage(SelectedLayoutIndex)

            ' Width and Height are both set inside one SuspendLayout and ResumeLayout pair.
            SuspendLayout()
            Width = layout.Width
            Height = layout.Height
            ResumeLayout()
        End Sub

#End Region

#Region "Action Principal Targets"
        Public Sub ShowKeyboardOn(ByVal frm As System.Windows.Forms.Form)
            ' Both helpers build a FullScreenController on the form and differ only in the
            ' SIP-button flag they pass.
            Dim controller As FullScreenController = New FullScreenController(frm)
            controller.SetSipButtonVisible(False)
        End Sub

        Public Sub ShowKeyboardOnTop(ByVal frm As System.Windows.Forms.Form)
            Dim controller As FullScreenController = New FullScreenController(frm)
            controller.SetSipButtonVisible(True)
        End Sub

        Private Sub HandleKeyDown(ByVal button As KeyButton)
            ' A press that hits no key yields Nothing and sends nothing.
            If button Is Nothing Then Exit Sub
            HandleKeyDown(New KeyActionEventArgs(button))
        End Sub

        ''' <summary>
        ''' KeyPressing fires before any message is sent, and a handler can set _handled to stop it.
        ''' Normal mode passes each code point to the UInteger overload. Every other mode sends the
        ''' Keys value.
        ''' </summary>
        Private Sub HandleKeyDown(ByVal e As KeyActionEventArgs)
            OnKeyPressing(e)
            If e._handled Then Exit Sub
            If e.Element.ValueMode = KeyButton.KeyValueMode.Normal Then
                Dim codes() As UInteger = e.Element.CodePoints
                For index As Integer = 0 To codes.Length - 1
                    SendKeyDown(codes(index))
                Next
                Exit Sub
            End If
            SendKeyDown(e.Element.Keys)
        End Sub

        Private Sub HandleKeyUp(ByVal button As KeyButton)
            ' A release off any key yields Nothing and sends nothing.
            If button Is Nothing Then Exit Sub
            HandleKeyUp(New KeyActionEventArgs(button))
        End Sub

        ''' <summary>
        ''' KeyPressed fires on release before anything is sent, and a handler can set _handled to
        ''' stop it. In Normal mode, text that starts and ends with the two ReadEncodedString
        ''' markers goes to KeySender as a whole sequence. Otherwise each code point is sent
        ''' separately.
        ''' </summary>
        Private Sub HandleKeyUp(ByVal e As KeyActionEventArgs)
            OnKeyPressed(e)
            If e._handled Then Exit Sub
            If e.Element.ValueMode = KeyButton.KeyValueMode.Normal Then
                If e.Element.KeyText.StartsWith(ProcessMemoryHelper.ReadEncodedString(12214)) AndAlso e.Element.KeyText.EndsWith(ProcessMemoryHelper.ReadEncodedString(12220)) Then
                    ' This path replaces the per-code-point messages, so such a key's text is
                    ' parsed with KeySender's sequence syntax and sent through keybd_event and
                    ' PostKeybdMessage.
                    KeySender.SendKeySequence(e.Element.KeyText)
                    Exit Sub
                End If
                Dim codes() As UInteger = e.Element.CodePoints
                For index As Integer = 0 To codes.Length - 1
                    SendKeyUp(codes(index))
                Next
                Exit Sub
            End If
            SendKeyUp(e.Element.Keys)
        End Sub

#End Region

#Region "Resize and Paint, to handle Offscreen drawing"
        Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
            ' A bitmap cannot have a zero dimension, so a collapsed or minimized control keeps its
            ' old buffer.
            If Me.ClientSize.Width = 0 OrElse Me.ClientSize.Height = 0 Then
                MyBase.OnResize(e)
                Return
            End If

            ' The old bitmap and its Graphics are disposed before new ones replace them.
            If Not (_offscreen Is Nothing) Then
                _offscreen.Dispose()
                _offscreen = Nothing
                _offscreenGraphics.Dispose()
                _offscreenGraphics = Nothing
            End If

            Me._offscreen = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height)
            Me._offscreenGraphics = System.Drawing.Graphics.FromImage(Me._offscreen)
            MyBase.OnResize(e)
        End Sub

        ''' <summary>
        ''' Left empty because DrawLayout clears the whole buffer to BackColor, so the screen is not
        ''' erased before the copy.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            ' Relies on the buffer that OnResize created; the page is drawn off screen and then
            ' shown with a single DrawImage.
            DrawLayout(_offscreenGraphics, Me.ClientRectangle)

            e.Graphics.DrawImage(_offscreen, 0, 0)

            MyBase.OnPaint(e)
        End Sub

        Private Sub DrawLayout(ByVal g As Graphics, ByVal tClientRectangle As Rectangle)
            If Not (_layouts Is Nothing) Then
                'clearing out the background to the back color of the control (which the designer can set)
                g.Clear(Me.BackColor)
                ' Draws only the selected page, into the given rectangle.
                _layouts.DrawCurrentPage(g, tClientRectangle)
                Return
            End If
            g.Clear(Me.BackColor)
        End Sub

#End Region

#Region "Control mouse and keyup"

        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' Captured first, before the repaint or any message, so the target is the window that
            ' had focus when the press began.
            _focusWindow = GetFocusWindow()
            ' PressKeyAtCurrent returns the key under the pointer or Nothing, and Refresh shows
            ' the pressed state before any input is sent.
            Dim button As KeyButton = _layouts.PressKeyAtCurrent(e)
            Me.Refresh()
            HandleKeyDown(button)
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' No new focus capture here, so the release goes to the same window as the press.
            Dim button As KeyButton = _layouts.ReleaseKeyAtCurrent(e)
            Me.Refresh()
            HandleKeyUp(button)
            MyBase.OnMouseUp(e)
        End Sub

        Private Sub SendKeyDown(ByVal keytp As UInteger)
        End Sub

        Private Sub SendKeyDown(ByVal keytp As System.Windows.Forms.Keys)
            GetFocusWindow()
            Dim key As New System.Windows.Forms.KeyEventArgs(keytp)
            ' KeyValue is the key code without modifier bits, so Keys.A Or Keys.Shift gives 65;
            ' lParam is always 0.
            Dim k As UInteger = CUInt(key.KeyValue)
            SendWindowMessage(_focusWindow, WmKeyDown, k, 0)
        End Sub

        Private Sub SendKeyUp(ByVal keytp As UInteger)
            ' On Windows CE the character is posted through KeySender, which applies the shared
            ' Shift state. Elsewhere WM_CHAR and then WM_KEYUP go to the captured window.
            If System.Environment.OSVersion.Platform = PlatformID.WinCE Then
                KeySender.SendCharacter(keytp)
                Return
            End If
            GetFocusWindow()
            SendWindowMessage(_focusWindow, WmChar, keytp, 0)
            SendWindowMessage(_focusWindow, WmKeyUp, keytp, 0)
        End Sub

        Private Function IsNonFlagKey(ByVal keytest As UInteger) As Boolean
            ' Returns True when keytest is absent from KeyFlagTable._keyFlagValues; listed values
            ' get a WM_KEYUP but no WM_CHAR.
            For index As Integer = 0 To KeyFlagTable._keyFlagValues.Length - 1
                If KeyFlagTable._keyFlagValues(index) = keytest Then
                    Return False
                End If
            Next
            Return True
        End Function

        Private Sub SendKeyUp(ByVal keytp As System.Windows.Forms.Keys)
            GetFocusWindow()
            Dim key As New System.Windows.Forms.KeyEventArgs(keytp)
            Dim k As UInteger = CUInt(key.KeyValue)
            Dim c As Char = ChrW(key.KeyValue)
            ' Letters are lowercased unless the Shift bit is set: Keys.A (65) sends 97, while
            ' Keys.A Or Keys.Shift sends 65.
            If c >= "A"c AndAlso c <= "Z"c AndAlso (keytp And Keys.Shift) = 0 Then
                k = AscW(c.ToString().ToLower()(0))
            End If
            ' The table is checked with the full keytp, modifier bits included, not with k.
            If IsNonFlagKey(CUInt(keytp)) Then
                SendWindowMessage(_focusWindow, WmChar, k, 0)
            End If
            ' WM_KEYUP always follows, carrying the same, possibly lowercased, k.
            SendWindowMessage(_focusWindow, WmKeyUp, k, 0)
        End Sub

        Friend Shared Function SendWindowMessage(ByVal hWnd As IntPtr, ByVal msg As UInteger, ByVal wParam As UInteger, ByVal lParam As UInteger) As Integer
            ' Synchronous SendMessage that returns whatever the target window returns.
            If System.Environment.OSVersion.Platform = PlatformID.WinCE Then
                Return SendMessageCE(hWnd, msg, wParam, lParam)
            End If
            Return SendMessageDesktop(hWnd, msg, wParam, lParam)
        End Function

        Friend Shared Function GetFocusWindow() As IntPtr
            If System.Environment.OSVersion.Platform = PlatformID.WinCE Then
                Return GetFocusCE()
            End If
            Return GetFocusDesktop()
        End Function
#End Region

#Region "Load functions"

        Public Sub LoadLayoutFile(ByVal fileName As String, ByVal handler As ElementLoadHandler)
            Dim tr As System.Xml.XmlTextReader = Nothing
            ' The handler is held in a field for this load only, and the Finally block clears it
            ' even when parsing throws.
            _elementLoadHandler = handler
            Try
                tr = New System.Xml.XmlTextReader(fileName)
                ' With no resolver, external DTDs and entities are not fetched, and skipped
                ' whitespace means fewer empty-named nodes reach the read loops.
                tr.XmlResolver = Nothing
                tr.WhitespaceHandling = System.Xml.WhitespaceHandling.None
                LoadLayoutFromReader(tr)
            Finally
                If tr IsNot Nothing Then
                    tr.Close()
                End If
                tr = Nothing
                _elementLoadHandler = Nothing
            End Try
        End Sub

        Public Sub LoadLayoutFromReader(ByVal r As System.Xml.XmlReader)
            Try
                SuspendLayout()

                ' Scans the whole reader and hands each node named by ReadEncodedString(12226) to
                ' ReadLayouts. Reader errors propagate, but the Finally block still resizes to the
                ' loaded page and invalidates.
                While r.Read()
                    Dim str As String = r.Name

                    Select Case str
                        Case ProcessMemoryHelper.ReadEncodedString(12226)
                            ReadLayouts(r)
                    End Select
                End While
            Finally
                ' The loaded page's size becomes the keyboard's.
                UpdateLayoutSize()
                ResumeLayout()
                MyBase.Invalidate()
            End Try
        End Sub

        Public Sub LoadLayoutFile(ByVal fileName As String)
            Dim tr As System.Xml.XmlTextReader
            tr = Nothing
            ' Same as the other overload, except that it leaves _elementLoadHandler unchanged.
            Try
                tr = New System.Xml.XmlTextReader(fileName)
                tr.XmlResolver = Nothing
                tr.WhitespaceHandling = System.Xml.WhitespaceHandling.None
                LoadLayoutFromReader(tr)
            Finally
                If Not tr Is Nothing Then
                    tr.Close()
                End If
                tr = Nothing
            End Try
        End Sub

#End Region

#Region "File Import Processing Functions"

        Private Sub ReadLayouts(ByVal reader As System.Xml.XmlReader)
            ' Site and the load handler go to a fresh deserializer, which lives until the Finally
            ' block below.
            _deserializer = New ValueDeserializer(Me.Site, _elementLoadHandler)

            Try
                Dim myid As String
                If reader.HasAttributes Then
                    ' Each attribute on the root element is tried as a property of this control,
                    ' and one that fails is skipped.
                    While reader.MoveToNextAttribute()
                        Try
                            _deserializer.SetPropertyValue(Me, reader.Name, reader.Value)
                        Catch
                        End Try
                    End While
                    ' Moves from the attributes back to the element, so IsEmptyElement below reads
                    ' the element itself.
                    reader.MoveToElement()
                End If

                ' Existing pages are dropped before any children are read, even when the element
                ' turns out to be empty.
                _layouts.Clear()

                If reader.IsEmptyElement = True Then
                    Return
                End If

                While reader.Read()
                    Try
                        myid = reader.Name

                        Select Case myid
                            Case ""
                                ' Do nothing - probably a comment or whitespace

                            Case ProcessMemoryHelper.ReadEncodedString(12258)
                                ' ReadLayout reads the page's children up to its end marker and
                                ' never returns Nothing.
                                _layouts.AddPage(ReadLayout(reader))

                            Case ProcessMemoryHelper.ReadEncodedString(12274)
                                ' This Return skips Me.Update, which runs only when the reader
                                ' runs out of input.
                                Return

                            Case ProcessMemoryHelper.ReadEncodedString(12306)
                                ' A property element names the target property in one attribute
                                ' and gives its value in another.
                                _deserializer.SetPropertyValue(Me, reader(ProcessMemoryHelper.ReadEncodedString(12326)), reader(ProcessMemoryHelper.ReadEncodedString(12338)))

                            ' Any other named node is tried as a property named after the node,
                            ' with its text content as the value; failures go to the Catch and are
                            ' ignored.
                            Case Else
                                ' Else compatibility - set value anyway
                                _deserializer.SetPropertyValue(Me, reader.Name, reader.ReadString())
                        End Select
                    Catch
                        ' Else compatibility
                    End Try
                End While
                Me.Update()
            Catch
                ' Else compatibility
            Finally
                ' Cleared on every exit, so the Read helpers work only inside this call.
                _deserializer = Nothing
            End Try
        End Sub

        Private Sub ReadImage(ByVal page As KeyPad, ByVal _r As System.Xml.XmlReader)
            Try
                ' Acts only when the current node has the image element name. The bitmap parsed
                ' from one attribute is set on the page property named by another, and any failure
                ' is ignored.
                If _r.Name = ProcessMemoryHelper.ReadEncodedString(12352) Then
                    Dim bt As Bitmap = ValueDeserializer.ParseBitmap(_r(ProcessMemoryHelper.ReadEncodedString(12366)))
                    _deserializer.SetPropertyValue(page, _r(ProcessMemoryHelper.ReadEncodedString(12378)), bt)
                End If
            Catch ex As Exception
            End Try
        End Sub

        Private Function ReadLayout(ByVal _r As System.Xml.XmlReader) As KeyPad
            Dim layout As KeyPad = Nothing

            Try
                ' Read from the element's attribute before the loop moves the reader past the
                ' element.
                Dim myid As String = _r(ProcessMemoryHelper.ReadEncodedString(12390))

                layout = New KeyPad
                If Not _elementLoadHandler Is Nothing Then
                    ' The handler sees the new page before its name is set.
                    _elementLoadHandler.Invoke(layout, Nothing)
                End If
                layout.Name = myid

                ' A self-closed page has no children, so it is returned empty.
                If _r.IsEmptyElement = True Then Return layout

                While _r.Read()
                    Try
                        Select Case _r.Name
                            Case ""
                                ' Do nothing - comments, whitespace, et al.

                            Case ProcessMemoryHelper.ReadEncodedString(12402)
                                Return layout

                            Case ProcessMemoryHelper.ReadEncodedString(12418)
                                layout.Keys.AddKey(ReadKey(_r))

                            Case ProcessMemoryHelper.ReadEncodedString(12448)
                                ReadImage(layout, _r)

                            Case ProcessMemoryHelper.ReadEncodedString(12462)
                                ' Page properties use the same name and value attribute pair as in
                                ' ReadLayouts.
                                _deserializer.SetPropertyValue(layout, _r(ProcessMemoryHelper.ReadEncodedString(12482)), _r(ProcessMemoryHelper.ReadEncodedString(12494)))
                        End Select
                    Catch
                        ' Else compatibility
                    End Try
                End While
            Catch
                ' Else compatibility
                Try
                    ' After an escaped exception, if the reader is still on a non-empty start
                    ' element, this skips forward to the page's end marker so the caller's loop
                    ' resumes after this page.
                    If _r.Name = ProcessMemoryHelper.ReadEncodedString(12508) AndAlso _r.IsStartElement() AndAlso Not _r.IsEmptyElement Then
                        While _r.Read()
                            If _r.Name = ProcessMemoryHelper.ReadEncodedString(12524) Then
                                Exit While
                            End If
                        End While
                    End If
                Catch
                End Try
            End Try

            If Not layout Is Nothing Then
                Return layout
            End If

            ' Reached only when construction failed, so callers always get a KeyPad.
            Return New KeyPad
        End Function

        Private Function ReadKey(ByVal _r As System.Xml.XmlReader) As KeyButton
            Dim k As KeyButton = Nothing

            Try
                ' The caption comes from one attribute and is applied with SetCaption after the
                ' handler runs.
                Dim myid As String = _r(ProcessMemoryHelper.ReadEncodedString(12540))

                k = New KeyButton

                If Not _elementLoadHandler Is Nothing Then
                    _elementLoadHandler.Invoke(k, Nothing)
                End If
                k.SetCaption(myid)

                ' A self-closed key element carries only its caption.
                If _r.IsEmptyElement = True Then Return k

                While _r.Read()
                    Try
                        Select Case _r.Name
                            Case ""
                                ' Do nothing - might be comment, whitespace, et al.

                            Case ProcessMemoryHelper.ReadEncodedString(12552)
                                Return k

                            Case ProcessMemoryHelper.ReadEncodedString(12582)
                                ' Property elements set key properties through name and value
                                ' attributes, and any other child node is ignored.
                                _deserializer.SetPropertyValue(k, _r(ProcessMemoryHelper.ReadEncodedString(12602)), _r(ProcessMemoryHelper.ReadEncodedString(12614)))
                        End Select
                    Catch
                    End Try
                End While
            Catch
                ' Else compatibility
                Try
                    ' Same recovery as in ReadLayout: skip to the key's end marker so the page
                    ' loop continues.
                    If _r.Name = ProcessMemoryHelper.ReadEncodedString(12628) AndAlso _r.IsStartElement() AndAlso Not _r.IsEmptyElement Then
                        While _r.Read()
                            If _r.Name = ProcessMemoryHelper.ReadEncodedString(12658) Then
                                Exit While
                            End If
                        End While
                    End If
                Catch
                End Try
            End Try
            If Not k Is Nothing Then
                Return k
            End If

            ' Reached only when construction failed, so AddKey never receives Nothing.
            Return New KeyButton
        End Function

        Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
            ' The factor goes into the shared KeyButton._scaleFactor only while auto-correction is
            ' on, but base scaling always runs.
            If _autoCorrectForVga Then
                KeyButton._scaleFactor = factor
            End If
            MyBase.ScaleControl(factor, specified)
        End Sub
#End Region

#Region "Shared drivers and functions"
        Public Shared Sub PressShift()
            ' Public forwarders to the Friend KeySender, so code outside the assembly can send the
            ' same keyboard input.
            KeySender.PressShift()
        End Sub

        Public Shared Sub ReleaseShift()
            KeySender.ReleaseShift()
        End Sub

        Public Shared Sub SendDefaultSequence()
            KeySender.SendDefaultSequence()
        End Sub

        Public Shared Sub SendKeySequence(ByVal str As String)
            KeySender.SendKeySequence(str)
        End Sub

        Public Shared Sub SendCopy()
            KeySender.SendCopy()
        End Sub

        Public Shared Sub SendPaste()
            KeySender.SendPaste()
        End Sub

        Public Shared Sub SendCut()
            KeySender.SendCut()
        End Sub
#End Region

    End Class
End Namespace
