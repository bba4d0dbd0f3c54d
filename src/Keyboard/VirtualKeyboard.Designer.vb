Imports App.Resources2

Namespace Keyboard
    Partial Public Class VirtualKeyboard
        Inherits System.Windows.Forms.UserControl

#Region "Keyboard controls disposal"

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then

                If Not (_offscreen Is Nothing) Then
                    _offscreen.Dispose()
                    _offscreen = Nothing
                End If

                If Not (_offscreenGraphics Is Nothing) Then
                    _offscreenGraphics.Dispose()
                    _offscreenGraphics = Nothing
                End If

                If Not (_layouts Is Nothing) Then
                    Unsubscribe()
                    _layouts.Dispose()
                    _layouts = Nothing
                End If

            End If
            If disposing AndAlso Not (components Is Nothing) Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

#End Region

#Region " Designer generated code "

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The Windows Form Designer requires the following procedure
        'Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'VirtualKeyboard
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0F, 96.0F)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            Me.Name = ProcessMemoryHelper.ReadEncodedString(12180)
            Me.ControlSize = New System.Drawing.Size(252, 119)
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class
End Namespace
