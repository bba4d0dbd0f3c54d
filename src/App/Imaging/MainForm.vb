' Hosts the drawing window: a canvas control, DessinPrincipal, shows one numbered page image at a
' time, and a main toolbar opens four side bars for tool, pen width, colour and ready-made
' pictures. Load sets the scale and the page folder first, then Charger_Dessin_Tools builds the
' bars from embedded resources and Charger_Dic_Images opens the current page and lists the
' pictures on disk. Moving between pages always saves the current page before
' m_nCurrentNumeroPhoto changes, because the file name is derived from that number. One timer,
' TimerPrincipal, drives either a fade of the canvas text or the slide-in of a bar: modeTimer says
' which, pointeurTimer holds the progress, and finAnimation ends one before another starts. Option
' Compare Text makes the Like patterns and string comparisons below ignore case.
Option Compare Text
Imports System.IO
Imports System.Xml.XPath
Imports System.Runtime.InteropServices
Imports DesignerSupport
Imports App.Resources2

Namespace App.Imaging
Partial Public Class MainForm
    ''' <summary>
    ''' Flags passed to SHFullScreen; show and hide values are combined with Or, one per item, as in
    ''' EnterFullScreen and ExitFullScreen.
    ''' </summary>
    Friend Enum FullScreenMode
        SHFS_SHOWTASKBAR = &H1
        SHFS_HIDETASKBAR = &H2
        SHFS_SHOWSIPBUTTON = &H4
        SHFS_HIDESIPBUTTON = &H8
        SHFS_SHOWSTARTICON = &H10
        SHFS_HIDESTARTICON = &H20
    End Enum
    Private Delegate Sub IShowWindow()
    ''' <summary>
    ''' Native calls from coredll.dll, the Windows CE core library; SetLastError keeps the native
    ''' error code for Marshal.GetLastWin32Error.
    ''' </summary>
    <DllImport("coredll.dll", SetLastError:=True)> _
    Private Shared Function SetForegroundWindow(ByVal handle As IntPtr) As Boolean


    End Function
    <DllImport("coredll.dll", SetLastError:=True)> _
    Private Shared Function AllKeys(ByVal enable As Boolean) As Boolean


    End Function
    <DllImport("coredll.dll", SetLastError:=True)> _
    Private Shared Function GetDeviceCaps(ByVal hdc As IntPtr, _
        ByVal capindex As Integer) As Integer

    End Function
    ''' <summary>
    ''' Starts the message loop on the default instance of MainForm, so its Load handler runs before
    ''' any user input.
    ''' </summary>
    Public Shared Sub Main()


        Application.Run(My.Forms.MainForm)

    End Sub

    Public Shared Sub FocusWindow(ByVal leform As Form)
        SetForegroundWindow(leform.Handle)

    End Sub
    ''' <summary>
    ''' Brings the form to the front, then asks the shell to hide the taskbar, SIP button and Start
    ''' icon for its window.
    ''' </summary>
    Public Shared Sub EnterFullScreen(ByVal leform As Form)
        SetForegroundWindow(leform.Handle)
        AppBarFullScreen(leform.Handle, FullScreenMode.SHFS_HIDETASKBAR Or FullScreenMode.SHFS_HIDESIPBUTTON Or FullScreenMode.SHFS_HIDESTARTICON)
    End Sub
    ''' <summary>
    ''' Undoes EnterFullScreen by sending the matching show flags; on closing it is called only when
    ''' Lancement is not Manuel, the same test that entered full screen.
    ''' </summary>
    Public Shared Sub ExitFullScreen(ByVal leform As Form)

        AppBarFullScreen(leform.Handle, FullScreenMode.SHFS_SHOWTASKBAR Or FullScreenMode.SHFS_SHOWSIPBUTTON Or FullScreenMode.SHFS_SHOWSTARTICON)

    End Sub
    ''' <summary>
    ''' When True, LancementPerso returns at once, so presses on the canvas never start the
    ''' character animation.
    ''' </summary>
    Dim ModeCalme As Boolean = False
    ''' <summary>
    ''' Called on each canvas mouse down. Rnd returns a value in [0,1), so about one press in five,
    ''' such as a draw of 0.13, starts AnimationPerso, while a draw of 0.2 or more does nothing.
    ''' </summary>
    Private Sub LancementPerso()
        If ModeCalme Then Exit Sub
        Dim aletoire As Single = Rnd()
        If aletoire < 0.2 Then
            AnimationPerso()
        End If

    End Sub


    ''' <summary>
    ''' Wraps SHFullScreen from aygshell.dll under another name; the second argument is a
    ''' combination of FullScreenMode flags.
    ''' </summary>
    <DllImport("aygshell.dll", EntryPoint:="SHFullScreen", SetLastError:=True)> _
    Private Shared Function AppBarFullScreen(ByVal hwnd As IntPtr, ByVal uappbarstates As FullScreenMode) As Boolean
    End Function
    Private m_sCurrentPhoto As String
    ''' <summary>
    ''' Built from m_sRepertoirePhoto, which already ends in a separator, then the page number
    ''' formatted with a format string from ProcessMemoryHelper, then a second string from it as the
    ''' tail.
    ''' </summary>
    Private ReadOnly Property NomFichierImage() As String
        Get
            ' The name depends on m_nCurrentNumeroPhoto, so it points to a different file as soon
            ' as that number changes.
            Return m_sRepertoirePhoto & m_nCurrentNumeroPhoto.ToString(ProcessMemoryHelper.ReadEncodedString(4460)) & ProcessMemoryHelper.ReadEncodedString(4468)
        End Get

    End Property
    ''' <summary>
    ''' Screen DPI divided by 96, set in Load; 1 at 96 DPI, 2 at 192 DPI.
    ''' </summary>
    Friend _scaleFactor As Single
    ''' <summary>
    ''' 1 or 2, set in Load from the primary screen size; toolbar sizes are multiplied by it, and it
    ''' chooses which resource names and which picture folder are used.
    ''' </summary>
    Friend _scaleLevel As Integer
    ''' <summary>
    ''' Folder of the page files, always ending in a directory separator; Load creates it if
    ''' missing.
    ''' </summary>
    Private m_sRepertoirePhoto As String


    ''' <summary>
    ''' Fills the colour and width bars from the embedded image resources, sets toolbar icons and
    ''' backgrounds, then selects a default tool, width and colour and pushes them to the canvas. It
    ''' must run after Load has set _scaleLevel, since every size and the resource names read depend
    ''' on it.
    ''' </summary>
    Private Sub Charger_Dessin_Tools()
        Dim maresourcecateg As System.Resources.ResourceSet
        Dim couleurs As SortedList(Of String, Drawing.Bitmap)
        Dim epaisseurs As SortedList(Of String, Drawing.Bitmap)
        Dim nomressource As String
        Dim datakey As System.Collections.DictionaryEntry
        Dim maFormeCouleur As ToolbarItem
        Dim maFormeEpaisseur As ToolbarItem

        ' The colour and width bars are cleared because they are rebuilt entirely from resources
        ' below; the other bars keep their existing buttons and only get new images.
        Me.ToolbarControlCouleur.ButtonCol.Clear()
        Me.ToolbarControlEpaisseur.ButtonCol.Clear()
        ' Sizes are multiplied, not set, so each call scales from the current size; at _scaleLevel
        ' 1 nothing changes.
        Me.ToolbarControlPrincipal.Height = Me.ToolbarControlPrincipal.Height * Me._scaleLevel
        Me.ToolbarControlOutil.Width = Me.ToolbarControlOutil.Width * Me._scaleLevel
        Me.ToolbarControlEpaisseur.Width = Me.ToolbarControlEpaisseur.Width * Me._scaleLevel
        Me.ToolbarControlCouleur.Width = Me.ToolbarControlCouleur.Width * Me._scaleLevel
        Me.ToolbarControlDessin.Width = Me.ToolbarControlDessin.Width * Me._scaleLevel


        ' Item 10 is the button that Change_Principal answers with Me.Close.
        Dim mybouton As ToolbarItem = Me.ToolbarControlPrincipal.ButtonCol.Item(10)
        mybouton.Size = New Size(mybouton.Size.Width * Me._scaleLevel, mybouton.Size.Height * Me._scaleLevel)
        ' The font is enlarged only when the screen is large but the DPI is 96, so the text grows
        ' with the doubled button.
        If Me._scaleFactor = 1 AndAlso Me._scaleLevel > 1 Then
            mybouton.m_Font = New System.Drawing.Font(mybouton.m_Font.Name, mybouton.m_Font.Size * Me._scaleLevel, mybouton.m_Font.Style)

        End If
        ' Reads the resource set for the current UI culture, creating it if needed and falling
        ' back to parent cultures, so every image resource can be walked by name.
        maresourcecateg = App.Images.ImageResources.ResourceManager.GetResourceSet(Globalization.CultureInfo.CurrentUICulture, True, True)
        ' SortedList keeps entries ordered by key, so buttons appear in name order and the fixed
        ' default indexes below refer to that order; a duplicate key makes Add throw.
        couleurs = New SortedList(Of String, Drawing.Bitmap)
        epaisseurs = New SortedList(Of String, Drawing.Bitmap)

        For Each datakey In maresourcecateg

            nomressource = datakey.Key
            ' On large screens the form_ and bchg_ names are used and the toolbar icons and
            ' backgrounds are replaced; on small screens only the Frm_ and buu_ images are read
            ' and the existing images stay.
            If Me._scaleLevel > 1 Then
                ' The text left after Substring becomes the button Text, and the colour and width
                ' loops read fixed positions in it, so resource names must keep their layout.
                If nomressource Like "form_*" Then
                    couleurs.Add(nomressource.Substring(4), datakey.Value)
                ElseIf nomressource Like "bchg_*" Then
                    epaisseurs.Add(nomressource.Substring(4), datakey.Value)
                Else

                    ' Other large-screen images are matched by exact name, case ignored, to fixed
                    ' button positions.
                    Select Case nomressource

                        Case "Toolbar_Principal_Icon_Gomme"
                            ' Positions 3 to 8 are the stamp, undo, redo, clear and page buttons
                            ' acted on in Change_Principal.
                            Me.ToolbarControlPrincipal.ButtonCol.Item(3).m_Img_Up = datakey.Value
                        Case "Toolbar_Principal_Icon_Efface"
                            Me.ToolbarControlPrincipal.ButtonCol.Item(4).m_Img_Up = datakey.Value
                        Case "Toolbar_Principal_Icon_Deplacement"
                            Me.ToolbarControlPrincipal.ButtonCol.Item(5).m_Img_Up = datakey.Value
                        Case "Toolbar_Principal_Icon_Colorisation"
                            Me.ToolbarControlPrincipal.ButtonCol.Item(6).m_Img_Up = datakey.Value
                        Case "Toolbar_Principal_Icon_Oeillet"
                            Me.ToolbarControlPrincipal.ButtonCol.Item(7).m_Img_Up = datakey.Value
                        Case "Toolbar_Principal_Icon_Ciseau"
                            Me.ToolbarControlPrincipal.ButtonCol.Item(8).m_Img_Up = datakey.Value

                        ' Outil positions 0 to 5 must follow the DrawingTool order, because
                        ' Change_Outil and ChoixOutil convert between the button index and the
                        ' tool by a plain cast.
                        Case "Toolbar_Outil_Icon_Debug"
                            Me.ToolbarControlOutil.ButtonCol.Item(0).m_Img_Up = datakey.Value
                        Case "Toolbar_Outil_Icon_Redim"
                            Me.ToolbarControlOutil.ButtonCol.Item(1).m_Img_Up = datakey.Value
                        Case "Toolbar_Outil_Icon_Brosse"
                            Me.ToolbarControlOutil.ButtonCol.Item(2).m_Img_Up = datakey.Value
                        Case "Toolbar_Outil_Icon_Crayon"
                            Me.ToolbarControlOutil.ButtonCol.Item(3).m_Img_Up = datakey.Value
                        Case "Toolbar_Outil_Icon_Forme"
                            Me.ToolbarControlOutil.ButtonCol.Item(4).m_Img_Up = datakey.Value
                        Case "Toolbar_Outil_Icon_Texte"
                            Me.ToolbarControlOutil.ButtonCol.Item(5).m_Img_Up = datakey.Value
                        ' Backgrounds: the first-level image is shared by the tool, width and
                        ' colour bars, while the drawing bar has its own.
                        Case "fond_Principale"
                            Me.ToolbarControlPrincipal.ButtonImageUp = datakey.Value
                        Case "fond_Principale_Bouton"
                            Me.ToolbarControlPrincipal.ButtonImageDown = datakey.Value
                        Case "fond_1ereBarre"
                            Me.ToolbarControlOutil.ButtonImageUp = datakey.Value
                            Me.ToolbarControlEpaisseur.ButtonImageUp = datakey.Value
                            Me.ToolbarControlCouleur.ButtonImageUp = datakey.Value
                        Case "fond_1ereBarre_Bouton"
                            Me.ToolbarControlOutil.ButtonImageDown = datakey.Value
                            Me.ToolbarControlEpaisseur.ButtonImageDown = datakey.Value
                            Me.ToolbarControlCouleur.ButtonImageDown = datakey.Value

                        Case "fond_Dessin"
                            Me.ToolbarControlDessin.ButtonImageUp = datakey.Value
                        Case "fond_Dessin_Bouton"
                            Me.ToolbarControlDessin.ButtonImageDown = datakey.Value
                    End Select
                End If
            Else
                        ' Substring(5) drops the four-character prefix and one more character, so
                        ' the positions read below count from the sixth character of the resource
                        ' name.
                        If nomressource Like "Frm_*" Then
                            couleurs.Add(nomressource.Substring(5), datakey.Value)
                        ElseIf nomressource Like "buu_*" Then
                            epaisseurs.Add(nomressource.Substring(5), datakey.Value)
                        End If


            End If
        Next


        ' Each colour button stores its colour in Valeur_logique, read from six hex digits at
        ' positions 11 to 16 of the key; for example FF, 80, 00 there give red 255, green 128,
        ' blue 0. A key shorter than 17 characters or with non-hex digits makes this throw and
        ' stops the whole load.
        For Each element As KeyValuePair(Of String, Drawing.Bitmap) In couleurs
            maFormeCouleur = New ToolbarItem
            maFormeCouleur.involeBoutonFixe = True
            maFormeCouleur.BackColor = System.Drawing.Color.Black
            maFormeCouleur.ForeColor = System.Drawing.Color.Gray
            maFormeCouleur.BackgroundColor = System.Drawing.Color.White
            maFormeCouleur.m_Img_Up = element.Value
            maFormeCouleur.MemberType = ItemStyle.Image
            maFormeCouleur.Text = element.Key
            Dim rouge As Integer = System.Int32.Parse(maFormeCouleur.Text.Substring(11, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Dim vert As Integer = System.Int32.Parse(maFormeCouleur.Text.Substring(13, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            Dim bleu As Integer = System.Int32.Parse(maFormeCouleur.Text.Substring(15, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
            maFormeCouleur.Valeur_logique = (System.Drawing.Color.FromArgb(rouge, vert, bleu))

            Me.ToolbarControlCouleur.ButtonCol.Add(maFormeCouleur)
        Next

        ' Width buttons hold the pen width as an Integer taken from the key text after position 9;
        ' a suffix of 12 gives width 12, and a non-numeric suffix throws.
        For Each element As KeyValuePair(Of String, Drawing.Bitmap) In epaisseurs
            maFormeEpaisseur = New ToolbarItem
            maFormeEpaisseur.involeBoutonFixe = True
            maFormeEpaisseur.BackColor = System.Drawing.Color.Black
            maFormeEpaisseur.MemberType = ItemStyle.Image
            maFormeEpaisseur.ForeColor = System.Drawing.Color.Gray
            maFormeEpaisseur.BackgroundColor = System.Drawing.Color.White
            maFormeEpaisseur.m_Img_Up = element.Value
            maFormeEpaisseur.Text = element.Key
            maFormeEpaisseur.Valeur_logique = CType(maFormeEpaisseur.Text.Substring(9), Integer)
            Me.ToolbarControlEpaisseur.ButtonCol.Add(maFormeEpaisseur)
        Next
        REM       lancement de la procedure de selection par defaut
        Me.ToolbarControlOutil.SelectedIndex = 0
        ' Defaults are the first tool, fifth width and thirteenth colour in sorted key order. The
        ' first three main buttons show the chosen images and the canvas gets the same values
        ' directly, so both agree whether or not a selection event runs.
        Dim mybutondeclanchement As ToolbarItem = Me.ToolbarControlOutil.ButtonCol.Item(Me.ToolbarControlOutil.SelectedIndex)
        Me.ToolbarControlPrincipal.ButtonCol.Item(0).m_Img_Up = mybutondeclanchement.m_Img_Up
        Me.DessinPrincipal.SetTool(UndoableImageBox.DrawingTool.Pen)
        Me.ToolbarControlEpaisseur.SelectedIndex = 4
        Dim mybutondeclanchementEpaisseur As ToolbarItem = Me.ToolbarControlEpaisseur.ButtonCol.Item(Me.ToolbarControlEpaisseur.SelectedIndex)
        Me.ToolbarControlPrincipal.ButtonCol.Item(1).m_Img_Up = mybutondeclanchementEpaisseur.m_Img_Up

        Me.DessinPrincipal.SetPenWidth(CInt(mybutondeclanchementEpaisseur.Valeur_logique))
        Me.ToolbarControlCouleur.SelectedIndex = 12
        Dim mybutondeclanchementCouleur As ToolbarItem = Me.ToolbarControlCouleur.ButtonCol.Item(Me.ToolbarControlCouleur.SelectedIndex)
        Me.ToolbarControlPrincipal.ButtonCol.Item(2).m_Img_Up = mybutondeclanchementCouleur.m_Img_Up
        Me.DessinPrincipal.SetPenColor(CType(mybutondeclanchementCouleur.Valeur_logique, System.Drawing.Color))
        REM       Intialisation Barre Outil Principal
        If TranslationTable.Translations(ProcessMemoryHelper.ReadEncodedString(5158)) = ProcessMemoryHelper.ReadEncodedString(5188) Then
            Me.ToolbarControlPrincipal.SetGraphique(False)
            Me.ToolbarControlOutil.SetGraphique(False)
            Me.ToolbarControlEpaisseur.SetGraphique(False)
            Me.ToolbarControlCouleur.SetGraphique(False)
            Me.ToolbarControlDessin.SetGraphique(False)
        End If
    End Sub
    ''' <summary>
    ''' Opens the current page on the canvas, then lists the picture files for the drawing bar.
    ''' </summary>
    Private Sub Charger_Dic_Images()
        Me.DessinPrincipal.OpenImage(Me.NomFichierImage)
        Dim fichiers As String()
        Dim repertoire As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & Path.DirectorySeparatorChar

        ' Large screens or high DPI read Data directly, others Data followed by the 75 subfolder;
        ' thumbnails come from its bmp subfolder. Directory.GetFiles throws if that folder is
        ' missing, and nothing here catches it.
        If Me._scaleFactor >= 2 Or Me._scaleLevel >= 2 Then
            repertoire = repertoire & "Data"
        Else
            repertoire = repertoire & "Data" & Path.DirectorySeparatorChar & "75"
        End If
        Dim repertoire2 As String = repertoire & Path.DirectorySeparatorChar & "bmp" & Path.DirectorySeparatorChar

        fichiers = Directory.GetFiles(repertoire2)
        Me.ToolbarControlDessin.ButtonCol.Clear()
        ' One button per file, in whatever order GetFiles returns; each file is opened as a Bitmap
        ' for the button image.
        For Each fichier As String In fichiers
            Dim maFormeDessin As ToolbarItem = New ToolbarItem
            maFormeDessin.m_Img_Up = New Bitmap(fichier)
            maFormeDessin.BackColor = System.Drawing.Color.Black
            maFormeDessin.ForeColor = System.Drawing.Color.Gray
            maFormeDessin.BackgroundColor = System.Drawing.Color.White
            maFormeDessin.MemberType = ItemStyle.Image
            ' The stored path names the full-size picture of the same name in the parent data
            ' folder, not the bmp folder. Change_Dessin passes it to LoadImageScaled.
            maFormeDessin.Text = repertoire & Path.DirectorySeparatorChar & System.IO.Path.GetFileName(fichier)
            Me.ToolbarControlDessin.ButtonCol.Add(maFormeDessin)
        Next

        ' -1 leaves no picture selected at start.
        Me.ToolbarControlDessin.SelectedIndex = -1

    End Sub
    ''' <summary>
    ''' AllKeys(True) is called every time the form gains focus.
    ''' </summary>
    Private Sub MainForm_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        AllKeys(True)
    End Sub

    ''' <summary>
    ''' Reads ini.xml, takes the scale from the screen, opens page 1 and fills the bars.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Translations load first because Lancement is read at once; Manuel keeps the normal
        ' window, and any other value goes full screen.
        TranslationTable.LoadTranslations()
        If Not TranslationTable.Translations("Lancement") = "Manuel" Then
            EnterFullScreen(Me)
        End If
        Using g As Graphics = Me.CreateGraphics
            Me._scaleFactor = g.DpiX / 96.0F
        End Using
        ' Scale and page folder must be set before Charger_Dessin_Tools and Charger_Dic_Images
        ' read them. A primary screen of 1280x960 or larger gives _scaleLevel 2, and 1024x768
        ' gives 1; a screen 640 pixels high gives pasDefilement 160.
        Dim ecran As Rectangle = Screen.PrimaryScreen.Bounds
        Me._scaleLevel = If(ecran.Width >= 1280 AndAlso ecran.Height >= 960, 2, 1)
        Me.m_sRepertoirePhoto = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location), "Pages") & Path.DirectorySeparatorChar
        ' CreateDirectory does nothing if the folder already exists.
        Directory.CreateDirectory(Me.m_sRepertoirePhoto)
        ' Ten pages, starting on page 1; UpImage and downImage wrap within 1 to 10.
        Me.m_nMaxPhoto = 10
        Me.m_nCurrentNumeroPhoto = 1
        ' A bar slides in from its own height in about four ticks.
        Me.pasDefilement = Math.Max(1, ecran.Height \ 4)
        Me.Charger_Dessin_Tools()
        Me.Charger_Dic_Images()
    End Sub

    Private Sub MainForm_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ' Losing focus puts the window back into full screen when launched that way and plays the
        ' character animation.
        If Not TranslationTable.Translations("Lancement") = "Manuel" Then
            EnterFullScreen(Me)
        End If

        AnimationPerso()

    End Sub
    Private Sub MainForm_LostFocusback(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Counterpart of the GotFocus handler, passing False.
        AllKeys(False)

    End Sub

    Private Sub MainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Resize can be raised before the bars exist, hence the check; otherwise any open bar is
        ' hidden and any running animation is ended.
        If Not Me.ToolbarControlOutil Is Nothing Then Me.Fermeture_Menu_Biais()

    End Sub

    ''' <summary>
    ''' Saves translations and the current page under its current number before leaving full screen;
    ''' on an error the message is shown, but the close is not cancelled.
    ''' </summary>
    Private Sub MainForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            TranslationTable.SaveTranslations()
            Me.DessinPrincipal.SaveImage(Me.NomFichierImage)

            If Not TranslationTable.Translations("Lancement") = "Manuel" Then
                ExitFullScreen(Me)
            End If

        Catch ex As System.Exception
            If System.Diagnostics.Debugger.IsAttached() Then System.Diagnostics.Debugger.Break()
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub MainForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Try

            ' Escape, Left and Back undo; Tab and Right redo; Up and Down change page; letter keys
            ' pick a tool.
            Select Case e.KeyCode

                Case Windows.Forms.Keys.Escape, Windows.Forms.Keys.Left, Windows.Forms.Keys.Back
                    Me.DessinPrincipal.Undo()
                    e.Handled = True

                Case Windows.Forms.Keys.Tab, Windows.Forms.Keys.Right

                    Me.DessinPrincipal.Redo()
                    e.Handled = True
                Case Windows.Forms.Keys.Up

                    Me.UpImage()
                    e.Handled = True

                Case Windows.Forms.Keys.Down

                    Me.downImage()
                    e.Handled = True
                ' These go through ChoixOutil, which also updates the main bar icon and closes any
                ' open bar.
                Case Windows.Forms.Keys.P
                    Me.ChoixOutil(UndoableImageBox.DrawingTool.Pen)
                Case Windows.Forms.Keys.E
                    Me.ChoixOutil(UndoableImageBox.DrawingTool.Eraser)
                Case Windows.Forms.Keys.L
                    Me.ChoixOutil(UndoableImageBox.DrawingTool.Line)
                Case Windows.Forms.Keys.R
                    Me.ChoixOutil(UndoableImageBox.DrawingTool.Rectangle)
                Case Windows.Forms.Keys.C
                    Me.ChoixOutil(UndoableImageBox.DrawingTool.Circle)
                Case Windows.Forms.Keys.F
                    Me.ChoixOutil(UndoableImageBox.DrawingTool.Fill)
                     Case Else

            End Select
        Catch ex As System.Exception
            If System.Diagnostics.Debugger.IsAttached() Then System.Diagnostics.Debugger.Break()
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

        ' Every key is marked handled, including keys that no case matches.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Runs each time the main bar selection changes; handlers here set it back to -1, and that
    ''' change returns at the first test.
    ''' </summary>
    Private Sub Change_Principal(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolbarControlPrincipal.SelectedIndexChanged
        Dim button As ToolbarItem
        Try
            If Me.ToolbarControlPrincipal.SelectedIndex < 0 Then
                Exit Sub
            End If

            ' Any open bar and running animation are closed first, so opening a bar always starts
            ' from a clean state.
            Me.Fermeture_Menu_Biais()
            button = Me.ToolbarControlPrincipal.ButtonCol.Item(Me.ToolbarControlPrincipal.SelectedIndex)

            ' 0 to 3 open the tool, width, colour and picture bars; 4 to 8 undo, redo, clear and
            ' change page; 10 closes; 9 does nothing.
            Select Case Me.ToolbarControlPrincipal.SelectedIndex
                Case 0
                    Me.Menu_Controle(Me.ToolbarControlOutil)
                Case 1
                    Me.Menu_Controle(Me.ToolbarControlEpaisseur)
                Case 2
                    Me.Menu_Controle(Me.ToolbarControlCouleur)
                Case 3
                    Me.Menu_Controle(Me.ToolbarControlDessin)
                Case 4
                    Me.DessinPrincipal.Undo()
                Case 5
                    Me.DessinPrincipal.Redo()
                Case 6
                    Me.DessinPrincipal.ClearCurrentImage()
                Case 7
                    Me.upImage()
                Case 8
                    Me.downImage()
                Case 10
                    Me.Close()
                Case 9

            End Select
        Catch ex As System.Exception
            If System.Diagnostics.Debugger.IsAttached() Then System.Diagnostics.Debugger.Break()
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private m_nCurrentNumeroPhoto As Integer
    Private m_nMaxPhoto As Integer
    ''' <summary>
    ''' Previous page, wrapping from page 1 to m_nMaxPhoto; with 10 pages, page 1 goes to 10 and
    ''' page 4 goes to 3.
    ''' </summary>
    Private Sub UpImage()

        If (Me.m_nCurrentNumeroPhoto > 1) Then
            Me.NavigationNumeroImage(Me.m_nCurrentNumeroPhoto - 1)
        Else

            Me.NavigationNumeroImage(Me.m_nMaxPhoto)

        End If
    End Sub
    ''' <summary>
    ''' Next page, wrapping from m_nMaxPhoto back to 1; with 10 pages, page 10 goes to 1.
    ''' </summary>
    Private Sub downImage()

        If (Me.m_nCurrentNumeroPhoto < Me.m_nMaxPhoto) Then
            Me.NavigationNumeroImage(Me.m_nCurrentNumeroPhoto + 1)
        Else

            Me.NavigationNumeroImage(1)

        End If

    End Sub

    ''' <summary>
    ''' Saves under the old number before changing it, because NomFichierImage follows
    ''' m_nCurrentNumeroPhoto; in the reverse order the drawing would be written over the target
    ''' page. If saving throws, the number stays unchanged; if opening throws, the new number is
    ''' already set.
    ''' </summary>
    Private Sub NavigationNumeroImage(ByVal numeroimage As Int32)
        Try
            Me.DessinPrincipal.SaveImage(Me.NomFichierImage)

            Me.m_nCurrentNumeroPhoto = numeroimage
            ' The page number becomes the canvas text, which debutAnimation then fades from black.
            DessinPrincipal.Text = Me.m_nCurrentNumeroPhoto.ToString
            Me.DessinPrincipal.OpenImage(Me.NomFichierImage)

            Me.debutAnimation()
        Catch ex As System.IO.IOException

            If System.Diagnostics.Debugger.IsAttached() Then System.Diagnostics.Debugger.Break()
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Catch ex As System.Exception
            If System.Diagnostics.Debugger.IsAttached() Then System.Diagnostics.Debugger.Break()
            MsgBox(ex.Message, MsgBoxStyle.Critical)

        End Try
    End Sub

    ''' <summary>
    ''' Places the bar centred on the pointer's X, kept inside the form, then slides it in. Example:
    ''' with form width 800 and bar width 300, a pointer at 100 gives Left 0, and a pointer at 700
    ''' gives 550, held to 500.
    ''' </summary>
    Private Sub Menu_Controle(ByVal mymenu As ToolbarControl)

        Dim mypos As Integer
        REM         Recupérer la position du curseur en X
        mypos = System.Math.Max(System.Windows.Forms.Control.MousePosition.X - (mymenu.Width \ 2), 0)
        REM      Ne pas dépasser le bord droit de la Form
        mypos = System.Math.Min(mypos, Me.Width - mymenu.Width)
        mymenu.Left = mypos
        REM         Permet de corriger la hauteur en fonction des dimensions de la Form
        mymenu.Top = 0
        ' The bar takes the form height minus the main bar height; debutDefilement then moves its
        ' Top from this height to 0.
        mymenu.Height = Me.Height - Me.ToolbarControlPrincipal.Height

        mymenu.Visible = True
        Me.debutDefilement(mymenu)
    End Sub
    ''' <summary>
    ''' Hides all four bars and ends any animation, which also enables the form again if a slide was
    ''' running.
    ''' </summary>
    Private Sub Fermeture_Menu_Biais()
        Me.ToolbarControlOutil.Visible = False
        Me.ToolbarControlEpaisseur.Visible = False
        Me.ToolbarControlCouleur.Visible = False
        Me.ToolbarControlDessin.Visible = False

        Me.finAnimation()
    End Sub
    Private Sub Change_Outil(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolbarControlOutil.SelectedIndexChanged
        ' -1 comes from resets and is ignored; otherwise the index is cast straight to a
        ' DrawingTool.
        If Me.ToolbarControlOutil.SelectedIndex < 0 Then Exit Sub
        Try
            Me.ChoixOutil(CType(Me.ToolbarControlOutil.SelectedIndex, UndoableImageBox.DrawingTool))
        Catch ex As System.Exception
            If System.Diagnostics.Debugger.IsAttached() Then System.Diagnostics.Debugger.Break()
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Single entry point for tool changes from keys and the tool bar: clears the main bar
    ''' selection, copies the tool's icon to main button 0 using the tool value as the bar index,
    ''' and sets the canvas tool.
    ''' </summary>
    Private Sub ChoixOutil(ByVal Outils As UndoableImageBox.DrawingTool)
        Me.Fermeture_Menu_Biais()
        Me.ToolbarControlPrincipal.SelectedIndex = -1
        Me.ToolbarControlPrincipal.ButtonCol.Item(0).m_Img_Up = Me.ToolbarControlOutil.ButtonCol.Item(CType(Outils, Integer)).m_Img_Up
        Me.DessinPrincipal.SetTool(Outils)
    End Sub
    ''' <summary>
    ''' Picked width: hides its bar, shows its image on main button 1, and passes its stored width
    ''' to the canvas.
    ''' </summary>
    Private Sub Change_Epaisseur(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolbarControlEpaisseur.SelectedIndexChanged
        Dim button As ToolbarItem
        Try
            button = Me.ToolbarControlEpaisseur.ButtonCol.Item(Me.ToolbarControlEpaisseur.SelectedIndex)
            Me.ToolbarControlEpaisseur.Visible = False
            Me.ToolbarControlPrincipal.SelectedIndex = -1
            Me.ToolbarControlPrincipal.ButtonCol.Item(1).m_Img_Up = button.m_Img_Up
            Me.DessinPrincipal.SetPenWidth(CType(button.Valeur_logique, Int32))

        Catch ex As System.Exception
            If System.Diagnostics.Debugger.IsAttached() Then System.Diagnostics.Debugger.Break()
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Picked colour: the same steps as Change_Epaisseur, with main button 2 and the stored Color.
    ''' </summary>
    Private Sub Change_Couleur(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolbarControlCouleur.SelectedIndexChanged
        Dim button As ToolbarItem
        Try
            button = Me.ToolbarControlCouleur.ButtonCol.Item(Me.ToolbarControlCouleur.SelectedIndex)

            Me.ToolbarControlCouleur.Visible = False
            Me.ToolbarControlPrincipal.SelectedIndex = -1
            Me.ToolbarControlPrincipal.ButtonCol.Item(2).m_Img_Up = button.m_Img_Up
            Me.DessinPrincipal.SetPenColor(CType(button.Valeur_logique, System.Drawing.Color))

        Catch ex As System.Exception
            If System.Diagnostics.Debugger.IsAttached() Then System.Diagnostics.Debugger.Break()
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Picked picture: the button Text holds the file path from Charger_Dic_Images, and the canvas
    ''' loads it scaled.
    ''' </summary>
    Private Sub Change_Dessin(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolbarControlDessin.SelectedIndexChanged
        Dim button As ToolbarItem
        Try
            button = Me.ToolbarControlDessin.ButtonCol.Item(Me.ToolbarControlDessin.SelectedIndex)
            Me.ToolbarControlDessin.Visible = False
            Me.ToolbarControlPrincipal.SelectedIndex = -1
            Me.DessinPrincipal.LoadImageScaled(button.Text)
        Catch ex As System.Exception
            If System.Diagnostics.Debugger.IsAttached() Then System.Diagnostics.Debugger.Break()
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the canvas when its history changes; buttons 4 and 5 are the undo and redo cases
    ''' of Change_Principal.
    ''' </summary>
    Private Sub miseAjourBarreOption(ByVal peutAnnuler As Boolean, ByVal peutRetablir As Boolean) Handles DessinPrincipal.HistoryChanged
        Me.ToolbarControlPrincipal.SelectedIndex = -1
        Me.ToolbarControlPrincipal.ButtonCol.Item(4).Enabled = peutAnnuler
        Me.ToolbarControlPrincipal.ButtonCol.Item(5).Enabled = peutRetablir

    End Sub
    ''' <summary>
    ''' A press on the canvas closes any open bar and may start the character animation.
    ''' </summary>
    Private Sub MouseFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DessinPrincipal.MouseDown
        Try
            Me.Fermeture_Menu_Biais()
            Me.LancementPerso()
        Catch ex As System.Exception
            If System.Diagnostics.Debugger.IsAttached() Then System.Diagnostics.Debugger.Break()
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "Animation"
    ''' <summary>
    ''' Shows a character in the middle of the canvas, in the canvas font, and fades it out as
    ''' debutAnimation fades the page number.
    ''' </summary>
    Private Sub AnimationPerso()
        ' debutAnimation can clear the canvas text through finAnimation, so the character is set
        ' after it.
        Me.debutAnimation()
        Me.DessinPrincipal.Text = "J"
    End Sub

    ''' <summary>
    ''' Starts a fade of the canvas text: ends any current animation, restarts the level at 0 with
    ''' black text, and lets the timer step it.
    ''' </summary>
    Private Sub debutAnimation()
        Me.finAnimation()
        Me.pointeurTimer = 0
        Me.modeTimer = AnimationState.CLIGNOTEMENTACTION
        Me.DessinPrincipal.ForeColor = Color.Black
        Me.TimerPrincipal.Enabled = True
        Me.DessinPrincipal.Invalidate()
    End Sub
    ''' <summary>
    ''' Which animation the timer is driving; INACTION when none is running.
    ''' </summary>
    Private modeTimer As AnimationState
    ''' <summary>
    ''' Shared progress value: the grey level in fade mode, and the bar's Top in slide mode.
    ''' </summary>
    Private pointeurTimer As Int32


    Private Enum AnimationState
        INACTION = 0
        CLIGNOTEMENTACTION = 1
        DEFILEMENTACTION = 2
    End Enum
    ''' <summary>
    ''' Bar being slid in; debutDefilement sets it before slide mode starts, so defilementfin always
    ''' has one.
    ''' </summary>
    Private barreActive As ToolbarControl
    ''' <summary>
    ''' Pixels the bar moves per tick, at least 1, so a slide always ends.
    ''' </summary>
    Private pasDefilement As Int32
    ''' <summary>
    ''' Slides the bar up from its own height by pasDefilement each tick until Top reaches 0.
    ''' </summary>
    Private Sub debutDefilement(ByVal monmenu As ToolbarControl)
        ' Ending the previous animation first also restores an earlier bar to Top 0 and enables
        ' the form.
        Me.finAnimation()

        Me.barreActive = monmenu
        Me.modeTimer = AnimationState.DEFILEMENTACTION
        Me.pointeurTimer = Me.barreActive.Height
        Me.barreActive.Top = Me.pointeurTimer
        ' Input is blocked during the slide. Only defilementfin enables the form again, so
        ' every way out of a slide must go through it.
        Me.Enabled = False
        Me.TimerPrincipal.Enabled = True
    End Sub

    ''' <summary>
    ''' Stops whichever animation is running; with INACTION nothing happens.
    ''' </summary>
    Private Sub finAnimation()
        Select Case Me.modeTimer
            Case AnimationState.CLIGNOTEMENTACTION
                Me.clignotementfin()
            Case AnimationState.DEFILEMENTACTION
                Me.defilementfin()
        End Select
    End Sub
    ''' <summary>
    ''' Ends the fade and clears the canvas text.
    ''' </summary>
    Private Sub clignotementfin()
        Me.TimerPrincipal.Enabled = False
        Me.modeTimer = AnimationState.INACTION
        Me.DessinPrincipal.Text = Nothing
    End Sub

    ''' <summary>
    ''' Ends the slide with the bar at Top 0, whatever the last step was, and enables the form
    ''' again.
    ''' </summary>
    Private Sub defilementfin()
        Me.TimerPrincipal.Enabled = False

        Me.barreActive.Top = 0

        Me.Enabled = True
        Me.modeTimer = AnimationState.INACTION
    End Sub
    ''' <summary>
    ''' Each timer tick advances the active animation.
    ''' </summary>
    Private Sub temporise(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerPrincipal.Tick

        Select Case Me.modeTimer
            Case AnimationState.INACTION
                Me.TimerPrincipal.Enabled = False
            Case AnimationState.CLIGNOTEMENTACTION
                ' The fade adds 25 per tick, giving greys 25, 50 and so on up to 225 on ticks 1 to
                ' 9; tick 10 reaches 250 and ends it, so FromArgb never gets a value above 225.
                Me.pointeurTimer = Me.pointeurTimer + 25
                If (Me.pointeurTimer >= 250) Then
                    Me.clignotementfin()
                Else

                    Me.DessinPrincipal.ForeColor = Color.FromArgb(Me.pointeurTimer, Me.pointeurTimer, Me.pointeurTimer)
                End If
                Me.DessinPrincipal.Invalidate()
            Case AnimationState.DEFILEMENTACTION
                ' Example: with bar height 600 and step 160, Top becomes 440, 280 and 120, then
                ' -40 ends the slide at 0 on the fourth tick.
                Me.pointeurTimer = Me.pointeurTimer - Me.pasDefilement
                If (Me.pointeurTimer <= 0) Then
                    Me.defilementfin()
                Else

                    Me.barreActive.Top = Me.pointeurTimer
                End If

                Me.barreActive.Invalidate()
        End Select
    End Sub
#End Region

End Class
End Namespace
