' Paints key backgrounds with two-color gradients from a KeyColorScheme. It tries the native
' GradientFill first, then falls back to a flat primary-color fill on Windows CE, or to a
' reflected drawing routine and then a flat fill elsewhere. DrawKeyTwoToneGradient divides a key
' rectangle into upper and lower halves and calls DrawKeyGradient for each, with colors derived
' from one start color by averaging each channel with fixed values. Flat fills reuse brushes from
' a shared cache that DisposeKeyBrushes releases.
Imports System.Reflection

Namespace Keyboard
	Friend NotInheritable Class KeyGradientRenderer

		''' <summary>
		''' Process-wide and shared by every call, keyed by Color; a color that differs only by name
		''' still gets its own brush.
		''' </summary>
		Private Shared BrushCache As New Hashtable()

		''' <summary>
		''' Returns False only when GradientFill reports failure without throwing, and no fallback
		''' is drawn then. Every path that reaches a fallback sets True before returning.
		''' </summary>
		Public Shared Function DrawKeyGradient(ByVal g As Graphics, _
			ByVal rc As Rectangle, ByVal gr As KeyColorScheme) As Boolean

			' The primary color sits at the top-left corner and the secondary color at
			' Right/Bottom, one pixel past the rectangle's last row and column.
			Dim vertex(1) As KeyGradientNative.KeyTriVertex
			vertex(0) = New KeyGradientNative.KeyTriVertex(rc.X, rc.Y, gr.GetPrimaryColor().R, _
				gr.GetPrimaryColor().G, gr.GetPrimaryColor().B, gr.GetPrimaryColor().A)
			vertex(1) = New KeyGradientNative.KeyTriVertex(rc.Right, rc.Bottom, gr.GetSecondaryColor().R, _
				gr.GetSecondaryColor().G, gr.GetSecondaryColor().B, gr.GetSecondaryColor().A)

			Dim mesh() As KeyGradientNative.KeyGradientRect = {New KeyGradientNative.KeyGradientRect(0, 1)}

			' Drawing through g is not allowed while the HDC is checked out, which is why both the
			' normal and the Catch path release it before anything else.
			Dim hdc As IntPtr = g.GetHdc()
			Dim succeed As Boolean = False
			Try
				' The fill style is cast straight to the native mode value. A throw here skips the
				' release on the next line, so the Catch does it.
				succeed = KeyGradientNative.GradientFill(hdc, vertex, CUInt(vertex.Length), mesh, CUInt(mesh.Length), CUInt(gr.GetFillStyle()))
				g.ReleaseHdc(hdc)
				' only on WM and CE PP support this API
			Catch
				g.ReleaseHdc(hdc)
				' On Windows CE, a failed native call becomes a flat fill with the primary color
				' only.
				If Environment.OSVersion.Platform = PlatformID.WinCE Then

					g.FillRectangle(Brush(gr.GetPrimaryColor()), rc)
					succeed = True
				Else
					Try
						' The companion assembly is requested at exactly this assembly's version,
						' so the two must be deployed with matching versions.
						Dim asm As [Assembly] = [Assembly].Load("Renvaren.Controls.O2Soft" & _
							"DrawingAssembly, Version=" & _
							GetVersion() & ", Culture=neutral, PublicKeyToken=53668ccfcca0a003")
						Dim t As Type = asm.GetType("Ralrelin.O3W.Controls.FancyDrawing")
						' Looks for a public shared method with the exact signature (Graphics,
						' Rectangle, KeyColorScheme). A missing type or method makes a later step
						' throw, and the flat fill below runs instead.
						Dim m As MethodInfo = t.GetMethod("Draw3DGradient", BindingFlags.Static Or BindingFlags.Public, Nothing, New Type() {GetType(Graphics), GetType(Rectangle), GetType(KeyColorScheme)}, Nothing)
						m.Invoke(Nothing, New Object() {g, rc, gr})
					Catch
						' not necessary
						g.FillRectangle(Brush(gr.GetPrimaryColor()), rc)
					Finally
						succeed = True
					End Try
				End If
			End Try
			Return succeed
		End Function

		' Returns the assembly version of the current assembly.
		Private Shared Function GetVersion() As String

			Return [Assembly].GetExecutingAssembly().GetName().Version.ToString()
		End Function


		''' <summary>
		''' Caches one SolidBrush per Color value for the life of the process, or until
		''' DisposeKeyBrushes disposes and forgets them all.
		''' </summary>
		Private Shared Function Brush(ByVal sColor As Color) As System.Drawing.Brush

			If BrushCache(sColor) Is Nothing Then
				BrushCache(sColor) = New SolidBrush(sColor)
			End If
			Return TryCast(BrushCache(sColor), SolidBrush)
		End Function

		''' <summary>
		''' Disposes every cached brush and clears the table; the next Brush call builds a new
		''' brush, and brushes returned before this call are no longer usable.
		''' </summary>
		Public Sub DisposeKeyBrushes()
			If BrushCache IsNot Nothing Then
				For Each sb As SolidBrush In BrushCache.Values

					sb.Dispose()
				Next
				BrushCache.Clear()
			End If
		End Sub


		''' <summary>
		''' Upper half: GetColorVeryLight to GetColorPerforatedLight; lower half:
		''' GetColorPerforatedDark to GetColorMedium, both vertical. For start color (0, 128, 255)
		''' the top runs from (111, 175, 238) to (33, 97, 161) and the bottom from (0, 64, 127) to
		''' (50, 117, 182).
		''' </summary>
		Public Shared Sub DrawKeyTwoToneGradient(ByVal g As Graphics, ByVal startColor As Color, ByVal rc As Rectangle)

			' When this setting is True the method returns at once and draws nothing.
			If Renvaren.Controls.Keyboard.CompatibilitySettings.O2FilledTabButtons = True Then
				Return
			End If

			Dim rectTop As Rectangle = rc
			' The top half is Height \ 2 tall and the bottom takes the rest. For Height 9 the top
			' covers Y..Y+3 and the bottom Y+4..Y+8.
			rectTop.Height \= 2

			Dim rectBottom As Rectangle = rectTop
			' Height \ 2 is both the top half's height and the bottom half's offset, so the two
			' halves meet edge to edge.
			rectBottom.Location = New Point(rc.X, rc.Y + rc.Height \ 2)
			rectBottom.Height = rc.Height - rectTop.Height

			Dim topStartColor As Color = GetColorVeryLight(startColor)
			Dim topEndColor As Color = GetColorPerforatedLight(startColor)
			Dim bottomStartColor As Color = GetColorPerforatedDark(startColor)
			Dim bottomEndColor As Color = GetColorMedium(startColor)

			Dim topBrush As New KeyColorScheme(topStartColor, topEndColor, GradientMode.Vertical)
			DrawKeyGradient(g, rectTop, topBrush)

			Dim bottomBrush As New KeyColorScheme(bottomStartColor, bottomEndColor, GradientMode.Vertical)
			DrawKeyGradient(g, rectBottom, bottomBrush)
		End Sub


		''' <summary>
		''' Each channel is averaged with its own constant (101, 106, 109), and Fix truncates: blue
		''' 255 gives 182. The output is always opaque.
		''' </summary>
		Private Shared Function GetColorMedium(ByVal startColor As Color) As Color
			' r = f(r0) = (101 + r0) / 2
			Dim r As Integer = CInt(Fix((101 + startColor.R) / 2))
			Dim g As Integer = CInt(Fix((106 + startColor.G) / 2))
			Dim b As Integer = CInt(Fix((109 + startColor.B) / 2))
			Return Color.FromArgb(r, g, b)
		End Function

		''' <summary>
		''' Halves each channel, truncating, so 128 gives 64 and 255 gives 127.
		''' </summary>
		Private Shared Function GetColorPerforatedDark(ByVal startColor As Color) As Color
			' r = f(r0) = (r0) / 2
			Dim r As Integer = CInt(Fix(startColor.R / 2))
			Dim g As Integer = CInt(Fix(startColor.G / 2))
			Dim b As Integer = CInt(Fix(startColor.B / 2))
			Return Color.FromArgb(r, g, b)
		End Function

		''' <summary>
		''' Averages with 67, giving 33 for 0 and 97 for 128.
		''' </summary>
		Private Shared Function GetColorPerforatedLight(ByVal startColor As Color) As Color
			' r = f(r0) = (67 + r0) / 2
			Dim r As Integer = CInt(Fix((67 + startColor.R) / 2))
			Dim g As Integer = CInt(Fix((67 + startColor.G) / 2))
			Dim b As Integer = CInt(Fix((67 + startColor.B) / 2))
			Return Color.FromArgb(r, g, b)
		End Function

		''' <summary>
		''' Averages with 222, giving 111 for 0 and 175 for 128.
		''' </summary>
		Private Shared Function GetColorVeryLight(ByVal startColor As Color) As Color
			' r = f(r0) = (222 + r0) / 2
			Dim r As Integer = CInt(Fix((222 + startColor.R) / 2))
			Dim g As Integer = CInt(Fix((222 + startColor.G) / 2))
			Dim b As Integer = CInt(Fix((222 + startColor.B) / 2))
			Return Color.FromArgb(r, g, b)
		End Function

		''' <summary>
		''' Halfway toward 255: 0 gives 127, 128 gives 191, and alpha is always 255.
		''' </summary>
		Friend Shared Function GetKeyPaleTint(ByVal startColor As Color) As Color
			' r = f(r0) = (255 + r0) / 2
			Dim r As Integer = CInt(Fix((255 + startColor.R) / 2))
			Dim g As Integer = CInt(Fix((255 + startColor.G) / 2))
			Dim b As Integer = CInt(Fix((255 + startColor.B) / 2))
			Return Color.FromArgb(r, g, b)
		End Function

		''' <summary>
		''' Same arithmetic as GetColorPerforatedDark: 64 for 128.
		''' </summary>
		Friend Shared Function GetKeyHalfShade(ByVal startColor As Color) As Color
			' r = f(r0) = (r0) / 2
			Dim r As Integer = CInt(Fix(startColor.R / 2))
			Dim g As Integer = CInt(Fix(startColor.G / 2))
			Dim b As Integer = CInt(Fix(startColor.B / 2))
			Return Color.FromArgb(r, g, b)
		End Function
	End Class

	''' <summary>
	''' The native call and structures must keep their declared field order and sizes, because
	''' GradientFill reads them as raw memory.
	''' </summary>
	Friend NotInheritable Class KeyGradientNative
		Public Declare Function GradientFill Lib "coredll.dll" ( _
			ByVal hdc As IntPtr, _
			ByVal pVertex() As KeyTriVertex, _
			ByVal dwNumVertex As UInt32, _
			ByVal pMesh() As KeyGradientRect, _
			ByVal dwNumMesh As UInt32, _
			ByVal dwMode As UInt32) As Boolean

		Public Structure KeyTriVertex
			Public X As Int32
			Public Y As Int32
			Public Red As UInt16
			Public Green As UInt16
			Public Blue As UInt16
			Public Alpha As UInt16

			''' <summary>
			''' Each 8-bit channel goes into the high byte of a 16-bit field, so 128 becomes 32768
			''' (0x8000).
			''' </summary>
			Public Sub New(ByVal posX As Int32, ByVal posY As Int32, ByVal redValue As UInt16, ByVal greenValue As UInt16, ByVal blueValue As UInt16, ByVal alphaValue As UInt16)
				Me.X = posX
				Me.Y = posY
				' Shift each color up to be between 0x0000 and 0xff00
				Me.Red = CType(redValue << 8, UInt16)
				Me.Green = CType(greenValue << 8, UInt16)
				Me.Blue = CType(blueValue << 8, UInt16)
				Me.Alpha = CType(alphaValue << 8, UInt16)
			End Sub
		End Structure

		''' <summary>
		''' The native GRADIENT_RECT: the fields are vertex indexes.
		''' </summary>
		Public Structure KeyGradientRect
			Public UpperLeft As UInt32
			Public LowerRight As UInt32

			Public Sub New(ByVal upperLeft As UInt32, ByVal lowerRight As UInt32)
				Me.UpperLeft = upperLeft
				Me.LowerRight = lowerRight
			End Sub
		End Structure
	End Class
End Namespace
