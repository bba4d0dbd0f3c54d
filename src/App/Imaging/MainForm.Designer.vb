Imports System.Xml.XPath
Imports System.Runtime.InteropServices
Imports DesignerSupport
Imports App.Resources2


Namespace App.Imaging
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form


    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Dim Toolbar_Principal_Icon_Gomme As ToolbarItem = New ToolbarItem
        Dim Toolbar_Principal_Icon_Separeteur_Principal As ToolbarItem
        Dim Toolbar_Principal_Icon_Quitter As ToolbarItem
        Dim Toolbar_Outil_Icon_Debug As ToolbarItem
        Dim Toolbar_Outil_Icon_Redim As ToolbarItem
        Dim Toolbar_Outil_Icon_Brosse As ToolbarItem
        Dim Toolbar_Outil_Icon_Crayon As ToolbarItem
        Dim Toolbar_Outil_Icon_Forme As ToolbarItem
        Dim Toolbar_Outil_Icon_Texte As ToolbarItem
        Dim Toolbar_Principal_Icon_Efface As ToolbarItem = New ToolbarItem
        Dim Toolbar_Principal_Icon_Deplacement As ToolbarItem = New ToolbarItem
        Dim Toolbar_Principal_Icon_Colorisation As ToolbarItem = New ToolbarItem
        Dim Toolbar_Principal_Icon_Oeillet As ToolbarItem = New ToolbarItem
        Dim Toolbar_Principal_Icon_Ciseau As ToolbarItem = New ToolbarItem
        Dim Toolbar_Principal_Icon_Nudge_up As ToolbarItem = New ToolbarItem
        Dim Toolbar_Principal_Icon_Nudge_down As ToolbarItem = New ToolbarItem
        Dim Toolbar_Principal_Icon_Navigation As ToolbarItem = New ToolbarItem
        Toolbar_Principal_Icon_Separeteur_Principal = New ToolbarItem
        Toolbar_Principal_Icon_Quitter = New ToolbarItem
        Toolbar_Outil_Icon_Debug = New ToolbarItem
        Toolbar_Outil_Icon_Redim = New ToolbarItem
        Toolbar_Outil_Icon_Brosse = New ToolbarItem
        Toolbar_Outil_Icon_Crayon = New ToolbarItem
        Toolbar_Outil_Icon_Forme = New ToolbarItem
        Toolbar_Outil_Icon_Texte = New ToolbarItem
        Me.ToolbarControlPrincipal = New ToolbarControl
        Me.ToolbarControlOutil = New ToolbarControl
        Me.ToolbarControlEpaisseur = New ToolbarControl
        Me.ToolbarControlCouleur = New ToolbarControl
        Me.ToolbarControlDessin = New ToolbarControl
        Me.TimerPrincipal = New System.Windows.Forms.Timer
        Me.DessinPrincipal = New UndoableImageBox
        Me.SuspendLayout()
        '
        'ToolbarControlPrincipal
        '
        Me.ToolbarControlPrincipal.BackColor = System.Drawing.Color.Black
        Me.ToolbarControlPrincipal.ButtonImageDown = CType(resources.GetObject("ToolbarControlPrincipal.ButtonImageDown"), System.Drawing.Bitmap)
        Me.ToolbarControlPrincipal.ButtonImageUp = CType(resources.GetObject("ToolbarControlPrincipal.ButtonImageUp"), System.Drawing.Bitmap)
        Me.ToolbarControlPrincipal.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolbarControlPrincipal.ForeColor = System.Drawing.Color.White
        '
        'Toolbar_Principal_Icon_Gomme
        '
        Toolbar_Principal_Icon_Gomme.involeBoutonFixe = True
        Toolbar_Principal_Icon_Gomme.BackColor = System.Drawing.Color.Black
        Toolbar_Principal_Icon_Gomme.Size = New System.Drawing.Size(50, 50)
        Toolbar_Principal_Icon_Gomme.ForeColor = System.Drawing.Color.Gray
        Toolbar_Principal_Icon_Gomme.BackgroundColor = System.Drawing.Color.White
        Toolbar_Principal_Icon_Gomme.m_Img_Up = CType(resources.GetObject("Toolbar_Principal_Icon_Gomme.Image"), System.Drawing.Bitmap)
        Toolbar_Principal_Icon_Gomme.MemberType = ItemStyle.Image
        Toolbar_Principal_Icon_Gomme.Text = "Gomme"
        '
        'Toolbar_Principal_Icon_Efface
        '
        Toolbar_Principal_Icon_Efface.involeBoutonFixe = True
        Toolbar_Principal_Icon_Efface.BackColor = System.Drawing.Color.Black
        Toolbar_Principal_Icon_Efface.Size = New System.Drawing.Size(50, 50)
        Toolbar_Principal_Icon_Efface.ForeColor = System.Drawing.Color.Gray
        Toolbar_Principal_Icon_Efface.BackgroundColor = System.Drawing.Color.White
        Toolbar_Principal_Icon_Efface.m_Img_Up = CType(resources.GetObject("Toolbar_Principal_Icon_Efface.Image"), System.Drawing.Bitmap)
        Toolbar_Principal_Icon_Efface.MemberType = ItemStyle.Image
        Toolbar_Principal_Icon_Efface.Text = "Efface"
        '
        'Toolbar_Principal_Icon_Deplacement
        '
        Toolbar_Principal_Icon_Deplacement.involeBoutonFixe = True
        Toolbar_Principal_Icon_Deplacement.BackColor = System.Drawing.Color.Black
        Toolbar_Principal_Icon_Deplacement.Size = New System.Drawing.Size(50, 50)
        Toolbar_Principal_Icon_Deplacement.ForeColor = System.Drawing.Color.Gray
        Toolbar_Principal_Icon_Deplacement.BackgroundColor = System.Drawing.Color.White
        Toolbar_Principal_Icon_Deplacement.m_Img_Up = CType(resources.GetObject("Toolbar_Principal_Icon_Deplacement.Image"), System.Drawing.Bitmap)
        Toolbar_Principal_Icon_Deplacement.MemberType = ItemStyle.Image
        Toolbar_Principal_Icon_Deplacement.Text = "Deplacement"
        '
        'Toolbar_Principal_Icon_Colorisation
        '
        Toolbar_Principal_Icon_Colorisation.BackColor = System.Drawing.Color.Black
        Toolbar_Principal_Icon_Colorisation.Size = New System.Drawing.Size(50, 50)
        Toolbar_Principal_Icon_Colorisation.ForeColor = System.Drawing.Color.Gray
        Toolbar_Principal_Icon_Colorisation.BackgroundColor = System.Drawing.Color.White
        Toolbar_Principal_Icon_Colorisation.m_Img_Up = CType(resources.GetObject("Toolbar_Principal_Icon_Colorisation.Image"), System.Drawing.Bitmap)
        Toolbar_Principal_Icon_Colorisation.MemberType = ItemStyle.Image
        Toolbar_Principal_Icon_Colorisation.Text = "Colorisation"
        '
        'Toolbar_Principal_Icon_Oeillet
        '
        Toolbar_Principal_Icon_Oeillet.involeBoutonFixe = True
        Toolbar_Principal_Icon_Oeillet.BackColor = System.Drawing.Color.Black
        Toolbar_Principal_Icon_Oeillet.Size = New System.Drawing.Size(50, 50)
        Toolbar_Principal_Icon_Oeillet.Enabled = False
        Toolbar_Principal_Icon_Oeillet.ForeColor = System.Drawing.Color.Gray
        Toolbar_Principal_Icon_Oeillet.BackgroundColor = System.Drawing.Color.White
        Toolbar_Principal_Icon_Oeillet.m_Img_Up = CType(resources.GetObject("Toolbar_Principal_Icon_Oeillet.Image"), System.Drawing.Bitmap)
        Toolbar_Principal_Icon_Oeillet.MemberType = ItemStyle.Image
        Toolbar_Principal_Icon_Oeillet.Text = "Oeillet"
        Toolbar_Principal_Icon_Oeillet.Alignement = ItemAlignment.Right
        '
        'Toolbar_Principal_Icon_Ciseau
        '
        Toolbar_Principal_Icon_Ciseau.involeBoutonFixe = True
        Toolbar_Principal_Icon_Ciseau.BackColor = System.Drawing.Color.Black
        Toolbar_Principal_Icon_Ciseau.Size = New System.Drawing.Size(50, 50)
        Toolbar_Principal_Icon_Ciseau.Enabled = False
        Toolbar_Principal_Icon_Ciseau.ForeColor = System.Drawing.Color.Gray
        Toolbar_Principal_Icon_Ciseau.BackgroundColor = System.Drawing.Color.White
        Toolbar_Principal_Icon_Ciseau.m_Img_Up = CType(resources.GetObject("Toolbar_Principal_Icon_Ciseau.Image"), System.Drawing.Bitmap)
        Toolbar_Principal_Icon_Ciseau.MemberType = ItemStyle.Image
        Toolbar_Principal_Icon_Ciseau.Text = "Ciseau"
        Toolbar_Principal_Icon_Ciseau.Alignement = ItemAlignment.Right
        '
        'Toolbar_Principal_Icon_Nudge_up
        '
        Toolbar_Principal_Icon_Nudge_up.involeBoutonFixe = True
        Toolbar_Principal_Icon_Nudge_up.BackColor = System.Drawing.Color.Black
        Toolbar_Principal_Icon_Nudge_up.Size = New System.Drawing.Size(50, 50)
        Toolbar_Principal_Icon_Nudge_up.ForeColor = System.Drawing.Color.Gray
        Toolbar_Principal_Icon_Nudge_up.BackgroundColor = System.Drawing.Color.White
        Toolbar_Principal_Icon_Nudge_up.m_Img_Up = CType(resources.GetObject("Toolbar_Principal_Icon_Nudge_up.Image"), System.Drawing.Bitmap)
        Toolbar_Principal_Icon_Nudge_up.MemberType = ItemStyle.Image
        Toolbar_Principal_Icon_Nudge_up.Text = "Nudge_up"
        Toolbar_Principal_Icon_Nudge_up.Alignement = ItemAlignment.Right
        '
        'Toolbar_Principal_Icon_Nudge_down
        '
        Toolbar_Principal_Icon_Nudge_down.involeBoutonFixe = True
        Toolbar_Principal_Icon_Nudge_down.BackColor = System.Drawing.Color.Black
        Toolbar_Principal_Icon_Nudge_down.Size = New System.Drawing.Size(50, 50)
        Toolbar_Principal_Icon_Nudge_down.ForeColor = System.Drawing.Color.Gray
        Toolbar_Principal_Icon_Nudge_down.BackgroundColor = System.Drawing.Color.White
        Toolbar_Principal_Icon_Nudge_down.m_Img_Up = CType(resources.GetObject("Toolbar_Principal_Icon_Nudge_down.Image"), System.Drawing.Bitmap)
        Toolbar_Principal_Icon_Nudge_down.MemberType = ItemStyle.Image
        Toolbar_Principal_Icon_Nudge_down.Text = "Nudge_down"
        Toolbar_Principal_Icon_Nudge_down.Alignement = ItemAlignment.Right
        '
        'Toolbar_Principal_Icon_Navigation
        '
        Toolbar_Principal_Icon_Navigation.involeBoutonFixe = True
        Toolbar_Principal_Icon_Navigation.BackColor = System.Drawing.Color.Black
        Toolbar_Principal_Icon_Navigation.Size = New System.Drawing.Size(50, 50)
        Toolbar_Principal_Icon_Navigation.ForeColor = System.Drawing.Color.Gray
        Toolbar_Principal_Icon_Navigation.BackgroundColor = System.Drawing.Color.White
        Toolbar_Principal_Icon_Navigation.m_Img_Up = CType(resources.GetObject(ProcessMemoryHelper.ReadEncodedString(2724)), System.Drawing.Bitmap)
        Toolbar_Principal_Icon_Navigation.MemberType = ItemStyle.Image
        Toolbar_Principal_Icon_Navigation.Text = ProcessMemoryHelper.ReadEncodedString(2778)
        Toolbar_Principal_Icon_Navigation.Alignement = ItemAlignment.Right
        '
        'Toolbar_Principal_Icon_Separeteur_Principal
        '
        Toolbar_Principal_Icon_Separeteur_Principal.BackColor = System.Drawing.Color.DimGray
        Toolbar_Principal_Icon_Separeteur_Principal.Size = New System.Drawing.Size(50, 50)
        Toolbar_Principal_Icon_Separeteur_Principal.ForeColor = System.Drawing.Color.Gray
        Toolbar_Principal_Icon_Separeteur_Principal.BackgroundColor = System.Drawing.Color.White
        Toolbar_Principal_Icon_Separeteur_Principal.MemberType = ItemStyle.Text
        Toolbar_Principal_Icon_Separeteur_Principal.Text = "Separeteur_Principal"
        Toolbar_Principal_Icon_Separeteur_Principal.Tips = "Separeteur_Principal"
        Toolbar_Principal_Icon_Separeteur_Principal.Alignement = ItemAlignment.Right
        Toolbar_Principal_Icon_Separeteur_Principal.trackMousePress = False
        '
        'Toolbar_Principal_Icon_Quitter
        '
        Toolbar_Principal_Icon_Quitter.BackColor = System.Drawing.Color.Black
        Toolbar_Principal_Icon_Quitter.Size = New System.Drawing.Size(10, 10)
        Toolbar_Principal_Icon_Quitter.ForeColor = System.Drawing.Color.Gray
        Toolbar_Principal_Icon_Quitter.BackgroundColor = System.Drawing.Color.IndianRed
        Toolbar_Principal_Icon_Quitter.MemberType = ItemStyle.Text
        Toolbar_Principal_Icon_Quitter.Text = "Quitter"
        Toolbar_Principal_Icon_Quitter.Tips = "Quitter"
        Toolbar_Principal_Icon_Quitter.ButtonShape = ToolbarMode.Ellipse
        Toolbar_Principal_Icon_Quitter.Alignement = ItemAlignment.Right
        '
        'ToolbarControlPrincipal
        '
        Me.ToolbarControlPrincipal.ButtonCol.Add(Toolbar_Principal_Icon_Gomme)
        Me.ToolbarControlPrincipal.ButtonCol.Add(Toolbar_Principal_Icon_Efface)
        Me.ToolbarControlPrincipal.ButtonCol.Add(Toolbar_Principal_Icon_Deplacement)
        Me.ToolbarControlPrincipal.ButtonCol.Add(Toolbar_Principal_Icon_Colorisation)
        Me.ToolbarControlPrincipal.ButtonCol.Add(Toolbar_Principal_Icon_Oeillet)
        Me.ToolbarControlPrincipal.ButtonCol.Add(Toolbar_Principal_Icon_Ciseau)
        Me.ToolbarControlPrincipal.ButtonCol.Add(Toolbar_Principal_Icon_Nudge_up)
        Me.ToolbarControlPrincipal.ButtonCol.Add(Toolbar_Principal_Icon_Nudge_down)
        Me.ToolbarControlPrincipal.ButtonCol.Add(Toolbar_Principal_Icon_Navigation)
        Me.ToolbarControlPrincipal.ButtonCol.Add(Toolbar_Principal_Icon_Separeteur_Principal)
        Me.ToolbarControlPrincipal.ButtonCol.Add(Toolbar_Principal_Icon_Quitter)
        Me.ToolbarControlPrincipal.ButtonShape = ToolbarMode.Rectangle
        Me.ToolbarControlPrincipal.Location = New System.Drawing.Point(0, 430)
        Me.ToolbarControlPrincipal.Name = "ToolbarControlPrincipal"
        Me.ToolbarControlPrincipal.ReselectCurentItemOnClosing = False
        Me.ToolbarControlPrincipal.SelectedIndex = -1
        Me.ToolbarControlPrincipal.Size = New System.Drawing.Size(640, 50)
        Me.ToolbarControlPrincipal.TabIndex = 0
        Me.ToolbarControlPrincipal.Timer_Delais = 8
        '
        'ToolbarControlOutil
        '
        Me.ToolbarControlOutil.BackColor = System.Drawing.Color.Black
        Me.ToolbarControlOutil.ButtonImageDown = CType(resources.GetObject("ToolbarControlOutil.ButtonImageDown"), System.Drawing.Bitmap)
        Me.ToolbarControlOutil.ButtonImageUp = CType(resources.GetObject("ToolbarControlOutil.ButtonImageUp"), System.Drawing.Bitmap)
        Me.ToolbarControlOutil.Cloture_Option = ToolbarLayout.Vertical
        Me.ToolbarControlOutil.ForeColor = System.Drawing.Color.White
        '
        'Toolbar_Outil_Icon_Debug
        '
        Toolbar_Outil_Icon_Debug.involeBoutonFixe = True
        Toolbar_Outil_Icon_Debug.BackColor = System.Drawing.Color.Black
        Toolbar_Outil_Icon_Debug.Size = New System.Drawing.Size(50, 45)
        Toolbar_Outil_Icon_Debug.ForeColor = System.Drawing.Color.Gray
        Toolbar_Outil_Icon_Debug.BackgroundColor = System.Drawing.Color.White
        Toolbar_Outil_Icon_Debug.m_Img_Up = CType(resources.GetObject("Toolbar_Outil_Icon_Debug.Image"), System.Drawing.Bitmap)
        Toolbar_Outil_Icon_Debug.MemberType = ItemStyle.Image
        Toolbar_Outil_Icon_Debug.Text = "Zoom"
        '
        'Toolbar_Outil_Icon_Redim
        '
        Toolbar_Outil_Icon_Redim.involeBoutonFixe = True
        Toolbar_Outil_Icon_Redim.BackColor = System.Drawing.Color.Black
        Toolbar_Outil_Icon_Redim.Size = New System.Drawing.Size(50, 45)
        Toolbar_Outil_Icon_Redim.ForeColor = System.Drawing.Color.Gray
        Toolbar_Outil_Icon_Redim.BackgroundColor = System.Drawing.Color.White
        Toolbar_Outil_Icon_Redim.m_Img_Up = CType(resources.GetObject("Toolbar_Outil_Icon_Redim.Image"), System.Drawing.Bitmap)
        Toolbar_Outil_Icon_Redim.MemberType = ItemStyle.Image
        Toolbar_Outil_Icon_Redim.Text = "Redimension"
        '
        'Toolbar_Outil_Icon_Brosse
        '
        Toolbar_Outil_Icon_Brosse.involeBoutonFixe = True
        Toolbar_Outil_Icon_Brosse.BackColor = System.Drawing.Color.Black
        Toolbar_Outil_Icon_Brosse.Size = New System.Drawing.Size(50, 45)
        Toolbar_Outil_Icon_Brosse.ForeColor = System.Drawing.Color.Gray
        Toolbar_Outil_Icon_Brosse.BackgroundColor = System.Drawing.Color.White
        Toolbar_Outil_Icon_Brosse.m_Img_Up = CType(resources.GetObject("Toolbar_Outil_Icon_Brosse.Image"), System.Drawing.Bitmap)
        Toolbar_Outil_Icon_Brosse.MemberType = ItemStyle.Image
        Toolbar_Outil_Icon_Brosse.Text = "Brosse"
        '
        'Toolbar_Outil_Icon_Crayon
        '
        Toolbar_Outil_Icon_Crayon.involeBoutonFixe = True
        Toolbar_Outil_Icon_Crayon.BackColor = System.Drawing.Color.Black
        Toolbar_Outil_Icon_Crayon.Size = New System.Drawing.Size(50, 45)
        Toolbar_Outil_Icon_Crayon.ForeColor = System.Drawing.Color.Gray
        Toolbar_Outil_Icon_Crayon.BackgroundColor = System.Drawing.Color.White
        Toolbar_Outil_Icon_Crayon.m_Img_Up = CType(resources.GetObject("Toolbar_Outil_Icon_Crayon.Image"), System.Drawing.Bitmap)
        Toolbar_Outil_Icon_Crayon.MemberType = ItemStyle.Image
        Toolbar_Outil_Icon_Crayon.Text = "Crayon"
        '
        'Toolbar_Outil_Icon_Forme
        '
        Toolbar_Outil_Icon_Forme.involeBoutonFixe = True
        Toolbar_Outil_Icon_Forme.BackColor = System.Drawing.Color.Black
        Toolbar_Outil_Icon_Forme.Size = New System.Drawing.Size(50, 45)
        Toolbar_Outil_Icon_Forme.ForeColor = System.Drawing.Color.Gray
        Toolbar_Outil_Icon_Forme.m_Img_Up = CType(resources.GetObject("Toolbar_Outil_Icon_Forme.Image"), System.Drawing.Bitmap)
        Toolbar_Outil_Icon_Forme.MemberType = ItemStyle.Image
        Toolbar_Outil_Icon_Forme.Text = "Formes"
        '
        'Toolbar_Outil_Icon_Texte
        '
        Toolbar_Outil_Icon_Texte.involeBoutonFixe = True
        Toolbar_Outil_Icon_Texte.BackColor = System.Drawing.Color.Black
        Toolbar_Outil_Icon_Texte.Size = New System.Drawing.Size(50, 45)
        Toolbar_Outil_Icon_Texte.ForeColor = System.Drawing.Color.Gray
        Toolbar_Outil_Icon_Texte.BackgroundColor = System.Drawing.Color.White
        Toolbar_Outil_Icon_Texte.m_Img_Up = CType(resources.GetObject("Toolbar_Outil_Icon_Texte.Image"), System.Drawing.Bitmap)
        Toolbar_Outil_Icon_Texte.MemberType = ItemStyle.Image
        Toolbar_Outil_Icon_Texte.Text = "Texte"
        '
        'ToolbarControlOutil
        '
        Me.ToolbarControlOutil.ButtonCol.Add(Toolbar_Outil_Icon_Debug)
        Me.ToolbarControlOutil.ButtonCol.Add(Toolbar_Outil_Icon_Redim)
        Me.ToolbarControlOutil.ButtonCol.Add(Toolbar_Outil_Icon_Brosse)
        Me.ToolbarControlOutil.ButtonCol.Add(Toolbar_Outil_Icon_Crayon)
        Me.ToolbarControlOutil.ButtonCol.Add(Toolbar_Outil_Icon_Forme)
        Me.ToolbarControlOutil.ButtonCol.Add(Toolbar_Outil_Icon_Texte)
        Me.ToolbarControlOutil.ButtonShape = ToolbarMode.RoundRectangle
        Me.ToolbarControlOutil.Location = New System.Drawing.Point(0, 0)
        Me.ToolbarControlOutil.Name = "ToolbarControlOutil"
        Me.ToolbarControlOutil.ReselectCurentItemOnClosing = False
        Me.ToolbarControlOutil.SelectedIndex = -1
        Me.ToolbarControlOutil.Size = New System.Drawing.Size(50, 270)
        Me.ToolbarControlOutil.TabIndex = 1
        Me.ToolbarControlOutil.TabStop = False
        Me.ToolbarControlOutil.Timer_Delais = 8
        Me.ToolbarControlOutil.Visible = False
        '
        'ToolbarControlEpaisseur
        '
        Me.ToolbarControlEpaisseur.BackColor = System.Drawing.Color.Black
        Me.ToolbarControlEpaisseur.ButtonImageDown = CType(resources.GetObject("ToolbarControlEpaisseur.ButtonImageDown"), System.Drawing.Bitmap)
        Me.ToolbarControlEpaisseur.ButtonImageUp = CType(resources.GetObject("ToolbarControlEpaisseur.ButtonImageUp"), System.Drawing.Bitmap)
        Me.ToolbarControlEpaisseur.Cloture_Option = ToolbarLayout.Vertical
        Me.ToolbarControlEpaisseur.ForeColor = System.Drawing.Color.White
        Me.ToolbarControlEpaisseur.ButtonShape = ToolbarMode.RoundRectangle
        Me.ToolbarControlEpaisseur.Location = New System.Drawing.Point(50, 7)
        Me.ToolbarControlEpaisseur.Name = "ToolbarControlEpaisseur"
        Me.ToolbarControlEpaisseur.ReselectCurentItemOnClosing = False
        Me.ToolbarControlEpaisseur.SelectedIndex = -1
        Me.ToolbarControlEpaisseur.Size = New System.Drawing.Size(50, 261)
        Me.ToolbarControlEpaisseur.TabIndex = 1
        Me.ToolbarControlEpaisseur.TabStop = False
        Me.ToolbarControlEpaisseur.Timer_Delais = 8
        Me.ToolbarControlEpaisseur.Visible = False
        '
        'ToolbarControlCouleur
        '
        Me.ToolbarControlCouleur.BackColor = System.Drawing.Color.Black
        Me.ToolbarControlCouleur.ButtonImageDown = CType(resources.GetObject("ToolbarControlCouleur.ButtonImageDown"), System.Drawing.Bitmap)
        Me.ToolbarControlCouleur.ButtonImageUp = CType(resources.GetObject("ToolbarControlCouleur.ButtonImageUp"), System.Drawing.Bitmap)
        Me.ToolbarControlCouleur.Cloture_Option = ToolbarLayout.Vertical
        Me.ToolbarControlCouleur.ForeColor = System.Drawing.Color.White
        Me.ToolbarControlCouleur.ButtonShape = ToolbarMode.Rectangle
        Me.ToolbarControlCouleur.Location = New System.Drawing.Point(100, 7)
        Me.ToolbarControlCouleur.Name = "ToolbarControlCouleur"
        Me.ToolbarControlCouleur.ReselectCurentItemOnClosing = False
        Me.ToolbarControlCouleur.SelectedIndex = -1
        Me.ToolbarControlCouleur.Size = New System.Drawing.Size(50, 261)
        Me.ToolbarControlCouleur.TabIndex = 1
        Me.ToolbarControlCouleur.TabStop = False
        Me.ToolbarControlCouleur.Timer_Delais = 8
        Me.ToolbarControlCouleur.Visible = False
        '
        'ToolbarControlDessin
        '
        Me.ToolbarControlDessin.BackColor = System.Drawing.Color.Black
        Me.ToolbarControlDessin.ButtonImageDown = CType(resources.GetObject("ToolbarControlDessin.ButtonImageDown"), System.Drawing.Bitmap)
        Me.ToolbarControlDessin.ButtonImageUp = CType(resources.GetObject("ToolbarControlDessin.ButtonImageUp"), System.Drawing.Bitmap)
        Me.ToolbarControlDessin.Cloture_Option = ToolbarLayout.Vertical
        Me.ToolbarControlDessin.ForeColor = System.Drawing.Color.White
        Me.ToolbarControlDessin.ButtonShape = ToolbarMode.RoundRectangle
        Me.ToolbarControlDessin.Location = New System.Drawing.Point(130, 7)
        Me.ToolbarControlDessin.Name = "ToolbarControlDessin"
        Me.ToolbarControlDessin.ReselectCurentItemOnClosing = False
        Me.ToolbarControlDessin.SelectedIndex = -1
        Me.ToolbarControlDessin.Size = New System.Drawing.Size(75, 261)
        Me.ToolbarControlDessin.TabIndex = 1
        Me.ToolbarControlDessin.TabStop = False
        Me.ToolbarControlDessin.Timer_Delais = 8
        Me.ToolbarControlDessin.Visible = False
        '
        'DessinPrincipal
        '
        Me.DessinPrincipal.BackColor = System.Drawing.Color.White
        Me.DessinPrincipal.SetPenColor(System.Drawing.Color.FromArgb(CType(CType(219, Byte), Integer), CType(CType(54, Byte), Integer), CType(CType(58, Byte), Integer)))
        Me.DessinPrincipal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DessinPrincipal.SetPenWidth(5)
        Me.DessinPrincipal.Font = New System.Drawing.Font("Wingdings", 144.0!, System.Drawing.FontStyle.Regular)
        Me.DessinPrincipal.ForeColor = System.Drawing.Color.Black
        Me.DessinPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.DessinPrincipal.Name = "DessinPrincipal"
        Me.DessinPrincipal.Size = New System.Drawing.Size(640, 430)
        Me.DessinPrincipal.TabIndex = 2
        '
        'FormPrincipal
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(640, 480)
        Me.ControlBox = False
        Me.Controls.Add(Me.ToolbarControlDessin)
        Me.Controls.Add(Me.ToolbarControlCouleur)
        Me.Controls.Add(Me.ToolbarControlEpaisseur)
        Me.Controls.Add(Me.ToolbarControlOutil)
        Me.Controls.Add(Me.DessinPrincipal)
        Me.Controls.Add(Me.ToolbarControlPrincipal)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FormPrincipal"
        Me.Text = "Kid Paint"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolbarControlPrincipal As ToolbarControl
    Friend WithEvents ToolbarControlOutil As ToolbarControl
    Friend WithEvents ToolbarControlEpaisseur As ToolbarControl
    Friend WithEvents ToolbarControlCouleur As ToolbarControl
    Friend WithEvents DessinPrincipal As UndoableImageBox
    Friend WithEvents ToolbarControlDessin As ToolbarControl
    Friend WithEvents TimerPrincipal As System.Windows.Forms.Timer

End Class
End Namespace
