Imports System.IO

Namespace Examples
    ''' <summary>
    ''' The libraries' and the dialog's public calls, one per first argument: tabs, keyboard,
    ''' keyentry, or checksum TEMPLATE KEY.
    ''' </summary>
    Module Program
        ''' <summary>
        ''' Main returns the process exit code: 0 after any recognized command runs, and 2 from
        ''' Usage when the command is missing or unknown, or when checksum lacks its two values.
        ''' </summary>
        Function Main(ByVal args As String()) As Integer
            ' An empty argument list becomes "", which matches no Case and falls through to Usage.
            Select Case If(args.Length > 0, args(0), "")
                Case "tabs"
                    Dim host As New DesignerSupport.ItemHost With {.Dock = DockStyle.Fill}
                    For Each name As String In {"First", "Second"}
                        Dim panel As New DesignerSupport.TabPanel()
                        panel.GetTabItem().Text = name
                        panel.Controls.Add(New Label With {.Text = name & " panel", .AutoSize = True, .Location = New Point(10, 10)})
                        host.TabPanels.AddItem(panel)
                    Next
                    Run("Tabs", host)
                Case "keyboard"
                    Dim keyboard As New Keyboard.VirtualKeyboard With {.Dock = DockStyle.Bottom}
                    ' The layout file is looked up in the application's base directory rather than
                    ' the working directory, so keyboard.xml must sit beside the executable.
                    keyboard.LoadLayoutFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "keyboard.xml"))
                    AddHandler keyboard.KeyPressed, Sub(s, e) Console.WriteLine("KeyPressed: " & e.Element.ToString() & " " & e.Element.KeyText)
                    ' Passing False builds the form without running it, so the text box can be
                    ' added before Application.Run starts the message loop.
                    Dim form As Form = Run("Keyboard", keyboard, False)
                    form.Controls.Add(New TextBox With {.Dock = DockStyle.Top})
                    Application.Run(form)
                Case "keyentry"
                    Using dialog As New App.Imaging.KeyEntryForm()
                        ' The keypad's Yes and No keys are hidden strings; Enter and Escape stand in.
                        dialog.KeyPreview = True
                        AddHandler dialog.KeyDown, Sub(s, e)
                                                       If e.KeyCode = Keys.Enter Then dialog.DialogResult = DialogResult.Yes
                                                       If e.KeyCode = Keys.Escape Then dialog.DialogResult = DialogResult.No
                                                   End Sub
                        Console.WriteLine("Result: " & dialog.ShowAboutDialog().ToString())
                        ' The entered key is read after the dialog has closed but before the Using
                        ' block disposes it.
                        Console.WriteLine("Code: " & dialog.GetEnteredKey)
                    End Using
                Case "checksum"
                    ' The template and key are both required, so fewer than three arguments prints
                    ' usage and returns 2.
                    If args.Length < 3 Then Return Usage()
                    Console.WriteLine("ComputeHexChecksum: " & App.Imaging.ChecksumCalculator.ComputeHexChecksum(args(1), args(2)))
                    Console.WriteLine("ComputeChecksum: " & App.Imaging.ChecksumCalculator.ComputeChecksum(args(1), args(2)))
                Case Else
                    Return Usage()
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' With start left True, Application.Run blocks until the window closes. With False, the
        ''' caller must run the returned form itself.
        ''' </summary>
        Private Function Run(ByVal title As String, ByVal content As Control, Optional ByVal start As Boolean = True) As Form
            ' ClientSize sets the inner area, so the window is larger by its border and title bar.
            Dim form As New Form With {.Text = title, .ClientSize = New Size(360, 240)}
            form.Controls.Add(content)
            If start Then Application.Run(form)
            Return form
        End Function

        Private Function Usage() As Integer
            ' Usage goes to standard error, so standard output carries only results.
            Console.Error.WriteLine("usage: Examples.exe tabs | keyboard | keyentry | checksum TEMPLATE KEY")
            Return 2
        End Function
    End Module
End Namespace
