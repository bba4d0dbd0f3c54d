' Models one on-screen keyboard key: its label text, key code, colors, font, label alignment and
' geometry. Most visual setters call NotifyRefresh, which raises RefreshKeyRequired so a listener
' can redraw the key. A shared scale factor is applied only when bounds, inner rectangle, border
' width and margin are read; the stored values stay unscaled. ValueDeserializer turns strings into
' typed values: named or hex colors, gradients, fonts, enums, geometry, Base64 images and image
' list names. It assigns each result to a named property of any object through TypeDescriptor, and
' caches image lists by name.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Reflection

Namespace Keyboard
    Partial Public Class KeyButton
        Implements IDisposable
#Region " Members "
    ''' <summary>
    ''' Raised by OnRefreshKeyRequired with a KeyItemEventArgs wrapping this key; every
    ''' NotifyRefresh call ends here.
    ''' </summary>
    Friend Event RefreshKeyRequired As ProgressHandler
    ''' <summary>
    ''' When set, RequestKeyRefresh asks this host to refresh instead of raising RefreshKeyRequired.
    ''' </summary>
    Friend _keyboardHost As IRefreshable
    Friend Shared _defaultVersion As Integer = 1
    ''' <summary>
    ''' Shared by every key; (1,1) means the Bounds, InnerRectangle, BorderWidth and ToughMargin
    ''' getters return stored values unchanged.
    ''' </summary>
    Friend Shared _scaleFactor As SizeF = New SizeF(1, 1)
#End Region
#Region "Key properties"
    'KEY PROPERTIES
    Private m_oGradient As KeyColorScheme
    Public Property Gradient() As KeyColorScheme
        Get
            Return m_oGradient
        End Get
        Set(ByVal Value As KeyColorScheme)
            m_oGradient = Value
            NotifyRefresh()
        End Set
    End Property

    ''' <summary>
    ''' Follows the designer's ShouldSerialize convention: True when the scheme differs from
    ''' white/white/vertical; m_oGradient must already be set or this throws.
    ''' </summary>
    Protected Overridable Function ShouldSerializeGradientBackColor() As Boolean
        Return Not (m_oGradient.GetPrimaryColor().ToArgb() = Color.White.ToArgb()) Or Not (m_oGradient.GetSecondaryColor().ToArgb() = Color.White.ToArgb()) Or Not (m_oGradient.GetFillStyle() = GradientMode.Vertical)
    End Function

    Private m_strText As String
    Public Property [Text]() As String
        Get
            Return m_strText
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and "" as equal, so assigning "" to a Nothing
            ' text changes nothing and raises no refresh.
            If m_strText <> Value Then
                m_strText = Value
                ' On Windows CE the new text is stored but no redraw is requested.
                If Environment.OSVersion.Platform <> PlatformID.WinCE Then
                    NotifyRefresh()
                End If
            End If

        End Set

    End Property



    Protected Overridable Function ShouldSerializeText() As Boolean
        Return True
    End Function

    Private m_eValueMode As KeyValueMode
    ''' <summary>
    ''' Chooses how GetKeyData builds CodePoints; setting it does not trigger a redraw.
    ''' </summary>
    Public Property ValueMode() As KeyValueMode
        Get
            Return m_eValueMode
        End Get
        Set(ByVal Value As KeyValueMode)
            m_eValueMode = Value
        End Set
    End Property

    'KEY DATA
    Private m_bIsPressed As Boolean
    ''' <summary>
    ''' Plain pressed-state flag with no refresh; whoever draws the key must request a redraw after
    ''' changing it.
    ''' </summary>
    Friend Property IsPressed() As Boolean
        Get
            Return m_bIsPressed
        End Get
        Set(ByVal Value As Boolean)
            m_bIsPressed = Value
        End Set
    End Property

#End Region

#Region "KeyData"
    ''' <summary>
    ''' Builds a new array on each read, so changes to the returned array do not affect the key.
    ''' </summary>
    Friend ReadOnly Property CodePoints() As UInteger()
        Get
            Return GetKeyData()
        End Get
    End Property
#End Region

#Region "Language"

    Private m_strCaption As String
    ''' <summary>
    ''' Display caption only; it raises no refresh, and ToString prefers it over KeyText.
    ''' </summary>
    Public Property Caption() As String
        Get
            Return m_strCaption
        End Get
        Set(ByVal Value As String)
            m_strCaption = Value
        End Set
    End Property

    Private m_strKeyText As String
    Public Property KeyText() As String
        Get
            Return m_strKeyText
        End Get
        Set(ByVal Value As String)
            If m_strKeyText <> Value Then
                m_strKeyText = Value
                ' Text is filled from KeyText only when it is an empty string, not when it is
                ' Nothing, so an explicitly set label is kept.
                If m_strText IsNot Nothing Then
                    If m_strText.Length = 0 Then
                        m_strText = Value
                    End If
                End If
                NotifyRefresh()

            End If

        End Set

    End Property

    Protected Overridable Function ShouldSerializeKeyText() As Boolean
        Return True
    End Function


#End Region

#Region "Functional Properties"

    Private m_Keys As Keys
    Public Property Keys() As Keys
        Get
            Return m_Keys
        End Get
        Set(ByVal Value As Keys)
            If m_Keys <> Value Then
                m_Keys = Value
                ' Writes the field directly, bypassing the KeyText setter, so a single refresh
                ' below covers both changes; for example, Keys.A makes KeyText "A".
                m_strKeyText = m_Keys.ToString()
                If m_strText IsNot Nothing Then
                    If m_strText.Length = 0 Then
                        m_strText = m_strKeyText
                    End If
                End If
                NotifyRefresh()
            End If

        End Set
    End Property

    Protected Overridable Function ShouldSerializeKeys() As Boolean
        ' Keys.None is treated as the default and is left out of designer serialization.
        Return (m_Keys <> Keys.None)
    End Function


#End Region

#Region "ColorSett"

    Private m_clrBackColor As Color
    Public Property BackColor() As Color
        Get
            Return m_clrBackColor
        End Get
        Set(ByVal Value As Color)
            m_clrBackColor = Value
            NotifyRefresh()
        End Set

    End Property


    Protected Overridable Function ShouldSerializeBackColor() As Boolean
        ' Defaults the designer compares against: BackColor White, ForeColor Black,
        ' SelectedBackColor White and SelectedForeColor Blue.
        Return Not m_clrBackColor.Equals(Color.White)
    End Function

    Private m_clrForeColor As Color
    Public Property ForeColor() As Color
        Get
            Return m_clrForeColor
        End Get
        Set(ByVal Value As Color)
            m_clrForeColor = Value
            NotifyRefresh()
        End Set

    End Property


    Protected Overridable Function ShouldSerializeForeColor() As Boolean
        Return Not m_clrForeColor.Equals(Color.Black)
    End Function
    Private m_clrSelectedBackColor As Color
    Public Property SelectedBackColor() As Color
        Get
            Return m_clrSelectedBackColor
        End Get
        Set(ByVal Value As Color)
            m_clrSelectedBackColor = Value
            NotifyRefresh()
        End Set

    End Property


    Protected Overridable Function ShouldSerializeSelectedBackColor() As Boolean
        Return Not m_clrSelectedBackColor.Equals(Color.White)
    End Function
    Private m_clrSelectedForeColor As Color
    Public Property SelectedForeColor() As Color
        Get
            Return m_clrSelectedForeColor
        End Get
        Set(ByVal Value As Color)
            m_clrSelectedForeColor = Value
            NotifyRefresh()
        End Set
    End Property


    Protected Overridable Function ShouldSerializeSelectedForeColor() As Boolean
        Return Not m_clrSelectedForeColor.Equals(Color.Blue)
    End Function

#End Region
#Region "Font"
    Private m_fntFont As Font
    Public Property Font() As Font
        Get
            Return m_fntFont
        End Get
        Set(ByVal Value As Font)
            ' The key takes ownership of the assigned font: Dispose releases it, so the same Font
            ' instance should not be shared with another owner.
            m_fntFont = Value
            NotifyRefresh()
        End Set
    End Property

#End Region

#Region "Format Properties"
    Private m_Format As StringFormat
    ''' <summary>
    ''' Exposed read-only; its alignments are kept in step with Alignment by UpdateFormat.
    ''' </summary>
    Public ReadOnly Property StringFormat() As StringFormat
        Get
            Return m_Format
        End Get
    End Property

    Private m_ePosition As KeyLabelAlignment
    Public Property Alignment() As KeyLabelAlignment
        Get
            Return m_ePosition
        End Get
        Set(ByVal Value As KeyLabelAlignment)
            m_ePosition = Value
            ' The format must be updated before the refresh so a redraw uses the new alignment;
            ' after Dispose, m_Format is Nothing and this throws.
            UpdateFormat()
            NotifyRefresh()

        End Set

    End Property

    Private Sub UpdateFormat()
        ' Each value's vertical part (Top/Middle/Bottom) goes to LineAlignment and its horizontal
        ' part (Left/Center/Right) to Alignment; for example, TopRight gives Near and Far.
        Select Case m_ePosition
            Case KeyLabelAlignment.TopLeft
                m_Format.LineAlignment = StringAlignment.Near
                m_Format.Alignment = StringAlignment.Near
            Case KeyLabelAlignment.TopCenter
                m_Format.LineAlignment = StringAlignment.Near
                m_Format.Alignment = StringAlignment.Center
            Case KeyLabelAlignment.TopRight
                m_Format.LineAlignment = StringAlignment.Near
                m_Format.Alignment = StringAlignment.Far
            Case KeyLabelAlignment.MiddleLeft
                m_Format.LineAlignment = StringAlignment.Center
                m_Format.Alignment = StringAlignment.Near
            Case KeyLabelAlignment.MiddleCenter
                m_Format.LineAlignment = StringAlignment.Center
                m_Format.Alignment = StringAlignment.Center
            Case KeyLabelAlignment.MiddleRight
                m_Format.LineAlignment = StringAlignment.Center
                m_Format.Alignment = StringAlignment.Far
            Case KeyLabelAlignment.BottomLeft
                m_Format.LineAlignment = StringAlignment.Far
                m_Format.Alignment = StringAlignment.Near
            Case KeyLabelAlignment.BottomCenter
                m_Format.LineAlignment = StringAlignment.Far
                m_Format.Alignment = StringAlignment.Center
            Case KeyLabelAlignment.BottomRight
                m_Format.LineAlignment = StringAlignment.Far
                m_Format.Alignment = StringAlignment.Far
        End Select
    End Sub

    Private m_rectInternalBounds As Rectangle
    Friend Property InnerRectangle() As Rectangle
        Get
            ' Unscaled reads return the stored rectangle as is; otherwise each coordinate is
            ' scaled and truncated toward zero.
            If KeyButton._scaleFactor.Width = 1 AndAlso KeyButton._scaleFactor.Height = 1 Then
                Return m_rectInternalBounds
            Else
                ' With scale 1.5, a stored rectangle (10,20,31,40) reads as (15,30,46,60), because
                ' Fix turns 46.5 into 46.
                Dim rectInternalBounds As New Rectangle(CInt(Fix(m_rectInternalBounds.X * KeyButton._scaleFactor.Width)), CInt(Fix(m_rectInternalBounds.Y * KeyButton._scaleFactor.Height)), CInt(Fix(m_rectInternalBounds.Width * KeyButton._scaleFactor.Width)), CInt(Fix(m_rectInternalBounds.Height * KeyButton._scaleFactor.Height)))
                Return rectInternalBounds
            End If
        End Get
        Set(ByVal Value As Rectangle)
            ' Stores the value unscaled; the getter applies the scale factor again on every read.
            m_rectInternalBounds = Value
        End Set
    End Property
    Private m_rectBounds As Rectangle
    ''' <summary>
    ''' The setter stores unscaled coordinates, and the getter returns them scaled, so reading and
    ''' writing back under a non-unit scale compounds the scale.
    ''' </summary>
    Public Property Bounds() As Rectangle
        Get
            If KeyButton._scaleFactor.Width = 1 AndAlso KeyButton._scaleFactor.Height = 1 Then
                Return m_rectBounds
            Else
                Dim rectBounds As New Rectangle(CInt(Fix(m_rectBounds.X * KeyButton._scaleFactor.Width)), CInt(Fix(m_rectBounds.Y * KeyButton._scaleFactor.Height)), CInt(Fix(m_rectBounds.Width * KeyButton._scaleFactor.Width)), CInt(Fix(m_rectBounds.Height * KeyButton._scaleFactor.Height)))
                Return rectBounds
            End If
        End Get
        Set(ByVal Value As Rectangle)
            m_rectBounds = Value
            ' Setting Bounds does not recompute the inner rectangle, so ToughMargin must be set
            ' again after Bounds changes for the two to stay aligned.
            NotifyRefresh()
        End Set
    End Property

    Private m_eBorderStyle As BorderStyle
    Public Property BorderStyle() As BorderStyle
        Get
            Return m_eBorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            m_eBorderStyle = Value
            NotifyRefresh()
        End Set

    End Property

    Protected Overridable Function ShouldSerializeBorderStyle() As Boolean
        ' FixedSingle, Black and 1 are the defaults that the three border ShouldSerialize methods
        ' compare against.
        Return Not m_eBorderStyle.Equals(BorderStyle.FixedSingle)
    End Function
    Private m_clrBorderColor As Color
    Public Property BorderColor() As Color
        Get
            Return m_clrBorderColor
        End Get
        Set(ByVal Value As Color)
            m_clrBorderColor = Value
            NotifyRefresh()
        End Set

    End Property

    Protected Overridable Function ShouldSerializeBorderColor() As Boolean
        Return Not m_clrBorderColor.Equals(Color.Black)
    End Function
    Private m_sngBorderWidth As Single
    Public Property BorderWidth() As Single
        Get
            ' Scaled by the horizontal factor only; for example, width 2 with scale (1.5, 2) reads
            ' as 3.
            Return m_sngBorderWidth * KeyButton._scaleFactor.Width
        End Get
        Set(ByVal Value As Single)
            m_sngBorderWidth = Value
            NotifyRefresh()
        End Set

    End Property

    Protected Overridable Function ShouldSerializeBorderWidth() As Boolean
        Return Not m_sngBorderWidth = 1
    End Function

#End Region

#Region "Flags"

    Private m_bIsFunctionKey As Boolean
    Public Property IsFunctionKey() As Boolean
        Get
            Return m_bIsFunctionKey
        End Get
        Set(ByVal Value As Boolean)
            m_bIsFunctionKey = Value
        End Set

    End Property

    ''' <summary>
    ''' Serialized only when True, so False is the implied default for both flags.
    ''' </summary>
    Protected Overridable Function ShouldSerializeIsFunctionKey() As Boolean
        Return m_bIsFunctionKey
    End Function

    Private m_bIsIrregularKey As Boolean
    Public Property IsIrregularKey() As Boolean
        Get
            Return m_bIsIrregularKey
        End Get
        Set(ByVal Value As Boolean)
            m_bIsIrregularKey = Value
        End Set

    End Property
    Protected Overridable Function ShouldSerializeIsIrregularKey() As Boolean
        Return m_bIsIrregularKey
    End Function
#End Region
    Private m_intToughMargin As Integer
    Public Property ToughMargin() As Integer
        Get
            ' Read back scaled and truncated like the bounds; for example, margin 3 with scale 1.5
            ' reads as 4.
            Return CInt(Fix(m_intToughMargin * KeyButton._scaleFactor.Width))
        End Get
        Set(ByVal Value As Integer)
            ' Compares against the scaled Bounds; a value not smaller than both the width and the
            ' height is silently ignored and nothing is refreshed.
            If (Bounds.Width > Value) Then
                If (Bounds.Height > Value) Then
                    m_intToughMargin = Value
                    SetInternalBoundsWithMargin()
                    NotifyRefresh()
                End If

            End If
        End Set
    End Property
    Private Sub SetInternalBoundsWithMargin()
        ' Starts again from the unscaled bounds so repeated calls do not accumulate; Inflate grows
        ' each side by the margin, so bounds (10,10,40,40) with margin 2 give (8,8,44,44).
        m_rectInternalBounds = m_rectBounds
        m_rectInternalBounds.Inflate(m_intToughMargin, m_intToughMargin)

    End Sub

    Protected Overridable Function ShouldSerializeToughMargin() As Boolean
        Return (Not m_intToughMargin = 0)
    End Function
#Region " Interface IDisposable "
    ''' <summary>
    ''' Releases the font and format and clears both fields, so a second Dispose does nothing; the
    ''' key's other members remain usable except UpdateFormat.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_fntFont Is Nothing Then
            m_fntFont.Dispose()
            m_fntFont = Nothing
        End If
        If Not m_Format Is Nothing Then
            m_Format.Dispose()
            m_Format = Nothing
        End If
    End Sub
#End Region

#Region " Class Overrides "
    Public Overrides Function ToString() As String
        ' Fallback order is a non-empty Caption, then a non-empty KeyText, then the type name.
        If Caption IsNot Nothing Then
            If Caption.Length > 0 Then
                Return Caption
            End If
        End If
        If KeyText IsNot Nothing Then
            If KeyText.Length > 0 Then
                Return KeyText
            End If

        End If
        Return MyBase.ToString()
    End Function
#End Region

#Region " Private Methods "
    Private Function GetKeyData() As UInteger()
        ' UnicodeCommand deliberately does nothing inside the Select, so control falls through to
        ' the return after End Select and yields the key code.
        Select Case ValueMode
            Case KeyValueMode.UnicodeCommand

            Case Else
                If Not KeyText Is Nothing Then
                    ' Each UTF-16 code unit becomes one value, so "ab" gives {97, 98}, and a
                    ' character outside the BMP yields its two surrogate units.
                    Dim ar() As Char = KeyText.ToCharArray
                    Dim data(ar.Length - 1) As UInteger
                    Dim i As Integer
                    For i = 0 To ar.Length - 1
                        data(i) = CUInt(AscW(ar(i)))
                    Next
                    Return data
                Else
                    ' A key with no KeyText produces an empty array rather than Nothing, so
                    ' callers can loop over the result without a null check.
                    Return {}
                End If

        End Select
        ' The whole Keys value, including any modifier bits, is returned as one element; for
        ' example, Keys.Enter gives {13}.
        Return New UInteger() {CType(Keys, UInteger)}

    End Function

    ''' <summary>
    ''' An override that skips MyBase stops RefreshKeyRequired from being raised for every setter
    ''' that calls NotifyRefresh.
    ''' </summary>
    Protected Overridable Sub OnRefreshKeyRequired()
        RaiseEvent RefreshKeyRequired(Me, New KeyItemEventArgs(Me))

    End Sub

    Friend Sub NotifyRefresh()
        OnRefreshKeyRequired()
    End Sub

    Private Sub RequestKeyRefresh()
        ' A host refresh replaces the event; only when no host is attached is RefreshKeyRequired
        ' raised.
        If (Not _keyboardHost Is Nothing) Then
            _keyboardHost.ForceRefresh()
            Return
        End If
        NotifyRefresh()
    End Sub

#End Region
End Class

''' <summary>
''' Holds the optional designer site, a per-instance cache of image lists by name, and a callback
''' run for each font it creates.
''' </summary>
Friend Class ValueDeserializer
    Private m_site As ISite
    Dim m_hashtableNameToImageList As System.Collections.Hashtable
    Public FontCreated As VirtualKeyboard.ElementLoadHandler
    Public Shared Function ParseColor(ByVal strColor As String) As Color

        ' Lookup order is a Color named property such as "Red", then a SystemColors property such
        ' as "Control", then a hex ARGB number.
        Dim p As PropertyInfo = GetType(Color).GetProperty(strColor)
        If Not p Is Nothing Then
            Return CType(p.GetValue(Nothing, Nothing), Color)
        Else : p = GetType(SystemColors).GetProperty(strColor)
            If Not p Is Nothing Then
                Return CType(p.GetValue(Nothing, Nothing), Color)
            End If
        End If
        ' Parsed as a signed 32-bit hex value, so "FF0000FF" is opaque blue, while a six-digit
        ' "FF0000" gets alpha 0 and is fully transparent; any other text throws FormatException.
        Return Color.FromArgb(Int32.Parse(strColor, Globalization.NumberStyles.AllowHexSpecifier))

    End Function

    Public Shared Function ParseGradient(ByVal value As String) As KeyColorScheme
        Dim pstr() As String
        ' Expects "color,color,mode", such as "Red,Blue,Horizontal"; fewer than three parts throws
        ' IndexOutOfRangeException, and extra parts are ignored.
        pstr = value.Split(New Char() {","c})

        Dim clv1 As Color = ParseColor(pstr(0))
        Dim clv2 As Color = ParseColor(pstr(1))
        Dim fillMode As GradientMode = CType(ParseEnum(GetType(GradientMode), pstr(2)), GradientMode)
        Return New KeyColorScheme(clv1, clv2, fillMode)
    End Function

    ''' <summary>
    ''' Parses "name, size, Font Style=styles"; for example, "Arial, 10pt, Font Style=Bold, Italic"
    ''' gives Arial at 10 points, bold and italic.
    ''' </summary>
    Public Function ParseFont(ByVal value As String) As Font
        Dim nTestLen As Integer
        Dim nIndexOfComma As Integer
        Dim nIndexOfSecondComma As Integer
        Dim strName As String = Nothing
        Dim strSize As String
        Dim strStyle As String = Nothing
        Dim nTokIndex As Integer
        Dim nTokLen As Integer
        Dim flSize As Single

        value = value.Trim()
        nTestLen = value.Length
        nIndexOfComma = value.IndexOf(",")
        ' With no comma, the whole string is the name and the size falls back to 12.75 points.
        If nIndexOfComma < 0 Then nIndexOfComma = nTestLen
        ' The second comma is searched for only when the first is not the last character, so
        ' "Arial," leaves the size text empty.
        nIndexOfSecondComma = If(nIndexOfComma < nTestLen - 1, value.IndexOf(",", nIndexOfComma + 1), -1)
        If nIndexOfSecondComma < 0 Then nIndexOfSecondComma = nTestLen

        strName = value.Substring(0, nIndexOfComma)
        strSize = If(nIndexOfComma < nTestLen, value.Substring(nIndexOfComma + 1, _
            nIndexOfSecondComma - (nIndexOfComma + 1)).Trim(), "12.75pt")
        strStyle = If(nIndexOfSecondComma < nTestLen, value.Substring( _
        nIndexOfSecondComma + 1, nTestLen - (nIndexOfSecondComma + 1)).Trim(), "")
        nTokLen = strSize.Length
        nTokIndex = 0
        ' The size ends at the first letter, so the unit is ignored and the size is always in
        ' points. An empty size, as in "Arial,", makes Convert.ToSingle throw. The number is read
        ' with the invariant culture, as the "12.75pt" default is written.
        While nTokIndex < nTokLen
            If Char.IsLetter(strSize.Chars(nTokIndex)) Then
                Exit While
            End If
            nTokIndex += 1
        End While
        flSize = Convert.ToSingle(strSize.Substring(0, nTokIndex).Trim(), CultureInfo.InvariantCulture)

        Dim oFontStyle As FontStyle = FontStyle.Regular
        Dim arStyles() As String
        ' The prefix check is case-sensitive; style text without "Font Style" is ignored, and the
        ' font stays Regular.
        If strStyle.Length > 0 AndAlso strStyle.StartsWith("Font Style") Then
            nTokIndex = strStyle.IndexOf("="c, 5)
            If nTokIndex > 0 Then
                strStyle = strStyle.Substring(nTokIndex + 1)
                ' Everything after '=' is split on commas; ParseEnum trims each piece, so "
                ' Italic" still matches, and the flags are ORed together.
                arStyles = strStyle.Split(","c)
                For Each str As String In arStyles
                    oFontStyle = oFontStyle Or CType(ParseEnum(GetType(FontStyle), str), FontStyle)
                Next str

            End If

        End If
        Dim fntFont As New Font(strName, flSize, oFontStyle)
        If Not FontCreated Is Nothing Then
            ' The callback receives the new font as sender with Nothing as the second argument,
            ' before the font is returned.
            FontCreated.Invoke(fntFont, Nothing)
        End If
        Return fntFont
    End Function

    Public Shared Function ParseEnum(ByVal t As Type, ByVal strEnumValue As String) As [Enum]
        ' Field lookup is by exact, case-sensitive name; an unknown name leaves fi as Nothing, so
        ' the next line throws NullReferenceException.
        Dim fi As FieldInfo = t.GetField(strEnumValue.Trim)
        Return CType(fi.GetValue(Nothing), [Enum])

    End Function

    Public Shared Function ParseStringArray(ByVal value As String) As String()
        ' Pieces are not trimmed, so "a, b" yields "a" and " b".
        Return value.Split(New Char() {","c})

    End Function

    Public Shared Function ParseDateTime(ByVal value As String) As DateTime
        Return Convert.ToDateTime(value, CultureInfo.InvariantCulture)

    End Function

    Public Shared Function ParseRectangle(ByVal value As String) As Rectangle
        Dim pstr() As String
        pstr = value.Split(New Char() {","c})
        ' Expects "x,y,width,height" parsed with the current culture; surrounding spaces are
        ' accepted, while missing parts or non-integers throw.
        Return New Rectangle(Int32.Parse(pstr(0)), Int32.Parse(pstr(1)), Int32.Parse(pstr(2)), Int32.Parse(pstr(3)))

    End Function

    Public Shared Function ParseSize(ByVal value As String) As Size
        Dim pstr() As String
        pstr = value.Split(New Char() {","c})
        Return New Size(Int32.Parse(pstr(0)), Int32.Parse(pstr(1)))

    End Function

    Public Shared Function ParsePoint(ByVal value As String) As Point
        Dim pstr() As String
        pstr = value.Split(New Char() {","c})
        Return New Point(Int32.Parse(pstr(0)), Int32.Parse(pstr(1)))

    End Function


    Public Shared Function ParseBitmap(ByVal value As String) As Bitmap
        Dim image As Bitmap = Nothing
        Try
            ' The stream is left open because a GDI+ Bitmap reads from its source stream for as
            ' long as the image lives.
            Dim stream As New MemoryStream(Convert.FromBase64String(value))
            image = New Bitmap(stream)

        Catch
        End Try
        Return image

    End Function

    Public Sub SetPropertyValue(ByVal o As Object, ByVal strName As String, ByVal value As Object)
        ' DBNull means "no value stored", so the property keeps its current value.
        If value Is DBNull.Value Then Return

        ' A name that matches no property of o yields Nothing, and the assignment is skipped
        ' without error.
        Dim pd As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(o)(strName)

        If pd IsNot Nothing Then
            ' Every branch except the last casts value to String, so non-string input for these
            ' types throws InvalidCastException.
            If pd.PropertyType Is GetType(Color) Then
                pd.SetValue(o, ParseColor(DirectCast(value, String)))

            ElseIf pd.PropertyType Is GetType(KeyColorScheme) Then
                pd.SetValue(o, ParseGradient(DirectCast(value, String)))
            ElseIf pd.PropertyType.IsSubclassOf(GetType(System.Enum)) Then
                pd.SetValue(o, ParseEnum(pd.PropertyType, DirectCast(value, String)))

            ElseIf pd.PropertyType Is GetType(Font) Then
                pd.SetValue(o, ParseFont(DirectCast(value, String)))

            ElseIf pd.PropertyType Is GetType(DateTime) Then
                pd.SetValue(o, ParseDateTime(DirectCast(value, String)))

            ElseIf pd.PropertyType Is GetType(String()) Then
                pd.SetValue(o, ParseStringArray(DirectCast(value, String)))

            ElseIf pd.PropertyType Is GetType(Rectangle) Then
                pd.SetValue(o, ParseRectangle(DirectCast(value, String)))

            ElseIf pd.PropertyType Is GetType(Size) Then
                pd.SetValue(o, ParseSize(DirectCast(value, String)))

            ElseIf pd.PropertyType Is GetType(Point) Then
                pd.SetValue(o, ParsePoint(DirectCast(value, String)))

            ElseIf pd.PropertyType Is GetType(Image) Then
                pd.SetValue(o, ParseBitmap(DirectCast(value, String)))

            ElseIf pd.PropertyType Is GetType(ImageList) Then
                pd.SetValue(o, GetImageList(DirectCast(value, String)))
            Else
                ' Other types, such as numbers and booleans, are converted with the current
                ' culture, so decimal separators follow the user's locale.
                pd.SetValue(o, Convert.ChangeType(value, pd.PropertyType, CultureInfo.CurrentCulture))
            End If

        End If
    End Sub

#Region " Methods "

    ''' <summary>
    ''' Use this overload at design time; the site lets GetImageList ask the designer for an image
    ''' list and register new ones in the container.
    ''' </summary>
    Public Sub New(ByVal component As System.ComponentModel.ISite, _
   ByVal Context As VirtualKeyboard.ElementLoadHandler)
        m_hashtableNameToImageList = New Hashtable()
        m_site = component
        FontCreated = Context

    End Sub 'New

    ''' <summary>
    ''' Without a site, every new image list name produces a fresh empty ImageList, which is then
    ''' cached.
    ''' </summary>
    Public Sub New(ByVal Context As VirtualKeyboard.ElementLoadHandler)
        m_hashtableNameToImageList = New Hashtable()
        FontCreated = Context

    End Sub

    Public Function GetImageList(ByVal value As String) As ImageList
        If value Is Nothing OrElse value = "" Then
            Return Nothing
        End If

        ' Cached results make repeated names return the same ImageList instance and keep the later
        ' Hashtable.Add calls from hitting a duplicate key.
        If m_hashtableNameToImageList.Contains(value) Then
            Return CType(m_hashtableNameToImageList(value), ImageList)
        End If

        Dim obj As Object = Nothing
        If Not m_site Is Nothing Then
            ' The service type is resolved by assembly-qualified name, so this assembly needs no
            ' compile-time reference to the design-time library.
            Dim typeOfIImageListService As Type = Type.GetType("System.Windows.Forms.Design.IImageListService, System.Design, Version=2.0.3600.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
            Dim o As Object = m_site.GetService(typeOfIImageListService)

            If Not o Is Nothing Then
                Dim methodGetImageList As MethodInfo = typeOfIImageListService.GetMethod("GetImageList", New Type() {GetType(String)})

                obj = methodGetImageList.Invoke(o, New Object(0) {value})
            End If
        End If

        If (obj IsNot Nothing) Then
            If (TypeOf obj Is ImageList) Then
                m_hashtableNameToImageList.Add(value, CType(obj, ImageList))
                Return TryCast(obj, ImageList)
            Else
                Return Nothing
            End If
        End If

        ' Cached before it is added to the container, so a lookup for the same name, even during
        ' registration, returns this instance.
        Dim imageList As New ImageList()
        m_hashtableNameToImageList.Add(value, imageList)

        If Not m_site Is Nothing Then
            Dim container As IContainer = CType(m_site.GetService(GetType(IContainer)), IContainer)
            If Not container Is Nothing Then
                ' Adding the list under the given name makes the container own it as a named
                ' component.
                container.Add(imageList, value)
            End If
        End If

        Return imageList

    End Function
#End Region

End Class

End Namespace
