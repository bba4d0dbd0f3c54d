' Numeric key-entry dialog with an on-screen keyboard, whose layout index becomes 1 when the main
' form's scale level is above 1. ShowAboutDialog clears the previous entry, sets the title label
' to the assembly title and major/minor version, then shows the form modally. On-screen key texts
' decide whether the dialog closes with Yes or No, and callers then read GetEnteredKey.
Option Compare Text
Imports System.Reflection
Imports App.Resources2
Namespace App.Imaging
Partial Public Class KeyEntryForm

    ''' <summary>
    ''' Read after the dialog closes; each ShowAboutDialog call empties it first.
    ''' </summary>
    Public ReadOnly Property GetEnteredKey() As String
        Get
            Return TextBoxKey.Text()
        End Get
    End Property

#Region " Assembly Attribute Accessors "

    ''' <summary>
    ''' Returns the assembly title.
    ''' </summary>
    Private ReadOnly Property AssemblyTitle() As String
        Get
            Dim attributes() As Object = _
                Assembly.GetExecutingAssembly(). _
                GetCustomAttributes(GetType(AssemblyTitleAttribute), False)
            ' With no title attribute this returns Nothing, which the title concatenation treats
            ' as an empty string.
            If attributes IsNot Nothing AndAlso attributes.Length > 0 Then
                Dim titleAttribute As AssemblyTitleAttribute = _
                    DirectCast(attributes(0), AssemblyTitleAttribute)
                Return titleAttribute.Title
            End If
            Return Nothing
        End Get
    End Property

#End Region

    Public Sub New()
        InitializeComponent()
        If My.Forms.MainForm._scaleLevel > 1 Then
            Me.CustomKeyboard1.SelectedLayoutIndex = 1
        End If
    End Sub

    Public Function ShowAboutDialog() As DialogResult
        TextBoxKey.Text = Nothing ' On ne garde pas le password
        LabelTitre.Text = Me.AssemblyTitle + ProcessMemoryHelper.ReadEncodedString(1934) + Assembly.GetExecutingAssembly.GetName().Version.Major.ToString + ProcessMemoryHelper.ReadEncodedString(1942) + Assembly.GetExecutingAssembly.GetName().Version.Minor.ToString
        Return MyBase.ShowDialog
    End Function

    Private Sub TextBoxKey_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxKey.KeyPress
        Dim keyascii As Integer
        keyascii = AscW(e.KeyChar)

        ' Only codes 48–57 (digits) and 8 (backspace) pass; any other character is marked handled,
        ' so the text box drops it.
        Select Case keyascii
            Case 48 To 57   ' Chiffres
            Case 8     ' BackSpace
            Case Else
                e.Handled = True
        End Select
    End Sub

    Private Sub CustomKeyboard1_KeyPressing(ByVal sender As Object, ByVal e As Keyboard.KeyActionEventArgs) Handles CustomKeyboard1.KeyPressing


    End Sub

    Private Sub CustomKeyboard1_KeyPressed(ByVal sender As Object, ByVal e As Keyboard.KeyActionEventArgs) Handles CustomKeyboard1.KeyPressed

        ' Under Option Compare Text these string cases match regardless of letter case.
        Select Case e.Element.KeyText()

            Case ProcessMemoryHelper.ReadEncodedString(1948)
                Keyboard.VirtualKeyboard.SendDefaultSequence()
            Case ProcessMemoryHelper.ReadEncodedString(1956)
                ' Setting DialogResult closes the modal form, so ShowDialog returns Yes; _handled
                ' marks the key as consumed.
                Me.DialogResult = System.Windows.Forms.DialogResult.Yes
                e._handled = True
            Case ProcessMemoryHelper.ReadEncodedString(1964)
                Me.DialogResult = System.Windows.Forms.DialogResult.No
                e._handled = True
        End Select

    End Sub
End Class
End Namespace
