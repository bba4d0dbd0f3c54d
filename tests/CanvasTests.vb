Imports App.Imaging
Imports Tool = App.Imaging.UndoableImageBox.DrawingTool

Namespace Tests
    Public Class CanvasTests
        ''' <summary>
        ''' Every test starts from this canvas: a 200 by 200 white picture with a red pen 5 pixels
        ''' wide, so each pixel check below assumes white for untouched areas and red for ink.
        ''' </summary>
        Private Shared Function NewCanvas() As UndoableImageBox
            Dim box As New UndoableImageBox()
            box.BackColor = Color.White
            box.Size = New Size(200, 200)
            box.SetPenColor(Color.Red)
            box.SetPenWidth(5)
            Return box
        End Function

        ''' <summary>
        ''' Reads the stored picture the tools draw into, not what is on screen, so a shape that is
        ''' only previewed during a drag does not show up here.
        ''' </summary>
        Private Shared Function At(ByVal box As UndoableImageBox, ByVal x As Integer, ByVal y As Integer) As Color
            Return box.CurrentBitmap.GetPixel(x, y)
        End Function

        <Fact>
        Public Sub EachToolDrawsIntoThePicture()
            Dim box As UndoableImageBox = NewCanvas()

            ' A horizontal pen stroke at y 20 with width 5 covers about 2.5 pixels on each side,
            ' so y 21 is red while y 27, seven pixels away, stays white.
            box.SetTool(Tool.Pen)
            Ui.Drag(box, 20, 20, 120, 20)
            Assert.True(Near(Color.Red, At(box, 70, 20)))
            Assert.True(Near(Color.Red, At(box, 70, 21)))
            Assert.True(Near(Color.White, At(box, 70, 27)))

            ' Erasing from x 50 to 90 clears x 70 back to white, while x 30 lies left of the
            ' erased span and keeps the first stroke's red.
            box.SetTool(Tool.Eraser)
            Ui.Drag(box, 50, 20, 90, 20)
            Assert.True(Near(Color.White, At(box, 70, 20)))
            Assert.True(Near(Color.Red, At(box, 30, 20)))

            box.SetPenWidth(1)
            ' With width 1, the line from (20,60) to (60,100) is a diagonal whose midpoint is
            ' (40,80), the pixel checked before and after release.
            box.SetTool(Tool.Line)
            Ui.Press(box, 20, 60)
            Ui.Move(box, 60, 100)
            ' The line follows the mouse but reaches the picture only on release.
            Assert.True(Near(Color.White, At(box, 40, 80)))
            Ui.Release(box, 60, 100)
            Assert.True(Near(Color.Red, At(box, 40, 80)))

            ' The rectangle from (100,40) to (180,100) has its top edge through (140,40) and its
            ' right edge through (180,70); its centre (140,70) is only outlined, so it stays
            ' white.
            box.SetTool(Tool.Rectangle)
            Ui.Drag(box, 100, 40, 180, 100)
            Assert.True(Near(Color.Red, At(box, 140, 40)))
            Assert.True(Near(Color.Red, At(box, 180, 70)))
            Assert.True(Near(Color.White, At(box, 140, 70)))

            ' The ellipse fills the box x 100 to 180, y 120 to 190, so its leftmost point is at x
            ' 100 on the middle row (120 + 190) / 2 = 155, and its centre x 140 stays white.
            box.SetTool(Tool.Circle)
            Ui.Drag(box, 100, 120, 180, 190)
            Assert.True(Near(Color.Red, At(box, 100, 155)))
            Assert.True(Near(Color.White, At(box, 140, 155)))

            ' The rectangle is closed: its inside fills and the outside stays white.
            box.SetPenColor(Color.Blue)
            box.SetTool(Tool.Fill)
            ' A fill needs both press and release at the same point. The checks compare exact ARGB
            ' values, so a fill gives exact colours. (102,42) is just inside the 1 pixel border,
            ' (90,70) is left of the rectangle, and (140,150) is inside the ellipse, which the
            ' fill must not reach.
            Ui.Press(box, 140, 70)
            Ui.Release(box, 140, 70)
            Assert.Equal(Color.Blue.ToArgb(), At(box, 140, 70).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), At(box, 102, 42).ToArgb())
            Assert.Equal(Color.White.ToArgb(), At(box, 90, 70).ToArgb())
            Assert.Equal(Color.White.ToArgb(), At(box, 140, 150).ToArgb())
        End Sub

        <Fact>
        Public Sub UndoAndRedoStepByOneStrokeAndTheDepthIsKept()
            Dim box As UndoableImageBox = NewCanvas()
            Dim flags As New List(Of String)
            ' Each HistoryChanged call is stored as a "canUndo,canRedo" pair, so flags.Last()
            ' always holds the most recent state.
            AddHandler box.HistoryChanged, Sub(canUndo, canRedo) flags.Add(canUndo & "," & canRedo)
            box.SetTool(Tool.Pen)

            Ui.Drag(box, 10, 10, 60, 10)
            Ui.Drag(box, 10, 50, 60, 50)
            Assert.Equal("True,False", flags.Last())

            ' Each undo removes one whole stroke: first the stroke at y 50, then the one at y 10,
            ' after which nothing is left to undo.
            box.Undo()
            Assert.Equal("True,True", flags.Last())
            Assert.True(Near(Color.White, At(box, 30, 50)))
            Assert.True(Near(Color.Red, At(box, 30, 10)))
            box.Undo()
            Assert.Equal("False,True", flags.Last())
            Assert.True(Near(Color.White, At(box, 30, 10)))
            ' One redo brings back only the older stroke; the y 50 stroke needs a second redo.
            box.Redo()
            Assert.True(Near(Color.Red, At(box, 30, 10)))
            Assert.True(Near(Color.White, At(box, 30, 50)))

            ' A new stroke drops the redo step and frees its picture.
            box.Redo()
            ' This bitmap is the picture that holds both strokes. After the undo, the new stroke
            ' discards it as the redo step and disposes it, and reading Width on a disposed Bitmap
            ' throws ArgumentException.
            Dim dropped As Bitmap = box.CurrentBitmap
            box.Undo()
            Ui.Drag(box, 10, 90, 60, 90)
            Assert.Equal("True,False", flags.Last())
            Assert.Throws(Of ArgumentException)(Function() dropped.Width)

            ' MaxHistorique is 10: after many strokes, ten undos reach the oldest kept picture.
            For i As Integer = 0 To 14
                Ui.Drag(box, 10, 100 + i * 5, 60, 100 + i * 5)
            Next
            ' The loop undoes until the latest reported state says nothing can be undone, so the
            ' count equals the number of steps the history kept after the 15 strokes.
            Dim undos As Integer = 0
            While flags.Last().StartsWith("True")
                box.Undo()
                undos += 1
            End While
            Assert.Equal(10, undos)
        End Sub

        <Fact>
        Public Sub AZeroHeightAsInAMinimizedWindowKeepsThePicture()
            Dim box As UndoableImageBox = NewCanvas()
            box.SetTool(Tool.Pen)
            Ui.Drag(box, 10, 10, 60, 10)
            ' Dropping to height 0 and back must not replace the picture with a blank one of the
            ' new size; the stroke at (30,10) has to survive.
            box.Height = 0
            box.Height = 200
            Assert.True(Near(Color.Red, At(box, 30, 10)))
        End Sub
    End Class
End Namespace
