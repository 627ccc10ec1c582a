''' <summary>
''' Plain data holders describing a migration to SQLite, with no logic of their own. A report holds
''' source and target paths, SHA-256 strings, a scope, a Verified flag and per-table reports. Each
''' table report holds row counts, blob byte totals, content hashes and per-column reports.
''' </summary>
Public Class LegacyMigrationReport
    Public Property SourcePath As String
    Public Property TargetPath As String
    Public Property SourceSha256 As String
    Public Property TargetSha256 As String
    ''' <summary>
    ''' Held as a String rather than a DateTime, so its format is whatever the assigning code
    ''' writes.
    ''' </summary>
    Public Property CreatedUtc As String
    Public Property Scope As String
    Public Property Verified As Boolean
    ''' <summary>
    ''' Starts as an empty list, so tables can be added without assigning one first.
    ''' </summary>
    Public Property Tables As New List(Of LegacyMigrationTableReport)
End Class

Public Class LegacyMigrationTableReport
    Public Property Name As String
    Public Property ColumnCount As Integer
    Public Property SourceRows As Long
    Public Property SqliteRows As Long
    Public Property BlobBytes As Long
    Public Property SourceContentSha256 As String
    Public Property SqliteContentSha256 As String
    Public Property Verified As Boolean
    Public Property Columns As New List(Of LegacyMigrationColumnReport)
End Class

Public Class LegacyMigrationColumnReport
    Public Property Name As String
    Public Property Ordinal As Integer
    Public Property SourceType As String
    Public Property SqliteDeclaredType As String
    Public Property SqliteProviderType As String
    Public Property IsPrimaryKey As Boolean
    Public Property IsAutoIncrement As Boolean
    Public Property AllowNull As Boolean
    Public Property DefaultSql As String
End Class
