' Copies every user table of an Access database into a new SQLite file, checks the copy, and
' publishes it next to a JSON report. Migrate drives the run. ReadSchemas builds the table and
' column list. CreateTableSql and CopyTable load the data in one transaction, recording a content
' hash per table. VerifyTable then re-reads SQLite and compares those hashes. All work goes into a
' uniquely named temporary file that is renamed onto the target only after row counts, content
' hashes, SQLite's own checks and an unchanged source hash all pass.
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Script.Serialization

Public Module AccessToSqliteMigrator

    Public Function Migrate(accessPath As String, sqlitePath As String) As LegacyMigrationReport
        accessPath = Path.GetFullPath(accessPath)
        sqlitePath = Path.GetFullPath(sqlitePath)
        If Not File.Exists(accessPath) Then Throw New FileNotFoundException("No se encuentra la base Access que se desea conservar.", accessPath)
        If String.Equals(accessPath, sqlitePath, StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("La base de origen y la base SQLite deben ser archivos distintos.")
        If File.Exists(sqlitePath) Then Throw New IOException("La migración no sobrescribe una base SQLite existente: " & sqlitePath)
        ' Ensures the target's directory exists, because the temporary file is created beside the
        ' target.
        Directory.CreateDirectory(Path.GetDirectoryName(sqlitePath))
        Dim report As New LegacyMigrationReport With {.SourcePath = accessPath, .TargetPath = sqlitePath, .SourceSha256 = Sha256File(accessPath), .CreatedUtc = DateTime.UtcNow.ToString("o", CultureInfo.InvariantCulture), .Scope = "Software migration: all user tables and values; no new scientific or experimental validation."}
        ' The GUID keeps concurrent runs against the same target from sharing a temporary file.
        ' Keeping it in the target's directory lets File.Move publish it by renaming within one
        ' volume.
        Dim temporary = sqlitePath & "." & Guid.NewGuid().ToString("N") & ".migration.tmp"
        Dim temporaryReport = temporary & ".json"
        Try
            Dim builder = New OleDbConnectionStringBuilder With {.Provider = "Microsoft.ACE.OLEDB.12.0", .DataSource = accessPath}
            ' Opens the Access file read-only so the migration cannot modify the source.
            builder("Mode") = "Read"
            Using source = New OleDbConnection(builder.ConnectionString)
                source.Open()
                Dim schemas = ReadSchemas(source)
                Using destination = LegacySqlite.OpenConnection(temporary, False, False)
                    Using pragma = New SQLiteCommand("PRAGMA foreign_keys=OFF; PRAGMA journal_mode=DELETE;", destination)
                        pragma.ExecuteNonQuery()
                    End Using
                    Using transaction = destination.BeginTransaction()
                        ' All CREATE TABLE statements run before any copying, inside the same
                        ' transaction as the inserts, so a failed table leaves nothing committed.
                        For Each table In schemas
                            Using create = New SQLiteCommand(CreateTableSql(table), destination, transaction)
                                create.ExecuteNonQuery()
                            End Using
                        Next
                        For Each table In schemas
                            report.Tables.Add(CopyTable(source, destination, transaction, table))
                        Next
                        transaction.Commit()
                    End Using
                    ' report.Tables was filled in the same order as schemas, so index pairs each
                    ' schema with its own table report.
                    For index = 0 To schemas.Count - 1
                        VerifyTable(destination, schemas(index), report.Tables(index))
                    Next
                    ' Provenance is written after verification, so __legacy_migration is not part
                    ' of any verified table. At this point TargetSha256 is still unset, because it
                    ' is computed later from the closed file.
                    Using provenance = destination.BeginTransaction()
                        WriteProvenance(destination, provenance, report)
                        provenance.Commit()
                    End Using
                    Using foreignKeyCheck = New SQLiteCommand("PRAGMA foreign_key_check", destination)
                        Using result = foreignKeyCheck.ExecuteReader()
                            ' foreign_key_check returns one row per violating reference, so any
                            ' row at all fails the migration.
                            If result.Read() Then Throw New InvalidDataException("La comprobación de relaciones SQLite no ha terminado correctamente.")
                        End Using
                    End Using
                    Using integrityCheck = New SQLiteCommand("PRAGMA integrity_check", destination)
                        ' integrity_check returns the single value "ok" when the file is sound.
                        ' Anything else is a list of problems.
                        If Not String.Equals(Convert.ToString(integrityCheck.ExecuteScalar(), CultureInfo.InvariantCulture), "ok", StringComparison.Ordinal) Then Throw New InvalidDataException("La comprobación de integridad SQLite no ha terminado correctamente.")
                    End Using
                End Using
            End Using
            ' Runs after the OLE DB connection is closed, so the whole read window is covered.
            If Not String.Equals(Sha256File(accessPath), report.SourceSha256, StringComparison.Ordinal) Then Throw New IOException("La base Access cambió durante la lectura. Se conserva el origen y no se publica una migración parcial.")
            report.Verified = report.Tables.All(Function(table) table.Verified)
            If Not report.Verified Then Throw New InvalidDataException("La verificación de tablas no coincide con el origen.")
            ' Hashed only after the SQLite connection is closed, so the value covers the final
            ' file including the provenance row.
            report.TargetSha256 = Sha256File(temporary)
            File.WriteAllText(temporaryReport, New JavaScriptSerializer() With {.MaxJsonLength = Int32.MaxValue}.Serialize(report), New UTF8Encoding(False))
            File.Move(temporary, sqlitePath)
            Try
                File.Move(temporaryReport, sqlitePath & ".migration.json")
            Catch exception As Exception
                Throw New IOException("La base SQLite se migró y verificó, pero no se pudo publicar su informe. El archivo temporal del informe se conserva: " & temporaryReport)
            End Try
            Return report
        Catch
            If File.Exists(temporary) Then File.Delete(temporary)
            Throw
        End Try
    End Function

    Public Function Sha256File(filename As String) As String
        Using stream = File.OpenRead(filename)
            Using sha = SHA256.Create()
                ' Example: a digest whose first bytes are AB 01 begins with "ab01" in the returned
                ' text.
                Return Hex(sha.ComputeHash(stream))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns user tables sorted case-insensitively by name, each with its columns in reader
    ''' ordinal order. Throws when there are none, so an empty migration is never published.
    ''' </summary>
    Private Function ReadSchemas(source As OleDbConnection) As List(Of LegacyTableSchema)
        Dim result As New List(Of LegacyTableSchema)()
        ' The restriction array follows catalog, schema, table name, table type. Only the type is
        ' set, so views and system-typed entries are excluded.
        Dim tables = source.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        ' Fetches column metadata for every table in a single call. It is searched below only for
        ' default values.
        Dim columns = source.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object(3) {})
        For Each row As DataRow In tables.Rows
            Dim name = Convert.ToString(row("TABLE_NAME"), CultureInfo.InvariantCulture)
            ' Skips Access system tables (MSys prefix) and temporary objects whose names start
            ' with "~", even when they are reported as TABLE.
            If name.StartsWith("MSys", StringComparison.OrdinalIgnoreCase) OrElse name.StartsWith("~", StringComparison.Ordinal) Then Continue For
            Dim schema = New LegacyTableSchema With {.Name = name}
            Using command = New OleDbCommand("SELECT * FROM " & AccessIdentifier(name), source)
                ' SchemaOnly reads no rows. KeyInfo makes the schema table carry IsKey and
                ' IsAutoIncrement.
                Using reader = command.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                    Dim schemaTable = reader.GetSchemaTable()
                    For ordinal = 0 To reader.FieldCount - 1
                        Dim columnOrdinal = ordinal
                        ' Single throws unless exactly one schema row carries this ordinal, so
                        ' ambiguous metadata stops the migration instead of mixing columns.
                        Dim columnRow = schemaTable.Rows.Cast(Of DataRow)().Single(Function(value) Convert.ToInt32(value("ColumnOrdinal"), CultureInfo.InvariantCulture) = columnOrdinal)
                        Dim column = New LegacyColumnSchema With {.Name = reader.GetName(ordinal), .Ordinal = ordinal, .ClrType = reader.GetFieldType(ordinal), .IsPrimaryKey = SchemaBoolean(columnRow, "IsKey"), .IsAutoIncrement = SchemaBoolean(columnRow, "IsAutoIncrement"), .AllowNull = SchemaBoolean(columnRow, "AllowDBNull")}
                        column.DeclaredType = DeclaredType(column.ClrType)
                        For Each defaultRow As DataRow In columns.Rows
                            ' Table and column names are matched case-insensitively. A missing or
                            ' null COLUMN_HASDEFAULT is treated as having no default.
                            If String.Equals(Convert.ToString(defaultRow("TABLE_NAME")), name, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(Convert.ToString(defaultRow("COLUMN_NAME")), column.Name, StringComparison.OrdinalIgnoreCase) AndAlso Not defaultRow.IsNull("COLUMN_HASDEFAULT") AndAlso Convert.ToBoolean(defaultRow("COLUMN_HASDEFAULT"), CultureInfo.InvariantCulture) Then
                                column.DefaultSql = TranslateDefault(defaultRow("COLUMN_DEFAULT"), column.ClrType)
                                Exit For
                            End If
                        Next
                        schema.Columns.Add(column)
                    Next
                End Using
            End Using
            result.Add(schema)
        Next
        If result.Count = 0 Then Throw New InvalidDataException("La base Access no contiene tablas de usuario para migrar.")
        ' Sorting fixes the order of table creation, copying and the report regardless of the
        ' order Access lists tables.
        result.Sort(Function(left, right) StringComparer.OrdinalIgnoreCase.Compare(left.Name, right.Name))
        Return result
    End Function

    ''' <summary>
    ''' Returns False when the schema table lacks the column or holds null. For AllowDBNull this
    ''' turns the column into NOT NULL.
    ''' </summary>
    Private Function SchemaBoolean(row As DataRow, name As String) As Boolean
        Return row.Table.Columns.Contains(name) AndAlso Not row.IsNull(name) AndAlso Convert.ToBoolean(row(name), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Maps the twelve supported CLR field types to the type names written into CREATE TABLE.
    ''' SQLite accepts any type name, so these stay readable. Any other type throws during schema
    ''' reading, before a target file is published.
    ''' </summary>
    Private Function DeclaredType(type As Type) As String
        If type Is GetType(String) Then Return "TEXT"
        If type Is GetType(Integer) Then Return "INT"
        If type Is GetType(Long) Then Return "BIGINT"
        If type Is GetType(Short) Then Return "SMALLINT"
        If type Is GetType(Byte) Then Return "TINYINT"
        If type Is GetType(Double) Then Return "DOUBLE"
        If type Is GetType(Single) Then Return "SINGLE"
        If type Is GetType(Boolean) Then Return "BOOLEAN"
        If type Is GetType(Date) Then Return "DATETIME"
        If type Is GetType(Byte()) Then Return "BLOB"
        If type Is GetType(Guid) Then Return "GUID"
        If type Is GetType(Decimal) Then Return "DECIMAL"
        Throw New NotSupportedException("La migración requiere una conversión explícita para el tipo Access " & type.FullName & ". No se ha modificado el origen.")
    End Function

    ''' <summary>
    ''' Turns an Access default expression into SQLite SQL, or Nothing when there is none. Example:
    ''' the text =("It's") loses the "=", then the outer parentheses, and becomes 'It''s'. (Now())
    ''' becomes datetime('now','localtime'). 0.50 becomes 0.50 as parsed by Decimal. Unrecognised
    ''' expressions throw instead of being dropped.
    ''' </summary>
    Private Function TranslateDefault(value As Object, type As Type) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
        Dim text = Convert.ToString(value, CultureInfo.InvariantCulture).Trim()
        If text.StartsWith("=", StringComparison.Ordinal) Then text = text.Substring(1).Trim()
        Do While text.StartsWith("(", StringComparison.Ordinal) AndAlso text.EndsWith(")", StringComparison.Ordinal) AndAlso text.Length > 2
            text = text.Substring(1, text.Length - 2).Trim()
        Loop
        If String.Equals(text, "Null", StringComparison.OrdinalIgnoreCase) Then Return "NULL"
        If String.Equals(text, "Now()", StringComparison.OrdinalIgnoreCase) Then Return "(datetime('now','localtime'))"
        If String.Equals(text, "Date()", StringComparison.OrdinalIgnoreCase) Then Return "(date('now','localtime'))"
        If String.Equals(text, "Yes", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(text, "True", StringComparison.OrdinalIgnoreCase) Then Return "1"
        If String.Equals(text, "No", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(text, "False", StringComparison.OrdinalIgnoreCase) Then Return "0"
        If text.Length >= 2 AndAlso ((text(0) = """"c AndAlso text(text.Length - 1) = """"c) OrElse (text(0) = "'"c AndAlso text(text.Length - 1) = "'"c)) Then
            ' Access doubles embedded double quotes, so "" collapses to ". Single quotes are then
            ' doubled for the SQLite literal.
            Return "'" & text.Substring(1, text.Length - 2).Replace("""""", """").Replace("'", "''") & "'"
        End If
        Dim number As Decimal
        If Decimal.TryParse(text, Globalization.NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return number.ToString(CultureInfo.InvariantCulture)
        Throw New NotSupportedException("El valor predeterminado Access requiere una conversión explícita. Se conserva la base original.")
    End Function

    ''' <summary>
    ''' Example: a lone Integer autoincrement key Id and a non-null text Name give Id INTEGER
    ''' PRIMARY KEY AUTOINCREMENT, Name TEXT NOT NULL. Keys A and B give a trailing PRIMARY KEY
    ''' (A,B) clause.
    ''' </summary>
    Private Function CreateTableSql(table As LegacyTableSchema) As String
        Dim keyColumns = table.Columns.Where(Function(column) column.IsPrimaryKey).ToList()
        Dim definitions As New List(Of String)()
        For Each column In table.Columns
            Dim sqliteIdentity = IsSqliteIdentity(table, column)
            Dim sql = LegacySqlite.QuoteIdentifier(column.Name) & " " &
                (If(sqliteIdentity, "INTEGER PRIMARY KEY AUTOINCREMENT", column.DeclaredType))
            ' The identity column gets neither NOT NULL nor DEFAULT, since its type clause already
            ' defines it.
            If Not sqliteIdentity Then
                If Not column.AllowNull Then sql &= " NOT NULL"
                If column.DefaultSql IsNot Nothing Then sql &= " DEFAULT " & column.DefaultSql
            End If
            definitions.Add(sql)
        Next
        ' The table-level clause is added for composite keys, or for a single key that is not
        ' autoincrement.
        If keyColumns.Count > 0 AndAlso Not (keyColumns.Count = 1 AndAlso keyColumns(0).IsAutoIncrement) Then definitions.Add("PRIMARY KEY (" & String.Join(",", keyColumns.Select(Function(column) LegacySqlite.QuoteIdentifier(column.Name))) & ")")
        Return "CREATE TABLE " & LegacySqlite.QuoteIdentifier(table.Name) & " (" & String.Join(",", definitions) & ")"
    End Function

    ''' <summary>
    ''' True only for the sole key column of its table when it is autoincrement and Integer or Long.
    ''' Those are the columns CreateTableSql declares as INTEGER PRIMARY KEY AUTOINCREMENT.
    ''' </summary>
    Private Function IsSqliteIdentity(table As LegacyTableSchema, column As LegacyColumnSchema) As Boolean
        Return table.Columns.Where(Function(item) item.IsPrimaryKey).Count() = 1 AndAlso column.IsPrimaryKey AndAlso column.IsAutoIncrement AndAlso (column.ClrType Is GetType(Integer) OrElse column.ClrType Is GetType(Long))
    End Function

    ''' <summary>
    ''' Copies every row through one parameterised insert and hashes each row as read from Access.
    ''' The combined hash goes into the report for VerifyTable to compare against.
    ''' </summary>
    Private Function CopyTable(source As OleDbConnection, destination As SQLiteConnection, transaction As SQLiteTransaction, schema As LegacyTableSchema) As LegacyMigrationTableReport
        Dim report = New LegacyMigrationTableReport With {.Name = schema.Name, .ColumnCount = schema.Columns.Count}
        ' Identity columns are reported as INTEGER, matching the type they are actually created
        ' with.
        report.Columns = schema.Columns.Select(Function(column) New LegacyMigrationColumnReport With {.Name = column.Name, .Ordinal = column.Ordinal, .SourceType = column.ClrType.FullName, .SqliteDeclaredType = If(IsSqliteIdentity(schema, column), "INTEGER", column.DeclaredType), .IsPrimaryKey = column.IsPrimaryKey, .IsAutoIncrement = column.IsAutoIncrement, .AllowNull = column.AllowNull, .DefaultSql = column.DefaultSql}).ToList()
        Dim hashes As New List(Of String)()
        Dim sourceColumns = String.Join(",", schema.Columns.Select(Function(column) AccessIdentifier(column.Name)))
        Dim destinationColumns = String.Join(",", schema.Columns.Select(Function(column) LegacySqlite.QuoteIdentifier(column.Name)))
        ' Parameters are named by ordinal, not column name, so column names never need escaping in
        ' parameter names.
        Dim parameters = String.Join(",", schema.Columns.Select(Function(column) "@p" & column.Ordinal.ToString(CultureInfo.InvariantCulture)))
        Using readCommand = New OleDbCommand("SELECT " & sourceColumns & " FROM " & AccessIdentifier(schema.Name), source)
            Using reader = readCommand.ExecuteReader()
                Using insert = New SQLiteCommand("INSERT INTO " & LegacySqlite.QuoteIdentifier(schema.Name) & " (" & destinationColumns & ") VALUES (" & parameters & ")", destination, transaction)
                    For Each column In schema.Columns
                        ' Parameters are added in column order, so Parameters(index) lines up with
                        ' values(index) from GetValues on the explicit column list.
                        insert.Parameters.Add(New SQLiteParameter("@p" & column.Ordinal.ToString(CultureInfo.InvariantCulture), ParameterType(column.ClrType)))
                    Next
                    Do While reader.Read()
                        Dim values(schema.Columns.Count - 1) As Object
                        reader.GetValues(values)
                        For index = 0 To values.Length - 1
                            ' Each value is passed as read, including DBNull, so nulls stay null
                            ' and autoincrement keys keep their original numbers.
                            insert.Parameters(index).Value = values(index)
                            If TypeOf values(index) Is Byte() Then report.BlobBytes += DirectCast(values(index), Byte()).Length
                        Next
                        insert.ExecuteNonQuery()
                        hashes.Add(RowHash(values, schema))
                        report.SourceRows += 1
                    Loop
                End Using
            End Using
        End Using
        report.SourceContentSha256 = CombineRowHashes(hashes)
        Return report
    End Function

    ''' <summary>
    ''' Must cover the same types as DeclaredType and RowHash. A type missing here throws during
    ''' copying, inside the load transaction.
    ''' </summary>
    Private Function ParameterType(type As Type) As DbType
        If type Is GetType(String) Then Return DbType.String
        If type Is GetType(Integer) Then Return DbType.Int32
        If type Is GetType(Long) Then Return DbType.Int64
        If type Is GetType(Short) Then Return DbType.Int16
        If type Is GetType(Byte) Then Return DbType.Byte
        If type Is GetType(Double) Then Return DbType.Double
        If type Is GetType(Single) Then Return DbType.Single
        If type Is GetType(Boolean) Then Return DbType.Boolean
        If type Is GetType(Date) Then Return DbType.DateTime
        If type Is GetType(Byte()) Then Return DbType.Binary
        If type Is GetType(Guid) Then Return DbType.Guid
        If type Is GetType(Decimal) Then Return DbType.Decimal
        Throw New NotSupportedException(type.FullName)
    End Function

    ''' <summary>
    ''' Re-reads a table from SQLite with SELECT * and checks that column count, names and order
    ''' match the schema. It records the provider type SQLite returns for each column. Verification
    ''' passes only when row count and combined content hash both match the Access side, and
    ''' otherwise throws.
    ''' </summary>
    Private Sub VerifyTable(destination As SQLiteConnection, schema As LegacyTableSchema, report As LegacyMigrationTableReport)
        Dim hashes As New List(Of String)()
        Using command = New SQLiteCommand("SELECT * FROM " & LegacySqlite.QuoteIdentifier(schema.Name), destination)
            Using reader = command.ExecuteReader()
                If reader.FieldCount <> schema.Columns.Count Then Throw New InvalidDataException("Cambió el número de columnas de " & schema.Name)
                For ordinal = 0 To reader.FieldCount - 1
                    If Not String.Equals(reader.GetName(ordinal), schema.Columns(ordinal).Name, StringComparison.Ordinal) Then Throw New InvalidDataException("Cambió el orden o el nombre de las columnas de " & schema.Name)
                    report.Columns(ordinal).SqliteProviderType = reader.GetFieldType(ordinal).FullName
                Next
                Do While reader.Read()
                    Dim values(schema.Columns.Count - 1) As Object
                    reader.GetValues(values)
                    ' Values come back in SQLite's own types but are hashed through the source
                    ' column type. Example: an Access Integer 5 read back as Int64 5 is written as
                    ' Int32 5 and hashes the same.
                    hashes.Add(RowHash(values, schema))
                    report.SqliteRows += 1
                Loop
            End Using
        End Using
        report.SqliteContentSha256 = CombineRowHashes(hashes)
        report.Verified = report.SourceRows = report.SqliteRows AndAlso String.Equals(report.SourceContentSha256, report.SqliteContentSha256, StringComparison.Ordinal)
        If Not report.Verified Then Throw New InvalidDataException("No coincide el contenido migrado de " & schema.Name & ". Se conserva Access y no se publica SQLite.")
    End Sub

    ''' <summary>
    ''' Hashes one row in a fixed binary layout. The layout is the value count, then for each value
    ''' a null marker (0 or 1), the source type name and the value in a type-specific encoding. This
    ''' keeps null distinct from an empty string, and makes values from either provider comparable.
    ''' </summary>
    Private Function RowHash(values() As Object, schema As LegacyTableSchema) As String
        Using memory = New MemoryStream()
            ' leaveOpen True keeps the MemoryStream usable after the writer is disposed, which
            ' flushes it before the hash is taken.
            Using writer = New BinaryWriter(memory, New UTF8Encoding(False), True)
                writer.Write(values.Length)
                For index = 0 To values.Length - 1
                    Dim value = values(index)
                    If value Is Nothing OrElse value Is DBNull.Value Then
                        writer.Write(CByte(0))
                        Continue For
                    End If
                    writer.Write(CByte(1))
                    Dim type = schema.Columns(index).ClrType
                    writer.Write(type.FullName)
                    If type Is GetType(String) Then
                        writer.Write(Convert.ToString(value, CultureInfo.InvariantCulture))
                    ElseIf type Is GetType(Byte()) Then
                        Dim bytes = DirectCast(value, Byte())
                        writer.Write(bytes.Length)
                        writer.Write(bytes)
                    ElseIf type Is GetType(Integer) Then
                        writer.Write(Convert.ToInt32(value, CultureInfo.InvariantCulture))
                    ElseIf type Is GetType(Long) Then
                        writer.Write(Convert.ToInt64(value, CultureInfo.InvariantCulture))
                    ElseIf type Is GetType(Short) Then
                        writer.Write(Convert.ToInt16(value, CultureInfo.InvariantCulture))
                    ElseIf type Is GetType(Byte) Then
                        writer.Write(Convert.ToByte(value, CultureInfo.InvariantCulture))
                    ElseIf type Is GetType(Double) Then
                        writer.Write(Convert.ToDouble(value, CultureInfo.InvariantCulture))
                    ElseIf type Is GetType(Single) Then
                        writer.Write(Convert.ToSingle(value, CultureInfo.InvariantCulture))
                    ElseIf type Is GetType(Boolean) Then
                        writer.Write(Convert.ToBoolean(value, CultureInfo.InvariantCulture))
                    ElseIf type Is GetType(Date) Then
                        ' Dates are compared by ticks, so text formatting on either side cannot
                        ' affect the hash.
                        writer.Write(Convert.ToDateTime(value, CultureInfo.InvariantCulture).Ticks)
                    ElseIf type Is GetType(Decimal) Then
                        ' G29 drops trailing zeros, so 1.50 and 1.5 hash alike if the scale
                        ' differs after the round trip.
                        writer.Write(Convert.ToDecimal(value, CultureInfo.InvariantCulture).ToString("G29", CultureInfo.InvariantCulture))
                    ElseIf type Is GetType(Guid) Then
                        ' Accepts either a Guid or its text form and hashes the 16-byte value, so
                        ' the two representations compare equal.
                        writer.Write(If(TypeOf value Is Guid, DirectCast(value, Guid), Guid.Parse(Convert.ToString(value, CultureInfo.InvariantCulture))).ToByteArray())
                    Else
                        Throw New NotSupportedException(type.FullName)
                    End If
                Next
            End Using
            memory.Position = 0
            Using sha = SHA256.Create()
                Return Hex(sha.ComputeHash(memory))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Sorting makes the result independent of row order. Duplicate rows stay in the list, so two
    ''' equal rows differ from one. Each hash is followed by a newline before being fed to SHA-256.
    ''' An empty table hashes the empty input.
    ''' </summary>
    Private Function CombineRowHashes(hashes As List(Of String)) As String
        hashes.Sort(StringComparer.Ordinal)
        Using sha = SHA256.Create()
            For Each hash As String In hashes
                Dim bytes = Encoding.ASCII.GetBytes(hash & Convert.ToChar(10))
                sha.TransformBlock(bytes, 0, bytes.Length, bytes, 0)
            Next
            sha.TransformFinalBlock(New Byte() {}, 0, 0)
            Return Hex(sha.Hash)
        End Using
    End Function

    Private Sub WriteProvenance(connection As SQLiteConnection, transaction As SQLiteTransaction, report As LegacyMigrationReport)
        ' Fails if the table already exists. That cannot happen within a run, because the file is
        ' freshly created.
        Using create = New SQLiteCommand("CREATE TABLE __legacy_migration (source_sha256 TEXT NOT NULL, created_utc TEXT NOT NULL, source_path TEXT NOT NULL, content_report_json TEXT NOT NULL)", connection, transaction)
            create.ExecuteNonQuery()
        End Using
        Using insert = New SQLiteCommand("INSERT INTO __legacy_migration VALUES (@hash,@utc,@path,@json)", connection, transaction)
            insert.Parameters.AddWithValue("@hash", report.SourceSha256)
            insert.Parameters.AddWithValue("@utc", report.CreatedUtc)
            insert.Parameters.AddWithValue("@path", report.SourcePath)
            ' Only the per-table reports go into the row. The full report is written as a separate
            ' JSON file at publication.
            insert.Parameters.AddWithValue("@json", New JavaScriptSerializer() With {.MaxJsonLength = Int32.MaxValue}.Serialize(report.Tables))
            insert.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Example: the name a]b becomes [a]]b], because a closing bracket inside the name is doubled.
    ''' </summary>
    Private Function AccessIdentifier(name As String) As String
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

    Private Function Hex(bytes() As Byte) As String
        ' BitConverter gives "AB-CD", which becomes "abcd".
        Return BitConverter.ToString(bytes).Replace("-", "").ToLowerInvariant()
    End Function

End Module
