' Provides the application's brand imagery from embedded resources. It decodes the mark and
' wordmark PNGs once, lazily, and renders them into new bitmaps of any requested size. It loads
' the window icon with a system fallback and applies these to windows, with extra surfaces on the
' main form. It can also check that the legacy logo bitmaps keep their expected pixel size and 96
' DPI.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' Coordinates the reconciled PelbeTor identity for untouched surfaces without altering report layout.
''' </summary>
Public Module LegacyBranding
	''' <summary>
	''' Lazy defers decoding until first use, and the cached image is then shared by every later
	''' call.
	''' </summary>
	Private ReadOnly MarkImage As New Lazy(Of Image)(Function() LoadImage("PELBETOR.Branding.Helix.png"))
	Private ReadOnly WordmarkImage As New Lazy(Of Image)(Function() LoadImage("PELBETOR.Branding.Wordmark.png"))

	#Region "Brand assets"
	Private Function LoadImage(resourceName As String) As Image
		Using stream = GetType(Form1).Assembly.GetManifestResourceStream(resourceName)
			If stream Is Nothing Then Throw New FileNotFoundException("No se encuentra el recurso de identidad de PelbeTor.")
			' Copying into a new Bitmap lets the stream be disposed, since an image from
			' Image.FromStream needs its stream kept open.
			Using source = Image.FromStream(stream)
				Return New Bitmap(source)
			End Using
		End Using
	End Function

	Public Function CreateWordmark(width As Integer, height As Integer) As Image
		Return FitImage(WordmarkImage.Value, width, height)
	End Function

	Public Function CreateMark(width As Integer, height As Integer) As Image
		Return FitImage(MarkImage.Value, width, height)
	End Function

	Private Function FitImage(source As Image, width As Integer, height As Integer) As Image
		If width < 1 OrElse height < 1 Then Throw New ArgumentOutOfRangeException("width")
		Dim result As New Bitmap(width, height)
		Using canvas = Graphics.FromImage(result)
			canvas.Clear(Color.Transparent)
			canvas.InterpolationMode = InterpolationMode.HighQualityBicubic
			canvas.PixelOffsetMode = PixelOffsetMode.HighQuality
			' The smaller ratio keeps the aspect ratio and centers the image. Example: a 400×100
			' source into 1000×240 gives factor 2.4, a 960×240 draw at x 20, y 0.
			Dim factor = Math.Min(width / CDbl(source.Width), height / CDbl(source.Height))
			Dim target As New RectangleF(CSng((width - source.Width * factor) / 2), CSng((height - source.Height * factor) / 2), CSng(source.Width * factor), CSng(source.Height * factor))
			canvas.DrawImage(source, target)
		End Using
		Return result
	End Function

	Public Function AppIcon() As Icon
		Using stream = GetType(Form1).Assembly.GetManifestResourceStream("PELBETOR.Branding.Icon.ico")
			If stream Is Nothing Then Return CType(SystemIcons.Application.Clone(), Icon)
			' Asks for the 48×48 entry. The clone outlives the disposed source and stream, and the
			' caller owns it.
			Using source As New Icon(stream, New Size(48, 48))
				Return CType(source.Clone(), Icon)
			End Using
		End Using
	End Function
	#End Region

	Public Function RunResourceChecks() As Object
		Dim images = {My.Resources.LogotipoPelbeTor, My.Resources.LogotipoPelbeTor1, My.Resources.LogotipoPelbeTorPequeño}
		Dim expectedSizes = {New Size(636, 277), New Size(645, 277), New Size(130, 57)}
		For index = 0 To images.Length - 1
			' Resolution is allowed a 0.1 tolerance around 96 because it is stored as a float.
			If images(index).Size <> expectedSizes(index) OrElse Math.Abs(images(index).HorizontalResolution - 96.0F) > 0.1F OrElse Math.Abs(images(index).VerticalResolution - 96.0F) > 0.1F Then
				Throw New InvalidDataException("El logotipo no conserva el espacio reservado en los informes originales.")
			End If
		Next
		Return New With {.name = "Brand resources retain the historical report canvas and natural PDF footprint", .passed = True, .checks = 6, .images = 3, .scope = "Embedded bitmap dimensions and DPI; complete report export is checked separately."}
	End Function

	Friend Sub Apply(window As Form)
		window.Icon = AppIcon()
		Dim mainWindow = TryCast(window, Form1)
		If mainWindow IsNot Nothing Then
			' The tray icon shares the same Icon instance as the window, and the wordmark is
			' rendered large for the Zoom mode to scale down.
			mainWindow.NotifyIcon1.Icon = window.Icon
			mainWindow.PictureBox1.Image = CreateWordmark(1000, 240)
			mainWindow.PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
			mainWindow.PictureBox1.BackColor = Color.White
		End If
	End Sub
End Module
