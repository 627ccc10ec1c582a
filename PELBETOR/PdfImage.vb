Imports System.IO
Imports PdfSharp.Drawing

''' <summary>
''' The PDFsharp package served here is its core build, which reads images only from files or
''' streams, so a Bitmap is handed to it as a PNG stream.
''' </summary>
Friend Module PdfImage
    Friend Function ToXImage(image As Image) As XImage
        Dim stream As New MemoryStream()
        image.Save(stream, Imaging.ImageFormat.Png)
        stream.Position = 0
        Return XImage.FromStream(stream)
    End Function
End Module
