' Runs a scripted visual audit of the application's real windows against an isolated data
' directory, then writes a JSON verdict and PNG captures into the output folder. Run opens the
' main form, the settings form and the data manager in turn, resizes them across fixed viewports,
' and passes each state through the helper checks. Every helper reports through Check, which adds
' one to a shared counter and appends any failing message to a shared list. Deeper checks live in
' other types reached by reflection, and their ByRef results come back through the argument
' arrays. The database file hash is taken before any window opens and compared after all are
' disposed.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Web.Script.Serialization

Public Module FocusedVisualAudit

    ''' <summary>
    ''' Covers instance and static members of any accessibility, so reflection lookups here and in
    ''' the other audit types reach private members too.
    ''' </summary>
    Private ReadOnly Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' Returns the process exit code: 0 when no check failed, 1 otherwise.
    ''' </summary>
    Public Function Run(ByVal outputDirectory As String) As Integer
        outputDirectory = Path.GetFullPath(outputDirectory)
        Directory.CreateDirectory(outputDirectory)
        ' The trailing separator keeps the prefix test below from accepting a sibling folder: for
        ' output "C:\qa" the prefix is "C:\qa\", so a data directory "C:\qa-old\data" is rejected.
        Dim isolatedData = outputDirectory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        ' The data directory must lie under the output folder. This throw is outside the Try, so
        ' no result JSON is written when it fires.
        If Not Path.GetFullPath(LegacyEnvironment.DataDirectory).StartsWith(isolatedData, StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidOperationException("Focused visual QA requires its own isolated data directory.")
        End If
        ' Hashed before any window is created so the comparison after the Finally block can show
        ' that no window wrote to the database.
        Dim databaseHash = FileHash(LegacyEnvironment.DatabasePath)
        ' count is threaded ByRef through every Check call, and failures collects the message of
        ' each failed check.
        Dim count = 0, failures As New List(Of String)
        Dim warnings As New List(Of String), records As New List(Of Object), settingsPages As New List(Of Object), workspacePages As New List(Of Object)
        Dim grids As Object = Nothing
        Dim mainForm As Form1 = Nothing, settings As ConfiguracionAplicacion = Nothing, manager As _gestionDatos = Nothing
        ' stage names the step in progress so that an exception can be reported against it. The
        ' prior language setting is kept here and restored in Finally.
        Dim stage As String = "main window", previousLanguage = My.Settings.Idioma
        Dim previousCulture = Threading.Thread.CurrentThread.CurrentCulture, previousUiCulture = Threading.Thread.CurrentThread.CurrentUICulture

        Try
            My.Settings.Idioma = "1"

            Progress(outputDirectory, stage)
            ' Manual placement at a fixed location keeps the window position the same from run to
            ' run.
            mainForm = New Form1 With {.ShowInTaskbar = False, .StartPosition = FormStartPosition.Manual, .Location = New Point(16, 16)}
            mainForm.Show()
            ' Timers are stopped right after Show so that timer ticks cannot change the form
            ' between the fingerprint taken below and the comparisons made after each resize.
            StopTimers(mainForm)
            ' Pumps pending messages so that layout and painting from Show finish before the
            ' opening checks read the form.
            Application.DoEvents()
            CheckOpening(mainForm, "Form1", records, failures, count)
            stage = "empty workspace readability"
            Progress(outputDirectory, stage)
            Dim original As Size = mainForm.ClientSize, previousSplit As Integer = mainForm.SplitContainer1.SplitterDistance
            ' Taken once before any resizing. Each viewport must reproduce exactly this string, so
            ' resizing may not alter inputs or grid state.
            Dim workspaceFingerprint = Fingerprint(mainForm)
            For Each viewport As Size In {New Size(1280, 820), New Size(1024, 680)}
                mainForm.ClientSize = viewport
                ' Each viewport resets the splitter to the same distance, so both captures start
                ' from the same panel split.
                mainForm.SplitContainer1.SplitterDistance = 280
                mainForm.PerformLayout()
                Application.DoEvents()
                Dim label = "workspace-" & viewport.Width.ToString(CultureInfo.InvariantCulture) & "x" & viewport.Height.ToString(CultureInfo.InvariantCulture)
                CheckVisibleControls(mainForm, label, failures, warnings, count)
                Check(Fingerprint(mainForm) = workspaceFingerprint, label & ": welcome resizing preserves the working folder, input and grid state", failures, count)
                Dim image = label & ".png"
                Check(Capture(mainForm, Path.Combine(outputDirectory, image)) > 80, label & ": initial workspace is rendered", failures, count)
                workspacePages.Add(New With {.client = mainForm.ClientSize.ToString(), .screenshot = image})
            Next

            ' Moves the splitter as far right as Panel2MinSize allows. For example, width 1000,
            ' minimum 200 and splitter 4 give 796, leaving Panel2 at exactly its minimum width.
            mainForm.SplitContainer1.SplitterDistance = mainForm.SplitContainer1.Width - mainForm.SplitContainer1.Panel2MinSize - mainForm.SplitContainer1.SplitterWidth
            mainForm.PerformLayout()
            Application.DoEvents()
            CheckVisibleControls(mainForm, "workspace-narrow-panel", failures, warnings, count)
            Check(Fingerprint(mainForm) = workspaceFingerprint, "Narrow welcome panel preserves the working folder, input and grid state", failures, count)
            Check(Capture(mainForm, Path.Combine(outputDirectory, "workspace-narrow-panel.png")) > 80, "Narrow welcome panel is rendered", failures, count)
            workspacePages.Add(New With {.client = mainForm.ClientSize.ToString(), .screenshot = "workspace-narrow-panel.png"})
            ' The original size and split are restored before the settings form opens over the
            ' main form.
            mainForm.ClientSize = original
            mainForm.SplitContainer1.SplitterDistance = previousSplit

            stage = "configuration and three pages"
            Progress(outputDirectory, stage)
            settings = New ConfiguracionAplicacion With {.ShowInTaskbar = False}
            ' idUsuario is called with 1 before Show, so the form is configured before its first
            ' visible frame.
            settings.idUsuario(1)
            settings.Show(mainForm)
            StopTimers(settings)
            Application.DoEvents()
            CheckOpening(settings, "ConfiguracionAplicacion", records, failures, count)
            Dim tabs As TabControl = CType(Find(settings, "tcca"), TabControl)
            ' The loop below walks TabCount rather than a fixed three, so an extra page still gets
            ' audited even though this check fails.
            Check(tabs.TabPages.Count = 3, "Settings retain exactly the three active General, Folders and Language pages", failures, count)
            Dim selected As Integer = tabs.SelectedIndex, settingsSize As Size = settings.ClientSize, settingsFingerprint = Fingerprint(settings)
            For Each viewport As Size In {New Size(1100, 800), New Size(1000, 740)}
                ' A maximized or minimized form does not take a new ClientSize, so the state is
                ' reset first. The check below confirms the size took effect.
                settings.WindowState = FormWindowState.Normal
                settings.ClientSize = viewport
                ' Two viewports times three pages give six captures and six settingsPages entries.
                For index = 0 To tabs.TabCount - 1
                    tabs.SelectedIndex = index
                    settings.PerformLayout()
                    Application.DoEvents()
                    ' Timers are stopped again after each page switch in case selecting the page
                    ' or pumping messages started one.
                    StopTimers(settings)
                    Dim label = "settings-" & index.ToString(CultureInfo.InvariantCulture) & "-" & viewport.Width.ToString(CultureInfo.InvariantCulture) & "x" & viewport.Height.ToString(CultureInfo.InvariantCulture)
                    Check(Not settings.AutoScroll AndAlso Not settings.VerticalScroll.Visible AndAlso Not settings.HorizontalScroll.Visible, label & ": no outer form scrollbars", failures, count)
                    Check(settings.ClientSize = viewport, label & ": requested client viewport is honoured", failures, count)
                    CheckVisibleControls(settings, label, failures, warnings, count)
                    Check(Fingerprint(settings) = settingsFingerprint, label & ": page navigation and resizing preserve every named input and bound grid", failures, count)
                    Dim image = label & ".png"
                    Check(Capture(settings, Path.Combine(outputDirectory, image)) > 80, label & ": visible original controls render a nonblank capture", failures, count)
                    settingsPages.Add(New With {.page = index, .caption = tabs.TabPages(index).Text, .client = settings.ClientSize.ToString(), .screenshot = image})
                Next
            Next
            ' The original page and size are restored before closing. Setting settings to Nothing
            ' afterwards stops Finally from disposing it a second time.
            tabs.SelectedIndex = selected
            settings.ClientSize = settingsSize
            settings.Close()
            settings.Dispose()
            settings = Nothing

            stage = "manager and six original catalogue routes"
            Progress(outputDirectory, stage)
            manager = New _gestionDatos With {.ShowInTaskbar = False}
            ' Called by reflection, so the method is found whatever its accessibility.
            InvokeInstance(manager, "_identidad_usuario", 1)
            manager.Show(mainForm)
            StopTimers(manager)
            Application.DoEvents()
            CheckOpening(manager, "_gestionDatos", records, failures, count)
            Check(Not manager.AutoScroll AndAlso Not manager.VerticalScroll.Visible AndAlso Not manager.HorizontalScroll.Visible, "Manager has no outer form scrollbars", failures, count)
            CheckVisibleControls(manager, "manager", failures, warnings, count)
            Dim managerImage = "manager-welcome.png"
            Check(Capture(manager, Path.Combine(outputDirectory, managerImage)) > 80, "Manager welcome is rendered from the actual original host", failures, count)
            ' MemberValue tries a field first, then a property, so this works whichever way
            ' SplitContainer1 is declared.
            Dim split As SplitContainer = CType(MemberValue(manager, "SplitContainer1"), SplitContainer)
            ' The catalogue handlers count into their own counter because the reflected call below
            ' overwrites count from its argument array when it returns. Increments made during
            ' that call would otherwise be lost.
            Dim opened As New HashSet(Of Form), catalogueChecksBeforeOpen = 0
            AddHandler split.Panel2.ControlAdded, Sub(sender, e)
                                                      Dim child = TryCast(e.Control, Form)
                                                      ' HashSet.Add returns False for a form already seen,
                                                      ' so each child form gets exactly one Shown handler
                                                      ' even if it is added to Panel2 again.
                                                      If child IsNot Nothing AndAlso opened.Add(child) Then
                                                          AddHandler child.Shown, Sub(s, a)
                                                                                     CheckOpening(child, child.GetType().Name, records, failures, catalogueChecksBeforeOpen)
                                                                                     CheckGridWidths(child, failures, catalogueChecksBeforeOpen)
                                                                                 End Sub
                                                      End If
                                                  End Sub
            ' Passing True makes GetType throw if the type is absent instead of returning Nothing.
            Dim scopeType = GetType(Form1).Assembly.GetType("PELBETOR.ScreenAuditChecks", True)
            ' Held in an array so that ByRef changes made by the reflected method to count (index
            ' 3) can be read back afterwards.
            Dim catalogueArgs As Object() = {manager, outputDirectory, failures, count}
            grids = scopeType.GetMethod("CheckEmbeddedCatalogs", Flags).Invoke(Nothing, catalogueArgs)
            ' Checks run inside the Shown handlers during the call are added after the read-back,
            ' so neither tally replaces the other.
            count = CInt(catalogueArgs(3)) + catalogueChecksBeforeOpen
            Check(opened.Count = 6, "Six actual original catalogue child forms were created inside Panel2", failures, count)
            ' Nine is one record each for the main form, settings and manager, plus six
            ' catalogues. A window that is not a StudioForm adds no record and lowers this total.
            Check(records.Count = 9, "Main, settings, manager and all six catalogues recorded their first visible frame", failures, count)
        Catch ex As Exception
            ' Any exception ends the remaining stages. RootException strips the reflection
            ' wrappers so the message shows the real error, prefixed with the stage that was
            ' running.
            failures.Add(stage & ": " & RootException(ex).ToString())
        Finally
            ' settings is non-Nothing here only if an exception occurred before it was closed at
            ' the end of its stage.
            If settings IsNot Nothing Then settings.Dispose()
            If manager IsNot Nothing Then manager.Dispose()
            If mainForm IsNot Nothing Then mainForm.Dispose()
            ' Language and thread cultures are restored even after a failure, so later code in the
            ' process sees the prior setting.
            My.Settings.Idioma = previousLanguage
            Threading.Thread.CurrentThread.CurrentCulture = previousCulture
            Threading.Thread.CurrentThread.CurrentUICulture = previousUiCulture
        End Try

        ' Runs after every form has been disposed, so any write made during disposal is also
        ' caught.
        Check(databaseHash = FileHash(LegacyEnvironment.DatabasePath), "Focused visual previews preserve the isolated SQLite database byte for byte", failures, count)

        ' passed is read after the database check, so a changed database alone marks the run
        ' failed. databaseUnchanged rehashes the file rather than reusing that check's result.
        Dim result = New With {.passed = failures.Count = 0, .status = "complete", .executableSha256 = FileHash(GetType(Form1).Assembly.Location), .checks = count, .openings = records, .workspacePages = workspacePages, .settingsPages = settingsPages, .catalogues = grids, .failures = failures, .textOverflowWarnings = warnings, .databaseUnchanged = databaseHash = FileHash(LegacyEnvironment.DatabasePath), .scope = "Actual isolated first-show, empty workspace, settings and original catalogue routes. No credentials, cloud request, save/CRUD command, report export or scientific calculation invoked."}
        ' MaxJsonLength is raised so that a large result does not make the serializer throw.
        ' UTF8Encoding(False) writes no byte-order mark.
        File.WriteAllText(Path.Combine(outputDirectory, "focused-visual-result.json"), New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}.Serialize(result), New UTF8Encoding(False))
        Progress(outputDirectory, If(failures.Count = 0, "passed", "failed"))
        Return If(failures.Count = 0, 0, 1)
    End Function

    ''' <summary>
    ''' A window that is not a StudioForm yields one failed check and no record. Otherwise seven
    ''' checks run, and every lifecycle value is recorded whether or not it passed.
    ''' </summary>
    Private Sub CheckOpening(ByVal window As Form, ByVal label As String, ByVal records As List(Of Object), ByVal failures As List(Of String), ByRef count As Integer)
        Dim studio As StudioForm = TryCast(window, StudioForm)
        Check(studio IsNot Nothing, label & ": uses the pre-show StudioForm lifecycle", failures, count)
        If studio Is Nothing Then Return

        Check(studio.PresentationPrepared, label & ": presentation prepared before opening completes", failures, count)
        Check(studio.FirstVisibleWasPrepared.HasValue AndAlso studio.FirstVisibleWasPrepared.Value, label & ": first Visible frame already has the final presentation", failures, count)
        Check(studio.FirstShowWindowWasPrepared.HasValue AndAlso studio.FirstShowWindowWasPrepared.Value, label & ": first native show already has the final presentation", failures, count)
        Check(studio.UnpreparedVisiblePaints = 0, label & ": no visible paint occurred before presentation was ready", failures, count)
        ' SizeDistance is the larger of the width and height differences. For example, 800x600
        ' against 801x600 gives 1 and passes, while 798x600 gives 2 and fails.
        Check(SizeDistance(studio.PreparedClientSize, studio.FirstVisibleClientSize) <= 1, label & ": preparing and first visible client geometry agree", failures, count)
        Check(SizeDistance(studio.FirstVisibleClientSize, studio.ClientSize) <= 1, label & ": no resize/reflow was deferred until Shown", failures, count)
        ' Opacity must be within 0.0001 of 1.
        Check(Math.Abs(window.Opacity - 1R) < 0.0001R, label & ": window opens at its final opacity", failures, count)

        records.Add(New With {.form = label, .prepared = studio.PresentationPrepared, .firstVisiblePrepared = studio.FirstVisibleWasPrepared, .firstNativeShowPrepared = studio.FirstShowWindowWasPrepared, .unpreparedVisiblePaints = studio.UnpreparedVisiblePaints, .preparedClient = studio.PreparedClientSize.ToString(), .firstVisibleClient = studio.FirstVisibleClientSize.ToString(), .shownClient = studio.ClientSize.ToString(), .preparationMilliseconds = studio.PreparationMilliseconds, .firstNativeShowDiagnostic = studio.FirstNativeShowDiagnostic})
    End Sub

    ''' <summary>
    ''' Only controls that the shared IsPresented check accepts and that are of one of the listed
    ''' types are audited. Each one gets a size check, a reachability check, text checks and, for
    ''' grids, grid checks.
    ''' </summary>
    Private Sub CheckVisibleControls(ByVal window As Form, ByVal caption As String, ByVal failures As List(Of String), ByVal warnings As List(Of String), ByRef count As Integer)
        Dim scopeType = GetType(Form1).Assembly.GetType("PELBETOR.ScreenAuditChecks", True)

        For Each candidate In Descendants(window)
            Dim presented = CBool(scopeType.GetMethod("IsPresented", Flags).Invoke(Nothing, New Object() {candidate}))
            If Not presented Then Continue For
            ' ButtonBase also covers check boxes and radio buttons, and TextBoxBase also covers
            ' rich text boxes. Other control types are skipped entirely.
            If TypeOf candidate IsNot Label AndAlso TypeOf candidate IsNot ButtonBase AndAlso TypeOf candidate IsNot TextBoxBase AndAlso TypeOf candidate IsNot ComboBox AndAlso TypeOf candidate IsNot DataGridView AndAlso TypeOf candidate IsNot TreeView AndAlso TypeOf candidate IsNot GroupBox Then Continue For
            Check(candidate.Width > 0 AndAlso candidate.Height > 0, caption & "/" & candidate.Name & ": visible control has a viewport", failures, count)
            Check(CBool(scopeType.GetMethod("ControlReachable", Flags).Invoke(Nothing, New Object() {candidate, window})), caption & "/" & candidate.Name & ": control is reachable in its actual page", failures, count)
            ' Both CheckText and CheckGrid receive count through an argument array, and the
            ' updated value is copied back from its index afterwards.
            Dim textArgs As Object() = {candidate, caption, failures, warnings, count}
            scopeType.GetMethod("CheckText", Flags).Invoke(Nothing, textArgs)
            count = CInt(textArgs(4))
            Dim grid = TryCast(candidate, DataGridView)
            If grid IsNot Nothing Then
                Dim gridArgs As Object() = {grid, caption, failures, count}
                scopeType.GetMethod("CheckGrid", Flags).Invoke(Nothing, gridArgs)
                count = CInt(gridArgs(3))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Visible columns must together span the usable grid width. For example, client width 600, row
    ''' headers 41 and a 17-pixel scrollbar give a threshold of 600-41-17-4 = 538. Grids with no
    ''' visible columns are skipped.
    ''' </summary>
    Private Sub CheckGridWidths(ByVal window As Form, ByVal failures As List(Of String), ByRef count As Integer)
        For Each grid In Descendants(window).OfType(Of DataGridView)()
            If Not grid.Visible Then Continue For
            Dim total = 0, visibleColumns = 0
            For Each column In grid.Columns.OfType(Of DataGridViewColumn)()
                If Not column.Visible Then Continue For
                visibleColumns += 1
                total += column.Width
            Next
            ' Scrollbar width is always subtracted, whether or not the grid currently shows a
            ' vertical scrollbar.
            If visibleColumns > 0 Then Check(total >= grid.ClientSize.Width - If(grid.RowHeadersVisible, grid.RowHeadersWidth, 0) - SystemInformation.VerticalScrollBarWidth - 4, window.GetType().Name & "/" & grid.Name & ": columns use the available viewport instead of a small corner", failures, count)
        Next
    End Sub

    Private Function SizeDistance(ByVal first As Size, ByVal second As Size) As Integer
        Return Math.Max(Math.Abs(first.Width - second.Width), Math.Abs(first.Height - second.Height))
    End Function

    ''' <summary>
    ''' Walks the tree depth-first in pre-order. Grids, plot controls and tool strips are themselves
    ''' included, but their children are not visited.
    ''' </summary>
    Private Function Descendants(ByVal parent As Control) As List(Of Control)
        Dim result As New List(Of Control)
        For Each child As Control In parent.Controls
            result.Add(child)
            If child.HasChildren AndAlso TypeOf child IsNot DataGridView AndAlso TypeOf child IsNot ModernPlotControl AndAlso TypeOf child IsNot ToolStrip Then result.AddRange(Descendants(child))
        Next
        Return result
    End Function

    Private Function Find(ByVal parent As Control, ByVal name As String) As Control
        ' Searches all nested levels. Zero matches and duplicate names both throw, so a renamed or
        ' repeated control fails loudly.
        Dim found = parent.Controls.Find(name, True)
        If found.Length <> 1 Then Throw New InvalidOperationException("Expected one original control: " & name)
        Return found(0)
    End Function

    Private Function MemberValue(ByVal instance As Object, ByVal name As String) As Object
        ' Fields are looked up before properties, and MissingMemberException is thrown only when
        ' neither exists.
        Dim field = instance.GetType().GetField(name, Flags)
        If field IsNot Nothing Then Return field.GetValue(instance)
        Dim member = instance.GetType().GetProperty(name, Flags)
        If member Is Nothing Then Throw New MissingMemberException(instance.GetType().Name, name)
        Return member.GetValue(instance, Nothing)
    End Function

    Private Sub InvokeInstance(ByVal instance As Object, ByVal name As String, ParamArray args As Object())
        instance.GetType().GetMethod(name, Flags).Invoke(instance, args)
    End Sub

    Private Function Fingerprint(ByVal window As Form) As String
        Return CStr(GetType(Form1).Assembly.GetType("PELBETOR.TypographyChecks", True).GetMethod("InputFingerprint", Flags).Invoke(Nothing, New Object() {window}))
    End Function

    Private Function Capture(ByVal window As Form, ByVal filename As String) As Integer
        Return CInt(GetType(Form1).Assembly.GetType("PELBETOR.ScreenAuditChecks", True).GetMethod("Capture", Flags).Invoke(Nothing, New Object() {window, filename}))
    End Function

    Private Sub StopTimers(ByVal window As Form)
        ' Without DeclaredOnly, GetFields returns public and protected inherited fields, but
        ' private fields declared on base classes are not listed.
        For Each field In window.GetType().GetFields(Flags)
            If GetType(Timer).IsAssignableFrom(field.FieldType) Then
                Dim timerInstance = TryCast(field.GetValue(window), Timer)
                If timerInstance IsNot Nothing Then timerInstance.Stop()
            End If
        Next
    End Sub

    Private Function FileHash(ByVal filename As String) As String
        ' FileShare.ReadWrite and Delete let the file be hashed while another handle still has it
        ' open.
        Using stream = New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete), hash = Security.Cryptography.SHA256.Create()
            ' Produces 64 lowercase hex characters with the dashes removed, so hashes compare as
            ' plain strings.
            Return BitConverter.ToString(hash.ComputeHash(stream)).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    Private Function RootException(ByVal ex As Exception) As Exception
        ' Unwraps nested TargetInvocationException layers until one has no inner exception. Any
        ' other exception type is returned unchanged.
        While TypeOf ex Is Reflection.TargetInvocationException AndAlso ex.InnerException IsNot Nothing
            ex = ex.InnerException
        End While
        Return ex
    End Function

    Private Sub Check(ByVal value As Boolean, ByVal message As String, ByVal failures As List(Of String), ByRef count As Integer)
        ' Each call counts, whether the check passes or fails.
        count += 1
        If Not value Then failures.Add(message)
    End Sub

    Private Sub Progress(ByVal folder As String, ByVal stage As String)
        ' Each line is a round-trip UTC timestamp followed by the stage, and the file is created
        ' on the first append.
        File.AppendAllText(Path.Combine(folder, "focused-progress.txt"), DateTime.UtcNow.ToString("o", CultureInfo.InvariantCulture) & " " & stage & Environment.NewLine, New UTF8Encoding(False))
    End Sub

End Module
