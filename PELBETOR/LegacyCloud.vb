Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports MySqlConnector

Public Module LegacyCloud

    ''' <summary>
    ''' Name of the connectionStrings entry that ImportConfiguration looks for in the selected
    ''' App.config; any other entry is ignored.
    ''' </summary>
    Public Const DefaultConfigurationKey As String = "bbddServerMySQLLocalHost2"
    Public Const DefaultConfigHost As String = "cloud-db.example"
    ''' <summary>
    ''' Raised by NotifySessionChanged after every successful Login and every Logout, with a Nothing
    ''' sender and empty args, unless suppressSessionEvents is set.
    ''' </summary>
    Public Event SessionChanged As EventHandler
    ''' <summary>
    ''' Guards account and sessionRevision together, so a reader never sees one updated without the
    ''' other; SyncLock is re-entrant, so helpers that take it again on the same thread do not
    ''' deadlock.
    ''' </summary>
    Private ReadOnly SessionLock As New Object()
    ''' <summary>
    ''' Extra DPAPI entropy used by both Protect and Unprotect; the same bytes must be supplied on
    ''' both sides, so changing them makes an existing service-credentials.bin undecryptable.
    ''' </summary>
    Private ReadOnly Entropy As Byte() = Encoding.UTF8.GetBytes("PelbeTor.Legacy.Cloud.Configuration.v1")
    ''' <summary>
    ''' Nothing means local mode: the Current* properties then return fixed local defaults, and
    ''' anything that calls RequireSession throws.
    ''' </summary>
    Private account As CloudAccount
    ''' <summary>
    ''' Bumped on each successful Login and each Logout. CaptureSession and RequireSameSession
    ''' compare it to detect a session switch during a repository call, even when the same user
    ''' signs back in.
    ''' </summary>
    Private sessionRevision As Long
    ''' <summary>
    ''' Read without the lock; only RunIsolatedChecks sets it, and it restores the previous value in
    ''' its Finally block.
    ''' </summary>
    Private suppressSessionEvents As Boolean

    ''' <summary>
    ''' When not Nothing, Repository() returns this instance instead of a new MySqlCloudRepository,
    ''' which is how RunIsolatedChecks keeps all work in memory.
    ''' </summary>
    Private repositoryForChecks As ICloudRepository

    Public ReadOnly Property IsAuthenticated As Boolean
        Get
            SyncLock SessionLock
                Return account IsNot Nothing
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property CurrentUserId As Integer
        Get
            SyncLock SessionLock
                ' Returns 1 when nobody is signed in, so a caller cannot use this value as proof
                ' of a session; ownership checks go through RequireCurrentUser instead.
                Return If(account Is Nothing, 1, account.UserId)
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property CurrentOrganizationId As Integer
        Get
            SyncLock SessionLock
                Return If(account Is Nothing, 1, account.OrganizationId)
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property CurrentUserName As String
        Get
            SyncLock SessionLock
                Return If(account Is Nothing, "local", account.UserName)
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property CurrentSessionKey As String
        Get
            SyncLock SessionLock
                ' Example: user 7 on a server whose namespace hash is H yields "cloud:H:7". Signed
                ' out, the key is always "local:1".
                Return If(account Is Nothing, "local:1", "cloud:" & account.ServiceNamespace & ":" & account.UserId.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property CurrentProfileKey As String
        Get
            ' Alias of CurrentSessionKey; both names yield the same string.
            Return CurrentSessionKey
        End Get
    End Property

    Public ReadOnly Property ServiceNamespace As String
        Get
            SyncLock SessionLock
                Return If(account Is Nothing, "local", account.ServiceNamespace)
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property ConfigurationAvailable As Boolean
        Get
            ' Only checks that the encrypted file exists. Whether it decrypts for this Windows
            ' user is discovered later, in OpenConfiguredConnection.
            Return File.Exists(ConfigurationFile())
        End Get
    End Property

    Public ReadOnly Property CurrentUserTable As DataTable
        Get
            SyncLock SessionLock
                RequireSession()
                ' RequireSession throws when signed out. Copy hands back a separate table, so
                ' callers cannot edit the row stored in the account.
                Return account.User.Copy()
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property CurrentOrganizationTable As DataTable
        Get
            SyncLock SessionLock
                RequireSession()
                Return account.Organization.Copy()
            End SyncLock
        End Get
    End Property

    ''' <summary>Authenticates against the derivative database using the original MySQL usuarios table.</summary>
    Public Function Login(ByVal userName As String, ByVal password As String) As Boolean
        ' A blank name or password returns False without contacting the repository and leaves any
        ' current session untouched.
        If String.IsNullOrWhiteSpace(userName) OrElse String.IsNullOrWhiteSpace(password) Then Return False
        Dim loaded As CloudAccount
        Try
            ' Only the user name is trimmed; the password is passed exactly as typed, so leading
            ' and trailing spaces are part of the credential, as RunIsolatedChecks verifies.
            loaded = Repository().Authenticate(userName.Trim(), password)
        Catch ex As CloudOperationException
            Throw
        Catch
            Throw New CloudOperationException("No se ha podido conectar de forma segura con la nube. Revisa la configuración y vuelve a intentarlo.")
        End Try
        ' A rejected login returns False before the lock is taken, so an existing signed-in
        ' account is neither replaced nor logged out.
        If loaded Is Nothing Then Return False
        ' The account and the revision change together under the lock, so
        ' nested session guards can detect any synchronous or later switch.
        SyncLock SessionLock
            account = loaded
            sessionRevision += 1
        End SyncLock
        ' Raised after the lock is released, so handlers run without holding SessionLock.
        NotifySessionChanged()
        Return True
    End Function

    ''' <summary>
    ''' Always bumps the revision, even when already signed out, so any revision captured earlier no
    ''' longer matches.
    ''' </summary>
    Public Sub Logout()
        SyncLock SessionLock
            account = Nothing
            sessionRevision += 1
        End SyncLock
        NotifySessionChanged()
    End Sub

    Private Sub NotifySessionChanged()
        If suppressSessionEvents Then Return
        RaiseEvent SessionChanged(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Throws both when nobody is signed in and when userId differs from the session user; for
    ''' example, passing 8 while user 7 is signed in fails.
    ''' </summary>
    Public Sub RequireCurrentUser(ByVal userId As Integer)
        SyncLock SessionLock
            RequireSession()
            If userId <> account.UserId Then Throw New CloudOperationException("La carpeta solicitada no pertenece al usuario de la sesión actual.")
        End SyncLock
    End Sub

    Private Sub RequireSession()
        If account Is Nothing Then Throw New CloudOperationException("Inicia sesión en la nube para acceder a tus carpetas personales.")
    End Sub

    ''' <summary>
    ''' Checks ownership and reads the revision inside one lock, so the returned number belongs to
    ''' the same session that passed the check.
    ''' </summary>
    Private Function CaptureSession(ByVal userId As Integer) As Long
        SyncLock SessionLock
            RequireCurrentUser(userId)
            Return sessionRevision
        End SyncLock
    End Function

    ''' <summary>
    ''' Called after the repository returns. If the revision was 3 when captured and a Logout and
    ''' Login have since raised it to 5, this throws even though the same user is signed in again.
    ''' </summary>
    Private Sub RequireSameSession(ByVal userId As Integer, ByVal revision As Long)
        SyncLock SessionLock
            RequireCurrentUser(userId)
            If revision <> sessionRevision Then Throw New CloudOperationException("La sesión ha cambiado durante la operación. Vuelve a cargar las carpetas de la cuenta actual.")
        End SyncLock
    End Sub

    ''' <summary>
    ''' The session is captured before the repository is called, and the result is discarded by
    ''' RequireSameSession if the account changed while it was loading.
    ''' </summary>
    Public Function LoadPaths(ByVal userId As Integer) As DataTable
        Dim revision = CaptureSession(userId)
        Try
            Dim result = Repository().LoadPaths(userId)
            RequireSameSession(userId, revision)
            Return result
        Catch ex As CloudOperationException
            Throw
        Catch
            Throw New CloudOperationException("No se han podido cargar las carpetas de este usuario. La sesión y los datos locales se han conservado.")
        End Try
    End Function

    Public Function InsertPath(ByVal userId As Integer, ByVal workingPath As String) As DataTable
        RequireCurrentUser(userId)
        If String.IsNullOrWhiteSpace(workingPath) Then Throw New ArgumentException("Selecciona una carpeta de trabajo.")
        ' Normalizes the path first, so the duplicate check below and ValidateOwnedPaths both
        ' compare absolute forms.
        Dim fullPath = Path.GetFullPath(workingPath)
        If Not Directory.Exists(fullPath) Then Throw New DirectoryNotFoundException("La carpeta seleccionada no existe en este equipo.")
        ' Reloads from the repository rather than trusting a caller's table, so the duplicate
        ' check sees the stored list.
        Dim table = LoadPaths(userId)
        For Each row As DataRow In table.Rows
            ' A case-insensitive match returns the loaded table without saving; for example,
            ' "c:\work" matches a stored "C:\Work".
            If String.Equals(Convert.ToString(row("camino"), Globalization.CultureInfo.InvariantCulture), fullPath, StringComparison.OrdinalIgnoreCase) Then Return table
        Next

        ' The row's id comes from the column's auto-increment as a local placeholder; the INSERT
        ' in MySqlCloudRepository.SavePaths leaves the id column out, so the server assigns the
        ' real one.
        Dim newRow = table.NewRow()
        newRow("id_usuario") = userId
        newRow("camino") = fullPath
        newRow("fecha") = Date.Now
        table.Rows.Add(newRow)
        SavePaths(table)
        Return table
    End Function

    Public Sub SavePaths(ByVal table As DataTable)
        If table Is Nothing Then Throw New ArgumentNullException(NameOf(table))
        ' When signed out this yields 1, but CaptureSession then throws through RequireSession, so
        ' nothing reaches the repository.
        Dim userId = CurrentUserId
        Dim revision = CaptureSession(userId)
        ' Runs outside the Try, so its ArgumentException for an empty or repeated path reaches the
        ' caller unwrapped, and no repository write happens.
        ValidateOwnedPaths(table, userId)
        Try
            Dim result = Repository().SavePaths(userId, table)
            RequireSameSession(userId, revision)
            ' The table is refilled in place rather than replaced, so callers holding this same
            ' DataTable reference see the reloaded rows and their server ids.
            table.Clear()
            For Each row As DataRow In result.Rows
                table.ImportRow(row)
            Next
            ' The committed repository result is authoritative. All local
            ' deletions/additions have been both persisted and reloaded, so a
            ' subsequent failed reload cannot leave a duplicated pending delta.
            table.AcceptChanges()
        Catch ex As CloudOperationException
            Throw
        Catch
            Throw New CloudOperationException("No se ha podido confirmar el guardado de las carpetas. Actualiza la lista desde la nube antes de volver a guardar.")
        End Try
    End Sub

    Private Sub ValidateOwnedPaths(ByVal table As DataTable, ByVal userId As Integer)
        ' All four local column names must exist; CreatePathsTable provides them, and so does any
        ' table returned by LoadPaths.
        Dim required = New String() {"id_pathtrabajo", "id_usuario", "camino", "fecha"}
        For Each column In required
            If Not table.Columns.Contains(column) Then Throw New CloudOperationException("La lista de carpetas no tiene el formato esperado.")
        Next
        Dim paths As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In table.Rows
            ' A deleted row's Current version cannot be read, so ownership of deleted rows is
            ' checked on their Original values; deleting another user's row is rejected as well.
            Dim version = If(row.RowState = DataRowState.Deleted, DataRowVersion.Original, DataRowVersion.Current)
            ' A DBNull id_usuario makes Convert.ToInt32 throw an InvalidCastException rather than
            ' the ownership message; rows created with NewRow on a loaded table get the owner id
            ' as their default.
            If Convert.ToInt32(row("id_usuario", version), Globalization.CultureInfo.InvariantCulture) <> userId Then Throw New CloudOperationException("No se pueden guardar carpetas de otro usuario.")
            If row.RowState = DataRowState.Deleted Then Continue For
            Dim raw = Convert.ToString(row("camino"), Globalization.CultureInfo.InvariantCulture)
            If String.IsNullOrWhiteSpace(raw) Then Throw New ArgumentException("Una carpeta de trabajo no puede estar vacía.")
            Dim fullPath = Path.GetFullPath(raw)
            ' Duplicates are found after normalization and ignore case, among rows that are not
            ' deleted; "C:\A" and "c:\a\." count as the same folder.
            If Not paths.Add(fullPath) Then Throw New ArgumentException("La lista contiene una carpeta repetida.")
            ' Writing back only when the text differs keeps unchanged rows Unchanged.
            ' "C:\Work\..\Data" becomes "C:\Data" and turns the row Modified, so SavePaths will
            ' UPDATE it.
            If Not String.Equals(raw, fullPath, StringComparison.Ordinal) Then row("camino") = fullPath
        Next
    End Sub

    Public Sub ImportConfiguration(ByVal appConfigPath As String)
        If String.IsNullOrWhiteSpace(appConfigPath) Then
            Throw New ArgumentException("Selecciona el archivo de configuración original.")
        End If

        Try
            ' No resolver on the document, and DTDs prohibited on the reader, so loading the file
            ' cannot fetch external entities or expand DTD content.
            Dim document As New System.Xml.XmlDocument() With {
                .XmlResolver = Nothing
            }
            Dim settings As New System.Xml.XmlReaderSettings With {
                .DtdProcessing = System.Xml.DtdProcessing.Prohibit,
                .XmlResolver = Nothing
            }
            Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(Path.GetFullPath(appConfigPath), settings)
                document.Load(reader)
            End Using
            Dim node As System.Xml.XmlNode = Nothing
            ' The loop does not stop at the first match, so when several entries share the name,
            ' the last one is used.
            For Each candidate As System.Xml.XmlNode In document.SelectNodes("/configuration/connectionStrings/add")
                If candidate.Attributes("name") IsNot Nothing AndAlso candidate.Attributes("name").Value = DefaultConfigurationKey Then
                    node = candidate
                End If
            Next
            If node Is Nothing OrElse node.Attributes("connectionString") Is Nothing Then
                Throw New CloudOperationException("El archivo no contiene la conexión de nube del proyecto original.")
            End If

            ' The string is validated and rewritten by SecureBuilder before encryption, so the
            ' stored value already carries the forced TLS, timeout and pooling settings.
            SaveProtectedConfiguration(SecureBuilder(node.Attributes("connectionString").Value).ConnectionString)
            ' An existing session was authenticated against the previous server, so it is ended
            ' and the next Login goes to the newly imported one.
            If IsAuthenticated Then Logout()
        Catch ex As CloudOperationException
            Throw
        Catch
            Throw New CloudOperationException("No se ha podido importar la configuración. Selecciona el App.config original; su contenido y las contraseñas no se mostrarán.")
        End Try
    End Sub

    Private Function ConfigurationFile() As String
        ' Lives under LegacyEnvironment.DataDirectory, which RunIsolatedChecks relies on to keep
        ' its profile separate.
        Return Path.Combine(LegacyEnvironment.DataDirectory, "cloud", "service-credentials.bin")
    End Function

    Private Sub SaveProtectedConfiguration(ByVal value As String)
        Dim plaintext = Encoding.UTF8.GetBytes(value)
        Try
            ' CurrentUser scope: only the same Windows account can Unprotect the file, and only
            ' when it supplies the same Entropy bytes.
            Dim ciphertext = ProtectedData.Protect(plaintext, Entropy, DataProtectionScope.CurrentUser)
            Dim finalPath = ConfigurationFile()
            Directory.CreateDirectory(Path.GetDirectoryName(finalPath))
            ' A unique temporary name per call keeps two writers from sharing a temporary file.
            Dim temporaryPath = finalPath & "." & Guid.NewGuid().ToString("N") & ".tmp"
            Try
                File.WriteAllBytes(temporaryPath, ciphertext)
                If File.Exists(finalPath) Then
                    ' The new file is written completely before it replaces the old one, and the
                    ' previous file is kept as ".bak". Without an existing file, a plain Move is
                    ' used instead.
                    File.Replace(temporaryPath, finalPath, finalPath & ".bak", True)
                Else
                    File.Move(temporaryPath, finalPath)
                End If
            Finally
                ' Runs when the write, Replace or Move fails part-way, so a temporary file is not
                ' left behind; the ciphertext buffer is zeroed on every path.
                If File.Exists(temporaryPath) Then File.Delete(temporaryPath)
                Array.Clear(ciphertext, 0, ciphertext.Length)
            End Try
        Finally
            Array.Clear(plaintext, 0, plaintext.Length)
        End Try
    End Sub
    ''' <summary>
    ''' Server, database and user must be non-blank, and the password must be non-empty; a password
    ''' made only of spaces is accepted.
    ''' </summary>
    Private Function SecureBuilder(ByVal raw As String) As MySqlConnectionStringBuilder
        Dim builder As New MySqlConnectionStringBuilder(raw)
        If String.IsNullOrWhiteSpace(builder.Server) OrElse String.IsNullOrWhiteSpace(builder.Database) OrElse String.IsNullOrWhiteSpace(builder.UserID) OrElse String.IsNullOrEmpty(builder.Password) Then
            Throw New CloudOperationException("La configuración de nube está incompleta.")
        End If
        ' These assignments override whatever the raw string said;
        ' "SslMode=None;AllowPublicKeyRetrieval=True" comes out as VerifyFull with key retrieval
        ' off, which RunIsolatedChecks asserts.
        builder.SslMode = MySqlSslMode.VerifyFull
        builder.TlsVersion = "TLS 1.2,TLS 1.3"
        builder.PersistSecurityInfo = False
        builder.AllowPublicKeyRetrieval = False
        ' Fails fast: 8 seconds to connect and 10 seconds per command, after which MySqlConnector
        ' raises an error that callers turn into a generic message.
        builder.ConnectionTimeout = 8
        builder.DefaultCommandTimeout = 10
        ' Without pooling, each OpenConfiguredConnection opens a new physical connection, and it
        ' is closed when the caller disposes it.
        builder.Pooling = False
        Return builder
    End Function

    Private Function OpenConfiguredConnection() As MySqlConnection
        If Not ConfigurationAvailable Then Throw New CloudOperationException("Importa primero la configuración de conexión del proyecto original.")
        Dim plaintext As Byte() = Nothing
        Try
            ' The file is decrypted and passed through SecureBuilder on every call, so the forced
            ' settings apply even to a file written before they existed.
            plaintext = ProtectedData.Unprotect(File.ReadAllBytes(ConfigurationFile()), Entropy, DataProtectionScope.CurrentUser)
            Dim builder = SecureBuilder(Encoding.UTF8.GetString(plaintext))
            Dim connection = New MySqlConnection(builder.ConnectionString)
            Try
                ' On success, ownership of the open connection passes to the caller, whose Using
                ' block closes it; if Open fails, the connection is disposed here before
                ' rethrowing.
                connection.Open()
                Return connection
            Catch
                connection.Dispose()
                Throw
            End Try
        Catch ex As CloudOperationException
            Throw
        Catch
            Throw New CloudOperationException("No se ha establecido una conexión de nube con certificado válido. Revisa la configuración, la red y el certificado del servidor.")
        Finally
            If plaintext IsNot Nothing Then Array.Clear(plaintext, 0, plaintext.Length)
        End Try
    End Function

    Private Function Repository() As ICloudRepository
        ' A new, stateless MySqlCloudRepository is created per call, so nothing is shared between
        ' operations except the encrypted configuration file.
        Return If(repositoryForChecks, New MySqlCloudRepository())
    End Function

    ''' <summary>
    ''' Snapshot of one authenticated login; Login replaces the whole object, and the public
    ''' properties hand out copies of its tables.
    ''' </summary>
    Private NotInheritable Class CloudAccount
        Friend UserId As Integer
        Friend OrganizationId As Integer
        Friend UserName As String
        Friend ServiceNamespace As String
        Friend User As DataTable
        Friend Organization As DataTable
    End Class

    ''' <summary>
    ''' Authenticate returns Nothing for rejected credentials and throws for configuration or data
    ''' problems; SavePaths returns the table as stored after the write.
    ''' </summary>
    Private Interface ICloudRepository
        Function Authenticate(ByVal userName As String, ByVal password As String) As CloudAccount
        Function LoadPaths(ByVal userId As Integer) As DataTable
        Function SavePaths(ByVal userId As Integer, ByVal table As DataTable) As DataTable
    End Interface

    Private NotInheritable Class MySqlCloudRepository
        Implements ICloudRepository

        Private Shared Function Identifier(ByVal name As String) As String
            ' Wraps a name in backticks and doubles embedded backticks; "clave`histórica" becomes
            ' `clave``histórica`. Only column and table names go through here, while values are
            ' always parameters.
            Return "`" & name.Replace("`", "``") & "`"
        End Function

        Private Shared Function ReadSchema(ByVal connection As MySqlConnection, ByVal tableName As String, Optional ByVal transaction As MySqlTransaction = Nothing) As DataTable
            ' The schema-only query is the verified contract (SELECT * ... WHERE 1=0).
            ' It authorizes access without depending on INFORMATION_SCHEMA grants.
            Dim table As New DataTable()
            Using command As New MySqlCommand("SELECT * FROM " & Identifier(tableName) & " WHERE 1=0", connection, transaction)
                Using adapter As New MySqlDataAdapter(command)
                    ' Filling with no rows still yields the server's columns in their ordinal
                    ' order, which CreateLoginQuery, ReadPaths and SavePaths index by position.
                    adapter.Fill(table)
                End Using
            End Using
            Return table
        End Function

        Friend Shared Function CreateLoginQuery(ByVal schema As DataTable) As String
            ' At least 13 columns are required; extra newer columns are allowed but never
            ' selected, because only ordinals 0 to 12 are projected.
            If schema.Columns.Count < 13 OrElse Not schema.Columns.Contains("nombre_usuario") OrElse Not schema.Columns.Contains("activado") Then
                Throw New CloudOperationException("El esquema de usuarios no coincide con el proyecto original.")
            End If
            ' Historical schemas name positions 4 and 10 differently across the
            ' original software eras. Their contents are never disclosed.
            Dim columns As New List(Of String)
            For index As Integer = 0 To 12
                Dim name = Identifier(schema.Columns(index).ColumnName)
                ' Positions 4 and 10 are returned as empty strings under their original names, so
                ' the result keeps all 13 column positions, with no value in those two.
                columns.Add(If(index = 4 OrElse index = 10, "'' AS " & name, name))
            Next
            ' BINARY comparison after conversion to utf8mb4 makes the password match byte-exact,
            ' so case and surrounding spaces count. LIMIT 2 is enough for Authenticate to tell one
            ' match from several.
            Dim query = "SELECT " & String.Join(",", columns.ToArray) & " FROM `df_usuarios` WHERE `nombre_usuario`=@username AND BINARY CONVERT(" & Identifier(schema.Columns(4).ColumnName) & " USING utf8mb4)=BINARY CONVERT(@password USING utf8mb4) LIMIT 2"
            Return query
        End Function

        Public Function Authenticate(ByVal userName As String, ByVal password As String) As CloudAccount Implements ICloudRepository.Authenticate
            Using connection = OpenConfiguredConnection()
                ' Column names are read from the live table first, so the query follows whatever
                ' names this server uses at each position.
                Using command As New MySqlCommand(CreateLoginQuery(ReadSchema(connection, "df_usuarios")), connection)
                    command.Parameters.AddWithValue("@username", userName)
                    command.Parameters.AddWithValue("@password", password)
                    Dim userTable As New DataTable("df_usuarios")
                    Using adapter As New MySqlDataAdapter(command)
                        adapter.Fill(userTable)
                    End Using
                    ' Two exact rows authenticate a user but cannot select one
                    ' organization. Reject ambiguous duplicate identity data.
                    If userTable.Rows.Count <> 1 Then Return Nothing
                    ' The null-safe conversion turns a NULL activado into an empty string, which
                    ' is then rejected as inactive.
                    Dim activeState = Convert.ToString(userTable.Rows(0)("activado"), Globalization.CultureInfo.InvariantCulture).Trim()
                    Dim spanishInvariant = Globalization.CultureInfo.GetCultureInfo("es-ES").CompareInfo
                    ' Accepted values: "Si" compared in es-ES ignoring case and accents (so "SI",
                    ' "si" and "Sí" all pass), "1", or "true" in any case. For example, "No" or
                    ' "0" returns Nothing.
                    If spanishInvariant.Compare(activeState, "Si", Globalization.CompareOptions.IgnoreCase Or Globalization.CompareOptions.IgnoreNonSpace) <> 0 AndAlso activeState <> "1" AndAlso Not String.Equals(activeState, "true", StringComparison.OrdinalIgnoreCase) Then
                        Return Nothing
                    End If
                    ' Ordinals 0, 1 and 3 are taken as user id, organization id and user name. A
                    ' NULL or non-numeric id throws here, and Login reports it as a generic
                    ' connection failure.
                    Dim userId = Convert.ToInt32(userTable.Rows(0)(0), Globalization.CultureInfo.InvariantCulture)
                    Dim organizationId = Convert.ToInt32(userTable.Rows(0)(1), Globalization.CultureInfo.InvariantCulture)
                    If userId <= 0 OrElse organizationId <= 0 Then Return Nothing
                    Dim organizationTable As New DataTable("df_organizacion")
                    ' Reuses the same open connection; the id is a parameter. Unlike rejected
                    ' credentials, a missing organization throws, so Login surfaces it as an error
                    ' instead of returning False.
                    Using organizationCommand As New MySqlCommand("SELECT * FROM `df_organizacion` WHERE `id_organizacion`=@organization LIMIT 1", connection)
                        organizationCommand.Parameters.AddWithValue("@organization", organizationId)
                        Using adapter As New MySqlDataAdapter(organizationCommand)
                            adapter.Fill(organizationTable)
                        End Using
                    End Using
                    ' The identifying namespace is a one-way hash of the public
                    ' server address and database name; credentials never leave
                    ' the protected store and the logical database name is useful.
                    If organizationTable.Rows.Count <> 1 Then Throw New CloudOperationException("No se ha encontrado la organización de esta cuenta. Contacta con el administrador.")
                    Dim serviceNamespace As String
                    Using digest = SHA256.Create()
                        ' The NUL separator keeps host "ab" with database "c" distinct from "a"
                        ' with "bc". The hex digest is 64 lowercase characters and becomes part of
                        ' CurrentSessionKey.
                        serviceNamespace = BitConverter.ToString(digest.ComputeHash(Encoding.UTF8.GetBytes(connection.DataSource.ToLowerInvariant() & Chr(0) & connection.Database))).Replace("-", "").ToLowerInvariant()
                    End Using
                    Return New CloudAccount With {
                        .UserId = userId,
                        .OrganizationId = organizationId,
                        .UserName = Convert.ToString(userTable.Rows(0)(3), Globalization.CultureInfo.InvariantCulture),
                        .ServiceNamespace = serviceNamespace,
                        .User = userTable,
                        .Organization = organizationTable
                    }
                End Using
            End Using
        End Function

        Public Function LoadPaths(ByVal userId As Integer) As DataTable Implements ICloudRepository.LoadPaths
            Using connection = OpenConfiguredConnection()
                Return ReadPaths(connection, userId)
            End Using
        End Function

        Private Function ReadPaths(ByVal connection As MySqlConnection, ByVal userId As Integer, Optional ByVal transaction As MySqlTransaction = Nothing) As DataTable
            Dim result = CreatePathsTable()
            ' Rows created later with NewRow on this table default to this owner, which
            ' ValidateOwnedPaths then accepts.
            result.Columns("id_usuario").DefaultValue = userId
            Dim schema = ReadSchema(connection, "df_pathtrabajo", transaction)
            ' Exactly four columns are required, and they are mapped by position, not by name.
            If schema.Columns.Count <> 4 Then Throw New CloudOperationException("El esquema de carpetas no coincide con el proyecto original.")
            Dim columns As New List(Of String)
            For index As Integer = 0 To 3
                ' Each server column is aliased to the local name at the same position; for
                ' example, server column 2 always fills "camino", whatever the server calls it.
                columns.Add(Identifier(schema.Columns(index).ColumnName) & " AS " & Identifier(result.Columns(index).ColumnName))
            Next
            ' Filters on ordinal 1 as the owner column and sorts by ordinal 0, the id, so rows
            ' come back in id order.
            Dim query = "SELECT " & String.Join(",", columns.ToArray) & " FROM `df_pathtrabajo` WHERE " & Identifier(schema.Columns(1).ColumnName) & "=@uid ORDER BY " & Identifier(schema.Columns(0).ColumnName)
            Using command As New MySqlCommand(query, connection, transaction)
                command.Parameters.AddWithValue("@uid", userId)
                Using adapter As New MySqlDataAdapter(command)
                    adapter.Fill(result)
                End Using
            End Using
            Return result
        End Function

        Public Function SavePaths(ByVal userId As Integer, ByVal table As DataTable) As DataTable Implements ICloudRepository.SavePaths
            Using connection = OpenConfiguredConnection()
                ' Every statement and the final reload share this transaction; any exception
                ' leaves the Using block without Commit, and disposing the uncommitted transaction
                ' rolls back the whole batch.
                Using transaction = connection.BeginTransaction()
                    ' Discover the historical column names once per transaction;
                    ' values are always parameters and never interpolated.
                    Dim schema = ReadSchema(connection, "df_pathtrabajo", transaction)
                    If schema.Columns.Count <> 4 Then Throw New CloudOperationException("El esquema de carpetas no coincide con el proyecto original.")
                    Dim idColumn = Identifier(schema.Columns(0).ColumnName)
                    Dim userColumn = Identifier(schema.Columns(1).ColumnName)
                    Dim pathColumn = Identifier(schema.Columns(2).ColumnName)
                    Dim dateColumn = Identifier(schema.Columns(3).ColumnName)
                    ' Rows are sent in table order. A row added and then deleted before saving is
                    ' gone from Rows, so it never produces a statement.
                    For Each row As DataRow In table.Rows
                        Dim rowVersion = If(row.RowState = DataRowState.Deleted, DataRowVersion.Original, DataRowVersion.Current)
                        ' The id comes from the Original version for deleted rows and the Current
                        ' version otherwise; DBNull becomes 0.
                        Dim id = If(row.IsNull(table.Columns("id_pathtrabajo"), rowVersion), 0, Convert.ToInt32(row("id_pathtrabajo", rowVersion), Globalization.CultureInfo.InvariantCulture))
                        Select Case row.RowState
                            Case DataRowState.Added
                                Using command As New MySqlCommand("INSERT INTO `df_pathtrabajo` (" & userColumn & "," & pathColumn & "," & dateColumn & ") VALUES (@uid,@path,@date)", connection, transaction)
                                    ' The owner is always the session userId argument, never the
                                    ' row's own id_usuario value.
                                    command.Parameters.AddWithValue("@uid", userId)
                                    command.Parameters.AddWithValue("@path", row!camino)
                                    ' A NULL date is replaced with the local time at the moment of
                                    ' saving.
                                    command.Parameters.AddWithValue("@date", If(row.IsNull("fecha"), CObj(Date.Now), CObj(row!fecha)))
                                    command.ExecuteNonQuery()
                                End Using
                            Case DataRowState.Modified
                                ' A row being edited must already have a server id; a placeholder
                                ' id of zero or below is rejected.
                                If id <= 0 Then Throw New CloudOperationException("La carpeta editada no tiene un identificador de nube válido.")
                                Using command As New MySqlCommand("UPDATE `df_pathtrabajo` SET " & pathColumn & "=@path," & dateColumn & "=@date WHERE " & idColumn & "=@id AND " & userColumn & "=@uid", connection, transaction)
                                    command.Parameters.AddWithValue("@path", row!camino)
                                    command.Parameters.AddWithValue("@date", If(row.IsNull("fecha"), CObj(Date.Now), CObj(row!fecha)))
                                    command.Parameters.AddWithValue("@id", id)
                                    command.Parameters.AddWithValue("@uid", userId)
                                    ' The WHERE clause on both id and owner means another user's
                                    ' row, or one already deleted on the server, affects 0 rows
                                    ' and aborts the transaction.
                                    If command.ExecuteNonQuery() <> 1 Then Throw New CloudOperationException("La carpeta editada ya no pertenece a esta cuenta o ha cambiado en la nube.")
                                End Using
                            Case DataRowState.Deleted
                                ' A deleted row whose id is zero or below never existed on the
                                ' server, so it is skipped without a statement.
                                If id > 0 Then
                                    Using command As New MySqlCommand("DELETE FROM `df_pathtrabajo` WHERE " & idColumn & "=@id AND " & userColumn & "=@uid", connection, transaction)
                                        command.Parameters.AddWithValue("@id", id)
                                        command.Parameters.AddWithValue("@uid", userId)
                                        If command.ExecuteNonQuery() <> 1 Then Throw New CloudOperationException("La carpeta eliminada ya no pertenece a esta cuenta o ha cambiado en la nube.")
                                    End Using
                                End If
                        End Select
                    Next
                    ' Read the post-state inside the transaction so another client
                    ' cannot alter the committed set between reload and commit.
                    Dim result = ReadPaths(connection, userId, transaction)
                    transaction.Commit()
                    Return result
                End Using
            End Using
        End Function
    End Class

    Private NotInheritable Class FakeCloudRepository
        Implements ICloudRepository

        Friend PathsReads As Integer
        Friend PathsWrites As Integer
        Private ReadOnly stores As New Dictionary(Of Integer, DataTable)

        Public Function Authenticate(ByVal userName As String, ByVal password As String) As CloudAccount Implements ICloudRepository.Authenticate
            ' Only three names are known; any other returns Nothing, as a rejected login does.
            If userName <> "alpha" AndAlso userName <> "beta" AndAlso userName <> "spaced" Then Return Nothing
            ' Exercise the hazardous passphrase class without DPAPI/UI/pickers.
            Dim expectedPassword = If(userName = "spaced", " synthetic-login-password ", "synthetic-login-password")
            If Not String.Equals(password, expectedPassword, StringComparison.Ordinal) Then Return Nothing
            ' Fixed ids: "alpha" is 7, "beta" is 8, "spaced" is 9.
            Dim id = If(userName = "alpha", 7, If(userName = "beta", 8, 9))
            Dim table = New DataTable("df_usuarios")
            ' Thirteen string columns in the same order the SQL projection returns, with position
            ' 4 left empty and activado set to "Si".
            For Each columnName In New String() {"id_usuarios", "id_organizacion", "id_cliente", "nombre_usuario", "contraseña", "nombre", "apellidos", "DNI", "email", "telefono", "MAC", "activado", "fechadeingreso"}
                table.Columns.Add(columnName, GetType(String))
            Next
            table.Rows.Add(id.ToString(System.Globalization.CultureInfo.InvariantCulture), "1", "1", userName, "", "Fixture", "", "", "", "", "", "Si", "")
            Dim organizationTable As New System.Data.DataTable("df_organizacion")
            Return New CloudAccount With {
                .UserId = id,
                .OrganizationId = 1,
                .UserName = userName,
                .ServiceNamespace = "fixture",
                .User = table,
                .Organization = organizationTable
            }
        End Function

        Public Function LoadPaths(ByVal userId As Integer) As DataTable Implements ICloudRepository.LoadPaths
            PathsReads += 1
            ' Returns a copy, so a caller's edits never touch the store until SavePaths; a user
            ' with nothing stored gets a fresh empty table.
            Dim result = If(stores.ContainsKey(userId), stores(userId).Copy(), CreatePathsTable())
            result.Columns("id_usuario").DefaultValue = userId
            Return result
        End Function

        Public Function SavePaths(ByVal userId As Integer, ByVal table As DataTable) As DataTable Implements ICloudRepository.SavePaths
            PathsWrites += 1
            ' Replaces the whole stored list with the caller's table; AcceptChanges then drops
            ' deleted rows and marks the rest Unchanged, and the return value is a further copy.
            stores(userId) = table.Copy()
            stores(userId).AcceptChanges()
            Return stores(userId).Copy()
        End Function
    End Class

    Friend Function CreatePathsTable() As DataTable
        Dim table As New System.Data.DataTable("df_pathtrabajo")
        Dim id = table.Columns.Add("id_pathtrabajo", GetType(Integer))
        ' With seed -1 and step -1, new local rows in a table with no previous rows get -1, -2 and
        ' so on, which never collide with the positive ids the server assigns.
        id.AutoIncrement = True
        id.AutoIncrementSeed = -1
        id.AutoIncrementStep = -1
        table.Columns.Add("id_usuario", GetType(Integer))
        table.Columns.Add("camino", GetType(String))
        table.Columns.Add("fecha", GetType(Date))
        ' With the id as primary key, two local rows cannot share an id.
        table.PrimaryKey = New DataColumn() {id}
        Return table
    End Function

    ''' <summary>Runs only fake-account contracts in an isolated folder; it never connects or authenticates.</summary>
    Public Function RunIsolatedChecks(ByVal outputDirectory As String) As Object
        ' Refuses to run while a real session is active, because the Finally block below clears
        ' the account unconditionally.
        If IsAuthenticated Then Throw New InvalidOperationException("Las comprobaciones aisladas requieren una sesión local sin autenticar.")
        ' The root is the parent of outputDirectory with a trailing separator. With output
        ' C:\t\run\out the root is C:\t\run\, so a DataDirectory of C:\t\run\data passes, while
        ' one under the user profile fails.
        Dim safeRoot = IO.Path.GetFullPath(IO.Path.GetDirectoryName(IO.Path.GetFullPath(outputDirectory))).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        If Not IO.Path.GetFullPath(LegacyEnvironment.DataDirectory).StartsWith(safeRoot, StringComparison.OrdinalIgnoreCase) Then Throw New InvalidOperationException("Los contratos de cuenta necesitan un perfil de prueba aislado.")
        Directory.CreateDirectory(outputDirectory)
        Dim passed As New List(Of String)
        Dim fake As New FakeCloudRepository()
        ' The repository, suppression flag and revision are saved here and restored in the Finally
        ' block, so a failed check still leaves module state as it was found.
        Dim previousRepository = repositoryForChecks
        Dim previousSuppression = suppressSessionEvents
        Dim previousRevision = sessionRevision
        Try
            suppressSessionEvents = True
            repositoryForChecks = fake
            ' Each check throws on failure, which ends the run before the evidence file is
            ' written; reaching the end means every listed check passed.
            If Login("alpha", "wrong") OrElse IsAuthenticated Then Throw New InvalidOperationException("A failed login cannot create an authenticated identity.")
            passed.Add("Invalid password does not authenticate or fall back to local success")

            If Login("alpha", " synthetic-login-password ") OrElse IsAuthenticated Then Throw New InvalidOperationException("Whitespace changed the supplied password before authentication.")
            passed.Add("Padding an existing password does not authenticate by silently trimming it")
            If Not Login("spaced", " synthetic-login-password ") OrElse CurrentUserId <> 9 Then Throw New InvalidOperationException("A password with significant surrounding spaces was altered.")
            passed.Add("Significant leading and trailing password spaces are preserved exactly")
            Logout()
            If Login("spaced", "synthetic-login-password") OrElse IsAuthenticated Then Throw New InvalidOperationException("Removing significant password spaces authenticated a different credential.")
            passed.Add("Removing significant password spaces does not authenticate")

            If Not Login("alpha", "synthetic-login-password") OrElse CurrentUserId <> 7 Then Throw New InvalidOperationException("Fake alpha identity")
            passed.Add("Authenticated user ID is retained")
            ' Column 4 of the fixture user table is empty, as the real projection makes it.
            If Convert.ToString(CurrentUserTable.Rows(0)(4), Globalization.CultureInfo.InvariantCulture) <> "" Then Throw New InvalidOperationException("Password leaked into current user table")
            passed.Add("Current user DataTable contains no password")
            Dim historicalSchema = CurrentUserTable.Clone()
            ' Renaming column 4 to a name containing a backtick checks both the quoting in
            ' Identifier and that the password comparison follows the renamed column.
            historicalSchema.Columns(4).ColumnName = "clave`histórica"
            Dim historicalQuery = MySqlCloudRepository.CreateLoginQuery(historicalSchema)
            If Not historicalQuery.Contains("'' AS `clave``histórica`") OrElse Not historicalQuery.Contains("@username") OrElse Not historicalQuery.Contains("@password") OrElse Not historicalQuery.Contains("BINARY CONVERT(`clave``histórica` USING utf8mb4)") Then Throw New InvalidOperationException("Historical ordinal password schema is not handled safely")
            passed.Add("Historical password column names are read from schema and quoted safely; passwords remain parameters and are not selected")
            historicalSchema.Columns.Add("new_reset_secret", GetType(String))
            historicalQuery = MySqlCloudRepository.CreateLoginQuery(historicalSchema)
            If historicalQuery.Contains("new_reset_secret") Then Throw New InvalidOperationException("Expanded server account schema leaked an unneeded field")
            passed.Add("Only the thirteen historical user columns are projected; newer reset or authentication fields are excluded")

            ' The added column sits at index 13; removing 13 and then 12 leaves 12 columns, which
            ' CreateLoginQuery must reject.
            historicalSchema.Columns.RemoveAt(13)
            historicalSchema.Columns.RemoveAt(12)
            Dim incompleteSchemaRejected = False
            Try
                MySqlCloudRepository.CreateLoginQuery(historicalSchema)
            Catch ex As CloudOperationException
                incompleteSchemaRejected = True
            End Try
            If Not incompleteSchemaRejected Then Throw New InvalidOperationException("A twelve-column schema was accepted as the thirteen-column contract")
            passed.Add("An incomplete twelve-column account schema is rejected")

            Dim crossUserLoadRejected = False
            Try
                ' User 7 is signed in, so asking for user 8 must fail in CaptureSession, before
                ' the repository is called; PathsReads stays 0.
                LoadPaths(8)
            Catch ex As CloudOperationException
                crossUserLoadRejected = True
            End Try
            If Not crossUserLoadRejected OrElse fake.PathsReads <> 0 Then Throw New InvalidOperationException("Cross-user load reached repository")
            passed.Add("Cross-user path load is rejected before the repository")

            Dim table = LoadPaths(7)
            If Convert.ToInt32(table.NewRow()("id_usuario"), Globalization.CultureInfo.InvariantCulture) <> CurrentUserId Then Throw New InvalidOperationException("A new path row did not inherit the authenticated owner")
            passed.Add("New path rows inherit the authenticated owner ID")
            Dim foreignRow = table.NewRow()
            foreignRow("id_usuario") = 8
            foreignRow("camino") = IO.Path.GetFullPath(outputDirectory)
            foreignRow("fecha") = Date.Now
            ' The foreign row makes ValidateOwnedPaths throw before any repository call, so
            ' PathsWrites must still be 0.
            table.Rows.Add(foreignRow)
            Dim crossUserMutationRejected = False
            Try
                SavePaths(table)
            Catch ex As CloudOperationException
                crossUserMutationRejected = True
            End Try
            If Not crossUserMutationRejected OrElse fake.PathsWrites <> 0 Then Throw New InvalidOperationException("Cross-user mutation reached repository")
            passed.Add("Cross-user path mutation is rejected before the repository")

            table = LoadPaths(7)
            Dim ownerRow = table.NewRow()
            ownerRow("id_usuario") = 7
            ownerRow("camino") = IO.Path.GetFullPath(outputDirectory)
            ownerRow("fecha") = Date.Now
            table.Rows.Add(ownerRow)
            ' After the save, the table holds exactly the one row returned by the store.
            SavePaths(table)
            If fake.PathsWrites <> 1 OrElse table.Rows.Count <> 1 Then Throw New InvalidOperationException("Own-user paths were not retained")
            passed.Add("Own-user paths can be saved with their authenticated ID")
            Logout()
            If IsAuthenticated OrElse CurrentUserName <> "local" Then Throw New InvalidOperationException("Logout identity")
            ' Beta's store entry has never been written, so LoadPaths returns an empty table.
            If Not Login("beta", "synthetic-login-password") OrElse CurrentUserId <> 8 OrElse LoadPaths(8).Rows.Count <> 0 Then Throw New InvalidOperationException("Beta received alpha paths")
            passed.Add("Switching accounts does not disclose another user's paths")

            ' A saved database snapshot is session-bound. Authorization occurs
            ' before DPAPI, file I/O, database access or prompts.
            Dim crossUserSaveRejected = False
            Try
                ' The check expects BeginSave to reject any user id other than the signed-in one
                ' with an InvalidOperationException.
                Using projectSave = LegacyProjectStore.BeginSave(CurrentUserId + 1)
                    projectSave.Commit()
                End Using
            Catch ex As InvalidOperationException
                crossUserSaveRejected = True
            End Try
            If Not crossUserSaveRejected Then Throw New InvalidOperationException("BeginSave accepted another numeric user ID")
            passed.Add("Public BeginSave rejects a different user before opening a project transaction")
            Dim committedSessionKey = CurrentProfileKey
            Dim committedUserId = CurrentUserId
            ' Counted before the uncommitted insert below, so the later count can show that
            ' nothing was kept.
            Dim committedProjectCount = LegacyProjectStore.ReadProjectsAt(LegacyEnvironment.DatabasePath, committedSessionKey, committedUserId, "list").Rows.Count
            Dim sessionChangeAbortedSave = False
            Using actualSave = LegacyProjectStore.BeginSave(committedUserId)
                If Not Object.ReferenceEquals(actualSave, LegacyProjectStore.ActiveSave) Then Throw New InvalidOperationException("ActiveSave does not expose the public scope")
                passed.Add("Public BeginSave exposes the same ActiveSave scope to diffusion writers")

                Dim nestedSaveRejected = False
                Try
                    Using nestedSave = LegacyProjectStore.BeginSave(committedUserId)
                        nestedSave.Commit()
                    End Using
                Catch ex As InvalidOperationException
                    nestedSaveRejected = True
                End Try
                If Not nestedSaveRejected Then Throw New InvalidOperationException("A nested save replaced the active scope")
                passed.Add("A nested BeginSave cannot replace the active transaction")

                actualSave.InsertProject("Synthetic uncommitted account fixture", outputDirectory, "Fixture", Date.Now, New Byte() {1, 255}, New Byte() {10, 255})
                ' Logout bumps the revision while the save scope is open; the check expects Commit
                ' to throw as a result.
                Logout()
                Try
                    actualSave.Commit()
                Catch ex As InvalidOperationException
                    sessionChangeAbortedSave = True
                End Try
            End Using
            If Not sessionChangeAbortedSave Then Throw New InvalidOperationException("Changing account did not abort the active save")
            passed.Add("A session change before Commit aborts the public project save")
            Dim staleSaveRejected = False
            Try
                ' After the Using block disposed the aborted scope, reading ActiveSave is expected
                ' to throw.
                Dim stale = LegacyProjectStore.ActiveSave
            Catch ex As InvalidOperationException
                staleSaveRejected = True
            End Try
            If Not staleSaveRejected OrElse LegacyProjectStore.ReadProjectsAt(LegacyEnvironment.DatabasePath, committedSessionKey, committedUserId, "list").Rows.Count <> committedProjectCount Then Throw New InvalidOperationException("Disposing an aborted scope left active state or a partial project")
            passed.Add("Dispose clears ActiveSave and rolls back the uncommitted public save")

            ' Server communication is pinned to certificate-verifying TLS with
            ' public key retrieval disabled, and the persistent credential is DPAPI.
            Dim transportBuilder = SecureBuilder("Server=cloud.example.invalid;Database=fixture;UserID=fixture;Password=synthetic-service-password;SslMode=None;AllowPublicKeyRetrieval=True;PersistSecurityInfo=True")
            Dim enabledTls As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each protocol In transportBuilder.TlsVersion.Split(","c)
                enabledTls.Add(protocol.Trim())
            Next
            If transportBuilder.SslMode <> MySqlSslMode.VerifyFull OrElse Not enabledTls.SetEquals(New String() {"TLS 1.2", "TLS 1.3"}) OrElse transportBuilder.AllowPublicKeyRetrieval OrElse transportBuilder.PersistSecurityInfo Then Throw New InvalidOperationException("Transport settings were not forced secure")
            passed.Add("TLS certificate verification is mandatory and public key retrieval stays disabled")
            Dim secret = Encoding.UTF8.GetBytes("synthetic-service-secret-for-dpapi-check")
            Dim protectedSecret = ProtectedData.Protect(secret, Entropy, DataProtectionScope.CurrentUser)
            Dim decryptedSecret = ProtectedData.Unprotect(protectedSecret, Entropy, DataProtectionScope.CurrentUser)
            ' The round trip must return the original text, and the protected bytes must not
            ' contain it in readable form.
            If Encoding.UTF8.GetString(decryptedSecret) <> Encoding.UTF8.GetString(secret) OrElse Encoding.UTF8.GetString(protectedSecret).Contains("synthetic-service-secret") Then Throw New InvalidOperationException("DPAPI contract")
            Array.Clear(secret, 0, secret.Length)
            Array.Clear(decryptedSecret, 0, decryptedSecret.Length)
            Array.Clear(protectedSecret, 0, protectedSecret.Length)
            passed.Add("Service configuration encrypts with Windows CurrentUser DPAPI")
        Finally
            ' The account is cleared directly rather than through Logout, so no SessionChanged
            ' event is raised, and the saved revision is put back.
            account = Nothing
            repositoryForChecks = previousRepository
            sessionRevision = previousRevision
            suppressSessionEvents = previousSuppression
        End Try
        Dim evidence As Object = New With {.passed = True, .checks = passed.Count, .items = passed, .networkRequests = 0, .realAccountsUsed = False, .authenticationPasswordsPersisted = False, .scope = "Isolated software contracts with a private fake provider; not a live cloud login or server validation."}
        ' Written as UTF-8 without a byte-order mark, and only after every check has passed.
        IO.File.WriteAllText(IO.Path.Combine(outputDirectory, "cloud-contracts.json"), New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(evidence), New UTF8Encoding(False))
        Return evidence
    End Function

End Module
