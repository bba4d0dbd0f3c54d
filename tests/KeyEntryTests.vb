Imports System.Reflection
Imports App.Imaging

Namespace Tests
    Public Class KeyEntryTests
        <Fact>
        Public Sub ChecksumRunsThePostfixTemplateOncePerKeyCharacter()
            ' s5426 is the previous result, s5420 the character code, s5414 the index; s5448 adds,
            ' s5454 subtracts, s5460 multiplies.
            Assert.Equal(131, ChecksumCalculator.ComputeChecksum("s5426 s5420 s5448", "AB"))
            ' Subtracting both codes from 0 gives -131, which comes back as a 16 bit value, so the
            ' result is masked with &HFFFF.
            Assert.Equal((-65 - 66) And &HFFFF, ChecksumCalculator.ComputeChecksum("s5426 s5420 s5454", "AB"))
            ' The index starts at 0: 0 * 65 + 0 gives 0, then 1 * 66 + 0 gives 66.
            Assert.Equal(66, ChecksumCalculator.ComputeChecksum("s5414 s5420 s5460 s5426 s5448", "AB"))
            ' Past ten characters only the first and last five count: A to E and H to L.
            Assert.Equal(335 + 370, ChecksumCalculator.ComputeChecksum("s5426 s5420 s5448", "ABCDEFGHIJKL"))
            ' The expected text formats 131 with the same format string the method reads, so the
            ' check does not depend on what that string contains.
            Assert.Equal(131.ToString("s5400"), ChecksumCalculator.ComputeHexChecksum("s5426 s5420 s5448", "AB"))
        End Sub

        <Fact>
        Public Sub ChecksumReadsItsKeyFromTheRegistry()
            ' The key text "AB" is written under the current user's hive, and the Finally block
            ' deletes it so that later tests see no stored key.
            Using k As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("s5348")
                k.SetValue("s5388", "AB")
            End Using
            Try
                Assert.Equal("AB", ChecksumCalculator.ReadRegistryValue())
                ' The overload without a key text reads it from the registry and gives the same
                ' 131 as passing "AB" directly.
                Assert.Equal(131, ChecksumCalculator.ComputeChecksum("s5426 s5420 s5448"))
            Finally
                Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("s5348")
            End Try
            ' With the registry entry deleted there is no key text to read, and the hex form
            ' returns an empty string rather than throwing.
            Assert.Equal("", ChecksumCalculator.ComputeHexChecksum("s5426 s5420 s5448"))
        End Sub

        <Fact>
        Public Sub ChecksumErrorsGiveAnEmptyString()
            ' Each of these fails in a different way: an empty template, an empty key, a template
            ' that leaves an extra operand (1) unused, an unknown token, and a division by zero.
            ' The hex form turns every one into "".
            Assert.Equal("", ChecksumCalculator.ComputeHexChecksum("", "AB"))
            Assert.Equal("", ChecksumCalculator.ComputeHexChecksum("s5426 s5420 s5448", ""))
            Assert.Equal("", ChecksumCalculator.ComputeHexChecksum("1 s5426 s5420 s5448", "AB"))
            Assert.Equal("", ChecksumCalculator.ComputeHexChecksum("s5426 s5420 s9999", "AB"))
            Assert.Equal("", ChecksumCalculator.ComputeHexChecksum("s5420 0 s5466", "AB"))
            ' Only the hex form catches errors; the numeric form lets the division by zero escape.
            Assert.Throws(Of DivideByZeroException)(Sub() ChecksumCalculator.ComputeChecksum("s5420 0 s5466", "AB"))
        End Sub

        <Fact>
        Public Sub DialogKeepsDigitsAndShowsItsTitle()
            Using dialog As New KeyEntryForm()
                ' Calls the protected OnKeyPress of the text box through reflection and reports
                ' Handled. True means the character was rejected, so digits and backspace (code 8)
                ' are let through while letters and spaces are blocked.
                Dim filter = Function(c As Char) As Boolean
                                 Dim e As New KeyPressEventArgs(c)
                                 GetType(Control).GetMethod("OnKeyPress", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(dialog.TextBoxKey, New Object() {e})
                                 Return e.Handled
                             End Function
                Assert.False(filter("7"c))
                Assert.False(filter(ChrW(8)))
                Assert.True(filter("a"c))
                Assert.True(filter(" "c))
                Assert.Equal(5, dialog.TextBoxKey.MaxLength)

                Dim title As String = Nothing
                ' The Shown handler captures the title once the dialog is visible, then sets
                ' DialogResult to No, which closes the modal dialog so that ShowAboutDialog
                ' returns without user input.
                AddHandler dialog.Shown, Sub(s, e)
                                             title = dialog.LabelTitre.Text
                                             dialog.DialogResult = DialogResult.No
                                         End Sub
                dialog.TextBoxKey.Text = "123"
                Assert.Equal(DialogResult.No, dialog.ShowAboutDialog())
                Dim v As Version = GetType(KeyEntryForm).Assembly.GetName().Version
                ' The title is built from the assembly version's major and minor numbers with
                ' fixed text around them.
                Assert.Equal("Apps1934" & v.Major & "s1942" & v.Minor, title)
                ' The text "123" was typed before showing, but after a No result GetEnteredKey
                ' returns an empty string.
                Assert.Equal("", dialog.GetEnteredKey)
            End Using
        End Sub
    End Class
End Namespace
