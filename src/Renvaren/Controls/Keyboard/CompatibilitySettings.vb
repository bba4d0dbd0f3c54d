Namespace Renvaren.Controls.Keyboard
    ''' <summary>
    ''' When O2FilledTabButtons is True, the two-tone gradients of tabs and keys are not drawn.
    ''' </summary>
    Public NotInheritable Class CompatibilitySettings
        Private Sub New()
        End Sub

        Public Shared O2FilledTabButtons As Boolean = False
    End Class
End Namespace
