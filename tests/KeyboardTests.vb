Imports System.Reflection
Imports Keyboard

Namespace Tests
    Public Class KeyboardTests
        ''' <summary>
        ''' The layout file is read from the test binaries' folder, so it has to be copied there
        ''' with the build.
        ''' </summary>
        Private Shared ReadOnly Layout As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "keyboard.xml")

        <Fact>
        Public Sub LoadsPagesKeysAndTheirPropertiesFromALayoutFile()
            Dim loaded As New List(Of Object)
            Dim kb As New VirtualKeyboard()
            ' Sizes in the file read the same where the decimal separator is a comma.
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Try
                ' The callback is called once for each item loaded, with the item as sender; the
                ' count is checked below. The Finally block restores the culture even if loading
                ' throws.
                kb.LoadLayoutFile(Layout, Sub(s, e) loaded.Add(s))
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Assert.Equal(Color.Black.ToArgb(), kb.BackColor.ToArgb())
            Assert.Equal(1, kb.KeyboardLayouts.Count)
            Dim page As KeyPad = kb.KeyboardLayouts.GetPage(0)
            Assert.Equal("Digits", page.Name)
            Assert.Equal(KeyboardLayout.Numeric, page.Layout)
            ' The keyboard takes its size from the single page: three keys 60 wide give 180 by 40.
            Assert.Equal(New Size(180, 40), kb.Size)
            Assert.Equal(3, page.Keys.Count)
            Assert.Equal(5, loaded.Count)
            Dim one As KeyButton = page.Keys(0), two As KeyButton = page.Keys(1), del As KeyButton = page.Keys(2)
            Assert.Equal("One", one.Caption)
            Assert.Equal("1", one.KeyText)
            Assert.Equal(New Rectangle(0, 0, 60, 40), one.Bounds)
            Assert.Equal(Color.LightGray, one.Gradient.GetSecondaryColor())
            Assert.Equal(GradientMode.Vertical, one.Gradient.GetFillStyle())
            Assert.Equal(Color.LightBlue, two.BackColor)
            Assert.Equal(10.5F, two.Font.Size)
            ' This key is in UnicodeCommand mode, so it carries a Keys value (Delete) instead of
            ' text.
            Assert.Equal(KeyButton.KeyValueMode.UnicodeCommand, del.ValueMode)
            Assert.Equal(Keys.Delete, del.Keys)
            ' The bad Bounds value is skipped and the key keeps the good one.
            Assert.Equal(New Rectangle(120, 0, 60, 40), del.Bounds)
        End Sub

        ''' <summary>
        ''' Builds one Numeric page 120 by 40 with two 60 pixel keys side by side: "a" on x 0 to 60
        ''' and the sequence key on x 60 to 120. The handle argument is what the KeyPressed handler
        ''' writes into _handled.
        ''' </summary>
        Private Shared Function KeyboardWithTwoKeys(ByVal events As List(Of String), ByVal handle As Boolean) As VirtualKeyboard
            Dim kb As New VirtualKeyboard()
            Dim page As New KeyPad()
            page.Layout = KeyboardLayout.Numeric
            page.Width = 120
            page.Height = 40
            Dim a As New KeyButton(), seq As New KeyButton()
            a.SetBounds(New Rectangle(0, 0, 60, 40))
            a.SetKeyText("a")
            a.SetSelectedBackColor(Color.Yellow)
            seq.SetBounds(New Rectangle(60, 0, 60, 40))
            ' A sequence key, between the two markers; its unclosed brace makes KeySender throw,
            ' which shows that the send was reached.
            seq.SetKeyText("s12214{s12220")
            page.Keys.AddKey(a)
            page.Keys.AddKey(seq)
            kb.KeyboardLayouts.AddPage(page)
            AddHandler kb.KeyPressing, Sub(s, e) events.Add("pressing " & e.Element.KeyText)
            AddHandler kb.KeyPressed, Sub(s, e)
                                          events.Add("pressed " & e.Element.KeyText)
                                          e._handled = handle
                                      End Sub
            Return kb
        End Function

        <Fact>
        Public Sub APressAndReleaseRaiseTheEventsThenSendTheKey()
            Dim events As New List(Of String)
            Dim kb As VirtualKeyboard = KeyboardWithTwoKeys(events, False)
            Dim a As KeyButton = kb.KeyboardLayouts(0).Keys(0)

            ' (10,10) hits key "a". The painted pixel (30,20) inside that key is yellow, its
            ' selected colour, only while the key is held.
            Ui.Press(kb, 10, 10)
            Assert.True(Near(Color.Yellow, Ui.Paint(kb).GetPixel(30, 20)))
            Ui.Release(kb, 10, 10)
            Assert.False(Near(Color.Yellow, Ui.Paint(kb).GetPixel(30, 20)))
            Assert.Equal({"pressing a", "pressed a"}, events)

            ' A release outside the pressed key cancels it: no KeyPressed.
            Ui.Press(kb, 10, 10)
            ' x 200 lies beyond the page's 120 pixel width, so the release hits no key.
            ' KeyPressing was already raised on press, but KeyPressed is not, and the key is no
            ' longer pressed.
            Ui.Release(kb, 200, 10)
            Assert.Equal({"pressing a", "pressed a", "pressing a"}, events)
            Assert.False(a.IsPressed)

            Ui.Press(kb, 70, 10)
            ' The exception from sending the malformed sequence reaches the test wrapped in
            ' TargetInvocationException.
            Assert.Throws(Of TargetInvocationException)(Sub() Ui.Release(kb, 70, 10))
        End Sub

        <Fact>
        Public Sub KeysModeStillFillsItsKeysAfterTheBrushesAreDisposed()
            Dim kb As VirtualKeyboard = KeyboardWithTwoKeys(New List(Of String), False)
            ' The first paint in KeysMode creates the key brushes. They are then disposed through
            ' a separate renderer instance, yet the next paint must still fill the key red.
            kb.KeyboardLayouts(0).Layout = KeyboardLayout.KeysMode
            kb.KeyboardLayouts(0).Keys(0).SetGradient(New KeyColorScheme(Color.Red, Color.Red, GradientMode.Vertical))
            Ui.Paint(kb)
            Call New KeyGradientRenderer().DisposeKeyBrushes()
            Assert.True(Near(Color.Red, Ui.Paint(kb).GetPixel(30, 20)))
        End Sub

        <Fact>
        Public Sub NewPageAndKeyCollectionsStillResizeAndRedrawTheKeyboard()
            Using f As New Form()
                Dim kb As New VirtualKeyboard()
                f.Controls.Add(kb)
                f.Show()
                ' The collection is replaced after the keyboard is shown. Sizing the page
                ' afterwards must still resize the keyboard, so the keyboard has to listen to the
                ' new collection's events.
                kb.KeyboardLayouts = New KeyboardPageCollection()
                Dim page As New KeyPad()
                kb.KeyboardLayouts.AddPage(page)
                page.Width = 300
                page.Height = 40
                Assert.Equal(New Size(page.Width, page.Height), kb.Size)

                ' The key collection is replaced in the same way. Pressing a key in it must still
                ' reach the keyboard and cause exactly one Paint.
                page.Keys = New KeyRowCollection()
                Dim key As New KeyButton()
                page.Keys.AddKey(key)
                Dim paints As Integer = 0
                AddHandler kb.Paint, Sub(s, e) paints += 1
                key.SetIsPressed(True)
                Assert.Equal(1, paints)
            End Using
        End Sub

        <Fact>
        Public Sub AHandlerThatSetsHandledStopsTheSend()
            Dim events As New List(Of String)
            Dim kb As VirtualKeyboard = KeyboardWithTwoKeys(events, True)
            Ui.Press(kb, 70, 10)
            Ui.Release(kb, 70, 10)
            ' Both events are logged, but because _handled is True nothing is sent, so the
            ' unclosed brace never throws.
            Assert.Equal({"pressing s12214{s12220", "pressed s12214{s12220"}, events)
        End Sub

        <Fact>
        Public Sub KeySenderRejectsMalformedSequences()
            ' Key names are the stand-in's placeholders: s13302 is the tab key.
            KeySender.SendKeySequence("+(ab)~{s13302 2}{}}x")
            ' Each malformed sequence is paired with the exact message its ArgumentException must
            ' carry: nesting too deep, an unmatched ")", doubled +, ^ or %, an unclosed brace,
            ' empty braces, a brace with extra spaces, and an unknown key name, which appears
            ' inside its message.
            Dim rules As New Dictionary(Of String, String) From {
                {"(((((a)))))", "s12688"}, {"a)", "s12720"}, {"++a", "s12754"}, {"^^a", "s12804"},
                {"%%a", "s12854"}, {"{abc", "s12904"}, {"{}x", "s12938"}, {"{a b c}", "s12992"},
                {"{nosuchkey}", "s13054nosuchkeys13076"}}
            For Each rule As KeyValuePair(Of String, String) In rules
                Dim ex As ArgumentException = Assert.Throws(Of ArgumentException)(Sub() KeySender.SendKeySequence(rule.Key))
                Assert.Equal(rule.Value, ex.Message)
            Next
        End Sub

        <Fact>
        Public Sub KeyDataFollowsTheValueMode()
            Dim k As New KeyButton()
            k.SetKeyText("ab")
            ' In the default and Alternate modes the data is the code point of each character of
            ' KeyText (a is 97, b is 98). In UnicodeCommand mode it is a single entry, the Keys
            ' value including its modifier bits.
            Assert.Equal(New UInteger() {97UI, 98UI}, k.CodePoints)
            k.SetValueMode(KeyButton.KeyValueMode.Alternate)
            Assert.Equal(New UInteger() {97UI, 98UI}, k.CodePoints)
            k.SetValueMode(KeyButton.KeyValueMode.UnicodeCommand)
            k.Keys = Keys.A Or Keys.Shift
            Assert.Equal(New UInteger() {CUInt(Keys.A Or Keys.Shift)}, k.CodePoints)
        End Sub
    End Class
End Namespace
