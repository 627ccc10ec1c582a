' Replaces the images on Form1's ToolStrip1 with 24×24 icons drawn at run time. When the Idioma
' setting is "1", it also gives two buttons new text and tooltips. Apply stores the tool strip in
' Styled so repeat calls do nothing. It sends each button through SetImage, which draws the image
' with DrawIcon and collects it in a list owned by that call. When the tool strip is disposed, a
' handler removes it from Styled and disposes every collected image. DrawIcon chooses the shapes
' by name from fixed coordinates on a 24-pixel grid.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Friend Module StudioIcons
    ''' <summary>
    ''' Tracks tool strips by reference. HashSet.Add returns False for one already present, which
    ''' makes Apply idempotent per tool strip.
    ''' </summary>
    Private ReadOnly Styled As New HashSet(Of ToolStrip)()

    Friend Sub Apply(ByVal window As Form1)
        Dim tools = window.ToolStrip1
        If Not Styled.Add(tools) Then Return
        ' Captured by the Disposed handler below, which disposes these bitmaps because the buttons
        ' do not.
        Dim owned As New List(Of Image)()
        SetImage(window.NuevoToolStripButton2, "folder", owned)
        SetImage(window.tsbAñadirPuntos, "target", owned)
        SetImage(window.tsbCalcular, "chart", owned)
        SetImage(window.ToolStripButtonPatron, "vial", owned)
        SetImage(window.ToolStripButtonNucleo, "nucleus", owned)
        SetImage(window.ToolStripButtonViscosidad, "drop", owned)
        SetImage(window.ToolStripButtonSecueciaPropia, "wave", owned)
        SetImage(window.ToolStripButtonGestBBDD, "database", owned)
        SetImage(window.tsbMaxpoint, "peak", owned)
        ' Ordinal comparison, so only the exact string "1" turns on the text changes.
        If String.Equals(My.Settings.Idioma, "1", StringComparison.Ordinal) Then
            window.ToolStripButtonGestBBDD.Text = "Catálogos"
            window.ToolStripButtonGestBBDD.ToolTipText = "Abrir los catálogos y proyectos"
            window.ToolStripButtonGestBBDD.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            window.ToolStripButtonGestBBDD.TextImageRelation = TextImageRelation.ImageBeforeText
            window.ToolStripButtonGestBBDD.Padding = New Padding(8, 5, 8, 5)
            window.tsbMaxpoint.Text = "Pico máximo"
            window.tsbMaxpoint.ToolTipText = "Seleccionar el máximo de la señal"
            window.tsbMaxpoint.TextImageRelation = TextImageRelation.ImageBeforeText
            ' Shows the button's text only when the client width is at least 1180. For example, a
            ' width of 1200 gives ImageAndText and a width of 1000 gives Image only.
            Dim resize As EventHandler =
                Sub(sender As Object, e As EventArgs)
                    window.tsbMaxpoint.DisplayStyle =
                        If(window.ClientSize.Width >= 1180, ToolStripItemDisplayStyle.ImageAndText, ToolStripItemDisplayStyle.Image)
                End Sub
            AddHandler window.ClientSizeChanged, resize
            ' Called once right away so the display style matches the current width before any
            ' resize happens.
            resize.Invoke(window, EventArgs.Empty)
        End If
        ' Removing the tool strip from Styled lets a new tool strip be styled again. The images
        ' are disposed here, after the tool strip that showed them.
        AddHandler tools.Disposed,
        Sub(sender As Object, e As EventArgs)
            Styled.Remove(tools)
            For Each picture In owned
                picture.Dispose()
            Next
        End Sub
    End Sub

    Private Sub SetImage(ByVal item As ToolStripItem, ByVal name As String, ByVal owned As List(Of Image))
        Dim picture = DrawIcon(name)
        owned.Add(picture)
        item.Image = picture
        ' ImageScaling None keeps each icon at its drawn 24×24 pixels instead of scaling it to the
        ' tool strip's image size.
        item.ImageScaling = ToolStripItemImageScaling.None
    End Sub

    Private Function DrawIcon(ByVal name As String) As Image
        ' The 32-bit ARGB format keeps the transparent background. The 96 DPI setting fixes the
        ' bitmap's resolution instead of taking the display's.
        Dim result As New Bitmap(24, 24, PixelFormat.Format32bppArgb)
        result.SetResolution(96, 96)
        Using canvas = Graphics.FromImage(result)
            ' ink draws outlines, stroke draws accent lines, fill is the accent at alpha 30 of 255
            ' (a faint tint), and mark fills solid dots.
            Using ink As New Pen(StudioTheme.Ink, 1.7F), stroke As New Pen(StudioTheme.Accent, 1.8F),
                fill As New SolidBrush(System.Drawing.Color.FromArgb(30, StudioTheme.Accent)),
                mark As New SolidBrush(StudioTheme.Accent)
                canvas.Clear(System.Drawing.Color.Transparent)
                canvas.SmoothingMode = SmoothingMode.AntiAlias
                canvas.PixelOffsetMode = PixelOffsetMode.HighQuality
                ' Round caps and joins on both pens soften line ends and corners at this small
                ' size.
                ink.StartCap = LineCap.Round
                ink.EndCap = LineCap.Round
                ink.LineJoin = LineJoin.Round
                stroke.StartCap = LineCap.Round
                stroke.EndCap = LineCap.Round
                stroke.LineJoin = LineJoin.Round
                ' There is no Case Else, so an unknown name returns a blank transparent bitmap.
                Select Case name
                    Case "folder"
                        ' Each closed shape is filled before it is outlined, so the outline is
                        ' drawn on top of the tint.
                        Using shape As New GraphicsPath()
                            shape.AddLines({New PointF(3, 6), New PointF(9, 6), New PointF(11, 8), New PointF(21, 8), New PointF(21, 20), New PointF(3, 20)})
                            shape.CloseFigure()
                            canvas.FillPath(fill, shape)
                            canvas.DrawPath(ink, shape)
                        End Using
                        canvas.DrawLine(stroke, 14.0F, 2.5F, 14.0F, 13.0F)
                        canvas.DrawLines(stroke, {New PointF(10.5F, 9.5F), New PointF(14.0F, 13.0F), New PointF(17.5F, 9.5F)})
                    Case "target"
                        ' The ring spans 5 to 19 on each axis. Each tick, such as 2 to 7, overlaps
                        ' the ring by two pixels on its way toward the centre dot.
                        canvas.DrawEllipse(ink, 5, 5, 14, 14)
                        canvas.DrawLine(stroke, 12, 2, 12, 7)
                        canvas.DrawLine(stroke, 12, 17, 12, 22)
                        canvas.DrawLine(stroke, 2, 12, 7, 12)
                        canvas.DrawLine(stroke, 17, 12, 22, 12)
                        canvas.FillEllipse(mark, 10, 10, 4, 4)
                    Case "chart"
                        canvas.DrawLines(ink, {New PointF(3.5F, 3), New PointF(3.5F, 20.5F), New PointF(21, 20.5F)})
                        ' A single Bezier curve with a marker dot near its start, middle and end.
                        canvas.DrawBezier(stroke, 6.0F, 5.0F, 9.0F, 13.0F, 14.0F, 17.0F, 21.0F, 18.0F)
                        canvas.FillEllipse(mark, 4.5F, 3.5F, 3.0F, 3.0F)
                        canvas.FillEllipse(mark, 10.0F, 11.5F, 3.0F, 3.0F)
                        canvas.FillEllipse(mark, 18, 16, 3, 3)
                    Case "vial"
                        Using shape As New GraphicsPath()
                            shape.AddLines({New PointF(9, 3), New PointF(15, 3), New PointF(15, 9), New PointF(20, 18),
                                            New PointF(18.5F, 21), New PointF(5.5F, 21), New PointF(4, 18), New PointF(9, 9)})
                            shape.CloseFigure()
                            canvas.FillPath(fill, shape)
                            canvas.DrawPath(ink, shape)
                        End Using
                        canvas.DrawLine(stroke, 7.0F, 15.5F, 17.0F, 15.5F)
                        canvas.DrawLine(ink, 7.5F, 3.0F, 16.5F, 3.0F)
                        canvas.FillEllipse(mark, 10.5F, 17.0F, 2.5F, 2.5F)
                    Case "nucleus"
                        ' Save and Restore keep the rotation from affecting the dots. Rotating by
                        ' 32 and then by -64 draws the two orbits at +32° and -32° around the
                        ' centre (12,12).
                        Dim state = canvas.Save()
                        canvas.TranslateTransform(12, 12)
                        canvas.RotateTransform(32)
                        canvas.DrawEllipse(ink, -10, -4, 20, 8)
                        canvas.RotateTransform(-64)
                        canvas.DrawEllipse(ink, -10, -4, 20, 8)
                        canvas.Restore(state)
                        canvas.FillEllipse(mark, 9.5F, 9.5F, 5.0F, 5.0F)
                        canvas.FillEllipse(mark, 3.5F, 5.5F, 3.0F, 3.0F)
                    Case "drop"
                        Using shape As New GraphicsPath()
                            ' Three Beziers that share their endpoints (12,2 → 5,15 → 19,15 →
                            ' 12,2) form one closed drop outline.
                            shape.AddBezier(12, 2, 10, 7, 5, 10, 5, 15)
                            shape.AddBezier(5, 15, 5, 23, 19, 23, 19, 15)
                            shape.AddBezier(19, 15, 19, 10, 14, 7, 12, 2)
                            shape.CloseFigure()
                            canvas.FillPath(fill, shape)
                            canvas.DrawPath(stroke, shape)
                        End Using
                        ' A short arc in the lower left of the drop, from 95° through 180°.
                        canvas.DrawArc(ink, 8, 12, 6, 6, 95, 85)
                    Case "wave"
                        canvas.DrawLine(ink, 3, 21, 21, 21)
                        canvas.DrawLines(stroke, {New PointF(2.5F, 16), New PointF(6, 16), New PointF(6, 5), New PointF(9.5F, 5),
                                                    New PointF(9.5F, 16), New PointF(13.5F, 16), New PointF(13.5F, 9), New PointF(17, 9),
                                                    New PointF(17, 16), New PointF(21.5F, 16)})
                    Case "database"
                        ' A cylinder: a tinted body and top ellipse, two side lines, and lower
                        ' half-ellipses (0° to 180°) drawn as bands at y 9–15 and 15–21.
                        canvas.FillRectangle(fill, 3, 7, 18, 11)
                        canvas.FillEllipse(fill, 3, 4, 18, 6)
                        canvas.DrawEllipse(ink, 3, 4, 18, 6)
                        canvas.DrawLine(ink, 3, 7, 3, 18)
                        canvas.DrawLine(ink, 21, 7, 21, 18)
                        canvas.DrawArc(stroke, 3, 9, 18, 6, 0, 180)
                        canvas.DrawArc(ink, 3, 15, 18, 6, 0, 180)
                    Case "peak"
                        canvas.DrawLines(ink, {New PointF(3, 4), New PointF(3, 20.5F), New PointF(22, 20.5F)})
                        ' A baseline with axes and a line that rises to a single peak at (12.5,
                        ' 4), with a dot at its top.
                        canvas.DrawLines(stroke, {New PointF(5, 17.5F), New PointF(9, 16), New PointF(12.5F, 4), New PointF(16, 16), New PointF(21, 17.5F)})
                        canvas.FillEllipse(mark, 10.5F, 2, 4, 4)
                End Select
            End Using
        End Using
        ' The Graphics object and brushes are disposed before returning. The caller owns the
        ' bitmap.
        Return result
    End Function
End Module
