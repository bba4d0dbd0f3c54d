Imports DesignerSupport
Imports System.Reflection
Imports App.Imaging
Imports App.Resources2

Namespace Tests
    ''' <summary>
    ''' Shares the "ini.xml" collection with TranslationTableTests, because the constructor and
    ''' Dispose both rewrite that file and clear TranslationTable's dictionary.
    ''' </summary>
    <Collection("ini.xml")>
    Public Class MainFormTests
        Implements IDisposable

        ''' <summary>
        ''' The folder of the assembly that holds MainForm; ini.xml and the Pages folder are both
        ''' looked up here.
        ''' </summary>
        Private Shared ReadOnly Folder As String = Path.GetDirectoryName(GetType(MainForm).Assembly.Location)
        ''' <summary>
        ''' xUnit builds a new instance for each test, so each test takes its own snapshot of
        ''' ini.xml. Dispose writes that snapshot back, which undoes what a test such as
        ''' ClosingWritesSettingsAndThePage saves.
        ''' </summary>
        Private ReadOnly _ini As String = File.ReadAllText(Path.Combine(Folder, "ini.xml"))
        Private ReadOnly _form As MainForm

        ''' <summary>
        ''' Starts the form as Main does, on an empty pages folder.
        ''' </summary>
        Public Sub New()
            ' With Pages gone, a page file can exist only if the running test made the form save
            ' it, and turning back can show only what that test drew.
            If Directory.Exists(Path.Combine(Folder, "Pages")) Then Directory.Delete(Path.Combine(Folder, "Pages"), True)
            ' Emptied so that the form fills the dictionary itself;
            ' StartsWithSettingsBarsAndPageOne then finds "Lauto"-free values straight from
            ' ini.xml, such as "Auto" for "Lancement".
            TranslationTable.Translations.Clear()
            _form = New MainForm()
            _form.Show()
            ' Lets pending window messages run before any test touches the form's bars or canvas.
            Application.DoEvents()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _form.Dispose()
            ' Written after the form is disposed, so the file ends as it was before the test,
            ' whatever the form wrote to it on the way out.
            File.WriteAllText(Path.Combine(Folder, "ini.xml"), _ini)
            TranslationTable.Translations.Clear()
        End Sub

        Private Function Page() As Integer
            ' Reads the form's private current-page field through reflection, because the form
            ' exposes no page number.
            Return CInt(GetType(MainForm).GetField("m_nCurrentNumeroPhoto", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(_form))
        End Function

        Private Shared Function PageFile(ByVal n As Integer) As String
            ' Builds the path of page n's saved file in the Pages folder. The number is formatted
            ' with a string read through ProcessMemoryHelper, and a second string read the same
            ' way is appended to it.
            Return Path.Combine(Folder, "Pages", n.ToString(ProcessMemoryHelper.ReadEncodedString(4460)) & ProcessMemoryHelper.ReadEncodedString(4468))
        End Function

        Private Function Canvas(ByVal x As Integer, ByVal y As Integer) As Color
            Return _form.DessinPrincipal.CurrentBitmap.GetPixel(x, y)
        End Function

        <Fact>
        Public Sub StartsWithSettingsBarsAndPageOne()
            Assert.Equal("Auto", TranslationTable.Translations("Lancement"))
            Assert.Equal(1, Page())
            Assert.Equal(11, _form.ToolbarControlPrincipal.ButtonCol.Count)
            Assert.Equal(6, _form.ToolbarControlOutil.ButtonCol.Count)
            Assert.Equal(14, _form.ToolbarControlCouleur.ButtonCol.Count)
            Assert.Equal(7, _form.ToolbarControlEpaisseur.ButtonCol.Count)
            Assert.Equal(3, _form.ToolbarControlDessin.ButtonCol.Count)
            Assert.Equal(UndoableImageBox.DrawingTool.Pen, _form.DessinPrincipal.Tool)
            Assert.Equal(5, _form.DessinPrincipal.PenWidth)
            Assert.Equal(Color.FromArgb(&HDB, &H36, &H3A).ToArgb(), _form.DessinPrincipal.PenColor.ToArgb())
            ' The colour bar's item 12 and the main bar's item 2 must hold the same image object,
            ' not merely equal pictures.
            Assert.Same(_form.ToolbarControlCouleur.ButtonCol(12).m_Img_Up, _form.ToolbarControlPrincipal.ButtonCol(2).m_Img_Up)
        End Sub

        <Fact>
        Public Sub TurningThePageSavesItAndTurningBackShowsItAgain()
            ' Draws a horizontal stroke from (20,40) to (200,40) through its midpoint (110,40), so
            ' (100,40) lies on the ink.
            Ui.Drag(_form.DessinPrincipal, 20, 40, 200, 40)
            Dim ink As Color = Canvas(100, 40)
            Assert.False(Near(Color.White, ink))

            ' Down saves page 1 to its file and shows page 2 blank. Up brings page 1 back from
            ' that file with the same pixel.
            Ui.KeyDown(_form, Keys.Down)
            Assert.Equal(2, Page())
            Assert.True(File.Exists(PageFile(1)))
            Assert.True(Near(Color.White, Canvas(100, 40)))

            Ui.KeyDown(_form, Keys.Up)
            Assert.Equal(1, Page())
            Assert.Equal(ink.ToArgb(), Canvas(100, 40).ToArgb())
            Ui.KeyDown(_form, Keys.Up)
            ' Up from page 1 wraps round to page 10.
            Assert.Equal(10, Page())
        End Sub

        <Fact>
        Public Sub WidthColourAndStampPickedFromTheirBarsReachTheCanvas()
            ' Each bar's selected index maps to a setting: width index 2 gives a pen width of 3,
            ' colour index 3 gives red, and tool index 5 gives Fill.
            _form.ToolbarControlEpaisseur.SelectedIndex = 2
            Assert.Equal(3, _form.DessinPrincipal.PenWidth)
            _form.ToolbarControlCouleur.SelectedIndex = 3
            Assert.Equal(Color.Red.ToArgb(), _form.DessinPrincipal.PenColor.ToArgb())
            _form.ToolbarControlOutil.SelectedIndex = 5
            Assert.Equal(UndoableImageBox.DrawingTool.Fill, _form.DessinPrincipal.Tool)

            Dim stamp As ToolbarItem = _form.ToolbarControlDessin.ButtonCol(0)
            _form.ToolbarControlDessin.SelectedIndex = 0
            Dim expected As Color
            ' The stamp item's Text is a picture file path. The expected colour is that picture's
            ' top-left pixel.
            Using pic As New Bitmap(stamp.Text)
                expected = pic.GetPixel(0, 0)
            End Using
            ' The stamp should land with its top-left pixel on the canvas centre. Integer division
            ' is used, so a width of 401 gives x = 200.
            Dim centre As New Point(_form.DessinPrincipal.Width \ 2, _form.DessinPrincipal.Height \ 2)
            Assert.Equal(expected.ToArgb(), Canvas(centre.X, centre.Y).ToArgb())
        End Sub

        <Fact>
        Public Sub ClosingWritesSettingsAndThePage()
            Ui.Drag(_form.DessinPrincipal, 20, 40, 200, 40)
            ' Changed only in memory. Close must write it out as VALUE="Manuel" in ini.xml and
            ' also save page 1 with the stroke into Pages.
            TranslationTable.Translations("Lancement") = "Manuel"
            _form.Close()
            Assert.Contains("VALUE=""Manuel""", File.ReadAllText(Path.Combine(Folder, "ini.xml")))
            Using saved As New Bitmap(PageFile(1))
                Assert.False(Near(Color.White, saved.GetPixel(100, 40)))
            End Using
        End Sub
    End Class
End Namespace
