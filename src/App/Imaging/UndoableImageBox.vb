Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.IO

Namespace App.Imaging
    ''' <summary>
    ''' Drawing control whose pictures are kept in a linked list of bitmaps. HistoriqueCourant is
    ''' the one shown. Nodes before it can be undone and nodes after it can be redone.
    ''' </summary>
    Public Class UndoableImageBox
        Public Event HistoryChanged As HistoryChangedHandler
        Public Property Tool() As DrawingTool
        Public Property PenWidth() As Integer
        Public Property PenColor() As Color
        Private _IsDirty As Boolean
        Private HistoriqueList As LinkedList(Of Bitmap)
        Private HistoriqueCourant As LinkedListNode(Of Bitmap)
        Private p1 As Point
        Private SelectionRect As Rectangle = New Rectangle(0, 0, 0, 0)
        Private Fond As Color
        Private Largeur As Integer
        Private MaxHistorique As Integer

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


        Private Sub SetPixel(ByRef data As [Byte](), x As Integer, y As Integer, stride As Integer, ByRef value As Color)
            Dim pixIndex As Integer = y * 3 + x * stride
            data(pixIndex) = value.B
            data(pixIndex + 1) = value.G
            data(pixIndex + 2) = value.R
        End Sub
        Private Function GetPixel(data As [Byte](), x As Integer, y As Integer, stride As Integer) As Color
            Dim pixIndex As Integer = y * 3 + x * stride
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
        ''' Compares only the blue, green and red bytes, in that order. Alpha is ignored.
        ''' </summary>
        Private Function IsColor(ByRef data As [Byte](), pixIndex As Integer, ByRef value As Color) As Boolean
            If data(pixIndex) <> value.B OrElse data(pixIndex + 1) <> value.G OrElse data(pixIndex + 2) <> value.R Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Needs HistoriqueCourant set. It marks the picture as changed even for undo and redo.
        ''' </summary>
        Protected Overridable Sub OnHistorique()
            IsDirty = True
            RaiseEvent HistoryChanged(Not HistoriqueCourant.Previous Is Nothing, Not HistoriqueCourant.Next Is Nothing)
        End Sub

        Public Sub Undo()
            If HistoriqueCourant Is Nothing Then Return
            If HistoriqueCourant.Previous Is Nothing Then Return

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

        ''' <summary>
        ''' The history step is saved first, so the loaded picture replaces a copy and the previous
        ''' picture stays undoable.
        ''' </summary>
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
                    ' The larger ratio makes the picture fit both ways. For an 800x600 picture in
                    ' a 400x400 control, the ratios are 2 and 1.5, so it is drawn at 400x300. A
                    ' ratio below 1 enlarges the picture.
                    ratio = Math.Max(ratio, ratioYdouble)

                    x = CInt(pic.Width / ratio)
                    y = CInt(pic.Height / ratio)

                    RectSrc = New Rectangle(0, 0, pic.Width, pic.Height)
                    ' Splits the free space evenly. The 400x300 picture is placed at (0, 50).
                    RectDest = New Rectangle((Me.Width - x) \ 2, (Me.Height - y) \ 2, x, y) 'Centrer l'image

                    g.DrawImage(pic, RectDest, RectSrc, GraphicsUnit.Pixel)

                End Using
            End Using
            Invalidate()
        End Sub

        Public Sub ClearCurrentImage()
            Me.SaveHistorique()
            Using g As Graphics = Graphics.FromImage(HistoriqueCourant.Value)
                g.Clear(Me.Fond)
            End Using
            Invalidate()
        End Sub

        ''' <summary>
        ''' Disposes and removes every entry, not only the redo ones.
        ''' </summary>
        Private Sub FreeHistoriqueFuture()
            While Not HistoriqueList.Count = 0
                HistoriqueList.First.Value.Dispose()
                HistoriqueList.RemoveFirst()
            End While
        End Sub

        'Supprime tous les logs de Historique Passé à MaxHistorique, les log futur , et sauvegarde l'image actuelle
        Private Sub SaveHistorique()
            ' A new step drops any redo entries. Then the oldest entries are trimmed so that,
            ' after the add, at most MaxHistorique + 1 remain.
            While Not HistoriqueCourant.Next Is Nothing
                HistoriqueList.Remove(HistoriqueCourant.Next)
            End While
            While HistoriqueList.Count > MaxHistorique
                HistoriqueList.First.Value.Dispose()
                HistoriqueList.RemoveFirst()
            End While
            ' The copy becomes the current picture, so edits leave the previous entry unchanged.
            HistoriqueCourant = HistoriqueList.AddLast(CType(HistoriqueCourant.Value.Clone(), Bitmap))
            OnHistorique()
        End Sub

        ''' <summary>
        ''' Resets the history to a single control-sized bitmap. The file is drawn at its own size
        ''' from the top-left corner and cropped if larger. A missing file gives a blank canvas
        ''' without error.
        ''' </summary>
        Public Sub OpenImage(fileName As String)
            FreeHistoriqueFuture()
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
            ' Always written as PNG, whatever the file extension.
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
        ''' A resize clears the whole undo history. The picture is copied to the top-left of the new
        ''' bitmap and cropped if the control shrank.
        ''' </summary>
        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            Try
                If HistoriqueCourant Is Nothing Then
                    FreeHistoriqueFuture()

                    HistoriqueCourant = HistoriqueList.AddFirst(New Bitmap(Me.Width, Me.Height))
                    Using g As Graphics = Graphics.FromImage(HistoriqueCourant.Value)
                        g.Clear(Me.Fond)
                    End Using
                Else
                    ' The old bitmap must be copied before FreeHistoriqueFuture disposes it.
                    Dim OldBitmap As Bitmap = HistoriqueCourant.Value
                    Dim NewBitmap As New Bitmap(Me.Width, Me.Height)
                    Using g As Graphics = Graphics.FromImage(NewBitmap)
                        g.Clear(Me.Fond)
                        g.DrawImage(OldBitmap, 0, 0)
                    End Using

                    FreeHistoriqueFuture()

                    HistoriqueCourant = HistoriqueList.AddFirst(NewBitmap)
                End If

                OnHistorique()
            Catch ex As Exception
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End Sub

        ''' <summary>
        ''' Left empty because OnPaint covers the whole area. Skipping the background erase avoids
        ''' flicker.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)

        End Sub


        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim s As Size
            Try
                ' Text is drawn on a temporary copy, so it never becomes part of the history or
                ' the saved file.
                If String.IsNullOrEmpty(Me.Text) Then
                    e.Graphics.DrawImage(HistoriqueCourant.Value, 0, 0)
                Else
                    Using pic As Bitmap = CType(HistoriqueCourant.Value.Clone(), Bitmap)
                        Using g As Graphics = Graphics.FromImage(pic)
                            s = g.MeasureString(Me.Text, Me.Font).ToSize()
                            g.DrawString(Me.Text, Me.Font, New SolidBrush(Me.ForeColor), (Width \ 2) - (s.Width \ 2), (Height \ 2) - (s.Height \ 2))
                        End Using
                        e.Graphics.DrawImage(pic, 0, 0)
                    End Using
                End If
            Catch ex As Exception
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End Sub 'OnPaint

        ''' <summary>
        ''' Orders points by X, then by Y.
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

        Public Delegate Sub HistoryChangedHandler(canUndo As Boolean, canRedo As Boolean)
    End Class
End Namespace
