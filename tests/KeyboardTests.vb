Imports Keyboard

Namespace Tests
    Public Class KeyboardTests
        Private Shared ReadOnly Layout As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "keyboard.xml")

        <Fact>
        Public Sub LoadsPagesKeysAndTheirPropertiesFromALayoutFile()
            Dim loaded As New List(Of Object)
            Dim kb As New VirtualKeyboard()
            kb.LoadLayoutFile(Layout, Sub(s, e) loaded.Add(s))
            Assert.Equal(Color.Black.ToArgb(), kb.BackColor.ToArgb())
            Assert.Equal(1, kb.KeyboardLayouts.Count)
            Dim page As KeyPad = kb.KeyboardLayouts.GetPage(0)
            Assert.Equal("Digits", page.Name)
            Assert.Equal(KeyboardLayout.Numeric, page.Layout)
            Assert.Equal(New Size(180, 40), kb.Size)
            Assert.Equal(3, page.Keys.Count)
            Assert.Equal(4, loaded.Count)
            Dim one As KeyButton = page.Keys(0), two As KeyButton = page.Keys(1), del As KeyButton = page.Keys(2)
            Assert.Equal("One", one.Caption)
            Assert.Equal("1", one.KeyText)
            Assert.Equal(New Rectangle(0, 0, 60, 40), one.Bounds)
            Assert.Equal(Color.LightGray, one.Gradient.GetSecondaryColor())
            Assert.Equal(GradientMode.Vertical, one.Gradient.GetFillStyle())
            Assert.Equal(Color.LightBlue, two.BackColor)
            Assert.Equal(KeyButton.KeyValueMode.UnicodeCommand, del.ValueMode)
            Assert.Equal(Keys.Delete, del.Keys)
            ' The bad Bounds value is skipped and the key keeps the good one.
            Assert.Equal(New Rectangle(120, 0, 60, 40), del.Bounds)
        End Sub
    End Class
End Namespace
