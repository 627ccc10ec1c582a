' Runs automated typography and layout checks over the application's forms, and writes JSON
' results and PNG captures to an output folder. Run themes the three workflow forms passed in and
' a fixed list of dialogs created by reflection. It then hands each one to CheckWindow and
' CheckTabHeaders, and hands the two analysis forms to CheckAnalysisViewports; these helpers
' measure fonts, bounds and rendered text with TextRenderer and pixel counts. Every helper shares
' one failures list and a ByRef check counter through Assert, so results accumulate instead of
' stopping at the first problem. InputFingerprint is taken before and after each theming or
' resizing step to confirm that visible values and bound data sources did not change.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Script.Serialization

Public Module TypographyChecks

    ''' <summary>
    ''' Used with GetFields to reach Timer fields whatever their access level; only instance fields
    ''' are examined, so shared timers are not found.
    ''' </summary>
    Private ReadOnly Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
    ''' <summary>
    ''' Dialog type names, resolved as PELBETOR.&lt;name&gt; in the assembly of Form1. All 26 are
    ''' constructed, and the 8 that are also in PreviewNames are shown, so 26 - 8 = 18 are checked
    ''' from the constructor alone; that matches the auxiliaryConstructorOnlyForms figure in the
    ''' report.
    ''' </summary>
    Private ReadOnly AuxiliaryNames As String() = {"ConfiguracionAplicacion", "nuevoLogotipo", "nuevoNucleo", "nuevoPatron", "nuevaViscosidad",
                                                   "secuenciasPropias", "seleccionarCarpetas", "sobrePELBETOR", "sobreNosotros",
                                                   "opcionesInformaGrafica", "opcionesInformeDifusion", "opcionesInformeGraficapdf",
                                                   "visorPDF", "gestionDatos", "_gestionDatos", "gestionProyectos", "verPatron",
                                                   "verViscosidad", "_Comparación", "_Missecuencias", "_Mispaths", "_Patrones",
                                                   "_Nucleos", "_Viscosidades", "_Proyectos", "CargarIdiomas"}
    ''' <summary>
    ''' Ordinal set of the dialogs that Run actually shows, which runs their Load event; a name that
    ''' differs only in case falls into the constructor-only branch.
    ''' </summary>
    Private ReadOnly PreviewNames As New HashSet(Of String)(StringComparer.Ordinal) From {
        "ConfiguracionAplicacion", "nuevoNucleo", "nuevoPatron", "nuevaViscosidad", "secuenciasPropias",
        "seleccionarCarpetas", "opcionesInformeDifusion", "visorPDF"
    }

    ''' <summary>
    ''' Checks the three given forms, then the analysis viewports, then every auxiliary dialog, and
    ''' writes typography-result.json under outputDir. Returns the anonymous result object when all
    ''' checks pass. Otherwise it throws InvalidOperationException listing up to the first 12
    ''' failures, after the JSON has already been written.
    ''' </summary>
    Public Function Run(main As Form1, fit As ajusteGrafica, scientific As parámetrosDifusion, outputDir As String) As Object
        Directory.CreateDirectory(outputDir)
        ' failures and count are passed by reference through every Assert below, including those
        ' made from the Load lambda, so every check lands in one tally.
        Dim failures As New List(Of String)()
        Dim count As Integer
        Dim formChecks As New List(Of Object)()
        Dim tabChecks As New List(Of Object)()
        Dim dialogImages As New List(Of String)()
        Dim dialogLabels As New List(Of String)()

        ' Per form, the fingerprint is captured before LegacyTheme.ApplyTo, layout and message
        ' pumping run, so the later comparison catches any change to inputs made by theming or by
        ' layout events.
        For Each window As Form In New Form() {main, fit, scientific}
            Dim fingerprint = InputFingerprint(window)
            LegacyTheme.ApplyTo(window)
            window.PerformLayout()
            Application.DoEvents()
            CheckWindow(window, False, failures, count)
            Assert(InputFingerprint(window) = fingerprint,
                   window.GetType().Name & ": theming preserves existing input values and bound object identities",
                   failures, count)
            CheckTabHeaders(window, outputDir, tabChecks, failures, count)
            formChecks.Add(New With {.form = window.GetType().Name, .mode = "existing isolated workflow", .inputFingerprint = fingerprint})
        Next

        ' Runs after the forms were themed above, so the viewport checks measure themed geometry;
        ' its own JSON goes into a subfolder. If it throws, Run stops here and
        ' typography-result.json is never written.
        Dim viewportCheck As Object = CheckAnalysisViewports(fit, scientific, Path.Combine(outputDir, "analysis-viewports"))

        For Each auxiliaryName As String In AuxiliaryNames
            Dim dialog As Form = Nothing
            Try
                ' The True argument makes GetType throw when a name does not resolve; the Catch
                ' below records that as a failure for this name and the loop continues.
                Dim dialogType = GetType(Form1).Assembly.GetType("PELBETOR." & auxiliaryName, True)
                dialog = DirectCast(Activator.CreateInstance(dialogType), Form)
                Dim baseline As String = Nothing
                Dim loaded As Boolean = False

                ' Preview branch: the dialog is shown so its Load runs. The handler is attached
                ' before Show because Show raises Load synchronously. It fingerprints the state
                ' Load has filled in before applying the theme, so the comparison isolates theming
                ' from Load's own changes.
                If PreviewNames.Contains(auxiliaryName) Then
                    AddHandler dialog.Load, Sub(sender, e)
                                                loaded = True
                                                baseline = InputFingerprint(dialog)
                                                LegacyTheme.ApplyTo(dialog)
                                                dialog.PerformLayout()
                                                Assert(InputFingerprint(dialog) = baseline,
                                                       auxiliaryName & ": post-Load theming preserves populated inputs, selections and bindings",
                                                       failures, count)
                                            End Sub
                    ' Only a ConfiguracionAplicacion instance gets idUsuario(1) before Show; every
                    ' other preview dialog is shown without this call.
                    Dim options = TryCast(dialog, ConfiguracionAplicacion)
                    If options IsNot Nothing Then options.idUsuario(1)
                    dialog.ShowInTaskbar = False
                    ' Opacity is forced to 1.0 so the dialog is rendered fully opaque when
                    ' captured later.
                    dialog.Opacity = 1.0R
                    dialog.Show(main)
                    ' Timers are stopped both before and after DoEvents. The first call catches
                    ' any enabled during Load, and the second catches any enabled while pending
                    ' messages were processed, so no tick alters the dialog during the checks.
                    StopTimers(dialog)
                    Application.DoEvents()
                    StopTimers(dialog)
                    dialog.PerformLayout()
                    ' loaded proves the handler ran; if Load never fired, baseline stays Nothing
                    ' and is recorded that way in formChecks.
                    Assert(loaded AndAlso dialog.Visible, auxiliaryName & ": audited local preview loaded from isolated QA data and is visible", failures, count)
                    CheckWindow(dialog, True, failures, count)
                    Dim image As String = "dialog-" & auxiliaryName & ".png"
                    ' Capture returns the number of dark pixels inside its inset region, and more
                    ' than 40 is taken as evidence that text or controls were drawn. The image
                    ' name is added to the report whether or not this assertion passes.
                    Assert(Capture(dialog, Path.Combine(outputDir, image)) > 40,
                           auxiliaryName & ": visible preview contains rendered controls and text rather than a blank bitmap",
                           failures, count)
                    dialogImages.Add(image)
                    dialogLabels.Add(auxiliaryName)
                    formChecks.Add(New With {.form = auxiliaryName, .mode = "audited local read-only Load and visible preview; timers stopped and no command invoked", .inputFingerprint = baseline})
                Else
                    ' Constructor-only branch: the fingerprint is taken straight after
                    ' construction and the theme is applied without Show, so Load must not run.
                    baseline = InputFingerprint(dialog)
                    ' The handler only sets loaded; it lets the assertions below prove that
                    ' theming and inspection did not raise Load.
                    AddHandler dialog.Load, Sub(sender, e) loaded = True
                    LegacyTheme.ApplyTo(dialog)
                    dialog.PerformLayout()
                    Assert(Not loaded AndAlso Not dialog.Visible,
                           auxiliaryName & ": constructor-only theme check did not run Load or display the form",
                           failures, count)
                    Assert(InputFingerprint(dialog) = baseline,
                           auxiliaryName & ": theming preserves input text, checked states, selection and data bindings",
                           failures, count)
                    CheckWindow(dialog, True, failures, count)
                    ' Repeated after CheckWindow because that inspection reads sizes and measures
                    ' text; this confirms that it did not indirectly raise Load or show the
                    ' dialog.
                    Assert(Not loaded AndAlso Not dialog.Visible,
                           auxiliaryName & ": constructor-only inspection did not run Load or show the form",
                           failures, count)
                    formChecks.Add(New With {.form = auxiliaryName, .mode = "constructor and theme only; Load intentionally not executed", .inputFingerprint = baseline})
                End If
            Catch ex As Exception
                ' Activator.CreateInstance wraps constructor exceptions in
                ' TargetInvocationException; unwrapping it reports the constructor's own exception
                ' type and message.
                Dim actual = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
                failures.Add(auxiliaryName & ": " & actual.GetType().Name & ": " & actual.Message)
            Finally
                ' Disposed on every path, including preview dialogs that were shown, so windows do
                ' not pile up across the 26 iterations.
                If dialog IsNot Nothing Then dialog.Dispose()
            End Try
        Next

        ' passed comes from the shared failures list, so a failure in any form or dialog marks the
        ' whole run as failed. The excluded and scope values are fixed text and are not computed
        ' from the checks.
        Dim checkResult = New With {
            .name = "Application typography, balanced fields and safe dialog previews",
            .passed = failures.Count = 0,
            .checks = count,
            .formsChecked = formChecks.Count,
            .forms = formChecks,
            .auxiliaryLoadEventsExecuted = dialogLabels.Count,
            .loadedLocalPreviewForms = dialogLabels,
            .auxiliaryConstructorOnlyForms = AuxiliaryNames.Length - PreviewNames.Count,
            .previews = dialogImages,
            .tabHeaderChecks = tabChecks,
            .analysisViewportChecks = viewportCheck,
            .failures = failures,
            .excluded = New String() {"InicioMNR", "inicioSesión", "licenciaPELBETOR", "frPrueba",
                                      "actualizarPELBETOR", "webBrowserPelbeTor", "waitForm"},
            .scope = "Typography of three actual isolated workflow forms, eighteen constructor-only local dialogs and eight audited local read-only Load previews using the isolated QA database. Inactive authentication, cloud/update/web and licensing paths are explicitly excluded. No save command, CRUD command, report generation or external app invoked."
        }
        ' MaxJsonLength is raised to Integer.MaxValue so a large report with many column records
        ' does not hit the serializer's default length limit.
        Dim serializer As New JavaScriptSerializer() With {.MaxJsonLength = Integer.MaxValue}
        ' UTF8Encoding(False) writes the file without a byte order mark.
        File.WriteAllText(Path.Combine(outputDir, "typography-result.json"), serializer.Serialize(checkResult), New UTF8Encoding(False))

        ' GetRange with Math.Min caps the message at 12 entries; for example, 30 failures yield
        ' the first 12 joined with " | ", and the full list stays in the JSON.
        If failures.Count > 0 Then Throw New InvalidOperationException("Typography QA: " & String.Join(" | ", failures.GetRange(0, Math.Min(12, failures.Count)).ToArray()))
        Return checkResult
    End Function

    ''' <summary>
    ''' Resizes the two analysis forms to fixed client viewports and checks that controls, text and
    ''' grid columns stay fully visible and readable. It writes viewport-result.json and one
    ''' screenshot per viewport. Size, window state, selected tab and timers are changed temporarily
    ''' and restored in Finally; after writing the JSON it throws with up to 15 failures.
    ''' </summary>
    Public Function CheckAnalysisViewports(fit As ajusteGrafica, scientific As parámetrosDifusion, outputDir As String) As Object
        Directory.CreateDirectory(outputDir)
        Dim failures As New List(Of String)()
        Dim records As New List(Of Object)()
        Dim count As Integer
        ' Geometry, state, tab and input fingerprints are captured before anything changes, so the
        ' Finally block can restore both forms whether the checks pass or throw.
        Dim originalFitSize = fit.ClientSize
        Dim originalScientificSize = scientific.ClientSize
        Dim originalFitState = fit.WindowState
        Dim originalScientificState = scientific.WindowState
        Dim originalTab = scientific.ScientificWorkspaceTabs.SelectedIndex
        Dim originalFitInputs = InputFingerprint(fit)
        Dim originalScientificInputs = InputFingerprint(scientific)
        ' Maps each distinct Timer to its Enabled value before stopping it. The ContainsKey guard
        ' matters when two fields hold the same timer: the second field would otherwise record
        ' False, since the first already stopped it, and the timer would stay disabled after the
        ' restore.
        Dim timerStates As New Dictionary(Of Timer, Boolean)()
        For Each host As Form In New Form() {fit, scientific}
            For Each field As FieldInfo In host.GetType().GetFields(Flags)
                If GetType(Timer).IsAssignableFrom(field.FieldType) Then
                    Dim timerControl = TryCast(field.GetValue(host), Timer)
                    If timerControl IsNot Nothing AndAlso Not timerStates.ContainsKey(timerControl) Then
                        timerStates(timerControl) = timerControl.Enabled
                        timerControl.Stop()
                    End If
                End If
            Next
        Next

        Try
            ' Both forms are set to Normal so that the ClientSize assignments below apply to a
            ' restored window rather than a maximized or minimized one.
            fit.WindowState = FormWindowState.Normal
            scientific.WindowState = FormWindowState.Normal
            ' Workspace 0 is selected because every diffusion check below reads TabPages(0).
            scientific.SelectScientificWorkspace(0)
            ' Three diffusion viewports, narrowing from 1280x900 to 1240x780; each is checked
            ' independently and produces its own record and screenshot.
            For Each viewport As Size In New Size() {New Size(1280, 900), New Size(1280, 780), New Size(1240, 780)}
                scientific.ClientSize = viewport
                scientific.PerformLayout()
                Application.DoEvents()
                Dim tab = scientific.ScientificWorkspaceTabs.TabPages(0)
                Dim label = "diffusion " & viewport.Width.ToString(CultureInfo.InvariantCulture) & "x" & viewport.Height.ToString(CultureInfo.InvariantCulture)
                ' Compares the actual ClientSize after layout with the requested one; a window
                ' that cannot take that size fails here.
                Assert(scientific.ClientSize = viewport, label & ": requested client viewport is supported", failures, count)
                ' The page must neither use AutoScroll nor show either scrollbar, so the whole
                ' workspace has to fit in the viewport.
                Assert(Not tab.AutoScroll AndAlso Not tab.VerticalScroll.Visible AndAlso Not tab.HorizontalScroll.Visible,
                       label & ": the whole diffusion workspace fits without a page scrollbar", failures, count)

                Dim visibleMetrics = 0
                ' Only visible labels, text boxes, combo boxes, buttons, group boxes and grids are
                ' measured. Descendants does not enter grids, so their inner controls are not
                ' measured.
                For Each c As Control In Descendants(scientific)
                    If Not c.Visible Then Continue For
                    If TypeOf c IsNot Label AndAlso TypeOf c IsNot TextBoxBase AndAlso TypeOf c IsNot ComboBox AndAlso
                       TypeOf c IsNot ButtonBase AndAlso TypeOf c IsNot GroupBox AndAlso TypeOf c IsNot DataGridView Then Continue For
                    AssertFullyVisible(c, scientific, label, failures, count)
                    CheckDisplayedText(c, label, failures, count)
                    visibleMetrics += 1
                Next

                ' Each named section must be found exactly once anywhere under the form and must
                ' be visible; zero matches and duplicate matches both fail.
                For Each sectionName As String In {"GroupBox1", "GroupBox5", "GroupBox2", "GroupBox3", "GroupBox6", "GroupBox4", "dgvPendiente", "dgvD"}
                    Dim matches = scientific.Controls.Find(sectionName, True)
                    Assert(matches.Length = 1 AndAlso matches(0).Visible, label & ": original section remains visible: " & sectionName, failures, count)
                Next

                Dim diffusionColumns As New List(Of Object)()
                For Each gridName As String In {"dgvPendiente", "dgvD"}
                    ' Find(...)(0) requires the grid to exist. If it is absent the indexing
                    ' throws, and the Finally block still restores the forms before the exception
                    ' propagates.
                    CheckReadableColumns(DirectCast(scientific.Controls.Find(gridName, True)(0), DataGridView), label, diffusionColumns, failures, count)
                Next

                ' Compares against the fingerprint taken before any resizing, so a change made at
                ' an earlier viewport also fails every later comparison.
                Assert(InputFingerprint(scientific) = originalScientificInputs,
                       label & ": resizing preserves every input value, selection and bound identity", failures, count)
                Dim image As String = "diffusion-full-" & viewport.Width.ToString(CultureInfo.InvariantCulture) & "x" & viewport.Height.ToString(CultureInfo.InvariantCulture) & ".png"
                Capture(scientific, Path.Combine(outputDir, image))
                records.Add(New With {.form = "diffusion",
                                      .requestedClientSize = viewport.ToString(),
                                      .actualClientSize = scientific.ClientSize.ToString(),
                                      .pageClientSize = tab.ClientSize.ToString(),
                                      .visibleControlsChecked = visibleMetrics,
                                      .pageHasScrollbar = tab.VerticalScroll.Visible OrElse tab.HorizontalScroll.Visible,
                                      .columns = diffusionColumns,
                                      .screenshot = image})
            Next

            ' Two fit viewports, the smaller at 1024x680; each one checks both grids and the
            ' metric labels.
            For Each viewport As Size In New Size() {New Size(1280, 780), New Size(1024, 680)}
                fit.ClientSize = viewport
                fit.PerformLayout()
                Application.DoEvents()
                Dim label = "fit " & viewport.Width.ToString(CultureInfo.InvariantCulture) & "x" & viewport.Height.ToString(CultureInfo.InvariantCulture)
                Dim columns As New List(Of Object)()
                Assert(fit.ClientSize = viewport, label & ": requested client viewport is supported", failures, count)
                For Each gridName As String In {"dgvPuntos", "dgvDatos"}
                    Dim grid = DirectCast(fit.Controls.Find(gridName, True)(0), DataGridView)
                    AssertFullyVisible(grid, fit, label, failures, count)
                    CheckReadableColumns(grid, label, columns, failures, count)
                Next

                For Each c As Control In Descendants(fit)
                    If Not c.Visible Then Continue For
                    ' Convert.ToString turns a Nothing tag into an empty string, so StartsWith is
                    ' safe for untagged controls.
                    Dim role = Convert.ToString(c.Tag, CultureInfo.InvariantCulture)
                    ' In the fit form only labels whose role starts with studio:metric are
                    ' measured; other labels are not checked here.
                    If TypeOf c Is Label AndAlso role.StartsWith("studio:metric", StringComparison.Ordinal) Then
                        AssertFullyVisible(c, fit, label, failures, count)
                        CheckDisplayedText(c, label, failures, count)
                    End If
                Next
                Assert(InputFingerprint(fit) = originalFitInputs,
                       label & ": resizing preserves every input value, selection and bound identity", failures, count)
                Dim image As String = "fit-columns-" & viewport.Width.ToString(CultureInfo.InvariantCulture) & "x" & viewport.Height.ToString(CultureInfo.InvariantCulture) & ".png"
                Capture(fit, Path.Combine(outputDir, image))
                records.Add(New With {.form = "fit",
                                      .requestedClientSize = viewport.ToString(),
                                      .actualClientSize = fit.ClientSize.ToString(),
                                      .columns = columns,
                                      .screenshot = image})
            Next
        Finally
            ' ClientSize is restored first, while the form is still Normal, and the original
            ' WindowState is reapplied afterwards.
            fit.ClientSize = originalFitSize
            scientific.ClientSize = originalScientificSize
            scientific.SelectScientificWorkspace(originalTab)
            fit.WindowState = originalFitState
            scientific.WindowState = originalScientificState
            ' Each timer gets back its recorded Enabled value, so timers that were running start
            ' again and stopped ones stay stopped.
            For Each state As KeyValuePair(Of Timer, Boolean) In timerStates
                state.Key.Enabled = state.Value
            Next
        End Try

        Dim result = New With {
            .name = "Complete diffusion viewport and readable fit columns",
            .passed = failures.Count = 0,
            .checks = count,
            .viewports = records,
            .failures = failures,
            .scope = "Actual form geometry, label/input text and formatted grid values at the recorded client viewports. Internal vertical grid scrolling remains available for larger data sets. No equations, bound values or calibration inputs are edited."
        }
        File.WriteAllText(Path.Combine(outputDir, "viewport-result.json"),
                          (New JavaScriptSerializer() With {.MaxJsonLength = Integer.MaxValue}).Serialize(result),
                          New UTF8Encoding(False))
        ' Same pattern as Run: the JSON is written first, then up to 15 failures go into the
        ' exception message.
        If failures.Count > 0 Then Throw New InvalidOperationException("Analysis viewport QA: " & String.Join(" | ", failures.GetRange(0, Math.Min(15, failures.Count)).ToArray()))
        Return result
    End Function

    ''' <summary>
    ''' Checks that a control's rectangle is not clipped by any ancestor up to the window. Editable
    ''' controls are measured by their outer Bounds with zero tolerance, while other controls use
    ''' their client area with 2 px tolerance. For example, a label whose 200x24 client area is
    ''' clipped to 198x24 passes, while a text box clipped by one pixel fails.
    ''' </summary>
    Private Sub AssertFullyVisible(control As Control, window As Form, label As String, failures As List(Of String), ByRef count As Integer)
        Dim bounds As Rectangle
        Dim editableControl = TypeOf control Is TextBoxBase OrElse TypeOf control Is ComboBox
        ' Bounds are in parent coordinates, so the parent converts them to screen coordinates; a
        ' parentless editable control falls back to its own client rectangle.
        If editableControl AndAlso control.Parent IsNot Nothing Then
            bounds = control.Parent.RectangleToScreen(control.Bounds)
        Else
            bounds = control.RectangleToScreen(control.ClientRectangle)
        End If
        Dim visible = bounds
        Dim ancestor = control.Parent
        ' Intersects with each ancestor's client rectangle in screen coordinates, stopping once
        ' the window has been applied, so clipping by any container or tab page shrinks visible.
        While ancestor IsNot Nothing
            visible.Intersect(ancestor.RectangleToScreen(ancestor.ClientRectangle))
            If ancestor Is window Then Exit While
            ancestor = ancestor.Parent
        End While
        Dim tolerance As Integer = If(editableControl, 0, 2)
        ' A zero-size control fails outright, so a collapsed control cannot pass just because
        ' nothing of it is clipped.
        Assert(bounds.Width > 0 AndAlso bounds.Height > 0 AndAlso visible.Width >= bounds.Width - tolerance AndAlso visible.Height >= bounds.Height - tolerance,
               $"{label}/{control.Name}: visible without scrolling (size={bounds.Size}, visible={visible.Size})", failures, count)
    End Sub

    ''' <summary>
    ''' Checks whether a control's full text fits without truncation, using a different width budget
    ''' for each control type; blank text is skipped. The first matching branch returns, so each
    ''' control is measured at most once.
    ''' </summary>
    Private Sub CheckDisplayedText(control As Control, label As String, failures As List(Of String), ByRef count As Integer)
        If String.IsNullOrWhiteSpace(control.Text) Then Return
        Dim header = label & "/" & control.Name
        Dim box = TryCast(control, TextBoxBase)
        ' Single-line text boxes are checked on width only. With a client width of 100 and 4 px
        ' horizontal padding, 100 - 4 - 6 = 90 px remain, so a value measuring 92 px fails.
        ' Multiline text boxes fall through and match none of the branches below.
        If box IsNot Nothing AndAlso Not box.Multiline Then
            Dim required = TextRenderer.MeasureText(control.Text, control.Font, Size.Empty, TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding)
            Dim available = Math.Max(0, control.ClientSize.Width - control.Padding.Horizontal - 6)
            Assert(required.Width <= available, $"{header}: full input value fits (text={control.Text}, needed={required.Width}, available={available})", failures, count)
            Return
        End If
        ' Labels may wrap: the text is measured with WordBreak at the available width and
        ' unlimited height, and the resulting height is compared with the client height, with 1 px
        ' allowed on each axis.
        If TypeOf control Is Label Then
            Dim available = New Size(Math.Max(1, control.ClientSize.Width - control.Padding.Horizontal),
                                     Math.Max(1, control.ClientSize.Height - control.Padding.Vertical))
            Dim required = TextRenderer.MeasureText(control.Text, control.Font, New Size(available.Width, Integer.MaxValue),
                                                    TextFormatFlags.HidePrefix Or TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding)
            Assert(required.Width <= available.Width + 1 AndAlso required.Height <= available.Height + 1,
                   $"{header}: full label fits (text={control.Text}, needed={required}, available={available})", failures, count)
            Return
        End If
        Dim combo = TryCast(control, ComboBox)
        ' Only normally drawn combo boxes are measured; owner-drawn ones skip this check. The
        ' scrollbar width plus 8 px is reserved from the client width.
        If combo IsNot Nothing AndAlso combo.DrawMode = DrawMode.Normal Then
            Dim required = TextRenderer.MeasureText(combo.Text, combo.Font, Size.Empty, TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding)
            Dim available = Math.Max(0, combo.ClientSize.Width - SystemInformation.VerticalScrollBarWidth - 8)
            Assert(required.Width <= available, $"{header}: selected combo value fits (needed={required.Width}, available={available})", failures, count)
            Return
        End If
        If TypeOf control Is GroupBox Then
            ' 24 px is reserved from the group box width, and the title is measured on a single
            ' line.
            Dim available = Math.Max(1, control.ClientSize.Width - 24)
            Dim required = TextRenderer.MeasureText(control.Text, control.Font, Size.Empty,
                                                    TextFormatFlags.HidePrefix Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding).Width
            Assert(required <= available, $"{header}: complete section title fits", failures, count)
            Return
        End If
        Dim button = TryCast(control, ButtonBase)
        If button IsNot Nothing Then
            ' Check boxes and radio buttons reserve a further 22 px. An option 120 px wide with no
            ' padding therefore has 120 - 22 - 6 = 92 px for its text.
            Dim isOption = TypeOf button Is CheckBox OrElse TypeOf button Is RadioButton
            Dim available = New Size(Math.Max(1, button.ClientSize.Width - button.Padding.Horizontal - If(isOption, 22, 0) - 6),
                                     Math.Max(1, button.ClientSize.Height - button.Padding.Vertical - 4))
            Dim required = TextRenderer.MeasureText(button.Text, button.Font, New Size(available.Width, Integer.MaxValue),
                                                    TextFormatFlags.HidePrefix Or TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding)
            Assert(required.Width <= available.Width + 1 AndAlso required.Height <= available.Height + 1,
                   $"{header}: full action or option label fits (text={button.Text}, needed={required}, available={available})", failures, count)
        End If
    End Sub

    ''' <summary>
    ''' Checks one grid: each visible column's header and every non-blank formatted cell value must
    ''' fit the column. The visible column widths plus the row headers must also fit the grid's
    ''' client width, and one record per visible column is added to records. For example, row
    ''' headers of 41 and columns of 100 and 120 use 261 px; a 280 px grid with a visible 17 px
    ''' vertical scrollbar offers 263, so 261 &lt;= 264 passes.
    ''' </summary>
    Private Sub CheckReadableColumns(grid As DataGridView, label As String, records As List(Of Object), failures As List(Of String), ByRef count As Integer)
        Dim usedWidth = If(grid.RowHeadersVisible, grid.RowHeadersWidth, 0)
        Dim availableWidth = grid.ClientSize.Width
        ' Only a visible vertical scrollbar reduces the available width.
        For Each scrollbar As Control In grid.Controls.OfType(Of VScrollBar)()
            If scrollbar.Visible Then availableWidth -= scrollbar.Width
        Next

        For Each col As DataGridViewColumn In grid.Columns
            If Not col.Visible Then Continue For
            usedWidth += col.Width
            Dim style = col.HeaderCell.InheritedStyle
            Dim font = If(style.Font, grid.Font)
            ' Sortable columns reserve 18 px. A sortable 100 px column with 4 px header padding
            ' leaves 100 - 4 - 6 - 18 = 72 px for header text.
            Dim sortReserve As Integer = If(col.SortMode = DataGridViewColumnSortMode.NotSortable, 0, 18)
            Dim available = New Size(Math.Max(1, col.Width - style.Padding.Horizontal - 6 - sortReserve),
                                     Math.Max(1, grid.ColumnHeadersHeight - style.Padding.Vertical - 4))
            ' Headers whose style wraps are measured with WordBreak, so they may use several lines
            ' within the header height; all other headers are measured on a single line.
            Dim headerFlags = TextFormatFlags.HidePrefix Or TextFormatFlags.NoPadding Or
                              If(style.WrapMode = DataGridViewTriState.True, TextFormatFlags.WordBreak, TextFormatFlags.SingleLine)
            Dim headerMetric = TextRenderer.MeasureText(col.HeaderText, font, New Size(available.Width, Integer.MaxValue), headerFlags)
            Assert(headerMetric.Width <= available.Width + 1 AndAlso headerMetric.Height <= available.Height + 1,
                   $"{label}/{grid.Name}/{col.Name}: full header fits (text={col.HeaderText}, needed={headerMetric}, available={available})", failures, count)

            Dim maxMetricValue = 0, minAvailable = Integer.MaxValue, measuredCells = 0
            For Each row As DataGridViewRow In grid.Rows
                ' The new-row placeholder, check box cells, image cells and blank formatted values
                ' are skipped, so only displayed text is measured.
                If row.IsNewRow Then Continue For
                Dim cell = row.Cells(col.Index)
                If TypeOf cell Is DataGridViewCheckBoxCell OrElse TypeOf cell Is DataGridViewImageCell Then Continue For
                ' FormattedValue is what the grid displays, so the measured text follows the
                ' current culture's formatting rather than the raw stored value.
                Dim text = Convert.ToString(cell.FormattedValue, CultureInfo.CurrentCulture)
                If String.IsNullOrWhiteSpace(text) Then Continue For
                Dim cellStyle = cell.InheritedStyle
                Dim cellFont = If(cellStyle.Font, grid.Font)
                Dim metric = TextRenderer.MeasureText(text, cellFont, Size.Empty, TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding).Width
                ' Combo box cells reserve a further 20 px of the column width.
                Dim reserve As Integer = If(TypeOf cell Is DataGridViewComboBoxCell, 20, 0)
                Dim cellAvailable = Math.Max(1, col.Width - cellStyle.Padding.Horizontal - 6 - reserve)
                maxMetricValue = Math.Max(maxMetricValue, metric)
                minAvailable = Math.Min(minAvailable, cellAvailable)
                Assert(metric <= cellAvailable, $"{label}/{grid.Name}/{col.Name}: formatted value fits row {row.Index} (text={text}, needed={metric}, available={cellAvailable})", failures, count)
                measuredCells += 1
            Next
            ' minAvailable stays at Integer.MaxValue when no cell was measured, for example in an
            ' empty or all-blank column, and is then reported as 0.
            records.Add(New With {.grid = grid.Name,
                                  .column = col.Name,
                                  .header = col.HeaderText,
                                  .width = col.Width,
                                  .requiredHeader = headerMetric.ToString(),
                                  .availableHeader = available.ToString(),
                                  .maximumFormattedValueWidth = maxMetricValue,
                                  .minimumAvailableValueWidth = If(minAvailable = Integer.MaxValue, 0, minAvailable),
                                  .valuesChecked = measuredCells})
        Next
        Assert(usedWidth <= availableWidth + 1,
               $"{label}/{grid.Name}: all visible columns fit without horizontal scrolling (used={usedWidth}, available={availableWidth})",
               failures, count)
    End Sub

    ''' <summary>
    ''' Applies minimum font sizes by control type to every descendant, plus height and fit checks
    ''' for displayed controls; the first matching type branch wins. Thresholds sit 0.05 pt below
    ''' the sizes named in the messages, so a SizeInPoints just under 10.5 or 11 still passes.
    ''' Bounds checks run only when auxiliary is True.
    ''' </summary>
    Private Sub CheckWindow(window As Form, auxiliary As Boolean, failures As List(Of String), ByRef count As Integer)
        For Each control As Control In Descendants(window)
            Dim label = window.GetType().Name & "/" & control.Name
            Dim role = Convert.ToString(control.Tag, CultureInfo.InvariantCulture)
            ' Labels with blank text are skipped entirely, including the metric-value check.
            If TypeOf control Is Label AndAlso Not String.IsNullOrWhiteSpace(control.Text) Then
                Assert(control.Font.SizeInPoints >= 10.45F, $"{label}: label is at least10.5pt (actual {control.Font.SizeInPoints.ToString(CultureInfo.InvariantCulture)})", failures, count)
                ' Labels tagged studio:metric-value must also be middle-centred and at least 16
                ' pt.
                If role = "studio:metric-value" Then
                    Dim metricLabel = DirectCast(control, Label)
                    Assert(metricLabel.TextAlign = ContentAlignment.MiddleCenter AndAlso control.Font.SizeInPoints >= 16.0F,
                           $"{label}: metric value is large and centered", failures, count)
                End If
            ElseIf TypeOf control Is TextBox OrElse TypeOf control Is ComboBox OrElse TypeOf control Is NumericUpDown OrElse TypeOf control Is DateTimePicker Then
                Assert(control.Font.SizeInPoints >= 10.95F, label & ": input is at least11pt", failures, count)
                If role = "studio:metric" Then
                    Assert(control.Font.SizeInPoints >= 16.0F, label & ": numeric metric uses at least16pt", failures, count)
                    If TypeOf control Is TextBox Then Assert(DirectCast(control, TextBox).TextAlign = HorizontalAlignment.Center, label & ": numeric metric is centered", failures, count)
                End If
                ' Height is checked only for controls that LocallyDisplayed accepts; hidden inputs
                ' get only the font checks.
                If LocallyDisplayed(control, window) Then
                    Dim combo = TryCast(control, ComboBox)
                    ' The required height is the font's line height plus 6 px, or plus 4 px for
                    ' combo boxes. For a combo box without a handle, PreferredHeight is compared
                    ' instead of Height.
                    Dim minimumHeight = control.Font.Height + If(combo Is Nothing, 6, 4)
                    Dim actualHeight As Integer = If(combo Is Nothing OrElse combo.IsHandleCreated, control.Height, combo.PreferredHeight)
                    Assert(actualHeight >= minimumHeight,
                           $"{label}: input height fits its font (height={actualHeight}, required={minimumHeight})",
                           failures, count)
                End If
            ElseIf TypeOf control Is Button Then
                Assert(control.Font.SizeInPoints >= 10.95F, label & ": action uses at least11pt", failures, count)
                ' Button captions are measured with WordBreak at the inner width and only the
                ' resulting height is compared, with 2 px tolerance, so a long caption may wrap as
                ' long as it stays inside the button.
                If LocallyDisplayed(control, window) AndAlso Not String.IsNullOrWhiteSpace(control.Text) Then
                    Dim button = DirectCast(control, Button)
                    Dim available = New Size(Math.Max(1, button.ClientSize.Width - button.Padding.Horizontal - 6),
                                             Math.Max(1, button.ClientSize.Height - button.Padding.Vertical - 4))
                    Dim required = TextRenderer.MeasureText(button.Text, button.Font, New Size(available.Width, Integer.MaxValue),
                                                            TextFormatFlags.HidePrefix Or TextFormatFlags.WordBreak)
                    Assert(required.Height <= available.Height + 2, $"{label}: action text fits its button (available={available}, needed={required})", failures, count)
                End If
            ElseIf TypeOf control Is TabControl Then
                Dim tabs = DirectCast(control, TabControl)
                ' A TabControl tagged studio:external-nav is exempt from the 34 px item height;
                ' its separate navigation buttons are checked instead.
                Dim externalHeader = String.Equals(TryCast(tabs.Tag, String), "studio:external-nav", StringComparison.Ordinal)
                Assert(tabs.Font.SizeInPoints >= 11.45F AndAlso (externalHeader OrElse tabs.ItemSize.Height >= 34),
                       label & ": tabs retain11.5pt typography and a full-height native or external header", failures, count)
                If externalHeader Then
                    Dim tabButtons = NavigationButtons(tabs)
                    ' NavigationButtons leaves out missing buttons, so a gap in their numbering
                    ' makes the count differ from TabCount here.
                    Assert(tabButtons.Count = tabs.TabCount, label & ": external navigation exposes one standard button per page", failures, count)
                    For tabIndex As Integer = 0 To tabButtons.Count - 1
                        Dim tabButton = tabButtons(tabIndex)
                        Assert(tabButton.Font.SizeInPoints >= 11.45F AndAlso tabButton.Height >= 38,
                               label & ": external navigation button is legible and at least38px high " & CStr(tabIndex), failures, count)
                        Assert(tabButton.Text = tabs.TabPages(tabIndex).Text,
                               label & ": external navigation button retains the actual page caption " & CStr(tabIndex), failures, count)
                    Next
                End If
            ElseIf TypeOf control Is DataGridView Then
                Dim grid = DirectCast(control, DataGridView)
                ' The grid's default cell and header styles must set a font explicitly; a Nothing
                ' font fails even when the grid's own font is large enough.
                Assert(grid.DefaultCellStyle.Font IsNot Nothing AndAlso grid.DefaultCellStyle.Font.SizeInPoints >= 10.95F,
                       label & ": grid body uses at least11pt", failures, count)
                Assert(grid.ColumnHeadersDefaultCellStyle.Font IsNot Nothing AndAlso grid.ColumnHeadersDefaultCellStyle.Font.SizeInPoints >= 10.45F,
                       label & ": grid headings use at least10.5pt", failures, count)
            End If
            ' For auxiliary dialogs, CheckBounds applies to every displayed descendant whatever
            ' its type branch above.
            If auxiliary AndAlso LocallyDisplayed(control, window) Then CheckBounds(control, window, failures, count)
        Next
    End Sub

    ''' <summary>
    ''' Checks that a control lies within its parent's client area, with 2 px of slack on each side.
    ''' For example, with a parent client width of 300, a control whose Right is 302 passes and one
    ''' at 303 fails. Panels, tool strips, tab pages, splitter panels, fill-docked controls and
    ''' children of auto-scrolling parents are skipped.
    ''' </summary>
    Private Sub CheckBounds(control As Control, window As Form, failures As List(Of String), ByRef count As Integer)
        If TypeOf control Is ToolStrip OrElse TypeOf control Is Panel OrElse TypeOf control Is TabPage OrElse TypeOf control Is SplitterPanel OrElse control.Dock = DockStyle.Fill Then Return
        Dim parent = control.Parent
        If parent Is Nothing Then Return
        Dim scrollParent = TryCast(parent, ScrollableControl)
        If scrollParent IsNot Nothing AndAlso scrollParent.AutoScroll Then Return
        Dim label = window.GetType().Name & "/" & control.Name
        Dim leftTop = control.Left >= -2 AndAlso control.Top >= -2
        Dim rightBottom = control.Right <= parent.ClientSize.Width + 2 AndAlso control.Bottom <= parent.ClientSize.Height + 2
        Assert(leftTop AndAlso rightBottom,
            $"{label}: control fits its non-scrolling parent (bounds={control.Bounds}, parent={parent.Name} client={parent.ClientSize})", failures, count)
    End Sub

    ''' <summary>
    ''' For each visible TabControl of at least 30x30 px, checks that page captions really appear in
    ''' rendered pixels and saves PNGs into outputDir. Externally navigated tabs are checked through
    ''' their buttons, and native tabs through both the control's own rendering and a direct call to
    ''' its draw routine. One record per checked caption is added to checks.
    ''' </summary>
    Private Sub CheckTabHeaders(window As Form, outputDir As String, checks As List(Of Object), failures As List(Of String), ByRef count As Integer)
        For Each tabs In Descendants(window).OfType(Of TabControl)()
            If tabs Is Nothing OrElse Not tabs.Visible OrElse tabs.Width < 30 OrElse tabs.Height < 30 Then Continue For

            If String.Equals(TryCast(tabs.Tag, String), "studio:external-nav", StringComparison.Ordinal) Then
                Dim tabButtons = NavigationButtons(tabs)
                Assert(tabButtons.Count = tabs.TabCount,
                       window.GetType().Name & "/" & tabs.Name & ": external navigation has all page buttons", failures, count)
                For index As Integer = 0 To tabButtons.Count - 1
                    Dim tabButton = tabButtons(index)
                    ' Each button is drawn to its own bitmap, and the caption area, inset 8 px
                    ' horizontally and 6 px vertically, is scanned. The button's own ForeColor and
                    ' BackColor decide which pixels count as text.
                    Using bitmap As New Bitmap(Math.Max(1, tabButton.Width), Math.Max(1, tabButton.Height))
                        tabButton.DrawToBitmap(bitmap, New Rectangle(Point.Empty, tabButton.Size))
                        Dim captionBounds = New Rectangle(8, 6, Math.Max(1, bitmap.Width - 16), Math.Max(1, bitmap.Height - 12))
                        Dim visiblePixels = ForegroundPixels(bitmap, captionBounds, tabButton.ForeColor, tabButton.BackColor)
                        checks.Add(New With {.form = window.GetType().Name,
                                             .tabs = tabs.Name,
                                             .index = index,
                                             .caption = tabButton.Text,
                                             .navigation = "standard external button",
                                             .capturedTextPixels = visiblePixels})
                        Assert(tabButton.Visible AndAlso tabButton.Height >= 38 AndAlso tabButton.Font.SizeInPoints >= 11.45F,
                               window.GetType().Name & "/" & tabs.Name & ": actual external navigation button is visible and legible " & CStr(index), failures, count)
                        ' More than 12 text pixels are required, so a caption drawn close to the
                        ' back colour, or one clipped away, fails.
                        Assert(visiblePixels > 12,
                               window.GetType().Name & "/" & tabs.Name & ": captured external page caption is visible " & CStr(index) & " (pixels=" & CStr(visiblePixels) & ")", failures, count)
                        bitmap.Save(Path.Combine(outputDir, "tab-button-" & window.GetType().Name & "-" & tabs.Name & "-" & index.ToString(CultureInfo.InvariantCulture) & ".png"), ImageFormat.Png)
                    End Using
                Next
                ' Externally navigated controls skip the native header checks below.
                Continue For
            End If

            ' Native headers: the whole control is drawn once, and each tab rectangle is inspected
            ' in that single bitmap.
            Using bitmap As New Bitmap(tabs.Width, tabs.Height)
                tabs.DrawToBitmap(bitmap, New Rectangle(Point.Empty, tabs.Size))
                For index As Integer = 0 To tabs.TabPages.Count - 1
                    Dim area = tabs.GetTabRect(index)
                    ' Tabs 24 px wide or less are skipped, since the 12 px inset on each side
                    ' would leave nothing to scan; tabs with blank captions are skipped too.
                    If area.Width <= 24 OrElse String.IsNullOrWhiteSpace(tabs.TabPages(index).Text) Then Continue For
                    ' The tab rectangle is inset 12 px left and right and 8 px top and bottom,
                    ' then clipped to the client area; a tab rect of (0,0,120,34) gives
                    ' (12,8,96,18). A result under 25x8 is not checked.
                    Dim nativeText = New Rectangle(area.X + 12, area.Y + 8, Math.Max(1, area.Width - 24), Math.Max(1, area.Height - 16))
                    nativeText.Intersect(New Rectangle(Point.Empty, tabs.ClientSize))
                    If nativeText.Width >= 25 AndAlso nativeText.Height >= 8 Then
                        Dim nativePixels = DarkPixels(bitmap, nativeText)
                        Dim ownerPixels As Integer
                        ' Second, independent measurement: the tab is painted onto a white bitmap
                        ' by invoking the protected OnDrawItem through reflection, which
                        ' dispatches to any override and raises DrawItem handlers. Only dark
                        ' pixels count, so the callback must draw the caption in a dark colour to
                        ' pass.
                        Using owner As New Bitmap(area.Width, area.Height)
                            Using g As Graphics = Graphics.FromImage(owner)
                                g.Clear(Color.White)
                                Dim args As New DrawItemEventArgs(g, tabs.Font, New Rectangle(0, 0, area.Width, area.Height), index, If(index = tabs.SelectedIndex, DrawItemState.Selected, DrawItemState.Default))
                                GetType(TabControl).GetMethod("OnDrawItem", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(tabs, New Object() {args})
                                ownerPixels = DarkPixels(owner, New Rectangle(12, 8, Math.Max(1, area.Width - 24), Math.Max(1, area.Height - 16)))
                            End Using
                        End Using
                        checks.Add(New With {.form = window.GetType().Name, .tabs = tabs.Name, .index = index, .caption = tabs.TabPages(index).Text, .capturedTextPixels = nativePixels, .callbackTextPixels = ownerPixels})
                        Assert(ownerPixels > 12, window.GetType().Name & "/" & tabs.Name & ": tab text callback draws caption " & CStr(index), failures, count)
                        Assert(nativePixels > 12,
                               window.GetType().Name & "/" & tabs.Name & ": captured tab caption is visible " & CStr(index) & " (pixels=" & CStr(nativePixels) & ")", failures, count)
                    End If
                Next
                ' Saved once per control after all its tabs have been inspected, including when
                ' some assertions failed.
                bitmap.Save(Path.Combine(outputDir, "tabs-" & window.GetType().Name & "-" & tabs.Name & ".png"), ImageFormat.Png)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Finds the external navigation buttons for a TabControl. Exactly one direct child of the same
    ''' parent must be named StudioWorkspaceTabs, and its direct children StudioTabButton0 to N-1
    ''' are collected in page order. Returns an empty list when the parent is missing or the
    ''' container is missing or duplicated; a missing or non-Button entry is left out.
    ''' </summary>
    Private Function NavigationButtons(tabs As TabControl) As List(Of Button)
        Dim buttons As New List(Of Button)()
        If tabs.Parent Is Nothing Then Return buttons
        Dim shells = tabs.Parent.Controls.Find("StudioWorkspaceTabs", False)
        If shells.Length <> 1 Then Return buttons
        For index As Integer = 0 To tabs.TabCount - 1
            Dim matches = shells(0).Controls.Find("StudioTabButton" & index.ToString(CultureInfo.InvariantCulture), False)
            If matches.Length = 1 AndAlso TypeOf matches(0) Is Button Then
                buttons.Add(DirectCast(matches(0), Button))
            End If
        Next
        Return buttons
    End Function

    ''' <summary>
    ''' Counts opaque pixels that are closer to the foreground than to the background and more than
    ''' 60 away from the background, using the sum of absolute RGB differences. With black on white,
    ''' (30,30,30) is 90 from black and 675 from white, so it counts. (230,230,230) is only 75 from
    ''' white but 690 from black, so it does not. Bounds are clipped to the bitmap first.
    ''' </summary>
    Private Function ForegroundPixels(bitmap As Bitmap, bounds As Rectangle, foreground As Color, background As Color) As Integer
        bounds.Intersect(New Rectangle(0, 0, bitmap.Width, bitmap.Height))
        Dim count As Integer
        For y As Integer = bounds.Top To bounds.Bottom - 1
            For x As Integer = bounds.Left To bounds.Right - 1
                Dim pixel = bitmap.GetPixel(x, y)
                Dim foregroundDistance = Math.Abs(CInt(pixel.R) - foreground.R) + Math.Abs(CInt(pixel.G) - foreground.G) + Math.Abs(CInt(pixel.B) - foreground.B)
                Dim backgroundDistance = Math.Abs(CInt(pixel.R) - background.R) + Math.Abs(CInt(pixel.G) - background.G) + Math.Abs(CInt(pixel.B) - background.B)
                If pixel.A > 200 AndAlso backgroundDistance > 60 AndAlso foregroundDistance < backgroundDistance Then count += 1
            Next
        Next
        Return count
    End Function

    ''' <summary>
    ''' Counts opaque pixels with red below 150, green below 170 and blue below 190. It ignores the
    ''' control's own colours, so light text on a dark fill is not counted while the dark fill
    ''' itself is. Bounds are clipped to the bitmap first.
    ''' </summary>
    Private Function DarkPixels(bitmap As Bitmap, bounds As Rectangle) As Integer
        bounds.Intersect(New Rectangle(0, 0, bitmap.Width, bitmap.Height))
        Dim count As Integer
        For y As Integer = bounds.Top To bounds.Bottom - 1
            For x As Integer = bounds.Left To bounds.Right - 1
                Dim pixel = bitmap.GetPixel(x, y)
                If pixel.A > 200 AndAlso pixel.R < 150 AndAlso pixel.G < 170 AndAlso pixel.B < 190 Then count += 1
            Next
        Next
        Return count
    End Function

    ''' <summary>
    ''' Returns every control under parent depth-first, each parent before its children.
    ''' DataGridView, ModernPlotControl and ToolStrip controls are included but their children are
    ''' not entered, so every check and fingerprint built on this list ignores their inner controls.
    ''' </summary>
    Private Function Descendants(parent As Control) As List(Of Control)
        Dim result As New List(Of Control)()
        For Each child As Control In parent.Controls
            result.Add(child)
            If child.HasChildren AndAlso TypeOf child IsNot DataGridView AndAlso TypeOf child IsNot ModernPlotControl AndAlso TypeOf child IsNot ToolStrip Then result.AddRange(Descendants(child))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Walks from the control up to, but not including, the window, returning False as soon as any
    ''' ancestor fails. When the non-public Control.GetState method exists it is called with the
    ''' argument 2 for each ancestor. Otherwise the walk falls back to Visible, and only while the
    ''' window is shown, so in that fallback every control of a hidden window counts as displayed.
    ''' </summary>
    Private Function LocallyDisplayed(control As Control, window As Form) As Boolean
        Dim ancestor = control
        Dim getState As MethodInfo = GetType(Control).GetMethod("GetState", BindingFlags.Instance Or BindingFlags.NonPublic)
        While ancestor IsNot Nothing AndAlso ancestor IsNot window
            If getState IsNot Nothing Then
                If Not CBool(getState.Invoke(ancestor, New Object() {2})) Then Return False
            ElseIf window.Visible AndAlso Not ancestor.Visible Then
                Return False
            End If
            ancestor = ancestor.Parent
        End While
        Return True
    End Function

    ''' <summary>
    ''' Produces a lowercase hex SHA-256 over the form's input state: text box text; combo text,
    ''' selected index and data source identity; check and radio states; NumericUpDown values; and
    ''' grid data source identity with row count. Entries are sorted ordinally, so control
    ''' enumeration order does not affect the hash. Identity comes from RuntimeHelpers.GetHashCode,
    ''' so rebinding to a different object, even an equal one, will normally change the fingerprint.
    ''' Controls of other types are not included.
    ''' </summary>
    Private Function InputFingerprint(window As Form) As String
        Dim values As New List(Of String)()
        For Each control As Control In Descendants(window)
            Dim value As String = Nothing
            If TypeOf control Is TextBoxBase Then
                value = control.Text
            ElseIf TypeOf control Is ComboBox Then
                Dim combo = DirectCast(control, ComboBox)
                value = combo.Text & "|" & combo.SelectedIndex.ToString(CultureInfo.InvariantCulture) & "|" &
                        If(combo.DataSource Is Nothing, "null", RuntimeHelpers.GetHashCode(combo.DataSource).ToString(CultureInfo.InvariantCulture))
            ElseIf TypeOf control Is CheckBox Then
                value = DirectCast(control, CheckBox).CheckState.ToString()
            ElseIf TypeOf control Is RadioButton Then
                value = DirectCast(control, RadioButton).Checked.ToString()
            ElseIf TypeOf control Is NumericUpDown Then
                value = DirectCast(control, NumericUpDown).Value.ToString(CultureInfo.InvariantCulture)
            ElseIf TypeOf control Is DataGridView Then
                Dim grid = DirectCast(control, DataGridView)
                value = If(grid.DataSource Is Nothing, "null", RuntimeHelpers.GetHashCode(grid.DataSource).ToString(CultureInfo.InvariantCulture)) & "|" & grid.Rows.Count.ToString(CultureInfo.InvariantCulture)
            End If
            ' Each value is prefixed by type and control name, so two controls swapping their
            ' values still change the hash.
            If value IsNot Nothing Then values.Add(control.GetType().Name & "/" & control.Name & "=" & value)
        Next
        values.Sort(StringComparer.Ordinal)
        Dim text = String.Join(Environment.NewLine, values.ToArray())
        Using sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' Forces handle creation, layout and a repaint, then pumps messages before DrawToBitmap so
    ''' that pending paints are handled first. It saves a PNG and returns the dark pixel count
    ''' inside an inset that skips 12 px on each side, 34 px at the top and 14 px at the bottom; an
    ''' 800x600 window is scanned over (12,34,776,552).
    ''' </summary>
    Private Function Capture(window As Form, filename As String) As Integer
        window.CreateControl()
        window.PerformLayout()
        window.Refresh()
        Application.DoEvents()
        Using bitmap As New Bitmap(Math.Max(1, window.Width), Math.Max(1, window.Height))
            window.DrawToBitmap(bitmap, New Rectangle(Point.Empty, window.Size))
            bitmap.Save(filename, ImageFormat.Png)
            Return DarkPixels(bitmap, New Rectangle(12, 34, Math.Max(1, bitmap.Width - 24), Math.Max(1, bitmap.Height - 48)))
        End Using
    End Function

    ''' <summary>
    ''' Stops each Timer held in an instance field that GetFields returns with Flags. Unlike the
    ''' viewport check, Enabled is not saved here, so these timers stay stopped until the dialog is
    ''' disposed.
    ''' </summary>
    Private Sub StopTimers(window As Form)
        For Each field As FieldInfo In window.GetType().GetFields(Flags)
            If GetType(Timer).IsAssignableFrom(field.FieldType) Then
                Dim timerControl = TryCast(field.GetValue(window), Timer)
                If timerControl IsNot Nothing Then timerControl.Stop()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every call counts as one check whether it passes or fails, and a failing call adds its
    ''' label; count is ByRef, so callers' totals include the checks of every nested helper.
    ''' </summary>
    Private Sub Assert(condition As Boolean, label As String, failures As List(Of String), ByRef count As Integer)
        count += 1
        If Not condition Then failures.Add(label)
    End Sub
End Module
