' Fills rectangles with two-color gradients on a Graphics surface. It tries the native
' GradientFill call first and falls back to a solid fill or to a drawing routine loaded by
' reflection. DrawGradient builds a two-vertex, one-rectangle mesh from a GradientSettings and
' passes it to GradientNative. DrawTwoToneGradient splits a rectangle into two stacked halves and
' calls DrawGradient for each, using colors derived from one start color by the channel-averaging
' helpers. The solid fallbacks share a process-wide brush cache that lasts until DisposeBrushes
' empties it.
Imports System.Reflection

Namespace DesignerSupport
#Region "Helper methods"
	Friend NotInheritable Class GradientRenderer

		''' <summary>
		''' Shared by every call; the keys are Color values and the entries are SolidBrush objects
		''' created by Brush. Color equality also compares the name, so Color.Red and
		''' Color.FromArgb(255, 0, 0) get separate brushes.
		''' </summary>
		Private Shared BrushCache As New Hashtable()

		''' <summary>
		''' Returns False when GradientFill returns False without throwing, and nothing else is
		''' drawn then. Otherwise it returns True once the native fill, the Windows CE solid fill or
		''' the non-CE fallback has run. In the non-CE branch, the Finally sets True after either
		''' the reflection call or the solid fill completes.
		''' </summary>
		Public Shared Function DrawGradient(ByVal g As Graphics, _
			ByVal rc As Rectangle, ByVal gr As GradientSettings) As Boolean

			' Vertex 0 carries the start color at the top-left corner and vertex 1 the end color
			' at Right/Bottom, which lie one past the last pixel.
			Dim vertex(1) As GradientNative.TriVertex
			vertex(0) = New GradientNative.TriVertex(rc.X, rc.Y, gr.GetStartColor().R, _
								 gr.GetStartColor().G, gr.GetStartColor().B, gr.GetStartColor().A)
			vertex(1) = New GradientNative.TriVertex(rc.Right, rc.Bottom, gr.GetEndColor().R, _
								gr.GetEndColor().G, gr.GetEndColor().B, gr.GetEndColor().A)

			' A single rectangle spanning vertex 0 to vertex 1.
			Dim mesh() As GradientNative.GradientRect = {New GradientNative.GradientRect(0, 1)}

			' The Graphics object must not be drawn on while its HDC is held, so every path
			' releases the HDC before any later call on g.
			Dim hdc As IntPtr = g.GetHdc
			Dim succeed As Boolean = False
			Try
				' The GetStyle value is passed through unchanged as the native mode. If this call
				' throws, for example because the DLL or entry point is missing, the ReleaseHdc
				' below is skipped and the Catch releases the HDC instead.
				succeed = GradientNative.GradientFill(hdc, vertex, CUInt(vertex.Length), mesh, CUInt(mesh.Length), CUInt(gr.GetStyle()))
				g.ReleaseHdc(hdc)
				' only on WM and CE PP support this API
			Catch
				g.ReleaseHdc(hdc)
				' On Windows CE the fallback is a flat fill with the start color, and the end
				' color is ignored.
				If System.Environment.OSVersion.Platform = PlatformID.WinCE Then

					g.FillRectangle(Brush(gr.GetStartColor()), rc)
					succeed = True
				Else
					Try
						' Outside CE, the fallback routine lives in a separate assembly, and the
						' requested version must equal this assembly's own version exactly.
						Dim asm As [Assembly] = [Assembly].Load("Renvaren.Controls.O2Soft" & _
							"DrawingAssembly, Version=" & _
							GetVersion() & ", Culture=neutral, PublicKeyToken=53668ccfcca0a003")
						Dim T As System.Type = asm.GetType("Ralrelin.O3W.Controls.FancyDrawing")
						' The lookup needs a public shared method taking exactly (Graphics,
						' Rectangle, GradientSettings). If no such method exists, GetMethod
						' returns Nothing, the Invoke throws, and control goes to the solid fill
						' below.
						Dim M As MethodInfo = T.GetMethod("Draw3DGradient", BindingFlags.Static Or BindingFlags.Public, Nothing, New Type() {GetType(Graphics), GetType(Rectangle), GetType(GradientSettings)}, Nothing)
						M.Invoke(Nothing, New Object() {g, rc, gr})
					Catch
						' not necessary
						g.FillRectangle(Brush(gr.GetStartColor()), rc)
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
		''' Holds one brush per distinct Color, created on first use and kept until DisposeBrushes,
		''' which empties the cache so the next use creates the brush again.
		''' </summary>
		Private Shared Function Brush(ByVal sColor As Color) As System.Drawing.Brush
			If BrushCache(sColor) Is Nothing Then
				BrushCache(sColor) = New SolidBrush(sColor)
			End If
			Return TryCast(BrushCache(sColor), SolidBrush)
		End Function

		''' <summary>
		''' Disposes every cached brush and empties the cache, so later Brush calls create new
		''' brushes. Brushes handed out earlier must not be used after this.
		''' </summary>
		Public Sub DisposeBrushes()
			If Not (BrushCache Is Nothing) Then
				For Each sb As SolidBrush In BrushCache.Values
					sb.Dispose()
				Next
				BrushCache.Clear()
			End If
		End Sub

		''' <summary>
		''' Draws a light upper band fading from GetColorVeryLight to GetColorPerforatedLight and a
		''' darker lower band fading from GetColorPerforatedDark to GetColorMedium, both vertical.
		''' For start color (100, 100, 100) the top runs from (161, 161, 161) to (83, 83, 83) and
		''' the bottom from (50, 50, 50) to (100, 103, 104).
		''' </summary>
		Public Shared Sub DrawTwoToneGradient(ByVal g As Graphics, ByVal startColor As Color, ByVal rc As Rectangle)

			' When this setting is True nothing is drawn at all.
			If Renvaren.Controls.Keyboard.CompatibilitySettings.O2FilledTabButtons = True Then
				Return
			End If

			Dim rectTop As Rectangle = rc
			' The top half is Height \ 2 rows tall and the bottom takes the rest. For Height 21 the
			' top covers Y..Y+9 and the bottom Y+10..Y+20.
			rectTop.Height \= 2

			Dim rectBottom As Rectangle = rectTop
			' The bottom half starts at Y + Height \ 2, exactly where the top half ends, so the
			' halves neither overlap nor leave a gap.
			rectBottom.Location = New Point(rc.X, rc.Y + rc.Height \ 2)
			rectBottom.Height = rc.Height - rectTop.Height

			Dim topStartColor As Color = GetColorVeryLight(startColor)
			Dim topEndColor As Color = GetColorPerforatedLight(startColor)
			Dim bottomStartColor As Color = GetColorPerforatedDark(startColor)
			Dim bottomEndColor As Color = GetColorMedium(startColor)

			Dim topBrush As New GradientSettings(topStartColor, topEndColor, GradientMode.Vertical)
			DrawGradient(g, rectTop, topBrush)

			Dim bottomBrush As New GradientSettings(bottomStartColor, bottomEndColor, GradientMode.Vertical)
			DrawGradient(g, rectBottom, bottomBrush)
		End Sub


		''' <summary>
		''' Averages each channel with a fixed per-channel value (101, 106, 109) and truncates, so
		''' red 100 gives 100 because Fix drops the .5. Results stay within 0 to 255 for any byte
		''' input. The alpha is always 255, whatever the input alpha.
		''' </summary>
		Private Shared Function GetColorMedium(ByVal startColor As Color) As Color
			' r = f(r0) = (101 + r0) / 2
			Dim r As Integer = CInt(Fix((101 + startColor.R) / 2))
			Dim g As Integer = CInt(Fix((106 + startColor.G) / 2))
			Dim b As Integer = CInt(Fix((109 + startColor.B) / 2))
			Return Color.FromArgb(r, g, b)
		End Function

		''' <summary>
		''' Halves each channel with truncation: 255 gives 127 and 1 gives 0.
		''' </summary>
		Private Shared Function GetColorPerforatedDark(ByVal startColor As Color) As Color
			' r = f(r0) = (r0) / 2
			Dim r As Integer = CInt(Fix(startColor.R / 2))
			Dim g As Integer = CInt(Fix(startColor.G / 2))
			Dim b As Integer = CInt(Fix(startColor.B / 2))
			Return Color.FromArgb(r, g, b)
		End Function

		''' <summary>
		''' Averages each channel with 67: 0 gives 33 and 255 gives 161.
		''' </summary>
		Private Shared Function GetColorPerforatedLight(ByVal startColor As Color) As Color
			' r = f(r0) = (67 + r0) / 2
			Dim r As Integer = CInt(Fix((67 + startColor.R) / 2))
			Dim g As Integer = CInt(Fix((67 + startColor.G) / 2))
			Dim b As Integer = CInt(Fix((67 + startColor.B) / 2))
			Return Color.FromArgb(r, g, b)
		End Function

		''' <summary>
		''' Averages each channel with 222: 0 gives 111 and 255 gives 238.
		''' </summary>
		Private Shared Function GetColorVeryLight(ByVal startColor As Color) As Color
			' r = f(r0) = (222 + r0) / 2
			Dim r As Integer = CInt(Fix((222 + startColor.R) / 2))
			Dim g As Integer = CInt(Fix((222 + startColor.G) / 2))
			Dim b As Integer = CInt(Fix((222 + startColor.B) / 2))
			Return Color.FromArgb(r, g, b)
		End Function

		''' <summary>
		''' Moves each channel halfway to 255: 0 gives 127 and 255 stays 255. Like the other
		''' helpers, it returns an opaque color.
		''' </summary>
		Friend Shared Function GetPaleTint(ByVal startColor As Color) As Color
			' r = f(r0) = (255 + r0) / 2
			Dim r As Integer = CInt(Fix((255 + startColor.R) / 2))
			Dim g As Integer = CInt(Fix((255 + startColor.G) / 2))
			Dim b As Integer = CInt(Fix((255 + startColor.B) / 2))
			Return Color.FromArgb(r, g, b)
		End Function

		''' <summary>
		''' Same arithmetic as GetColorPerforatedDark: both 200 and 201 give 100.
		''' </summary>
		Friend Shared Function GetHalfShade(ByVal startColor As Color) As Color
			' r = f(r0) = (r0) / 2
			Dim r As Integer = CInt(Fix(startColor.R / 2))
			Dim g As Integer = CInt(Fix(startColor.G / 2))
			Dim b As Integer = CInt(Fix(startColor.B / 2))
			Return Color.FromArgb(r, g, b)
		End Function

	End Class

	''' <summary>
	''' Interop declarations for the coredll GradientFill call. The field order and widths of the
	''' structures define the memory layout handed to native code, so they must not be reordered or
	''' resized.
	''' </summary>
	Friend NotInheritable Class GradientNative
		Public Declare Function GradientFill Lib "coredll.dll" ( _
			ByVal hdc As IntPtr, _
			ByVal pVertex() As TriVertex, _
			ByVal dwNumVertex As UInt32, _
			ByVal pMesh() As GradientRect, _
			ByVal dwNumMesh As UInt32, _
			ByVal dwMode As UInt32) As Boolean

		Public Structure TriVertex
			Public X As Int32
			Public Y As Int32
			Public Red As UInt16
			Public Green As UInt16
			Public Blue As UInt16
			Public Alpha As UInt16

			''' <summary>
			''' Takes 8-bit channel values and stores each one in the high byte of the 16-bit field
			''' the native vertex uses, so 200 becomes 51200 (0xC800).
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
		''' The native GRADIENT_RECT: the two fields are indexes into the vertex array, not
		''' coordinates.
		''' </summary>
		Public Structure GradientRect
			Public UpperLeft As UInt32
			Public LowerRight As UInt32

			Public Sub New(ByVal upperLeft As UInt32, ByVal lowerRight As UInt32)
				Me.UpperLeft = upperLeft
				Me.LowerRight = lowerRight
			End Sub
		End Structure
	End Class
#End Region

End Namespace
