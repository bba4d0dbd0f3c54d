Imports App.Resources2
Namespace App.Imaging
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KeyEntryForm
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ''NOTE : la procédure suivante est requise par le Concepteur Windows Form
    ''Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    ''Ne la modifiez pas à l'aide de l'éditeur de code.
    <Global.System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim TabPage1 As Keyboard.KeyPad = New Keyboard.KeyPad
        Dim ButtonBkPad As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim ButtonChar As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button5 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button6 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button7 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button8 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button9 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button10 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button11 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button12 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim ButtonApost As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim ButtonEnter As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim ButtonErase As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(KeyEntryForm))
        Dim TabPage1_0 As Keyboard.KeyPad = New Keyboard.KeyPad
        Dim ButtonBkPad2 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim ButtonChar2 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button13 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button14 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button15 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button16 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button17 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button18 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button19 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button20 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button21 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button22 As Keyboard.KeyButton = New Keyboard.KeyButton
        Dim Button23 As Keyboard.KeyButton = New Keyboard.KeyButton
        Me.CustomKeyboard1 = New Keyboard.VirtualKeyboard
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.LabelTitre = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBoxKey = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'CustomKeyboard1
        '
        Me.CustomKeyboard1.AutoCorrectForVga = False
        Me.CustomKeyboard1.BackColor = System.Drawing.Color.Black
        Me.CustomKeyboard1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CustomKeyboard1.ForeColor = System.Drawing.Color.White
        '
        'TabPage1
        '
        TabPage1.EnableTextOnSkin = True
        TabPage1.Height = 160
        ButtonBkPad.SetBackColor(System.Drawing.Color.Transparent)
        ButtonBkPad.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        ButtonBkPad.SetBounds(New System.Drawing.Rectangle(61, 122, 59, 38))
        ButtonBkPad.SetForeColor(System.Drawing.Color.White)
        ButtonBkPad.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        ButtonBkPad.SetKeyText(ProcessMemoryHelper.ReadEncodedString(612))
        ButtonBkPad.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        ButtonBkPad.SetCaption(ProcessMemoryHelper.ReadEncodedString(618))
        ButtonBkPad.SetSelectedBackColor(System.Drawing.Color.Transparent)
        ButtonBkPad.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        ButtonBkPad.SetText(ProcessMemoryHelper.ReadEncodedString(626))
        ButtonBkPad.SetAlignment(Keyboard.ButtonShape.Rounded)
        ButtonChar.SetBackColor(System.Drawing.Color.Transparent)
        ButtonChar.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        ButtonChar.SetBounds(New System.Drawing.Rectangle(0, 2, 60, 38))
        ButtonChar.SetForeColor(System.Drawing.Color.White)
        ButtonChar.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        ButtonChar.SetKeyText(ProcessMemoryHelper.ReadEncodedString(632))
        ButtonChar.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        ButtonChar.SetCaption(ProcessMemoryHelper.ReadEncodedString(638))
        ButtonChar.SetSelectedBackColor(System.Drawing.Color.Transparent)
        ButtonChar.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        ButtonChar.SetText(ProcessMemoryHelper.ReadEncodedString(646))
        ButtonChar.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button5.SetBackColor(System.Drawing.Color.Transparent)
        Button5.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button5.SetBounds(New System.Drawing.Rectangle(61, 2, 59, 38))
        Button5.SetForeColor(System.Drawing.Color.White)
        Button5.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button5.SetKeyText(ProcessMemoryHelper.ReadEncodedString(652))
        Button5.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button5.SetCaption(ProcessMemoryHelper.ReadEncodedString(658))
        Button5.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button5.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button5.SetText(ProcessMemoryHelper.ReadEncodedString(666))
        Button5.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button6.SetBackColor(System.Drawing.Color.Transparent)
        Button6.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button6.SetBounds(New System.Drawing.Rectangle(121, 2, 59, 38))
        Button6.SetForeColor(System.Drawing.Color.White)
        Button6.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button6.SetKeyText(ProcessMemoryHelper.ReadEncodedString(672))
        Button6.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button6.SetCaption(ProcessMemoryHelper.ReadEncodedString(678))
        Button6.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button6.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button6.SetText(ProcessMemoryHelper.ReadEncodedString(686))
        Button6.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button7.SetBackColor(System.Drawing.Color.Transparent)
        Button7.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button7.SetBounds(New System.Drawing.Rectangle(0, 42, 60, 38))
        Button7.SetForeColor(System.Drawing.Color.White)
        Button7.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button7.SetKeyText(ProcessMemoryHelper.ReadEncodedString(692))
        Button7.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button7.SetCaption(ProcessMemoryHelper.ReadEncodedString(698))
        Button7.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button7.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button7.SetText(ProcessMemoryHelper.ReadEncodedString(706))
        Button7.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button8.SetBackColor(System.Drawing.Color.Transparent)
        Button8.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button8.SetBounds(New System.Drawing.Rectangle(61, 42, 59, 38))
        Button8.SetForeColor(System.Drawing.Color.White)
        Button8.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button8.SetKeyText(ProcessMemoryHelper.ReadEncodedString(712))
        Button8.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button8.SetCaption(ProcessMemoryHelper.ReadEncodedString(718))
        Button8.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button8.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button8.SetText(ProcessMemoryHelper.ReadEncodedString(726))
        Button8.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button9.SetBackColor(System.Drawing.Color.Transparent)
        Button9.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button9.SetBounds(New System.Drawing.Rectangle(121, 42, 59, 38))
        Button9.SetForeColor(System.Drawing.Color.White)
        Button9.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button9.SetKeyText(ProcessMemoryHelper.ReadEncodedString(732))
        Button9.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button9.SetCaption(ProcessMemoryHelper.ReadEncodedString(738))
        Button9.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button9.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button9.SetText(ProcessMemoryHelper.ReadEncodedString(746))
        Button9.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button10.SetBackColor(System.Drawing.Color.Transparent)
        Button10.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button10.SetBounds(New System.Drawing.Rectangle(0, 82, 60, 38))
        Button10.SetForeColor(System.Drawing.Color.White)
        Button10.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button10.SetKeyText(ProcessMemoryHelper.ReadEncodedString(752))
        Button10.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button10.SetCaption(ProcessMemoryHelper.ReadEncodedString(758))
        Button10.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button10.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button10.SetText(ProcessMemoryHelper.ReadEncodedString(766))
        Button10.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button11.SetBackColor(System.Drawing.Color.Transparent)
        Button11.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button11.SetBounds(New System.Drawing.Rectangle(61, 82, 59, 38))
        Button11.SetForeColor(System.Drawing.Color.White)
        Button11.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button11.SetKeyText(ProcessMemoryHelper.ReadEncodedString(772))
        Button11.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button11.SetCaption(ProcessMemoryHelper.ReadEncodedString(778))
        Button11.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button11.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button11.SetText(ProcessMemoryHelper.ReadEncodedString(786))
        Button11.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button12.SetBackColor(System.Drawing.Color.Transparent)
        Button12.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button12.SetBounds(New System.Drawing.Rectangle(121, 82, 59, 38))
        Button12.SetForeColor(System.Drawing.Color.White)
        Button12.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button12.SetKeyText(ProcessMemoryHelper.ReadEncodedString(792))
        Button12.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button12.SetCaption(ProcessMemoryHelper.ReadEncodedString(798))
        Button12.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button12.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button12.SetText(ProcessMemoryHelper.ReadEncodedString(806))
        Button12.SetAlignment(Keyboard.ButtonShape.Rounded)
        ButtonApost.SetBackColor(System.Drawing.Color.Transparent)
        ButtonApost.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        ButtonApost.SetBounds(New System.Drawing.Rectangle(0, 122, 60, 38))
        ButtonApost.SetForeColor(System.Drawing.Color.White)
        ButtonApost.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        ButtonApost.SetIsFunctionKey(True)
        ButtonApost.SetKeyText(ProcessMemoryHelper.ReadEncodedString(812))
        ButtonApost.SetValueMode(Keyboard.KeyButton.KeyValueMode.Alternate)
        ButtonApost.SetCaption(ProcessMemoryHelper.ReadEncodedString(820))
        ButtonApost.SetSelectedBackColor(System.Drawing.Color.Transparent)
        ButtonApost.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        ButtonApost.SetText(ProcessMemoryHelper.ReadEncodedString(828))
        ButtonApost.SetAlignment(Keyboard.ButtonShape.Rounded)
        ButtonEnter.SetBackColor(System.Drawing.Color.Transparent)
        ButtonEnter.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        ButtonEnter.SetBounds(New System.Drawing.Rectangle(181, 82, 59, 78))
        ButtonEnter.SetForeColor(System.Drawing.Color.White)
        ButtonEnter.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        ButtonEnter.SetIsFunctionKey(True)
        ButtonEnter.SetKeyText(ProcessMemoryHelper.ReadEncodedString(836))
        ButtonEnter.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        ButtonEnter.SetCaption(ProcessMemoryHelper.ReadEncodedString(844))
        ButtonEnter.SetSelectedBackColor(System.Drawing.Color.Transparent)
        ButtonEnter.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        ButtonEnter.SetText(ProcessMemoryHelper.ReadEncodedString(852))
        ButtonEnter.SetAlignment(Keyboard.ButtonShape.Rounded)
        ButtonErase.SetBackColor(System.Drawing.Color.Transparent)
        ButtonErase.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        ButtonErase.SetBounds(New System.Drawing.Rectangle(181, 0, 59, 78))
        ButtonErase.SetForeColor(System.Drawing.Color.White)
        ButtonErase.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        ButtonErase.SetIsFunctionKey(True)
        ButtonErase.SetKeyText(ProcessMemoryHelper.ReadEncodedString(860))
        ButtonErase.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        ButtonErase.SetCaption(ProcessMemoryHelper.ReadEncodedString(870))
        ButtonErase.SetSelectedBackColor(System.Drawing.Color.Transparent)
        ButtonErase.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        ButtonErase.SetText(ProcessMemoryHelper.ReadEncodedString(880))
        ButtonErase.SetAlignment(Keyboard.ButtonShape.Rounded)
        TabPage1.Keys.AddKey(ButtonBkPad)
        TabPage1.Keys.AddKey(ButtonChar)
        TabPage1.Keys.AddKey(Button5)
        TabPage1.Keys.AddKey(Button6)
        TabPage1.Keys.AddKey(Button7)
        TabPage1.Keys.AddKey(Button8)
        TabPage1.Keys.AddKey(Button9)
        TabPage1.Keys.AddKey(Button10)
        TabPage1.Keys.AddKey(Button11)
        TabPage1.Keys.AddKey(Button12)
        TabPage1.Keys.AddKey(ButtonApost)
        TabPage1.Keys.AddKey(ButtonEnter)
        TabPage1.Keys.AddKey(ButtonErase)
        TabPage1.Name = ProcessMemoryHelper.ReadEncodedString(890)
        TabPage1.NormalImage = CType(resources.GetObject(ProcessMemoryHelper.ReadEncodedString(920)), System.Drawing.Bitmap)
        TabPage1.PressedImage = CType(resources.GetObject(ProcessMemoryHelper.ReadEncodedString(948)), System.Drawing.Bitmap)
        TabPage1.Layout = Keyboard.KeyboardLayout.Numeric
        TabPage1.Width = 640
        '
        'TabPage1_0
        '
        TabPage1_0.EnableTextOnSkin = True
        TabPage1_0.Height = 320
        ButtonBkPad2.SetBackColor(System.Drawing.Color.Transparent)
        ButtonBkPad2.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        ButtonBkPad2.SetBounds(New System.Drawing.Rectangle(122, 244, 118, 76))
        ButtonBkPad2.SetFont(New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(992), 16.0!, System.Drawing.FontStyle.Regular))
        ButtonBkPad2.SetForeColor(System.Drawing.Color.White)
        ButtonBkPad2.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        ButtonBkPad2.SetKeyText(ProcessMemoryHelper.ReadEncodedString(1008))
        ButtonBkPad2.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        ButtonBkPad2.SetCaption(ProcessMemoryHelper.ReadEncodedString(1014))
        ButtonBkPad2.SetSelectedBackColor(System.Drawing.Color.Transparent)
        ButtonBkPad2.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        ButtonBkPad2.SetText(ProcessMemoryHelper.ReadEncodedString(1022))
        ButtonBkPad2.SetAlignment(Keyboard.ButtonShape.Rounded)
        ButtonChar2.SetBackColor(System.Drawing.Color.Transparent)
        ButtonChar2.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        ButtonChar2.SetBounds(New System.Drawing.Rectangle(0, 4, 120, 76))
        ButtonChar2.SetFont(New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1028), 16.0!, System.Drawing.FontStyle.Regular))
        ButtonChar2.SetForeColor(System.Drawing.Color.White)
        ButtonChar2.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        ButtonChar2.SetKeyText(ProcessMemoryHelper.ReadEncodedString(1044))
        ButtonChar2.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        ButtonChar2.SetCaption(ProcessMemoryHelper.ReadEncodedString(1050))
        ButtonChar2.SetSelectedBackColor(System.Drawing.Color.Transparent)
        ButtonChar2.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        ButtonChar2.SetText(ProcessMemoryHelper.ReadEncodedString(1058))
        ButtonChar2.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button13.SetBackColor(System.Drawing.Color.Transparent)
        Button13.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button13.SetBounds(New System.Drawing.Rectangle(122, 4, 118, 76))
        Button13.SetFont(New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1064), 16.0!, System.Drawing.FontStyle.Regular))
        Button13.SetForeColor(System.Drawing.Color.White)
        Button13.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button13.SetKeyText(ProcessMemoryHelper.ReadEncodedString(1080))
        Button13.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button13.SetCaption(ProcessMemoryHelper.ReadEncodedString(1086))
        Button13.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button13.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button13.SetText(ProcessMemoryHelper.ReadEncodedString(1094))
        Button13.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button14.SetBackColor(System.Drawing.Color.Transparent)
        Button14.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button14.SetBounds(New System.Drawing.Rectangle(242, 4, 118, 76))
        Button14.SetFont(New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1100), 16.0!, System.Drawing.FontStyle.Regular))
        Button14.SetForeColor(System.Drawing.Color.White)
        Button14.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button14.SetKeyText(ProcessMemoryHelper.ReadEncodedString(1116))
        Button14.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button14.SetCaption(ProcessMemoryHelper.ReadEncodedString(1122))
        Button14.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button14.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button14.SetText(ProcessMemoryHelper.ReadEncodedString(1130))
        Button14.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button15.SetBackColor(System.Drawing.Color.Transparent)
        Button15.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button15.SetBounds(New System.Drawing.Rectangle(0, 84, 120, 76))
        Button15.SetFont(New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1136), 16.0!, System.Drawing.FontStyle.Regular))
        Button15.SetForeColor(System.Drawing.Color.White)
        Button15.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button15.SetKeyText(ProcessMemoryHelper.ReadEncodedString(1152))
        Button15.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button15.SetCaption(ProcessMemoryHelper.ReadEncodedString(1158))
        Button15.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button15.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button15.SetText(ProcessMemoryHelper.ReadEncodedString(1166))
        Button15.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button16.SetBackColor(System.Drawing.Color.Transparent)
        Button16.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button16.SetBounds(New System.Drawing.Rectangle(122, 84, 118, 76))
        Button16.SetFont(New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1172), 16.0!, System.Drawing.FontStyle.Regular))
        Button16.SetForeColor(System.Drawing.Color.White)
        Button16.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button16.SetKeyText(ProcessMemoryHelper.ReadEncodedString(1188))
        Button16.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button16.SetCaption(ProcessMemoryHelper.ReadEncodedString(1194))
        Button16.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button16.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button16.SetText(ProcessMemoryHelper.ReadEncodedString(1202))
        Button16.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button17.SetBackColor(System.Drawing.Color.Transparent)
        Button17.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button17.SetBounds(New System.Drawing.Rectangle(242, 84, 118, 76))
        Button17.SetFont(New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1208), 16.0!, System.Drawing.FontStyle.Regular))
        Button17.SetForeColor(System.Drawing.Color.White)
        Button17.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button17.SetKeyText(ProcessMemoryHelper.ReadEncodedString(1224))
        Button17.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button17.SetCaption(ProcessMemoryHelper.ReadEncodedString(1230))
        Button17.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button17.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button17.SetText(ProcessMemoryHelper.ReadEncodedString(1238))
        Button17.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button18.SetBackColor(System.Drawing.Color.Transparent)
        Button18.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button18.SetBounds(New System.Drawing.Rectangle(0, 164, 120, 76))
        Button18.SetFont(New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1244), 16.0!, System.Drawing.FontStyle.Regular))
        Button18.SetForeColor(System.Drawing.Color.White)
        Button18.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button18.SetKeyText(ProcessMemoryHelper.ReadEncodedString(1260))
        Button18.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button18.SetCaption(ProcessMemoryHelper.ReadEncodedString(1266))
        Button18.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button18.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button18.SetText(ProcessMemoryHelper.ReadEncodedString(1274))
        Button18.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button19.SetBackColor(System.Drawing.Color.Transparent)
        Button19.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button19.SetBounds(New System.Drawing.Rectangle(122, 164, 118, 76))
        Button19.SetFont(New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1280), 16.0!, System.Drawing.FontStyle.Regular))
        Button19.SetForeColor(System.Drawing.Color.White)
        Button19.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button19.SetKeyText(ProcessMemoryHelper.ReadEncodedString(1296))
        Button19.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button19.SetCaption(ProcessMemoryHelper.ReadEncodedString(1302))
        Button19.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button19.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button19.SetText(ProcessMemoryHelper.ReadEncodedString(1310))
        Button19.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button20.SetBackColor(System.Drawing.Color.Transparent)
        Button20.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button20.SetBounds(New System.Drawing.Rectangle(242, 164, 118, 76))
        Button20.SetFont(New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1316), 16.0!, System.Drawing.FontStyle.Regular))
        Button20.SetForeColor(System.Drawing.Color.White)
        Button20.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button20.SetKeyText(ProcessMemoryHelper.ReadEncodedString(1332))
        Button20.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button20.SetCaption(ProcessMemoryHelper.ReadEncodedString(1338))
        Button20.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button20.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button20.SetText(ProcessMemoryHelper.ReadEncodedString(1346))
        Button20.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button21.SetBackColor(System.Drawing.Color.Transparent)
        Button21.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button21.SetBounds(New System.Drawing.Rectangle(0, 244, 120, 76))
        Button21.SetFont(New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1352), 16.0!, System.Drawing.FontStyle.Regular))
        Button21.SetForeColor(System.Drawing.Color.White)
        Button21.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button21.SetIsFunctionKey(True)
        Button21.SetKeyText(ProcessMemoryHelper.ReadEncodedString(1368))
        Button21.SetValueMode(Keyboard.KeyButton.KeyValueMode.Alternate)
        Button21.SetCaption(ProcessMemoryHelper.ReadEncodedString(1376))
        Button21.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button21.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button21.SetText(ProcessMemoryHelper.ReadEncodedString(1384))
        Button21.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button22.SetBackColor(System.Drawing.Color.Transparent)
        Button22.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button22.SetBounds(New System.Drawing.Rectangle(362, 164, 118, 156))
        Button22.SetFont(New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1392), 16.0!, System.Drawing.FontStyle.Regular))
        Button22.SetForeColor(System.Drawing.Color.White)
        Button22.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button22.SetIsFunctionKey(True)
        Button22.SetKeyText(ProcessMemoryHelper.ReadEncodedString(1408))
        Button22.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button22.SetCaption(ProcessMemoryHelper.ReadEncodedString(1416))
        Button22.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button22.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button22.SetText(ProcessMemoryHelper.ReadEncodedString(1424))
        Button22.SetAlignment(Keyboard.ButtonShape.Rounded)
        Button23.SetBackColor(System.Drawing.Color.Transparent)
        Button23.SetBorderStyle(System.Windows.Forms.BorderStyle.None)
        Button23.SetBounds(New System.Drawing.Rectangle(362, 0, 118, 156))
        Button23.SetFont(New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1432), 16.0!, System.Drawing.FontStyle.Regular))
        Button23.SetForeColor(System.Drawing.Color.White)
        Button23.SetGradient(New Keyboard.KeyColorScheme(System.Drawing.Color.LightGray, System.Drawing.Color.DarkGray, Keyboard.GradientMode.Vertical))
        Button23.SetIsFunctionKey(True)
        Button23.SetKeyText(ProcessMemoryHelper.ReadEncodedString(1448))
        Button23.SetValueMode(Keyboard.KeyButton.KeyValueMode.Normal)
        Button23.SetCaption(ProcessMemoryHelper.ReadEncodedString(1458))
        Button23.SetSelectedBackColor(System.Drawing.Color.Transparent)
        Button23.SetSelectedForeColor(System.Drawing.Color.SkyBlue)
        Button23.SetText(ProcessMemoryHelper.ReadEncodedString(1468))
        Button23.SetAlignment(Keyboard.ButtonShape.Rounded)
        TabPage1_0.Keys.AddKey(ButtonBkPad2)
        TabPage1_0.Keys.AddKey(ButtonChar2)
        TabPage1_0.Keys.AddKey(Button13)
        TabPage1_0.Keys.AddKey(Button14)
        TabPage1_0.Keys.AddKey(Button15)
        TabPage1_0.Keys.AddKey(Button16)
        TabPage1_0.Keys.AddKey(Button17)
        TabPage1_0.Keys.AddKey(Button18)
        TabPage1_0.Keys.AddKey(Button19)
        TabPage1_0.Keys.AddKey(Button20)
        TabPage1_0.Keys.AddKey(Button21)
        TabPage1_0.Keys.AddKey(Button22)
        TabPage1_0.Keys.AddKey(Button23)
        TabPage1_0.Name = ProcessMemoryHelper.ReadEncodedString(1478)
        TabPage1_0.NormalImage = CType(resources.GetObject(ProcessMemoryHelper.ReadEncodedString(1506)), System.Drawing.Bitmap)
        TabPage1_0.PressedImage = CType(resources.GetObject(ProcessMemoryHelper.ReadEncodedString(1534)), System.Drawing.Bitmap)
        TabPage1_0.Layout = Keyboard.KeyboardLayout.Numeric
        TabPage1_0.Width = 640
        Me.CustomKeyboard1.KeyboardLayouts.AddPage(TabPage1)
        Me.CustomKeyboard1.KeyboardLayouts.AddPage(TabPage1_0)
        Me.CustomKeyboard1.Location = New System.Drawing.Point(0, 320)
        Me.CustomKeyboard1.Name = ProcessMemoryHelper.ReadEncodedString(1578)
        Me.CustomKeyboard1.ControlSize = New System.Drawing.Size(640, 160)
        Me.CustomKeyboard1.TabIndex = 0
        Me.CustomKeyboard1.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox1.Image = CType(resources.GetObject(ProcessMemoryHelper.ReadEncodedString(1612)), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = ProcessMemoryHelper.ReadEncodedString(1650)
        Me.PictureBox1.Size = New System.Drawing.Size(640, 48)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'LabelTitre
        '
        Me.LabelTitre.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelTitre.Font = New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1676), 16.0!, Global.System.Drawing.FontStyle.Regular)
        Me.LabelTitre.ForeColor = System.Drawing.Color.Black
        Me.LabelTitre.Location = New System.Drawing.Point(0, 48)
        Me.LabelTitre.Name = ProcessMemoryHelper.ReadEncodedString(1692)
        Me.LabelTitre.Size = New System.Drawing.Size(640, 26)
        Me.LabelTitre.Text = ProcessMemoryHelper.ReadEncodedString(1716)
        Me.LabelTitre.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1738), 14.0!, System.Drawing.FontStyle.Regular)
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(33, 106)
        Me.Label2.Name = ProcessMemoryHelper.ReadEncodedString(1754)
        Me.Label2.Size = New System.Drawing.Size(100, 29)
        Me.Label2.Text = ProcessMemoryHelper.ReadEncodedString(1770)
        '
        'TextBoxKey
        '
        Me.TextBoxKey.BackColor = System.Drawing.Color.White
        Me.TextBoxKey.Font = New System.Drawing.Font(ProcessMemoryHelper.ReadEncodedString(1794), 14.0!, Global.System.Drawing.FontStyle.Regular)
        Me.TextBoxKey.ForeColor = System.Drawing.Color.Black
        Me.TextBoxKey.Location = New System.Drawing.Point(139, 106)
        Me.TextBoxKey.MaxLength = 5
        Me.TextBoxKey.Name = ProcessMemoryHelper.ReadEncodedString(1810)
        Me.TextBoxKey.Size = New System.Drawing.Size(69, 29)
        Me.TextBoxKey.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top _
                    Or System.Windows.Forms.AnchorStyles.Left _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(0, 75)
        Me.Label1.Name = ProcessMemoryHelper.ReadEncodedString(1834)
        Me.Label1.Size = New System.Drawing.Size(640, 20)
        Me.Label1.Text = ProcessMemoryHelper.ReadEncodedString(1850)
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'KeyEntryForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(640, 480)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBoxKey)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LabelTitre)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.CustomKeyboard1)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject(ProcessMemoryHelper.ReadEncodedString(1880)), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = ProcessMemoryHelper.ReadEncodedString(1904)
        Me.Text = ProcessMemoryHelper.ReadEncodedString(1922)
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
    End Sub
    Friend WithEvents CustomKeyboard1 As Keyboard.VirtualKeyboard
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LabelTitre As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxKey As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
