' Reads and writes experiment projects and their child rows in a SQLite database, and limits every
' query to projects owned by the session's user and profile. Each read opens its own connection
' and transaction. Writes go through ProjectSaveScope, which holds one connection and transaction
' from construction until Dispose. BeginSave stores the scope in a per-thread field, so one thread
' can have only one save at a time. OwnerCondition and AddOwnerParameters must always be used
' together: the SQL fragment names parameters that only the second method binds.
Imports System.Data
Imports System.Data.SQLite
Imports System.Globalization

Public Module LegacyProjectStore
    ''' <summary>
    ''' Each thread has its own copy of this field, so a save begun on one thread is not visible on
    ''' another. BeginSave sets it and Dispose of the same scope clears it.
    ''' </summary>
    <ThreadStatic>
    Private currentSave As ProjectSaveScope

    ''' <summary>
    ''' Throws rather than returning Nothing, so code that needs a save fails when it runs outside a
    ''' BeginSave…Dispose span.
    ''' </summary>
    Friend ReadOnly Property ActiveSave As ProjectSaveScope
        Get
            If currentSave Is Nothing Then
                Throw New InvalidOperationException("El guardado necesita una transacción de proyecto activa.")
            End If
            Return currentSave
        End Get
    End Property

    ''' <summary>
    ''' The scope is created with session checking on, so every later write checks the live session
    ''' again. Callers must dispose the scope, for example with Using. Until they do, currentSave
    ''' stays set and any further BeginSave on this thread throws.
    ''' </summary>
    Public Function BeginSave(userId As Integer) As ProjectSaveScope
        If userId <> LegacyCloud.CurrentUserId Then
            Throw New InvalidOperationException("El proyecto no pertenece al usuario de la sesión actual.")
        End If
        If currentSave IsNot Nothing Then
            Throw New InvalidOperationException("Ya hay un guardado de proyecto en curso.")
        End If
        ' If the constructor throws, for example on an invalid owner or a failed open, the
        ' assignment never happens and currentSave stays Nothing.
        currentSave = New ProjectSaveScope(LegacyEnvironment.DatabasePath, LegacyCloud.CurrentProfileKey, userId, True)
        Return currentSave
    End Function

    Friend Function HasOwners(connection As SQLiteConnection, Optional transaction As SQLiteTransaction = Nothing) As Boolean
        ' The name match ignores case and the count must be exactly 1. A missing table gives 0,
        ' which means false.
        Using command As New SQLiteCommand("SELECT COUNT(*) FROM sqlite_master WHERE type='table' AND name='LegacyProjectOwners' COLLATE NOCASE", connection, transaction)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Builds the ownership filter on alias p. Without an owners table, only the "local:1" profile
    ''' sees its user's projects. With the table, a project of the user is visible when it is
    ''' registered to this profile, or when it has no owner row and the profile is "local:1".
    ''' Example: project 5 of user 3 with no owner row is visible to user 3 under "local:1" and
    ''' hidden under any other profile key.
    ''' </summary>
    Private Function OwnerCondition(connection As SQLiteConnection, Optional transaction As SQLiteTransaction = Nothing) As String
        If Not HasOwners(connection, transaction) Then
            ' The @legacyLocal=1 term means that, with no owners table, any profile other than
            ' "local:1" sees no rows.
            Return "p.id_usuario=@ownerUser AND @legacyLocal=1"
        End If
        Return "p.id_usuario=@ownerUser AND (EXISTS (SELECT 1 FROM LegacyProjectOwners o WHERE o.ProjectId=p.Id_proyecto AND o.ProfileKey=@ownerProfile) OR " &
            "(@legacyLocal=1 AND NOT EXISTS (SELECT 1 FROM LegacyProjectOwners o WHERE o.ProjectId=p.Id_proyecto)))"
    End Function

    ''' <summary>
    ''' Binds the parameters that OwnerCondition refers to. Call it on every command whose SQL
    ''' includes that fragment.
    ''' </summary>
    Private Sub AddOwnerParameters(command As SQLiteCommand,
                                   profileKey As String,
                                   userId As Integer)
        command.Parameters.AddWithValue("@ownerUser", userId)
        command.Parameters.AddWithValue("@ownerProfile", profileKey)
        ' The flag is 1 only for an exact, case-sensitive match with "local:1". A key such as
        ' "Local:1" gives 0.
        command.Parameters.AddWithValue("@legacyLocal", If(String.Equals(profileKey, "local:1", StringComparison.Ordinal), 1, 0))
    End Sub

    Private Sub CheckUser(userId As Integer)
        If userId <> LegacyCloud.CurrentUserId Then
            Throw New InvalidOperationException("El proyecto solicitado no pertenece a la sesión actual.")
        End If
    End Sub

    ''' <summary>
    ''' Rejects a user id that is not the session's, then reads with the session's database and
    ''' profile.
    ''' </summary>
    Public Function ReadProjects(columns As String, userId As Integer) As DataTable
        CheckUser(userId)
        Return ReadProjectsAt(LegacyEnvironment.DatabasePath, LegacyCloud.CurrentProfileKey, userId, columns)
    End Function

    ''' <summary>
    ''' The columns key is mapped to a fixed column list, so caller text never reaches the SQL. An
    ''' unknown key throws before any connection is opened. Rows are ordered by project id.
    ''' </summary>
    Friend Function ReadProjectsAt(databasePath As String,
                                   profileKey As String,
                                   userId As Integer,
                                   columns As String) As DataTable
        Dim selected As String
        Select Case columns
            Case "list"
                selected = "p.Id_proyecto,p.Nombredelexperimento"
            Case "detail"
                selected = "p.Id_proyecto,p.Nombredelexperimento,p.Nombredelaruta,p.Nombre,p.Fecha"
            Case "summary"
                selected = "p.Nombredelexperimento,p.Nombredelaruta,p.Nombre,p.Fecha"
            Case Else
                Throw New ArgumentException("La vista de proyectos no es válida.", NameOf(columns))
        End Select

        Using connection = LegacySqlite.OpenConnection(databasePath, True, True)
            ' The owners-table probe inside OwnerCondition and the SELECT run in the same
            ' transaction.
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Using command As New SQLiteCommand(
                    "SELECT " & selected & " FROM Proyectos p WHERE " & OwnerCondition(connection, transaction) & " ORDER BY p.Id_proyecto",
                    connection,
                    transaction)
                    AddOwnerParameters(command, profileKey, userId)
                    Return Fill(command)
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Uses the session's user id directly instead of calling CheckUser, so the owner filter gives
    ''' the same restriction.
    ''' </summary>
    Public Function ReadProjectTable(tableName As String, projectId As Integer) As DataTable
        Return ReadProjectTableAt(LegacyEnvironment.DatabasePath,
                                  LegacyCloud.CurrentProfileKey,
                                  LegacyCloud.CurrentUserId,
                                  tableName,
                                  projectId)
    End Function

    Friend Function ReadProjectTableAt(databasePath As String,
                                       profileKey As String,
                                       userId As Integer,
                                       tableName As String,
                                       projectId As Integer) As DataTable
        ' Only Proyectos, Puntos and the RelatedTables names pass. Only then is the name put into
        ' SQL, and it is quoted.
        If tableName <> "Proyectos" AndAlso tableName <> "Puntos" AndAlso Array.IndexOf(RelatedTables, tableName) < 0 Then
            Throw New ArgumentException("La tabla no es una parte de proyecto válida.")
        End If
        Using connection = LegacySqlite.OpenConnection(databasePath, True, True)
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Dim sql As String
                If tableName = "Proyectos" Then
                    sql = "SELECT p.* FROM Proyectos p WHERE p.Id_proyecto=@id AND " & OwnerCondition(connection, transaction)
                Else
                    ' Child tables are joined to Proyectos so the owner filter applies through the
                    ' parent project. Only Puntos gets a fixed order; the other tables come back
                    ' in whatever order SQLite returns.
                    sql = "SELECT t.* FROM " & LegacySqlite.QuoteIdentifier(tableName) & " t JOIN Proyectos p ON p.Id_proyecto=t.id_proyecto " &
                          "WHERE p.Id_proyecto=@id AND " & OwnerCondition(connection, transaction)
                    If tableName = "Puntos" Then
                        sql &= " ORDER BY t.Id_puntos"
                    End If
                End If
                Using command As New SQLiteCommand(sql, connection, transaction)
                    command.Parameters.AddWithValue("@id", projectId)
                    AddOwnerParameters(command, profileKey, userId)
                    Return Fill(command)
                End Using
            End Using
        End Using
    End Function

    Public Function ReadPointData(pointId As Integer) As DataTable
        Return ReadPointDataAt(LegacyEnvironment.DatabasePath,
                               LegacyCloud.CurrentProfileKey,
                               LegacyCloud.CurrentUserId,
                               pointId)
    End Function

    ''' <summary>
    ''' Joins Datos to Puntos to Proyectos, so a point id returns rows only when its project passes
    ''' the owner filter. An unknown or foreign point gives an empty table.
    ''' </summary>
    Friend Function ReadPointDataAt(databasePath As String,
                                    profileKey As String,
                                    userId As Integer,
                                    pointId As Integer) As DataTable
        Using connection = LegacySqlite.OpenConnection(databasePath, True, True)
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Using command As New SQLiteCommand(
                    "SELECT d.* FROM Datos d JOIN Puntos t ON t.Id_puntos=d.id_puntos JOIN Proyectos p ON p.Id_proyecto=t.id_proyecto " &
                    "WHERE t.Id_puntos=@id AND " & OwnerCondition(connection, transaction) & " ORDER BY d.Id_datos",
                    connection,
                    transaction)
                    command.Parameters.AddWithValue("@id", pointId)
                    AddOwnerParameters(command, profileKey, userId)
                    Return Fill(command)
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns a table with no columns and no rows when the snapshot table has never been created,
    ''' so callers must handle both. The owner is taken from the session.
    ''' </summary>
    Friend Function ReadAnalysisSnapshot(projectId As Integer) As DataTable
        Using connection = LegacySqlite.OpenConnection(LegacyEnvironment.DatabasePath, True, True)
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                ' The snapshot table is created only by SaveAnalysisSnapshot, so querying it
                ' before that would fail.
                Using probe As New SQLiteCommand("SELECT COUNT(*) FROM sqlite_master WHERE type='table' AND name='LegacyAnalysisSnapshots'", connection, transaction)
                    If Convert.ToInt32(probe.ExecuteScalar(), CultureInfo.InvariantCulture) = 0 Then
                        Return New DataTable()
                    End If
                End Using
                Using command As New SQLiteCommand(
                    "SELECT s.FormatVersion,s.Payload,s.Sha256 FROM LegacyAnalysisSnapshots s JOIN Proyectos p ON p.Id_proyecto=s.ProjectId " &
                    "WHERE p.Id_proyecto=@id AND " & OwnerCondition(connection, transaction),
                    connection,
                    transaction)
                    command.Parameters.AddWithValue("@id", projectId)
                    AddOwnerParameters(command, LegacyCloud.CurrentProfileKey, LegacyCloud.CurrentUserId)
                    Return Fill(command)
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs the command through a data adapter and returns the filled table. The column schema
    ''' comes from the query.
    ''' </summary>
    Private Function Fill(command As SQLiteCommand) As DataTable
        Dim table As New DataTable()
        Using adapter As New SQLiteDataAdapter(command)
            adapter.Fill(table)
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Applies the deleted and modified rows of an edited project list in one save scope. New rows
    ''' are rejected. Any exception leaves the Using block, and Dispose rolls back every row already
    ''' applied. The table's pending changes also stay, because AcceptChanges runs only after a
    ''' successful commit.
    ''' </summary>
    Public Sub SaveProjectEdits(table As DataTable)
        If table Is Nothing Then Throw New ArgumentNullException(NameOf(table))
        Using scope = BeginSave(LegacyCloud.CurrentUserId)
            For Each row As DataRow In table.Rows
                If row.RowState = DataRowState.Added Then Throw New InvalidOperationException("Guarda un experimento desde la pantalla de ajuste o difusión.")
                If row.RowState = DataRowState.Deleted Then
                    ' A deleted DataRow exposes only its Original version, so the id and details
                    ' are read from that version.
                    scope.DeleteProject(Convert.ToInt32(row("Id_proyecto", DataRowVersion.Original), CultureInfo.InvariantCulture), OriginalDetails(row))
                ElseIf row.RowState = DataRowState.Modified Then
                    Dim originalId = Convert.ToInt32(row("Id_proyecto", DataRowVersion.Original), CultureInfo.InvariantCulture)
                    ' Only the id is compared here. Changes to the other fields are checked by
                    ' UpdateProject against the stored row.
                    If originalId <> Convert.ToInt32(row("Id_proyecto"), CultureInfo.InvariantCulture) Then
                        Throw New InvalidOperationException("No se puede cambiar el identificador de un proyecto.")
                    End If
                    ' The original values are passed so the stored row is compared with what the
                    ' user loaded before it is overwritten.
                    scope.UpdateProject(originalId, row("Nombredelexperimento"), row("Nombredelaruta"), row("Nombre"), row("Fecha"), OriginalDetails(row))
                End If
            Next
            scope.Commit()
        End Using
        ' Runs after the scope is committed and disposed, so the rows are marked clean only when
        ' the database write has been kept.
        table.AcceptChanges()
    End Sub

    ''' <summary>
    ''' The order must match the SELECT in RequireUnchangedProject: experiment name, folder, name,
    ''' date. Index 3 is compared as a date.
    ''' </summary>
    Private Function OriginalDetails(row As DataRow) As Object()
        Return New Object() {row("Nombredelexperimento", DataRowVersion.Original),
                             row("Nombredelaruta", DataRowVersion.Original),
                             row("Nombre", DataRowVersion.Original),
                             row("Fecha", DataRowVersion.Original)}
    End Function

    ''' <summary>
    ''' Whitelist of diffusion result tables. It is used by reads, inserts, clears and deletes, and
    ''' its names are the only caller-chosen table names allowed into SQL.
    ''' </summary>
    Private ReadOnly RelatedTables As String() = {
        "Difusion_parametros", "Difusion_rectas", "Difusion_difusion", "Difusion_tamaño_einstein"}

    ''' <summary>
    ''' Owns one writable connection and transaction for its whole lifetime. Every write first
    ''' checks that the scope is still open and the session unchanged. Most writes also check that
    ''' the target project is owned. After Commit, or once disposed, every method that calls
    ''' CheckSession throws. Dispose rolls back anything not committed.
    ''' </summary>
    Public NotInheritable Class ProjectSaveScope
        Implements IDisposable

        Private ReadOnly connection As SQLiteConnection
        Private ReadOnly transaction As SQLiteTransaction
        Private ReadOnly profileKey As String
        Private ReadOnly userId As Integer
        ''' <summary>
        ''' When true, CheckSession compares the live session's user and profile with the owner
        ''' captured at construction.
        ''' </summary>
        Private ReadOnly enforceSession As Boolean
        ''' <summary>
        ''' Both flags only move from False to True. Once either is set, the scope rejects further
        ''' work.
        ''' </summary>
        Private committed, disposed As Boolean

        Friend Sub New(databasePath As String,
                       ownerProfile As String,
                       ownerUser As Integer,
                       checkSession As Boolean)
            ' Validated before the connection is opened, so a bad owner leaves nothing to dispose.
            If String.IsNullOrWhiteSpace(ownerProfile) OrElse ownerUser <= 0 Then
                Throw New ArgumentException("El propietario del proyecto no es válido.")
            End If

            profileKey = ownerProfile
            userId = ownerUser
            enforceSession = checkSession
            connection = LegacySqlite.OpenConnection(databasePath, False, True)
            Try
                transaction = connection.BeginTransaction()
                ' The owners table is created inside the transaction. SQLite DDL is transactional,
                ' so a rolled-back save also undoes the creation.
                Using ownerTable As New SQLiteCommand("CREATE TABLE IF NOT EXISTS LegacyProjectOwners " &
                    "(ProjectId INTEGER PRIMARY KEY REFERENCES Proyectos(Id_proyecto) ON DELETE CASCADE, ProfileKey TEXT NOT NULL)",
                    connection,
                    transaction)
                    ownerTable.ExecuteNonQuery()
                End Using
            Catch
                connection.Dispose()
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Inserts the project with this scope's user, then registers it to this scope's profile.
        ''' The new project is therefore found by OwnerCondition's profile branch, not by the
        ''' "local:1" fallback. Returns the new id.
        ''' </summary>
        Public Function InsertProject(experimentName As String,
                                      folder As String,
                                      name As String,
                                      dateValue As Date,
                                      spectrum As Byte(),
                                      procs As Byte()) As Integer
            CheckSession()
            If String.IsNullOrWhiteSpace(experimentName) Then
                Throw New ArgumentException("Introduce un nombre para el proyecto.")
            End If
            Dim id = Insert("Proyectos", New String() {"id_usuario", "Nombredelexperimento", "Nombredelaruta", "Nombre", "Fecha", "1r", "Procs"},
                New Object() {userId, experimentName, folder, name, dateValue, spectrum, procs})
            ' Runs on the same connection and transaction, so the owner row commits or rolls back
            ' together with the project row.
            Using command As New SQLiteCommand("INSERT INTO LegacyProjectOwners(ProjectId,ProfileKey) VALUES(@id,@profile)", connection, transaction)
                command.Parameters.AddWithValue("@id", id)
                command.Parameters.AddWithValue("@profile", profileKey)
                command.ExecuteNonQuery()
            End Using
            Return id
        End Function

        ''' <summary>
        ''' The nine values are converted to text, then prefixed with the project id. That gives ten
        ''' values for the ten columns. Returns the new point id.
        ''' </summary>
        Public Function InsertPoint(projectId As Integer, values As Object()) As Integer
            RequireOwnedProject(projectId)
            If values Is Nothing OrElse values.Length <> 9 Then
                Throw New ArgumentException("Una señal debe contener sus nueve valores originales.")
            End If
            Return Insert("Puntos", New String() {"id_proyecto", "Nombrerecta", "m", "n", "r", "Sx", "Sy", "Sxx", "Syy", "Sxy"},
                Prepend(projectId, AsText(values)))
        End Function

        ''' <summary>
        ''' After checking ownership of the project, also checks that the point belongs to that
        ''' project. Data therefore cannot be attached to another project's point even when both
        ''' projects are owned.
        ''' </summary>
        Public Sub InsertData(projectId As Integer, pointId As Integer, values As Object())
            RequireOwnedProject(projectId)
            If values Is Nothing OrElse values.Length <> 9 Then
                Throw New ArgumentException("Un punto de atenuación debe contener sus nueve valores originales.")
            End If
            Using verify As New SQLiteCommand("SELECT COUNT(*) FROM Puntos WHERE Id_puntos=@point AND id_proyecto=@project", connection, transaction)
                verify.Parameters.AddWithValue("@point", pointId)
                verify.Parameters.AddWithValue("@project", projectId)
                If Convert.ToInt32(verify.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then
                    Throw New InvalidOperationException("El punto no pertenece al proyecto que se guarda.")
                End If
            End Using
            Insert("Datos", New String() {"id_puntos", "G2", "I", "IIo", "lnIIo", "Color", "Leyenda", "X", "Dirctorio", "Experimento"},
                Prepend(pointId, AsText(values)))
        End Sub

        ''' <summary>
        ''' The column list must start with id_proyecto, and values(0) is read as the project id for
        ''' the ownership check. Insert then requires the columns and values to have the same count.
        ''' </summary>
        Public Sub InsertDiffusion(tableName As String, columns As String(), values As Object())
            If Array.IndexOf(RelatedTables, tableName) < 0 OrElse columns Is Nothing OrElse columns.Length = 0 OrElse
                columns(0) <> "id_proyecto" Then
                Throw New ArgumentException("La tabla de difusión no es válida.")
            End If
            RequireOwnedProject(Convert.ToInt32(values(0), CultureInfo.InvariantCulture))
            Insert(tableName, columns, values)
        End Sub

        ''' <summary>
        ''' Removes this project's rows from every diffusion result table. Puntos and Datos are left
        ''' unchanged.
        ''' </summary>
        Public Sub ClearDiffusionResults(projectId As Integer)
            RequireOwnedProject(projectId)
            For Each tableName In RelatedTables
                Using command As New SQLiteCommand("DELETE FROM " & LegacySqlite.QuoteIdentifier(tableName) & " WHERE id_proyecto=@id", connection, transaction)
                    command.Parameters.AddWithValue("@id", projectId)
                    command.ExecuteNonQuery()
                End Using
            Next
        End Sub

        ''' <summary>
        ''' Uses the same filter as the reads, so writes are allowed on the projects this profile
        ''' can read. A missing or foreign project gives a count of 0 and throws.
        ''' </summary>
        Public Sub RequireOwnedProject(projectId As Integer)
            CheckSession()
            Using command As New SQLiteCommand("SELECT COUNT(*) FROM Proyectos p WHERE p.Id_proyecto=@id AND " &
                OwnerCondition(connection, transaction),
                connection,
                transaction)
                command.Parameters.AddWithValue("@id", projectId)
                AddOwnerParameters(command, profileKey, userId)
                If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then
                    Throw New InvalidOperationException("El proyecto no pertenece al perfil actual o ya no está disponible.")
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Checks ownership, then the optimistic comparison, then the name. Convert.ToString turns
        ''' Nothing or DBNull into an empty string, so those names are rejected too. Anything other
        ''' than one affected row is reported as a concurrency error.
        ''' </summary>
        Public Sub UpdateProject(projectId As Integer,
                                 experimentName As Object,
                                 folder As Object,
                                 name As Object,
                                 dateValue As Object,
                                 Optional originalValues As Object() = Nothing)
            RequireOwnedProject(projectId)
            RequireUnchangedProject(projectId, originalValues)
            If String.IsNullOrWhiteSpace(Convert.ToString(experimentName, CultureInfo.CurrentCulture)) Then
                Throw New ArgumentException("El nombre del proyecto no puede estar vacío.")
            End If
            Using command As New SQLiteCommand("UPDATE Proyectos SET Nombredelexperimento=@experiment,Nombredelaruta=@folder,Nombre=@name,Fecha=@date WHERE Id_proyecto=@id", connection, transaction)
                command.Parameters.AddWithValue("@experiment", experimentName)
                command.Parameters.AddWithValue("@folder", folder)
                command.Parameters.AddWithValue("@name", name)
                command.Parameters.AddWithValue("@date", dateValue)
                command.Parameters.AddWithValue("@id", projectId)
                If command.ExecuteNonQuery() <> 1 Then
                    Throw New DBConcurrencyException("El proyecto ha cambiado durante la edición.")
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Deletes children before the project row: Datos through Puntos, then Puntos, the
        ''' diffusion tables, any snapshot, the owner row, and last the project. The order does not
        ''' rely on cascades or on foreign-key enforcement.
        ''' </summary>
        Public Sub DeleteProject(projectId As Integer, Optional originalValues As Object() = Nothing)
            RequireOwnedProject(projectId)
            RequireUnchangedProject(projectId, originalValues)
            ' Datos goes first because its rows are found through Puntos. Once Puntos is gone,
            ' that subquery matches nothing.
            Using command As New SQLiteCommand("DELETE FROM Datos WHERE id_puntos IN (SELECT Id_puntos FROM Puntos WHERE id_proyecto=@id); " &
                                               "DELETE FROM Puntos WHERE id_proyecto=@id;", connection, transaction)
                command.Parameters.AddWithValue("@id", projectId)
                command.ExecuteNonQuery()
            End Using
            For Each tableName In RelatedTables
                Using command As New SQLiteCommand("DELETE FROM " & LegacySqlite.QuoteIdentifier(tableName) & " WHERE id_proyecto=@id", connection, transaction)
                    command.Parameters.AddWithValue("@id", projectId)
                    command.ExecuteNonQuery()
                End Using
            Next
            ' The snapshot table may not exist yet, and deleting from a missing table would fail.
            Using snapshotProbe As New SQLiteCommand("SELECT COUNT(*) FROM sqlite_master WHERE type='table' AND name='LegacyAnalysisSnapshots'",
                                                     connection,
                                                     transaction)
                If Convert.ToInt32(snapshotProbe.ExecuteScalar(), CultureInfo.InvariantCulture) <> 0 Then
                    Using snapshot As New SQLiteCommand("DELETE FROM LegacyAnalysisSnapshots WHERE ProjectId=@id", connection, transaction)
                        snapshot.Parameters.AddWithValue("@id", projectId)
                        snapshot.ExecuteNonQuery()
                    End Using
                End If
            End Using
            Using command As New SQLiteCommand("DELETE FROM LegacyProjectOwners WHERE ProjectId=@id; DELETE FROM Proyectos WHERE Id_proyecto=@id", connection, transaction)
                command.Parameters.AddWithValue("@id", projectId)
                command.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Optimistic concurrency check. Nothing skips it. Otherwise the four stored fields are
        ''' compared with the originals, and any difference throws, which leads Dispose to roll the
        ''' scope back. Nothing counts as DBNull: two nulls match, one null does not. Text is
        ''' compared ordinally, so "Exp1" and "exp1" differ. The date is compared after
        ''' Convert.ToDateTime, so stored text and a Date value for the same instant match.
        ''' </summary>
        Private Sub RequireUnchangedProject(projectId As Integer, originalValues As Object())
            If originalValues Is Nothing Then Return
            If originalValues.Length <> 4 Then
                Throw New ArgumentException("La versión original del proyecto no es válida.")
            End If
            Using command As New SQLiteCommand("SELECT Nombredelexperimento,Nombredelaruta,Nombre,Fecha FROM Proyectos WHERE Id_proyecto=@id",
                                               connection,
                                               transaction)
                command.Parameters.AddWithValue("@id", projectId)
                Using reader = command.ExecuteReader()
                    ' The project row has gone since the list was loaded.
                    If Not reader.Read() Then
                        Throw New DBConcurrencyException("El proyecto ya no está disponible. Actualiza la lista antes de guardar.")
                    End If
                    For index = 0 To originalValues.Length - 1
                        Dim current As Object = reader.GetValue(index)
                        Dim original As Object = If(originalValues(index), DBNull.Value)
                        Dim unchanged As Boolean
                        If Convert.IsDBNull(current) OrElse Convert.IsDBNull(original) Then
                            unchanged = Convert.IsDBNull(current) AndAlso Convert.IsDBNull(original)
                        ElseIf index = 3 Then
                            unchanged = Date.Equals(
                                Convert.ToDateTime(current, CultureInfo.InvariantCulture),
                                Convert.ToDateTime(original, CultureInfo.InvariantCulture))
                        Else
                            unchanged = String.Equals(
                                Convert.ToString(current, CultureInfo.InvariantCulture),
                                Convert.ToString(original, CultureInfo.InvariantCulture),
                                StringComparison.Ordinal)
                        End If
                        If Not unchanged Then
                            Throw New DBConcurrencyException(
                                "Otro gestor ha cambiado el proyecto. Actualiza la lista antes de guardar o eliminar; tus cambios no se han confirmado.")
                        End If
                    Next
                End Using
            End Using
        End Sub

        Private Function Insert(tableName As String, columns As String(), values As Object()) As Integer
            CheckSession()
            If columns.Length <> values.Length Then
                Throw New ArgumentException("Los campos y valores del registro no coinciden.")
            End If

            Dim names As New List(Of String)()
            Dim parameters As New List(Of String)()
            For index = 0 To columns.Length - 1
                names.Add(LegacySqlite.QuoteIdentifier(columns(index)))
                parameters.Add("@p" & index.ToString(CultureInfo.InvariantCulture))
            Next

            Using command As New SQLiteCommand("INSERT INTO " & LegacySqlite.QuoteIdentifier(tableName) &
                                               " (" & String.Join(",", names.ToArray()) & ") VALUES (" &
                                               String.Join(",", parameters.ToArray()) & ")", connection, transaction)
                For index = 0 To values.Length - 1
                    command.Parameters.AddWithValue(parameters(index), If(values(index), DBNull.Value))
                Next
                command.ExecuteNonQuery()
            End Using

            ' last_insert_rowid is per connection, so it returns the row just inserted by this
            ' scope.
            Using command As New SQLiteCommand("SELECT last_insert_rowid()", connection, transaction)
                Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
        End Function

        ''' <summary>
        ''' A VB array declaration takes an upper bound, so result has values.Length + 1 slots. Nine
        ''' values give ten, with value at index 0.
        ''' </summary>
        Private Shared Function Prepend(value As Object, values As Object()) As Object()
            Dim result(values.Length) As Object
            result(0) = value
            Array.Copy(values, 0, result, 1, values.Length)
            Return result
        End Function

        ''' <summary>
        ''' Nothing and DBNull become DBNull. Every other value becomes text using the current
        ''' culture, so 1.5 is stored as "1,5" under a Spanish culture. The upper bound Length - 1
        ''' keeps the same length.
        ''' </summary>
        Private Shared Function AsText(values As Object()) As Object()
            Dim result(values.Length - 1) As Object
            For index = 0 To values.Length - 1
                result(index) = If(values(index) Is Nothing OrElse Convert.IsDBNull(values(index)),
                    DirectCast(DBNull.Value, Object),
                    Convert.ToString(values(index), CultureInfo.CurrentCulture))
            Next
            Return result
        End Function

        ''' <summary>
        ''' Rejects a finished scope first. Then, when enforced, rejects a switch of account or
        ''' profile that happened after the scope was created. The caller's Dispose then rolls back.
        ''' </summary>
        Private Sub CheckSession()
            If disposed OrElse committed Then
                Throw New InvalidOperationException("La transacción de guardado ya ha finalizado.")
            End If
            If enforceSession AndAlso
                (LegacyCloud.CurrentUserId <> userId OrElse
                 Not String.Equals(LegacyCloud.CurrentProfileKey, profileKey, StringComparison.Ordinal)) Then
                Throw New InvalidOperationException("La cuenta ha cambiado durante el guardado. Los cambios no se han confirmado.")
            End If
        End Sub

        ''' <summary>
        ''' Checks ownership and validates the payload before any write. The table is created on
        ''' first use. ProjectId is the primary key, so INSERT OR REPLACE keeps one snapshot per
        ''' project and replaces the previous one. The version is always stored as 1, together with
        ''' the payload's hash.
        ''' </summary>
        Public Sub SaveAnalysisSnapshot(projectId As Integer, payload As String)
            RequireOwnedProject(projectId)
            ' No permite guardar un payload malformado o de una versión desconocida.
            SavedAnalysisSnapshot.Parse(payload)
            Using command As New SQLiteCommand(
                "CREATE TABLE IF NOT EXISTS LegacyAnalysisSnapshots " &
                "(ProjectId INTEGER PRIMARY KEY REFERENCES Proyectos(Id_proyecto) ON DELETE CASCADE," &
                "FormatVersion INTEGER NOT NULL,Payload TEXT NOT NULL,Sha256 TEXT NOT NULL)",
                connection,
                transaction)
                command.ExecuteNonQuery()
            End Using
            Using command As New SQLiteCommand(
                "INSERT OR REPLACE INTO LegacyAnalysisSnapshots (ProjectId,FormatVersion,Payload,Sha256) VALUES (@id,@version,@payload,@hash)",
                connection,
                transaction)
                command.Parameters.AddWithValue("@id", projectId)
                command.Parameters.AddWithValue("@version", 1)
                command.Parameters.AddWithValue("@payload", payload)
                command.Parameters.AddWithValue("@hash", AnalysisSnapshotStore.Hash(payload))
                command.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Checks the session again, so an account switch after the last write still blocks the
        ''' commit. The committed flag is set only after Commit returns; if Commit throws, Dispose
        ''' still tries a rollback.
        ''' </summary>
        Public Sub Commit()
            CheckSession()
            transaction.Commit()
            committed = True
        End Sub

        ''' <summary>
        ''' Safe to call twice. The Finally block closes the transaction and the connection, and
        ''' clears the thread's slot, even if Rollback throws.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If disposed Then Return
            disposed = True
            Try
                If Not committed Then transaction.Rollback()
            Finally
                transaction.Dispose()
                connection.Dispose()
                ' Clears the slot only when it holds this scope, and only on the thread running
                ' Dispose, because the field is per thread.
                If ReferenceEquals(currentSave, Me) Then currentSave = Nothing
            End Try
        End Sub
    End Class
End Module
