Namespace Keyboard

    ''' <summary>
    ''' A host that can redraw itself at once: the keyboard, as the owner of its pages and keys.
    ''' </summary>
    Public Interface IRefreshable
        Sub ForceRefresh()
    End Interface

    Public Delegate Sub ProgressHandler(ByVal sender As Object, ByVal e As KeyItemEventArgs)

    Public Delegate Sub FailureHandler(ByVal sender As Object, ByVal e As KeyActionEventArgs)

    ''' <summary>
    ''' Passed to GradientFill as its mode: 0 is GRADIENT_FILL_RECT_H, 1 GRADIENT_FILL_RECT_V.
    ''' </summary>
    Public Enum GradientMode
        Horizontal = 0
        Vertical = 1
    End Enum

    Public Enum KeyboardLayout
        PictureMode
        BasicMode
        KeysMode
        Numeric
    End Enum

    Public Enum KeyLabelAlignment
        TopLeft
        TopCenter
        TopRight
        MiddleLeft
        MiddleCenter
        MiddleRight
        BottomLeft
        BottomCenter
        BottomRight
    End Enum

    ''' <summary>
    ''' The nine label positions of KeyLabelAlignment, in the same order, and Rounded.
    ''' </summary>
    Public Enum ButtonShape
        TopLeft
        TopCenter
        TopRight
        MiddleLeft
        MiddleCenter
        MiddleRight
        BottomLeft
        BottomCenter
        BottomRight
        Rounded
    End Enum

    Partial Friend Class KeyFlagTable
        ''' <summary>
        ''' Keys that send no character, so no WM_CHAR goes with their key-up.
        ''' </summary>
        Friend Enum KeyFlags As UInteger
            PageUp = 33
            PageDown = 34
            [End] = 35
            Home = 36
            Left = 37
            Up = 38
            Right = 39
            Down = 40
            Insert = 45
            Delete = 46
        End Enum
    End Class

End Namespace
