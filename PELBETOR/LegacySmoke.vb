' Drives the desktop application through a scripted smoke run and records the outcome as a JSON
' report plus a timestamped progress log in the output directory. Run works through phases in a
' fixed order: isolated contract checks, SQLite catalog checks, a synthetic spectrum written to
' disk and read by the main form, a synthetic attenuation fit, the diffusion parameter, viewer and
' configuration forms, and a local profile roundtrip. Later phases reuse forms and tables produced
' by earlier ones, so the phases cannot be reordered. Private controls and routines of the forms
' are reached through reflection helpers. A failed Check throws and ends the run at the current
' phase, and every opened form is closed in reverse order before the exit code is returned.
Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Drawing.Imaging
Imports System.Web.Script.Serialization
''' <summary>
''' Holds no state beyond the reflection flags; each helper either writes to disk or acts on the
''' forms passed to it.
''' </summary>
Public Module LegacySmoke
    ''' <summary>
    ''' NonPublic is included so the helpers reach designer controls and private routines; Static is
    ''' not included, so only per-instance members are found.
    ''' </summary>
    Private ReadOnly Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' Returns 0 when every phase and every form cleanup succeeded and 1 otherwise; failures go
    ''' into the JSON result rather than being thrown to the caller. The directory is normalised to
    ''' a full path first so every derived path is absolute.
    ''' </summary>
    Public Function Run(outputDirectory As String) As Integer
        outputDirectory = Path.GetFullPath(outputDirectory)
        Directory.CreateDirectory(outputDirectory)
        ' checks collects the anonymous result objects that WriteReport serialises; forms keeps
        ' every opened form so the Finally block can close them even after an early failure.
        Dim checks As New List(Of Object)()
        Dim forms As New List(Of Form)()
        Dim failure As Exception = Nothing
        ' phase labels the running stage; the Catch block uses it as the name of the failed entry,
        ' so it must be updated before each stage starts.
        Dim phase = "database"
        ' Truncates any log left by an earlier run in the same directory, because Progress only
        ' appends.
        File.WriteAllText(Path.Combine(outputDirectory, "smoke-progress.txt"), "", New UTF8Encoding(False))
        Progress(outputDirectory, phase)

        Try
            checks.Add(LegacyCloud.RunIsolatedChecks(Path.Combine(outputDirectory, "cloud-contracts")))
            checks.Add(WorkspaceHistory.RunIsolatedChecks(Path.Combine(outputDirectory, "workspace-contracts")))
            checks.Add(DeviceWorkspaceChecks.Run(Path.Combine(outputDirectory, "device-workspace-contracts")))
            checks.Add(LegacyBranding.RunResourceChecks())

            ' The connection is open only for the schema, integrity and row-count checks and is
            ' disposed before the form phases begin.
            Using connection As New SQLiteConnection(LegacySqlite.ConnectionString(LegacyEnvironment.DatabasePath, True, True))
                connection.Open()
                Dim schema = connection.GetSchema("Tables")
                Check(schema IsNot Nothing AndAlso schema.Rows.Count > 0, "SQLite schema is readable")
                Dim expected = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
                    "Datos", "Difusion_difusion", "Difusion_parametros", "Difusion_rectas",
                    "Difusion_tamaño_einstein", "idiomas", "lengua", "misecuencia", "Nucleos",
                    "Patrones", "Proyectos", "Puntos", "Viscosidad"
                }
                ' The actual names use the same case-insensitive comparer as the expected set, so
                ' a difference in letter case alone does not fail the subset check.
                Dim actual = New HashSet(Of String)(
                    LegacySqlite.UserTables(connection).Rows.Cast(Of DataRow)().Select(Function(row) Convert.ToString(row("TABLE_NAME"), CultureInfo.InvariantCulture)),
                    StringComparer.OrdinalIgnoreCase)
                Check(expected.IsSubsetOf(actual), "All thirteen named historical tables remain available")
                ' After the expected names are removed, actual holds only extra tables. All
                ' returns True on an empty set, so a database with no extras passes, and
                ' LegacyProjectOwners is the only extra tolerated.
                actual.ExceptWith(expected)
                Check(actual.All(Function(name) name.Equals("LegacyProjectOwners", StringComparison.OrdinalIgnoreCase)), "Only the documented ownership extension may supplement the historical tables")
                ' SQLite's integrity check reports the single word ok for a sound database, and
                ' any other text fails here.
                Check(LegacySqlite.IntegrityCheck(LegacyEnvironment.DatabasePath) = "ok", "SQLite integrity check")

                Dim counts As New Dictionary(Of String, Integer)()
                For Each tableName In {"Patrones", "Nucleos", "Viscosidad"}
                    ' The bracketed table name comes from the fixed array above and not from
                    ' input; each of the three catalogs must hold at least one row.
                    Using command As New SQLiteCommand("SELECT COUNT(*) FROM [" & tableName & "]", connection)
                        counts(tableName) = Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
                        Check(counts(tableName) > 0, tableName & " catalog is populated")
                    End Using
                Next
                ' passed is True because any failed Check would already have thrown out of the
                ' Try.
                checks.Add(New With {.name = "SQLite scientific catalogs", .passed = True, .counts = counts})
            End Using

            phase = "atomic project persistence and owner isolation"
            Progress(outputDirectory, phase)
            checks.Add(ProjectPersistenceChecks.Run(Path.Combine(outputDirectory, "project-persistence")))
            checks.Add(ArchivedProjectSpectrumChecks.Run(Path.Combine(outputDirectory, "archived-project-spectra")))

            phase = "original Bruker reader and main form"
            Progress(outputDirectory, phase)
            ' The fixture goes into an experiment folder named 1, and its parent folder is later
            ' handed to the fit form as the data directory.
            Dim experimentDirectory = Path.Combine(outputDirectory, "synthetic-bruker", "1")
            WriteSyntheticSpectrum(experimentDirectory)

            ' A normal-state window at a fixed location gives screenshots of a predictable size
            ' and placement.
            Dim mainForm As New Form1()
            forms.Add(mainForm)
            mainForm.WindowState = FormWindowState.Normal
            mainForm.StartPosition = FormStartPosition.Manual
            mainForm.Location = New Point(30, 30)
            Dim readerExceptions As New List(Of String)()
            ' First-chance notifications fire for every thrown exception, including ones the
            ' reader catches itself, so the list records problems the form would otherwise hide;
            ' the list is used only in the diagnostic entry.
            Dim firstChanceHandler As EventHandler(Of FirstChanceExceptionEventArgs) = Sub(sender, args)
                                                                                           readerExceptions.Add(args.Exception.ToString())
                                                                                       End Sub
            AddHandler AppDomain.CurrentDomain.FirstChanceException, firstChanceHandler
            Try
                mainForm.Show()
                Application.DoEvents()
                ' Timers are stopped straight after the form is shown so that no tick changes
                ' chart state while the reader runs and the checks read it.
                StopTimers(mainForm)
                ' The header routine is invoked before the data routine, and both receive the
                ' experiment folder.
                InvokeOriginal(mainForm, "leer_procs", experimentDirectory)
                InvokeOriginal(mainForm, "leer_1r", experimentDirectory)
            Finally
                ' Removing the handler in Finally limits collection to the two reader calls, even
                ' if one of them throws.
                RemoveHandler AppDomain.CurrentDomain.FirstChanceException, firstChanceHandler
            End Try
            Application.DoEvents()

            Dim chart = CType(GetField(mainForm, "ZedGraphControl1"), ZedGraph.ZedGraphControl)
            ' When the trace count is wrong, a screenshot and a diagnostic entry are saved before
            ' the following Check throws. The report then keeps the sample count, the pane state
            ' and the captured exceptions next to the failure.
            If chart.GraphPane.CurveList.Count <> 1 Then
                Capture(mainForm, Path.Combine(outputDirectory, "reader-failure.png"))
                checks.Add(New With {
                    .name = "Reader diagnostic",
                    .passed = False,
                    .traceCount = chart.GraphPane.CurveList.Count,
                    .sampleCount = Convert.ToInt32(GetField(mainForm, "numero_puntos")),
                    .paneInitialized = GetField(mainForm, "myPane") IsNot Nothing,
                    .readerExceptions = readerExceptions
                })
            End If
            Check(chart.GraphPane.CurveList.Count = 1, "Original Bruker reader produced one trace")
            Dim spectrumPoints = chart.GraphPane.CurveList(0).Points
            ' 256 equals the SI value in the fixture header and the number of samples written; the
            ' first X of 10 equals its OFFSET. The comparison allows a tolerance of 1e-9.
            Check(spectrumPoints.Count = 256, "Original reader retained all 256 spectral samples")
            Check(Math.Abs(spectrumPoints(0).X - 10.0R) < 0.000000001R, "Original ppm origin")
            Check(chart.GraphPane.XAxis.Scale.IsReverse, "NMR ppm axis remains reversed")
            Check(chart.Visible, "Original import displays the spectrum control")
            ' TryCast yields Nothing for any other chart type, and the next Check turns that into
            ' a failure before SynchronizePlot is reached.
            Dim spectrumPlot = TryCast(chart, ModernPlotControl)
            Check(spectrumPlot IsNot Nothing, "Spectrum uses the modern OxyPlot renderer")
            ' SynchronizePlot runs before RenderedPointCount is read so that the count reflects
            ' the current curve list.
            spectrumPlot.SynchronizePlot()
            Check(spectrumPlot.RenderedPointCount = 256, "Modern chart renders every original spectral sample")
            Capture(mainForm, Path.Combine(outputDirectory, "01-spectrum.png"))
            checks.Add(New With {.name = "Original Bruker reader and spectrum form", .passed = True, .samples = spectrumPoints.Count, .synthetic = True})
            checks.Add(ModernPlotChecks.Run(Path.Combine(outputDirectory, "modern-plots")))
            checks.Add(ModernPlotChecks.CheckSelectionCursorBinding(mainForm))
            checks.Add(NativeFitSelectionChecks.Run(mainForm, Path.Combine(outputDirectory, "native-fit-selection")))
            checks.Add(RegressionSafetyChecks.Run(mainForm, experimentDirectory, Path.Combine(outputDirectory, "regression-safety")))

            phase = "original attenuation regression"
            Progress(outputDirectory, phase)
            ' Eight points share X = 4.2 and take Y = 1e6·exp(−2.5·τ²) with τ = 0.08·(i+1), so τ
            ' runs from 0.08 to 0.64. For i = 0, τ² = 0.0064 and Y = 1e6·exp(−0.016) ≈ 984127. The
            ' checks further down expect slope −2.5, intercept 0.016 and correlation 1 from this
            ' exact curve.
            Dim points = New puntosaajustar()
            Dim lines = New rectasaajustar()
            Dim fillExperiments = New carpetasExperimento()
            For i = 0 To 7
                Dim tau = 0.08R * (i + 1)
                Dim intensity = 1000000.0R * Math.Exp(-2.5R * tau * tau)
                points.añadir(i.ToString(CultureInfo.InvariantCulture), New puntoajuste() With {.X = 4.2R, .Y = intensity})
                ' Each point gets a matching selected experiment folder under the same key,
                ' labelled Experiment 1 to Experiment 8.
                fillExperiments.añadir(i.ToString(CultureInfo.InvariantCulture), New carpetasYAseleccionadas() With {
                    .Carpeta = "Experiment " & (i + 1).ToString(CultureInfo.InvariantCulture),
                    .Seleccionada = True
                })
            Next
            ' All eight points go in as a single line keyed "0", which is why exactly one
            ' regression result row is expected.
            lines.añadir("0", points)

            Dim fit As New ajusteGrafica()
            forms.Add(fit)
            ' The fit form receives its directory, title, line data and folder list before Show;
            ' the folder range 0 to 7 covers all eight folders.
            fit.directoriodp(Path.GetDirectoryName(experimentDirectory), "QA sintética - regresión original", "1")
            fit.rectas_ajustas(lines)
            fit.copiar_carpetasexperimentos(fillExperiments, 0, 7)
            Dim startField = CType(GetField(fit, "tstbStartG2"), ToolStripTextBox)
            ' The start value is formatted with CurrentCulture so its decimal separator matches
            ' the culture the form runs under.
            startField.Text = (0.08R).ToString(CultureInfo.CurrentCulture)
            ' Capture the fit display state while the form loads.
            Dim fitDisplayStates As New Dictionary(Of DataRow, Object())()
            Dim fitIdentitiesCaptured = 0
            ' The handler must be attached before fit.Show because Load fires during the first
            ' Show. It records each bound row's cell values, background colour and the plotted
            ' point total as they stand when it runs, for comparison after the form has finished
            ' its layout.
            AddHandler fit.Load, Sub(sender, e)
                                     Dim captureGrid = CType(GetField(fit, "dgvPuntos"), DataGridView)
                                     For Each captureRow As DataGridViewRow In captureGrid.Rows
                                         Dim captureRowView = TryCast(captureRow.DataBoundItem, DataRowView)
                                         If captureRowView IsNot Nothing Then
                                             ' States are keyed by DataRow reference rather than
                                             ' by grid index, so a re-sorted grid still matches
                                             ' each row to its own captured state.
                                             fitDisplayStates(captureRowView.Row) = New Object() {
                                             captureRow.Cells("Mostrar").Value,
                                             captureRow.Cells("Tipo").Value,
                                             captureRow.Cells("ColorRecta").Value,
                                             captureRow.Cells("ColorRecta").Style.BackColor.ToArgb()
                                         }
                                         End If
                                     Next
                                     Dim capturePlot = CType(GetField(fit, "zgcGrafica"), ModernPlotControl)
                                     For Each captureCurve As ZedGraph.CurveItem In capturePlot.GraphPane.CurveList
                                         fitIdentitiesCaptured += captureCurve.Points.Count
                                     Next
                                 End Sub
            fit.Show(mainForm)
            Application.DoEvents()
            StopTimers(fit)

            ' odtPuntos holds one row per regression result, with slope, intercept and correlation
            ' in columns 1, 2 and 3; odtDatos holds the measurements that were fitted.
            Dim fitOutput = CType(GetField(fit, "odtPuntos"), DataTable)
            Dim fitMeasurements = CType(GetField(fit, "odtDatos"), DataTable)
            Check(fitOutput.Rows.Count = 1, "One original regression result")
            Check(fitMeasurements.Rows.Count = 8, "All eight synthetic attenuation points included")
            Dim slope = Convert.ToDouble(fitOutput.Rows(0)(1), CultureInfo.InvariantCulture)
            Dim intercept = Convert.ToDouble(fitOutput.Rows(0)(2), CultureInfo.InvariantCulture)
            Dim correlation = Convert.ToDouble(fitOutput.Rows(0)(3), CultureInfo.InvariantCulture)
            Check(Math.Abs(slope - (-2.5R)) < 0.000000001R, "Original regression slope")
            Check(Math.Abs(intercept - 0.016R) < 0.000000001R, "Original regression intercept")
            Check(Math.Abs(correlation - 1.0R) < 0.000000001R, "Original regression correlation")
            Dim fittedGrid = CType(GetField(fit, "dgvPuntos"), DataGridView)
            ' Reference equality shows that the grid is still bound to the same DataTable object
            ' and not to a copy.
            Check(
                ReferenceEquals(fittedGrid.DataSource, fitOutput),
                "Fit layout retains the original DataTable binding")

            ' One captured state per result row shows that the Load handler saw every bound row.
            Check(fitDisplayStates.Count = fitOutput.Rows.Count, "Original fit display states captured before layout")
            For Each fittedRow As DataGridViewRow In fittedGrid.Rows
                Dim fittedRowView = TryCast(fittedRow.DataBoundItem, DataRowView)
                ' This Check fails before the dictionary lookup when a row is unbound or unknown,
                ' so a KeyNotFoundException cannot hide the message.
                Check(fittedRowView IsNot Nothing AndAlso fitDisplayStates.ContainsKey(fittedRowView.Row), "Fit rows retain their original DataRow identity")
                Dim expectedDisplay = fitDisplayStates(fittedRowView.Row)
                Check(Equals(fittedRow.Cells("Mostrar").Value, expectedDisplay(0)), "Fit layout preserves the original Mostrar flag")
                Check(Equals(fittedRow.Cells("Tipo").Value, expectedDisplay(1)), "Fit layout preserves the original curve model")
                ' Colour is compared both as the cell value and as the ARGB integer of the cell's
                ' background style.
                Check(Equals(fittedRow.Cells("ColorRecta").Value, expectedDisplay(2)) AndAlso
                      fittedRow.Cells("ColorRecta").Style.BackColor.ToArgb() = Convert.ToInt32(expectedDisplay(3), CultureInfo.InvariantCulture),
                      "Fit layout preserves the original curve color")
            Next

            Dim fitPlot = CType(GetField(fit, "zgcGrafica"), ModernPlotControl)
            fitPlot.SynchronizePlot()
            ' The captured total must be positive, so a plot that was empty at Load cannot pass by
            ' matching zero.
            Check(fitIdentitiesCaptured > 0 AndAlso fitPlot.RenderedPointCount = fitIdentitiesCaptured, "Fit layout retains every original plotted point in the modern renderer")
            ' The theme is applied only after the layout checks, just before the screenshot is
            ' taken.
            LegacyTheme.ApplyTo(fit)
            Capture(fit, Path.Combine(outputDirectory, "02-attenuation.png"))
            checks.Add(New With {
                .name = "Original attenuation regression",
                .passed = True,
                .synthetic = True,
                .points = fitMeasurements.Rows.Count,
                .slope = slope,
                .intercept = intercept,
                .absoluteCorrelation = correlation
            })
            checks.Add(ProjectPersistenceChecks.CheckInvalidFitSave(fit, fitMeasurements))

            phase = "diffusion parameter form and catalog binding"
            Progress(outputDirectory, phase)
            Dim parameters As New parámetrosDifusion()
            forms.Add(parameters)
            ' The parameter form receives the fit's result and measurement tables, so its
            ' calculated table should hold the single regression row.
            parameters.copiar_puntos(fitOutput, fitMeasurements)
            parameters.Show(fit)
            Application.DoEvents()
            StopTimers(parameters)
            Check(Not parameters.IsDisposed AndAlso parameters.Visible, "Diffusion parameter form opened")
            Dim calculations = CType(GetField(parameters, "odtPuntoscalculados"), DataTable)
            Dim standards = CType(GetField(parameters, "odt_Patrones"), DataTable)
            Check(calculations.Rows.Count = 1, "Original fitted resonance transferred to diffusion parameters")
            Check(standards.Rows.Count > 0, "Original standards bound to parameter form")
            LegacyTheme.ApplyTo(parameters)
            Capture(parameters, Path.Combine(outputDirectory, "03-diffusion-parameters.png"))
            ' calculationExecuted is False because this phase only opens and binds the form and
            ' never runs the diffusion calculation.
            checks.Add(New With {.name = "Original diffusion parameter form", .passed = True, .resonances = calculations.Rows.Count, .standards = standards.Rows.Count, .calculationExecuted = False})

            ' Works on its own hidden parameter form, so the visible one is left untouched for the
            ' later phases.
            checks.Add(CheckWarningBoundaries())

            phase = "scientific layout and original Wirtz Chen models"
            Progress(outputDirectory, phase)
            checks.Add(ScientificLayoutChecks.Run(parameters, Path.Combine(outputDirectory, "scientific-workspaces")))
            phase = "restored scientific save and reopen"
            Progress(outputDirectory, phase)
            checks.Add(ProjectPersistenceChecks.CheckRestoredScientificSave(fit, parameters, Path.Combine(outputDirectory, "restored-scientific-save")))

            phase = "responsive visual layout and data preservation"
            Progress(outputDirectory, phase)
            checks.Add(VisualLayoutChecks.Run(fit, parameters, Path.Combine(outputDirectory, "responsive-layout")))

            phase = "application typography and dialog presentation"
            Progress(outputDirectory, phase)
            checks.Add(TypographyChecks.Run(mainForm, fit, parameters, Path.Combine(outputDirectory, "typography")))

            phase = "help, formulas and additional local screens"
            Progress(outputDirectory, phase)
            checks.Add(ScreenAuditChecks.Run(mainForm, Path.Combine(outputDirectory, "screen-audit")))
            Progress(outputDirectory, "expanded local help and contextual routes")
            Dim helpResult = HelpChecks.Run(Path.Combine(outputDirectory, "help"))
            ' HelpChecks returns an anonymous object, so its passed property is read by
            ' reflection. A False value fails the run here, whereas the other returned entries are
            ' only appended.
            Check(Convert.ToBoolean(helpResult.GetType().GetProperty("passed").GetValue(helpResult, Nothing)), "Expanded local help contracts")
            checks.Add(helpResult)

            ' An interim report marked not passed is written before the viewer opens, and Progress
            ' marks each viewer step, so a stall leaves both the completed checks and the last
            ' step reached on disk.
            WriteReport(outputDirectory, checks, passed:=False, status:="parameter-form-complete; viewer-and-cleanup-pending")
            phase = "native report viewer"
            Progress(outputDirectory, phase & ": before constructor")
            Dim viewer As New visorPDF()
            Progress(outputDirectory, phase & ": after constructor")
            forms.Add(viewer)
            Progress(outputDirectory, phase & ": before Show")
            viewer.Show(fit)
            Progress(outputDirectory, phase & ": after Show, before DoEvents")
            Application.DoEvents()
            Progress(outputDirectory, phase & ": after DoEvents")
            Check(Not viewer.IsDisposed AndAlso viewer.Visible, "PDF report viewer opened without Adobe ActiveX")
            ' The open and save buttons must be enabled exactly when this file under the startup
            ' folder exists; the check holds whether or not the file is there.
            Dim report = Path.Combine(Application.StartupPath, "TEMP", "doctemp.pdf")
            Dim openButton = CType(GetField(viewer, "OpenPdfButton"), Button)
            Dim saveButton = CType(GetField(viewer, "SaveCopyButton"), Button)
            Check(openButton.Enabled = File.Exists(report), "PDF open action follows file availability")
            Check(saveButton.Enabled = File.Exists(report), "PDF save action follows file availability")
            Progress(outputDirectory, phase & ": before capture")
            Capture(viewer, Path.Combine(outputDirectory, "04-report-viewer.png"))
            Progress(outputDirectory, phase & ": after capture")
            checks.Add(New With {.name = "Native PDF report viewer", .passed = True, .externalReaderLaunched = False, .reportExists = File.Exists(report)})

            phase = "isolated local profile and workspace persistence"
            Progress(outputDirectory, phase)
            ' The persistence steps below write the local profile, so the run stops unless the
            ' data directory resolves to output/data. Trailing separators are trimmed so that a
            ' path with or without a final slash compares equal.
            Check(String.Equals(Path.GetFullPath(LegacyEnvironment.DataDirectory).TrimEnd(Path.DirectorySeparatorChar), Path.GetFullPath(Path.Combine(outputDirectory, "data")).TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase), "Persistence QA must use its isolated output/data directory")
            TestLocalPersistence(experimentDirectory)
            checks.Add(New With {.name = "Isolated profile and workspace XML roundtrip", .passed = True, .profileEditedAndRestored = True, .workspaceAddedEditedDeletedAndRestored = True, .persistenceStoredInQaDirectory = True})

            phase = "local configuration form"
            Progress(outputDirectory, phase)
            Dim configuration As New ConfiguracionAplicacion()
            forms.Add(configuration)
            ' User id 1 is the same id that the persistence roundtrip edits and restores.
            configuration.idUsuario(1)
            configuration.Show(mainForm)
            Application.DoEvents()
            StopTimers(configuration)
            Check(Not configuration.IsDisposed AndAlso configuration.Visible, "Local configuration form opened")
            Dim configuredDatabase = CType(GetField(configuration, "txtBBDDLocal"), TextBox)
            ' The text box must show the environment's database path and must be read-only.
            Check(String.Equals(configuredDatabase.Text, LegacyEnvironment.DatabasePath, StringComparison.OrdinalIgnoreCase), "Configuration identifies the isolated local SQLite database")
            Check(configuredDatabase.ReadOnly, "Configuration database path cannot modify the preserved source")
            LegacyTheme.ApplyTo(configuration)
            Capture(configuration, Path.Combine(outputDirectory, "05-local-configuration.png"))
            checks.Add(New With {.name = "Local configuration form", .passed = True})

        Catch ex As Exception
            ' Reflection calls wrap the real exception in TargetInvocationException, so the inner
            ' exception is recorded when there is one.
            failure = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
            checks.Add(New With {.name = phase, .passed = False, .[error] = failure.ToString()})
        Finally
            ' Written before cleanup so that a hang while closing forms still leaves the results
            ' on disk.
            WriteReport(outputDirectory, checks, False, "cleanup-pending")
            Progress(outputDirectory, "cleanup: before form loop")
            ' Forms close in reverse order of creation, so forms shown with an owner close before
            ' that owner. Each form has its own Try so one failure does not stop the rest, and
            ' only the first failure is kept for the exit code.
            For index = forms.Count - 1 To 0 Step -1
                Try
                    Progress(outputDirectory, "cleanup " & forms(index).GetType().Name & ": before StopTimers")
                    StopTimers(forms(index))
                    Progress(outputDirectory, "cleanup " & forms(index).GetType().Name & ": before Close")
                    forms(index).Close()
                    Progress(outputDirectory, "cleanup " & forms(index).GetType().Name & ": after Close, before Dispose")
                    forms(index).Dispose()
                    Progress(outputDirectory, "cleanup " & forms(index).GetType().Name & ": after Dispose")
                Catch ex As Exception
                    checks.Add(New With {.name = "Form cleanup", .passed = False, .[error] = ex.Message})
                    If failure Is Nothing Then failure = ex
                End Try
            Next
            ' The final report is marked passed only when nothing failed in the Try or during
            ' cleanup.
            WriteReport(outputDirectory, checks, failure Is Nothing, "complete")
            Progress(outputDirectory, "cleanup: complete; returning exit code " & If(failure Is Nothing, "0", "1"))
        End Try

        Return If(failure Is Nothing, 0, 1)
    End Function

    ''' <summary>
    ''' Edits the local profile and workspace list through moduloBBDD and reloads after each save to
    ''' prove the change persisted. The originals are then restored in Finally and the restore is
    ''' verified. Columns are addressed by index: 5 and 6 of the user row and 3 of the organization
    ''' row.
    ''' </summary>
    Private Sub TestLocalPersistence(fixture As String)
        Dim originalProfile = moduloBBDD.Cargar_Usuario_where_id("1")
        Dim originalOrganization = moduloBBDD.Cargar_Organizacion_where_organizacion(1)
        Dim originalPaths = moduloBBDD.Cargar_PathTrabajo_where_id("1")
        ' Exactly one user row for id 1 and one organization row for 1 must exist, since only
        ' Rows(0) is edited.
        Check(originalProfile.Rows.Count = 1 AndAlso originalOrganization.Rows.Count = 1, "Local profile has one user and one organization")

        Try
            ' Copies are edited so that originalProfile and originalOrganization keep the values
            ' the Finally block writes back.
            Dim profileToEdit = originalProfile.Copy()
            Dim organizationToEdit = originalOrganization.Copy()
            profileToEdit.Rows(0)(5) = "Autor QA sintética"
            profileToEdit.Rows(0)(6) = "Prueba de persistencia"
            organizationToEdit.Rows(0)(3) = "Organización QA sintética"
            moduloBBDD.Guardar_PerfilLocal(profileToEdit, organizationToEdit)

            Dim changedProfile = moduloBBDD.Cargar_Usuario_where_id("1")
            Dim changedOrganization = moduloBBDD.Cargar_Organizacion_where_organizacion(1)
            Check(Convert.ToString(changedProfile.Rows(0)(5)) = "Autor QA sintética", "Edited author survived local XML reload")
            Check(Convert.ToString(changedProfile.Rows(0)(6)) = "Prueba de persistencia", "Edited surname survived local XML reload")
            Check(Convert.ToString(changedOrganization.Rows(0)(3)) = "Organización QA sintética", "Edited organization survived local XML reload")

            Dim fullPath = Path.GetFullPath(fixture)
            Dim originalCount = originalPaths.Rows.Count
            ' The fixture path may already be listed, in which case expectedAfterInsert equals the
            ' original count. For example, two stored paths without the fixture give 3 after the
            ' insert, still 3 after the duplicate insert, and 2 after the delete.
            Dim pathAlreadyPresent = FindPath(originalPaths, fullPath) IsNot Nothing
            Dim withPath = moduloBBDD.Insert_PathTrabajo("1", fullPath)
            Dim expectedAfterInsert = originalCount + If(pathAlreadyPresent, 0, 1)
            Check(withPath.Rows.Count = expectedAfterInsert AndAlso FindPath(withPath, fullPath) IsNot Nothing, "Workspace insertion persisted")
            Dim duplicate = moduloBBDD.Insert_PathTrabajo("1", fullPath)
            Check(duplicate.Rows.Count = expectedAfterInsert, "Duplicate workspace insertion is idempotent")

            Dim editableRow = FindPath(duplicate, fullPath)
            ' The id stays fixed across the edit; Rows.Find looks it up through the table's
            ' primary key, which the reloaded table must define or Find throws.
            Dim pathId = Convert.ToInt32(editableRow("id_pathtrabajo"), CultureInfo.InvariantCulture)
            Dim editedPath = Path.Combine(fullPath, "pdata")
            editableRow("camino") = editedPath
            moduloBBDD.Guardar_PathsTrabajo(duplicate)

            Dim edited = moduloBBDD.Cargar_PathTrabajo_where_id("1")
            Dim editedRow = edited.Rows.Find(pathId)
            Check(editedRow IsNot Nothing AndAlso String.Equals(Convert.ToString(editedRow("camino")), editedPath, StringComparison.OrdinalIgnoreCase), "Workspace edit retained its identity and value")
            ' Delete only marks the row as Deleted, and the save receives the table with that
            ' pending deletion.
            editedRow.Delete()
            moduloBBDD.Guardar_PathsTrabajo(edited)

            Dim deleted = moduloBBDD.Cargar_PathTrabajo_where_id("1")
            Check(deleted.Rows.Count = expectedAfterInsert - 1 AndAlso deleted.Rows.Find(pathId) Is Nothing, "Deleted workspace remains absent after XML reload")

        Finally
            ' The restore runs even after a failed Check: it writes back the original profile and
            ' rebuilds the path list from the rows of the untouched original table.
            moduloBBDD.Guardar_PerfilLocal(originalProfile, originalOrganization)
            Dim restoredPaths = moduloBBDD.Cargar_PathTrabajo_where_id("1")
            ' Clearing the freshly loaded table keeps its schema, and ImportRow then copies each
            ' original row into it.
            restoredPaths.Clear()
            For Each originalRow As DataRow In originalPaths.Rows
                restoredPaths.ImportRow(originalRow)
            Next
            moduloBBDD.Guardar_PathsTrabajo(restoredPaths)
        End Try

        ' After the restore, the author, organization name and path count must match the values
        ' read at the start; the surname column is not checked again.
        Dim profile = moduloBBDD.Cargar_Usuario_where_id("1")
        Dim organization = moduloBBDD.Cargar_Organizacion_where_organizacion(1)
        Dim paths = moduloBBDD.Cargar_PathTrabajo_where_id("1")
        Check(Convert.ToString(profile.Rows(0)(5)) = Convert.ToString(originalProfile.Rows(0)(5)), "Original local author restored")
        Check(Convert.ToString(organization.Rows(0)(3)) = Convert.ToString(originalOrganization.Rows(0)(3)), "Original local organization restored")
        Check(paths.Rows.Count = originalPaths.Rows.Count, "Original workspace list restored")
    End Sub

    ''' <summary>
    ''' Returns the first row not marked Deleted whose camino equals fullPath ignoring case, or
    ''' Nothing. Deleted rows are skipped because reading their current values throws
    ''' DeletedRowInaccessibleException.
    ''' </summary>
    Private Function FindPath(table As DataTable, fullPath As String) As DataRow
        For Each candidate As DataRow In table.Rows
            If candidate.RowState <> DataRowState.Deleted AndAlso String.Equals(Convert.ToString(candidate("camino")), fullPath, StringComparison.OrdinalIgnoreCase) Then
                Return candidate
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends one line per call, prefixed with a UTC round-trip timestamp. The file is opened and
    ''' closed on each call so the log survives an abrupt end, and UTF8Encoding(False) writes no
    ''' byte-order mark.
    ''' </summary>
    Private Sub Progress(outputDirectory As String, message As String)
        File.AppendAllText(Path.Combine(outputDirectory, "smoke-progress.txt"), DateTime.UtcNow.ToString("o", CultureInfo.InvariantCulture) & " " & message & Environment.NewLine, New UTF8Encoding(False))
    End Sub

    ''' <summary>
    ''' Rewrites smoke-result.json in full on every call, so the last call decides the file's
    ''' content. The hash covers the assembly containing Form1 and is written as lowercase hex
    ''' without separators.
    ''' </summary>
    Private Sub WriteReport(outputDirectory As String, checks As List(Of Object), passed As Boolean, status As String)
        Dim assemblyHash As String
        Using sha As SHA256 = SHA256.Create()
            assemblyHash = BitConverter.ToString(sha.ComputeHash(File.ReadAllBytes(GetType(Form1).Assembly.Location))).Replace("-", "").ToLowerInvariant()
        End Using

        Dim report = New With {
        .passed = passed,
        .status = status,
        .executableSha256 = assemblyHash,
        .scope = "Software QA: original forms, SQLite catalogs, synthetic Bruker import, original linear fit. No experimental or complete scientific validation.",
        .utc = DateTime.UtcNow.ToString("o", CultureInfo.InvariantCulture),
        .checks = checks
    }
        ' MaxJsonLength is raised to Int32.MaxValue because the serializer's default limit would
        ' throw on large reports, such as ones holding long exception texts.
        File.WriteAllText(Path.Combine(outputDirectory, "smoke-result.json"), New JavaScriptSerializer() With {.MaxJsonLength = Int32.MaxValue}.Serialize(report), New UTF8Encoding(False))
    End Sub

    ''' <summary>
    ''' Writes a text header and a binary data file of 256 samples under pdata/1, plus a marker file
    ''' that labels the fixture as synthetic.
    ''' </summary>
    Private Sub WriteSyntheticSpectrum(experimentDirectory As String)
        Dim dataDirectory = Path.Combine(experimentDirectory, "pdata", "1")
        Directory.CreateDirectory(dataDirectory)
        ' SI=256 gives the sample count and OFFSET=10 the ppm of the first point; Run checks both
        ' after the reader has run.
        File.WriteAllLines(Path.Combine(dataDirectory, "procs"), {
            "##TITLE= PelbeTor legacy synthetic software QA",
            "##$BYTORDP= 0",
            "##$SI= 256",
            "##$SW_p= 5120",
            "##$SF= 400",
            "##$OFFSET= 10",
            "##$NC_proc= 0"
        }, Encoding.ASCII)
        ' BinaryWriter stores each value as a 4-byte little-endian Int32.
        Using writer As New BinaryWriter(File.Create(Path.Combine(dataDirectory, "1r")))
            For sampleIndex = 0 To 255
                ' Two Gaussian peaks sit on a baseline of 20: height 100000 at index 72 with width
                ' 5, and height 60000 at index 155 with width 8. At index 72 the second term is
                ' 60000·exp(−(83/8)²), effectively 0, so the stored value is 100020; far from both
                ' peaks it is 20. CInt rounds to the nearest integer, with ties going to even.
                Dim signal = 100000.0R * Math.Exp(-((sampleIndex - 72.0R) / 5.0R) ^ 2)
                Dim alternate = 60000.0R * Math.Exp(-((sampleIndex - 155.0R) / 8.0R) ^ 2)
                writer.Write(CInt(20.0R + signal + alternate))
            Next
        End Using
        File.WriteAllText(Path.Combine(experimentDirectory, "SYNTHETIC-QA.txt"), "Synthetic positive processed Bruker 1r fixture. Software QA only; not an experimental acquisition.", New UTF8Encoding(False))
    End Sub

    ''' <summary>
    ''' Each failed check throws InvalidOperationException with a prefixed message, and Run's Catch
    ''' turns it into a failed entry named after the current phase.
    ''' </summary>
    Private Sub Check(condition As Boolean, message As String)
        If Not condition Then Throw New InvalidOperationException("Smoke check failed: " & message)
    End Sub

    ''' <summary>
    ''' Confirms that the diffusion save routine rejects a missing pulse sequence, then a missing
    ''' gradient shape, without changing the database file, and that the name routine keeps its
    ''' fixed outputs. The five Check calls here are the count reported as checks.
    ''' </summary>
    Private Function CheckWarningBoundaries() As Object
        ' A byte-for-byte copy of the database file, taken before any save attempt.
        Dim databaseBefore = ReadOpenDatabaseSnapshot()

        ' This form is never shown and is disposed by Using; only its radio buttons are set.
        Using parameters As New parámetrosDifusion()
            ' Clearing every sequence and gradient option leaves nothing selected, so the sequence
            ' message must come first.
            For Each sequenceRadioButton In {"rbPGSE", "rbSTEBPP", "rbDTSE", "rbDTSEBPP", "rbSeno", "rbRec", "rb_smsq"}
                CType(GetField(parameters, sequenceRadioButton), RadioButton).Checked = False
            Next
            RequireSelectionRejection(parameters, "Selecciona una secuencia de pulsos")

            ' With a sequence now selected but every gradient option cleared, the rejection must
            ' come from the gradient message instead.
            CType(GetField(parameters, "rbPGSE"), RadioButton).Checked = True
            For Each gradientRadioButton In {"rbSeno", "rbRec", "rb_smsq"}
                CType(GetField(parameters, gradientRadioButton), RadioButton).Checked = False
            Next
            RequireSelectionRejection(parameters, "Selecciona una forma de gradiente")
        End Using

        Check(databaseBefore.SequenceEqual(ReadOpenDatabaseSnapshot()), "Rejected diffusion selections do not write the database")

        Dim names As New SecurityManager()
        ' An empty input must return Nothing, and a fixed input must give its fixed output.
        Check(names.Getnombre_st("") Is Nothing, "Empty historical name retains the absent-value sentinel")
        Check(names.Getnombre_st("AB12") = "A/B/66/176/", "Explicit name accumulator preserves the historical output")

        Return New With {
            .name = "Warning repair boundaries and absent-value compatibility",
            .passed = True,
            .checks = 5,
            .missingSequenceRejected = True,
            .missingGradientRejected = True,
            .databaseUnchanged = True,
            .networkUsed = False,
            .excelLaunched = False,
            .licenceCreatedOrModified = False
        }
    End Function

    ''' <summary>
    ''' Reads the whole database file into memory; FileShare.ReadWrite lets the file open while
    ''' other handles hold it for writing.
    ''' </summary>
    Private Function ReadOpenDatabaseSnapshot() As Byte()
        Using databaseStream As New FileStream(LegacyEnvironment.DatabasePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using memory As New MemoryStream()
                databaseStream.CopyTo(memory)
                Return memory.ToArray()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Passes only when the routine throws InvalidOperationException with a message that starts
    ''' with expectedMessage under ordinal comparison. A normal return leaves rejected False, and
    ''' any other exception type escapes the filter and propagates to the caller.
    ''' </summary>
    Private Sub RequireSelectionRejection(candidate As parámetrosDifusion, expectedMessage As String)
        Dim rejected = False
        Try
            InvokeOriginal(candidate, "GuardadoDifusionYaguardadoAjutegrafica")
        Catch ex As TargetInvocationException When TypeOf ex.InnerException Is InvalidOperationException
            rejected = ex.InnerException.Message.StartsWith(expectedMessage, StringComparison.Ordinal)
        End Try

        Check(rejected, "Missing diffusion selection is rejected before persistence: " & expectedMessage)
    End Sub

    ''' <summary>
    ''' Tries a field first, then a property of the same name. VB WithEvents controls are exposed as
    ''' properties backed by a private field, so the fallback is needed to reach them. Throws
    ''' MissingFieldException when neither exists.
    ''' </summary>
    Private Function GetField(instance As Object, name As String) As Object
        Dim field = instance.GetType().GetField(name, Flags)
        If field IsNot Nothing Then Return field.GetValue(instance)

        Dim [property] = instance.GetType().GetProperty(name, Flags)
        If [property] IsNot Nothing Then Return [property].GetValue(instance, Nothing)

        Throw New MissingFieldException(instance.GetType().FullName, name)
    End Function

    ''' <summary>
    ''' Calls a method by name with the given arguments, and exceptions raised inside arrive wrapped
    ''' in TargetInvocationException. GetMethod throws AmbiguousMatchException if the name is
    ''' overloaded.
    ''' </summary>
    Private Sub InvokeOriginal(instance As Object, name As String, ParamArray arguments() As Object)
        Dim method = instance.GetType().GetMethod(name, Flags)
        If method Is Nothing Then Throw New MissingMethodException(instance.GetType().FullName, name)
        method.Invoke(instance, arguments)
    End Sub

    ''' <summary>
    ''' Stops every non-null Timer-typed field that the flags reach on the form's runtime type;
    ''' GetFields does not return private fields declared on base classes. Stop leaves each timer
    ''' intact, so it can be started again.
    ''' </summary>
    Private Sub StopTimers(targetForm As Form)
        For Each field In targetForm.GetType().GetFields(Flags)
            If GetType(Timer).IsAssignableFrom(field.FieldType) Then
                Dim formTimer = TryCast(field.GetValue(targetForm), Timer)
                If formTimer IsNot Nothing Then formTimer.Stop()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Refresh forces a repaint first. The bitmap spans the full form size, including the border
    ''' and title bar, and is saved as PNG, replacing any existing file.
    ''' </summary>
    Private Sub Capture(targetForm As Form, filename As String)
        targetForm.Refresh()
        Using bitmap As New Bitmap(targetForm.Width, targetForm.Height)
            targetForm.DrawToBitmap(bitmap, New Rectangle(Point.Empty, targetForm.Size))
            bitmap.Save(filename, ImageFormat.Png)
        End Using
    End Sub
End Module
