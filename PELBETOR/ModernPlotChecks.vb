' Runs an end-to-end check of the chart control that accepts ZedGraph panes, curves and points but
' draws them through OxyPlot, and returns a summary when every check passes. Run builds a
' 128-sample synthetic peak on a reversed ppm axis and takes a bit-exact snapshot of the curve
' data. It then tests coordinate transforms, nearest-point lookup, hover and double-click
' callbacks, cursor modes, wheel zoom, right-drag pan, Home reset, PNG export and fixed axis
' limits, calling Pump between steps so the rendered model is current. The run ends by confirming
' the snapshot is unchanged. CheckSelectionCursorBinding separately checks that a flag on the main
' form switches the chart's selection mode.
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports ZedGraph
Imports OxyPlot

Public Module ModernPlotChecks
    ''' <summary>
    ''' Creates the output directory and writes two PNG files there. Each check goes through Ensure,
    ''' which throws on the first failure, so the returned dictionary is only reached when
    ''' everything passed and its flags are fixed literals.
    ''' </summary>
    Public Function Run(outputDirectory As String) As Dictionary(Of String, Object)
        Directory.CreateDirectory(outputDirectory)
        Using form As New Form With {
            .Text = "OxyPlot software QA",
            .ClientSize = New Drawing.Size(900, 540)
        }
            Using chart As New ModernPlotControl With {.Dock = DockStyle.Fill, .IsShowPointValues = True}
                form.Controls.Add(chart)

                Dim points As New PointPairList()
                ' Sample i gets x = 12 - i/10, so x falls from 12.0 at i=0 to -0.7 at i=127. y is
                ' a Gaussian of height 100 centred at i=60 (x=6.0); unary minus binds after ^, so
                ' the exponent is negative.
                For i = 0 To 127
                    points.Add(12.0R - i / 10.0R,
                               100.0R * Math.Exp(-((i - 60.0R) / 12.0R) ^ 2))
                Next
                chart.GraphPane.AddCurve("QA sintética", points, Color.Black,
                                         SymbolType.None)
                chart.GraphPane.XAxis.Title.Text = "ppm"
                ' Reversing the axis puts larger ppm on the left, so the first sample (x=12) must
                ' land left of the last (x=-0.7), as checked below.
                chart.GraphPane.XAxis.Scale.IsReverse = True
                chart.GraphPane.YAxis.Title.Text = "Intensidad"
                ' Taken before any interaction and compared bit for bit at the end.
                Dim before = Snapshot(chart)
                Dim hoveredIndex = -1
                Dim hoverCalls = 0
                Dim doubleClickCalls = 0
                ' The lambda captures the locals, records the index it was asked about, counts
                ' every dispatch and returns the label "QA n" that the label checks below expect.
                AddHandler chart.PointValueEvent, Function(sender, pane, curve, index)
                                                      hoveredIndex = index
                                                      hoverCalls += 1
                                                      Return "QA " & index.
                                                          ToString(CultureInfo.InvariantCulture)
                                                  End Function
                AddHandler chart.MouseDoubleClick, Sub(sender, e) doubleClickCalls += 1

                ' The form must be shown and pumped before transforms are used, so the plot area
                ' has a real pixel size.
                form.Show()
                chart.AxisChange()
                Pump(chart)
                ' One series with all 128 points means the renderer drew the data without thinning
                ' it.
                Ensure(chart.RenderedSeriesCount = 1 AndAlso chart.RenderedPointCount = 128,
                       "Modern plot keeps every original sample")
                Ensure(chart.PlotView.GetType().Assembly.GetName().Name =
                       "OxyPlot.WindowsForms", "The visible renderer is OxyPlot")

                Dim pixelBegin = chart.DataToClient(points(0).X, points(0).Y)
                Dim pixelEnd = chart.DataToClient(points(127).X, points(127).Y)
                Ensure(pixelBegin.X < pixelEnd.X,
                       "NMR ppm runs from larger values on left to smaller values on right")
                ' Sample 32 sits at x = 12 - 3.2 = 8.8, and y = 100·exp(-(28/12)²) ≈ 0.43, near
                ' the baseline on the high-ppm side of the peak. The roundtrip must return it
                ' within 0.0001 on both axes.
                Dim pixel = chart.DataToClient(points(32).X, points(32).Y)
                Dim dataPoint = chart.ClientToData(pixel)
                Ensure(Math.Abs(dataPoint.X - points(32).X) < 0.0001 AndAlso
                       Math.Abs(dataPoint.Y - points(32).Y) < 0.0001,
                       "Modern coordinate transform roundtrip")
                Dim selectionIndex = 0
                Dim pointIndex = 0
                ' Lookup with a tolerance argument of 2 returns the curve index and point index
                ' through the two ByRef arguments. It must report curve 0, point 32.
                Ensure(chart.FindNearestOriginalPoint(pixel, 2, selectionIndex,
                                                      pointIndex) AndAlso
                       selectionIndex = 0 AndAlso pointIndex = 32,
                       "Nearest point returns the original array index")
                ' This call runs the handler, so hoverCalls becomes 1 here and hoveredIndex
                ' becomes 32.
                Ensure(chart.DescribeNearestOriginalPoint(pixel) = "QA 32" AndAlso
                       hoveredIndex = 32,
                       "Original PointValueEvent delegate is dispatched")
                ' The mouse-move handler is non-public, so it is found by reflection. A missing
                ' method fails loudly rather than being skipped.
                Dim processMouseMove =
                    GetType(ModernPlotControl).GetMethod(
                        "ModernMouseMove",
                        BindingFlags.Instance Or BindingFlags.NonPublic)
                If processMouseMove Is Nothing Then
                    Throw New MissingMethodException("Modern mouse move bridge")
                End If
                ' Simulates a buttonless move over sample 32. CInt rounds the floating client
                ' coordinates to whole pixels.
                processMouseMove.Invoke(chart, {
                    chart.PlotView,
                    New MouseEventArgs(MouseButtons.None, 0, CInt(pixel.X),
                                       CInt(pixel.Y), 0)
                })
                ' At least 2 = one dispatch from the describe call above plus at least one from
                ' the simulated move.
                Ensure(hoverCalls >= 2 AndAlso hoveredIndex = 32,
                       "Modern hover dispatches the original callback")
                Ensure(chart.PlotView.Cursor.Handle = Cursors.Default.Handle,
                       "Normal inspection uses the arrow cursor")
                ' With selection mode on, the same move over the plot must switch the plot view to
                ' a crosshair.
                chart.IsResonanceSelectionMode = True
                processMouseMove.Invoke(chart, {
                    chart.PlotView,
                    New MouseEventArgs(MouseButtons.None, 0, CInt(pixel.X),
                                       CInt(pixel.Y), 0)
                })
                Ensure(chart.PlotView.Cursor.Handle = Cursors.Cross.Handle,
                       "The actual plot view shows a crosshair while selecting resonances")
                ' Modifier keys override the cursor: Alt shows a hand for panning, Control keeps
                ' the crosshair for rectangle zoom.
                chart.UpdateInspectionCursor(System.Drawing.Point.Round(pixel),
                                             Keys.Alt)
                Ensure(chart.PlotView.Cursor.Handle = Cursors.Hand.Handle,
                       "Alt inspection indicates panning with a hand")
                chart.UpdateInspectionCursor(System.Drawing.Point.Round(pixel),
                                             Keys.Control)
                Ensure(chart.PlotView.Cursor.Handle = Cursors.Cross.Handle,
                       "Control inspection retains the rectangle zoom cursor")
                ' Client point (0,0) is outside the plot area, so the default pointer is expected
                ' even though selection mode is still on.
                chart.UpdateInspectionCursor(New System.Drawing.Point(0, 0),
                                             Keys.None)
                Ensure(chart.PlotView.Cursor.Handle = Cursors.Default.Handle,
                       "Outside the plot area selection does not change the normal pointer")
                ' Moving back inside restores the crosshair first. The check after clearing the
                ' mode then proves that clearing the flag itself resets the arrow.
                processMouseMove.Invoke(chart, {
                    chart.PlotView,
                    New MouseEventArgs(MouseButtons.None, 0, CInt(pixel.X),
                                       CInt(pixel.Y), 0)
                })
                chart.IsResonanceSelectionMode = False
                Ensure(chart.PlotView.Cursor.Handle = Cursors.Default.Handle,
                       "Leaving resonance selection restores the arrow immediately")
                Dim processDoubleClick =
                    GetType(ModernPlotControl).GetMethod(
                        "ModernMouseDoubleClick",
                        BindingFlags.Instance Or BindingFlags.NonPublic)
                If processDoubleClick Is Nothing Then
                    Throw New MissingMethodException("Modern double-click bridge")
                End If
                ' A left-button double click at sample 32 must raise the MouseDoubleClick handler
                ' exactly once and resolve to index 32.
                processDoubleClick.Invoke(chart, {
                    chart.PlotView,
                    New MouseEventArgs(MouseButtons.Left, 2, CInt(pixel.X),
                                       CInt(pixel.Y), 0)
                })
                Ensure(doubleClickCalls = 1 AndAlso hoveredIndex = 32,
                       "Modern double click dispatches original selection event")
                ' A one-point red diamond curve is placed exactly on sample 32, with its legend
                ' label hidden. Lookups must still prefer the spectrum (curve 0, point 32) over
                ' this marker, which would be curve 1, point 0.
                Dim selectionMarker As New PointPairList()
                selectionMarker.Add(points(32).X, points(32).Y)
                Dim selectedCurve = chart.GraphPane.AddCurve(
                    "Punto", selectionMarker, Color.Red, SymbolType.Diamond)
                selectedCurve.Label.IsVisible = False
                Try
                    chart.AxisChange()
                    Pump(chart)
                    ' Axes are recomputed after adding the marker, so the pixel is derived again
                    ' before testing.
                    pixel = chart.DataToClient(points(32).X, points(32).Y)
                    Ensure(chart.FindNearestOriginalPoint(pixel, 2, selectionIndex,
                                                          pointIndex) AndAlso
                           selectionIndex = 0 AndAlso pointIndex = 32,
                           "A coincident selection marker preserves the original spectrum index")
                    Ensure(chart.DescribeNearestOriginalPoint(pixel) = "QA 32" AndAlso
                           hoveredIndex = 32,
                           "Hover over a selected resonance dispatches its original sample")
                    processDoubleClick.Invoke(chart, {
                        chart.PlotView,
                        New MouseEventArgs(MouseButtons.Left, 2, CInt(pixel.X),
                                           CInt(pixel.Y), 0)
                    })
                    Ensure(doubleClickCalls = 2 AndAlso hoveredIndex = 32,
                           "Selecting a marked resonance again preserves its original sample")
                Finally
                    chart.GraphPane.CurveList.Remove(selectedCurve)
                    chart.AxisChange()
                    Pump(chart)
                End Try
                Pump(chart)
                Dim model = chart.PlotView.Model
                Dim plotArea = model.PlotArea
                ' Centre of the OxyPlot plot area in screen coordinates, used as the zoom and pan
                ' anchor. initialWidth is the visible x span before any zoom.
                Dim screenCenter As New ScreenPoint(
                    plotArea.Left + plotArea.Width / 2.0R,
                    plotArea.Top + plotArea.Height / 2.0R)
                Dim initialWidth = model.DefaultXAxis.ActualMaximum -
                                   model.DefaultXAxis.ActualMinimum

                ' Delta 120 is one standard wheel notch. The controller returns True when it
                ' handled the event, and a positive delta must narrow the span.
                Ensure(chart.PlotView.ActualController.HandleMouseWheel(
                           chart.PlotView, New OxyMouseWheelEventArgs() With {
                            .Position = screenCenter,
                            .Delta = 120
                           }), "Wheel is handled by actual OxyPlot controller")
                Pump(chart)
                model = chart.PlotView.Model
                Ensure(model.DefaultXAxis.ActualMaximum -
                       model.DefaultXAxis.ActualMinimum < initialWidth,
                       "Controller wheel zoom changes the displayed range")
                ' The exported image must not disturb the zoom: the minimum must match within 1e-9
                ' after GetImage and a pump.
                Dim zoomedMinimum = model.DefaultXAxis.ActualMinimum
                Using image = chart.GetImage()
                    ' The form client is 900×540, so the export is expected to be at least
                    ' 800×500.
                    Ensure(image.Width >= 800 AndAlso image.Height >= 500,
                           "Modern PNG export has the requested chart size")
                    image.Save(Path.Combine(outputDirectory, "modern-oxyplot-zoom.png"),
                               System.Drawing.Imaging.ImageFormat.Png)
                End Using
                Pump(chart)
                Ensure(Math.Abs(chart.PlotView.Model.DefaultXAxis.ActualMinimum -
                                zoomedMinimum) < 0.000000001,
                       "Modern export retains the inspected zoom")

                model = chart.PlotView.Model
                plotArea = model.PlotArea
                screenCenter = New ScreenPoint(plotArea.Left + plotArea.Width / 2.0R,
                                               plotArea.Top + plotArea.Height / 2.0R)
                Dim panBefore = model.DefaultXAxis.ActualMinimum
                Dim controller = chart.PlotView.ActualController
                ' Right button down at the centre, a move 50 px right, then button up. This pan
                ' must shift the visible minimum by more than 0.001.
                Ensure(controller.HandleMouseDown(chart.PlotView,
                           New OxyMouseDownEventArgs() With {
                            .ChangedButton = OxyMouseButton.Right,
                            .ClickCount = 1,
                            .Position = screenCenter
                           }), "Right drag starts modern pan")
                controller.HandleMouseMove(chart.PlotView, New OxyMouseEventArgs() With {
                    .Position = New ScreenPoint(screenCenter.X + 50, screenCenter.Y)
                })
                controller.HandleMouseUp(chart.PlotView, New OxyMouseEventArgs() With {
                    .Position = New ScreenPoint(screenCenter.X + 50, screenCenter.Y)
                })
                Pump(chart)
                Ensure(Math.Abs(chart.PlotView.Model.DefaultXAxis.ActualMinimum -
                                panBefore) > 0.001,
                       "Controller pan changes the displayed range")

                ' Home must restore the original span to within 1e-9 of initialWidth.
                controller.HandleKeyDown(chart.PlotView, New OxyKeyEventArgs() With {
                    .Key = OxyKey.Home
                })
                Pump(chart)
                Ensure(Math.Abs(chart.PlotView.Model.DefaultXAxis.ActualMaximum -
                                chart.PlotView.Model.DefaultXAxis.ActualMinimum -
                                initialWidth) < 0.000000001, "Home resets modern axes")
                ' Queues a repaint of the control and exports again, then checks the span is still
                ' the reset one. The reset must not be lost to a later redraw.
                chart.Invalidate()
                chart.Refresh()
                Pump(chart)
                Using image = chart.GetImage()
                    Ensure(image.Width >= 800, "Reset view still exports through OxyPlot")
                End Using
                Pump(chart)
                Ensure(Math.Abs(chart.PlotView.Model.DefaultXAxis.ActualMaximum -
                                chart.PlotView.Model.DefaultXAxis.ActualMinimum -
                                initialWidth) < 0.000000001,
                       "Reset survives queued parent repaint and export")

                ' Fixed limits -2 to 14 (span 16) with auto-scaling off, wider than the data range
                ' 12 to -0.7.
                chart.GraphPane.XAxis.Scale.Min = -2.0R
                chart.GraphPane.XAxis.Scale.Max = 14.0R
                chart.GraphPane.XAxis.Scale.MinAuto = False
                chart.GraphPane.XAxis.Scale.MaxAuto = False
                chart.AxisChange()
                Pump(chart)
                model = chart.PlotView.Model
                plotArea = model.PlotArea
                screenCenter = New ScreenPoint(plotArea.Left + plotArea.Width / 2.0R,
                                               plotArea.Top + plotArea.Height / 2.0R)
                Dim explicitController = chart.PlotView.ActualController
                ' A wheel notch must still zoom inside the fixed limits, giving a span below 16.
                explicitController.HandleMouseWheel(
                    chart.PlotView, New OxyMouseWheelEventArgs() With {
                        .Position = screenCenter,
                        .Delta = 120
                    })
                Pump(chart)
                Ensure(chart.PlotView.Model.DefaultXAxis.ActualMaximum -
                       chart.PlotView.Model.DefaultXAxis.ActualMinimum < 16R,
                       "Manual scientific view can still be inspected")
                ' Home must return to exactly -2 and 14, not to the data extent.
                explicitController.HandleKeyDown(chart.PlotView, New OxyKeyEventArgs() With {
                    .Key = OxyKey.Home
                })
                chart.Invalidate()
                Pump(chart)
                Ensure(Math.Abs(chart.PlotView.Model.DefaultXAxis.ActualMinimum +
                                2.0R) < 0.000000001 AndAlso
                       Math.Abs(chart.PlotView.Model.DefaultXAxis.ActualMaximum -
                                14.0R) < 0.000000001,
                       "Reset preserves explicit scientific axis limits")
                ' Exact string equality of raw bit patterns, so any change to any stored
                ' coordinate fails this check.
                Ensure(Snapshot(chart) = before,
                       "Zoom, pan, hover, selection and export leave original data unchanged")

                ' Final export of the reset view. The form is then closed before the summary is
                ' returned.
                Using image = chart.GetImage()
                    image.Save(Path.Combine(outputDirectory,
                                            "modern-oxyplot-spectrum.png"),
                               System.Drawing.Imaging.ImageFormat.Png)
                End Using
                form.Close()
                Return New Dictionary(Of String, Object) From {
                    {"name",
                     "OxyPlot controller, coordinate and selection compatibility"},
                    {"passed", True},
                    {"renderer", "OxyPlot.WindowsForms 2.2.0"},
                    {"synthetic", True},
                    {"samples", 128},
                    {"wheelZoomPanHomeReset", True},
                    {"originalPointValueAndDoubleClickEvents", True},
                    {"originalArraysUnchanged", True},
                    {"pngExportPreservesZoom", True},
                    {"homeResetSurvivesQueuedRepaint", True},
                    {"explicitScientificLimitsPreserved", True},
                    {"coincidentSelectionMarkerPreservesSampleIndex", True},
                    {"selectionCrosshairAndInspectionCursors", True}
                }
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Saves the form's flag and restores it in Finally, along with a cursor refresh, so the form
    ''' is left as found even when a check throws. Single throws unless exactly one control named
    ''' "ZedGraphControl1" exists anywhere in the tree. TryCast yields Nothing when that control is
    ''' not the modern chart.
    ''' </summary>
    Friend Function CheckSelectionCursorBinding(main As Form1) As Object
        Dim original = main.bl_CalcularCDifusion
        Try
            Dim chart = TryCast(
                main.Controls.Find("ZedGraphControl1", True).Single(), ModernPlotControl)
            If chart Is Nothing Then
                Throw New InvalidOperationException("The spectrum has no modern renderer.")
            End If
            ' Setting the flag and calling the form's refresh must turn selection mode on;
            ' clearing it must turn selection mode off.
            main.bl_CalcularCDifusion = True
            main.RefreshResonanceSelectionCursor()
            Ensure(chart.IsResonanceSelectionMode,
                   "The native resonance-selection flag enables the plot selection cursor")
            main.bl_CalcularCDifusion = False
            main.RefreshResonanceSelectionCursor()
            Ensure(Not chart.IsResonanceSelectionMode,
                   "Resetting the native selection flag restores normal plot inspection")
            Return New With {.name = "Spectrum selection command and cursor binding", .passed = True}
        Finally
            main.bl_CalcularCDifusion = original
            main.RefreshResonanceSelectionCursor()
        End Try
    End Function

    ''' <summary>
    ''' InvalidatePlot(False) requests a redraw without refreshing the data. Two Refresh plus
    ''' DoEvents rounds let work queued by the first paint be processed before the next check reads
    ''' the model.
    ''' </summary>
    Private Sub Pump(chart As ModernPlotControl)
        chart.PlotView.InvalidatePlot(False)
        chart.PlotView.Refresh()
        Application.DoEvents()
        chart.PlotView.Refresh()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Writes each point of every curve, in list order, as the raw 64-bit patterns of X and Y in
    ''' the form "x:y;". Comparing these strings detects bit-level changes that a tolerance would
    ''' hide.
    ''' </summary>
    Private Function Snapshot(chart As ModernPlotControl) As String
        Dim builder As New StringBuilder()
        For Each curve In chart.GraphPane.CurveList
            For i = 0 To curve.NPts - 1
                builder.Append(BitConverter.DoubleToInt64Bits(curve(i).X)) _
                    .Append(":"c)
                builder.Append(BitConverter.DoubleToInt64Bits(curve(i).Y)) _
                    .Append(";"c)
            Next
        Next
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Raises InvalidOperationException with the given message prefixed. Run relies on this to stop
    ''' at the first failing check.
    ''' </summary>
    Private Sub Ensure(condition As Boolean, message As String)
        If Not condition Then
            Throw New InvalidOperationException("Modern chart check failed: " & message)
        End If
    End Sub
End Module
