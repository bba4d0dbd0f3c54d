' Carries the KeyButton behind a press or release to KeyPressing and KeyPressed handlers, whose
' public _handled field lets them cancel sending.
Namespace Keyboard

#Region "ActionBeginEndClass"

    Public Class KeyActionEventArgs
        Inherits EventArgs

        Private _element As KeyButton
        Public _handled As Boolean   ' True if we should stop processing the action.

        Public Sub New(ByVal element As KeyButton)
            Me._element = element
        End Sub

        Public ReadOnly Property Element() As KeyButton
            Get
                Return Me._element
            End Get
        End Property

    End Class

#End Region
End Namespace
