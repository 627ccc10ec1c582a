Imports System.Data.SQLite

Public Class nuevoNucleo
    ''' <summary>
    ''' Its select text lets the command builder on the next line generate the INSERT that Update
    ''' uses, so the table's columns decide what gets saved.
    ''' </summary>
    Dim oda_Nucleos As SQLiteDataAdapter
    Dim odc_Nucelos As SQLiteCommandBuilder
    Dim miConexion As String
    Dim oConexion As New SQLiteConnection
    Dim sqlNucleos As String = "Select * from Nucleos"

    Dim pathaplicacion As String
    Dim odt_Nucleos As New DataTable

    ''' <summary>
    ''' Filling odt_Nucleos here gives it the Nucleos column layout, which NewRow and the column
    ''' positions 1 and 2 in btnAceptar_Click depend on.
    ''' </summary>
    Private Sub nuevoNucleo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        pathaplicacion = LegacyEnvironment.DatabasePath
        miConexion = LegacySqlite.ConnectionString(pathaplicacion, False, True)
        oConexion.ConnectionString = miConexion

        oda_Nucleos = New SQLiteDataAdapter(sqlNucleos, oConexion)
        odc_Nucelos = New SQLiteCommandBuilder(oda_Nucleos)

        oConexion.Open()
        ' The connection is closed even if Fill throws.
        Try
            oda_Nucleos.Fill(odt_Nucleos)
        Finally
            oConexion.Close()
        End Try
    End Sub

    Private Sub btnVolver_Click(sender As Object, e As EventArgs) Handles btnVolver.Click
        Me.Close()
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Non-numeric text never reaches the database; only the message is shown.
        If IsNumeric(txtCte.Text) Then
            Dim newFila As DataRow

            oConexion.Open()

            newFila = odt_Nucleos.NewRow

            ' Column 0 is not set here and is left to the table or database.
            newFila.Item(1) = txtNombre.Text.ToUpper
            Dim txt As String
            Dim dec() As String
            ' A period is swapped for a comma, so "42.58" is stored as "42,58"; text without a
            ' period is stored as typed.
            dec = txtCte.Text.Split("."c)
            If dec.Length > 1 Then
                txt = dec(0) + "," + dec(1)
                newFila.Item(2) = txt
            Else
                newFila.Item(2) = txtCte.Text
            End If

            odt_Nucleos.Rows.Add(newFila)

            Try
                oda_Nucleos.Update(odt_Nucleos)
            Catch
                ' Undoing the added row keeps odt_Nucleos matching the database before the error
                ' is passed on.
                odt_Nucleos.RejectChanges()
                Throw
            Finally
                oConexion.Close()
            End Try
            ' The owner can be either form type; a failed cast is swallowed, so only the matching
            ' owner reloads its list.
            Try
                CType(Me.Owner, nuevoPatron).recargarNucleo()
            Catch ex As Exception

            End Try

            Try
                CType(Me.Owner, _Nucleos).Cargar_Nucleos()
            Catch ex As Exception

            End Try

            Me.Close()
        Else
            MessageBox.Show("Debe introducir un número en la constante giromagnética", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub


    ''' <summary>
    ''' Each row names a control in column 3 and its text in column 5; "me" sets the window caption,
    ''' and rows naming other controls are ignored.
    ''' </summary>
    Sub renombreObjetosIdioma(Idioma As Integer)


        Dim tabla As New DataTable
        tabla = moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Me.Name)
        For Each r As DataRow In tabla.Rows
            If Label1.Name = Trim(r(3)) Then
                Dim tex As String = Trim(r(5))
                Label1.Text = tex
            End If


            If btnVolver.Name = Trim(r(3)) Then
                Dim tex As String = Trim(r(5))
                btnVolver.Text = tex
            End If
            If btnAceptar.Name = Trim(r(3)) Then
                Dim tex As String = Trim(r(5))
                btnAceptar.Text = tex
            End If
            If Label8.Name = Trim(r(3)) Then
                Dim tex As String = Trim(r(5))
                Label8.Text = tex
            End If
            If "me" = Trim(r(3)) Then
                Dim tex As String = Trim(r(5))
                Me.Text = tex
            End If
        Next

    End Sub
End Class
