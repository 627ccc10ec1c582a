' Runs self-checks of project persistence and of the analysis forms against copied SQLite
' databases, and writes each outcome as a JSON file in the output directory. Run drives the
' storage layer directly. It seeds a copied database, saves a two-signal project through
' ProjectSaveScope, and then tests ownership isolation, trigger-forced rollbacks, repeated report
' replacement and stale-edit rejection. CheckRestoredScientificSave and its helpers drive the real
' forms instead, through reflection and simulated clicks: they restore a saved analysis, navigate
' back and forth and press Save, while comparing database and snapshot states serialized as
' strings. Every check goes through Verify, which throws on the first failure, so a returned
' result means all listed checks passed.
Imports System.IO
Imports System.Data.SQLite
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Reflection
Imports System.Globalization

''' <summary>
''' Holds the fixture checks as shared procedures. Its one field is the progress log path, which
''' CheckRestoredScientificSave sets and NavigationProgress appends to, so no navigation helper may
''' log before that check starts.
''' </summary>
Public Module ProjectPersistenceChecks
    Private navigationProgressFile As String

    ''' <summary>
    ''' Returns the same anonymous result object it serializes to project-persistence-result.json.
    ''' The declared return type is Object, so callers reach its members only through late binding
    ''' or reflection.
    ''' </summary>
    Public Function Run(outputDirectory As String)
        Directory.CreateDirectory(outputDirectory)
        Dim database As String = Path.Combine(outputDirectory, "fixture.sqlite")
        ' Overwrite is False, so File.Copy throws if fixture.sqlite already exists. Each run
        ' therefore needs an output directory without an earlier fixture, and every later write
        ' goes to this copy rather than to the seed under the startup Data folder.
        File.Copy(Path.Combine(Application.StartupPath, "Data", "PelbeTor.seed.sqlite"), database, False)
        Dim checks As New List(Of String)()
        ' Hash of the untouched copy, compared after the first reads to prove that they left the
        ' file byte for byte unchanged.
        Dim sourceDigest As String = Digest(database)
        ' Legacy projects of user 1 counted by raw SQL, without any ownership filter, giving the
        ' expected size of the store's own owner-filtered read below.
        Dim legacyProjectCount As Integer = Count(database, "SELECT COUNT(*) FROM Proyectos WHERE id_usuario=1")
        ' With the local owner key, ReadProjectsAt must return every legacy project of user 1,
        ' because the copied seed carries no ownership rows yet.
        Verify(LegacyProjectStore.ReadProjectsAt(database, "local:1", 1, "detail").Rows.Count = legacyProjectCount,
               "Legacy local projects remain readable before ownership metadata exists", checks)
        ' Same numeric user 1 but a cloud owner key. The owner key, not the user number, has to
        ' decide access to seed rows, so this read must come back empty.
        Verify(LegacyProjectStore.ReadProjectsAt(database, "cloud:fixture-a:1", 1, "detail").Rows.Count = 0,
               "Cloud user with the local numeric ID cannot read legacy local projects", checks)
        ' If owner discovery created LegacyProjectOwners or wrote anything else, the SHA-256 of
        ' the file would differ from sourceDigest.
        Verify(Digest(database) = sourceDigest, "Read-only owner discovery does not create a side table or alter the database", checks)
        ' Binary reader checks run before any save and use only files in the output folder, not
        ' the database.
        VerifyBinaryReaders(outputDirectory, checks)

        Dim firstArchive As Byte() = {0, 1, 2, 127, 128, 254, 255}
        Dim secondArchive As Byte() = {35, 35, 10, 255}
        ' Receives the generated Puntos ID of each of the two signals; these IDs are later used
        ' for data reads, foreign-owner reads and the deletion cascade check.
        Dim pointIds(1) As Integer
        Dim projectId As Integer
        ' Every fixture save uses the cloud key with user 1. The rollback checks further down rely
        ' on nothing being kept from a scope whose Commit is never reached.
        Using save As New LegacyProjectStore.ProjectSaveScope(database, "cloud:fixture-a:1", 1, False)
            projectId = save.InsertProject("Fixture with two signals", "C:\fixture", "Fixture", New DateTime(2026, 11, 11, 12, 0, 0), firstArchive, secondArchive)
            For signal As Integer = 0 To 1
                pointIds(signal) = save.InsertPoint(projectId, PointValues(signal))
                ' Loop 0 To 22 gives 23 observations per signal, so two signals give the 46 data
                ' rows asserted below.
                For point As Integer = 0 To 22
                    save.InsertData(projectId, pointIds(signal), DataValues(point))
                Next
            Next
            ' Result rows are passed as parallel column-name and value arrays. Each signal then
            ' adds one row to each of three per-signal tables, so the project ends with 1/2/2/2
            ' result rows.
            save.InsertDiffusion("Difusion_parametros", New String() {"id_proyecto", "Secuencia", "Temperatura"}, New Object() {projectId, "fixture", 293.8487})
            For signal As Integer = 0 To 1
                save.InsertDiffusion("Difusion_rectas", New String() {"id_proyecto", "Recta", "Pendiente"}, New Object() {projectId, "Signal " & signal.ToString(CultureInfo.InvariantCulture), -2.02438})
                save.InsertDiffusion("Difusion_difusion", New String() {"id_proyecto", "Recta", "Difusion"}, New Object() {projectId, "Signal " & signal.ToString(CultureInfo.InvariantCulture), 0.37746})
                save.InsertDiffusion("Difusion_tamaño_einstein", New String() {"id_proyecto", "Recta", "Ro_esfera"}, New Object() {projectId, "Signal " & signal.ToString(CultureInfo.InvariantCulture), 10.09})
            Next
            save.Commit()
        End Using

        ' Reads back through the owner-filtered table reader. Columns 1r and Procs must return
        ' Byte arrays equal element for element to the two archives that were inserted.
        Dim projects As DataTable = LegacyProjectStore.ReadProjectTableAt(database, "cloud:fixture-a:1", 1, "Proyectos", projectId)
        Verify(projects.Rows.Count = 1 AndAlso DirectCast(projects.Rows(0)("1r"), Byte()).SequenceEqual(firstArchive) AndAlso DirectCast(projects.Rows(0)("Procs"), Byte()).SequenceEqual(secondArchive),
               "Both binary archives retain every byte, including their final byte", checks)
        Dim points As DataTable = LegacyProjectStore.ReadProjectTableAt(database, "cloud:fixture-a:1", 1, "Puntos", projectId)
        ' Both Puntos rows must carry projectId in id_proyecto, so a generated ID that leaked to
        ' another project fails here.
        Verify(points.Rows.Count = 2 AndAlso points.Rows.Cast(Of DataRow)().All(Function(row) Convert.ToInt32(row("id_proyecto"), CultureInfo.InvariantCulture) = projectId),
               "Generated signal IDs remain attached to their own project", checks)
        ' Distinct().Count() = 2 proves the two inserts produced different IDs; each ID must then
        ' return its 23 data rows through ReadPointDataAt.
        Verify(pointIds.Distinct().Count() = 2 AndAlso pointIds.All(Function(id) LegacyProjectStore.ReadPointDataAt(database, "cloud:fixture-a:1", 1, id).Rows.Count = 23),
               "Two signals round-trip with all 46 attenuation rows", checks)
        ' Both sides are formatted with the current culture. The check holds only if the stored
        ' coefficient m reads back as the same text that culture gives for -2.02438.
        Verify(Convert.ToString(points.Rows(0)("m"), CultureInfo.CurrentCulture) = Convert.ToString(PointValues(0)(1), CultureInfo.CurrentCulture),
               "Historical TEXT coefficient representation retains the current culture", checks)
        ' The cloud project must not appear in the local owner's list, so the count still equals
        ' the seed count taken before any save.
        Verify(LegacyProjectStore.ReadProjectsAt(database, "local:1", 1, "list").Rows.Count = legacyProjectCount,
               "Adding cloud projects does not add them to the local project list", checks)
        VerifyDiffusionReplacement(database, projectId, checks)

        ' Three foreign identities: the local key, another cloud account with the same user
        ' number, and the same account with another user number.
        For Each owner As String In New String() {"local:1", "cloud:fixture-b:1", "cloud:fixture-a:2"}
            ' Example: cloud:fixture-a:2 ends in :2 and is checked as user 2, while local:1 and
            ' cloud:fixture-b:1 both fall to user 1.
            Dim otherUser As Integer = If(owner.EndsWith(":2", StringComparison.Ordinal), 2, 1)
            ' The project row and the first signal's data must both be invisible to each foreign
            ' identity.
            Verify(LegacyProjectStore.ReadProjectTableAt(database, owner, otherUser, "Proyectos", projectId).Rows.Count = 0 AndAlso
                   LegacyProjectStore.ReadPointDataAt(database, owner, otherUser, pointIds(0)).Rows.Count = 0,
                   "Project and child data are hidden from " & owner, checks)
            ' Rejection counts only if InvalidOperationException is thrown. Any other exception
            ' type escapes this Try and ends Run.
            Dim rejected As Boolean = False
            Try
                Using save As New LegacyProjectStore.ProjectSaveScope(database, owner, otherUser, False)
                    save.UpdateProject(projectId, "wrong owner", "C:\wrong", "wrong", DateTime.Now, Nothing)
                    save.Commit()
                End Using
            Catch ex As InvalidOperationException
                rejected = True
            End Try
            Verify(rejected, "Cross-profile project edits are rejected for " & owner, checks)
            ' Reset so that the delete attempt is judged on its own outcome, not on the earlier
            ' update rejection.
            rejected = False
            Try
                Using save As New LegacyProjectStore.ProjectSaveScope(database, owner, otherUser, False)
                    save.DeleteProject(projectId, Nothing)
                    save.Commit()
                End Using
            Catch ex As InvalidOperationException
                rejected = True
            End Try
            Verify(rejected, "Cross-profile deletion is rejected for " & owner, checks)
        Next

        ' The trigger aborts any insert whose Recta is FAIL. This raises a SQLiteException in the
        ' middle of a transaction, after earlier inserts in the same scope have already run.
        Execute(database, "CREATE TRIGGER RejectFixtureModel BEFORE INSERT ON Difusion_tamaño_einstein " &
                "WHEN NEW.Recta='FAIL' BEGIN SELECT RAISE(ABORT,'Fixture model failure'); END;")
        ' Every table a project save touches, including the owner table, so the rollback
        ' comparison also covers ownership metadata.
        Dim writtenTables() As String = {"Proyectos", "Puntos", "Datos", "Difusion_parametros",
                                         "Difusion_rectas", "Difusion_difusion",
                                         "Difusion_tamaño_einstein", "LegacyProjectOwners"}
        ' Row counts per table before the failing saves. Table names are concatenated into SQL, so
        ' each one goes through LegacySqlite.QuoteIdentifier.
        Dim beforeRollback() As Integer = writtenTables.Select(Function(name) Count(database, "SELECT COUNT(*) FROM " & LegacySqlite.QuoteIdentifier(name))).ToArray()
        Dim rollbackFailed As Boolean = False
        Try
            ' A new project, a point, a data row and a first result row are written before the
            ' trigger fires, so the whole chain must disappear on failure.
            Using save As New LegacyProjectStore.ProjectSaveScope(database, "cloud:fixture-a:1", 1, False)
                Dim rollbackProject As Integer = save.InsertProject("Must roll back", "C:\fixture", "Fixture", DateTime.Now, firstArchive, secondArchive)
                Dim rollbackPoint As Integer = save.InsertPoint(rollbackProject, PointValues(0))
                save.InsertData(rollbackProject, rollbackPoint, DataValues(0))
                save.InsertDiffusion("Difusion_parametros", New String() {"id_proyecto", "Secuencia"}, New Object() {rollbackProject, "fixture"})
                save.InsertDiffusion("Difusion_tamaño_einstein", New String() {"id_proyecto", "Recta"}, New Object() {rollbackProject, "FAIL"})
                save.Commit()
            End Using
        Catch ex As SQLiteException
            rollbackFailed = True
        End Try
        ' Compares each table's count, in order, with the counts taken before the failure. One
        ' leftover row anywhere, owner table included, fails the check.
        Verify(rollbackFailed AndAlso writtenTables.Select(Function(name) Count(database, "SELECT COUNT(*) FROM " & LegacySqlite.QuoteIdentifier(name))).SequenceEqual(beforeRollback),
               "A model-write error rolls back the project, signals, data, model rows and owner metadata together", checks)

        ' The second failure targets the existing project. A partial Difusion_difusion row
        ' precedes the failing insert and must be discarded, leaving the earlier result rows
        ' untouched.
        rollbackFailed = False
        Try
            Using save As New LegacyProjectStore.ProjectSaveScope(database, "cloud:fixture-a:1", 1, False)
                save.InsertDiffusion("Difusion_difusion", New String() {"id_proyecto", "Recta"}, New Object() {projectId, "partial result"})
                save.InsertDiffusion("Difusion_tamaño_einstein", New String() {"id_proyecto", "Recta"}, New Object() {projectId, "FAIL"})
                save.Commit()
            End Using
        Catch ex As SQLiteException
            rollbackFailed = True
        End Try
        Verify(rollbackFailed AndAlso writtenTables.Select(Function(name) Count(database, "SELECT COUNT(*) FROM " & LegacySqlite.QuoteIdentifier(name))).SequenceEqual(beforeRollback),
               "A failed model update of an existing project leaves all previous rows intact", checks)
        ' The trigger is dropped so that later saves and deletes are not aborted by it.
        Execute(database, "DROP TRIGGER RejectFixtureModel")

        ' At this point only the fixture project belongs to cloud:fixture-a:1: the helper projects
        ' were deleted, the failed insert was rolled back, and the seed had no cloud rows. So
        ' Rows(0) is that project.
        Dim current As DataRow = LegacyProjectStore.ReadProjectsAt(database, "cloud:fixture-a:1", 1, "detail").Rows(0)
        ' The four catalogue values as read now. Passed as expected values, they let the store
        ' detect a row changed since this read.
        Dim expectedDetails() As Object = {current("Nombredelexperimento"), current("Nombredelaruta"), current("Nombre"), current("Fecha")}
        ' The expected values still match, so this update succeeds and sets the experiment name to
        ' Edited fixture.
        Using save As New LegacyProjectStore.ProjectSaveScope(database, "cloud:fixture-a:1", 1, False)
            save.UpdateProject(projectId, "Edited fixture", current("Nombredelaruta"), current("Nombre"), current("Fecha"), expectedDetails)
            save.Commit()
        End Using
        Dim staleRejected As Boolean = False
        Try
            ' Reuses the now-stale expected values. The name is already Edited fixture, so the
            ' store must raise DBConcurrencyException and keep the committed name, which is reread
            ' below.
            Using save As New LegacyProjectStore.ProjectSaveScope(database, "cloud:fixture-a:1", 1, False)
                save.UpdateProject(projectId, "Stale edit", "C:\wrong", "wrong", DateTime.Now, expectedDetails)
                save.Commit()
            End Using
        Catch ex As DBConcurrencyException
            staleRejected = True
        End Try
        Verify(staleRejected AndAlso
               Convert.ToString(LegacyProjectStore.ReadProjectTableAt(database, "cloud:fixture-a:1", 1, "Proyectos", projectId).Rows(0)("Nombredelexperimento"), CultureInfo.InvariantCulture) = "Edited fixture",
               "Stale catalogue edits cannot overwrite another committed edit", checks)
        staleRejected = False
        Try
            ' A delete with the same stale expected values must also raise DBConcurrencyException.
            Using save As New LegacyProjectStore.ProjectSaveScope(database, "cloud:fixture-a:1", 1, False)
                save.DeleteProject(projectId, expectedDetails)
                save.Commit()
            End Using
        Catch ex As DBConcurrencyException
            staleRejected = True
        End Try
        Verify(staleRejected, "Stale catalogue deletion is rejected", checks)
        ' Nothing as the expected values deletes without the concurrency comparison, removing the
        ' fixture before the cascade checks.
        Using save As New LegacyProjectStore.ProjectSaveScope(database, "cloud:fixture-a:1", 1, False)
            save.DeleteProject(projectId, Nothing)
            save.Commit()
        End Using
        ' Datos is queried by signal ID with raw SQL, so orphaned data rows are caught even after
        ' their Puntos parents are gone.
        Verify(LegacyProjectStore.ReadProjectTableAt(database, "cloud:fixture-a:1", 1, "Proyectos", projectId).Rows.Count = 0 AndAlso
               pointIds.All(Function(id) Count(database, "SELECT COUNT(*) FROM Datos WHERE id_puntos=" & id.ToString(CultureInfo.InvariantCulture)) = 0),
               "Deleting an owned project also deletes all its signals and data", checks)
        ' Filters writtenTables down to the four Difusion_ tables and requires zero rows for the
        ' project in each, and no LegacyProjectOwners row.
        Verify(writtenTables.Where(Function(name) name.StartsWith("Difusion_", StringComparison.Ordinal)).All(Function(name) Count(database, "SELECT COUNT(*) FROM " & LegacySqlite.QuoteIdentifier(name) & " WHERE id_proyecto=" & projectId.ToString(CultureInfo.InvariantCulture)) = 0) AndAlso
               Count(database, "SELECT COUNT(*) FROM LegacyProjectOwners WHERE ProjectId=" & projectId.ToString(CultureInfo.InvariantCulture)) = 0,
               "Project deletion removes all model rows and ownership metadata", checks)
        ' The fixture database must still report ok from LegacySqlite.IntegrityCheck after all
        ' inserts, rollbacks and deletes.
        Verify(LegacySqlite.IntegrityCheck(database) = "ok", "The fixture database retains SQLite integrity", checks)

        ' Verify throws on any failure, so reaching here means every check passed. That is why
        ' passed is set to True unconditionally and checks equals the number of recorded messages.
        Dim result = New With {.name = "Atomic project persistence and per-profile ownership",
                               .passed = True,
                               .checks = checks.Count,
                               .items = checks,
                               .synthetic = True,
                               .database = database,
                               .workingDatabaseUsed = False,
                               .networkUsed = False,
                               .scope = "Isolated copied seed, production storage API, repeated scientific-result replacement, exact report/snapshot rollback, original binary-read methods, ownership and stale-edit checks; no scientific calculation or cloud authentication."}
        ' JavaScriptSerializer writes the anonymous object's properties, including the full list
        ' of check messages, as JSON next to the fixture database.
        File.WriteAllText(Path.Combine(outputDirectory, "project-persistence-result.json"), New JavaScriptSerializer().Serialize(result))
        Return result
    End Function

    ''' <summary>
    ''' Proves three things about result saves: clearing and rewriting replaces rows instead of
    ''' appending, a foreign owner is refused before any delete, and a failure midway restores every
    ''' row. The helper projects it creates are deleted at the end, which keeps Run's later
    ''' single-project read valid.
    ''' </summary>
    Private Sub VerifyDiffusionReplacement(database As String, projectId As Integer, checks As List(Of String))
        Dim otherProject As Integer
        Using save As New LegacyProjectStore.ProjectSaveScope(database, "cloud:fixture-a:1", 1, False)
            ' An unrelated project with its own reports and snapshot, plus a first snapshot for
            ' the fixture project, are committed together as the starting state.
            otherProject = save.InsertProject("Unrelated result fixture", "C:\fixture-other", "Fixture", New DateTime(2026, 11, 11), New Byte() {3, 1, 3}, New Byte() {2, 7, 5})
            WriteFixtureReports(save, otherProject, "untouched")
            save.SaveAnalysisSnapshot(otherProject, FixtureSnapshot("untouched"))
            save.SaveAnalysisSnapshot(projectId, FixtureSnapshot("before"))
            save.Commit()
        End Using
        ' The fixture is captured without results, because those are meant to change. The
        ' unrelated project is captured with results, because nothing of it may change.
        Dim projectBefore As String = ProjectState(database, projectId, False)
        Dim otherBefore As String = ProjectState(database, otherProject, True)
        ' Two passes. If clearing left earlier rows behind, the counts would grow from 1/2/2/2 to
        ' 2/4/4/4 instead of staying the same.
        For pass As Integer = 1 To 2
            Using save As New LegacyProjectStore.ProjectSaveScope(database, "cloud:fixture-a:1", 1, False)
                save.ClearDiffusionResults(projectId)
                WriteFixtureReports(save, projectId, "replacement")
                save.SaveAnalysisSnapshot(projectId, FixtureSnapshot("replacement"))
                save.Commit()
            End Using
            Verify(ReportCounts(database, projectId).SequenceEqual({1, 2, 2, 2}),
                   "Scientific save " & pass.ToString(CultureInfo.InvariantCulture) & " replaces report rows without appending (1/2/2/2)", checks)
            Verify(ProjectState(database, projectId, False) = projectBefore,
                   "Scientific save " & pass.ToString(CultureInfo.InvariantCulture) & " preserves the project, both signals, all 46 observations and original archive bytes", checks)
            Verify(ProjectState(database, otherProject, True) = otherBefore,
                   "Scientific save " & pass.ToString(CultureInfo.InvariantCulture) & " leaves every row and snapshot of another project intact", checks)
        Next
        ' Both the stored Secuencia text and the full snapshot payload must be the replacement
        ' versions.
        Verify(Convert.ToString(LegacyProjectStore.ReadProjectTableAt(database, "cloud:fixture-a:1", 1, "Difusion_parametros", projectId).Rows(0)("Secuencia"), CultureInfo.InvariantCulture) = "replacement" AndAlso
               SnapshotPayload(database, projectId) = FixtureSnapshot("replacement"),
               "Repeated saves persist the replacement reports and exact companion snapshot", checks)

        ' The ownership check must reject another profile before any DELETE
        ' reaches the database.
        Dim ownedState As String = ProjectState(database, projectId, True)
        ' Any DELETE on Difusion_parametros now aborts with SQLiteException. A proper refusal must
        ' instead throw InvalidOperationException, because a SQLiteException is not caught here
        ' and would end Run.
        Execute(database, "CREATE TRIGGER RejectUnexpectedClear BEFORE DELETE ON Difusion_parametros " &
                "BEGIN SELECT RAISE(ABORT,'DELETE reached before ownership check'); END;")
        Dim rejectedOwner As Boolean = False
        Try
            Using save As New LegacyProjectStore.ProjectSaveScope(database, "cloud:fixture-b:1", 1, False)
                save.ClearDiffusionResults(projectId)
                save.Commit()
            End Using
        Catch ex As InvalidOperationException
            rejectedOwner = True
        Finally
            ' Finally drops the trigger even when an uncaught exception is propagating, so later
            ' steps never see it.
            Execute(database, "DROP TRIGGER RejectUnexpectedClear")
        End Try
        ' ownedState includes results and snapshot, so the comparison covers report rows, raw data
        ' and the stored payload together.
        Verify(rejectedOwner AndAlso ProjectState(database, projectId, True) = ownedState,
               "Another profile is rejected before the first DELETE; reports, raw data and snapshot remain exact", checks)

        ' Only a Recta of FAIL-REPLACEMENT aborts, so the clear and the partial inserts before it
        ' run normally.
        Execute(database, "CREATE TRIGGER RejectReplacementModel BEFORE INSERT ON Difusion_tamaño_einstein " &
                "WHEN NEW.Recta='FAIL-REPLACEMENT' BEGIN SELECT RAISE(ABORT,'Fixture replacement failure'); END;")
        Dim rolledBack As Boolean = False
        Try
            Using save As New LegacyProjectStore.ProjectSaveScope(database, "cloud:fixture-a:1", 1, False)
                ' Order matters: clearing, two partial inserts and a snapshot change all happen
                ' before the failing insert. A passing check proves every step was undone, not
                ' just the last one.
                save.ClearDiffusionResults(projectId)
                save.InsertDiffusion("Difusion_parametros", New String() {"id_proyecto", "Secuencia"}, New Object() {projectId, "partial replacement"})
                save.InsertDiffusion("Difusion_rectas", New String() {"id_proyecto", "Recta", "Pendiente"}, New Object() {projectId, "partial replacement", -99.0R})
                save.SaveAnalysisSnapshot(projectId, FixtureSnapshot("must-roll-back"))
                save.InsertDiffusion("Difusion_tamaño_einstein", New String() {"id_proyecto", "Recta"}, New Object() {projectId, "FAIL-REPLACEMENT"})
                save.Commit()
            End Using
        Catch ex As SQLiteException
            rolledBack = True
        Finally
            Execute(database, "DROP TRIGGER RejectReplacementModel")
        End Try
        ' ProjectState orders rows by rowid and includes the schema, so rows restored in another
        ' order or with other values or types would not match.
        Verify(rolledBack AndAlso ProjectState(database, projectId, True) = ownedState,
               "Failure after clearing, partial result inserts and a snapshot update restores every previous report row, ID, payload and hash exactly", checks)
        Verify(ProjectState(database, otherProject, True) = otherBefore,
               "Rollback leaves the unrelated project's complete state intact", checks)

        Dim newProject As Integer
        Using save As New LegacyProjectStore.ProjectSaveScope(database, "cloud:fixture-a:1", 1, False)
            ' A brand-new project has no result rows yet, so ClearDiffusionResults must succeed on
            ' an empty set inside the same transaction as the insert.
            newProject = save.InsertProject("New scientific result fixture", "C:\fixture-new", "Fixture", New DateTime(2026, 11, 11), New Byte() {3, 1, 7}, Nothing)
            save.ClearDiffusionResults(newProject)
            WriteFixtureReports(save, newProject, "new")
            save.SaveAnalysisSnapshot(newProject, FixtureSnapshot("new"))
            save.Commit()
        End Using
        Verify(ReportCounts(database, newProject).SequenceEqual({1, 2, 2, 2}) AndAlso
               SnapshotPayload(database, newProject) = FixtureSnapshot("new"),
               "The same clear/write/snapshot transaction supports a newly created project", checks)

        ' Deletes both helper projects in one scope, so Run again sees the fixture as the only
        ' cloud:fixture-a:1 project.
        Using save As New LegacyProjectStore.ProjectSaveScope(database, "cloud:fixture-a:1", 1, False)
            save.DeleteProject(otherProject, Nothing)
            save.DeleteProject(newProject, Nothing)
            save.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Writes one parameter row, then one row per signal in each of three tables, for 1/2/2/2 rows.
    ''' Values depend on the signal: signal 1 gets Pendiente -3.02438, Difusion 1.37746 and
    ''' Ro_esfera 11.09, so the two signals' rows can be told apart.
    ''' </summary>
    Private Sub WriteFixtureReports(save As LegacyProjectStore.ProjectSaveScope, projectId As Integer, sequence As String)
        save.InsertDiffusion("Difusion_parametros", New String() {"id_proyecto", "Secuencia", "Temperatura"}, New Object() {projectId, sequence, 293.8487})
        For signal As Integer = 0 To 1
            Dim recta As String = "Signal " & signal.ToString(CultureInfo.InvariantCulture)
            save.InsertDiffusion("Difusion_rectas", New String() {"id_proyecto", "Recta", "Pendiente"}, New Object() {projectId, recta, -2.02438 - signal})
            save.InsertDiffusion("Difusion_difusion", New String() {"id_proyecto", "Recta", "Difusion"}, New Object() {projectId, recta, 0.37746 + signal})
            save.InsertDiffusion("Difusion_tamaño_einstein", New String() {"id_proyecto", "Recta", "Ro_esfera"}, New Object() {projectId, recta, 10.09 + signal})
        Next
    End Sub

    ''' <summary>
    ''' Builds a minimal snapshot payload with the marker in both child elements. Equal markers
    ''' yield equal strings, so stored payloads can be checked with plain string equality.
    ''' </summary>
    Private Function FixtureSnapshot(marker As String) As String
        Return "<PelbeTorAnalysis version=""1""><fit fixture=""" & marker &
               """/><scientific fixture=""" & marker & """/></PelbeTorAnalysis>"
    End Function

    ''' <summary>
    ''' Counts the project's rows in the four result tables in a fixed order; after
    ''' WriteFixtureReports the result is {1, 2, 2, 2}.
    ''' </summary>
    Private Function ReportCounts(database As String, projectId As Integer) As Integer()
        Return New String() {"Difusion_parametros", "Difusion_rectas", "Difusion_difusion", "Difusion_tamaño_einstein"}.
            Select(Function(name) Count(database, "SELECT COUNT(*) FROM " & LegacySqlite.QuoteIdentifier(name) & " WHERE id_proyecto=" & projectId.ToString(CultureInfo.InvariantCulture))).ToArray()
    End Function

    ''' <summary>
    ''' Returns the stored payload text. With no row, ExecuteScalar gives Nothing and
    ''' Convert.ToString turns it into an empty string, which never equals a fixture payload.
    ''' </summary>
    Private Function SnapshotPayload(database As String, projectId As Integer) As String
        Using connection As SQLiteConnection = LegacySqlite.OpenConnection(database, True, True)
            Using command As New SQLiteCommand("SELECT Payload FROM LegacyAnalysisSnapshots WHERE ProjectId=@id", connection)
                command.Parameters.AddWithValue("@id", projectId)
                Return Convert.ToString(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Serializes every row linked to a project into one string, so two states can be compared for
    ''' exact equality. includeResults adds the four result tables and the snapshot table to the
    ''' four core tables.
    ''' </summary>
    Private Function ProjectState(database As String, projectId As Integer, includeResults As Boolean) As String
        Dim builder As New StringBuilder()
        Dim tables As New List(Of String) From {"Proyectos", "Puntos", "Datos", "LegacyProjectOwners"}
        If includeResults Then
            tables.AddRange({"Difusion_parametros", "Difusion_rectas", "Difusion_difusion", "Difusion_tamaño_einstein", "LegacyAnalysisSnapshots"})
        End If
        Using connection As SQLiteConnection = LegacySqlite.OpenConnection(database, True, True)
            For Each table As String In tables
                ' The owner and snapshot tables key a project by ProjectId, the other tables by
                ' id_proyecto.
                Dim idColumn As String = If(table = "LegacyProjectOwners" OrElse table = "LegacyAnalysisSnapshots", "ProjectId", "id_proyecto")
                ' Datos rows are reached through their Puntos parent, so a data row belongs to the
                ' project exactly when its signal does.
                Dim commandText As String = If(table = "Datos",
                    "SELECT d.* FROM Datos d JOIN Puntos p ON p.Id_puntos=d.id_puntos WHERE p.id_proyecto=@id ORDER BY d.rowid",
                    "SELECT * FROM " & LegacySqlite.QuoteIdentifier(table) & " WHERE " & idColumn & "=@id ORDER BY rowid")
                Using command As New SQLiteCommand(commandText, connection)
                    Using adapter As New SQLiteDataAdapter(command)
                        ' The parameter is added after the adapter is built but before Fill, which
                        ' is when the command actually runs.
                        command.Parameters.AddWithValue("@id", projectId)
                        Dim rows As New DataTable(table)
                        adapter.Fill(rows)
                        Using writer As New StringWriter(CultureInfo.InvariantCulture)
                            ' WriteSchema includes column names and types, so a change of stored
                            ' type alters the string even when the visible value looks the same.
                            rows.WriteXml(writer, XmlWriteMode.WriteSchema)
                            builder.Append(writer.ToString())
                        End Using
                    End Using
                End Using
            Next
        End Using
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Exercises back/continue navigation and the restored Save command of the
    ''' real forms against a copied database.
    ''' </summary>
    Public Function CheckRestoredScientificSave(fit As ajusteGrafica,
                                                scientific As parámetrosDifusion,
                                                outputDirectory As String)
        ' Creating the folder and truncating the progress log come first; every later
        ' NavigationProgress call appends, so the last line shows how far a run got.
        Directory.CreateDirectory(outputDirectory)
        navigationProgressFile = Path.Combine(outputDirectory, "navigation-progress.txt")
        File.WriteAllText(navigationProgressFile, "")
        ' Remembered so that Finally can point the environment back at it after the switch to the
        ' copied data folder.
        Dim seedDirectory As String = LegacyEnvironment.DataDirectory
        ' Full capture of the caller's form, restored in Finally so that the shared form leaves
        ' this check as it entered.
        Dim baseline As String = AnalysisSnapshotStore.Capture(scientific)
        Dim checks As New List(Of String)()
        Dim restored As SavedAnalysisWindows = Nothing
        Try
            Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
            ' Provide an explicit synthetic scientific result so that navigation
            ' does not depend on a calculation.
            DirectCast(FixtureMember(scientific, "rbPGSE"), RadioButton).Checked = True
            ' The radio buttons and condition texts set here are the same ones
            ' FillSyntheticDiffusion sets later for fresh windows.
            DirectCast(FixtureMember(scientific, "rbRec"), RadioButton).Checked = True
            ' Format "R" in the current culture produces text that parses back to the same Double
            ' in that culture.
            DirectCast(FixtureMember(scientific, "txtTemp_muestra"), TextBox).Text = 298.15R.ToString("R", CultureInfo.CurrentCulture)
            DirectCast(FixtureMember(scientific, "txtViscosidad"), TextBox).Text = 0.001R.ToString("R", CultureInfo.CurrentCulture)
            ' The form's private tables are reached by reflection. Their rows are replaced with
            ' one synthetic D row and one shape row for the first computed signal.
            Dim syntheticDCalculated As DataTable = DirectCast(GetType(parámetrosDifusion).GetField("odtD_calculado", flags).GetValue(scientific), DataTable)
            Dim syntheticShapes As DataTable = DirectCast(GetType(parámetrosDifusion).GetField("odtDFormas", flags).GetValue(scientific), DataTable)
            Dim syntheticPoints As DataTable = DirectCast(GetType(parámetrosDifusion).GetField("odtPuntoscalculados", flags).GetValue(scientific), DataTable)
            syntheticDCalculated.Rows.Clear()
            syntheticShapes.Rows.Clear()
            ' odtPuntoscalculados needs at least one row; its first cell becomes the signal label
            ' of both synthetic rows.
            Dim syntheticSignal As String = Convert.ToString(syntheticPoints.Rows(0)(0), CultureInfo.CurrentCulture)
            syntheticDCalculated.Rows.Add(syntheticSignal, 0.15R, 0.375R)
            ' The last value of this shape row is reused as the txtfriccion text in
            ' FillSyntheticDiffusion, keeping both synthetic paths consistent.
            syntheticShapes.Rows.Add(syntheticSignal & "   # synthetic D", 0.375R, 0.15R, -2.5R, 1.0R, 1.884955592153876E-11R)
            ' Place an explicit synthetic curve in every scientific plot.
            PopulateNavigationSentinels(scientific)

            ' A new project is first checked without a stored snapshot; navigating
            ' must not write its database.
            scientific.RequireDiffusionSaveReady()
            ' Hash of the current database file before navigating; the unsaved project's
            ' navigation must leave it byte for byte unchanged.
            Dim newProjectDigest As String = Digest(LegacyEnvironment.DatabasePath)
            ' Pass 0 labels the fresh unsaved pair in the check messages, separate from saved
            ' cycles 1 and 2.
            CheckNavigationReturns(New SavedAnalysisWindows(fit, scientific), checks, 0)
            NavigationProgress("fresh navigation complete")
            Verify(CInt(FixtureMember(fit, "idproyecto")) = 0 AndAlso
                   CInt(FixtureMember(scientific, "idproyecto")) = 0 AndAlso
                   Digest(LegacyEnvironment.DatabasePath) = newProjectDigest,
                   "A new unsaved project navigates without requiring a stored snapshot or writing its database", checks)
            ' Captured after navigation, so the snapshot stored below equals what the form shows
            ' at this moment.
            Dim baselineScientific As String = AnalysisSnapshotStore.Capture(scientific)

            ' Points the environment at a separate data folder inside the output. From here on,
            ' DatabasePath and BeginSave use the copy until Finally switches back.
            LegacyEnvironment.Initialize(Path.Combine(outputDirectory, "data"))
            Dim database As String = LegacyEnvironment.DatabasePath
            ' The caller's fit tables are read once and supply the stored signal and its
            ' observations.
            Dim sourcePoints As DataTable = DirectCast(FixtureMember(fit, "odtPuntos"), DataTable)
            Dim sourceRawData As DataTable = DirectCast(FixtureMember(fit, "odtDatos"), DataTable)
            ' The parent of the seed data folder is passed as the root that the experiment
            ' directory must lie under.
            PrepareNavigationAcquisitions(fit, Path.GetDirectoryName(seedDirectory))
            Dim projectId As Integer
            Dim otherProject As Integer
            ' Persist the fit's signal and observations with synthetic reports and
            ' the captured snapshot, next to an unrelated project.
            Using save As LegacyProjectStore.ProjectSaveScope =
                  LegacyProjectStore.BeginSave(LegacyCloud.CurrentUserId)
                projectId = save.InsertProject("Restored scientific save fixture",
                                               "C:\synthetic-only", "Fixture",
                                               New DateTime(2026, 11, 15), New Byte() {3, 1, 7}, Nothing)
                ' Takes the first nine values of the fit's first signal row, the same shape of row
                ' that PointValues supplies in Run.
                Dim restoredPointId As Integer = save.InsertPoint(projectId,
                    sourcePoints.Rows(0).ItemArray.Take(9).ToArray())
                ' Each observation keeps columns 1 to 6 and 8 to 10. Column 0 and the column 7
                ' inclusion flag are not passed.
                For Each source As DataRow In sourceRawData.Rows
                    save.InsertData(projectId, restoredPointId,
                                    New Object() {source(1), source(2), source(3), source(4), source(5),
                                                  source(6), source(8), source(9), source(10)})
                Next

                ' Reports marked before form save give the form's Save something to replace. The
                ' neighbour project gets its own reports and a FixtureSnapshot payload.
                WriteFixtureReports(save, projectId, "before form save")
                save.SaveAnalysisSnapshot(projectId, baselineScientific)
                otherProject = save.InsertProject("Untouched restored-save neighbour",
                    "C:\synthetic-other", "Fixture", New DateTime(2026, 11, 15), Nothing, Nothing)
                WriteFixtureReports(save, otherProject, "other")
                save.SaveAnalysisSnapshot(otherProject, FixtureSnapshot("other"))
                save.Commit()
            End Using

            ' The fixture is captured without results, because the form's Save is expected to
            ' rewrite them. The neighbour is captured in full.
            Dim projectBefore As String = ProjectState(database, projectId, False)
            Dim otherBefore As String = ProjectState(database, otherProject, True)
            ' Keeps only the numerical parts of the baseline, so presentation details do not
            ' affect the comparison.
            Dim baselineNumerical As String = ScientificState(baselineScientific)

            ' Open the saved analysis twice and exercise its real forms each time.
            For cycle As Integer = 1 To 2
                ' Two open-and-save cycles show that reopening after a first Save still loads a
                ' consistent snapshot, and that a second Save replaces rows again.
                NavigationProgress("open saved cycle " & cycle.ToString(CultureInfo.InvariantCulture))
                ' Open returns a new fit and scientific window pair for the stored project. Their
                ' timers are stopped at once so nothing recalculates during the checks.
                restored = AnalysisSnapshotStore.Open(projectId, Nothing)
                StopFixtureTimers(restored.Fit)
                StopFixtureTimers(restored.Scientific)
                Dim saveScientific As ToolStripButton = DirectCast(FixtureMember(restored.Scientific, "GuardarToolStripButton"), ToolStripButton)
                Dim saveFit As ToolStripButton = DirectCast(FixtureMember(restored.Fit, "GuardarToolStripButton"), ToolStripButton)
                ' Only the scientific Save may be enabled on a restored pair; the fit Save must
                ' stay disabled.
                Verify(saveScientific.Enabled AndAlso Not saveFit.Enabled,
                       "Restored scientific Save is available while fit Save keeps its existing identity semantics; cycle " & cycle.ToString(CultureInfo.InvariantCulture), checks)
                ' Capture right after opening, compared numerically with the baseline to prove the
                ' restore changed nothing.
                Dim beforeReturn As String = AnalysisSnapshotStore.Capture(restored.Scientific)
                Verify(ScientificState(beforeReturn) = baselineNumerical,
                       "Opening the snapshot preserves all fitted tables, model arrays, diagnostics and plotted coordinates; cycle " & cycle.ToString(CultureInfo.InvariantCulture), checks)
                CheckNavigationReturns(restored, checks, cycle)
                ' Logs both pending flags read by reflection, so a hang during Save can be traced
                ' to queued work.
                NavigationProgress("navigation complete; before Save; pending D=" & CStr(FixtureMember(restored.Scientific, "bl_Calcular_D")) & " shape=" & CStr(FixtureMember(restored.Scientific, "bl_cbxD_formatamaño")))
                ' Snapshot just before Save; afterwards the stored payload must equal it exactly.
                Dim beforeSave As String = AnalysisSnapshotStore.Capture(restored.Scientific)
                ' Keep both validation timers active to prove that Save does not
                ' queue another D change.
                DirectCast(FixtureMember(restored.Scientific, "Timer1"), Timer).Start()
                ' Both timers run while Save executes. The later wait then shows whether Save left
                ' any pending D or shape work for them to pick up.
                DirectCast(FixtureMember(restored.Scientific, "Timer2"), Timer).Start()

                ' Execute the actual toolbar Save command of the restored analysis
                ' form, not the database layer directly.
                saveScientific.PerformClick()
                NavigationProgress("Save returned; pending D=" & CStr(FixtureMember(restored.Scientific, "bl_Calcular_D")) & " shape=" & CStr(FixtureMember(restored.Scientific, "bl_cbxD_formatamaño")))
                ' Only one signal was stored, so the form writes 1/1/1/1 result rows. The same
                ' counts in the second cycle show that rows were replaced, not added.
                Verify(saveScientific.Enabled AndAlso
                       ReportCounts(database, projectId).SequenceEqual({1, 1, 1, 1}),
                       "The actual restored form Save command replaces reports and remains available; cycle " & cycle.ToString(CultureInfo.InvariantCulture), checks)
                Verify(AnalysisSnapshotStore.Read(projectId) = beforeSave AndAlso
                       ScientificState(AnalysisSnapshotStore.Capture(restored.Scientific)) = baselineNumerical,
                       "Save retains the exact pre-validation snapshot and unchanged numerical/curve state; cycle " & cycle.ToString(CultureInfo.InvariantCulture), checks)
                ' Spins for 1200 ms, pumping the message loop with DoEvents, so ticks of the
                ' started timers are handled on this thread before the flags are inspected.
                Dim watch As Stopwatch = Stopwatch.StartNew()
                While watch.ElapsedMilliseconds < 1200
                    Application.DoEvents()
                    Threading.Thread.Sleep(10)
                End While
                NavigationProgress("timer loop complete")
                ' Both pending flags must be False after the timers had their chance, and the
                ' numerical state must still equal the baseline.
                Verify(Not CBool(FixtureMember(restored.Scientific, "bl_Calcular_D")) AndAlso
                       Not CBool(FixtureMember(restored.Scientific, "bl_cbxD_formatamaño")) AndAlso
                       ScientificState(AnalysisSnapshotStore.Capture(restored.Scientific)) = baselineNumerical,
                       "Validation does not queue a later solve; numerical tables and curves remain exact after the timer message loop; cycle " & cycle.ToString(CultureInfo.InvariantCulture), checks)
                ' The form Save must leave the fixture's core rows and the neighbour's full state
                ' exactly as before.
                Verify(ProjectState(database, projectId, False) = projectBefore AndAlso
                       ProjectState(database, otherProject, True) = otherBefore,
                       "The real form command preserves every stored observation and the other project; cycle " & cycle.ToString(CultureInfo.InvariantCulture), checks)
                ' The pair is disposed and cleared each cycle, so the next cycle opens a fresh
                ' pair and Finally does not dispose these forms a second time.
                restored.Scientific.Dispose()
                restored.Fit.Dispose()
                restored = Nothing
            Next

            ' Runs after both cycles, because each remaining helper reopens the same stored
            ' project and adds projects of its own.
            CheckChangedFitAndClosing(projectId, database, checks)
            NavigationProgress("changed-fit check complete")
            CheckNewFitIdentity(projectId, database, fit, checks)
            NavigationProgress("identity check complete")
            ' The counts 6, 13 and 12 restate what the navigation checks assert;
            ' storedObservations is the real number of observations saved.
            Dim result = New With {.name = "Scientific back/continue navigation and repeatable restored Save",
                                   .passed = True,
                                   .checks = checks.Count,
                                   .items = checks,
                                   .synthetic = True,
                                   .storedObservations = sourceRawData.Rows.Count,
                                   .correctionBlocks = 6,
                                   .plots = 13,
                                   .modelPointLists = 12,
                                   .workingDatabaseUsed = False,
                                   .networkUsed = False,
                                   .database = database,
                                   .scope = "Actual restored forms and buttons, repeated back/continue with unsaved conditions, changed-fit invalidation, window lifetime and two save/reopen cycles in a separate copied seed; explicit synthetic D and curve sentinels, no experimental recalculation."}
            File.WriteAllText(Path.Combine(outputDirectory, "restored-save-result.json"), New JavaScriptSerializer().Serialize(result))
            Return result
        Finally
            ' restored is set only while a cycle's forms are alive, so an exception in the middle
            ' of a cycle leaves them here to be disposed.
            If restored IsNot Nothing Then
                restored.Scientific.Dispose()
                restored.Fit.Dispose()
            End If
            ' Runs on success and on failure, so later code sees the seed environment and the
            ' caller's original form state again.
            LegacyEnvironment.Initialize(seedDirectory)
            AnalysisSnapshotStore.RestoreCurrent(scientific, baseline)
        End Try
    End Function

    ''' <summary>
    ''' Drives the real Back (Button4) and Continue (tsb_parametros) commands of a window pair. It
    ''' verifies that Continue re-shows the same window with unchanged content. Callers stop the
    ''' timers beforehand.
    ''' </summary>
    Private Sub CheckNavigationReturns(windows As SavedAnalysisWindows, checks As List(Of String), pass As Integer)
        Dim scientific As parámetrosDifusion = windows.Scientific
        Dim fit As ajusteGrafica = windows.Fit
        ' Reading Handle creates it if needed; later equality with this value proves the window
        ' was hidden and re-shown rather than rebuilt.
        Dim scientificHandle As IntPtr = scientific.Handle
        Dim scientificButton As Button = DirectCast(FixtureMember(scientific, "Button4"), Button)
        Dim fitTool As ToolStripButton = DirectCast(FixtureMember(fit, "tsb_parametros"), ToolStripButton)
        Dim radius As TextBox = DirectCast(FixtureMember(scientific, "txtrd"), TextBox)
        Dim radiusText As String = radius.Text
        ' Formatting is disabled so that the serialized form is one exact string.
        Dim presentationBefore As String = SavedAnalysisSnapshot.CaptureForm(scientific, "scientific").ToString(SaveOptions.DisableFormatting)
        Dim restoredAnalysis As XElement = SavedAnalysisSnapshot.Parse(AnalysisSnapshotStore.Capture(scientific))
        ' The fixture must have 13 plot elements, each with a curve, and 12 points lists under
        ' scientific; otherwise the later equalities would prove little.
        Verify(restoredAnalysis.Descendants("plot").Count() = 13 AndAlso
               restoredAnalysis.Element("scientific").Elements("points").Count() = 12 AndAlso
               restoredAnalysis.Descendants("plot").All(Function(plot) plot.Elements("curve").Any()),
               "Navigation fixture contains all 13 populated plots and 12 model point lists; cycle " & pass.ToString(CultureInfo.InvariantCulture), checks)

        ' Return twice without saving or reopening.
        For trip As Integer = 1 To 2
            NavigationProgress("back/continue " & pass.ToString(CultureInfo.InvariantCulture) & "/" & trip.ToString(CultureInfo.InvariantCulture))
            ' Back must hide the window without disposing it and must leave Timer1 and Timer2
            ' disabled.
            scientificButton.PerformClick()
            Verify(Not scientific.Visible AndAlso Not scientific.IsDisposed AndAlso
                   Not DirectCast(FixtureMember(scientific, "Timer1"), Timer).Enabled AndAlso
                   Not DirectCast(FixtureMember(scientific, "Timer2"), Timer).Enabled,
                   "Back retains the live scientific window and pauses both timers; cycle " & pass.ToString(CultureInfo.InvariantCulture) & "/" & trip.ToString(CultureInfo.InvariantCulture), checks)
            ' Continue must show the same window, keep it as the fit's scientificNavigationWindow,
            ' and leave exactly one scientific owned form.
            fitTool.PerformClick()
            Verify(scientific.Visible AndAlso scientific.Handle = scientificHandle AndAlso
                   Object.ReferenceEquals(FixtureMember(fit, "scientificNavigationWindow"), scientific) AndAlso
                   fit.OwnedForms.OfType(Of parámetrosDifusion)().Count() = 1,
                   "Continue reuses the same owned scientific handle without creating another pair; cycle " & pass.ToString(CultureInfo.InvariantCulture) & "/" & trip.ToString(CultureInfo.InvariantCulture), checks)
            ' The whole presentation capture must be identical after each round trip.
            Verify(SavedAnalysisSnapshot.CaptureForm(scientific, "scientific").ToString(SaveOptions.DisableFormatting) = presentationBefore,
                   "All conditions, six correction blocks, values, arrays and plot coordinates remain exact across navigation; cycle " & pass.ToString(CultureInfo.InvariantCulture) & "/" & trip.ToString(CultureInfo.InvariantCulture), checks)
        Next

        ' An unsaved condition edit must survive Back/Continue.
        radius.Text = "1,65"
        ' The edited text is captured before navigating, so the check expects the edited value to
        ' survive and not be replaced by the stored one.
        NavigationProgress("unsaved radius back/continue " & pass.ToString(CultureInfo.InvariantCulture))
        Dim changedEditablePresentation As String = SavedAnalysisSnapshot.CaptureForm(scientific, "scientific").ToString(SaveOptions.DisableFormatting)
        scientificButton.PerformClick()
        fitTool.PerformClick()
        Verify(radius.Text = "1,65" AndAlso scientific.Handle = scientificHandle AndAlso
               SavedAnalysisSnapshot.CaptureForm(scientific, "scientific").ToString(SaveOptions.DisableFormatting) = changedEditablePresentation,
               "A scientific condition edited without saving survives Back/Continue without loading an older database snapshot; cycle " & pass.ToString(CultureInfo.InvariantCulture), checks)
        ' The original radius text is put back, so the form leaves this helper in the state it
        ' entered.
        radius.Text = radiusText

        ' Presentation changes (a point's colour and the project title) must not
        ' invalidate the calculated analysis.
        Dim points As DataGridView = DirectCast(FixtureMember(fit, "dgvPuntos"), DataGridView)
        ' The colour and title are changed, then restored after the check so that later captures
        ' are unaffected.
        Dim colourBefore As Color = points.Rows(0).Cells("ColorRecta").Style.BackColor
        points.Rows(0).Cells("ColorRecta").Style.BackColor = Color.Aquamarine
        Dim titleBox As ToolStripTextBox = DirectCast(FixtureMember(fit, "tstb_NombreProyecto"), ToolStripTextBox)
        Dim titleBefore As String = titleBox.Text
        titleBox.Text = titleBefore & " cosmetic title"
        NavigationProgress("cosmetic back/continue " & pass.ToString(CultureInfo.InvariantCulture))
        scientificButton.PerformClick()
        fitTool.PerformClick()
        ' Only the handle and visibility are checked here: a presentation change must not make
        ' Continue build a new window.
        Verify(scientific.Handle = scientificHandle AndAlso scientific.Visible,
               "Presentation color and project title do not invalidate a calculated analysis; cycle " & pass.ToString(CultureInfo.InvariantCulture), checks)
        points.Rows(0).Cells("ColorRecta").Style.BackColor = colourBefore
        titleBox.Text = titleBefore
    End Sub

    ''' <summary>
    ''' Gives each of the twelve named graphs a distinct three-point curve. The same list is stored
    ''' in the matching Puntos1 to Puntos12 field, so both the plot and the form's own point list
    ''' carry the sentinel.
    ''' </summary>
    Private Sub PopulateNavigationSentinels(scientific As parámetrosDifusion)
        Dim graphs() As String = {
            "zgcIterEsferaWirtz", "zgcIterEsferaChen",
            "zgcIterCilindroWirtz", "zgcIterCilindroChen",
            "zgcIterElipsoideWirtz", "zgcIterElipsoideChen",
            "zgcEsferaWirtz", "zgcEsferaChen",
            "zgcCilindroWirtz", "zgcCilindroChen",
            "zgcElipsoideWirtz", "zgcElipsoideChen"}
        ' The Y values shift with the index: graph 0 gets 1.25, 0.5 and 0.25, and graph 11 gets
        ' 12.25, 11.5 and 11.25, so curves swapped between graphs would be detected.
        For graph As Integer = 0 To graphs.Length - 1
            Dim points As New ZedGraph.PointPairList()
            points.Add(0.0R, CDbl(graph) + 1.25R)
            points.Add(1.0R, CDbl(graph) + 0.5R)
            points.Add(2.0R, CDbl(graph) + 0.25R)
            ' graphs(graph) is paired with field Puntos(graph + 1); for example, zgcEsferaWirtz at
            ' index 6 goes with Puntos7.
            GetType(parámetrosDifusion).GetField("Puntos" & (graph + 1).ToString(CultureInfo.InvariantCulture),
                BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).SetValue(scientific, points)
            Dim control As ZedGraph.ZedGraphControl = DirectCast(FixtureMember(scientific, graphs(graph)), ZedGraph.ZedGraphControl)
            ' Existing curves are cleared first, leaving exactly one curve per graph.
            control.GraphPane.CurveList.Clear()
            control.GraphPane.AddCurve("Synthetic navigation sentinel " & graph.ToString(CultureInfo.InvariantCulture), points,
                System.Drawing.Color.Teal, ZedGraph.SymbolType.None)
        Next
    End Sub

    ''' <summary>
    ''' Prepares experiment folders on disk for every observation of the fit, refusing any folder
    ''' outside the given root.
    ''' </summary>
    Private Sub PrepareNavigationAcquisitions(fit As ajusteGrafica, qaRoot As String)
        ' Acquisition files are written, so the experiment directory must lie
        ' inside the isolated QA output.
        Dim experimentDirectory As String = System.IO.Path.GetFullPath(Convert.ToString(FixtureMember(fit, "directorio"), CultureInfo.InvariantCulture))
        ' Appending a separator to the root stops a sibling such as C:\qa2 from matching the root
        ' C:\qa. OrdinalIgnoreCase follows Windows path casing.
        If Not experimentDirectory.StartsWith(System.IO.Path.GetFullPath(qaRoot).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar,
                                               StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidOperationException("Navigation fixtures must remain inside the isolated QA output.")
        End If
        ' Supplies the experiment labels, one per observation.
        Dim rawData As DataTable = DirectCast(FixtureMember(fit, "odtDatos"), DataTable)

        ' Write synthetic XWinNMR acquisition parameters for every experiment of
        ' the raw data and copy the processed spectrum of experiment 1 to the others.
        Dim templateRaw As String = Path.Combine(experimentDirectory, "1", "pdata", "1", "1r")
        ' Experiment 1 must already hold both processed files; they serve as the template copied
        ' to every other experiment.
        Dim templateProcs As String = Path.Combine(experimentDirectory, "1", "pdata", "1", "procs")
        For Each row As DataRow In rawData.Rows
            ' Takes the word after the first space, so "Experiment 3" gives "3". A label without a
            ' space throws IndexOutOfRangeException.
            Dim experimentNumber As String = Convert.ToString(row(10), CultureInfo.InvariantCulture).Split(" "c)(1)
            Dim residenceDirectory As String = Path.Combine(experimentDirectory, experimentNumber)
            ' Creates the experiment folder with its pdata\1 subfolder, so the acqus write and the
            ' file copies that follow have a destination.
            Directory.CreateDirectory(Path.Combine(residenceDirectory, "pdata", "1"))
            ' Synthetic acquisition parameters with 32-entry value lists, written as ASCII to
            ' acqus in each experiment folder.
            Dim nowUnused As String() = {
                "##TITLE= Synthetic navigation only",
                "##$P= (0..31)",
                String.Join(" ", Enumerable.Repeat("1500", 32)),
                "##$PACOIL= 0",
                "##$D= (0..31)",
                String.Join(" ", Enumerable.Repeat("0.15", 32)),
                "##$DATE= 0"}
            File.WriteAllLines(Path.Combine(residenceDirectory, "acqus"), nowUnused, System.Text.Encoding.ASCII)
            ' Experiment 1 is the source, so it is not copied onto itself. Other folders get
            ' overwriting copies, so repeated rows for one experiment do no harm.
            If experimentNumber <> "1" Then
                File.Copy(templateRaw, Path.Combine(residenceDirectory, "pdata", "1", "1r"), True)
                File.Copy(templateProcs, Path.Combine(residenceDirectory, "pdata", "1", "procs"), True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Verifies what happens when an observation's inclusion changes after Back. The old scientific
    ''' window is discarded, the new one is detached from the saved project, saving makes a separate
    ''' project, and closing forms clears links without writing the original.
    ''' </summary>
    Private Sub CheckChangedFitAndClosing(projectId As Integer, database As String, checks As List(Of String))
        NavigationProgress("changed-fit check start")
        Dim windows As SavedAnalysisWindows = AnalysisSnapshotStore.Open(projectId, Nothing)
        Dim changed As parámetrosDifusion = Nothing
        Try
            StopFixtureTimers(windows.Fit)
            StopFixtureTimers(windows.Scientific)
            ' Full state including results; every database check in this helper compares against
            ' it.
            Dim beforeInvalidation As String = ProjectState(database, projectId, True)
            ' Back hides the scientific window before the fit data is changed, just as a user
            ' would go back to edit.
            DirectCast(FixtureMember(windows.Scientific, "Button4"), Button).PerformClick()

            ' This creates a different mathematical fit context.  The previous
            ' persistent project can no longer represent it, not even via stale
            ' cached IDs after the user interactively re-enables Save.
            DirectCast(FixtureMember(windows.Fit, "odtDatos"), DataTable).Rows(0)(7) = False
            ' Re-enabling Fit Save by hand mimics the user. The saved IDs stay the same, yet the
            ' fit must still report that it needs a new project.
            DirectCast(FixtureMember(windows.Fit, "GuardarToolStripButton"), ToolStripButton).Enabled = True
            NavigationProgress("changed-fit Continue")
            ' Continue after the change is expected to replace the hidden window instead of
            ' re-showing it.
            DirectCast(FixtureMember(windows.Fit, "tsb_parametros"), ToolStripButton).PerformClick()
            NavigationProgress("changed-fit Continue returned")
            ' Single throws unless exactly one scientific form is owned, so the old window must
            ' already be gone.
            changed = windows.Fit.OwnedForms.OfType(Of parámetrosDifusion)().Single()
            StopFixtureTimers(changed)
            Verify(windows.Scientific.IsDisposed AndAlso Not Object.ReferenceEquals(changed, windows.Scientific) AndAlso
                   windows.Fit.ScientificFitNeedsNewProject,
                   "Changing an inclusion invalidates the previous scientific context and disposes its hidden window", checks)
            Dim restoredD As DataTable = DirectCast(FixtureMember(changed, "odtD_calculado"), DataTable)
            Dim restoredScientific As IEnumerable(Of XElement) = SavedAnalysisSnapshot.CaptureForm(changed, "scientific").Elements("plot")
            ' The new window must hold no D rows and no curves in any plot, and must contain
            ' exactly one control named ScientificNavigationNotice.
            Verify(restoredD.Rows.Count = 0 AndAlso restoredScientific.All(Function(plot) Not plot.Elements("curve").Any()) AndAlso
                   changed.Controls.Find("ScientificNavigationNotice", True).Length = 1,
                   "Changed-fit navigation starts with no old D or curves and displays the explicit recalculation notice", checks)
            Verify(CInt(FixtureMember(changed, "idproyecto")) = 0 AndAlso
                   CInt(FixtureMember(changed, "idProyecto_guardado")) = 0 AndAlso
                   Not CBool(FixtureMember(changed, "bl_AjusteGrafica_guardado")),
                   "A changed restored fit is detached from the original project before a new scientific save", checks)
            Verify(CInt(FixtureMember(windows.Fit, "idproyecto")) = projectId AndAlso
                   windows.Fit.ScientificFitNeedsNewProject,
                   "An enabled Fit Save button with unchanged IDs cannot reconnect modified mathematics to the old saved project", checks)
            ' RequireDiffusionSaveReady is expected to throw InvalidOperationException because
            ' nothing has been calculated, and the database must stay as it was.
            Dim rejected As Boolean = False
            Try
                changed.RequireDiffusionSaveReady()
            Catch ex As InvalidOperationException
                rejected = True
            End Try
            Verify(rejected AndAlso ProjectState(database, projectId, True) = beforeInvalidation,
                   "An incomplete changed-fit analysis is rejected before persistence and leaves the original project exact", checks)

            ' Fills the synthetic result state, so the following Save has a complete analysis to
            ' write.
            FillSyntheticDiffusion(changed)
            NavigationProgress("changed-fit Save")
            DirectCast(FixtureMember(changed, "GuardarToolStripButton"), ToolStripButton).PerformClick()
            ' The form records the ID of the project its Save created. That ID must be new, must
            ' carry 1/1/1/1 result rows, and the original project must be unchanged.
            Dim newProjectId As Integer = CInt(FixtureMember(changed, "idproyecto"))
            Verify(newProjectId > 0 AndAlso newProjectId <> projectId AndAlso
                   ReportCounts(database, newProjectId).SequenceEqual({1, 1, 1, 1}) AndAlso
                   ProjectState(database, projectId, True) = beforeInvalidation,
                   "Saving a completed changed-fit context creates a separate project and cannot replace the original", checks)

            ' Close follows the same path as the window's X button. Afterwards the form must be
            ' disposed and the fit's scientificNavigationWindow field must be empty.
            changed.Close()
            NavigationProgress("changed-fit closed; Continue again")
            Verify(changed.IsDisposed AndAlso
                   FixtureMember(windows.Fit, "scientificNavigationWindow") Is Nothing,
                   "Closing science with X removes the navigation link", checks)
            ' Continuing after closing the detached context must not reconnect the
            ' old saved identity.
            DirectCast(FixtureMember(windows.Fit, "tsb_parametros"), ToolStripButton).PerformClick()
            ' Continue creates another scientific form; it must still have no saved ID and must
            ' show the notice.
            changed = windows.Fit.OwnedForms.OfType(Of parámetrosDifusion)().Single()
            StopFixtureTimers(changed)
            Verify(CInt(FixtureMember(changed, "idProyecto_guardado")) = 0 AndAlso
                   Not CBool(FixtureMember(changed, "bl_AjusteGrafica_guardado")) AndAlso
                   changed.Controls.Find("ScientificNavigationNotice", True).Length = 1,
                   "Continue after closing a detached context cannot silently reconnect to the old saved ID", checks)
            ' Back hides the new window, so closing the fit is tested with a hidden owned
            ' scientific window.
            DirectCast(FixtureMember(changed, "Button4"), Button).PerformClick()
            windows.Fit.Close()
            Verify(windows.Fit.IsDisposed AndAlso changed.IsDisposed,
                   "Closing the fit disposes its hidden scientific window", checks)
            Verify(ProjectState(database, projectId, True) = beforeInvalidation,
                   "Navigation, invalidation and window cleanup do not write the original saved analysis", checks)
        Finally
            ' Disposing a form that is already disposed has no further effect, so all three are
            ' disposed unconditionally.
            If changed IsNot Nothing Then changed.Dispose()
            windows.Scientific.Dispose()
            windows.Fit.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Checks that saving the fit as a new project keeps its numbers bit for bit. The scientific
    ''' flow must then attach to that new ID, and its Save must write there without creating another
    ''' project.
    ''' </summary>
    Private Sub CheckNewFitIdentity(projectId As Integer, database As String, sourceFit As ajusteGrafica, checks As List(Of String))
        NavigationProgress("identity check start")
        Dim windows As SavedAnalysisWindows = AnalysisSnapshotStore.Open(projectId, Nothing)
        Dim changed As parámetrosDifusion = Nothing
        Try
            StopFixtureTimers(windows.Fit)
            StopFixtureTimers(windows.Scientific)
            ' Passes the source fit's rectasAajustar object to rectas_ajustas on the reopened fit,
            ' before the numeric baseline is taken.
            windows.Fit.rectas_ajustas(DirectCast(FixtureMember(sourceFit, "rectasAajustar"), rectasaajustar))
            Dim numericBefore As String = NumericFitValues(windows.Fit)
            Dim oldProjectBefore As String = ProjectState(database, projectId, True)
            DirectCast(FixtureMember(windows.Scientific, "Button4"), Button).PerformClick()
            Dim saveFit As ToolStripButton = DirectCast(FixtureMember(windows.Fit, "GuardarToolStripButton"), ToolStripButton)
            ' Fit Save is enabled by hand; after a successful save the check expects it to be
            ' disabled again.
            saveFit.Enabled = True
            NavigationProgress("Fit Save")
            saveFit.PerformClick()
            NavigationProgress("Fit Save returned")
            ' The fit's idproyecto after Save must be a new positive ID, different from the
            ' restored project.
            Dim newProjectId As Integer = CInt(FixtureMember(windows.Fit, "idproyecto"))
            Verify(newProjectId > 0 AndAlso newProjectId <> projectId AndAlso
                   Not saveFit.Enabled AndAlso
                   ProjectState(database, projectId, True) = oldProjectBefore,
                   "Fit Save can create a new project with unchanged mathematics without altering the old project", checks)
            Verify(NumericFitValues(windows.Fit) = numericBefore,
                   "The identity-change fixture retains every fitted coefficient and numerical observation bit for bit", checks)
            ' Continue after the identity change must build a fresh scientific window bound to the
            ' new ID.
            DirectCast(FixtureMember(windows.Fit, "tsb_parametros"), ToolStripButton).PerformClick()
            NavigationProgress("new identity Continue returned")
            changed = windows.Fit.OwnedForms.OfType(Of parámetrosDifusion)().Single()
            StopFixtureTimers(changed)
            Verify(windows.Scientific.IsDisposed AndAlso
                   CInt(FixtureMember(changed, "idproyecto")) = newProjectId AndAlso
                   CInt(FixtureMember(changed, "idProyecto_guardado")) = newProjectId AndAlso
                   CBool(FixtureMember(changed, "bl_AjusteGrafica_guardado")) AndAlso
                   Not windows.Fit.ScientificFitNeedsNewProject,
                   "A changed persistent identity invalidates the old window and attaches the fresh scientific flow to the new saved fit", checks)
            Verify(DirectCast(FixtureMember(changed, "odtD_calculado"), DataTable).Rows.Count = 0 AndAlso
                   changed.Controls.Find("ScientificNavigationNotice", True).Length = 1,
                   "Identity-only invalidation does not inherit old results and explains the new calculation", checks)
            FillSyntheticDiffusion(changed)
            ' Project count before the scientific Save. It must not grow, because the save should
            ' go into the project the fit already created.
            Dim projectCount As Integer = Count(database, "SELECT COUNT(*) FROM Proyectos")
            DirectCast(FixtureMember(changed, "GuardarToolStripButton"), ToolStripButton).PerformClick()
            NavigationProgress("new identity scientific Save returned")
            Verify(CInt(FixtureMember(changed, "idproyecto")) = newProjectId AndAlso
                   Count(database, "SELECT COUNT(*) FROM Proyectos") = projectCount AndAlso
                   ReportCounts(database, newProjectId).SequenceEqual({1, 1, 1, 1}) AndAlso
                   ProjectState(database, projectId, True) = oldProjectBefore,
                   "Scientific Save writes only the new Fit Save project, without creating a third project or modifying the old ID", checks)
        Finally
            If changed IsNot Nothing Then changed.Dispose()
            windows.Scientific.Dispose()
            windows.Fit.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Encodes selected columns of odtPuntos and odtDatos as raw Double bit patterns, so any
    ''' change, even in the last bit, alters the string. For example, 1.0 encodes as
    ''' 3FF0000000000000.
    ''' </summary>
    Private Function NumericFitValues(fit As ajusteGrafica) As String
        Dim root As New XElement("fitValues")
        For Each tableName As String In {"odtPuntos", "odtDatos"}
            Dim table As DataTable = DirectCast(FixtureMember(fit, tableName), DataTable)
            Dim destination As New XElement(tableName)
            For Each row As DataRow In table.Rows
                ' odtPuntos contributes columns 1 to 8; odtDatos contributes columns 0 to 4, 7 and
                ' 8.
                Dim columns As Integer() = If(tableName = "odtPuntos", Enumerable.Range(1, 8).ToArray(),
                                              New Integer() {0, 1, 2, 3, 4, 7, 8})
                destination.Add(New XElement("row",
                    columns.Select(Function(column) New XElement("v",
                        New XAttribute("bits", BitConverter.DoubleToInt64Bits(Convert.ToDouble(row(column), CultureInfo.InvariantCulture)).ToString("X16", CultureInfo.InvariantCulture))))))
            Next
            root.Add(destination)
        Next
        Return root.ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>
    ''' Appends one line per step with a UTC round-trip timestamp. It needs navigationProgressFile
    ''' set by CheckRestoredScientificSave.
    ''' </summary>
    Private Sub NavigationProgress(message As String)
        File.AppendAllText(navigationProgressFile, DateTime.UtcNow.ToString("o", CultureInfo.InvariantCulture) & " " & message & Environment.NewLine)
    End Sub

    ''' <summary>
    ''' Puts a form into a complete synthetic result state without any calculation. It sets the same
    ''' conditions as the main check, puts 2 in every listed field, adds one D row and one shape
    ''' row, and clears both pending flags.
    ''' </summary>
    Private Sub FillSyntheticDiffusion(scientific As parámetrosDifusion)
        DirectCast(FixtureMember(scientific, "rbPGSE"), RadioButton).Checked = True
        DirectCast(FixtureMember(scientific, "rbRec"), RadioButton).Checked = True
        DirectCast(FixtureMember(scientific, "txtTemp_muestra"), TextBox).Text = 298.15R.ToString("R", CultureInfo.CurrentCulture)
        DirectCast(FixtureMember(scientific, "txtViscosidad"), TextBox).Text = 0.001R.ToString("R", CultureInfo.CurrentCulture)
        DirectCast(FixtureMember(scientific, "txtTemperatura"), TextBox).Text = 298.15R.ToString("R", CultureInfo.CurrentCulture)
        DirectCast(FixtureMember(scientific, "txtrd"), TextBox).Text = 1.4R.ToString("R", CultureInfo.CurrentCulture)
        ' Each of the six listed text fields receives the same value, 2.
        For Each control As String In {"txtP", "txtQ", "txtPWirtz", "txtPChen", "txtQWirtz", "txtQChen"}
            DirectCast(FixtureMember(scientific, control), TextBox).Text = "2"
        Next
        Dim destination As DataTable = DirectCast(FixtureMember(scientific, "odtPuntoscalculados"), DataTable)
        Dim syntheticD As DataTable = DirectCast(FixtureMember(scientific, "odtD_calculado"), DataTable)
        Dim syntheticShapes As DataTable = DirectCast(FixtureMember(scientific, "odtDFormas"), DataTable)
        syntheticD.Rows.Clear()
        syntheticShapes.Rows.Clear()
        Dim signal As String = Convert.ToString(destination.Rows(0)(0), CultureInfo.CurrentCulture)
        syntheticD.Rows.Add(signal, 0.15R, 0.375R)
        syntheticShapes.Rows.Add(signal & "   # synthetic D", 0.375R, 0.15R, -2.5R, 1.0R, 1.884955592153876E-11R)
        ' Uses the same friction value as the last column of the shape row.
        DirectCast(FixtureMember(scientific, "txtfriccion"), TextBox).Text = 1.884955592153876E-11R.ToString("R", CultureInfo.CurrentCulture)
        ' The pending flags are cleared by reflection, so no queued D or shape work remains.
        ' RequireDiffusionSaveReady then throws if the form still finds the state incomplete.
        GetType(parámetrosDifusion).GetField("bl_Calcular_D", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).SetValue(scientific, False)
        GetType(parámetrosDifusion).GetField("bl_cbxD_formatamaño", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).SetValue(scientific, False)
        scientific.RequireDiffusionSaveReady()
    End Sub

    ''' <summary>
    ''' Reads a field first, then a property, of any visibility on the instance's runtime type.
    ''' GetField does not return private fields declared only on a base class, and a name found
    ''' nowhere raises MissingMemberException.
    ''' </summary>
    Private Function FixtureMember(instance As Object, name As String) As Object
        Const flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim field As FieldInfo = instance.GetType().GetField(name, flags)
        If field IsNot Nothing Then Return field.GetValue(instance)
        Dim propertyInfo As PropertyInfo = instance.GetType().GetProperty(name, flags)
        If propertyInfo IsNot Nothing Then Return propertyInfo.GetValue(instance, Nothing)
        Throw New MissingMemberException(instance.GetType().Name, name)
    End Function

    ''' <summary>
    ''' Keeps only the table, array, points, diagnostic and plot children of each top-level form
    ''' element. Two payloads then compare equal when their numbers and curves match, even if other
    ''' elements differ.
    ''' </summary>
    Private Function ScientificState(payload As String) As String
        Dim document As XElement = SavedAnalysisSnapshot.Parse(payload)
        Dim numerical As New XElement("numericalState")
        For Each formElement As XElement In document.Elements()
            numerical.Add(New XElement(formElement.Name, formElement.Elements().
                Where(Function(item) {"table", "array", "points", "diagnostic", "plot"}.Contains(item.Name.LocalName))))
        Next
        Return numerical.ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>
    ''' Stops every instance field whose declared type is exactly Timer. Null fields are skipped,
    ''' and fields of derived timer types are not matched.
    ''' </summary>
    Private Sub StopFixtureTimers(form As Form)
        For Each field As FieldInfo In form.GetType().GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
            If field.FieldType Is GetType(Timer) Then
                Dim timer As Timer = TryCast(field.GetValue(form), Timer)
                If timer IsNot Nothing Then timer.Stop()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Nine values for a Puntos row: a label such as Recta 1@1,37 for signal 0, then fixed
    ''' coefficients. Only the label differs between the two signals.
    ''' </summary>
    Private Function PointValues(signal As Integer) As Object()
        Return {"Recta " & (signal + 1).ToString(CultureInfo.InvariantCulture) & "@1,37",
                -2.02438, -0.0157541, 0.999291, 1.0, 2.0, 3.0, 4.0, 5.0}
    End Function

    ''' <summary>
    ''' Checks that the project-save guard rejects a fit with zero or one included
    ''' point without changing the database, then restores the inclusion flags.
    ''' </summary>
    Public Function CheckInvalidFitSave(fit As ajusteGrafica, attenuation As DataTable)
        ' Column 7 holds each observation's inclusion flag; the original values are saved so
        ' Finally can restore them.
        Dim original() As Boolean = attenuation.Rows.Cast(Of DataRow)().Select(Function(row) Convert.ToBoolean(row(7), CultureInfo.InvariantCulture)).ToArray()
        ' The Proyectos row count before the attempts; each attempt must leave it unchanged.
        Dim databaseBefore As Integer = Count(LegacyEnvironment.DatabasePath, "SELECT COUNT(*) FROM Proyectos")
        Dim rejected As Integer
        Try
            ' With included = 0 every flag is cleared. With included = 1 only row 0 stays
            ' included, since i < included is True for i = 0 alone.
            For included As Integer = 0 To 1
                For i As Integer = 0 To attenuation.Rows.Count - 1
                    attenuation.Rows(i)(7) = i < included
                Next
                Dim invalid As Boolean = False
                Try
                    fit.RequireProjectSaveReady()
                Catch ex As InvalidOperationException
                    invalid = True
                End Try
                ' Either outcome is a failure: the guard accepting the fit, or the Proyectos count
                ' changing.
                If Not invalid OrElse Count(LegacyEnvironment.DatabasePath, "SELECT COUNT(*) FROM Proyectos") <> databaseBefore Then
                    Throw New InvalidOperationException("An invalid fit passed the project-save guard or changed the database.")
                End If
                rejected += 1
            Next
        Finally
            ' Restores every original flag even when a check threw, so the caller's fit is valid
            ' again for the final guard call.
            For i As Integer = 0 To original.Length - 1
                attenuation.Rows(i)(7) = original(i)
            Next
        End Try
        ' The restored valid fit must then pass again.
        fit.RequireProjectSaveReady()
        ' checks is 2 when both invalid cases were rejected; any failure would already have
        ' thrown.
        Return New With {.name = "Project-save boundary rejects zero or one included point",
                .passed = True, .checks = rejected, .databaseUnchanged = True,
                .scope = "The same guard called before BeginSave; original inclusion flags restored, no Save command or scientific recalculation."}
    End Function

    ''' <summary>
    ''' Builds one observation row of nine values from its index. Point 22 gives 0.88, 978, 1.0 and
    ''' about -2.2, then the fixed values and the label "Experiment 23".
    ''' </summary>
    Private Function DataValues(point As Integer) As Object()
        Return {point * 0.04, 1000 - point, 1.0, -point * 0.1, 0, 0, 1.374087,
                "C:\fixture", "Experiment " & (point + 1).ToString(CultureInfo.InvariantCulture)}
    End Function

    ''' <summary>
    ''' Creates each form type and calls its private ReadBinaryFile by reflection, first on files of
    ''' 0, 1 and 4099 bytes, then on a path that does not exist.
    ''' </summary>
    Private Sub VerifyBinaryReaders(folder As String, checks As List(Of String))
        For Each type As Type In {GetType(ajusteGrafica), GetType(parámetrosDifusion)}
            Using form As Form = CType(Activator.CreateInstance(type), Form)
                Dim reader As MethodInfo = type.GetMethod("ReadBinaryFile", BindingFlags.Instance Or BindingFlags.NonPublic)
                For Each length As Integer In {0, 1, 4099}
                    ' Byte i is (i*17 + 255) Mod 256, giving 255, 16, 33 and so on. Neighbouring
                    ' bytes differ, so a shifted or truncated read fails SequenceEqual.
                    Dim expected As Byte() = CType(If(length = 0, Array.CreateInstance(GetType(Byte), 0),
                                                      Enumerable.Range(0, length).Select(Function(index) CByte((index * 17 + 255) Mod 256)).ToArray()),
                                                   Byte())
                    Dim binaryPath As String = Path.Combine(folder, type.Name & "-" & length.ToString(CultureInfo.InvariantCulture) & ".bin")
                    File.WriteAllBytes(binaryPath, expected)
                    Verify(DirectCast(reader.Invoke(form, New Object() {binaryPath}), Byte()).SequenceEqual(expected),
                           type.Name & " archives " & length.ToString(CultureInfo.InvariantCulture) & " bytes exactly", checks)
                Next
                ' A file that does not exist must make the reader return Nothing rather than
                ' throw.
                Verify(reader.Invoke(form, New Object() {Path.Combine(folder, "missing.bin")}) Is Nothing,
                       type.Name & " retains the missing-file contract", checks)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Throws with the check's message on failure, so the first failed check ends the whole run.
    ''' Passed messages are collected in order for the result file.
    ''' </summary>
    Private Sub Verify(condition As Boolean, message As String, checks As List(Of String))
        If Not condition Then Throw New InvalidOperationException(message)
        checks.Add(message)
    End Sub

    ''' <summary>
    ''' Runs a scalar query on its own short-lived connection and converts the first column of the
    ''' first row to Integer.
    ''' </summary>
    Private Function Count(database As String, sql As String) As Integer
        Using connection As SQLiteConnection = LegacySqlite.OpenConnection(database, True, True)
            Using command As New SQLiteCommand(sql, connection)
                Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs a statement, here trigger DDL, on its own connection outside any save scope, so it
    ''' takes effect immediately.
    ''' </summary>
    Private Sub Execute(database As String, sql As String)
        Using connection As SQLiteConnection = LegacySqlite.OpenConnection(database, False, True)
            Using command As New SQLiteCommand(sql, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' SHA-256 of the whole file as dash-separated hex. FileShare.ReadWrite lets the hash be
    ''' computed while another handle has the file open.
    ''' </summary>
    Private Function Digest(file As String) As String
        Using sha As SHA256 = SHA256.Create(), stream As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Return BitConverter.ToString(sha.ComputeHash(stream))
        End Using
    End Function
End Module
