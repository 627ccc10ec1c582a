' Stand-in for OxyPlot.WindowsForms.PngExporter, used by ModernPlotControl.GetImage: a small
' working replacement written from the program's callers.
Imports System.Drawing

Namespace OxyPlot.WindowsForms

    Public Class PngExporter
        Public Property Width As Integer = 700
        Public Property Height As Integer = 400
        Public Property Resolution As Double = 96

        ''' <summary>Renders the model on a new Width x Height bitmap (white where the model has no background).</summary>
        Public Function ExportToBitmap(model As IPlotModel) As Bitmap
            Dim bitmap As New Bitmap(Width, Height)
            bitmap.SetResolution(CSng(Resolution), CSng(Resolution))
            Using g = Graphics.FromImage(bitmap)
                g.Clear(If(model.Background.IsVisible(), GraphicsRenderContext.ToColor(model.Background), Color.White))
                model.Update(True)
                model.Render(New GraphicsRenderContext(g), New OxyRect(0, 0, Width, Height))
            End Using
            Return bitmap
        End Function
    End Class

End Namespace
