' Stand-in for the GDI+ render context of OxyPlot.WindowsForms: a small working replacement
' written from the program's callers. OxyPlot.Core lays out the plot; this draws it on a Graphics.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.IO
Imports System.Linq

Namespace OxyPlot.WindowsForms

    ''' <summary>
    ''' Declared Friend here, so only this assembly can create it, whereas OxyPlot.WindowsForms
    ''' exposes GraphicsRenderContext as a public class.
    ''' </summary>
    Friend Class GraphicsRenderContext
        Inherits ClippingRenderContext

        Private ReadOnly g As Graphics
        Private Shared ReadOnly textFormat As StringFormat = New StringFormat(StringFormat.GenericTypographic) With {
            .FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap}

        Public Sub New(graphics As Graphics)
            g = graphics
            g.TextRenderingHint = TextRenderingHint.AntiAlias
        End Sub

        Friend Shared Function ToColor(c As OxyColor) As Color
            Return Color.FromArgb(c.A, c.R, c.G, c.B)
        End Function

        Private Shared Function ToPoints(points As IList(Of ScreenPoint)) As PointF()
            Return points.Select(Function(p) New PointF(CSng(p.X), CSng(p.Y))).ToArray()
        End Function

        Private Function MakePen(stroke As OxyColor, thickness As Double, dashArray As Double(), join As LineJoin) As Pen
            Dim pen As New Pen(ToColor(stroke), CSng(thickness))
            If dashArray IsNot Nothing AndAlso dashArray.Length > 0 Then pen.DashPattern = dashArray.Select(Function(d) CSng(d)).ToArray()
            pen.LineJoin = CType(If(join = LineJoin.Round, 2, If(join = LineJoin.Bevel, 1, 0)), Global.System.Drawing.Drawing2D.LineJoin)
            Return pen
        End Function

        Public Overrides Sub DrawLine(points As IList(Of ScreenPoint), stroke As OxyColor, thickness As Double, edgeRenderingMode As EdgeRenderingMode, dashArray As Double(), lineJoin As LineJoin)
            If points.Count < 2 OrElse Not stroke.IsVisible() OrElse thickness <= 0 Then Return
            g.SmoothingMode = If(ShouldUseAntiAliasingForLine(edgeRenderingMode, points), SmoothingMode.AntiAlias, SmoothingMode.None)
            Using pen = MakePen(stroke, thickness, dashArray, lineJoin)
                g.DrawLines(pen, ToPoints(points))
            End Using
        End Sub

        Public Overrides Sub DrawPolygon(points As IList(Of ScreenPoint), fill As OxyColor, stroke As OxyColor, thickness As Double, edgeRenderingMode As EdgeRenderingMode, dashArray As Double(), lineJoin As LineJoin)
            If points.Count < 2 Then Return
            g.SmoothingMode = If(ShouldUseAntiAliasingForLine(edgeRenderingMode, points), SmoothingMode.AntiAlias, SmoothingMode.None)
            Dim pts = ToPoints(points)
            If fill.IsVisible() Then
                Using brush As New SolidBrush(ToColor(fill))
                    g.FillPolygon(brush, pts)
                End Using
            End If
            If stroke.IsVisible() AndAlso thickness > 0 Then
                Using pen = MakePen(stroke, thickness, dashArray, lineJoin)
                    g.DrawPolygon(pen, pts)
                End Using
            End If
        End Sub

        Private Shared Function MakeFont(fontFamily As String, fontSize As Double, fontWeight As Double) As Font
            Return New Font(If(fontFamily, "Arial"), CSng(Math.Max(fontSize, 1)),
                            If(fontWeight >= FontWeights.Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Pixel)
        End Function

        Public Overrides Sub DrawText(p As ScreenPoint, text As String, fill As OxyColor, fontFamily As String, fontSize As Double, fontWeight As Double, rotate As Double, halign As HorizontalAlignment, valign As VerticalAlignment, maxSize As OxySize?)
            If String.IsNullOrEmpty(text) OrElse Not fill.IsVisible() Then Return
            Using font = MakeFont(fontFamily, fontSize, fontWeight), brush As New SolidBrush(ToColor(fill))
                Dim size = g.MeasureString(text, font, PointF.Empty, textFormat)
                If maxSize.HasValue Then size = New SizeF(CSng(Math.Min(size.Width, maxSize.Value.Width)), CSng(Math.Min(size.Height, maxSize.Value.Height)))
                Dim dx = If(halign = HorizontalAlignment.Center, -size.Width / 2, If(halign = HorizontalAlignment.Right, -size.Width, 0))
                Dim dy = If(valign = VerticalAlignment.Middle, -size.Height / 2, If(valign = VerticalAlignment.Bottom, -size.Height, 0))
                Dim state = g.Save()
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.TranslateTransform(CSng(p.X), CSng(p.Y))
                If rotate <> 0 Then g.RotateTransform(CSng(rotate))
                g.DrawString(text, font, brush, New RectangleF(dx, dy, size.Width + 1, size.Height + 1), textFormat)
                g.Restore(state)
            End Using
        End Sub

        Public Overrides Function MeasureText(text As String, fontFamily As String, fontSize As Double, fontWeight As Double) As OxySize
            If String.IsNullOrEmpty(text) Then Return OxySize.Empty
            Using font = MakeFont(fontFamily, fontSize, fontWeight)
                Dim size = g.MeasureString(text, font, PointF.Empty, textFormat)
                Return New OxySize(size.Width, size.Height)
            End Using
        End Function

        Public Overrides Sub DrawImage(source As OxyImage, srcX As Double, srcY As Double, srcWidth As Double, srcHeight As Double, destX As Double, destY As Double, destWidth As Double, destHeight As Double, opacity As Double, interpolate As Boolean)
            Using stream As New MemoryStream(source.GetData()), bitmap As New Bitmap(stream), attributes As New ImageAttributes()
                attributes.SetColorMatrix(New ColorMatrix() With {.Matrix33 = CSng(opacity)})
                g.InterpolationMode = If(interpolate, InterpolationMode.HighQualityBicubic, InterpolationMode.NearestNeighbor)
                g.DrawImage(bitmap, New Rectangle(CInt(destX), CInt(destY), CInt(destWidth), CInt(destHeight)),
                            CSng(srcX), CSng(srcY), CSng(srcWidth), CSng(srcHeight), GraphicsUnit.Pixel, attributes)
            End Using
        End Sub

        Protected Overrides Sub SetClip(clippingRectangle As OxyRect)
            g.SetClip(New RectangleF(CSng(clippingRectangle.Left), CSng(clippingRectangle.Top), CSng(clippingRectangle.Width), CSng(clippingRectangle.Height)))
        End Sub

        Protected Overrides Sub ResetClip()
            g.ResetClip()
        End Sub
    End Class

End Namespace
