' Loads a fixed set of application windows in a local session, shows each one owned by the main
' form, and records pass/fail checks on layout, font sizes, caption fit, grid text fit,
' reachability and rendered ink, writing PNG captures and a JSON summary to the output directory.
' Run drives the work: it creates each window by reflection, either by type name or through a
' static factory, lets PrepareLocal seed it, hands it to AuditWindow, and then stops its timers
' and disposes it. AuditWindow picks the specialised interaction check by window type, and each of
' those checks saves and restores the controls it touches. All checks share one failures list and
' one running count through Check. The SQLite database is hashed before and after to confirm the
' run left it unchanged.
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Script.Serialization

''' <summary>
''' Actual local on-screen audit. Every checked window is loaded and displayed. Live cloud authentication,
''' saving commands, report/catalogue writes and any action outside the isolated local session are excluded
''' and reported explicitly, even though all loaded inputs are inspected.
''' </summary>
Public Module ScreenAuditChecks
    ''' <summary>
    ''' Binding flags used by every reflective lookup here, so private and static members of the
    ''' audited forms are found as well as public ones.
    ''' </summary>
    Private ReadOnly Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or
                                             BindingFlags.Public Or BindingFlags.NonPublic
    ''' <summary>
    ''' Type names are resolved under the PELBETOR namespace and loaded in this order. Each entry
    ''' must name a Form subclass with a parameterless constructor; otherwise creation throws and
    ''' the name is recorded as a failure.
    ''' </summary>
    Private ReadOnly LocalNames() As String = {"nuevoLogotipo", "_gestionDatos", "gestionProyectos",
                                               "verPatron", "verViscosidad", "_Missecuencias",
                                               "_Mispaths", "_Patrones", "_Nucleos", "_Viscosidades",
                                               "_Proyectos",
                                               "opcionesInformaGrafica", "opcionesInformeGraficapdf"}
    ''' <summary>
    ''' Returns the anonymous result object that is also serialised to JSON. It throws after writing
    ''' the JSON when any check failed, so the file exists for failed runs too.
    ''' </summary>
    Public Function Run(ByVal main As Form, ByVal outputDir As String) As Object
        ' Normalising first makes the later prefix comparison work on absolute paths rather than
        ' relative ones.
        outputDir = IO.Path.GetFullPath(outputDir)
        Directory.CreateDirectory(outputDir)
        ' The session root is the parent of the output directory with one trailing separator. For
        ' an output directory X\screens it is X\, and the separator stops a sibling such as X2
        ' from matching the prefix.
        Dim sessionDir = IO.Path.GetDirectoryName(outputDir).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        ' Refuses to run unless the application's data directory lies under the session root, so
        ' the audit only proceeds against the session's own data.
        Require(IO.Path.GetFullPath(LegacyEnvironment.DataDirectory).StartsWith(sessionDir, StringComparison.OrdinalIgnoreCase),
                "Screen audit requires the QA session's isolated data directory")
        ' Baseline hash taken before any window loads; it is compared at the end of Run.
        Dim databaseHash = FileHash(LegacyEnvironment.DatabasePath)
        Dim records As New List(Of Object)
        Dim failures As New List(Of String)
        Dim warnings As New List(Of String)
        ' Both counters are passed ByRef through the helpers: count is every Check evaluated, and
        ' loadedCount counts only windows whose Load event actually fired.
        Dim count = 0, loadedCount = 0
        For Each name In LocalNames
            Dim window As Form = Nothing
            Try
                ' Passing True makes GetType throw for an unknown name instead of returning
                ' Nothing, and the cast throws if the type is not a Form; both cases land in the
                ' Catch below.
                window = CType(Activator.CreateInstance(GetType(Form1).Assembly.GetType("PELBETOR." & name, True)), Form)
                ' Seeding happens before AuditWindow shows the window, so the window's Load sees
                ' the user id or catalogue record already set.
                PrepareLocal(window, name)
                AuditWindow(window, main, name, outputDir, records, failures, warnings, count, loadedCount)
            Catch exception As Exception
                ' RootException strips reflection wrappers, so the recorded text is the exception
                ' raised inside the window code.
                failures.Add(name & ": " & RootException(exception).ToString())
            Finally
                ' Timers are stopped before disposal, and this runs even when creation or auditing
                ' failed partway.
                If window IsNot Nothing Then
                    StopTimers(window)
                    window.Dispose()
                End If
            End Try
        Next
        ' These windows come from static factory methods rather than constructors; each method
        ' must be parameterless and return a Form.
        For Each methodName In {"CreateContentsWindow", "CreateIndexWindow", "CreateSearchWindow",
                                "CreateAboutWindow", "CreatePreviewWindow"}
            Dim window As Form = Nothing
            Try
                ' Only the formula preview factory lives on FormulaPresentation; the four help and
                ' about factories are looked up on LegacyHelp.
                Dim owner = If(methodName = "CreatePreviewWindow", "FormulaPresentation", "LegacyHelp")
                Dim method = GetType(Form1).Assembly.GetType("PELBETOR." & owner, True).GetMethod(methodName, Flags)
                Require(method IsNot Nothing, owner & "." & methodName & " exists")
                ' Invoke with a Nothing target needs the method to be Shared; an instance method
                ' would throw and be recorded as a failure.
                window = CType(method.Invoke(Nothing, Nothing), Form)
                AuditWindow(window, main, methodName, outputDir, records, failures, warnings, count, loadedCount)
            Catch exception As Exception
                failures.Add(methodName & ": " & RootException(exception).ToString())
            Finally
                If window IsNot Nothing Then
                    StopTimers(window)
                    window.Dispose()
                End If
            End Try
        Next
        Dim sensitiveWindows As New List(Of Object)
        ' The login window is checked without being shown, and its records go to a separate list
        ' reported as constructorOnlyChecks.
        CheckLoginConstructor(sensitiveWindows, failures, count)
        ' This counts as a regular check, so a changed database fails the run; the same comparison
        ' is recomputed below for the databaseUnchanged field.
        Check(databaseHash = FileHash(LegacyEnvironment.DatabasePath),
              "All additional previews preserved the isolated SQLite database byte for byte", failures, count)
        Dim result As Object = New With {
            .name = "Actual local screen Load, help, about and formula previews",
            .passed = failures.Count = 0,
            .checks = count,
            .actualLoadedForms = loadedCount,
            .screens = records,
            .constructorOnlyChecks = sensitiveWindows,
            .failures = failures,
            .textOverflowWarnings = warnings,
            .databaseUnchanged = databaseHash = FileHash(LegacyEnvironment.DatabasePath),
            .excluded = New Object() {
                New With {.form = "sobreNosotros", .reason = "Superseded by the new About window; its original Load eagerly creates the old licence form."},
                New With {.form = "gestionDatos", .reason = "Unused historical data manager retained in constructor-only typography checks; both active menu commands open _gestionDatos instead."},
                New With {.form = "CargarIdiomas", .reason = "Load opens an operator file picker and Excel/Jet import; no external file is selected by this audit."},
                New With {.form = "_Comparación", .reason = "Historical empty comparison placeholder with no populated Load contract."},
                New With {.form = "Authentication, licensing, updater and browser windows", .reason = "No credentials, cloud request, executable download, external browser or account mutation in a local visual check."}
            },
            .scope = "Actual isolated local Load and visible captures. Generic geometry, readable fonts, button captions, input/binding preservation and nonblank rendering are checked; long editable values are separately reported. This does not validate live cloud authentication, saving reports or catalogue writes."
        }
        ' The serialiser's length limit is raised to Integer.MaxValue so large screen records,
        ' failure lists and fingerprints do not make serialisation throw.
        Dim specific = (New JavaScriptSerializer() With {.MaxJsonLength = Integer.MaxValue}).Serialize(result)
        ' UTF8Encoding(False) writes the file without a byte-order mark.
        File.WriteAllText(IO.Path.Combine(outputDir, "screen-audit-result.json"), specific, New UTF8Encoding(False))
        ' Only the first ten failures go into the exception message to keep it bounded; the full
        ' list is already in the JSON file.
        If failures.Count > 0 Then Throw New InvalidOperationException(
            "Screen audit: " & String.Join(" | ", failures.GetRange(0, Math.Min(10, failures.Count)).ToArray()))
        Return result
    End Function
    ''' <summary>
    ''' Calls seeding methods by reflection on windows that need a user or a catalogue record before
    ''' Load; any other name is left untouched.
    ''' </summary>
    Private Sub PrepareLocal(ByVal window As Form, ByVal name As String)
        Select Case name
            Case "_Missecuencias", "_Mispaths", "_Proyectos" : Invoke(window, "usuario", 1)
            Case "_gestionDatos" : Invoke(window, "_identidad_usuario", 1)
            ' The record id comes from the local database, so these two windows fail the audit if
            ' their catalogue table is empty.
            Case "verPatron" : Invoke(window, "cargar_patron", FirstId("Patrones"))
            Case "verViscosidad" : Invoke(window, "cargarViscosidad", FirstId("Viscosidad"))
        End Select
    End Sub
    ''' <summary>
    ''' Returns the first column of the first row SQLite yields from the table, converted to
    ''' Integer. There is no ORDER BY, so that row is whichever the engine returns first.
    ''' </summary>
    Private Function FirstId(ByVal table As String) As Integer
        ' Table names cannot be bound as parameters, so the name is concatenated into the SQL;
        ' this check limits it to the two audited tables.
        Require(table = "Patrones" OrElse table = "Viscosidad", "Only audited local catalogue tables can be queried")
        Using connection As New SQLite.SQLiteConnection(LegacySqlite.ConnectionString(LegacyEnvironment.DatabasePath, True, True))
            connection.Open()
            Using command As New SQLite.SQLiteCommand("SELECT * FROM [" & table & "] LIMIT 1", connection)
                Using reader = command.ExecuteReader()
                    ' An empty table makes Read return False, which throws here instead of
                    ' returning a default id.
                    Require(reader.Read(), "Local fixture catalogue contains " & table)
                    ' Convert.ToInt32 with the invariant culture accepts integer or numeric-string
                    ' values and throws for values outside Integer range.
                    Return Convert.ToInt32(reader.GetValue(0), CultureInfo.InvariantCulture)
                End Using
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Shows one window, records whether Load ran, checks every presented control, captures a PNG,
    ''' runs any type-specific interaction check and appends one record. Every check goes through
    ''' Check, so count and failures are updated in place.
    ''' </summary>
    Private Sub AuditWindow(ByVal window As Form, ByVal main As Form, ByVal label As String,
                            ByVal outputDir As String, ByVal records As List(Of Object),
                            ByVal failures As List(Of String), ByVal warnings As List(Of String),
                            ByRef count As Integer, ByRef loadedCount As Integer)
        ' These locals are captured by the Load lambda and stay Nothing if Load never runs, which
        ' is how a missing Load is detected.
        Dim loaded = False, input As String = Nothing, result As String = Nothing,
            initialCatalogueInput As Object = Nothing, catalogueInput As Object = Nothing
        ' The handler is attached before Show so it runs during the first Load. It fingerprints
        ' the inputs before and after theming so the two can be compared.
        AddHandler window.Load, Sub()
                                    loaded = True
                                    ' Stops timers inside Load so timers started by the window's
                                    ' own handlers do not change values between the two
                                    ' fingerprints.
                                    StopTimers(window)
                                    ' Forces full opacity so a window that starts faded still
                                    ' renders for capture.
                                    window.Opacity = 1
                                    input = Fingerprint(window)
                                    initialCatalogueInput = CatalogueInputSnapshot(window)
                                    LegacyTheme.ApplyTo(window)
                                    result = Fingerprint(window)
                                    catalogueInput = CatalogueInputSnapshot(window)
                                End Sub
        ' Keeps audited windows off the taskbar; Show(main) makes each one owned by the main form.
        window.ShowInTaskbar = False
        window.Show(main)
        StopTimers(window)
        window.Opacity = 1
        ' Lets pending messages run, including paints and any events posted during Load, before
        ' layout is measured.
        Application.DoEvents()
        ' Timers are stopped again because handlers run by DoEvents may have restarted them.
        StopTimers(window)
        window.PerformLayout()
        ' Visible alone is not enough: Load must also have fired through the handler above.
        Check(loaded AndAlso window.Visible, label & ": actual Load completed and window is visible", failures, count)
        If loaded Then loadedCount += 1
        ' A window whose Load never ran leaves input as Nothing and fails here, instead of passing
        ' on two equal Nothing values.
        Check(input IsNot Nothing AndAlso input = result, label & ": presentation preserves populated input values, selection and binding identities", failures, count)
        Dim reachableControls As Integer = 0
        For Each control In Descendants(window)
            ' Skips hidden controls and controls on an inactive navigation band, so only what is
            ' actually shown is measured.
            If Not IsPresented(control) Then Continue For
            ' Only these control kinds are counted and measured; other containers are traversed
            ' but not checked themselves.
            If TypeOf control Is Label OrElse TypeOf control Is ButtonBase OrElse TypeOf control Is TextBoxBase OrElse
               TypeOf control Is ComboBox OrElse TypeOf control Is DataGridView OrElse TypeOf control Is TreeView OrElse
               TypeOf control Is ListView OrElse TypeOf control Is GroupBox Then
                reachableControls += 1
                Check(control.Width > 0 AndAlso control.Height > 0, label & "/" & control.Name & ": visible control has a real viewport", failures, count)
                ' Reachability is judged against the whole window, so a control clipped by its
                ' parents fails unless an auto-scrolling ancestor can bring it into view.
                Check(ControlReachable(control, window), label & "/" & control.Name & ": control is reachable in its window or a scrollable panel", failures, count)
                CheckText(control, label, failures, warnings, count)
                If TypeOf control Is DataGridView Then CheckGrid(CType(control, DataGridView), label, failures, count)
            End If
        Next
        ' Factory labels are shortened for the file name: CreateSearchWindow becomes
        ' screen-Search.png, while a type name such as verPatron stays screen-verPatron.png.
        Dim screenshot = "screen-" & label.Replace("Create", "").Replace("Window", "") & ".png"
        Dim nonblank = Capture(window, IO.Path.Combine(outputDir, screenshot))
        ' More than 80 dark pixels plus at least one counted control is taken as evidence that
        ' real content was drawn.
        Check(nonblank > 80 AndAlso reachableControls > 0, label & ": actual capture contains controls and text rather than a blank bitmap", failures, count)
        Dim interaction As Object = Nothing
        ' The type-specific checks are chosen by runtime type name; CheckHelpSearch additionally
        ' requires the search factory label.
        If window.GetType().Name = "FormulaViewerWindow" Then interaction = CheckFormulaInteraction(window, outputDir, failures, count)
        If window.GetType().Name = "LegacyHelpWindow" AndAlso label = "CreateSearchWindow" Then
            interaction = CheckHelpSearch(window, outputDir, failures, count)
        End If
        If window.GetType().Name = "_gestionDatos" Then interaction = CheckEmbeddedCatalogs(window, outputDir, failures, count)
        ' Each interaction check restores what it changed in its Finally block; comparing against
        ' the post-theme fingerprint confirms that restoration.
        Check(Fingerprint(window) = result, label & ": interactive preview checks restore the original displayed state", failures, count)
        Dim inputChange As Object = Nothing
        ' VB string comparison treats Nothing like an empty string, so no diagnostics are recorded
        ' when Load never ran. When theming did change the fingerprint, the before and after
        ' catalogue snapshots are kept to show what changed.
        If input <> result Then
            inputChange = New With {.beforeTheme = initialCatalogueInput, .afterTheme = catalogueInput, .afterFingerprint = result}
        End If
        ' One record is added per audited scenario, in audit order; captureMode only reports which
        ' capture path Capture took, based on IsMdiContainer.
        records.Add(New With {.form = window.GetType().Name, .scenario = label, .actualLoad = loaded,
            .visibleControls = reachableControls, .inputFingerprint = input, .changedInputDiagnostics = inputChange,
            .size = window.Size.ToString(),
            .screenshot = screenshot, .captureMode = If(window.IsMdiContainer,
                "Managed Form bitmap with actual SplitContainer and embedded Form surfaces composed at their current coordinates",
                "Form.DrawToBitmap"),
            .renderedInkSamples = nonblank, .interaction = interaction})
    End Sub
    ''' <summary>
    ''' Drives the manager's own tree handler for each catalogue node, audits the embedded form it
    ''' creates, captures the composed view and disposes that form before the next node. The outer
    ''' Finally restores the tree selection, active band, size and state saved below.
    ''' </summary>
    Private Function CheckEmbeddedCatalogs(ByVal window As Form, ByVal outputDir As String,
                                           ByVal failures As List(Of String), ByRef count As Integer) As Object
        Dim tree = CType(Find(window, "tvDatosSistema"), TreeView)
        Dim split = CType(MemberValue(window, "SplitContainer1"), SplitContainer)
        Dim navigationBar = MemberValue(window, "NaviBar1")
        ' ActiveBand is read and written by reflection on the navigation bar's runtime type; if
        ' the property is missing, the next line throws.
        Dim bandProperty = navigationBar.GetType().GetProperty("ActiveBand", Flags)
        Dim originalBand = bandProperty.GetValue(navigationBar, Nothing)
        Dim originalNode = tree.SelectedNode
        Dim originalState = window.WindowState
        Dim originalClientSize = window.ClientSize
        Dim records As New List(Of Object)
        ' Paired by index with catalogueNames: the node whose text is titles(i) must create a
        ' child form whose type name is catalogueNames(i).
        Dim titles() As String = {"Patrones", "Núcleos", "Viscosidades", "Mis secuencias", "Mis paths",
                                  "Experimentos"}
        Dim catalogueNames() As String = {"_Patrones", "_Nucleos", "_Viscosidades", "_Missecuencias",
                                          "_Mispaths", "_Proyectos"}
        Try
            ' Audit the real manager workspace, not the small document surface sitting beside it.
            window.WindowState = FormWindowState.Normal
            ' A fixed 1280x800 client gives every catalogue the same host size, so fit checks and
            ' captures are comparable between runs.
            window.ClientSize = New Size(1280, 800)
            ' Activates the band holding the data tree so IsPresented treats its controls as
            ' shown.
            bandProperty.SetValue(navigationBar, MemberValue(window, "nbDatosSistema"), Nothing)
            window.PerformLayout()
            CType(navigationBar, Control).PerformLayout()
            CType(navigationBar, Control).Refresh()
            Application.DoEvents()

            For index = 0 To titles.Length - 1
                Dim node As TreeNode = Nothing
                ' Only top-level nodes are searched, and the comparison is exact and
                ' case-sensitive, so a renamed or nested node counts as missing.
                For Each candidate As TreeNode In tree.Nodes
                    If candidate.Text = titles(index) Then node = candidate : Exit For
                Next
                Check(node IsNot Nothing, "Embedded manager: original node is available: " & titles(index), failures, count)
                If node Is Nothing Then Continue For

                Dim catalogue As Form = Nothing
                Try
                    tree.SelectedNode = node
                    ' Calls the form's click handler by name with a synthetic left click, so the
                    ' same creation path as a user click runs without moving the mouse.
                    Invoke(window, "tvDatosSistema_NodeMouseClick", tree,
                           New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0))
                    Application.DoEvents()

                    ' The created catalogue is located as a Form child of the right split panel
                    ' whose type name matches; a child of another type is ignored.
                    For Each child As Control In split.Panel2.Controls
                        Dim candidate = TryCast(child, Form)
                        If candidate IsNot Nothing AndAlso candidate.GetType().Name = catalogueNames(index) Then
                            catalogue = candidate : Exit For
                        End If
                    Next
                    Check(catalogue IsNot Nothing, "Embedded manager: original node handler created its actual catalogue: " & titles(index), failures, count)
                    ' Continue For inside Try still runs the Finally below, so a partly created
                    ' catalogue is still disposed.
                    If catalogue Is Nothing Then Continue For
                    StopTimers(catalogue)
                    ' The theme is applied here explicitly, because embedded catalogues do not
                    ' pass through AuditWindow's Load handler.
                    LegacyTheme.ApplyTo(catalogue)
                    catalogue.BringToFront()
                    catalogue.PerformLayout()
                    Application.DoEvents()
                    StopTimers(catalogue)

                    Check(catalogue.Visible AndAlso Not catalogue.TopLevel AndAlso catalogue.Parent Is split.Panel2,
                          "Embedded manager: catalogue is visible inside the original host: " & catalogueNames(index), failures, count)
                    ' Both rectangles are taken in screen coordinates so the child and the panel
                    ' can be intersected despite having different parents.
                    Dim screenBounds = catalogue.RectangleToScreen(catalogue.ClientRectangle)
                    Dim hostBounds = split.Panel2.RectangleToScreen(split.Panel2.ClientRectangle)
                    Dim visibleBounds = Rectangle.Intersect(screenBounds, hostBounds)
                    ' Allows two pixels of shortfall per axis. For example, a 900x600 child
                    ' showing 899x598 passes, while 897x600 fails.
                    Check(visibleBounds.Width >= screenBounds.Width - 2 AndAlso
                          visibleBounds.Height >= screenBounds.Height - 2,
                          "Embedded manager: complete child client fits its host: " & catalogueNames(index) &
                          " (child=" & screenBounds.Size.ToString() & ", visible=" & visibleBounds.Size.ToString() & ")",
                          failures, count)

                    Dim reachableControls = 0, boundGrids = 0
                    For Each control In Descendants(catalogue)
                        If Not IsPresented(control) Then Continue For
                        If TypeOf control Is TextBoxBase OrElse TypeOf control Is ComboBox OrElse
                           TypeOf control Is ButtonBase OrElse TypeOf control Is DataGridView Then
                            reachableControls += 1
                            ' Reachability is measured up to the manager window, not the
                            ' catalogue, so clipping by the split panel also counts.
                            Check(ControlReachable(control, window), "Embedded manager: control remains reachable: " & catalogueNames(index) & "/" & control.Name, failures, count)
                            ' Caption warnings from embedded catalogues go into a fresh list and
                            ' so do not reach the textOverflowWarnings output; font and fit
                            ' failures still count.
                            CheckText(control, "embedded-" & catalogueNames(index), failures, New List(Of String), count)
                        End If
                        ' Grids are counted apart from the control test above; a catalogue needs
                        ' at least one bound grid with columns to pass.
                        If TypeOf control Is DataGridView Then
                            Dim grid = CType(control, DataGridView)
                            boundGrids += 1
                            Check(grid.DataSource IsNot Nothing AndAlso grid.Columns.Count > 0,
                                  "Embedded manager: actual catalogue binding/schema loaded: " & catalogueNames(index), failures, count)
                            CheckGrid(grid, "embedded-" & catalogueNames(index), failures, count)
                        End If
                    Next
                    Check(reachableControls > 0 AndAlso boundGrids > 0,
                          "Embedded manager: catalogue exposes its original input controls and bound table: " & catalogueNames(index),
                          failures, count)
                    Dim screenshot = "embedded-" & catalogueNames(index) & ".png"
                    ' The manager window is captured rather than the catalogue, so the PNG shows
                    ' the composite produced by ComposeManagerSurface.
                    Check(Capture(window, IO.Path.Combine(outputDir, screenshot)) > 80,
                          "Embedded manager: composed manager/catalogue view is rendered: " & catalogueNames(index), failures, count)
                    records.Add(New With {.node = titles(index), .form = catalogueNames(index),
                                          .originalHandlerExecuted = True,
                                          .childClientSize = catalogue.ClientSize.ToString(),
                                          .hostClientSize = split.Panel2.ClientSize.ToString(),
                                          .visibleClientSize = visibleBounds.Size.ToString(),
                                          .controls = reachableControls, .boundGrids = boundGrids,
                                          .screenshot = screenshot})
                Catch exception As Exception
                    failures.Add("Embedded manager " & titles(index) & ": " & RootException(exception).ToString())
                Finally
                    If catalogue IsNot Nothing Then
                        StopTimers(catalogue)
                        ' Disposing each catalogue before the next node keeps Panel2 from
                        ' accumulating forms across iterations.
                        catalogue.Dispose()
                    End If
                End Try
            Next
        Finally
            ' The selection and band are put back before the size and state, and a final DoEvents
            ' lets the resulting layout run.
            tree.SelectedNode = originalNode
            bandProperty.SetValue(navigationBar, originalBand, Nothing)
            window.ClientSize = originalClientSize
            window.WindowState = originalState
            Application.DoEvents()
        End Try
        Return New With {.name = "Actual manager tree routes and embedded catalogue hosting",
            .catalogueViews = records.Count, .views = records,
            .scope = "The actual original tree handler creates each embedded catalogue; only local data is loaded and no save, add, remove or report command is invoked."}
    End Function
    ''' <summary>
    ''' Looks the name up as a field first and then as a property, using the module's flags. If
    ''' neither is found it throws MissingMemberException, which callers record as a failure.
    ''' </summary>
    Private Function MemberValue(ByVal instance As Object, ByVal name As String) As Object
        Dim field = instance.GetType().GetField(name, Flags)
        If field IsNot Nothing Then Return field.GetValue(instance)
        Dim [property] = instance.GetType().GetProperty(name, Flags)
        If [property] IsNot Nothing Then Return [property].GetValue(instance, Nothing)
        Throw New MissingMemberException(instance.GetType().FullName, name)
    End Function
    ''' <summary>
    ''' Types three queries into the help search box and checks the filtered topic list and article
    ''' after each, saving captures for the plain and no-result queries. The original query and
    ''' selection are restored in Finally.
    ''' </summary>
    Private Function CheckHelpSearch(ByVal window As Form, ByVal outputDir As String,
                                     ByVal failures As List(Of String), ByRef count As Integer) As Object
        Dim search = CType(Find(window, "HelpSearch"), TextBox)
        Dim topics = CType(Find(window, "HelpTopics"), ListBox)
        Dim article = CType(Find(window, "HelpArticle"), RichTextBox)
        ' The unfiltered topic count is taken before typing, so the plain query must strictly
        ' reduce it.
        Dim originalQuery = search.Text, originalSelection = topics.SelectedItem, initialTopics = topics.Items.Count
        Dim plainTopics = 0, accentedTopics = 0, sameFilteredIdentities = False
        Try
            ' Setting Text raises TextChanged; DoEvents lets any queued work run before the list
            ' is read.
            search.Text = "difusion"
            Application.DoEvents()
            plainTopics = topics.Items.Count
            Dim plainIdentities = HelpKeys(topics)
            Check(plainTopics > 0 AndAlso plainTopics < initialTopics,
                  "Help search: the unaccented query filters the real local topics", failures, count)
            ' The article must contain the accented word even though the query had none, which
            ' shows the search matched across accents.
            Check(article.Text.IndexOf("difusión", StringComparison.CurrentCultureIgnoreCase) >= 0,
                  "Help search: a populated article is shown for the unaccented diffusion query", failures, count)
            Capture(window, IO.Path.Combine(outputDir, "help-search-difusion.png"))

            search.Text = "difusión"
            Application.DoEvents()
            accentedTopics = topics.Items.Count
            ' Comparing the joined key strings checks for the same topics in the same order, not
            ' just equal counts.
            sameFilteredIdentities = plainIdentities = HelpKeys(topics)
            Check(sameFilteredIdentities, "Help search: accented and unaccented queries return the same topic identities", failures, count)

            ' This query is chosen to match nothing: the list must be empty and the article must
            ' show the no-results text.
            search.Text = "zzzz_sin_resultados_qa"
            Application.DoEvents()
            Check(topics.Items.Count = 0 AndAlso article.Text.IndexOf("No hay resultados", StringComparison.Ordinal) >= 0,
                  "Help search: the empty-result state is explicit and readable", failures, count)
            Capture(window, IO.Path.Combine(outputDir, "help-search-empty.png"))
        Finally
            search.Text = originalQuery
            ' The saved selection is put back only if the restored query still lists that same
            ' item, so a selection is never forced onto a list that lacks it.
            If originalSelection IsNot Nothing AndAlso topics.Items.Contains(originalSelection) Then topics.SelectedItem = originalSelection
            Application.DoEvents()
        End Try
        Return New With {.query = "difusion / difusión", .initialTopics = initialTopics,
                         .plainQueryResults = plainTopics, .accentedQueryResults = accentedTopics,
                         .sameTopicIdentities = sameFilteredIdentities, .emptyStateChecked = True}
    End Function
    ''' <summary>
    ''' Reads a field named Key from each list item by reflection and joins the values with "|" in
    ''' list order. If an item type lacks that field, GetField returns Nothing and the call throws.
    ''' </summary>
    Private Function HelpKeys(ByVal topics As ListBox) As String
        Dim keys As New List(Of String)
        For Each item In topics.Items
            keys.Add(Convert.ToString(item.GetType().GetField("Key", Flags).GetValue(item), CultureInfo.InvariantCulture))
        Next
        Return String.Join("|", keys.ToArray())
    End Function
    ''' <summary>
    ''' Walks the formula preview through both relations, the zoom levels and both source modes,
    ''' checking the displayed expression, canvas source, fit, scaling and scroll reach. The image
    ''' array is hashed before and after, and selector, mode, zoom and scroll position are restored
    ''' in Finally.
    ''' </summary>
    Private Function CheckFormulaInteraction(ByVal window As Form, ByVal outputDir As String,
                                              ByVal failures As List(Of String), ByRef count As Integer) As Object
        Dim selector = CType(Find(window, "FormulaSelector"), ComboBox)
        Dim sourceMode = CType(Find(window, "FormulaSourceMode"), ComboBox)
        Dim zoom = CType(Find(window, "FormulaZoom"), ComboBox)
        Dim canvas = Find(window, "OriginalFormulaCanvas")
        Dim scrollArea = CType(Find(window, "FormulaScrollArea"), Panel)
        Dim sourceDetails = Find(window, "FormulaSourceDetails")
        Dim selectedIndex = selector.SelectedIndex, sourceIndex = sourceMode.SelectedIndex, zoomIndex = zoom.SelectedIndex
        Dim originalScroll = scrollArea.AutoScrollPosition
        ' The window's private images array is fingerprinted so any change to the stored pixels
        ' during the interaction is detected.
        Dim images() As Image = CType(window.GetType().GetField("images", Flags).GetValue(window), Image())
        Dim imageBytes = ImageFingerprint(images)
        Dim friction = "", diffusion = "", fitSize As Size = Size.Empty, zoom150Size As Size = Size.Empty, zoom200Size As Size = Size.Empty
        Try
            Check(selector.Items.Count = 2, "Formula preview: both original model relations are available", failures, count)
            ' Index 0 of each combo is taken as the applied source, the first relation and the fit
            ' zoom; the checks below rely on that ordering.
            sourceMode.SelectedIndex = 0
            selector.SelectedIndex = 0
            zoom.SelectedIndex = 0
            Application.DoEvents()
            friction = Convert.ToString(window.GetType().GetProperty("CurrentAppliedFormula", Flags).GetValue(window, Nothing), CultureInfo.InvariantCulture)
            Check(friction.StartsWith("f = ", StringComparison.Ordinal) AndAlso
                CStr(canvas.GetType().GetProperty("SourceFormula").GetValue(canvas, Nothing)) = "friction",
                "Formula preview: the first vector relation is labelled and rendered as friction", failures, count)
            selector.SelectedIndex = 1
            Application.DoEvents()
            diffusion = Convert.ToString(window.GetType().GetProperty("CurrentAppliedFormula", Flags).GetValue(window, Nothing), CultureInfo.InvariantCulture)
            ' The diffusion text must wrap the friction text after its four-character "f = "
            ' prefix. For friction "f = abc", the expected value is "D = k_B T / [abc]".
            Check(diffusion = "D = k_B T / [" & friction.Substring(4) & "]",
                  "Formula preview: the diffusion display uses k_B T over the complete displayed friction expression", failures, count)
            Check(CStr(canvas.GetType().GetProperty("SourceFormula").GetValue(canvas, Nothing)) = "diffusion",
                  "Formula preview: selecting diffusion changes the actual vector canvas", failures, count)
            ' A one-pixel tolerance on each edge allows for rounding when the canvas is fitted
            ' into the scroll area.
            Check(canvas.Right <= scrollArea.ClientSize.Width + 1 AndAlso canvas.Bottom <= scrollArea.ClientSize.Height + 1,
                  "Formula preview: Adjustar fits the complete equation in its viewport", failures, count)
            Check(sourceDetails.Text.IndexOf("vectorial", StringComparison.OrdinalIgnoreCase) >= 0,
                  "Formula preview: the applied source is explicitly labelled as vector drawing", failures, count)
            Capture(window, IO.Path.Combine(outputDir, "formula-diffusion-applied-fit.png"))

            zoom.SelectedIndex = 1
            Application.DoEvents()
            ' The canvas size at zoom index 1 is the base that indexes 2 and 3 are compared with.
            fitSize = canvas.Size
            zoom.SelectedIndex = 2
            Application.DoEvents()
            zoom150Size = canvas.Size
            ' The 150 percent size may differ by one pixel from rounding. For a 400x101 base, the
            ' height 151.5 means either 151 or 152 passes.
            Check(Math.Abs(zoom150Size.Width - fitSize.Width * 1.5) <= 1 AndAlso
                  Math.Abs(zoom150Size.Height - fitSize.Height * 1.5) <= 1,
                  "Formula preview: 150 percent scales both dimensions proportionally", failures, count)
            Capture(window, IO.Path.Combine(outputDir, "formula-diffusion-applied-150.png"))
            zoom.SelectedIndex = 3
            Application.DoEvents()
            zoom200Size = canvas.Size
            ' At 200 percent the match must be exact, since doubling an integer size needs no
            ' rounding: a 400x100 base requires exactly 800x200.
            Check(zoom200Size.Width = fitSize.Width * 2 AndAlso zoom200Size.Height = fitSize.Height * 2,
                  "Formula preview: 200 percent scales both dimensions proportionally", failures, count)
            ' The scroll extent must exceed the canvas width by at least 20 pixels so the canvas's
            ' right edge can be scrolled into view.
            Check(scrollArea.AutoScroll AndAlso scrollArea.AutoScrollMinSize.Width >= canvas.Width + 20,
                  "Formula preview: zoomed equations retain a reachable scroll extent", failures, count)
            ' A requested position past the extent is clamped to the maximum, so this scrolls to
            ' the bottom-right end.
            scrollArea.AutoScrollPosition = New Point(canvas.Width, canvas.Height)
            Application.DoEvents()
            Check(canvas.Right <= scrollArea.ClientSize.Width + 1 AndAlso canvas.Bottom <= scrollArea.ClientSize.Height + 1,
                  "Formula preview: the far end of the enlarged equation is reachable", failures, count)
            scrollArea.AutoScrollPosition = Point.Empty
            Capture(window, IO.Path.Combine(outputDir, "formula-diffusion-applied-200.png"))

            sourceMode.SelectedIndex = 1
            zoom.SelectedIndex = 0
            Application.DoEvents()
            ' In original mode the canvas reports no source formula, which is how the image
            ' renderer is recognised.
            Check(canvas.GetType().GetProperty("SourceFormula").GetValue(canvas, Nothing) Is Nothing,
                  "Formula preview: Original mode selects the preserved image renderer", failures, count)
            Check(sourceDetails.Text.IndexOf("original", StringComparison.OrdinalIgnoreCase) >= 0,
                  "Formula preview: the original image is explicitly identified", failures, count)
            Capture(window, IO.Path.Combine(outputDir, "formula-diffusion-original.png"))
            Check(imageBytes = ImageFingerprint(images), "Formula preview: selection, source switching and zoom preserve every original image", failures, count)
        Finally
            selector.SelectedIndex = selectedIndex
            sourceMode.SelectedIndex = sourceIndex
            zoom.SelectedIndex = zoomIndex
            ' AutoScrollPosition reads back negative offsets but is set with positive ones, so the
            ' saved values are negated to restore the same scroll.
            scrollArea.AutoScrollPosition = New Point(-originalScroll.X, -originalScroll.Y)
            Application.DoEvents()
        End Try
        Return New With {.firstAppliedExpression = friction, .secondAppliedExpression = diffusion,
                         .naturalCanvasSize = fitSize.ToString(), .canvasAt150 = zoom150Size.ToString(),
                         .canvasAt200 = zoom200Size.ToString(), .originalSourceImagesHash = imageBytes,
                         .originalSourceImagesPreserved = imageBytes = ImageFingerprint(images),
                         .scope = "Literal displayed relations, actual source/selector/zoom controls and preserved source pixels; no numerical equation is evaluated by this check."}
    End Function
    ''' <summary>
    ''' Produces a lowercase hex SHA-256 over each image re-encoded as PNG, prefixed by its width,
    ''' height and byte length. The length prefixes mean different splits of the same bytes give
    ''' different hashes.
    ''' </summary>
    Private Function ImageFingerprint(ByVal images() As Image) As String
        Using stream As New MemoryStream()
            ' The last argument True leaves the stream open when the writer is disposed, so the
            ' stream can still be read.
            Using writer As New BinaryWriter(stream, Encoding.UTF8, True)
                For Each image In images
                    ' Copying into a new Bitmap turns each image into a bitmap before encoding, so
                    ' the hashed bytes come from its decoded pixels.
                    Using bitmap As New Bitmap(image)
                        Using png As New MemoryStream()
                            bitmap.Save(png, ImageFormat.Png)
                            Dim bytes = png.ToArray()
                            writer.Write(bitmap.Width) : writer.Write(bitmap.Height) : writer.Write(bytes.Length)
                            writer.Write(bytes)
                        End Using
                    End Using
                Next
                ' Flushing before ToArray ensures all buffered writes are in the stream that gets
                ' hashed.
                writer.Flush()
                Using hash As SHA256 = SHA256.Create()
                    Return BitConverter.ToString(hash.ComputeHash(stream.ToArray())).Replace("-", "").ToLowerInvariant()
                End Using
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Searches all nested controls for the name and requires exactly one match, so a missing or
    ''' duplicated name throws instead of picking one.
    ''' </summary>
    Private Function Find(ByVal window As Form, ByVal name As String) As Control
        Dim matches = window.Controls.Find(name, True)
        Require(matches.Length = 1, window.Name & "/" & name & " is uniquely present")
        Return matches(0)
    End Function
    ''' <summary>
    ''' Checks the optional cloud login window by constructing and theming it without showing it. If
    ''' the type is not in the assembly, the check is skipped and adds nothing to the count.
    ''' </summary>
    Private Sub CheckLoginConstructor(ByVal records As List(Of Object), ByVal failures As List(Of String),
                                      ByRef count As Integer)
        Dim type = GetType(Form1).Assembly.GetType("PELBETOR.CloudLoginWindow", False)
        If type Is Nothing Then Return
        Dim login As Form = Nothing
        Try
            Dim loadWasAttempted = False
            login = CType(Activator.CreateInstance(type), Form)
            ' The handler only records whether Load ran; since Show is never called, it is
            ' expected to stay False.
            AddHandler login.Load, Sub() loadWasAttempted = True
            Dim before = Fingerprint(login)
            LegacyTheme.ApplyTo(login)
            login.PerformLayout()
            Check(Not loadWasAttempted AndAlso Not login.Visible,
                  "Cloud login: constructor-only layout check does not execute Load or display an authentication dialog", failures, count)
            Check(Fingerprint(login) = before, "Cloud login: styling preserves blank input state without submitting authentication", failures, count)
            Dim maskedInputs = 0
            For Each textBox In Descendants(login).OfType(Of TextBox)()
                ' A PasswordChar of Nothing is the null character, so either setting marks the box
                ' as masked.
                If textBox.UseSystemPasswordChar OrElse textBox.PasswordChar <> Nothing Then
                    maskedInputs += 1
                    Check(textBox.Text.Length = 0, "Cloud login: password field is blank in the isolated constructor check", failures, count)
                End If
                ' The 10.95 threshold accepts 11-point fonts whose size in points comes out
                ' fractionally below 11.
                Check(textBox.Font.SizeInPoints >= 10.95F, "Cloud login: input font is at least11pt", failures, count)
            Next
            ' At least one masked box must exist, so a login layout with no password field fails.
            Check(maskedInputs > 0, "Cloud login: password is masked in its input control", failures, count)
            records.Add(New With {.form = type.Name,
                .mode = "constructor and layout only; no Load, no credentials, no authentication command",
                .passwordFields = maskedInputs, .inputFingerprint = before})
        Catch exception As Exception
            failures.Add("Cloud login constructor: " & RootException(exception).ToString())
        Finally
            If login IsNot Nothing Then login.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Measures each visible column's header and every non-empty formatted cell value on one line,
    ''' and fails any that are wider than the column allows after padding and fixed allowances.
    ''' Check box and image cells are skipped.
    ''' </summary>
    Private Sub CheckGrid(ByVal grid As DataGridView, ByVal label As String, ByVal failures As List(Of String), ByRef count As Integer)
        For Each col As DataGridViewColumn In grid.Columns
            If Not col.Visible Then Continue For
            Dim style = col.HeaderCell.InheritedStyle
            ' Sortable columns reserve 18 pixels for the sort glyph. With a further 6 pixels of
            ' slack, a 100-pixel sortable column with 4 pixels of padding leaves 72 pixels for the
            ' header.
            Dim sortArrow = If(col.SortMode = DataGridViewColumnSortMode.NotSortable, 0, 18)
            Dim availableHeaderWidth = col.Width - style.Padding.Horizontal - sortArrow - 6
            ' Falls back to the grid font when the header style has none; HidePrefix keeps an
            ' ampersand from being measured as a mnemonic marker.
            Dim preferredHeader = TextRenderer.MeasureText(col.HeaderText, If(style.Font, grid.Font), Size.Empty,
                TextFormatFlags.HidePrefix Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding)
            Check(preferredHeader.Width <= availableHeaderWidth,
                  label & "/" & grid.Name & "/" & col.Name & ": complete header fits its column", failures, count)
            For Each row As DataGridViewRow In grid.Rows
                ' The new-row placeholder has no real value and is excluded.
                If row.IsNewRow Then Continue For
                Dim cell = row.Cells(col.Index)
                If TypeOf cell Is DataGridViewCheckBoxCell OrElse TypeOf cell Is DataGridViewImageCell Then Continue For
                ' FormattedValue is measured, in the current culture, because that is what the
                ' cell displays rather than the raw bound value.
                Dim value = Convert.ToString(cell.FormattedValue, CultureInfo.CurrentCulture)
                If String.IsNullOrWhiteSpace(value) Then Continue For
                Dim cellStyle = cell.InheritedStyle
                ' Combo cells lose 20 more pixels for their drop-down button, so a 120-pixel combo
                ' column with 4 pixels of padding leaves 90.
                Dim editorWidth = col.Width - cellStyle.Padding.Horizontal - 6 - If(TypeOf cell Is DataGridViewComboBoxCell, 20, 0)
                Dim preferred = TextRenderer.MeasureText(value, If(cellStyle.Font, grid.Font), Size.Empty,
                    TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding)
                Check(preferred.Width <= editorWidth,
                      label & "/" & grid.Name & "/" & col.Name & ": full formatted row value fits " & CStr(row.Index),
                      failures, count)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Applies rules by control kind. Captions must be at least 10.5 pt, inputs and actions at
    ''' least 11 pt, and action captions must fit; failing these is a failure. Clipped fixed-size
    ''' captions and long input values only add warnings.
    ''' </summary>
    Private Sub CheckText(ByVal control As Control, ByVal label As String,
                          ByVal failures As List(Of String), ByVal warnings As List(Of String), ByRef count As Integer)
        Dim id = label & "/" & control.Name
        If TypeOf control Is Label AndAlso Not String.IsNullOrWhiteSpace(control.Text) Then
            Check(control.Font.SizeInPoints >= 10.45F, id & ": caption uses at least10.5pt", failures, count)
            Dim caption = CType(control, Label)
            ' Auto-sized labels grow to their text and are not measured; fixed-size labels are
            ' wrapped at their client width and compared with their height.
            If Not caption.AutoSize Then
                Dim clientSize = New Size(Math.Max(1, caption.Width - caption.Padding.Horizontal),
                    Math.Max(1, caption.Height - caption.Padding.Vertical))
                Dim preferred = TextRenderer.MeasureText(caption.Text, caption.Font, New Size(clientSize.Width, Int32.MaxValue),
                    TextFormatFlags.HidePrefix Or TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding)
                ' Allows two pixels of slack on each axis: a 100x20 client accepts a 101x22
                ' measurement but not 103x20.
                If preferred.Width > clientSize.Width + 2 OrElse preferred.Height > clientSize.Height + 2 Then
                    warnings.Add(id & ": caption may be clipped: " & caption.Text)
                End If
            End If
        ElseIf TypeOf control Is TextBox OrElse TypeOf control Is ComboBox Then
            Check(control.Font.SizeInPoints >= 10.95F, id & ": input uses at least11pt", failures, count)
            If Not String.IsNullOrWhiteSpace(control.Text) Then
                Dim box = TryCast(control, TextBox)
                ' Wrapped multiline boxes are judged by height; single-line boxes and combos are
                ' judged by width.
                If box IsNot Nothing AndAlso box.Multiline AndAlso box.WordWrap Then
                    Dim scrollbarWidth = If(box.ScrollBars = ScrollBars.Vertical OrElse box.ScrollBars = ScrollBars.Both,
                        SystemInformation.VerticalScrollBarWidth, 0)
                    ' The 8 pixels allow for inner margins. A 200-wide box with a 17-pixel
                    ' vertical scrollbar and no padding wraps at 175.
                    Dim contentWidth = Math.Max(1, box.ClientSize.Width - box.Padding.Horizontal - 8 - scrollbarWidth)
                    Dim measured = TextRenderer.MeasureText(box.Text, box.Font, New Size(contentWidth, Int32.MaxValue),
                        TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding)
                    If measured.Height > box.ClientSize.Height - box.Padding.Vertical - 4 Then
                        warnings.Add(id & ": wrapped input requires its available vertical scrolling")
                    End If
                Else
                    Dim preferred = TextRenderer.MeasureText(control.Text, control.Font, Size.Empty,
                        TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding)
                    ' Combos give up a scrollbar width for the drop-down arrow.
                    Dim available = control.Width - 8 - If(TypeOf control Is ComboBox, SystemInformation.VerticalScrollBarWidth, 0)
                    ' This is only a warning: the full value stays in the control and can be
                    ' scrolled, so it is reported without failing the run.
                    If preferred.Width > available Then warnings.Add(id & ": populated input is longer than its visible width; full value remains in the original control")
                End If
            End If
        ElseIf TypeOf control Is ButtonBase AndAlso Not String.IsNullOrWhiteSpace(control.Text) Then
            Check(control.Font.SizeInPoints >= 10.95F, id & ": action uses at least11pt", failures, count)
            Dim button = CType(control, ButtonBase)
            ' Auto-sized buttons are compared with the framework's own preferred size, allowing
            ' one pixel short on each axis.
            If button.AutoSize Then
                Dim preferred = button.GetPreferredSize(Size.Empty)
                Check(button.Width >= preferred.Width - 1 AndAlso button.Height >= preferred.Height - 1,
                      id & ": native autosized action caption fits", failures, count)
            Else
                ' Check boxes and radio buttons reserve 22 pixels for their glyph. A 120x30 plain
                ' button with no padding gives a usable 114x26 area.
                Dim glyphAllowance = If(TypeOf button Is CheckBox OrElse TypeOf button Is RadioButton, 22, 0)
                Dim usable = New Size(Math.Max(1, button.Width - button.Padding.Horizontal - glyphAllowance - 6),
                    Math.Max(1, button.Height - button.Padding.Vertical - 4))
                Dim measured = TextRenderer.MeasureText(button.Text, button.Font, New Size(usable.Width, Int32.MaxValue),
                    TextFormatFlags.HidePrefix Or TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding)
                Check(measured.Width <= usable.Width + 2 AndAlso measured.Height <= usable.Height + 2,
                      id & ": action caption fits", failures, count)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Intersects the control's client rectangle, in screen coordinates, with each ancestor's
    ''' client area up to the window. Any auto-scrolling ancestor, the window included, returns True
    ''' at once.
    ''' </summary>
    Private Function ControlReachable(ByVal control As Control, ByVal window As Form) As Boolean
        Dim visibleBounds = control.RectangleToScreen(control.ClientRectangle)
        Dim parent = control.Parent
        While parent IsNot Nothing
            Dim scrollable = TryCast(parent, ScrollableControl)
            If scrollable IsNot Nothing AndAlso scrollable.AutoScroll Then Return True
            ' Intersect leaves an empty rectangle when there is no overlap, which then fails the
            ' size test below.
            visibleBounds.Intersect(parent.RectangleToScreen(parent.ClientRectangle))
            If parent Is window Then Exit While
            parent = parent.Parent
        End While
        ' At least 40x20 pixels must remain visible, or the whole client size if the control is
        ' smaller. A 200x30 control clipped to 35 pixels wide fails, while a 30-pixel-wide one
        ' needs all 30.
        Return visibleBounds.Width >= Math.Min(40, control.ClientSize.Width) AndAlso
               visibleBounds.Height >= Math.Min(20, control.ClientSize.Height)
    End Function
    ''' <summary>
    ''' A control counts as presented when it is visible and, if it sits inside a NaviBand, that
    ''' band is the ActiveBand of the nearest ancestor exposing such a property.
    ''' </summary>
    Private Function IsPresented(ByVal control As Control) As Boolean
        ' Visible is False when any ancestor is hidden, so this also covers hidden containers.
        If Not control.Visible Then Return False
        Dim current = control
        While current IsNot Nothing
            If current.GetType().Name = "NaviBand" Then
                Dim parent = current.Parent
                While parent IsNot Nothing
                    Dim band = parent.GetType().GetProperty("ActiveBand", Flags)
                    ' The first NaviBand found on the way up decides the result; outer bands are
                    ' not examined.
                    If band IsNot Nothing Then Return Object.ReferenceEquals(band.GetValue(parent, Nothing), current)
                    parent = parent.Parent
                End While
            End If
            current = current.Parent
        End While
        Return True
    End Function
    ''' <summary>
    ''' For four catalogue type names, records each text box's text and each grid's data-source
    ''' identity and row count; other windows get Nothing.
    ''' </summary>
    Private Function CatalogueInputSnapshot(ByVal window As Form) As Object
        Select Case window.GetType().Name
            Case "_Patrones", "_Nucleos", "_Viscosidades", "_Proyectos"
                Dim values As New List(Of Object)
                For Each control In Descendants(window)
                    If TypeOf control Is TextBoxBase Then
                        values.Add(New With {.name = control.Name, .type = control.GetType().Name, .text = control.Text})
                    ElseIf TypeOf control Is DataGridView Then
                        Dim grid = CType(control, DataGridView)
                        values.Add(New With {.name = grid.Name, .type = grid.GetType().Name,
                            .dataSourceIdentity = If(grid.DataSource Is Nothing, "null", RuntimeHelpers.GetHashCode(grid.DataSource).ToString(CultureInfo.InvariantCulture)),
                            .rowsCount = grid.Rows.Count})
                    End If
                Next
                Return values
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Returns all descendants in depth-first pre-order, each parent before its children.
    ''' </summary>
    Private Function Descendants(ByVal parent As Control) As IEnumerable(Of Control)
        Dim found As New List(Of Control)
        For Each child As Control In parent.Controls
            found.Add(child)
            ' A grid is already fully represented by its rendered row and cell checks. Traversing every
            ' data-bound TextBox and editor ComboBox also visits thousands of invisible scroll/editor
            ' children and can make a runtime test appear unresponsive. A chart is likewise a dedicated
            ' rendering surface: composite it as one visual unit instead of inspecting each invisible
            ' mark/frame child. Ordinary containers keep their full recursive traversal.
            If child.HasChildren AndAlso TypeOf child IsNot DataGridView AndAlso TypeOf child IsNot ModernPlotControl Then
                found.AddRange(Descendants(child))
            End If
        Next
        Return found
    End Function
    Private Function Fingerprint(ByVal window As Form) As String
        ' Delegates to the static InputFingerprint method on TypographyChecks, found by
        ' reflection. The comparisons in this module depend only on whether two returned strings
        ' are equal.
        Return CStr(GetType(Form1).Assembly.GetType("PELBETOR.TypographyChecks", True).GetMethod("InputFingerprint", Flags).Invoke(Nothing, {window}))
    End Function
    Private Sub Invoke(ByVal instance As Object, ByVal name As String, ByVal ParamArray arguments() As Object)
        ' GetMethod by name alone throws AmbiguousMatchException when the name is overloaded, and
        ' callers record that as a failure.
        Dim method = instance.GetType().GetMethod(name, Flags)
        Require(method IsNot Nothing, instance.GetType().Name & "." & name & " exists")
        method.Invoke(instance, arguments)
    End Sub
    ''' <summary>
    ''' Stops every Timer held in a field of the form's runtime type. GetFields does not return
    ''' private fields declared on base types, and timers not held in fields are not reached.
    ''' </summary>
    Private Sub StopTimers(ByVal window As Form)
        For Each field In window.GetType().GetFields(Flags)
            If GetType(Timer).IsAssignableFrom(field.FieldType) Then
                Dim timer = TryCast(field.GetValue(window), Timer)
                If timer IsNot Nothing Then timer.Stop()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Saves a PNG of the window and returns how many pixels are dark, meaning all three colour
    ''' channels below 180, as a measure of drawn content.
    ''' </summary>
    Private Function Capture(ByVal window As Form, ByVal filename As String) As Integer
        window.Refresh()
        Dim colored = 0
        ' A new Bitmap defaults to 32-bit ARGB, which matches the format requested from LockBits
        ' below.
        Using bitmap As New Bitmap(window.Width, window.Height)
            window.DrawToBitmap(bitmap, New Rectangle(Point.Empty, window.Size))
            ' For manager windows, Form.DrawToBitmap alone captures the parent Form like an ordinary control;
            ' MDI embedded catalogues are separate native surfaces and therefore appear blank unless their
            ' current rendered bitmaps are composited at the same parent-client location.
            If window.IsMdiContainer Then ComposeManagerSurface(window, bitmap)
            bitmap.Save(filename, ImageFormat.Png)
            Dim data = bitmap.LockBits(New Rectangle(Point.Empty, bitmap.Size), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
            Try
                ' Copying the locked bits into a managed array lets the pixel loop index bytes
                ' directly.
                Dim stride = Math.Abs(data.Stride), bytes(stride * bitmap.Height - 1) As Byte
                Runtime.InteropServices.Marshal.Copy(data.Scan0, bytes, 0, bytes.Length)
                ' Skips the top 36 rows and a 12-pixel margin on the other sides, so the title bar
                ' and frame are not counted as content.
                For y = 36 To bitmap.Height - 12
                    ' A negative stride means rows are stored bottom-up, so the row index is
                    ' mirrored.
                    Dim row = If(data.Stride >= 0, y * stride, (bitmap.Height - 1 - y) * stride)
                    For x = 12 To bitmap.Width - 12
                        Dim offset = row + x * 4
                        ' Bytes are in blue, green, red, alpha order; alpha is ignored.
                        If bytes(offset) < 180 AndAlso bytes(offset + 1) < 180 AndAlso bytes(offset + 2) < 180 Then colored += 1
                    Next
                Next
            Finally
                bitmap.UnlockBits(data)
            End Try
        End Using
        Return colored
    End Function
    ''' <summary>
    ''' Draws the split container and then each visible Form inside its right panel onto the window
    ''' bitmap, at their offsets from the window origin.
    ''' </summary>
    Private Sub ComposeManagerSurface(ByVal window As Form, ByVal bitmap As Bitmap)
        Dim split = TryCast(MemberValue(window, "SplitContainer1"), SplitContainer)
        If split Is Nothing OrElse split.Width <= 0 OrElse split.Height <= 0 Then Return
        Dim windowOrigin = window.PointToScreen(Point.Empty)
        ' The side border is taken as half the width difference and the caption as the remaining
        ' height difference. A 1296x839 window with a 1280x800 client gives an offset of (8, 31).
        Dim clientOffset = New Point((window.Width - window.ClientSize.Width) \ 2,
                                     window.Height - window.ClientSize.Height - (window.Width - window.ClientSize.Width) \ 2)
        Using splitBitmap As New Bitmap(split.Width, split.Height)
            split.DrawToBitmap(splitBitmap, New Rectangle(Point.Empty, split.Size))
            Using drawing As Graphics = Graphics.FromImage(bitmap)
                Dim splitOrigin = split.PointToScreen(Point.Empty)
                ' Screen position minus the window origin, plus the frame offset, gives the
                ' position in the bitmap, which includes the frame.
                drawing.DrawImageUnscaled(splitBitmap, splitOrigin.X - windowOrigin.X + clientOffset.X,
                                          splitOrigin.Y - windowOrigin.Y + clientOffset.Y)
                For Each candidate As Control In split.Panel2.Controls
                    Dim catalogue = TryCast(candidate, Form)
                    If catalogue Is Nothing OrElse Not catalogue.Visible OrElse catalogue.Width <= 0 OrElse
                       catalogue.Height <= 0 Then Continue For
                    Using catalogueBitmap As New Bitmap(catalogue.Width, catalogue.Height)
                        catalogue.DrawToBitmap(catalogueBitmap, New Rectangle(Point.Empty, catalogue.Size))
                        Dim catalogueOrigin = catalogue.PointToScreen(Point.Empty)
                        drawing.DrawImageUnscaled(catalogueBitmap, catalogueOrigin.X - windowOrigin.X + clientOffset.X,
                                                  catalogueOrigin.Y - windowOrigin.Y + clientOffset.Y)
                    End Using
                Next
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Returns the lowercase hex SHA-256 of the file; the share flags let it open while the
    ''' database is held open elsewhere.
    ''' </summary>
    Private Function FileHash(ByVal filename As String) As String
        Using stream As New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
            Using hash As SHA256 = SHA256.Create()
                Return BitConverter.ToString(hash.ComputeHash(stream)).Replace("-", "").ToLowerInvariant()
            End Using
        End Using
    End Function
    Private Function RootException(ByVal exception As Exception) As Exception
        ' Reflection calls wrap exceptions in TargetInvocationException, possibly several times;
        ' unwrapping stops at a different type or a missing inner exception.
        While TypeOf exception Is Reflection.TargetInvocationException AndAlso exception.InnerException IsNot Nothing
            exception = exception.InnerException
        End While
        Return exception
    End Function
    ''' <summary>
    ''' Every call counts as one check whether it passes or not; only failing messages are kept.
    ''' </summary>
    Private Sub Check(ByVal condition As Boolean, ByVal message As String, ByVal failures As List(Of String), ByRef count As Integer)
        count += 1 : If Not condition Then failures.Add(message)
    End Sub
    ''' <summary>
    ''' Unlike Check, this stops the current step by throwing, so the caller's Catch records the
    ''' message as a failure.
    ''' </summary>
    Private Sub Require(ByVal condition As Boolean, ByVal message As String)
        If Not condition Then Throw New InvalidOperationException(message)
    End Sub
End Module
