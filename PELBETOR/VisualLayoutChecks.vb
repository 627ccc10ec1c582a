' Checks that the fit form (ajusteGrafica) and the scientific form (parámetrosDifusion) lay out
' correctly at several fixed window sizes while their bound data stays bit-for-bit unchanged.
' Private tables, grids and controls are reached by reflection through Member. DataTables and
' plotted curves are reduced to SHA-256 fingerprints before resizing and compared again after each
' viewport. RunFitWorkspaceAudit counts every check and collects failures into a JSON report, then
' throws at the end; Run calls it first and then uses Require, which stops at the first failure.
' Both restore the original sizes and window states in Finally blocks.
Imports System.Reflection

Public Module VisualLayoutChecks

    ''' <summary>
    ''' Instance members of any visibility, so designer-generated private fields are found; static
    ''' members are not searched.
    ''' </summary>
    Private ReadOnly Flags As BindingFlags =
        BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' Returns the same anonymous result object that is written to fit-workspace-result.json. If
    ''' any check failed, it throws after the JSON has been written. requireTainhe adds checks that
    ''' are specific to one dataset: exact row counts and the grouping of observations.
    ''' </summary>
    Public Function RunFitWorkspaceAudit(
            fit As ajusteGrafica,
            outputDir As String,
            Optional requireTainhe As Boolean = False) As Object

        ' A disposed form is rejected the same way as Nothing, because the resizing and reflection
        ' below need a live form.
        If fit Is Nothing OrElse fit.IsDisposed Then Throw New ArgumentNullException(NameOf(fit))
        ' GetFullPath resolves a relative path against the current directory, so the screenshots
        ' and the JSON land in one absolute folder.
        outputDir = IO.Path.GetFullPath(outputDir)
        IO.Directory.CreateDirectory(outputDir)

        Dim originalSize = fit.ClientSize
        Dim originalWindowState = fit.WindowState
        ' These lookups run before the Try block, so a missing member (MissingMemberException) or
        ' a wrong type (InvalidCastException) escapes directly, with no JSON written and no timers
        ' touched.
        Dim coefficients = DirectCast(Member(fit, "odtPuntos"), DataTable)
        Dim observations = DirectCast(Member(fit, "odtDatos"), DataTable)
        Dim dgvPoints = DirectCast(Member(fit, "dgvPuntos"), DataGridView)
        Dim dgvObservations = DirectCast(Member(fit, "dgvDatos"), DataGridView)
        Dim curve = DirectCast(Member(fit, "zgcGrafica"), ModernPlotControl)
        ' Baseline fingerprints; every viewport and the final post-restore check compare against
        ' these exact strings.
        Dim coefficientHash = Snapshot(coefficients)
        Dim observationHash = Snapshot(observations)
        Dim curveHash = FitCurveSnapshot(curve)
        Dim selectedCell = SelectedFitCell(dgvPoints)
        ' The DataSource references are kept so that ReferenceEquals can later detect a rebind,
        ' even a rebind to an equal-content copy.
        Dim pointSource = dgvPoints.DataSource
        Dim observationSource = dgvObservations.DataSource
        Dim pointColumns = dgvPoints.ColumnCount
        Dim observationColumns = dgvObservations.ColumnCount
        Dim failures As New List(Of String)
        Dim checks = 0
        Dim summaries As New List(Of Object)
        ' Maps each timer to its Enabled state before it is stopped, so that Finally re-enables
        ' only the timers that were running. Stopping them keeps tick handlers from running during
        ' the DoEvents pumping below and changing data or layout.
        Dim suspendedTimers As New Dictionary(Of Timer, Boolean)

        ' Only fields whose declared type is Timer or derived from it are considered; a timer held
        ' in a property or a collection is left running.
        For Each field In fit.GetType().GetFields(Flags)
            If GetType(Timer).IsAssignableFrom(field.FieldType) Then
                Dim fieldTimer = TryCast(field.GetValue(fit), Timer)
                If fieldTimer IsNot Nothing Then
                    suspendedTimers(fieldTimer) = fieldTimer.Enabled
                    fieldTimer.Stop()
                End If
            End If
        Next

        ' Any exception inside the audit is recorded as a failure text instead of propagating. The
        ' remaining viewports are skipped, but the restore, the final check and the JSON still
        ' happen.
        Try
            Audit(coefficients.Rows.Count > 0 AndAlso observations.Rows.Count > 0,
                  "The restored fit contains observations and coefficients",
                  failures, checks)

            If requireTainhe Then
                Audit(coefficients.Rows.Count = 2 AndAlso observations.Rows.Count = 46,
                      "Tainhe 317 contains two signals and 46 observations",
                      failures, checks)
                ' Observations are grouped by column 0 as an Int32 and column 7 is read as a
                ' Boolean. For example, 46 rows split 23/23 with every column-7 value True passes,
                ' while a 24/22 split or a single False fails. A value that cannot be converted
                ' throws and is recorded as a failure.
                Dim groups = observations.Rows.Cast(Of DataRow)() _
                    .GroupBy(Function(row) Convert.ToInt32(row(0), Globalization.CultureInfo.InvariantCulture)) _
                    .ToArray()
                Audit(groups.Length = 2 AndAlso groups.All(Function(group) group.Count() = 23 AndAlso
                          group.All(Function(row) Convert.ToBoolean(row(7), Globalization.CultureInfo.InvariantCulture))),
                      "Tainhe retains 23 included observations for each signal",
                      failures, checks)
            End If

            ' Normal state is set so that the ClientSize assignments can take effect; the first
            ' audit of each viewport confirms that they did.
            fit.WindowState = FormWindowState.Normal
            Dim viewportSizes = {
                New Size(1400, 900),
                New Size(1280, 780),
                New Size(1024, 680)}

            For Each viewport In viewportSizes
                fit.ClientSize = viewport
                fit.PerformLayout()
                ' PerformLayout followed by DoEvents lets pending layout and paint messages run
                ' before anything is measured.
                Application.DoEvents()
                Dim prefix = "fit " & viewport.Width.ToString(Globalization.CultureInfo.InvariantCulture) &
                             "x" & viewport.Height.ToString(Globalization.CultureInfo.InvariantCulture)

                Audit(fit.ClientSize = viewport,
                      prefix & ": requested client size is honoured",
                      failures, checks)
                ' The larger of the two limits wins. At 1024 wide the graph needs at least 512
                ' pixels; at 1400 wide it needs at least 700.
                Audit(curve.ClientSize.Width >= 400 AndAlso
                      curve.ClientSize.Width >= fit.ClientSize.Width * 0.5,
                      prefix & ": graph occupies at least half the client width and at least 400px",
                      failures, checks)
                Audit(curve.ClientSize.Height >= 130,
                      prefix & ": graph retains a readable vertical viewport",
                      failures, checks)
                AuditFullyVisible(curve, fit, prefix, failures, checks)

                For Each grid In {dgvPoints, dgvObservations}
                    AuditFullyVisible(grid, fit, prefix, failures, checks)
                    AuditGridColumns(grid, prefix, failures, checks)
                Next

                ' The column count must match the count captured before resizing and be at least
                ' 12. The loop below then requires columns 0–6 visible and every later column
                ' hidden.
                Audit(dgvPoints.ColumnCount = pointColumns AndAlso pointColumns >= 12,
                      prefix & ": all original signal columns remain in the grid",
                      failures, checks)
                Audit(dgvObservations.ColumnCount = observationColumns,
                      prefix & ": original point columns remain in the grid",
                      failures, checks)
                For index = 0 To dgvPoints.ColumnCount - 1
                    Audit(dgvPoints.Columns(index).Visible = (index < 7),
                          prefix & ": signal column " & index.ToString(Globalization.CultureInfo.InvariantCulture) &
                          " has the intended primary/detail visibility",
                          failures, checks)
                Next

                ' Only columns 0 and 1 of each data row are inspected, using the style they
                ' actually inherit.
                For Each row As DataGridViewRow In dgvPoints.Rows
                    If Not row.IsNewRow Then
                        For Each column In {0, 1}
                            Dim style = row.Cells(column).InheritedStyle
                            Dim background = style.BackColor
                            Dim foreground = style.ForeColor
                            Dim cell = prefix & ": restored visibility/model cell row " &
                                       row.Index.ToString(Globalization.CultureInfo.InvariantCulture) &
                                       " column " & column.ToString(Globalization.CultureInfo.InvariantCulture)
                            ' Masking with &HFFFFFF drops alpha, so an unset Color.Empty (ARGB 0)
                            ' and any black of any opacity both fail.
                            Audit((background.ToArgb() And &HFFFFFF) <> 0,
                                  cell & " does not inherit a black background",
                                  failures, checks)
                            ' The contrast check is skipped when either colour is unset. Only RGB
                            ' is compared, so, for example, opaque white text on a
                            ' half-transparent white background counts as indistinct.
                            If Not background.IsEmpty AndAlso Not foreground.IsEmpty Then _
                                Audit((background.ToArgb() And &HFFFFFF) <>
                                      (foreground.ToArgb() And &HFFFFFF),
                                      cell & " keeps foreground distinct from its background",
                                      failures, checks)
                        Next
                    End If
                Next

                Audit(dgvObservations.Columns.Cast(Of DataGridViewColumn)().Count(Function(column) column.Visible) = 3,
                      prefix & ": gradient, attenuation and inclusion are the three visible point columns",
                      failures, checks)
                ' Row placement is checked only while the grid holds at most two rows, counting
                ' the new row. With cutOverflow False, a row that is not displayed yields a
                ' zero-height rectangle and fails. A displayed row must lie below the header and
                ' end at least one pixel inside the client area. CurrentCell is never changed
                ' here, which keeps the selection audit below valid.
                If dgvPoints.Rows.Count <= 2 Then
                    For Each row As DataGridViewRow In dgvPoints.Rows
                        If Not row.IsNewRow Then
                            Dim rowRect = dgvPoints.GetRowDisplayRectangle(row.Index, False)
                            Audit(rowRect.Height > 0 AndAlso
                                  rowRect.Top >= dgvPoints.ColumnHeadersHeight AndAlso
                                  rowRect.Bottom <= dgvPoints.ClientSize.Height - 1,
                                  prefix & ": signal row " & row.Index.ToString(Globalization.CultureInfo.InvariantCulture) &
                                  " is fully visible without moving CurrentCell",
                                  failures, checks)
                        End If
                    Next
                End If

                ' A single TextBoxBase named FitProjectName is preferred. Zero matches, several
                ' matches or a different type all fall back to the text box hosted by the
                ' tstb_NombreProyecto tool-strip item.
                Dim projectControls = fit.Controls.Find("FitProjectName", True)
                Dim projectText As TextBoxBase = Nothing
                If projectControls.Length = 1 Then projectText = TryCast(projectControls(0), TextBoxBase)
                If projectText Is Nothing Then _
                    projectText = DirectCast(Member(fit, "tstb_NombreProyecto"), ToolStripTextBox).TextBox
                AuditFullyVisible(projectText, fit, prefix, failures, checks)
                Dim projectNameWidth = TextRenderer.MeasureText(
                    projectText.Text,
                    projectText.Font,
                    Size.Empty,
                    TextFormatFlags.NoPadding Or TextFormatFlags.SingleLine).Width
                ' Available width is the client width minus horizontal padding and a fixed 6-pixel
                ' allowance, floored at 0; for example, 200 − 4 − 6 = 190.
                Dim projectAvailableWidth = Math.Max(0, projectText.ClientSize.Width - projectText.Padding.Horizontal - 6)
                Audit(projectNameWidth <= projectAvailableWidth,
                      prefix & ": complete project name fits without truncation",
                      failures, checks)

                ' Every visible Label at any depth under any control named FitMetrics is checked:
                ' first for full visibility, then for single-line text fitting inside its padded
                ' client area.
                For Each metric In fit.Controls.Find("FitMetrics", True).
                    SelectMany(Function(parent) Descendants(parent))
                    If TypeOf metric Is Label AndAlso metric.Visible Then
                        AuditFullyVisible(metric, fit, prefix, failures, checks)
                        ' Both dimensions are floored at 1 so that a tiny or collapsed label still
                        ' gets a positive proposed size, and its text is then reported as not
                        ' fitting.
                        Dim available As New Size(
                            Math.Max(1, metric.ClientSize.Width - metric.Padding.Horizontal),
                            Math.Max(1, metric.ClientSize.Height - metric.Padding.Vertical))
                        Dim requested = TextRenderer.MeasureText(
                            metric.Text,
                            metric.Font,
                            available,
                            TextFormatFlags.NoPadding Or TextFormatFlags.SingleLine)
                        Audit(requested.Width <= available.Width AndAlso
                              requested.Height <= available.Height,
                              prefix & ": complete metric text fits in " & metric.Name,
                              failures, checks)
                    End If
                Next

                ' The fingerprints are re-checked at every viewport, so a data change is reported
                ' against the viewport where it first appears.
                Audit(Snapshot(coefficients) = coefficientHash,
                      prefix & ": coefficient and statistical Double bits remain exact",
                      failures, checks)
                Audit(Snapshot(observations) = observationHash,
                      prefix & ": observations, intensities and exclusions remain exact",
                      failures, checks)
                Audit(FitCurveSnapshot(curve) = curveHash,
                      prefix & ": every curve coordinate remains exact",
                      failures, checks)
                Audit(Object.ReferenceEquals(dgvPoints.DataSource, pointSource) AndAlso
                      Object.ReferenceEquals(dgvObservations.DataSource, observationSource),
                      prefix & ": bound data sources retain their identity",
                      failures, checks)
                Audit(SelectedFitCell(dgvPoints) = selectedCell,
                      prefix & ": selected signal and cell remain unchanged",
                      failures, checks)

                ' The file name depends only on the viewport size, so repeated runs overwrite the
                ' same files.
                Dim imageName = "fit-workspace-" &
                    viewport.Width.ToString(Globalization.CultureInfo.InvariantCulture) & "x" &
                    viewport.Height.ToString(Globalization.CultureInfo.InvariantCulture) & ".png"
                Capture(fit, IO.Path.Combine(outputDir, imageName))
                ' SingleOrDefault throws when more than one control carries the name, and that
                ' exception becomes a recorded failure. A missing frame, cell (0,0) or metrics
                ' panel is summarised as "missing" or as an empty array.
                Dim frame = TryCast(fit.Controls.Find("FitStudioFrame", True).SingleOrDefault(), TableLayoutPanel)
                Dim controlPanel = If(frame Is Nothing, Nothing, frame.GetControlFromPosition(0, 0))
                Dim metrics = fit.Controls.Find("FitMetrics", True).SingleOrDefault()
                summaries.Add(New With {
                    .client = fit.ClientSize.ToString(),
                    .frameRowHeights = If(frame Is Nothing, New Integer() {}, frame.GetRowHeights()),
                    .headerClient = If(controlPanel Is Nothing, "missing", controlPanel.ClientSize.ToString()),
                    .metricsClient = If(metrics Is Nothing, "missing", metrics.ClientSize.ToString()),
                    .plot = curve.ClientSize.ToString(),
                    .plotWidthRatio = curve.ClientSize.Width / fit.ClientSize.Width,
                    .signalGrid = dgvPoints.ClientSize.ToString(),
                    .pointGrid = dgvObservations.ClientSize.ToString(),
                    .visibleSignalRows = dgvPoints.DisplayedRowCount(False),
                    .selectedCell = SelectedFitCell(dgvPoints),
                    .projectRequiredWidth = projectNameWidth,
                    .projectAvailableWidth = projectAvailableWidth,
                    .screenshot = imageName})
            Next
        Catch ex As Exception
            failures.Add(ex.ToString())
        Finally
            ' Size and window state are restored and laid out before the timers are re-enabled, so
            ' no tick runs against a resized form.
            fit.ClientSize = originalSize
            fit.WindowState = originalWindowState
            fit.PerformLayout()
            Application.DoEvents()
            For Each entry In suspendedTimers
                entry.Key.Enabled = entry.Value
            Next
        End Try

        ' Counted as one more check. It confirms that the restored layout did not disturb the
        ' data, independently of the per-viewport checks.
        Audit(Snapshot(coefficients) = coefficientHash AndAlso
              Snapshot(observations) = observationHash AndAlso
              FitCurveSnapshot(curve) = curveHash,
              "Returning to the original viewport preserves every coefficient, observation and plotted coordinate",
              failures, checks)
        Dim result = New With {
            .name = "Restored fit graph, complete primary columns and data preservation",
            .passed = failures.Count = 0,
            .checks = checks,
            .realTainhe317 = requireTainhe,
            .signals = coefficients.Rows.Count,
            .observations = observations.Rows.Count,
            .beforeFitSha256 = coefficientHash,
            .beforeObservationsSha256 = observationHash,
            .beforeCurveSha256 = curveHash,
            .viewports = summaries,
            .failures = failures,
            .scope = "Presentation and exact in-memory preservation after restoration. No save, " &
                     "point exclusion, model change, original database write or new scientific calculation is invoked."
        }
        ' MaxJsonLength is raised to its maximum so that long failure texts do not break
        ' serialisation. UTF8Encoding(False) writes the file without a byte-order mark.
        IO.File.WriteAllText(
            IO.Path.Combine(outputDir, "fit-workspace-result.json"),
            (New Web.Script.Serialization.JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}).Serialize(result),
            New Text.UTF8Encoding(False))
        ' The exception message carries at most the first 12 failures; the complete list is in the
        ' JSON file.
        If failures.Count > 0 Then _
            Throw New InvalidOperationException("Restored fit viewport QA: " & String.Join(" | ", failures.Take(12).ToArray()))
        Return result
    End Function

    ''' <summary>
    ''' checks is passed ByRef so the caller's counter increases on every call, whether the check
    ''' passes or fails.
    ''' </summary>
    Private Sub Audit(condition As Boolean, message As String, failures As List(Of String), ByRef checks As Integer)
        checks += 1
        If Not condition Then failures.Add(message)
    End Sub

    ''' <summary>
    ''' The control's client rectangle, in screen coordinates, is clipped by each ancestor's client
    ''' rectangle, stopping at the form. The control passes when at most 1 pixel is lost in each
    ''' direction. For example, a 300×100 control clipped by 2 pixels at the bottom has a visible
    ''' height of 98, which is below 99, so it fails.
    ''' </summary>
    Private Sub AuditFullyVisible(control As Control, form As Form, label As String,
                                  failures As List(Of String), ByRef checks As Integer)
        Dim screen = control.RectangleToScreen(control.ClientRectangle)
        Dim visible = screen
        Dim parent = control.Parent
        Do While parent IsNot Nothing
            visible.Intersect(parent.RectangleToScreen(parent.ClientRectangle))
            If parent Is form Then Exit Do
            parent = parent.Parent
        Loop
        Audit(control.Visible AndAlso screen.Width > 0 AndAlso screen.Height > 0 AndAlso
              visible.Width >= screen.Width - 1 AndAlso
              visible.Height >= screen.Height - 1,
              label & ": full viewport is visible for " & control.Name, failures, checks)
    End Sub

    Private Sub AuditGridColumns(grid As DataGridView, label As String,
                                 failures As List(Of String), ByRef checks As Integer)
        ' The usable width excludes the row headers and any visible vertical scroll bar that the
        ' grid holds among its child controls.
        Dim availableWidth = grid.ClientSize.Width - If(grid.RowHeadersVisible, grid.RowHeadersWidth, 0)
        For Each child As Control In grid.Controls
            If TypeOf child Is VScrollBar AndAlso child.Visible Then availableWidth -= child.Width
        Next
        Dim visibleWidth = 0
        For Each column As DataGridViewColumn In grid.Columns
            If Not column.Visible Then Continue For
            visibleWidth += column.Width
            Dim headerStyle = column.HeaderCell.InheritedStyle
            ' The column header's inherited style may carry no font, in which case the grid's own
            ' font is measured.
            Dim headerFont = If(headerStyle.Font, grid.Font)
            Dim headerWidth = TextRenderer.MeasureText(
                column.HeaderText, headerFont, Size.Empty,
                TextFormatFlags.HidePrefix Or TextFormatFlags.NoPadding Or TextFormatFlags.SingleLine).Width
            ' A header needs its text width plus padding plus 6 pixels. For example, a 100-pixel
            ' column with 4 pixels of padding allows 90 pixels of text.
            Audit(headerWidth <= column.Width - headerStyle.Padding.Horizontal - 6,
                  label & ": header fits " & grid.Name & "/" & column.Name,
                  failures, checks)
            For Each row As DataGridViewRow In grid.Rows
                If row.IsNewRow Then Continue For
                Dim cell = row.Cells(column.Index)
                ' Check-box and image cells carry no text to measure, so they are skipped.
                If TypeOf cell Is DataGridViewCheckBoxCell OrElse TypeOf cell Is DataGridViewImageCell Then Continue For
                Dim formatted = Convert.ToString(cell.FormattedValue, Globalization.CultureInfo.CurrentCulture)
                Dim style = cell.InheritedStyle
                Dim requested = TextRenderer.MeasureText(
                    formatted, If(style.Font, grid.Font), Size.Empty,
                    TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding)
                ' Combo-box cells lose a further 20 pixels, so a 100-pixel column with 4 pixels of
                ' padding leaves 70 pixels for their text.
                Dim available = column.Width - style.Padding.Horizontal - 6 -
                    If(TypeOf cell Is DataGridViewComboBoxCell, 20, 0)
                Audit(requested.Width <= available,
                      label & ": formatted value fits " & grid.Name & "/" & column.Name & "/row " & row.Index.ToString(Globalization.CultureInfo.InvariantCulture),
                      failures, checks)
            Next
        Next
        ' Two conditions must hold together: the visible columns must fit within the usable width,
        ' and the grid must not be scrolled horizontally.
        Audit(visibleWidth <= availableWidth AndAlso grid.HorizontalScrollingOffset = 0,
              label & ": all visible columns fit without horizontal scrolling in " & grid.Name,
              failures, checks)
    End Sub

    ''' <summary>
    ''' Depth-first, parent before children, over every nested level; the starting control itself is
    ''' not included.
    ''' </summary>
    Private Function Descendants(parent As Control) As IEnumerable(Of Control)
        Dim result As New List(Of Control)
        For Each child As Control In parent.Controls
            result.Add(child)
            result.AddRange(Descendants(child))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Produces "row:column", or "none" when no cell is current, so that values captured at
    ''' different times can be compared as strings.
    ''' </summary>
    Private Function SelectedFitCell(grid As DataGridView) As String
        If grid.CurrentCell Is Nothing Then Return "none"
        Return grid.CurrentCell.RowIndex.ToString(Globalization.CultureInfo.InvariantCulture) & ":" &
            grid.CurrentCell.ColumnIndex.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Records the curve count, and for each curve its type name, point count and the raw bits of
    ''' X, Y and Z. Comparing raw bits means −0.0 and 0.0, or different NaN payloads, count as
    ''' changes. Labels and styling are not included. The result is lowercase hex without dashes.
    ''' </summary>
    Private Function FitCurveSnapshot(plot As ModernPlotControl) As String
        Using stream As New IO.MemoryStream()
            Using writer As New IO.BinaryWriter(stream, System.Text.Encoding.UTF8, True)
                writer.Write(plot.GraphPane.CurveList.Count)
                For Each curve In plot.GraphPane.CurveList
                    writer.Write(curve.GetType().FullName)
                    writer.Write(curve.Points.Count)
                    For index = 0 To curve.Points.Count - 1
                        Dim pair = curve.Points(index)
                        writer.Write(BitConverter.DoubleToInt64Bits(pair.X))
                        writer.Write(BitConverter.DoubleToInt64Bits(pair.Y))
                        writer.Write(BitConverter.DoubleToInt64Bits(pair.Z))
                    Next
                Next
                ' Flush pushes the writer's buffered bytes into the stream before ToArray reads
                ' it.
                writer.Flush()
                Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
                    Dim hash = sha.ComputeHash(stream.ToArray())
                    Return BitConverter.ToString(hash).Replace("-", "").ToLowerInvariant()
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Any failed Require, or an exception from the nested RunFitWorkspaceAudit, captures
    ''' layout-failure.png and then rethrows. The returned object is built only when every check has
    ''' passed, so its passed and unchanged flags are fixed at True.
    ''' </summary>
    Public Function Run(fit As ajusteGrafica, scientific As parámetrosDifusion, outputDir As String) As Object
        IO.Directory.CreateDirectory(outputDir)
        Dim originalFitSize = fit.Size
        Dim originalScientificSize = scientific.Size
        Dim originalFitWindowState = fit.WindowState
        Dim originalScientificWindowState = scientific.WindowState
        Dim originalScientificTab = scientific.ScientificWorkspaceTabs.SelectedIndex
        Dim coefficients = DirectCast(Member(fit, "odtPuntos"), DataTable)
        Dim observations = DirectCast(Member(fit, "odtDatos"), DataTable)
        Dim coefficientHash = Snapshot(coefficients)
        Dim observationHash = Snapshot(observations)
        Dim summaries As New List(Of String)
        Dim responsiveSummary As Object = Nothing
        Try
            ' Runs before any resizing done here, so the nested audit sees the forms exactly as
            ' the caller left them. It writes its output into a fit-workspace subfolder.
            responsiveSummary = RunFitWorkspaceAudit(
                fit, IO.Path.Combine(outputDir, "fit-workspace"), False)
            For Each viewport In {New Size(1280, 700), New Size(1024, 680)}
                fit.WindowState = FormWindowState.Normal
                scientific.WindowState = FormWindowState.Normal
                ' Unlike the nested audit, this sets the fit form's outer Size, borders included;
                ' the scientific form is sized by ClientSize.
                fit.Size = viewport
                ' The scientific client area is 1280×780 when the fit viewport is at least 1280
                ' wide, and 1240×780 otherwise; for example, 1024 leads to 1240×780.
                Dim scientificViewport = New Size(
                    If(viewport.Width >= 1280, 1280, 1240), 780)
                scientific.ClientSize = scientificViewport
                fit.PerformLayout()
                scientific.PerformLayout()
                Application.DoEvents()
                ' The fit form's outer size must not exceed the request, so a minimum size larger
                ' than the viewport makes this fail.
                Require(fit.Width <= viewport.Width AndAlso fit.Height <= viewport.Height,
                        "Fit window supports " & viewport.ToString())
                Require(scientific.ClientSize = scientificViewport,
                        "Scientific window supports its complete-dashboard viewport " & scientificViewport.ToString())
                For Each tableName In {"dgvPuntos", "dgvDatos"}
                    Dim table = DirectCast(Member(fit, tableName), DataGridView)
                    ' Reach selects the enclosing tabs and scrolls the grid into view before its
                    ' client size is checked.
                    Reach(table)
                    Require(table.ClientSize.Width >= 200 AndAlso
                            table.ClientSize.Height >= 90,
                            "Editable fit table retains a usable viewport: " & tableName)
                    Require(table.DataSource IsNot Nothing,
                            "Fit table retains its real bound data: " & tableName)
                Next
                Reach(DirectCast(Member(fit, "btnCancelar"), Control))
                Capture(fit, IO.Path.Combine(
                        outputDir, "fit-" & viewport.Width.ToString(Globalization.CultureInfo.InvariantCulture) & ".png"))

                ' Each of the three scientific workspace pages is selected in turn and its own
                ' controls are reached. Button4 is checked on every page, and a screenshot named
                ' science-{page}-{width}.png is taken.
                For page = 0 To 2
                    scientific.SelectScientificWorkspace(page)
                    Application.DoEvents()
                    Select Case page
                        Case 0
                            For Each name In {"cbxDNombre", "cbxNucleo", "btnSeleccionarM", "dgvPendiente", "dgvD"}
                                Dim target = DirectCast(Member(scientific, name), Control)
                                Reach(target)
                                If TypeOf target Is DataGridView Then
                                    Require(target.ClientSize.Height >= 90,
                                            "Scientific table shows data rows below its header: " & name)
                                End If
                            Next
                        Case 1
                            For Each name In {"txtP", "txtQ", "txtResfera", "txtCilindroa",
                                              "txtCilindrob", "txtElipsoidea", "txtElipsoideb"}
                                Reach(DirectCast(Member(scientific, name), Control))
                            Next
                        Case 2
                            Reach(DirectCast(Member(scientific, "txtrd"), Control))
                    End Select
                    Reach(DirectCast(Member(scientific, "Button4"), Control))
                    Capture(scientific, IO.Path.Combine(
                            outputDir, "science-" & page.ToString(Globalization.CultureInfo.InvariantCulture) &
                            "-" & viewport.Width.ToString(Globalization.CultureInfo.InvariantCulture) & ".png"))
                Next

                ' The fingerprints are checked once per viewport, after all page switching, so
                ' navigation side effects are included.
                Require(Snapshot(coefficients) = coefficientHash,
                        "Resizing and scientific navigation preserve every original fitted value")
                Require(Snapshot(observations) = observationHash,
                        "Resizing and scientific navigation preserve intensity, gradient and inclusion values")
                summaries.Add("fit outer=" & viewport.ToString() & "; science client=" & scientificViewport.ToString())
            Next

            Return New With {
                .name = "Responsive visual layout preserves fitted values and point inclusion",
                .passed = True,
                .viewports = summaries,
                .fittedDataUnchanged = True,
                .attenuationAndInclusionsUnchanged = True,
                .fitWorkspace = responsiveSummary,
                .synthetic = True
            }
        Catch
            ' Only the scientific form is captured on failure. Throw with no operand rethrows the
            ' original exception and keeps its stack.
            Capture(scientific, IO.Path.Combine(outputDir, "layout-failure.png"))
            Throw
        Finally
            ' Sizes, window states and the selected tab are restored whether the checks pass or throw.
            fit.Size = originalFitSize
            scientific.Size = originalScientificSize
            fit.WindowState = originalFitWindowState
            scientific.WindowState = originalScientificWindowState
            scientific.SelectScientificWorkspace(originalScientificTab)
        End Try
    End Function

    ''' <summary>
    ''' Works in three phases. First, every TabPage ancestor is selected in its TabControl, which
    ''' handles nested tabs. Next, every AutoScroll ancestor is scrolled so the control lies
    ''' vertically inside it. Finally, the control's screen rectangle is clipped by all ancestors up
    ''' to the top-level window and the visible part is checked.
    ''' </summary>
    Private Sub Reach(control As Control)
        Dim current = control.Parent
        Do While current IsNot Nothing
            Dim page = TryCast(current, TabPage)
            If page IsNot Nothing AndAlso TypeOf page.Parent Is TabControl Then
                DirectCast(page.Parent, TabControl).SelectedTab = page
            End If
            current = current.Parent
        Loop
        Application.DoEvents()
        Require(control.Visible AndAlso control.Width > 0 AndAlso control.Height > 0,
                "Control remains accessible: " & control.Name)

        current = control.Parent
        Do While current IsNot Nothing
            Dim scrollable = TryCast(current, ScrollableControl)
            If scrollable IsNot Nothing AndAlso scrollable.AutoScroll Then
                scrollable.ScrollControlIntoView(control)
                Dim location = scrollable.PointToClient(control.PointToScreen(Point.Empty))
                ' AutoScrollPosition reads back as negative offsets but is set with positive ones,
                ' hence the sign changes. For example, scrolled to 100 with the control at client
                ' Y −30 gives 70. With the control at 500, height 40 and a client height of 480,
                ' it gives 100 + 60 = 160. Negative results clamp to 0, and the horizontal offset
                ' is kept.
                Dim yPos = -scrollable.AutoScrollPosition.Y
                If location.Y < 0 Then
                    yPos += location.Y
                ElseIf location.Y + control.Height > scrollable.ClientSize.Height Then
                    yPos += location.Y + control.Height - scrollable.ClientSize.Height
                End If
                scrollable.AutoScrollPosition = New Point(-scrollable.AutoScrollPosition.X, Math.Max(0, yPos))
            End If
            current = current.Parent
        Loop
        Application.DoEvents()

        Dim rect = control.RectangleToScreen(control.ClientRectangle)
        current = control.Parent
        Do While current IsNot Nothing
            rect.Intersect(current.RectangleToScreen(current.ClientRectangle))
            current = current.Parent
        Loop
        ' Text boxes, combo boxes and buttons must be visible to within 2 pixels in each
        ' direction.
        If TypeOf control Is TextBox OrElse TypeOf control Is ComboBox OrElse TypeOf control Is Button Then
            Require(rect.Height >= control.ClientSize.Height - 2 AndAlso
                    rect.Width >= control.ClientSize.Width - 2,
                    "Input/action is fully reachable: " & control.Name &
                    " actual=" & control.ClientSize.ToString() & " visible=" & rect.Size.ToString())
        Else
            ' Any other control needs only a useful part visible. For example, a 300×60 grid needs
            ' a visible height of 58 and a visible width of 200.
            Require(rect.Height >= Math.Min(90, control.ClientSize.Height - 2) AndAlso
                    rect.Width >= Math.Min(200, control.ClientSize.Width - 2),
                    "Bound table is reachable: " & control.Name)
        End If
    End Sub

    ''' <summary>
    ''' Encodes the row count, the column count and every cell tagged by its kind. Doubles are
    ''' written as raw bits, byte arrays as length plus content, and other values as type name plus
    ''' invariant text. Column names and schema are not hashed. The result is dash-separated
    ''' uppercase hex, so it is only ever compared with other Snapshot results.
    ''' </summary>
    Private Function Snapshot(table As DataTable) As String
        Using stream As New IO.MemoryStream()
            Using writer As New IO.BinaryWriter(stream, System.Text.Encoding.UTF8, True)
                writer.Write(table.Rows.Count)
                writer.Write(table.Columns.Count)
                For Each row As DataRow In table.Rows
                    For Each item In row.ItemArray
                        If Convert.IsDBNull(item) Then
                            writer.Write("<DBNull>")
                        ElseIf TypeOf item Is Double Then
                            writer.Write("Double")
                            writer.Write(BitConverter.DoubleToInt64Bits(DirectCast(item, Double)))
                        ElseIf TypeOf item Is Byte() Then
                            Dim bytes = CType(item, Byte())
                            writer.Write("Byte[]")
                            writer.Write(bytes.Length)
                            writer.Write(bytes)
                        Else
                            writer.Write(item.GetType().FullName)
                            writer.Write(Convert.ToString(item, Globalization.CultureInfo.InvariantCulture))
                        End If
                    Next
                Next
                writer.Flush()
                Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
                    Return BitConverter.ToString(sha.ComputeHash(stream.ToArray()))
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A field is tried before a property of the same name. If neither exists,
    ''' MissingMemberException names the runtime type.
    ''' </summary>
    Private Function Member(instance As Object, name As String) As Object

        Dim field = instance.GetType().GetField(name, Flags)
        If field IsNot Nothing Then Return field.GetValue(instance)

        Dim [property] = instance.GetType().GetProperty(name, Flags)
        If [property] IsNot Nothing Then Return [property].GetValue(instance, Nothing)

        Throw New MissingMemberException(instance.GetType().FullName, name)
    End Function

    Private Sub Capture(form As Form, filename As String)
        ' Refresh repaints the form synchronously, so the bitmap reflects the latest layout. The
        ' bitmap covers the whole outer form, borders included, and an existing file of the same
        ' name is overwritten.
        form.Refresh()
        Using bitmap As New Bitmap(form.Width, form.Height)
            form.DrawToBitmap(bitmap, New Rectangle(Point.Empty, form.Size))
            bitmap.Save(filename, Imaging.ImageFormat.Png)
        End Using
    End Sub

    ''' <summary>
    ''' Throws on the first false condition, unlike Audit, so nothing after a failed Require runs.
    ''' </summary>
    Private Sub Require(condition As Boolean, message As String)
        If Not condition Then Throw New InvalidOperationException("Visual layout QA: " & message)
    End Sub
End Module
