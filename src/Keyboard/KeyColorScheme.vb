' Holds three small pieces of device and appearance state. SipController caches whether the soft
' input panel is shown and calls SipShowIM only when that cached state changes.
' FullScreenController shows or hides the input-panel button of its owner form through
' SHFullScreen. KeyColorScheme stores the two colors and fill mode of a key gradient and raises
' Changed after every setter call.
Imports System.Runtime.InteropServices

Namespace Keyboard

	Friend Class SipController

		Private Const SIPF_OFF As UInteger = 0UI
		Private Const SIPF_ON As UInteger = 1UI

		''' <summary>
		''' Starts as True, so a first SetSipVisible(True) makes no native call; the cached value is
		''' never read back from the system.
		''' </summary>
		Private isVisible As Boolean = True

		<DllImport("coredll.dll", EntryPoint:="SipShowIM")> _
		Private Shared Sub SipShowIM(ByVal dwFlags As UInteger)
		End Sub

		Private Sub ShowSipPanel(ByVal show As Boolean)
			SipShowIM(If(show, SIPF_ON, SIPF_OFF))
		End Sub

		Public Function GetSipVisible() As Boolean
			Return isVisible
		End Function

		Public Sub SetSipVisible(ByVal value As Boolean)
			' Only a real change reaches SipShowIM, so repeated calls with the same value do
			' nothing.
			If isVisible <> value Then

				isVisible = value
				ShowSipPanel(isVisible)

			End If
		End Sub

	End Class

	Friend Class FullScreenController
		''' <summary>
		''' Each constant is a single bit, so show and hide flags for different parts could be
		''' combined with Or. This class only ever sends one flag at a time.
		''' </summary>
		Public Const ShowTaskbar As UInteger = 1UI
		Public Const HideTaskbar As UInteger = 2UI
		Public Const ShowSipButton As UInteger = 4UI
		Public Const HideSipButton As UInteger = 8UI
		Public Const ShowStartIcon As UInteger = 16UI
		Public Const HideStartIcon As UInteger = 32UI
		Private owner As System.Windows.Forms.Form
		Private sipButtonVisible As Boolean = True

		<DllImport("coredll.dll", EntryPoint:="GetFocus")> _
		Public Shared Function GetFocus() As IntPtr
		End Function

		<DllImport("AYGShell.dll", EntryPoint:="SHFullScreen")> _
		Private Shared Function SHFullScreen(ByVal hwnd As IntPtr, ByVal dwState As UInteger) As Integer
		End Function

		Public Function GetSipButtonVisible() As Boolean
			Return sipButtonVisible
		End Function

		''' <summary>
		''' Unlike SipController, this makes the native call on every set, even when the value is
		''' unchanged. The owner form must have been supplied, because its Handle is read here.
		''' </summary>
		Public Sub SetSipButtonVisible(ByVal value As Boolean)
			sipButtonVisible = value

			Dim flags As UInteger = If(sipButtonVisible, ShowSipButton, HideSipButton)
			SHFullScreen(owner.Handle, flags)
		End Sub

		Public Sub New(ByVal owner As Form)
			Me.owner = owner
		End Sub
	End Class

	Public Class KeyColorScheme

		Private primaryColor As Color
		Private secondaryColor As Color
		Private fillStyle As GradientMode

		Public Event Changed As EventHandler

		Public Sub New()
			primaryColor = Color.White
			secondaryColor = Color.White
			fillStyle = GradientMode.Vertical
		End Sub

		Public Sub New(ByVal primaryColor As Color, ByVal secondaryColor As Color)
			Me.primaryColor = primaryColor
			Me.secondaryColor = secondaryColor
			fillStyle = GradientMode.Vertical
		End Sub

		Public Sub New(ByVal primaryColor As Color, ByVal secondaryColor As Color, ByVal mode As GradientMode)
			Me.primaryColor = primaryColor
			Me.secondaryColor = secondaryColor
			fillStyle = mode
		End Sub

		Public Function GetPrimaryColor() As Color
			Return primaryColor
		End Function

		Public Sub SetPrimaryColor(ByVal value As Color)
			' An empty color is replaced by White, the same value the parameterless constructor
			' uses.
			If value.IsEmpty Then
				value = Color.White
			End If
			primaryColor = value
			' Raised even when the new color equals the old one.
			OnChanged(EventArgs.Empty)
		End Sub

		Protected Overridable Function ShouldSerializePrimaryColor() As Boolean
			' Compares ARGB values, so a named White and FromArgb(255, 255, 255) both count as the
			' default.
			Return Not (primaryColor.ToArgb() = Color.White.ToArgb())
		End Function

		Public Function GetSecondaryColor() As Color
			Return secondaryColor
		End Function

		Public Sub SetSecondaryColor(ByVal value As Color)
			If value.IsEmpty Then
				value = Color.White
			End If
			secondaryColor = value
			OnChanged(EventArgs.Empty)
		End Sub

		Protected Overridable Function ShouldSerializeSecondaryColor() As Boolean
			Return Not (secondaryColor.ToArgb() = Color.White.ToArgb())
		End Function

		Public Function GetFillStyle() As GradientMode
			Return fillStyle
		End Function

		Public Sub SetFillStyle(ByVal value As GradientMode)
			fillStyle = value
			OnChanged(EventArgs.Empty)
		End Sub

		Protected Overridable Function ShouldSerializeFillStyle() As Boolean
			' Vertical is the default that the first two constructors set.
			Return Not (fillStyle = GradientMode.Vertical)
		End Function

		Protected Overridable Sub OnChanged(ByVal e As EventArgs)
			RaiseEvent Changed(Me, e)
		End Sub
	End Class

End Namespace
