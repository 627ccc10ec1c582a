' Runs numeric-fidelity checks on archived report data, throwing on the first failure and
' appending each passed check's message to the caller's list. Run switches the thread culture
' through three cultures and, in each, tests SavedReportNumbers.ReadValue on accepted, exact-bit
' and rejected inputs. It then renders a gestionProyectos report through CheckRenderedReport, once
' with invariant-formatted stored text and once with es-ES-formatted text. One of those six passes
' also runs CheckDegradedReport on the same report, which finishes with CheckNoticeLayout in a
' real off-screen form.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports ZedGraph

''' <summary>
''' Runtime-neutral numerical checks for archived legacy reports.
''' </summary>
Friend Module SavedReportNumberChecks
    ''' <summary>
    ''' Instance plus Public and NonPublic lets GetField and GetMethod reach the report's private
    ''' members; without Instance they would find nothing.
    ''' </summary>
    Private ReadOnly Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' Verifies current-culture independence and report fidelity in each supported
    ''' application culture. Display formatting is checked independently from invariant
    ''' archival storage.
    ''' </summary>
    Friend Sub Run(checks As List(Of String))
        ' Both cultures are captured before the loop so the Finally block can restore them even
        ' when Verify throws partway through.
        Dim originalCulture = Threading.Thread.CurrentThread.CurrentCulture,
            originalUICulture = Threading.Thread.CurrentThread.CurrentUICulture
        Try
        ' es-ES and de-DE use a comma decimal separator and en-US a period, so the same inputs are
        ' read under both conventions.
        For Each cultureName In {"es-ES", "en-US", "de-DE"}
            Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(cultureName)
            Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo(cultureName)

            ' Both separators and both exponent spellings must give exactly 0.0064 in every
            ' culture, so parsing cannot depend on the current culture's grouping or decimal
            ' symbol.
            For Each gSquareAuthoredText In {"0.0064", "0,0064", "6.4e-3", "6,4E-3"}
                Verify(SavedReportNumbers.ReadValue(gSquareAuthoredText, "valor") = 0.0064,
                       "Report G² sentinel is parsed without grouping: " & cultureName & " / " & gSquareAuthoredText, checks)
            Next

            For Each coefficientAuthoredText In {"-2.862097332372", "-2,862097332372"}
                Verify(SavedReportNumbers.ReadValue(coefficientAuthoredText, "valor") = -2.862097332372,
                       "Report coefficient sentinel retains magnitude: " & cultureName & " / " & coefficientAuthoredText, checks)
            Next

            ' Long.MinValue's bit pattern is negative zero; comparing raw bits tells it apart from
            ' positive zero, which an = test would accept as equal.
            Verify(BitConverter.DoubleToInt64Bits(SavedReportNumbers.ReadValue(BitConverter.Int64BitsToDouble(Long.MinValue), "valor")) = Long.MinValue,
                   "A typed Double retains its exact bits in " & cultureName, checks)

            ' DBNull, Nothing, empty text, strings that mix both separators, nonfinite text and a
            ' typed negative infinity must all raise InvalidDataException.
            For Each invalidValue As Object In New Object() {DBNull.Value, Nothing, "", "1.234,56", "1,234.56", "NaN", "Infinity", Double.NegativeInfinity}
                Dim rejected = False
                ' Only InvalidDataException counts as rejection; any other exception escapes Run,
                ' and a value that parses leaves rejected False so Verify throws.
                Try
                    SavedReportNumbers.ReadValue(invalidValue, "valor")
                Catch invalidData As InvalidDataException
                    rejected = True
                End Try
                Verify(rejected, "Missing, mixed-grouping or nonfinite report values are rejected in " & cultureName, checks)
            Next

            ' Three thread cultures times two storage notations give six rendered-report passes.
            For Each displayCulture In {CultureInfo.InvariantCulture, CultureInfo.GetCultureInfo("es-ES")}
                CheckRenderedReport(cultureName, displayCulture, checks)
            Next
        Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = originalCulture
            Threading.Thread.CurrentThread.CurrentUICulture = originalUICulture
        End Try
    End Sub

    ''' <summary>
    ''' Renders a saved report through dgvRectas in each fit mode and ensures that
    ''' archived coefficients and point tables remain unchanged.
    ''' </summary>
    Private Sub CheckRenderedReport(culture As String, notation As CultureInfo, checks As List(Of String))
        ' Two archived rows: authoredG2 supplies the X values, intercepts the ordinates drawn in
        ' linear mode and observedRatios those drawn in exponential mode.
        Dim authoredG2 = {0.0064, 0.9216},
            intercepts = {-0.1, -2.75},
            observedRatios = {0.9, 0.05}

        ' The report form is disposed at the end of the pass, so each pass starts from a freshly
        ' constructed report.
        Using report As New gestionProyectos()
            Dim points As New DataTable(),
                limits As DataGridView,
                expectedSlope As String,
                expectedIntercept As String,
                plot As ModernPlotControl,
                renderReport As MethodInfo

            ' All eleven columns are String typed, so stored values remain the authored text
            ' rather than parsed numbers.
            For column = 0 To 10
                points.Columns.Add("C" & column.ToString(CultureInfo.InvariantCulture), GetType(String))
            Next
            For rowIndex = 0 To 1
                ' Columns 2, 4 and 5 hold G², the exponential ordinate and the linear ordinate,
                ' each written with "R" in the storage notation; for example, es-ES stores 0.0064
                ' as "0,0064".
                points.Rows.Add("1", "1", authoredG2(rowIndex).ToString("R", notation), "0", observedRatios(rowIndex).ToString("R", notation),
                                intercepts(rowIndex).ToString("R", notation), "0", "0", "1", "archived-only", "Experiment 1")
            Next
            ' ItemArray returns a copy, so these snapshots can later prove that rendering did not
            ' rewrite any stored cell.
            Dim preservedRows = (From row As DataRow In points.Rows Select row.ItemArray).ToArray()
            ' The table is injected by reflection so the private render method reads it directly,
            ' without going through a load path.
            GetType(gestionProyectos).GetField("odtDatos", Flags).SetValue(report, points)
            GetType(gestionProyectos).GetField("filadgvPuntos", Flags).SetValue(report, -1)

            limits = CType(report.Controls.Find("dgvRectas", True).Single(), DataGridView)
            ' The extra columns give the fourteen-value row added below enough cells; cells 6 and
            ' 7 then hold the slope and intercept text.
            For columnIndex = 3 To 13
                limits.Columns.Add("QA" & columnIndex.ToString(CultureInfo.InvariantCulture), "QA")
            Next
            expectedSlope = (-2.862097332372).ToString("R", notation)
            expectedIntercept = (-0.0792337798888418).ToString("R", notation)
            ' The coefficients are stored as text in the same notation as the point table, which
            ' is what the unchanged-cell check compares against.
            limits.Rows.Add(False, "Lineal", Nothing, 1, 1, "Sentinel", expectedSlope, expectedIntercept, "1", "1", "2", "3", "4", "5")
            limits.Rows(0).Cells("Mostrar").Value = True
            plot = CType(report.Controls.Find("zgcRectas", True).Single(), ModernPlotControl)
            renderReport = GetType(gestionProyectos).GetMethod("muestra_grafica_rectas", Flags)

            ' In Ambos mode the linear fit curve comes first and the exponential one second, as
            ' the fitIndex test below expects.
            For Each requestedMode In {"Lineal", "Exponencial", "Ambos"}
                limits.Rows(0).Cells("Tipo").Value = requestedMode
                renderReport.Invoke(report, New Object() {})
                Dim fitCurves = (From curve In plot.GraphPane.CurveList
                                 Where curve.Label.Text = "Gráfica de puntos ajustados").ToArray()
                Verify(fitCurves.Length = If(requestedMode = "Ambos", 2, 1),
                       "Saved report renders its requested fit mode: " & culture & " / " & notation.Name & " / " & requestedMode, checks)
                For fitIndex = 0 To fitCurves.Length - 1
                    For pointIndex = 0 To 1
                        ' The expected Y repeats the render's arithmetic, G² times slope plus
                        ' intercept, because the bit comparison allows no rounding difference. For
                        ' 0.0064 this gives about -0.0975512, and in exponential mode about
                        ' 0.907057.
                        Dim expectedFittedValue = authoredG2(pointIndex) * -2.862097332372 + -0.0792337798888418
                        If requestedMode = "Exponencial" OrElse (requestedMode = "Ambos" AndAlso fitIndex = 1) Then
                            expectedFittedValue = Math.Exp(expectedFittedValue)
                        End If
                        Verify(fitCurves(fitIndex).Points(pointIndex).X = authoredG2(pointIndex) AndAlso
                               BitConverter.DoubleToInt64Bits(fitCurves(fitIndex).Points(pointIndex).Y) = BitConverter.DoubleToInt64Bits(expectedFittedValue),
                               "Saved fit curve uses the stored numbers with its unchanged equation: " & requestedMode, checks)
                    Next
                Next
                Dim observedCurves = (From curve In plot.GraphPane.CurveList
                                      Where curve.Label.Text = "Punto").ToArray()
                ' Ambos draws two single-point observation curves per row; for row i, index 2i
                ' carries the linear ordinate and 2i+1 the exponential ratio.
                Verify(observedCurves.Length = If(requestedMode = "Ambos", 4, 2),
                       "Saved observations retain their requested mode: " & requestedMode, checks)
                For pointIndex = 0 To 1
                    Dim curveIndex = If(requestedMode = "Ambos", pointIndex * 2, pointIndex),
                        expectedOrdinate = If(requestedMode = "Exponencial", observedRatios(pointIndex), intercepts(pointIndex))
                    Verify(observedCurves(curveIndex).Points(0).X = authoredG2(pointIndex) AndAlso
                           observedCurves(curveIndex).Points(0).Y = expectedOrdinate,
                           "Saved observed point retains its G² and ordinate: " & requestedMode, checks)
                    If requestedMode = "Ambos" Then
                        Verify(observedCurves(curveIndex + 1).Points(0).X = authoredG2(pointIndex) AndAlso
                               observedCurves(curveIndex + 1).Points(0).Y = observedRatios(pointIndex),
                               "Combined saved observations preserve I/Io", checks)
                    End If
                Next

                ' The plot is synchronized before counting. In a single mode, one two-point fit
                ' curve plus two observation points gives 4; Ambos doubles both, giving 8.
                plot.SynchronizePlot()
                Verify(plot.RenderedPointCount = If(requestedMode = "Ambos", 8, 4),
                       "OxyPlot renders all corrected report coordinates: " & requestedMode, checks)
            Next

            ' Object.Equals against the expected strings also requires the cells to still hold
            ' String values; a boxed Double with the same value would not match.
            Dim reportRemainsUnchanged = limits.Rows(0).Cells(6).Value.Equals(expectedSlope) AndAlso
                    limits.Rows(0).Cells(7).Value.Equals(expectedIntercept) AndAlso
                    points.Rows.Cast(Of DataRow)().Select(Function(row As DataRow, index As Integer) row.ItemArray.SequenceEqual(preservedRows(index))).All(Function(equal) equal)
            Verify(reportRemainsUnchanged,
                   "Report plotting leaves coefficient cells and archived point tables unchanged", checks)

            ' The degraded checks add rows and change grid cells, so they run only once, in the
            ' final state of the es-ES thread with invariant storage.
            If culture = "es-ES" AndAlso notation.Equals(CultureInfo.InvariantCulture) Then
                CheckDegradedReport(report, limits, plot, points, renderReport, checks)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Adds a second signal with rows at G² 0.25 and 0.5, then corrupts and restores coefficients
    ''' and observations step by step. After each render it checks the plot status, the invalid
    ''' signal IDs, the warnings and the curve count.
    ''' </summary>
    Private Sub CheckDegradedReport(report As gestionProyectos, grid As DataGridView, plot As ModernPlotControl, data As DataTable,
                                    render As MethodInfo, checks As List(Of String))
        data.Rows.Add("3", "2", "0.25", "0", "0.7788007830714049", "-0.25",
                      "0", "0", "1", "archived-only", "Experiment 1")
        data.Rows.Add("4", "2", "0.5", "0", "0.6065306597126334", "-0.5",
                      "0", "0", "1", "archived-only", "Experiment 2")
        ' The new grid row is visible from the start, so signal 2 acts as the valid neighbour of
        ' the row being corrupted.
        grid.Rows.Add(True, "Lineal", Nothing, 2, 1, "Valid neighbouring signal",
                      "-1", "0", "1", "1", "2", "3", "4", "5")
        grid.Rows(0).Cells("Tipo").Value = "Lineal"

        grid.Rows(0).Cells(6).Value = "NaN"
        Dim preservedPointCells = (From row As DataRow In data.Rows Select row.ItemArray).ToArray()
        render.Invoke(report, New Object() {})
        Verify(report.SavedReportPlotStatus = "Partial" AndAlso report.SavedReportInvalidSignalIds.SequenceEqual({1}),
               "A nonfinite saved slope omits exactly its entire signal", checks)
        Dim notice As Control = report.Controls.Find("SavedReportPlotNotice", True).Single()
        Verify(notice.Text.Contains("Sentinel") AndAlso notice.Text.Contains("pendiente") AndAlso notice.Text.Contains("1"),
               "Partial report warning identifies the signal and original invalid coefficient", checks)
        ' Three curves in linear mode means one fit curve plus two observation points, all at
        ' signal 2's G² values; nothing from signal 1 may remain.
        Verify(plot.GraphPane.CurveList.Count = 3 AndAlso
               plot.GraphPane.CurveList.All(Function(curve) Enumerable.Range(0, curve.Points.Count).All(Function(index) curve.Points(index).X = 0.25 OrElse curve.Points(index).X = 0.5)),
               "No finite fragment of the invalid signal is plotted beside its valid neighbour", checks)
        Verify(grid.Rows(0).Cells(6).Value.Equals("NaN") AndAlso
               data.Rows.Cast(Of DataRow)().Select(Function(row As DataRow, index As Integer) row.ItemArray.SequenceEqual(preservedPointCells(index))).All(Function(equal) equal),
               "Degradation preserves the original NaN coefficient and all stored data cells", checks)

        grid.Rows(0).Cells(6).Value = "-2.862097332372"
        ' Column 5 is the linear ordinate, so this invalidates signal 1 only while linear mode
        ' reads it.
        data.Rows(0)(5) = "NaN"
        render.Invoke(report, New Object() {})
        Verify(report.SavedReportPlotStatus = "Partial" AndAlso
               report.SavedReportInvalidSignalIds.SequenceEqual({1}) AndAlso
               plot.GraphPane.CurveList.Count = 3,
               "One invalid saved observation omits its whole selected signal before drawing", checks)

        ' Exponential mode reads column 4 instead, so the NaN in column 5 is ignored and the
        ' report loads fully.
        grid.Rows(0).Cells("Tipo").Value = "Exponencial"
        render.Invoke(report, New Object() {})
        Verify(report.SavedReportPlotStatus = "Loaded" AndAlso report.SavedReportInvalidSignalIds.Length = 0,
               "An unused logarithmic ordinate does not invalidate exponential display", checks)

        ' With slope 1000, the row at G² 0.9216 gives exp(921.6), which exceeds Double's range
        ' (about e^709.78). The whole signal must be dropped, not kept as a partial curve.
        grid.Rows(0).Cells(6).Value = "1000"
        grid.Rows(0).Cells(7).Value = "0"
        render.Invoke(report, New Object() {})
        Verify(report.SavedReportPlotStatus = "Partial" AndAlso
               report.SavedReportInvalidSignalIds.SequenceEqual({1}) AndAlso
               plot.GraphPane.CurveList.Count = 3 AndAlso
               report.SavedReportPlotWarnings.Single().Contains("exponencial"),
               "Exponential overflow is explicit and never leaves a partially added curve", checks)

        ' Back in linear mode, 1000 × 0.9216 is finite, so the overflow found in exponential mode
        ' must not mark the signal invalid here.
        data.Rows(0)(5) = "-0.1"
        grid.Rows(0).Cells("Tipo").Value = "Lineal"
        render.Invoke(report, New Object() {})
        Verify(report.SavedReportPlotStatus = "Loaded",
               "Finite linear display does not evaluate an unused exponential", checks)

        ' Signal 1 already has a NaN slope from the earlier step; now both selected signals are
        ' invalid, which must report Unavailable with no curves.
        grid.Rows(0).Cells(6).Value = "NaN"
        grid.Rows(1).Cells(6).Value = "NaN"
        render.Invoke(report, New Object() {})
        Verify(report.SavedReportPlotStatus = "Unavailable" AndAlso
               report.SavedReportInvalidSignalIds.SequenceEqual({1, 2}) AndAlso
               plot.GraphPane.CurveList.Count = 0,
               "All invalid selected signals produce an explicit unavailable graph with intact rows", checks)
        Verify(notice.Text.StartsWith("Gráfica no disponible", StringComparison.Ordinal),
               "An entirely invalid graph is not labelled as complete or merely hidden", checks)

        ' Hiding every signal yields NoneSelected with no warnings, even though both slopes are
        ' still NaN.
        grid.Rows(0).Cells("Mostrar").Value = False
        grid.Rows(1).Cells("Mostrar").Value = False
        render.Invoke(report, New Object() {})
        Verify(report.SavedReportPlotStatus = "NoneSelected" AndAlso
               report.SavedReportInvalidSignalIds.Length = 0 AndAlso
               report.SavedReportPlotWarnings.Length = 0 AndAlso
               plot.GraphPane.CurveList.Count = 0,
               "Voluntarily hiding all signals is distinct from scientific data unavailability", checks)
        ' Leaves signal 1 invalid and signal 2 valid, so the notice is showing when layout is
        ' checked; the recover action then repairs signal 1 and re-renders.
        grid.Rows(1).Cells(6).Value = "-1"
        grid.Rows(0).Cells("Mostrar").Value = True
        grid.Rows(1).Cells("Mostrar").Value = True
        render.Invoke(report, New Object() {})
        CheckNoticeLayout(plot, "SavedReportPlotNotice", Sub()
                                                             grid.Rows(0).Cells(6).Value = "-2.862097332372"
                                                             render.Invoke(report, New Object() {})
                                                         End Sub, checks)
    End Sub

    ''' <summary>
    ''' Exercises real WinForms layout events for a notice above a rendered
    ''' OxyPlot. A Visible=True child of an unregistered infrastructure control must stay
    ''' hidden after PerformLayout, and a DockStyle.Fill plot must not overlay the notice.
    ''' </summary>
    Friend Sub CheckNoticeLayout(plot As ModernPlotControl, noticeName As String, recover As Action, checks As List(Of String))
        ' The notice is looked up among the plot's own children. The host form is placed far
        ' off-screen and kept out of the taskbar, so showing it creates real handles and layout
        ' without a visible window.
        Dim notice As Control = CType(plot, Control).Controls.Find(noticeName, True).Single(),
            host As New Form() With {
                .ShowInTaskbar = False,
                .StartPosition = FormStartPosition.Manual,
                .Location = New Point(-20000, -20000),
                .ClientSize = New Size(900, 500)
            }
        Using host
            ' Adding the plot to the host moves it out of the report's control tree, so layout is
            ' driven by this form.
            host.Controls.Add(plot)
            plot.Dock = DockStyle.Fill
            host.Show()
            Application.DoEvents()

            ' This mimics legacy child controls whose infrastructure never registers them.
            Dim historicalLabel As New System.Windows.Forms.Label() With {.Text = "Unregistered legacy child", .Visible = True}
            plot.Controls.Add(historicalLabel)

            ' Each width first forces the unregistered label visible again, so the plot's layout
            ' has to hide it anew each time.
            For Each width In {560, 900}
                host.ClientSize = New Size(width, 500)
                historicalLabel.Visible = True
                plot.PerformLayout()
                host.PerformLayout()
                Application.DoEvents()
                ' Child index 0 is the front of the WinForms z-order, so the filled plot content
                ' cannot cover the notice.
                Verify(notice.Visible AndAlso notice.Height > 0 AndAlso plot.Controls.GetChildIndex(notice) = 0,
                       noticeName & " stays visible and in front after real layout/resize", checks)
                Verify(Not historicalLabel.Visible, "Unregistered historical child controls remain hidden", checks)
                ' The message includes the notice bounds, client rectangle and padding to show how
                ' the notice overflowed if this check fails.
                Verify(notice.Bounds.Left >= 0 AndAlso notice.Bounds.Top >= 0 AndAlso
                       notice.Bounds.Right <= plot.ClientSize.Width AndAlso notice.Bounds.Bottom <= plot.ClientSize.Height,
                       noticeName & " remains within the resized plot viewport; notice=" & notice.Bounds.ToString() &
                       "; client=" & plot.ClientRectangle.ToString() & "; padding=" & plot.Padding.ToString(), checks)
            Next

            ' After recovery the notice must stay hidden through another layout, a resize and a
            ' message pump, so a later layout pass cannot bring it back.
            recover.Invoke()
            plot.PerformLayout()
            host.ClientSize = New Size(640, 420)
            Application.DoEvents()
            plot.PerformLayout()
            Verify(Not notice.Visible, noticeName & " stays hidden after recovery and subsequent resize/layout", checks)
            host.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Throws on the first failed condition, so the checks list holds only passed messages, in the
    ''' order they ran.
    ''' </summary>
    Private Sub Verify(condition As Boolean, message As String, checks As List(Of String))
        If Not condition Then
            Throw New InvalidOperationException(message)
        End If
        checks.Add(message)
    End Sub
End Module
