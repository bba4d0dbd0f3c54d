Imports System.Reflection

Namespace Tests
    ''' <summary>
    ''' Sends mouse events and paints through a control's own protected handlers, as Windows Forms
    ''' would.
    ''' </summary>
    Friend Module Ui
        Private Sub Raise(ByVal c As Control, ByVal name As String, ByVal e As EventArgs)
            GetType(Control).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {e})
        End Sub

        Public Sub Press(ByVal c As Control, ByVal x As Integer, ByVal y As Integer)
            Raise(c, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub

        Public Sub Move(ByVal c As Control, ByVal x As Integer, ByVal y As Integer)
            Raise(c, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, x, y, 0))
        End Sub

        Public Sub Release(ByVal c As Control, ByVal x As Integer, ByVal y As Integer)
            Raise(c, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub

        Public Sub Drag(ByVal c As Control, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
            Press(c, x1, y1)
            Move(c, (x1 + x2) \ 2, (y1 + y2) \ 2)
            Move(c, x2, y2)
            Release(c, x2, y2)
        End Sub

        Public Sub Click(ByVal c As Control, ByVal x As Integer, ByVal y As Integer)
            Raise(c, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub

        ''' <summary>
        ''' Sends a WM_KEYDOWN to the form's focused control as Windows Forms does: its
        ''' PreProcessControlMessage first (where focus moves take the arrow keys and Tab), then its
        ''' WndProc when the key was not taken there.
        ''' </summary>
        Public Sub KeyDown(ByVal form As Form, ByVal key As Keys)
            Dim target As Control = If(form.ActiveControl, form)
            Dim m As Message = Message.Create(target.Handle, &H100, New IntPtr(key), IntPtr.Zero)
            If target.PreProcessControlMessage(m) <> PreProcessControlState.MessageProcessed Then
                GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, New Object() {m})
            End If
        End Sub

        ''' <summary>
        ''' Paints the control into a bitmap of its size and returns it.
        ''' </summary>
        Public Function Paint(ByVal c As Control) As Bitmap
            Dim bmp As New Bitmap(c.Width, c.Height)
            Using g As Graphics = Graphics.FromImage(bmp)
                Raise(c, "OnPaint", New PaintEventArgs(g, c.ClientRectangle))
            End Using
            Return bmp
        End Function

        ''' <summary>
        ''' True when two colours differ by at most a few steps on each channel.
        ''' </summary>
        Public Function Near(ByVal a As Color, ByVal b As Color) As Boolean
            Return Math.Abs(CInt(a.R) - b.R) < 40 AndAlso Math.Abs(CInt(a.G) - b.G) < 40 AndAlso Math.Abs(CInt(a.B) - b.B) < 40
        End Function
    End Module
End Namespace
