' Lets the user add one record to the Patrones table of the application's SQLite database. On load
' it fills a combo box with the Nucleos rows, and each selection caches that nucleus's id, name
' and constant in fields. Aceptar checks the required boxes, turns decimal points into commas,
' fills a new DataRow by column position and writes it through a command builder. It then tries to
' make the owner form reload its patterns. A single connection field is opened and closed around
' every fill and update.
Imports System.Data.SQLite
Imports System.Data
Imports System.ComponentModel

Public Class nuevoPatron


    ''' <summary>
    ''' Bound to btnVolver, not to a control named Button3. It closes the form without saving
    ''' anything.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles btnVolver.Click

        Me.Close()

    End Sub

    Private oda_Patrones As SQLiteDataAdapter
    Private oda_Nucleos As SQLiteDataAdapter
    Private odc_Patrones As SQLiteCommandBuilder
    Private miConexion As String
    ''' <summary>
    ''' Shared by every method here. Each method opens it and closes it again, so it is closed
    ''' between events.
    ''' </summary>
    Private oConexion As New SQLiteConnection()
    Private sqlPatron As String = "Select * from Patrones"
    Private sqlNucleos As String = "Select * from Nucleos"
    Private pathaplicacion As String
    Private odt_Nucleos As New DataTable
    Private odt_Patrones As New DataTable

    Private culture
    Private Style
    ''' <summary>
    ''' These three keep their defaults (Nothing, 0, 0) until cbxNucleos_SelectedIndexChanged runs,
    ''' and btnAceptar_Click writes whatever they hold.
    ''' </summary>
    Private nombreN As String
    Private idN As Integer
    Private cteN As Double

    Private Sub nuevoPatron_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        Try

            'Crear conexión y abrir base de datos


            ToolTipProximaVersion.SetToolTip(rbDTSEBPP, "Será incluido en la próxima versión")
            ToolTipProximaVersion.SetToolTip(rbDTSE, "Será incluido en la próxima versión")


            pathaplicacion = LegacyEnvironment.DatabasePath
            miConexion = LegacySqlite.ConnectionString(pathaplicacion, False, True)


            oConexion.ConnectionString = miConexion

            ' The adapter is kept in a field so recargarNucleo can refill the same table later
            ' without building it again.
            oda_Nucleos = New SQLiteDataAdapter(sqlNucleos, oConexion)
            oConexion.Open()


            oda_Nucleos.Fill(odt_Nucleos)

            oConexion.Close()
            ' The table is filled before it is bound, so the combo box lists the rows straight
            ' away. Combo positions match table row positions, which
            ' cbxNucleos_SelectedIndexChanged relies on.
            cbxNucleos.DataSource = odt_Nucleos
            cbxNucleos.DisplayMember = "Nombre"

        Catch ex As Exception
            MessageBox.Show("Ha ocurrido un error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If oConexion.State = ConnectionState.Open Then
                oConexion.Close()
            End If
        End Try
    End Sub

    Private Sub btnAceptar_Click(sender As System.Object, e As System.EventArgs) Handles btnAceptar.Click

        Try

            ' Only these eight inputs are required. txtNombre and txtDminBPP may be empty and are
            ' stored as empty text.
            If txtD.Text = "" Or txtD1.Text = "" Or txtDe.Text = "" Or txtDem.Text = "" Or txtm.Text = "" Or cbxNucleos.Text = "" Or txtr.Text = "" Or txtTemp_patron.Text = "" Then
                MessageBox.Show("Debe rellenar todos los campos", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            Else

                'Generando lo que sera un nuevo registro de la tabla Patrones
                oda_Patrones = New SQLiteDataAdapter(sqlPatron, oConexion)
                ' The builder creates the INSERT command from "Select * from Patrones". Update at
                ' the end of this method needs that command.
                odc_Patrones = New SQLiteCommandBuilder(oda_Patrones)

                oConexion.Open()
                ' Clearing first stops rows from a previous click piling up. Otherwise Update
                ' could see stale rows.
                odt_Patrones.Clear()
                oda_Patrones.Fill(odt_Patrones)


                ' Columns are set by position from 1 to 14. Column 0 is never assigned here.
                Dim drNewPatrones As DataRow = odt_Patrones.NewRow()

                drNewPatrones.Item(1) = idN  'ID_Nucleo
                Dim N As String

                ' The first dot becomes a comma. For example, "2.5" splits into {"2","5"} and is
                ' stored as "2,5", and "12" is stored unchanged. Any text after a second dot is
                ' dropped: "1.2.3" gives "1,2". The same conversion is repeated for m, Delta,
                ' Delta_m, r and D1.
                Dim num As String() = txtD.Text.Split(".")
                If num.Length > 1 Then
                    N = num(0) & "," & num(1)
                Else
                    N = txtD.Text
                End If
                drNewPatrones.Item(2) = N 'D

                num = txtm.Text.Split(".")
                If num.Length > 1 Then
                    N = num(0) & "," & num(1)
                Else
                    N = txtm.Text
                End If
                drNewPatrones.Item(3) = N 'm


                num = txtDe.Text.Split(".")
                If num.Length > 1 Then
                    N = num(0) & "," & num(1)
                Else
                    N = txtDe.Text
                End If

                drNewPatrones.Item(4) = N  'Delta


                num = txtDem.Text.Split(".")
                If num.Length > 1 Then
                    N = num(0) & "," & num(1)
                Else
                    N = txtDem.Text
                End If
                drNewPatrones.Item(5) = N 'Delta_m

                num = txtr.Text.Split(".")
                If num.Length > 1 Then
                    N = num(0) & "," & num(1)
                Else
                    N = txtr.Text
                End If
                drNewPatrones.Item(6) = N  'r

                num = txtD1.Text.Split(".")
                If num.Length > 1 Then
                    N = num(0) & "," & num(1)
                Else
                    N = txtD1.Text
                End If
                drNewPatrones.Item(7) = N  'D1


                drNewPatrones.Item(8) = nombreN 'Nucleo


                ' A Double already read with es-ES rules, unlike the text columns above.
                drNewPatrones.Item(9) = cteN  'cte_Magnetogirica


                ' PGSE sets columns 11 and 12 to 0, but column 12 is always overwritten below.
                ' Column 11 is overwritten when Rectangular or Seno is checked. The DTSE and
                ' DTSEBPP branches are hard to reach, because their CheckedChanged handlers switch
                ' straight back to PGSE.
                If rbPGSE.Checked Then
                    drNewPatrones.Item(10) = rbPGSE.Text 'Secuencia de pulsos
                    drNewPatrones.Item(11) = 0
                    drNewPatrones.Item(12) = 0
                ElseIf rbDTSE.Checked Then
                    drNewPatrones.Item(10) = rbDTSE.Text  'Secuencia de pulsos
                ElseIf rbDTSEBPP.Checked Then
                    drNewPatrones.Item(10) = rbDTSEBPP.Text  'Secuencia de pulsos
                ElseIf rbSTEBPP.Checked Then
                    drNewPatrones.Item(10) = rbSTEBPP.Text  'Secuencia de pulsos
                End If


                If rbRectangular.Checked Then
                    drNewPatrones.Item(11) = "Rectangular" 'Forma del gradiente del pulso
                ElseIf rbSeno.Checked Then
                    drNewPatrones.Item(11) = "Seno"
                End If

                ' The temperature is stored as typed. The BPP minimum time already had its dot
                ' changed to a comma by txtDminBPP_Validating when focus left that box.
                drNewPatrones.Item(12) = txtTemp_patron.Text 'Temperatura
                drNewPatrones.Item(13) = txtDminBPP.Text 'Tiempo de difusion minimo para la BPP
                drNewPatrones.Item(14) = txtNombre.Text.ToUpper 'Nombre

                odt_Patrones.Rows.Add(drNewPatrones)


                ' Only the single added row is pending, so only that row is inserted. If this
                ' throws, the outer Catch closes the connection.
                oda_Patrones.Update(odt_Patrones)
                oConexion.Close()

                ' Owner may be either of two form types. The cast that does not match, or a
                ' missing Owner, throws and is ignored, so at most the matching owner is
                ' refreshed.
                Try
                    CType(Owner, parámetrosDifusion).cargar_patrones(drNewPatrones)
                Catch ex As Exception
                End Try

                Try
                    CType(Owner, _Patrones).cargarPatrones()
                Catch ex As Exception
                End Try

                Me.Close()

            End If


        Catch ex As Exception
            MessageBox.Show("Ha ocurrido un error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If oConexion.State = ConnectionState.Open Then
                oConexion.Close()
            End If
        End Try

    End Sub



    Private Sub cbxNucleos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxNucleos.SelectedIndexChanged


        ' SelectedIndex is -1 when the list is empty or being rebound, for example while
        ' recargarNucleo clears the table.
        If cbxNucleos.SelectedIndex < 0 Then
            Exit Sub
        End If


        ' The index can be used directly because the combo box is bound to odt_Nucleos with no
        ' sorting or filtering. Columns 0, 1 and 2 are read as the id, the name and the constant.
        Dim drNucleo As DataRow = odt_Nucleos.Rows(cbxNucleos.SelectedIndex)

        idN = CInt(drNucleo.Item(0))


        nombreN = CType(drNucleo.Item(1), String)

        ' nuevoNucleo stores the constant with a decimal comma, so it is read as es-ES.
        cteN = Convert.ToDouble(drNucleo.Item(2), Globalization.CultureInfo.CreateSpecificCulture("es-ES"))



    End Sub

    Private Sub btnNnucleo_Click(sender As Object, e As EventArgs) Handles btnNnucleo.Click



        Dim NN As New nuevoNucleo
        ' Registering NN as an owned form lets it reach this form through its Owner property. Show
        ' is modeless, so this form stays usable while NN is open.
        AddOwnedForm(NN)

        NN.Show()
    End Sub

    ''' <summary>
    ''' Depends on oda_Nucleos having been created in nuevoPatron_Load. If Load failed first, the
    ''' Fill call throws.
    ''' </summary>
    Public Sub recargarNucleo()


        odt_Nucleos.Clear()
        oConexion.Open()
        oda_Nucleos.Fill(odt_Nucleos)
        oConexion.Close()
        cbxNucleos.DataSource = odt_Nucleos
        cbxNucleos.DisplayMember = "Nombre"


    End Sub

    ''' <summary>
    ''' DTSE is marked for a later version. Checking it immediately unchecks it and selects PGSE,
    ''' and rbDTSEBPP below does the same.
    ''' </summary>
    Private Sub rbDTSE_CheckedChanged(sender As Object, e As EventArgs) Handles rbDTSE.CheckedChanged
        If rbDTSE.Checked = True Then
            rbDTSE.Checked = False
            rbPGSE.Checked = True
        End If
    End Sub

    Private Sub rbDTSEBPP_CheckedChanged(sender As Object, e As EventArgs) Handles rbDTSEBPP.CheckedChanged
        If rbDTSEBPP.Checked = True Then
            rbDTSEBPP.Checked = False
            rbPGSE.Checked = True
        End If
    End Sub

    Private Sub rbSTEBPP_CheckedChanged(sender As Object, e As EventArgs) Handles rbSTEBPP.CheckedChanged
        If rbSTEBPP.Checked = True Then
        End If
    End Sub

    Private Sub rbPGSE_CheckedChanged(sender As Object, e As EventArgs) Handles rbPGSE.CheckedChanged
        If rbPGSE.Checked = True Then
        End If
    End Sub

    Private Sub txtDminBPP_TextChanged(sender As Object, e As EventArgs) Handles txtDminBPP.TextChanged

    End Sub
    ''' <summary>
    ''' Applies the same first-dot-to-comma change as btnAceptar_Click, in place in the box, so the
    ''' value is stored with a comma.
    ''' </summary>
    Private Sub txtDminBPP_Validating(sender As Object, e As CancelEventArgs) Handles txtDminBPP.Validating

        Dim num As String() = txtDminBPP.Text.Split(".")
        If num.Length > 1 Then
            txtDminBPP.Text = num(0) & "," & num(1)
        End If

    End Sub

    ''' <summary>
    ''' Reads this form's labels for the given language. Column 3 of each row names a control and
    ''' column 5 holds its text, and the name "me" means the form caption. Controls not matched by
    ''' any row keep their designer text.
    ''' </summary>
    Public Sub renombreObjetosIdioma(ByVal Idioma As Integer)


        Dim conjunto_etiquetas As New DataTable
        conjunto_etiquetas = moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Me.Name)

        For Each row As DataRow In conjunto_etiquetas.Rows

            If "me" = Trim(row(3)) Then

                Dim etiqueta As String = Trim(row(5))
                Me.Text = etiqueta

            End If


            If Label9.Name = Trim(row(3)) Then
                Dim etiqueta As String = Trim(row(5))
                Label9.Text = etiqueta
            End If


            If Label6.Name = Trim(row(3)) Then
                Dim etiqueta As String = Trim(row(5))
                Label6.Text = etiqueta
            End If

            If Label24.Name = Trim(row(3)) Then
                Dim etiqueta As String = Trim(row(5))
                Label24.Text = etiqueta
            End If


            If GroupBox1.Name = Trim(row(3)) Then
                Dim etiqueta As String = Trim(row(5))
                GroupBox1.Text = etiqueta
            End If
            If GroupBox2.Name = Trim(row(3)) Then
                Dim etiqueta As String = Trim(row(5))
                GroupBox2.Text = etiqueta
            End If

            If rbRectangular.Name = Trim(row(3)) Then
                Dim etiqueta As String = Trim(row(5))
                rbRectangular.Text = etiqueta
            End If
            If rbSeno.Name = Trim(row(3)) Then
                Dim etiqueta As String = Trim(row(5))
                rbSeno.Text = etiqueta
            End If

            If btnAceptar.Name = Trim(row(3)) Then
                Dim etiqueta As String = Trim(row(5))
                btnAceptar.Text = etiqueta
            End If
            If btnVolver.Name = Trim(row(3)) Then
                Dim etiqueta As String = Trim(row(5))
                btnVolver.Text = etiqueta
            End If


        Next


    End Sub


End Class
