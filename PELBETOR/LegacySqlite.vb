' Helpers for opening SQLite database files with fixed settings, quoting identifiers, listing user
' tables and running an integrity check. OpenConnection builds its settings with ConnectionString.
' IntegrityCheck opens and disposes its own read-only connection. UserTables uses a connection the
' caller has opened and still owns.
Imports System.Data.SQLite
Imports System.Globalization

Public Module LegacySqlite

    Public Function ConnectionString(databasePath As String, Optional isReadOnly As Boolean = False, Optional failIfMissing As Boolean = True) As String
        ' Relative paths resolve against the current directory. With pooling off, disposing a
        ' connection closes the file. Foreign keys are enforced on every connection.
        Dim builder As New SQLiteConnectionStringBuilder() With {
            .DataSource = System.IO.Path.GetFullPath(databasePath),
            .ReadOnly = isReadOnly,
            .FailIfMissing = failIfMissing,
            .Pooling = False,
            .DefaultTimeout = 10,
            .DateTimeFormat = SQLiteDateFormats.Default,
            .DateTimeKind = DateTimeKind.Unspecified,
            .ForeignKeys = True
        }
        Return builder.ConnectionString
    End Function

    Public Function OpenConnection(databasePath As String, Optional isReadOnly As Boolean = False, Optional failIfMissing As Boolean = True) As SQLiteConnection
        Dim connection As New SQLiteConnection(ConnectionString(databasePath, isReadOnly, failIfMissing))
        Try
            connection.Open()
            Return connection
        Catch
            ' Disposing the unopened connection before rethrowing keeps a failed open, such as a
            ' missing file, from leaking it.
            connection.Dispose()
            Throw
        End Try
    End Function

    Public Function QuoteIdentifier(name As String) As String
        If String.IsNullOrEmpty(name) OrElse name.IndexOf(Convert.ToChar(0)) >= 0 Then
            Throw New ArgumentException("El identificador SQL no es válido.", NameOf(name))
        End If
        ' Embedded quotes are doubled, so a"b becomes "a""b".
        Return """" & name.Replace("""", """""") & """"
    End Function

    Public Function UserTables(connection As SQLiteConnection) As DataTable
        Dim tables As New DataTable("Tables")
        ' This skips SQLite's internal tables and any table whose name starts with __legacy_.
        Using command As New SQLiteCommand("SELECT name AS TABLE_NAME, 'TABLE' AS TABLE_TYPE FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite_%' AND name NOT GLOB '__legacy_*' ORDER BY name COLLATE NOCASE", connection)
            Using adapter As New SQLiteDataAdapter(command)
                adapter.Fill(tables)
            End Using
        End Using
        Return tables
    End Function

    Public Function IntegrityCheck(databasePath As String) As String
        Using connection = OpenConnection(databasePath, True, True)
            Using command As New SQLiteCommand("PRAGMA integrity_check", connection)
                ' ExecuteScalar reads only the first result row, so only the first reported
                ' problem comes back.
                Return Convert.ToString(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

End Module
