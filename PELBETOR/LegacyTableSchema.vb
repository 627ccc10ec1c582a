''' <summary>
''' Internal table layout: a name plus an initialized column list, each column carrying ordinal, CLR
''' type, declared type text, key, auto-increment, nullability and default SQL.
''' </summary>
Friend Class LegacyTableSchema
    Public Property Name As String
    Public Property Columns As New List(Of LegacyColumnSchema)
End Class

Friend Class LegacyColumnSchema
    Public Property Name As String
    Public Property Ordinal As Integer
    Public Property ClrType As Type
    Public Property DeclaredType As String
    Public Property IsPrimaryKey As Boolean
    Public Property IsAutoIncrement As Boolean
    Public Property AllowNull As Boolean
    Public Property DefaultSql As String
End Class
