Imports System.Data.OleDb
Imports System.Data.SQLite
Imports MySql.Data
Imports MySql.Data.MySqlClient

''' <summary>
''' Form that reads one spreadsheet of interface texts and appends its contents to the local SQLite
''' table lengua. Load fills one DataTable per sheet into odsoledb, and Guardar turns each sheet row
''' into three lengua rows, one per language. Saving is append-only: nothing here deletes or matches
''' existing lengua rows, so saving the same file twice stores every text twice.
''' </summary>
Public Class CargarIdiomas
    ''' <summary>
    ''' Holds the Jet OLE DB connection string that Load builds from the chosen path; it stays
    ''' Nothing when the file dialog is cancelled.
    ''' </summary>
    Dim _Conexion As String
    ''' <summary>
    ''' Full path of the workbook picked in Load; it is read only to build _Conexion.
    ''' </summary>
    Dim _Archivo As String

    ''' <summary>
    ''' A single connection shared by all twenty sheet adapters, created in Load only after a file
    ''' is chosen. Until then it stays Nothing, which is why the Finally in Load checks it before
    ''' closing.
    ''' </summary>
    Dim oConexionoledb As OleDbConnection
    ''' <summary>
    ''' Adapter N is built over sqlqueryoledbN and fills the DataSet table named "N". Keeping
    ''' number, query and table name aligned is what lets Guardar choose the right screen tag for
    ''' each sheet.
    ''' </summary>
    Dim odaoledb1 As OleDbDataAdapter
    Dim odaoledb2 As OleDbDataAdapter
    Dim odaoledb3 As OleDbDataAdapter
    Dim odaoledb4 As OleDbDataAdapter
    Dim odaoledb5 As OleDbDataAdapter
    Dim odaoledb6 As OleDbDataAdapter
    Dim odaoledb7 As OleDbDataAdapter
    Dim odaoledb8 As OleDbDataAdapter
    Dim odaoledb9 As OleDbDataAdapter
    Dim odaoledb10 As OleDbDataAdapter
    Dim odaoledb11 As OleDbDataAdapter
    Dim odaoledb12 As OleDbDataAdapter
    Dim odaoledb13 As OleDbDataAdapter
    Dim odaoledb14 As OleDbDataAdapter
    Dim odaoledb15 As OleDbDataAdapter
    Dim odaoledb16 As OleDbDataAdapter
    Dim odaoledb17 As OleDbDataAdapter
    Dim odaoledb18 As OleDbDataAdapter
    Dim odaoledb19 As OleDbDataAdapter
    Dim odaoledb20 As OleDbDataAdapter

    ''' <summary>
    ''' Receives one DataTable per sheet, named "1" to "20". The grid displays it and Guardar
    ''' iterates its Tables, so whatever Load managed to fill before an error is exactly what
    ''' Guardar will save.
    ''' </summary>
    Dim odsoledb As New DataSet

    Dim oConexionSQl As MySqlConnection

    ''' <summary>
    ''' Each query names a worksheet tab; the trailing $ is how Jet addresses a whole sheet. The tab
    ''' names in the workbook must match exactly, or the matching Fill throws.
    ''' </summary>
    Dim sqlqueryoledb1 As String = "Select * from [Form1$]"
    Dim sqlqueryoledb2 As String = "Select * from [AjusteGrafica$]"
    Dim sqlqueryoledb3 As String = "Select * from [Difusion$]"
    Dim sqlqueryoledb4 As String = "Select * from [ConfAplica$]"
    Dim sqlqueryoledb5 As String = "Select * from [SelecCarpetas$]"
    Dim sqlqueryoledb6 As String = "Select * from [NombreUsuario$]"
    Dim sqlqueryoledb7 As String = "Select * from [NuevaViscosidad$]"
    Dim sqlqueryoledb8 As String = "Select * from [NuevoNucleo$]"
    Dim sqlqueryoledb9 As String = "Select * from [NuevoPatron$]"
    Dim sqlqueryoledb10 As String = "Select * from [NuevaSecuencia$]"
    Dim sqlqueryoledb11 As String = "Select * from [GestionDatos$]"
    Dim sqlqueryoledb12 As String = "Select * from [MisPath$]"
    Dim sqlqueryoledb13 As String = "Select * from [MisSecuencias$]"
    Dim sqlqueryoledb14 As String = "Select * from [Nucleos$]"
    Dim sqlqueryoledb15 As String = "Select * from [Patrones$]"
    Dim sqlqueryoledb16 As String = "Select * from [Proyectos$]"
    Dim sqlqueryoledb17 As String = "Select * from [Viscosidades$]"
    Dim sqlqueryoledb18 As String = "Select * from [gestionProyectos$]"
    Dim sqlqueryoledb19 As String = "Select * from [verPatron$]"
    Dim sqlqueryoledb20 As String = "Select * from [verViscosidad$]"

    ''' <summary>
    ''' Built once, when the form instance is constructed, from the My.Settings values current at
    ''' that moment. Later changes to those settings do not reach this string for the same form
    ''' instance.
    ''' </summary>
    Dim servidor_mysql As String = "Server=" & My.Settings.Host & ";Database=" & My.Settings.BBDD & ";" &
                                   "Uid=" & My.Settings.Usuario & ";Pwd=" & My.Settings.Contrasena & ";"

    Dim odasql1 As MySqlDataAdapter

    Dim odcsql1 As MySqlCommandBuilder

    ''' <summary>
    ''' The command builder derives the INSERT used by Update from the columns this select returns.
    ''' Fill also loads the whole existing lengua table into memory.
    ''' </summary>
    Dim sqlquery1 As String = "Select * from lengua"
    ''' <summary>
    ''' Recreated on every Guardar click over sqlquery1, so each click starts with a fresh adapter
    ''' and command builder bound to a new connection.
    ''' </summary>
    Dim odaMSSQL As SQLiteDataAdapter
    Dim odcbMSSQL As SQLiteCommandBuilder
    ''' <summary>
    ''' A new connection is assigned per click in Guardar and closed in its Finally. It is not kept
    ''' open between clicks.
    ''' </summary>
    Dim oConexionMSSQL As SQLiteConnection
    ''' <summary>
    ''' This is a field, so it keeps its rows between clicks. A second Fill on a later click reloads
    ''' the table into it.
    ''' </summary>
    Dim odtMSSQL As New DataTable

    ''' <summary>
    ''' Asks for the workbook before the form is shown and loads all twenty sheets. Only a legacy
    ''' .xls (Excel 8.0) file can be opened through this provider.
    ''' </summary>
    Private Sub CargarIdiomas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The Try covers both the dialog and the twenty fills, so a bad path, a wrong file type or
        ' a missing sheet ends as a message box rather than an unhandled exception.
        Try
            ' On Cancel nothing is loaded. odsoledb then has no tables, and Guardar writes no
            ' rows.
            If (OpenFileDialog1.ShowDialog() <> DialogResult.Cancel) Then
                ' Only the path is taken from the dialog. Nothing checks the extension here; a
                ' file the Jet provider cannot read fails at Open below.
                _Archivo = OpenFileDialog1.FileName
                ' HDR=YES makes the first sheet row the header, so texts start on the second row.
                ' Columns are still read by position, not by header name. Jet is available only to
                ' 32-bit processes. Without IMEX=1, Jet picks each column's type from its first
                ' rows and reads cells of another type as null.
                _Conexion = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _Archivo & ";Extended Properties=""Excel 8.0;HDR=YES"""
                ' Creating the connection does not open it or touch the file, so errors in the
                ' path or the file format first appear at Open.
                oConexionoledb = New OleDbConnection(_Conexion)
                ' Each adapter is paired with its query and the shared connection. No SELECT runs
                ' until Fill is called.
                odaoledb1 = New OleDbDataAdapter(sqlqueryoledb1, oConexionoledb)
                odaoledb2 = New OleDbDataAdapter(sqlqueryoledb2, oConexionoledb)
                odaoledb3 = New OleDbDataAdapter(sqlqueryoledb3, oConexionoledb)
                odaoledb4 = New OleDbDataAdapter(sqlqueryoledb4, oConexionoledb)
                odaoledb5 = New OleDbDataAdapter(sqlqueryoledb5, oConexionoledb)
                odaoledb6 = New OleDbDataAdapter(sqlqueryoledb6, oConexionoledb)
                odaoledb7 = New OleDbDataAdapter(sqlqueryoledb7, oConexionoledb)
                odaoledb8 = New OleDbDataAdapter(sqlqueryoledb8, oConexionoledb)
                odaoledb9 = New OleDbDataAdapter(sqlqueryoledb9, oConexionoledb)
                odaoledb10 = New OleDbDataAdapter(sqlqueryoledb10, oConexionoledb)
                odaoledb11 = New OleDbDataAdapter(sqlqueryoledb11, oConexionoledb)
                odaoledb12 = New OleDbDataAdapter(sqlqueryoledb12, oConexionoledb)
                odaoledb13 = New OleDbDataAdapter(sqlqueryoledb13, oConexionoledb)
                odaoledb14 = New OleDbDataAdapter(sqlqueryoledb14, oConexionoledb)
                odaoledb15 = New OleDbDataAdapter(sqlqueryoledb15, oConexionoledb)
                odaoledb16 = New OleDbDataAdapter(sqlqueryoledb16, oConexionoledb)
                odaoledb17 = New OleDbDataAdapter(sqlqueryoledb17, oConexionoledb)
                odaoledb18 = New OleDbDataAdapter(sqlqueryoledb18, oConexionoledb)
                odaoledb19 = New OleDbDataAdapter(sqlqueryoledb19, oConexionoledb)
                odaoledb20 = New OleDbDataAdapter(sqlqueryoledb20, oConexionoledb)

                ' Opened once so all twenty fills share one connection instead of each Fill
                ' opening and closing it.
                oConexionoledb.Open()
                ' The table names "1" to "20" are the keys Guardar uses to choose the screen tag,
                ' so they must stay in step with the queries above. A missing sheet throws here;
                ' the sheets after it are not loaded, and the message is shown by the Catch below.
                odaoledb1.Fill(odsoledb, "1")
                odaoledb2.Fill(odsoledb, "2")
                odaoledb3.Fill(odsoledb, "3")
                odaoledb4.Fill(odsoledb, "4")
                odaoledb5.Fill(odsoledb, "5")
                odaoledb6.Fill(odsoledb, "6")
                odaoledb7.Fill(odsoledb, "7")
                odaoledb8.Fill(odsoledb, "8")
                odaoledb9.Fill(odsoledb, "9")
                odaoledb10.Fill(odsoledb, "10")
                odaoledb11.Fill(odsoledb, "11")
                odaoledb12.Fill(odsoledb, "12")
                odaoledb13.Fill(odsoledb, "13")
                odaoledb14.Fill(odsoledb, "14")
                odaoledb15.Fill(odsoledb, "15")
                odaoledb16.Fill(odsoledb, "16")
                odaoledb17.Fill(odsoledb, "17")
                odaoledb18.Fill(odsoledb, "18")
                odaoledb19.Fill(odsoledb, "19")
                odaoledb20.Fill(odsoledb, "20")
                ' Closed as soon as the last sheet is read. The Finally closes it again on every
                ' path, and closing an already closed OleDbConnection does nothing.
                oConexionoledb.Close()

                ' Only sheet 1 is shown; the other nineteen are held in odsoledb for saving.
                DataGridView1.DataSource = odsoledb
                DataGridView1.DataMember = "1"
            End If
        Catch ex As Exception
            ' After the message the form still opens. Tables filled before the failing sheet
            ' remain in odsoledb, and Guardar will save just those. If the failure came before
            ' sheet 1 was bound, the grid stays empty.
            MessageBox.Show(ex.Message)
        Finally
            ' On Cancel the connection was never created and is still Nothing, so the check avoids
            ' a null reference. On success or failure it closes whatever was opened.
            If oConexionoledb IsNot Nothing Then oConexionoledb.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Appends three lengua rows for every row of every loaded sheet. Example: a sheet with 5 rows
    ''' adds 15 rows, 5 for each of languages 1, 2 and 3. There is no Catch here, so an exception
    ''' escapes the handler. Rows already sent by earlier Update calls stay in the database.
    ''' </summary>
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        System.Configuration.ConfigurationManager.ConnectionStrings.GetEnumerator()
        ' The connection string points at the local SQLite database at
        ' LegacyEnvironment.DatabasePath. The lengua rows are written there, not to the server
        ' described by servidor_mysql.
        Dim sConexionMSSQL As String = LegacySqlite.ConnectionString(LegacyEnvironment.DatabasePath, False, True)
        ' Created before the Try, so the Finally can always close it. A failure in building the
        ' string or the connection leaves nothing to close and escapes directly.
        oConexionMSSQL = New SQLiteConnection(sConexionMSSQL)
        ' Try with only a Finally. Any exception from Fill, a missing sheet column or an Update
        ' leaves the handler after closing the connection, and the rows inserted before it stay
        ' stored.
        Try
        ' The adapter's SELECT returns all lengua columns, and that column list is what the
        ' command builder uses for the INSERT statement.
        odaMSSQL = New SQLiteDataAdapter(sqlquery1, oConexionMSSQL)
        ' Must exist before the first Update, which uses the INSERT it generates.
        odcbMSSQL = New SQLiteCommandBuilder(odaMSSQL)
        ' Opened explicitly so Fill and every later Update reuse the same open connection. Each
        ' adapter call would otherwise open and close it again.
        oConexionMSSQL.Open()
        ' Fill gives odtMSSQL its columns. Without it NewRow would return a row with no columns,
        ' and dr1(1) would throw.
        odaMSSQL.Fill(odtMSSQL)

        Dim odtOLEDB As New DataTable

        ' Tables come back in fill order, so rows reach the database sheet by sheet. Within a
        ' sheet, all language 1 rows go first, then language 2, then language 3.
        For Each dt As DataTable In odsoledb.Tables
            ' Every sheet needs at least five columns (0 to 4), since dr(4) is read. lengua needs
            ' at least six. Column 0 of the sheet is never read, and column 0 of lengua is never
            ' set here.
            If dt.TableName = "1" Then
                ' Worked example: a sheet row with cells (x, A, B, C, D) yields three lengua rows,
                ' (1, Form1, A, B, B), (2, Form1, A, B, C) and (3, Form1, A, B, D). Each of the
                ' three passes walks the sheet rows in order, and a sheet with only its header row
                ' adds nothing.
                For Each dr As DataRow In dt.Rows
                    ' NewRow gives a detached row with odtMSSQL's columns, all unset, so lengua
                    ' column 0 is left to the default the database supplies for it.
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    ' Columns written: 1 = language number (1, 2 or 3), 2 = screen tag, 3 = sheet
                    ' column 1, 4 = sheet column 2, 5 = the text. Sheet columns 2, 3 and 4 supply
                    ' the text for languages 1, 2 and 3.
                    dr1(1) = 1
                    dr1(2) = "Form1"
                    ' Sheet columns 1 and 2 are copied unchanged into lengua columns 3 and 4 for
                    ' all three languages. The three rows from one sheet row therefore differ only
                    ' in the language number and the text.
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    ' Language 1 takes its text from sheet column 2, the same value already
                    ' written to lengua column 4.
                    dr1(5) = dr(2)
                    ' Rows.Add attaches the row with state Added. If an exception escapes before
                    ' the next Update, that row stays pending in the field odtMSSQL, and the first
                    ' Update of a later click sends it along with that click's rows.
                    odtMSSQL.Rows.Add(dr1)
                    ' Update sends every row still marked Added in odtMSSQL, so calling it after
                    ' each Add writes that row immediately. Empty cells arrive as DBNull and are
                    ' passed on unchanged.
                    odaMSSQL.Update(odtMSSQL)
                Next

                ' The second pass reads the same sheet rows again from the start. This is why all
                ' language 1 rows of a sheet are written before any language 2 row.
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "Form1"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    ' Language 2 takes its text from sheet column 3.
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "Form1"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    ' Language 3 reads sheet column 4. A sheet with only four columns throws here,
                    ' on the first row of this pass, after all its language 1 and 2 rows have
                    ' already been inserted.
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' The screen tag written is not always the sheet name. The tag, not the sheet name, is
            ' what ends up in lengua column 2.
            If dt.TableName = "2" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "ajusteGrafica"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "ajusteGrafica"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "ajusteGrafica"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "3" is filled from the Difusion sheet by sqlqueryoledb3.
            If dt.TableName = "3" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    ' Rows from the Difusion sheet are stored under the tag parámetrosDifusion.
                    dr1(2) = "parámetrosDifusion"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "parámetrosDifusion"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "parámetrosDifusion"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "4" comes from the ConfAplica sheet and is stored under the longer tag
            ' ConfiguracionAplicacion.
            If dt.TableName = "4" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "ConfiguracionAplicacion"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "ConfiguracionAplicacion"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "ConfiguracionAplicacion"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "5" comes from the SelecCarpetas sheet and is stored under
            ' seleccionarCarpetas.
            If dt.TableName = "5" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "seleccionarCarpetas"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "seleccionarCarpetas"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "seleccionarCarpetas"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            If dt.TableName = "6" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    ' Rows from the NombreUsuario sheet are stored under the tag inicioSesión.
                    dr1(2) = "inicioSesión"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "inicioSesión"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "inicioSesión"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "7" comes from NuevaViscosidad. The tag differs from the sheet name only in
            ' its first letter.
            If dt.TableName = "7" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "nuevaViscosidad"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "nuevaViscosidad"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "nuevaViscosidad"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "8" comes from NuevoNucleo and is stored under nuevoNucleo.
            If dt.TableName = "8" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "nuevoNucleo"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "nuevoNucleo"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "nuevoNucleo"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "9" comes from NuevoPatron and is stored under nuevoPatron.
            If dt.TableName = "9" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "nuevoPatron"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "nuevoPatron"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "nuevoPatron"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "10" comes from the NuevaSecuencia sheet but is stored under the tag
            ' secuenciasPropias.
            If dt.TableName = "10" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "secuenciasPropias"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "secuenciasPropias"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "secuenciasPropias"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "11" comes from GestionDatos. Its tag begins with an underscore, as do those
            ' of tables 12 to 17.
            If dt.TableName = "11" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "_gestionDatos"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "_gestionDatos"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "_gestionDatos"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "12" comes from the MisPath sheet and is stored under _Mispaths.
            If dt.TableName = "12" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "_Mispaths"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "_Mispaths"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    ' No Update in this loop. These rows stay Added and are sent by the first
                    ' Update in the next loop, before any language 3 row.
                    odtMSSQL.Rows.Add(dr1)
                Next

                ' The first Update in this pass inserts every pending language 2 row plus this
                ' row. For a sheet of 4 rows it sends 5 rows, then 1 row per Update after that. If
                ' dr(4) throws on the first row, the language 2 rows are never sent in this click
                ' and remain Added in odtMSSQL.
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "_Mispaths"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "13" comes from the MisSecuencias sheet and is stored under _Missecuencias.
            If dt.TableName = "13" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "_Missecuencias"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "_Missecuencias"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "_Missecuencias"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "14" comes from the Nucleos sheet and is stored under _Nucleos.
            If dt.TableName = "14" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "_Nucleos"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    ' No Update in this loop. These language 1 rows are sent together with the
                    ' first language 2 row by the Update in the next loop.
                    odtMSSQL.Rows.Add(dr1)
                Next

                ' For a sheet of 3 rows, the first Update here inserts 4 rows: the 3 pending
                ' language 1 rows, then this row. If reading dr(3) throws on the first row, none
                ' of the language 1 rows of this sheet are written in this click.
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "_Nucleos"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "_Nucleos"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "15" comes from the Patrones sheet and is stored under _Patrones.
            If dt.TableName = "15" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "_Patrones"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "_Patrones"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    ' No Update in this loop. These rows are sent by the first Update in the
                    ' language 3 loop below.
                    odtMSSQL.Rows.Add(dr1)
                Next

                ' For a sheet of n rows, the first Update in this pass sends n + 1 rows, in the
                ' order they were added. A missing column 4 throws before any Update here, so the
                ' pending language 2 rows stay unsent for this click.
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "_Patrones"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "16" comes from the Proyectos sheet and is stored under _Proyectos.
            If dt.TableName = "16" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "_Proyectos"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "_Proyectos"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "_Proyectos"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "17" comes from the Viscosidades sheet and is stored under _Viscosidades.
            If dt.TableName = "17" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "_Viscosidades"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "_Viscosidades"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "_Viscosidades"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "18" comes from gestionProyectos. Here, and for tables 19 and 20, the tag
            ' equals the sheet name exactly.
            If dt.TableName = "18" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "gestionProyectos"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "gestionProyectos"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "gestionProyectos"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "19" comes from the verPatron sheet, stored under the same name.
            If dt.TableName = "19" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "verPatron"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "verPatron"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "verPatron"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If

            ' Table "20" comes from verViscosidad, the last sheet, so its rows are the last ones
            ' written on a full save.
            If dt.TableName = "20" Then
                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 1
                    dr1(2) = "verViscosidad"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(2)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 2
                    dr1(2) = "verViscosidad"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(3)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next

                For Each dr As DataRow In dt.Rows
                    Dim dr1 As DataRow = odtMSSQL.NewRow
                    dr1(1) = 3
                    dr1(2) = "verViscosidad"
                    dr1(3) = dr(1)
                    dr1(4) = dr(2)
                    dr1(5) = dr(4)
                    odtMSSQL.Rows.Add(dr1)
                    odaMSSQL.Update(odtMSSQL)
                Next
            End If
        Next
        ' Reached both when every Update succeeded and when an exception above escapes.
        Finally
            ' Closes the connection opened for Fill and Update. Closing an unopened connection,
            ' after a failure at Open, does nothing. Rows already inserted stay stored, and any
            ' rows still pending stay in odtMSSQL.
            oConexionMSSQL.Close()
        End Try
    End Sub
End Class
