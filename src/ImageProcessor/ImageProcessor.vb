Namespace ImageProcessor
Public Class ImageProcessor
	Public Shared Function GetBitmapImage(path As String) As Image
		' Reads the whole file into memory, so the file is closed once this returns.
		' Image.FromStream needs its stream for the image's lifetime, and the MemoryStream here is
		' never disposed.
		Using fs = New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
			' fs.Length is a Long; a file over Integer.MaxValue bytes overflows this conversion.
			Dim len As Integer = fs.Length
			Dim mblob = New Byte(len - 1) {}
			fs.Read(mblob, 0, len)
			fs.Close()
			Return Image.FromStream(New IO.MemoryStream(mblob))
		End Using
	End Function

	Public Shared Function ImagePathToBytes(path As String) As Byte()
		Using fs = New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
			Dim len As Integer = fs.Length
			Dim mblob = New Byte(len - 1) {}
			fs.Read(mblob, 0, len)
			fs.Close()
			Return mblob
		End Using
	End Function

	''' <summary>
	''' Encodes as JPEG. Nothing gives an empty array rather than an exception.
	''' </summary>
	Public Shared Function ImageToBytes(img As Image) As Byte()
		Dim ms = New IO.MemoryStream
		If img Is Nothing Then
			Return New Byte() {}
		End If
		img.Save(ms, Imaging.ImageFormat.Jpeg)
		Return ms.ToArray
	End Function

	Public Shared Function ImageToBytes(img As Image, format As Imaging.ImageFormat) As Byte()
		Dim ms = New IO.MemoryStream
		If img Is Nothing Then
			Return New Byte() {}
		End If
		img.Save(ms, format)
		Return ms.ToArray
	End Function

	''' <summary>
	''' Undecodable data is logged to the console and gives Nothing. A Nothing array throws in the
	''' MemoryStream constructor, outside the Try.
	''' </summary>
	Public Shared Function BytesToImage(bytes As Byte()) As Image
		Dim ms = New IO.MemoryStream(bytes)
		Dim img As Image = Nothing
		Try
			img = Image.FromStream(ms)
		Catch ex As Exception
			Console.WriteLine($"BytesToImage Error:{ex.Message}")
		End Try
		Return img
	End Function

	''' <summary>
	''' Encodes as PNG, then Base64; StringToImage reverses this.
	''' </summary>
	Public Shared Function ImageToString(img As Image) As String
		If img Is Nothing Then
			Return String.Empty
		End If
		Using ms As New IO.MemoryStream
			img.Save(ms, Imaging.ImageFormat.Png)
			Dim bytes = ms.ToArray
			Return Convert.ToBase64String(bytes)
		End Using
	End Function

	Public Shared Function ImageToString(img As Image, format As Imaging.ImageFormat) As String
		If img Is Nothing Then
			Return String.Empty
		End If
		Using ms As New IO.MemoryStream
			img.Save(ms, format)
			Dim bytes = ms.ToArray
			Return Convert.ToBase64String(bytes)
		End Using
	End Function

	Public Shared Function StringToImage(imgString As String) As Image
		If String.IsNullOrEmpty(imgString) Then
			Return Nothing
		End If
		' Non-Base64 text throws FormatException. True asks GDI+ to apply embedded color
		' management.
		Return Image.FromStream(New IO.MemoryStream(Convert.FromBase64String(imgString)), True)
	End Function

	Public Shared Function CompressImageWithSize(bitmap As Image, Optional maxWidth As Integer = 120,
	                                         Optional maxHeight As Integer = 90) As Bitmap
		If bitmap Is Nothing Then
			Return Nothing
		End If
		' Each side is clamped on its own, so the aspect ratio can change: with the defaults,
		' 400x300 gives 120x90 and 100x300 gives 100x90. Images are never enlarged.
		Dim width As Integer = IIf(bitmap.Width < maxWidth, bitmap.Width, maxWidth)
		Dim height As Integer = IIf(bitmap.Height < maxHeight, bitmap.Height, maxHeight)

		Dim newBitmap As New Bitmap(width, height)
		Using graphic As Graphics = Graphics.FromImage(newBitmap)
			graphic.InterpolationMode = Drawing2D.InterpolationMode.Default
			graphic.DrawImage(bitmap, New Rectangle(0, 0, width, height), New Rectangle(0, 0, bitmap.Width, bitmap.Height), GraphicsUnit.Pixel)
		End Using
		Return newBitmap
	End Function

	Public Shared Function CompressImageWithWidth(bitmap As Bitmap, Optional maxWidth As Integer = 600) As Bitmap
		If bitmap Is Nothing Then
			Return Nothing
		ElseIf bitmap.Width = maxWidth Then
			Return bitmap
		End If
		Dim width As Integer = IIf(bitmap.Width < maxWidth, bitmap.Width, maxWidth)
		' VB '/' divides as Double and the assignment rounds, so 1200x800 with maxWidth 600 gives
		' 600x400. A narrower image is copied at its own size.
		Dim height As Integer = bitmap.Height * (width / bitmap.Width)

		Dim newBitmap As New Bitmap(width, height)
		Using graphic As Graphics = Graphics.FromImage(newBitmap)
			graphic.InterpolationMode = Drawing2D.InterpolationMode.Default
			graphic.DrawImage(bitmap, New Rectangle(0, 0, width, height), New Rectangle(0, 0, bitmap.Width, bitmap.Height), GraphicsUnit.Pixel)
		End Using
		Return newBitmap
	End Function

	Public Shared Function CompressImageWithHeight(bitmap As Bitmap, Optional maxHeight As Integer = 450) As Bitmap
		If bitmap Is Nothing Then
			Return Nothing
		ElseIf bitmap.Height < maxHeight Then
			Return bitmap
		End If
		Dim height As Integer = IIf(bitmap.Height < maxHeight, bitmap.Height, maxHeight)
		Dim width As Integer = bitmap.Width * (height / bitmap.Height)

		Dim newBitmap As New Bitmap(width, height)
		Using graphic As Graphics = Graphics.FromImage(newBitmap)
			graphic.InterpolationMode = Drawing2D.InterpolationMode.Default
			graphic.DrawImage(bitmap, New Rectangle(0, 0, width, height), New Rectangle(0, 0, bitmap.Width, bitmap.Height), GraphicsUnit.Pixel)
		End Using
		Return newBitmap
	End Function

	''' <summary>
	''' Re-encodes through the given codec with the Quality parameter, then decodes the result. The
	''' new Bitmap reads from the MemoryStream, which stays undisposed.
	''' </summary>
	Public Shared Function CompressImageWithQuality(bitmap As Bitmap, encoding As Imaging.ImageCodecInfo, Optional quality As Integer = 20) As Bitmap
		If bitmap Is Nothing Then
			Return Nothing
		End If
		Dim param As New Imaging.EncoderParameters(1)
		param.Param(0) = New Imaging.EncoderParameter(Imaging.Encoder.Quality, CLng(quality))
		Dim stream As New IO.MemoryStream()
		bitmap.Save(stream, encoding, param)
		Return New Bitmap(stream)
	End Function

	Public Shared Function GetImageEncoders() As Dictionary(Of String, Imaging.ImageCodecInfo)
		Dim encoders As New Dictionary(Of String, Imaging.ImageCodecInfo)()
		Dim infos As List(Of Imaging.ImageCodecInfo) = Imaging.ImageCodecInfo.GetImageEncoders.ToList

		For Each info In infos
			' Keyed by MIME type, e.g. "image/jpeg" for CompressImageWithQuality. Dictionary.Add
			' throws if two encoders share a MIME type.
			encoders.Add(info.MimeType, info)
		Next
		Return encoders
	End Function

	''' <summary>
	''' Captures only the primary screen, starting at (0,0), its top-left corner. The caller owns
	''' and disposes the returned Bitmap.
	''' </summary>
	Public Shared Function CaptureScreen() As Image
		Dim leftTop As New Point(0, 0)
		Dim rightBottom As New Size(Windows.Forms.Screen.PrimaryScreen.Bounds.Width, Windows.Forms.Screen.PrimaryScreen.Bounds.Height)
		Dim img As Image = New Bitmap(rightBottom.Width, rightBottom.Height)
		Using g As Graphics = Graphics.FromImage(img)
			g.CopyFromScreen(leftTop, leftTop, rightBottom)
		End Using
		Return img
	End Function

	Public Shared Sub SaveScreenCapture(path As String)
		Dim leftTop As New Point(0, 0)
		Dim rightBottom As New Size(Windows.Forms.Screen.PrimaryScreen.Bounds.Width, Windows.Forms.Screen.PrimaryScreen.Bounds.Height)
		Dim img As Image = New Bitmap(rightBottom.Width, rightBottom.Height)
		Using g As Graphics = Graphics.FromImage(img)
			g.CopyFromScreen(leftTop, leftTop, rightBottom)
			' Saves as JPEG whatever the path's extension.
			img.Save(path, Imaging.ImageFormat.Jpeg)
		End Using
		img.Dispose()
	End Sub
End Class
End Namespace
