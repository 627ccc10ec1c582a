Imports System.Data.SQLite
Imports System.Globalization

Public Class nuevaViscosidad

    Private Sub nuevaViscosidad_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If ComboBox1.SelectedIndex < 0 Then ComboBox1.SelectedIndex = 0
    End Sub

    ' Equation 1 (index 0) shows pcbE1, equation 2 pcbE2 and equation 3 pcbE3.
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        pcbE1.Visible = ComboBox1.SelectedIndex = 0
        pcbE2.Visible = ComboBox1.SelectedIndex = 1
        pcbE3.Visible = ComboBox1.SelectedIndex = 2
    End Sub

    Private Sub btnVolver_Click(sender As Object, e As EventArgs) Handles btnVolver.Click
        Me.Close()
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If txtNombre.Text.Trim() = "" Then
            MessageBox.Show("Debe introducir el nombre del fluido", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' The row is stored as the readers take it (cPar_metrosDifusi_n.vb, verViscosidad.vb):
        ' 1 name, 2-5 A to D and 6-7 minimum and maximum temperature as text with a decimal
        ' comma, 8 equation number 0-2, 9 base as the Spanish caption the equations compare with.
        Dim valores As New List(Of Object) From {txtNombre.Text.Trim()}
        For Each campo In New TextBox() {txtA, txtB, txtC, txtD, txtT_min, txtT_max}
            Dim texto = campo.Text.Trim().Replace(".", ",")
            ' C and D are used only by equation 3; left empty for the others they are stored as 0.
            If texto = "" AndAlso (campo Is txtC OrElse campo Is txtD) AndAlso ComboBox1.SelectedIndex < 2 Then texto = "0"
            If Not Double.TryParse(texto, NumberStyles.Float, CultureInfo.CreateSpecificCulture("es-ES"), Nothing) Then
                MessageBox.Show("Debe introducir un número en cada constante y en el rango de temperaturas", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                campo.Focus()
                Exit Sub
            End If
            valores.Add(texto)
        Next
        valores.Add(Math.Max(ComboBox1.SelectedIndex, 0))
        valores.Add(If(rbtBd.Checked, "Base decimal", "Base neperiana"))

        Dim nueva As New DataTable
        Try
            Using conexion = LegacySqlite.OpenConnection(LegacyEnvironment.DatabasePath)
                ' Columns 1 to 9 are taken by position, with the names the table has.
                Dim columnas As New List(Of String)
                Using lector = New SQLiteCommand("SELECT * FROM Viscosidad LIMIT 0", conexion).ExecuteReader()
                    For i = 1 To 9 : columnas.Add(LegacySqlite.QuoteIdentifier(lector.GetName(i))) : Next
                End Using
                Using insertar As New SQLiteCommand("INSERT INTO Viscosidad (" & String.Join(", ", columnas) & ") VALUES (@v1, @v2, @v3, @v4, @v5, @v6, @v7, @v8, @v9)", conexion)
                    For i = 0 To 8 : insertar.Parameters.AddWithValue("@v" & (i + 1), valores(i)) : Next
                    insertar.ExecuteNonQuery()
                End Using
                Using leer As New SQLiteDataAdapter("SELECT * FROM Viscosidad WHERE rowid = last_insert_rowid()", conexion)
                    leer.Fill(nueva)
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End Try

        ' Open catalogues reload; open diffusion windows get the new fluid at the end of their
        ' list, so the rows already there keep their positions in the combo.
        For Each ventana In Application.OpenForms.OfType(Of _Viscosidades)().ToList()
            ventana.cargar_viscosidades()
        Next
        For Each ventana In Application.OpenForms.OfType(Of parámetrosDifusion)().ToList()
            Dim fluidos = TryCast(ventana.cbxFluido.DataSource, DataTable)
            If fluidos IsNot Nothing Then fluidos.Merge(nueva)
        Next
        Me.Close()
    End Sub

    ''' <summary>
    ''' Column 3 of each Lengua row names the control and column 5 holds its text; "me" is the
    ''' caption. The equation names follow My.Settings.Idioma: 1 Spanish, 2 English, 3 German.
    ''' </summary>
    Public Sub renombreObjetosIdioma(ByVal Idioma As Integer)
        For Each row As DataRow In moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Me.Name).Rows
            Dim nombre As String = Trim(row(3))
            Dim encontrados = Me.Controls.Find(nombre, True)
            If nombre = "me" Then
                Me.Text = Trim(row(5))
            ElseIf encontrados.Length = 1 AndAlso Not TypeOf encontrados(0) Is TextBox AndAlso Not TypeOf encontrados(0) Is ComboBox Then
                encontrados(0).Text = Trim(row(5))
            End If
        Next
        Dim palabra = If(Idioma = 2, "Equation ", If(Idioma = 3, "Gleichung ", "Ecuación "))
        For i = 0 To 2 : ComboBox1.Items(i) = palabra & (i + 1) : Next
    End Sub
End Class
