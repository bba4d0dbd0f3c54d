Namespace Keyboard
    Partial Public Class KeyButton

        ''' <summary>
        ''' Normal is pinned at 0; Alternate and UnicodeCommand follow as 1 and 2.
        ''' </summary>
        Public Enum KeyValueMode
            Normal = 0
            Alternate
            UnicodeCommand
        End Enum

        ''' <summary>
        ''' The defaults are the values that the ShouldSerialize functions leave unwritten.
        ''' </summary>
        Public Sub New()
            ' Assigns the fields directly, so no property setter runs while the key is being
            ' built.
            m_clrBackColor = Color.White
            m_clrForeColor = Color.Black
            m_clrSelectedBackColor = Color.White
            m_clrSelectedForeColor = Color.Blue
            m_clrBorderColor = Color.Black
            m_eBorderStyle = BorderStyle.FixedSingle
            m_sngBorderWidth = 1
            m_oGradient = New KeyColorScheme(Color.White, Color.White, GradientMode.Vertical)
            m_strText = ""
            ' Each key gets its own new StringFormat and Font, so no two keys share these objects.
            m_Format = New StringFormat()
            m_fntFont = New Font(FontFamily.GenericSansSerif, 10.0F)
        End Sub

        ''' <summary>
        ''' Marks the key pressed or released and has its keyboard redraw it.
        ''' </summary>
        Friend Sub SetIsPressed(ByVal value As Boolean)
            ' The state is set before the refresh request so the redraw sees the new value.
            IsPressed = value
            RequestKeyRefresh()
        End Sub

#Region "Designer setters"
        ''' <summary>
        ''' Each setter below forwards to the property of the same name, so whatever that property's
        ''' setter does also happens here.
        ''' </summary>
        Public Sub SetBackColor(ByVal value As Color)
            BackColor = value
        End Sub

        Public Sub SetBorderStyle(ByVal value As BorderStyle)
            BorderStyle = value
        End Sub

        Public Sub SetBounds(ByVal value As Rectangle)
            Bounds = value
        End Sub

        Public Sub SetForeColor(ByVal value As Color)
            ForeColor = value
        End Sub

        Public Sub SetGradient(ByVal value As KeyColorScheme)
            Gradient = value
        End Sub

        Public Sub SetKeyText(ByVal value As String)
            KeyText = value
        End Sub

        Public Sub SetValueMode(ByVal value As KeyValueMode)
            ValueMode = value
        End Sub

        Public Sub SetCaption(ByVal value As String)
            Caption = value
        End Sub

        Public Sub SetSelectedBackColor(ByVal value As Color)
            SelectedBackColor = value
        End Sub

        Public Sub SetSelectedForeColor(ByVal value As Color)
            SelectedForeColor = value
        End Sub

        Public Sub SetText(ByVal value As String)
            Text = value
        End Sub

        Public Sub SetAlignment(ByVal value As KeyLabelAlignment)
            Alignment = value
        End Sub

        Public Sub SetFont(ByVal value As Font)
            Font = value
        End Sub

        Public Sub SetIsFunctionKey(ByVal value As Boolean)
            IsFunctionKey = value
        End Sub
#End Region

    End Class
End Namespace
