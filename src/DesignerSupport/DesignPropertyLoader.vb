' Turns string property values into typed values and assigns them to components, and also provides
' native helpers for constant-alpha bitmap blending, text measuring and bitmap resizing.
' SetPropertyValue finds the property through TypeDescriptor, picks a parser by the property's
' type and assigns the result. Fonts go through CreateFont, which passes each new font to
' FontCreatedCallback. Image lists go through GetImageList, which caches lists by name and, when a
' site was given, asks the site's services first. DesignPropertyLoader and FallbackPropertyLoader
' carry the same parsing code. AlphaBlendBitmap takes the coredll path on Windows CE and the gdi32
' path elsewhere.
Imports System.ComponentModel

Namespace DesignerSupport
	''' <summary>
	''' DesignPropertyLoader can load properties to any classes with its
	''' SetPropertyValue(comp As Object, propertyName As String, propertyValue As Object) function.
	''' </summary>
	Friend Class DesignPropertyLoader

		''' <summary>
		''' Used only as a service provider in GetImageList. It stays Nothing when the one-argument
		''' constructor is used, which turns off the editor lookup and the container registration
		''' there.
		''' </summary>
		Private my_ServiceProvider As System.ComponentModel.ISite
		''' <summary>
		''' Maps an image list name to the ImageList already handed out for it, so every property in
		''' one loader that names the same list gets the same instance.
		''' </summary>
		Private my_ImageListCollection As Hashtable

		''' <summary>
		''' Public and settable after construction. When it is not Nothing, it receives every Font
		''' that CreateFont builds, before that font is returned.
		''' </summary>
		Public FontCreatedCallback As ItemHost.FontCreatedHandler

		''' <summary>
		''' Convert string("Red", "Coral" or "ffd0a530" for transparent coral) to Color.
		''' </summary>
		Public Shared Function ParseColor(ByVal s As String) As Color
			Dim pi As System.Reflection.PropertyInfo
			' Names are matched first against the static Color properties and then against
			' SystemColors, so "Red" gives Color.Red and "Control" gives SystemColors.Control.
			' GetProperty is case-sensitive here, so "red" matches neither and falls through to
			' hex parsing.
			pi = GetType(System.Drawing.Color).GetProperty(s)
			If pi Is Nothing Then
				' try system colors
				pi = GetType(System.Drawing.SystemColors).GetProperty(s)
			End If
			If pi IsNot Nothing Then
				Return CType(pi.GetValue(Nothing, Nothing), Color)
			End If
			' Any other text is read as hex alpha, red, green and blue. "80FF0000" parses to
			' -2130771968 because the high bit is set, and FromArgb turns that into alpha 128, red
			' 255, green 0, blue 0. Six digits such as "FF0000" leave alpha at 0. Non-hex text
			' throws FormatException.
			Return Color.FromArgb(Integer.Parse(s, Globalization.NumberStyles.HexNumber))
		End Function ' ParseColor

		''' <summary>
		''' Splits on the first two commas only: the family name comes before the first, the size
		''' sits between them, and the style is everything after the second, so commas inside the
		''' style list stay together. For "Tahoma, 10px, style=Bold,Italic", i is 6 and k is 12,
		''' giving "Tahoma", "10px" and "style=Bold,Italic".
		''' </summary>
		Public Function CreateFont(ByVal s As String) As System.Drawing.Font
			' FontFamilyName , Height with units, FontStyle in Enum separated with ,
			' Tahoma, 10px, style=Bold,Italic
			s = s.Trim()
			Dim length As Integer = s.Length
			Dim i As Integer = s.IndexOf(","c)
			' With no comma at all, i becomes length, so the whole string is the family name and
			' the size falls back to "10pt" below.
			If i < 0 Then
				i = length
			End If
			Dim k As Integer
			' The second comma is searched for only when at least one character follows the first.
			' Otherwise k is forced to length, which leaves the style empty.
			If i < length - 1 Then
				k = s.IndexOf(","c, i + 1)
			Else
				k = -1
			End If
			If k < 0 Then
				k = length
			End If
			Dim sFontFamilyName As String = s.Substring(0, i)
			' An empty size segment, as in "Tahoma," or "Tahoma,,Bold", yields an empty number,
			' and Convert.ToSingle then throws FormatException.
			Dim sheight As String = (If(i < length, s.Substring(i + 1, k - (i + 1)).Trim(), "10pt"))
			Dim sStyle As String = (If(k < length, s.Substring(k + 1, length - (k + 1)).Trim(), ""))
			Dim len1 As Integer = sheight.Length
			Dim j As Integer = 0
			' Stops at the first letter. If there is none, j ends at len1, so a bare "12" is read
			' whole.
			Do While j < len1
				If Char.IsLetter(sheight.Chars(j)) Then
					Exit Do
				End If
				j += 1
			Loop
			' Everything from the first letter onward is dropped, so "10px" and "10pt" both give
			' 10. This Font constructor always uses points. The number is read with the invariant
			' culture, so "10.5pt" gives 10.5 on every machine.
			Dim fHeight As Single = Convert.ToSingle(sheight.Substring(0, j).Trim(), Globalization.CultureInfo.InvariantCulture)
			Dim fs As FontStyle = 0
			' Only a style segment that begins exactly with "style=" is read. Any other text there
			' is ignored, and the font stays Regular (0).
			If 0 < sStyle.Length AndAlso sStyle.StartsWith("style=") Then
				' Searching from index 5 lands on the "=" of "style=", so the names start at index
				' 6. "Bold,Italic" then splits into two names that are ORed into Bold Or Italic.
				j = sStyle.IndexOf("="c, 5)
				If 0 < j Then
					sStyle = sStyle.Substring(j + 1)
					For Each ss As String In sStyle.Split(","c)
						' Each name must be an exact FontStyle member name, apart from surrounding
						' spaces, which ParseEnum trims.
						fs = fs Or CType(ParseEnum(GetType(FontStyle), ss), FontStyle)
					Next ss
				End If
			End If
			Dim retFont As New Font(sFontFamilyName, fHeight, fs)
			If FontCreatedCallback IsNot Nothing Then
				' The callback gets Nothing as its second argument.
				FontCreatedCallback.Invoke(retFont, Nothing)
			End If
			Return retFont
		End Function ' CreateFont

		Public Shared Function ParseEnum(ByVal t As Type, ByVal s As String) As [Enum]
			' GetField finds only an exact, case-sensitive member name. For any other name
			' fieldInfo is Nothing, and the next line throws NullReferenceException.
			Dim fieldInfo As System.Reflection.FieldInfo = t.GetField(s.Trim())
			' Only a single member name works. A combined value such as "Bold,Italic" has to be
			' split by the caller, as CreateFont does.
			Return CType(fieldInfo.GetValue(Nothing), [Enum])
		End Function ' ParseEnum

		Public Shared Function SplitList(ByVal s As String) As String()
			' Empty entries and spaces are kept: "a, b,,c" gives "a", " b", "" and "c", and an
			' empty string gives one empty element.
			Return s.Split(","c)
		End Function

		Public Shared Function ParseDate(ByVal s As String) As DateTime
			' The invariant culture makes the result the same on every machine; slash forms are
			' read month first.
			Return Convert.ToDateTime(s, Globalization.CultureInfo.InvariantCulture)
		End Function ' ParseDate

		Public Shared Function ParseRectangle(ByVal s As String) As Rectangle
			' The order is x, y, width, height, so "10,20,30,40" gives X 10, Y 20, Width 30,
			' Height 40. Spaces around each part are accepted. Fewer than four parts throws
			' IndexOutOfRangeException, and extra parts are ignored.
			Dim Ss() As String = s.Split(","c)
			Return New Rectangle(Integer.Parse(Ss(0)), Integer.Parse(Ss(1)), Integer.Parse(Ss(2)), Integer.Parse(Ss(3)))
		End Function ' ParseRectangle

		Public Shared Function ParseSize(ByVal s As String) As Size
			Dim Ss() As String = s.Split(","c)
			' Two parts, width then height; "32, 16" gives Width 32, Height 16.
			Return New Size(Integer.Parse(Ss(0)), Integer.Parse(Ss(1)))
		End Function ' ParseSize

		Public Shared Function ParseInt(ByVal s As String) As Integer
			' Uses the current culture, and a Nothing string gives 0 rather than an exception.
			Return Convert.ToInt32(s)
		End Function ' ParseInt

		Public Shared Function ParsePoint(ByVal s As String) As System.Drawing.Point
			Dim Ss() As String = s.Split(","c)
			' Two parts, X then Y, with the same rules as ParseSize.
			Return New Point(Integer.Parse(Ss(0)), Integer.Parse(Ss(1)))
		End Function ' ParsePoint

		Public Shared Function ParseImage(ByVal s As String) As Bitmap
			Dim ret As Bitmap = Nothing
			Try
				' The text is base64 of image file bytes. Bad base64 or undecodable image data is
				' swallowed and Nothing is returned, which SetPropertyValue then assigns to the
				' property. The stream is not closed, since a Bitmap created from a stream needs
				' it for the Bitmap's lifetime.
				Dim ms As New System.IO.MemoryStream(Convert.FromBase64String(s))
				ret = New Bitmap(ms)
			Catch
			End Try
			Return ret
		End Function

		Public Sub SetPropertyValue(ByVal comp As Object, ByVal propertyName As String, ByVal propertyValue As Object)
			' DBNull leaves the property untouched. Nothing does not stop here and goes on into
			' the parsers.
			If propertyValue Is DBNull.Value Then
				Return
			End If
			' An unknown property name gives Nothing, and the call then does nothing at all.
			Dim c As PropertyDescriptor = TypeDescriptor.GetProperties(comp)(propertyName)
			If c IsNot Nothing Then
				' Every typed branch casts propertyValue with DirectCast to String, so a
				' non-string value throws InvalidCastException; only the final branch accepts
				' other value types. The enum test catches any enum type, whatever the declared
				' enum is.
				If c.PropertyType Is GetType(Color) Then
					c.SetValue(comp, ParseColor(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType.IsSubclassOf(GetType([Enum])) Then
					c.SetValue(comp, ParseEnum(c.PropertyType, DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(Font) Then
					c.SetValue(comp, Me.CreateFont(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(DateTime) Then
					c.SetValue(comp, ParseDate(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(String()) Then
					c.SetValue(comp, SplitList(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(Rectangle) Then
					c.SetValue(comp, ParseRectangle(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(Size) Then
					c.SetValue(comp, ParseSize(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(Integer) Then
					c.SetValue(comp, ParseInt(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(Point) Then
					c.SetValue(comp, ParsePoint(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(Image) Then
					' The match is on Image exactly, so a property declared as Bitmap does not
					' take this branch.
					c.SetValue(comp, ParseImage(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(ImageList) Then
					' The string is a list name. GetImageList turns it into the cached ImageList
					' for that name, so properties naming the same list share one object.
					c.SetValue(comp, Me.GetImageList(DirectCast(propertyValue, String)))
				Else
					' All other types go through Convert.ChangeType with the current culture. So
					' "1.5" for a Single depends on the machine's decimal separator, and the value
					' must be IConvertible.
					c.SetValue(comp, Convert.ChangeType(propertyValue, c.PropertyType, System.Globalization.CultureInfo.CurrentCulture))
				End If
			End If
		End Sub ' SetPropertyValue

		Public Sub New(ByVal site As System.ComponentModel.ISite, ByVal fontCreated As ItemHost.FontCreatedHandler)
			my_ImageListCollection = New Hashtable()
			my_ServiceProvider = site
			FontCreatedCallback = fontCreated
		End Sub

		''' <summary>
		''' Without a site, GetImageList never asks for services, and each new name gets a plain
		''' ImageList that is only cached.
		''' </summary>
		Public Sub New(ByVal fontCreated As ItemHost.FontCreatedHandler)
			my_ImageListCollection = New Hashtable()
			FontCreatedCallback = fontCreated
		End Sub

		Public Function GetImageList(ByVal imageListName As String) As ImageList
			' Lookup order is: empty name, then the cache, then the site's image collection
			' editor, then a new list. Whatever gets cached is returned on every later call with
			' that name.
			If imageListName Is Nothing OrElse imageListName = "" Then
				Return Nothing
			End If
			' Hashtable keys compare as ordinal strings, so "Icons" and "icons" are separate
			' lists.
			If my_ImageListCollection.Contains(imageListName) Then
				Return CType(my_ImageListCollection(imageListName), ImageList)
			End If
			If my_ServiceProvider IsNot Nothing Then
				' try use ImageCollectionEditor.GetImages(string)
				Dim imageCollectionEditorType As Type = Type.GetType("System.Windows.Forms.Design.ImageCollectionEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
				' The editor is requested from the site by its type, which is loaded by
				' assembly-qualified name, and its GetImages(String) is then invoked through
				' reflection.
				Dim editor As Object = my_ServiceProvider.GetService(imageCollectionEditorType)
				If editor IsNot Nothing Then
					Dim mi As System.Reflection.MethodInfo = imageCollectionEditorType.GetMethod("GetImages", New Type() {GetType(String)})
					Dim obj As Object = mi.Invoke(editor, New Object() {imageListName})
					' An ImageList result is cached and returned. A non-Nothing result of another
					' type returns Nothing without caching, so the lookup runs again next time. A
					' Nothing result falls through to creating a new list.
					If obj IsNot Nothing Then
						If TypeOf obj Is ImageList Then
							my_ImageListCollection.Add(imageListName, CType(obj, ImageList))
							Return TryCast(obj, ImageList)
						Else
							Return Nothing
						End If
					End If
				End If
			End If
			' create the image list
			Dim ilist As New ImageList()
			' The list is cached before any container registration, so later calls get this same
			' list even when there is no container.
			my_ImageListCollection.Add(imageListName, ilist)
			' add it to the site if the site is available
			' so that it will be released at design time
			If my_ServiceProvider IsNot Nothing Then
				Dim cont As IContainer = CType(my_ServiceProvider.GetService(GetType(IContainer)), IContainer)
				If cont IsNot Nothing Then
					cont.Add(ilist, imageListName)
				End If
			End If
			Return ilist
		End Function 'GetImageList
	End Class 'DesignPropertyLoader

	''' <summary>
	''' Sets the property of a component from the corresponding string value.
	''' </summary>
	Friend Class FallbackPropertyLoader

		''' <summary>
		''' Same roles as in DesignPropertyLoader. This class parses every format the same way, so a
		''' change to one format needs the same change in both classes to keep them in agreement.
		''' </summary>
		Private my_ServiceProvider As System.ComponentModel.ISite
		Private my_ImageListCollection As Hashtable

		''' <summary>
		''' Settable after construction. When it is not Nothing, every Font built by CreateFont is
		''' passed to it.
		''' </summary>
		Public FontCreatedCallback As ItemHost.FontCreatedHandler

		''' <summary>
		''' Convert string("Red", "Coral" or "ffd0a530" for transparent coral) to Color.
		''' </summary>
		Public Shared Function ParseColor(ByVal s As String) As Color
			Dim pi As System.Reflection.PropertyInfo
			' Static Color names win over SystemColors names. Matching is case-sensitive.
			pi = GetType(System.Drawing.Color).GetProperty(s)
			If pi Is Nothing Then
				' try system colors
				pi = GetType(System.Drawing.SystemColors).GetProperty(s)
			End If
			If pi IsNot Nothing Then
				Return CType(pi.GetValue(Nothing, Nothing), Color)
			End If
			' Eight hex digits carry alpha in the top byte; with six digits, alpha is 0.
			Return Color.FromArgb(Integer.Parse(s, Globalization.NumberStyles.HexNumber))
		End Function ' ParseColor

		''' <summary>
		''' Same splitting as DesignPropertyLoader.CreateFont, but here j holds the second comma and
		''' k is the letter scan index, later reused for the "=" position. Keep that swap in mind
		''' when porting a change between the classes.
		''' </summary>
		Public Function CreateFont(ByVal s As String) As Font
			' FontFamilyName , Height with units, FontStyle in Enum separated with ,
			' Tahoma, 10px, style=Bold,Italic
			s = s.Trim()
			Dim length As Integer = s.Length
			Dim i As Integer = s.IndexOf(","c)
			If i < 0 Then
				i = length
			End If
			Dim j As Integer
			If i < length - 1 Then
				j = s.IndexOf(","c, i + 1)
			Else
				j = -1
			End If
			If j < 0 Then
				j = length
			End If
			Dim sFontFamilyName As String = s.Substring(0, i)
			' If there is no comma, the size defaults to "10pt". An empty size segment such as
			' "Tahoma," gives an empty string that Convert.ToSingle rejects.
			Dim sheight As String = (If(i < length, s.Substring(i + 1, j - (i + 1)).Trim(), "10pt"))
			Dim sStyle As String = (If(j < length, s.Substring(j + 1, length - (j + 1)).Trim(), ""))
			Dim len1 As Integer = sheight.Length
			Dim k As Integer = 0
			Do While k < len1
				If Char.IsLetter(sheight.Chars(k)) Then
					Exit Do
				End If
				k += 1
			Loop
			' The unit suffix is dropped, and the number is read with the invariant culture as a
			' size in points.
			Dim fHeight As Single = Convert.ToSingle(sheight.Substring(0, k).Trim(), Globalization.CultureInfo.InvariantCulture)
			Dim fs As FontStyle = 0
			If 0 < sStyle.Length AndAlso sStyle.StartsWith("style=") Then
				' Index 5 is the "=" of "style=", so the names start at index 6 and are ORed
				' together.
				k = sStyle.IndexOf("="c, 5)
				If 0 < k Then
					sStyle = sStyle.Substring(k + 1)
					For Each ss As String In sStyle.Split(","c)
						fs = fs Or CType(ParseEnum(GetType(FontStyle), ss), FontStyle)
					Next ss
				End If
			End If
			Dim retFont As New Font(sFontFamilyName, fHeight, fs)
			If FontCreatedCallback IsNot Nothing Then
				FontCreatedCallback.Invoke(retFont, Nothing)
			End If
			Return retFont
		End Function ' CreateFont

		Public Shared Function ParseEnum(ByVal t As Type, ByVal s As String) As [Enum]
			Dim fieldInfo As System.Reflection.FieldInfo = t.GetField(s.Trim())
			' An unknown or wrongly cased name leaves fieldInfo Nothing, and this line then throws
			' NullReferenceException.
			Return CType(fieldInfo.GetValue(Nothing), [Enum])
		End Function ' ParseEnum

		Public Shared Function SplitList(ByVal s As String) As String()
			' Parts keep their spaces and empty entries.
			Return s.Split(","c)
		End Function

		Public Shared Function ParseDate(ByVal s As String) As DateTime
			Return Convert.ToDateTime(s, Globalization.CultureInfo.InvariantCulture)
		End Function ' ParseDate

		Public Shared Function ParseRectangle(ByVal s As String) As Rectangle
			Dim Ss() As String = s.Split(","c)
			' Four parts x, y, width, height are required; a missing part throws
			' IndexOutOfRangeException.
			Return New Rectangle(Integer.Parse(Ss(0)), Integer.Parse(Ss(1)), Integer.Parse(Ss(2)), Integer.Parse(Ss(3)))
		End Function ' ParseRectangle

		Public Shared Function ParseSize(ByVal s As String) As Size
			Dim Ss() As String = s.Split(","c)
			Return New Size(Integer.Parse(Ss(0)), Integer.Parse(Ss(1)))
		End Function ' ParseSize

		Public Shared Function ParseInt(ByVal s As String) As Integer
			Return Convert.ToInt32(s)
		End Function ' ParseInt

		Public Shared Function ParsePoint(ByVal s As String) As System.Drawing.Point
			Dim Ss() As String = s.Split(","c)
			Return New Point(Integer.Parse(Ss(0)), Integer.Parse(Ss(1)))
		End Function ' ParsePoint

		Public Shared Function ParseImage(ByVal s As String) As Bitmap
			Dim ret As Bitmap = Nothing
			Try
				Dim ms As New System.IO.MemoryStream(Convert.FromBase64String(s))
				' Any failure yields Nothing, and the property is then set to Nothing.
				ret = New Bitmap(ms)
			Catch
			End Try
			Return ret
		End Function

		''' <summary>
		''' Set the property to the specific component.
		''' </summary>
		Public Sub SetPropertyValue(ByVal comp As Object, ByVal propertyName As String, ByVal propertyValue As Object)
			' DBNull means the property is left unchanged.
			If propertyValue Is DBNull.Value Then
				Return
			End If
			' A name with no matching descriptor is ignored without error.
			Dim c As PropertyDescriptor = TypeDescriptor.GetProperties(comp)(propertyName)
			If c IsNot Nothing Then
				If c.PropertyType Is GetType(Color) Then
					c.SetValue(comp, ParseColor(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType.IsSubclassOf(GetType([Enum])) Then
					c.SetValue(comp, ParseEnum(c.PropertyType, DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(Font) Then
					c.SetValue(comp, Me.CreateFont(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(DateTime) Then
					c.SetValue(comp, ParseDate(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(String()) Then
					c.SetValue(comp, SplitList(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(Rectangle) Then
					c.SetValue(comp, ParseRectangle(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(Size) Then
					c.SetValue(comp, ParseSize(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(Integer) Then
					c.SetValue(comp, ParseInt(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(Point) Then
					c.SetValue(comp, ParsePoint(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(Image) Then
					c.SetValue(comp, ParseImage(DirectCast(propertyValue, String)))
				ElseIf c.PropertyType Is GetType(ImageList) Then
					c.SetValue(comp, Me.GetImageList(DirectCast(propertyValue, String)))
				Else
					' Conversion here uses the current culture, unlike ParseDate, which uses the
					' invariant one.
					c.SetValue(comp, Convert.ChangeType(propertyValue, c.PropertyType, System.Globalization.CultureInfo.CurrentCulture))
				End If
			End If
		End Sub ' SetPropertyValue

		Public Sub New(ByVal site As System.ComponentModel.ISite, ByVal fontCreated As ItemHost.FontCreatedHandler)
			my_ImageListCollection = New Hashtable()
			my_ServiceProvider = site
			FontCreatedCallback = fontCreated
		End Sub

		''' <summary>
		''' No site means no editor lookup and no container registration in GetImageList.
		''' </summary>
		Public Sub New(ByVal fontCreated As ItemHost.FontCreatedHandler)
			my_ImageListCollection = New Hashtable()
			FontCreatedCallback = fontCreated
		End Sub

		Public Function GetImageList(ByVal imageListName As String) As ImageList
			If imageListName Is Nothing OrElse imageListName = "" Then
				Return Nothing
			End If
			' Returning the cached instance keeps one ImageList per name for this loader.
			If my_ImageListCollection.Contains(imageListName) Then
				Return CType(my_ImageListCollection(imageListName), ImageList)
			End If
			If my_ServiceProvider IsNot Nothing Then
				' try use ImageCollectionEditor.GetImages(string)
				Dim imageCollectionEditorType As Type = Type.GetType("System.Windows.Forms.Design.ImageCollectionEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
				Dim editor As Object = my_ServiceProvider.GetService(imageCollectionEditorType)
				If editor IsNot Nothing Then
					Dim mi As System.Reflection.MethodInfo = imageCollectionEditorType.GetMethod("GetImages", New Type() {GetType(String)})
					Dim obj As Object = mi.Invoke(editor, New Object() {imageListName})
					If obj IsNot Nothing Then
						If TypeOf obj Is ImageList Then
							' Only ImageList results are cached; other non-Nothing results return
							' Nothing every time.
							my_ImageListCollection.Add(imageListName, CType(obj, ImageList))
							Return TryCast(obj, ImageList)
						Else
							Return Nothing
						End If
					End If
				End If
			End If
			' create the image list
			Dim ilist As New ImageList()
			' The new list is cached before it is registered with the site's container.
			my_ImageListCollection.Add(imageListName, ilist)
			' add it to the site if the site is available
			' so that it will be released at design time
			If my_ServiceProvider IsNot Nothing Then
				Dim cont As IContainer = CType(my_ServiceProvider.GetService(GetType(IContainer)), IContainer)
				If cont IsNot Nothing Then
					cont.Add(ilist, imageListName)
				End If
			End If
			Return ilist
		End Function 'GetImageList
	End Class 'FallbackPropertyLoader

	''' <summary>
	''' Draw Bitmap with alpha
	''' </summary>
	Friend Module NativeDrawing
		''' <summary>
		''' The raster operation CopyPixels passes to BitBlt, which copies source pixels straight to
		''' the destination.
		''' </summary>
		Private Const SRCCOPY As Integer = &HCC0020

		''' <summary>
		''' BlendOp value for source-over blending. Every BlendFunction built here pairs it with
		''' flags 0 and AlphaFormat 0.
		''' </summary>
		Private Const AC_SRC_OVER As Byte = 0
		Private Const AC_SRC_ALPHA As Byte = 1

		''' <summary>
		''' Bound to coredll.dll and reached only through AlphaBlendOnCe, which calls it only on
		''' Windows CE.
		''' </summary>
		<System.Runtime.InteropServices.DllImport("coredll.dll", EntryPoint:="AlphaBlend")> _
		Private Function AlphaBlend(ByVal hdcDest As IntPtr, ByVal xoriginDest As Integer, ByVal yoriginDest As Integer, ByVal wDest As Integer, ByVal hDest As Integer, ByVal hdcSrc As IntPtr, ByVal xoriginSrc As Integer, ByVal yoriginSrc As Integer, ByVal wSrc As Integer, ByVal hSrc As Integer, ByVal blendFunction As BlendFunction) As Integer
		End Function

		''' <summary>
		''' Also bound to coredll.dll; within this module its only caller is CopyPixels.
		''' </summary>
		<System.Runtime.InteropServices.DllImport("coredll.dll", EntryPoint:="BitBlt")> _
		Public Function BitBlt(ByVal hDestDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As UInt32) As Integer
		End Function

		''' <summary>
		''' Used by BlendBitmapViaGdi on desktop Windows. Its Boolean result is not checked there.
		''' </summary>
		<System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="GdiAlphaBlend")> _
		Public Function GdiAlphaBlend(ByVal hdcDest As IntPtr, _
			ByVal xoriginDest As Integer, _
			ByVal yoriginDest As Integer, _
			ByVal wDest As Integer, _
			ByVal hDest As Integer, _
			ByVal hdcSrc As IntPtr, _
			ByVal xoriginSrc As Integer, _
			ByVal yoriginSrc As Integer, _
			ByVal wSrc As Integer, _
			ByVal hSrc As Integer, _
			ByVal blendFunction As BlendFunction) As Boolean
		End Function

		<System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="CreateCompatibleDC", SetLastError:=True)> _
		Private Function CreateCompatibleDC(ByVal hDC As IntPtr) As IntPtr
		End Function

		<System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="DeleteDC", SetLastError:=True)> _
		Private Function DeleteDC(ByVal hDc As IntPtr) As Boolean
		End Function

		<System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="SelectObject", SetLastError:=True)> _
		Private Function SelectObject(ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
		End Function

		<System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="DeleteObject", SetLastError:=True)> _
		Private Function DeleteObject(ByVal hObject As IntPtr) As Boolean
		End Function

		''' <summary>
		''' Invokes coredll.AlphaBlend
		''' </summary>
		Public Sub AlphaBlendOnCe(ByVal hdcDest As IntPtr, ByVal xoriginDest As Integer, ByVal yoriginDest As Integer, ByVal wDest As Integer, ByVal hDest As Integer, ByVal hdcSrc As IntPtr, ByVal xoriginSrc As Integer, ByVal yoriginSrc As Integer, ByVal wSrc As Integer, ByVal hSrc As Integer, ByVal blendFunction As BlendFunction)
			' On any other platform the call returns without drawing and without raising an error.
			If Environment.OSVersion.Platform = PlatformID.WinCE Then
				' only winCE support
				AlphaBlend(hdcDest, xoriginDest, yoriginDest, wDest, hDest, hdcSrc, xoriginSrc, yoriginSrc, wSrc, hSrc, blendFunction)
			End If
		End Sub

		''' <summary>
		''' Used on desktop Windows
		''' </summary>
		Public Sub BlendBitmapViaGdi(ByVal g As Graphics, ByVal bmp As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal transparency As Byte)
			' The Graphics cannot be drawn on between GetHdc and ReleaseHdc, so ReleaseHdc comes
			' last, after all native work.
			Dim hdcDest As IntPtr = g.GetHdc()
			Dim CompatiblehDC As IntPtr = CreateCompatibleDC(hdcDest)
			' GetHbitmap makes a new GDI bitmap from bmp. SelectObject returns the bitmap the new
			' memory DC held before, which is kept so it can be put back.
			Dim CompatiblebmHandle As IntPtr = SelectObject(CompatiblehDC, bmp.GetHbitmap())

			' SourceConstantAlpha is transparency and AlphaFormat is 0, so the whole bitmap blends
			' at one level: 255 draws it opaque, 128 about half, and 0 leaves the destination
			' unchanged.
			Dim blndfunc As New BlendFunction(AC_SRC_OVER, 0, transparency, 0)

			' Source and destination use the bitmap's own size, so nothing is stretched; the
			' bitmap's top-left corner lands at (x, y).
			GdiAlphaBlend(hdcDest, _
				x, _
				y, _
				bmp.Width, _
				bmp.Height, _
				CompatiblehDC, _
				0, _
				0, _
				bmp.Width, _
				bmp.Height, _
				blndfunc)

			' Putting the original bitmap back returns the GetHbitmap copy, which is then deleted.
			' A bitmap still selected into a DC cannot be deleted, and without DeleteObject each
			' call would keep its GDI bitmap.
			Dim temp As IntPtr = SelectObject(CompatiblehDC, CompatiblebmHandle)
			DeleteObject(temp)
			DeleteDC(CompatiblehDC)
			g.ReleaseHdc(hdcDest)
		End Sub 'BlendBitmapViaGdi

		''' <summary>
		''' Invokes coredll.AlphaBlend on Windows CE, gdi32.GdiAlphaBlend elsewhere.
		''' </summary>
		Public Sub AlphaBlendBitmap(ByVal g As Graphics, ByVal bmp As Bitmap, ByVal transparency As Byte, ByVal x As Integer, ByVal y As Integer)
			' The argument order here is (transparency, x, y), while BlendBitmapViaGdi takes (x,
			' y, transparency).
			If Environment.OSVersion.Platform = PlatformID.WinCE Then
				' On Windows CE the source DC comes from a Graphics on the bitmap itself rather
				' than a memory DC. Both HDCs are released before Using disposes bitComp.
				Using bitComp As Graphics = Graphics.FromImage(bmp)
					Dim hdcDest As IntPtr = g.GetHdc()
					Dim hdcSrc As IntPtr = bitComp.GetHdc()
					Dim blndfunc As New BlendFunction(AC_SRC_OVER, 0, transparency, 0)
					AlphaBlendOnCe(hdcDest, _
						x, _
						y, _
						bmp.Width, _
						bmp.Height, _
						hdcSrc, _
						0, _
						0, _
						bmp.Width, _
						bmp.Height, _
						blndfunc)
					g.ReleaseHdc(hdcDest)
					bitComp.ReleaseHdc(hdcSrc)
				End Using
			Else 'desktop Windows
				' Desktop path: the bitmap is copied into a memory DC and blended with gdi32.
				BlendBitmapViaGdi(g, bmp, x, y, transparency)
			End If
		End Sub

		''' <summary>
		''' measure the size of the string with the specific font.
		''' </summary>
		Public Function MeasureText(ByVal ownerForm As Form, ByVal text As String, ByVal textFont As Font) As System.Drawing.Size
			' CreateGraphics needs the form's window handle. Using disposes the Graphics whether
			' measuring succeeds or not.
			Using g As Graphics = ownerForm.CreateGraphics()
				Try
					' MeasureString runs twice, once per dimension. Fix truncates, so 52.8 by 13.9
					' becomes 52 by 13.
					Return New Size(CInt(Fix(g.MeasureString(text, textFont).Width)), CInt(Fix(g.MeasureString(text, textFont).Height)))
				Catch
					' Any exception while measuring yields a fixed 20 by 20 size instead of
					' propagating.
					Return New Size(20, 20)
				End Try
			End Using
		End Function

		''' <summary>
		''' resizes the image to the specified size
		''' </summary>
		Public Function ResizeBitmap(ByVal sourceImage As Bitmap, ByVal targetSize As Size) As Bitmap
			' When the sizes already match, the same object is returned, so disposing the result
			' also disposes the source.
			If sourceImage.Width = targetSize.Width AndAlso sourceImage.Height = targetSize.Height Then
				Return sourceImage
			End If
			' Otherwise the whole source is scaled into a new bitmap without keeping the aspect
			' ratio: 100 by 50 to 32 by 32 scales width by 0.32 and height by 0.64.
			Dim res As New Bitmap(targetSize.Width, targetSize.Height)

			Dim g As Graphics = Graphics.FromImage(res)
			g.DrawImage(sourceImage, New Rectangle(0, 0, targetSize.Width, targetSize.Height), New Rectangle(0, 0, sourceImage.Width, sourceImage.Height), GraphicsUnit.Pixel)
			g.Dispose()
			Return res
		End Function

		Public Function CopyPixels(ByVal hDestDC As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr) As Integer
			' Copies a width by height block from the source DC's top-left corner to the
			' destination's top-left corner; BitBlt returns nonzero on success.
			Return BitBlt(hDestDC, 0, 0, nWidth, nHeight, hSrcDC, 0, 0, SRCCOPY)
		End Function 'CopyPixels

		''' <summary>
		''' The field order and byte sizes match the native BLENDFUNCTION layout, which is passed by
		''' value as four bytes; reordering these fields changes what the native call reads.
		''' </summary>
		Public Structure BlendFunction
			Private BlendOp As Byte
			Private BlendFlags As Byte
			Private SourceConstantAlpha As Byte
			Private AlphaFormat As Byte

			Public Sub New(ByVal op As Byte, ByVal flags As Byte, ByVal alpha As Byte, ByVal format As Byte)
				BlendOp = op
				BlendFlags = flags
				SourceConstantAlpha = alpha
				AlphaFormat = format
			End Sub
		End Structure
	End Module 'NativeDrawing

	''' <summary>
	''' Draws bitmaps with alpha through gdi32
	''' </summary>
	Friend Class NativeAlphaBlender
		''' <summary>
		''' Only AC_SRC_OVER is used. Flags and alpha format are passed as 0, so only the constant
		''' alpha from transparency applies.
		''' </summary>
		Private Const AC_SRC_OVER As Byte = 0
		Private Const AC_SRC_ALPHA As Byte = 0

		''' <summary>
		''' The same gdi32 blend as in NativeDrawing, declared again as Shared members of this class
		''' with its own blend structure.
		''' </summary>
		<System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="GdiAlphaBlend")> _
		Public Shared Function GdiAlphaBlend(ByVal hdcDest As IntPtr, _
			ByVal xoriginDest As Integer, _
			ByVal yoriginDest As Integer, _
			ByVal wDest As Integer, _
			ByVal hDest As Integer, _
			ByVal hdcSrc As IntPtr, _
			ByVal xoriginSrc As Integer, _
			ByVal yoriginSrc As Integer, _
			ByVal wSrc As Integer, _
			ByVal hSrc As Integer, _
			ByVal blendFunction As AlphaBlendFunction) As Boolean
		End Function

		<System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="CreateCompatibleDC", SetLastError:=True)> _
		Private Shared Function CreateCompatibleDC(ByVal hDC As IntPtr) As IntPtr
		End Function

		<System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="DeleteDC", SetLastError:=True)> _
		Private Shared Function DeleteDC(ByVal hDc As IntPtr) As Boolean
		End Function

		<System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="SelectObject", SetLastError:=True)> _
		Private Shared Function SelectObject(ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
		End Function

		<System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="DeleteObject", SetLastError:=True)> _
		Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
		End Function

		''' <summary>
		''' The steps are the same as in BlendBitmapViaGdi: take the HDC, select a GetHbitmap copy
		''' into a memory DC, blend, then restore, delete and release in that order.
		''' </summary>
		Public Shared Sub AlphaBlendGdi(ByVal g As Graphics, ByVal bmp As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal transparency As Byte)
			Dim hdcDest As IntPtr = g.GetHdc()
			Dim CompatiblehDC As IntPtr = CreateCompatibleDC(hdcDest)
			' The returned handle is the memory DC's original bitmap, kept so it can be selected
			' back before cleanup.
			Dim CompatiblebmHandle As IntPtr = SelectObject(CompatiblehDC, bmp.GetHbitmap())

			' A transparency of 255 draws the bitmap opaque, and 0 leaves the destination
			' unchanged.
			Dim blndfunc As New AlphaBlendFunction(AC_SRC_OVER, 0, transparency, 0)

			GdiAlphaBlend(hdcDest, _
				x, _
				y, _
				bmp.Width, _
				bmp.Height, _
				CompatiblehDC, _
				0, _
				0, _
				bmp.Width, _
				bmp.Height, _
				blndfunc)

			' Reselecting the original bitmap returns the GetHbitmap copy so that it can be
			' deleted.
			Dim temp As IntPtr = SelectObject(CompatiblehDC, CompatiblebmHandle)
			DeleteObject(temp)
			DeleteDC(CompatiblehDC)
			' Released last, after the memory DC is gone, so the Graphics can be drawn on again.
			g.ReleaseHdc(hdcDest)
		End Sub

		''' <summary>
		''' Same four-byte BLENDFUNCTION layout as NativeDrawing.BlendFunction; the field order must
		''' stay as it is.
		''' </summary>
		Public Structure AlphaBlendFunction
			Private BlendOp As Byte
			Private BlendFlags As Byte
			Private SourceConstantAlpha As Byte
			Private AlphaFormat As Byte

			Public Sub New(ByVal op As Byte, ByVal flags As Byte, ByVal alpha As Byte, ByVal format As Byte)
				BlendOp = op
				BlendFlags = flags
				SourceConstantAlpha = alpha
				AlphaFormat = format
			End Sub
		End Structure
	End Class 'NativeAlphaBlender
End Namespace
