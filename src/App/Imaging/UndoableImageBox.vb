' A drawing surface whose picture is a chain of bitmaps kept for undo and redo, with
' HistoriqueCourant marking the one shown and drawn on. Each edit (a mouse press, a scaled load, a
' clear) first calls SaveHistorique. That call drops the redo entries, trims the oldest ones and
' appends a clone, and the clone receives the new drawing, so the node before it keeps the prior
' state. Pen and Eraser draw while the mouse moves. Line, Rectangle and Circle are previewed
' through SelectionRect and committed on release, and Fill works on the locked pixel bytes.
' OpenImage and every resize reset the chain to a single bitmap, and each history change raises
' HistoryChanged.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.IO

Namespace App.Imaging
    Partial Public Class UndoableImageBox
        Public Event HistoryChanged As HistoryChangedHandler
        Public Property Tool() As DrawingTool
        Public Property PenWidth() As Integer
        Public Property PenColor() As Color
        ''' <summary>
        ''' Set to True by every history change, including Undo and Redo, and reset only by
        ''' SaveImage.
        ''' </summary>
        Private _IsDirty As Boolean
        ''' <summary>
        ''' The list runs oldest first and owns its bitmaps, which are disposed whenever they are
        ''' removed.
        ''' </summary>
        Private HistoriqueList As LinkedList(Of Bitmap)
        ''' <summary>
        ''' Stays Nothing until OpenImage or a resize to a nonzero size, and most members
        ''' dereference it without a check.
        ''' </summary>
        Private HistoriqueCourant As LinkedListNode(Of Bitmap)
        ''' <summary>
        ''' Holds the last point of a Pen or Eraser stroke, or the press point for the shape tools.
        ''' </summary>
        Private p1 As Point
        ''' <summary>
        ''' Rectangle.Empty means there is no shape preview to paint.
        ''' </summary>
        Private SelectionRect As Rectangle = New Rectangle(0, 0, 0, 0)
        ''' <summary>
        ''' Used for clears and for the eraser, and kept in step with BackColor by
        ''' OnBackColorChanged.
        ''' </summary>
        Private Fond As Color
        Private Largeur As Integer
        Private MaxHistorique As Integer

        ''' <summary>
        ''' Pen and Eraser draw on press and move, Line, Rectangle and Circle draw on release, and
        ''' Fill acts on press.
        ''' </summary>
        Public Enum DrawingTool
            Pen = 0
            Eraser
            Line
            Rectangle
            Circle
            Fill
        End Enum

        Public Sub New()
            HistoriqueList = New LinkedList(Of Bitmap)
            Fond = BackColor
            MaxHistorique = 10
            InitializeComponent()
            ' A control that is not selectable does not take focus when clicked.
            SetStyle(ControlStyles.Selectable, False)
        End Sub

        Public Sub SetTool(ByVal value As DrawingTool)
            Tool = value
        End Sub

        Public Sub SetPenWidth(ByVal value As Integer)
            PenWidth = value
        End Sub

        Public Sub SetPenColor(ByVal value As Color)
            PenColor = value
        End Sub

        Protected Overrides Sub OnBackColorChanged(e As EventArgs)
            Fond = BackColor
            MyBase.OnBackColorChanged(e)
        End Sub

        Public ReadOnly Property CurrentBitmap() As Bitmap
            Get
                If HistoriqueCourant Is Nothing Then Return Nothing
                Return HistoriqueCourant.Value
            End Get
        End Property

        Public Property IsDirty() As Boolean
            Get
                Return _IsDirty
            End Get
            Protected Set(ByVal value As Boolean)
                _IsDirty = value
            End Set
        End Property


        ''' <summary>
        ''' Assumes 3 bytes per pixel in B, G, R order, with rows stride bytes apart. For example,
        ''' x=2, y=1, stride=12 gives 6+12=18, so B goes to 18, G to 19 and R to 20.
        ''' </summary>
        Private Sub SetPixel(ByRef data As [Byte](), x As Integer, y As Integer, stride As Integer, ByRef value As Color)
            Dim pixIndex As Integer = x * 3 + y * stride
            data(pixIndex) = value.B
            data(pixIndex + 1) = value.G
            data(pixIndex + 2) = value.R
        End Sub
        ''' <summary>
        ''' Reads the same layout and returns an opaque colour.
        ''' </summary>
        Private Function GetPixel(data As [Byte](), x As Integer, y As Integer, stride As Integer) As Color
            Dim pixIndex As Integer = x * 3 + y * stride
            Return Color.FromArgb(data(pixIndex + 2), data(pixIndex + 1), data(pixIndex))
        End Function


        Private Sub SetPixel(ByRef data As [Byte](), pixIndex As Integer, ByRef value As Color)
            data(pixIndex) = value.B
            data(pixIndex + 1) = value.G
            data(pixIndex + 2) = value.R
        End Sub
        Private Function GetPixel(data As [Byte](), pixIndex As Integer) As Color
            Return Color.FromArgb(data(pixIndex + 2), data(pixIndex + 1), data(pixIndex))
        End Function

        ''' <summary>
        ''' Compares only the three colour bytes, so the alpha of value is ignored.
        ''' </summary>
        Private Function IsColor(ByRef data As [Byte](), pixIndex As Integer, ByRef value As Color) As Boolean
            If data(pixIndex) <> value.B OrElse data(pixIndex + 1) <> value.G OrElse data(pixIndex + 2) <> value.R Then Return False
            Return True
        End Function

        Protected Overridable Sub OnHistorique()
            IsDirty = True
            ' canUndo and canRedo are simply whether neighbouring nodes exist.
            RaiseEvent HistoryChanged(Not HistoriqueCourant.Previous Is Nothing, Not HistoriqueCourant.Next Is Nothing)
        End Sub

        Public Sub Undo()
            If HistoriqueCourant Is Nothing Then Return
            If HistoriqueCourant.Previous Is Nothing Then Return

            ' Only the pointer moves and no bitmap is freed, so Redo can come back to this node.
            HistoriqueCourant = HistoriqueCourant.Previous
            OnHistorique()
            Invalidate()
        End Sub

        Public Sub Redo()
            If HistoriqueCourant Is Nothing Then Return
            If HistoriqueCourant.Next Is Nothing Then Return

            HistoriqueCourant = HistoriqueCourant.Next
            OnHistorique()
            Invalidate()
        End Sub

        Public Sub LoadImageScaled(photo As String)
            Me.SaveHistorique()
            Using g As Graphics = Graphics.FromImage(HistoriqueCourant.Value)
                g.Clear(Me.Fond)
                Using pic As New Bitmap(photo)
                    Dim ratio As Double, ratioYdouble As Double
                    Dim x As Integer, y As Integer
                    Dim RectSrc As Rectangle
                    Dim RectDest As Rectangle

                    ratio = pic.Width / Me.Width ' cette valeur est plus grande que 1 si la largeur du client est inférieure a celle de l'image
                    ratioYdouble = pic.Height / Me.Height
                    ' The larger ratio marks the axis that limits the fit. For an 800x600 picture
                    ' in a 400x400 control, the ratios 2 and 1.5 give 2, so the picture is drawn
                    ' at 400x300 at (0,50). A picture smaller than the control gets a ratio below
                    ' 1 and is enlarged.
                    ratio = Math.Max(ratio, ratioYdouble)

                    x = CInt(pic.Width / ratio)
                    y = CInt(pic.Height / ratio)

                    RectSrc = New Rectangle(0, 0, pic.Width, pic.Height)
                    RectDest = New Rectangle((Me.Width - x) \ 2, (Me.Height - y) \ 2, x, y) 'Centrer l'image

                    g.DrawImage(pic, RectDest, RectSrc, GraphicsUnit.Pixel)

                End Using
            End Using
            Invalidate()
        End Sub

        Public Sub ClearCurrentImage()
            ' Saving a step first makes the clear undoable.
            Me.SaveHistorique()
            Using g As Graphics = Graphics.FromImage(HistoriqueCourant.Value)
                g.Clear(Me.Fond)
            End Using
            Invalidate()
        End Sub

        ''' <summary>
        ''' Disposes and removes every entry, the current one and those to undo and redo.
        ''' </summary>
        Private Sub FreeHistorique()
            ' Afterwards HistoriqueCourant still points at a removed, disposed node, so every
            ' caller reassigns it right away.
            While Not HistoriqueList.Count = 0
                HistoriqueList.First.Value.Dispose()
                HistoriqueList.RemoveFirst()
            End While
        End Sub

        'Supprime tous les logs de Historique Passé à MaxHistorique, les log futur , et sauvegarde l'image actuelle
        Private Sub SaveHistorique()
            ' A new step disposes and drops any redo entries. Then the oldest entries are trimmed
            ' so that, after the add, at most MaxHistorique + 1 remain.
            While Not HistoriqueCourant.Next Is Nothing
                HistoriqueCourant.Next.Value.Dispose()
                HistoriqueList.Remove(HistoriqueCourant.Next)
            End While
            ' After the redo loop the current node is the last one, so trimming from the front
            ' cannot reach it while MaxHistorique is at least 1.
            While HistoriqueList.Count > MaxHistorique
                HistoriqueList.First.Value.Dispose()
                HistoriqueList.RemoveFirst()
            End While
            ' The clone becomes current and receives the new drawing, while the node before it
            ' keeps the untouched picture.
            HistoriqueCourant = HistoriqueList.AddLast(CType(HistoriqueCourant.Value.Clone(), Bitmap))
            OnHistorique()
        End Sub

        Public Sub OpenImage(fileName As String)
            FreeHistorique()
            ' The bitmap is sized to the control, not the file. The file is drawn at its own size
            ' at the top-left, so a larger image is cropped, and a missing file leaves a blank
            ' page without any error.
            HistoriqueCourant = HistoriqueList.AddFirst(New Bitmap(Me.Width, Me.Height))
            Using g As Graphics = Graphics.FromImage(HistoriqueCourant.Value)
                g.Clear(Me.Fond)
                If File.Exists(fileName) Then
                    Using pic As New Bitmap(fileName)
                        g.DrawImage(pic, 0, 0)
                    End Using
                End If
            End Using
            OnHistorique()
            Invalidate()
        End Sub

        Public Sub SaveImage(filename As String)
            ' The image is always written as PNG, whatever the extension.
            HistoriqueCourant.Value.Save(filename, System.Drawing.Imaging.ImageFormat.Png)
            IsDirty = False
        End Sub

        Private Sub DrawLine(g As Graphics, p As Pen, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)
            ' toute cette méthode peut être omise si
            ' vous ne voulez pas lisser les tracés
            If PenWidth > 3 Then
                Dim b As New SolidBrush(p.Color)
                ' traiter les bouts pour les rendre plus clairs
                g.FillEllipse(b, x1 - PenWidth \ 2, y1 - PenWidth \ 2, (PenWidth \ 2) * 2, (PenWidth \ 2) * 2)
                g.FillEllipse(b, x2 - PenWidth \ 2, y2 - PenWidth \ 2, (PenWidth \ 2) * 2, (PenWidth \ 2) * 2)
            End If
            g.DrawLine(p, x1, y1, x2, y2)
        End Sub

        ''' <summary>
        ''' Each press saves a history step first, so one Undo takes back one stroke.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            ' A step is saved for any mouse button, even though only the left button draws during
            ' moves.
            SaveHistorique()
            p1 = e.Location
            SelectionRect = New Rectangle(e.X, e.Y, 0, 0)
            If Tool = DrawingTool.Fill Then
                FloodFill(e.X, e.Y)
            ElseIf Tool = DrawingTool.Pen OrElse Tool = DrawingTool.Eraser Then
                DrawStroke(e.Location)
            End If
            Invalidate()
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then
                If Tool = DrawingTool.Pen OrElse Tool = DrawingTool.Eraser Then
                    DrawStroke(e.Location)
                Else
                    ' The shape tools only move the preview here, and the picture itself is
                    ' untouched until release.
                    SelectionRect = New Rectangle(p1.X, p1.Y, e.X - p1.X, e.Y - p1.Y)
                End If
                Invalidate()
            End If
            MyBase.OnMouseMove(e)
        End Sub

        ''' <summary>
        ''' Line, Rectangle and Circle are drawn into the picture on release.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            If Tool = DrawingTool.Line OrElse Tool = DrawingTool.Rectangle OrElse Tool = DrawingTool.Circle Then
                ' The rectangle is recomputed from the release point, because the last move may
                ' not have reached it.
                SelectionRect = New Rectangle(p1.X, p1.Y, e.X - p1.X, e.Y - p1.Y)
                Using g As Graphics = Graphics.FromImage(HistoriqueCourant.Value)
                    DrawShape(g)
                End Using
            End If
            ' Clearing the rectangle stops OnPaint from drawing the preview.
            SelectionRect = Rectangle.Empty
            Invalidate()
            MyBase.OnMouseUp(e)
        End Sub

        ''' <summary>
        ''' Pen draws in PenColor, Eraser in the background, from the last point to this one.
        ''' </summary>
        Private Sub DrawStroke(p2 As Point)
            Using g As Graphics = Graphics.FromImage(HistoriqueCourant.Value), p As New Pen(If(Tool = DrawingTool.Eraser, Fond, PenColor), PenWidth)
                DrawLine(g, p, p1.X, p1.Y, p2.X, p2.Y)
            End Using
            ' The end point becomes the start of the next segment, so successive moves join into
            ' one stroke.
            p1 = p2
        End Sub

        ''' <summary>
        ''' SelectionRect runs from the press point, so its width and height may be negative.
        ''' </summary>
        Private Sub DrawShape(g As Graphics)
            ' The rectangle is normalised for Rectangle and Circle. A press at (50,40) released at
            ' (20,10) gives width and height of -30, and r becomes (20,10,30,30). Line keeps the
            ' raw corners, so its direction is preserved.
            Dim r As New Rectangle(Math.Min(SelectionRect.Left, SelectionRect.Right), Math.Min(SelectionRect.Top, SelectionRect.Bottom), Math.Abs(SelectionRect.Width), Math.Abs(SelectionRect.Height))
            Using p As New Pen(PenColor, PenWidth)
                Select Case Tool
                    Case DrawingTool.Line
                        DrawLine(g, p, SelectionRect.Left, SelectionRect.Top, SelectionRect.Right, SelectionRect.Bottom)
                    Case DrawingTool.Rectangle
                        g.DrawRectangle(p, r)
                    Case DrawingTool.Circle
                        g.DrawEllipse(p, r)
                End Select
            End Using
        End Sub

        ''' <summary>
        ''' Floods the area of the pressed pixel's colour with PenColor, on a 24-bit copy of the
        ''' picture's bytes.
        ''' </summary>
        Private Sub FloodFill(x As Integer, y As Integer)
            Dim bmp As Bitmap = HistoriqueCourant.Value
            If x < 0 OrElse y < 0 OrElse x >= bmp.Width OrElse y >= bmp.Height Then Return
            Dim rect As New Rectangle(0, 0, bmp.Width, bmp.Height)
            ' Locking in 24-bit format gives the byte layout that the pixel helpers expect. Rows
            ' may be padded, which is why the buffer is stride times height.
            Dim bits As System.Drawing.Imaging.BitmapData = bmp.LockBits(rect, System.Drawing.Imaging.ImageLockMode.ReadWrite, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
            Dim stride As Integer = bits.Stride
            Dim data(stride * bmp.Height - 1) As Byte
            Runtime.InteropServices.Marshal.Copy(bits.Scan0, data, 0, data.Length)
            Dim target As Color = GetPixel(data, x, y, stride)
            Dim fill As Color = PenColor
            ' If the pressed pixel already has the fill colour, the fill is skipped. Otherwise
            ' every recoloured pixel would still match the target and be pushed again forever.
            If Not IsColor(data, x * 3 + y * stride, fill) Then
                Dim pending As New Stack(Of Point)
                pending.Push(New Point(x, y))
                ' An explicit stack walks the 4 neighbours of each pixel. A recoloured pixel no
                ' longer matches the target, so it is not taken twice, and points pushed off the
                ' edge are dropped when popped.
                While pending.Count > 0
                    Dim pt As Point = pending.Pop()
                    If pt.X < 0 OrElse pt.Y < 0 OrElse pt.X >= bmp.Width OrElse pt.Y >= bmp.Height Then Continue While
                    If Not IsColor(data, pt.X * 3 + pt.Y * stride, target) Then Continue While
                    SetPixel(data, pt.X, pt.Y, stride, fill)
                    pending.Push(New Point(pt.X + 1, pt.Y))
                    pending.Push(New Point(pt.X - 1, pt.Y))
                    pending.Push(New Point(pt.X, pt.Y + 1))
                    pending.Push(New Point(pt.X, pt.Y - 1))
                End While
            End If
            ' The whole buffer is written back, even when nothing changed, before the bitmap is
            ' unlocked.
            Runtime.InteropServices.Marshal.Copy(data, 0, bits.Scan0, data.Length)
            bmp.UnlockBits(bits)
        End Sub

        ''' <summary>
        ''' A resize clears the whole undo history. The picture is copied to the top-left of the new
        ''' bitmap and cropped if the control shrank. A zero width or height, as in a minimized
        ''' window, is skipped because Bitmap rejects it, and the history is kept.
        ''' </summary>
        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            If Me.Width = 0 OrElse Me.Height = 0 Then Return
            Try
                If HistoriqueCourant Is Nothing Then
                    FreeHistorique()

                    ' The first usable size creates a blank base picture.
                    HistoriqueCourant = HistoriqueList.AddFirst(New Bitmap(Me.Width, Me.Height))
                    Using g As Graphics = Graphics.FromImage(HistoriqueCourant.Value)
                        g.Clear(Me.Fond)
                    End Using
                Else
                    ' The old bitmap must be copied before FreeHistorique disposes it.
                    Dim OldBitmap As Bitmap = HistoriqueCourant.Value
                    Dim NewBitmap As New Bitmap(Me.Width, Me.Height)
                    Using g As Graphics = Graphics.FromImage(NewBitmap)
                        g.Clear(Me.Fond)
                        g.DrawImage(OldBitmap, 0, 0)
                    End Using

                    FreeHistorique()

                    HistoriqueCourant = HistoriqueList.AddFirst(NewBitmap)
                End If

                ' The reset chain holds one node, so HistoryChanged reports that neither undo nor
                ' redo is possible.
                OnHistorique()
            Catch ex As Exception
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End Sub

        ''' <summary>
        ''' Left empty so the background is not erased before OnPaint covers the whole area with the
        ''' bitmap.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)

        End Sub


        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim s As Size
            Try
                If String.IsNullOrEmpty(Me.Text) Then
                    ' With no Text set, the current bitmap is drawn as is.
                    e.Graphics.DrawImage(HistoriqueCourant.Value, 0, 0)
                Else
                    ' The text is drawn on a clone so it never enters the history bitmaps.
                    Using pic As Bitmap = CType(HistoriqueCourant.Value.Clone(), Bitmap)
                        Using g As Graphics = Graphics.FromImage(pic), b As New SolidBrush(Me.ForeColor)
                            s = g.MeasureString(Me.Text, Me.Font).ToSize()
                            ' The text is centred by its measured size. With a width of 400 and
                            ' text 100 wide, it starts at 200-50=150.
                            g.DrawString(Me.Text, Me.Font, b, (Width \ 2) - (s.Width \ 2), (Height \ 2) - (s.Height \ 2))
                        End Using
                        e.Graphics.DrawImage(pic, 0, 0)
                    End Using
                End If
                ' A shape follows the mouse from the press point until it is released.
                If SelectionRect <> Rectangle.Empty Then DrawShape(e.Graphics)
            Catch ex As Exception
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End Sub 'OnPaint

        ''' <summary>
        ''' Orders points by X first, then by Y.
        ''' </summary>
        Private Class PointComparer
            Implements IComparer(Of Point)

            Public Function Compare(x As Point, y As Point) As Integer Implements IComparer(Of Point).Compare
                If x.X < y.X Then Return -1
                If x.X > y.X Then Return 1
                If x.Y < y.Y Then Return -1
                If x.Y > y.Y Then Return 1
                Return 0
            End Function
        End Class

        ''' <summary>
        ''' canUndo is True when an older node exists and canRedo when a newer one does.
        ''' </summary>
        Public Delegate Sub HistoryChangedHandler(canUndo As Boolean, canRedo As Boolean)
    End Class
End Namespace
