' Loads the Nucleos table from the SQLite database into odt and shows it through BindingSource1,
' in the grid and in two text boxes. Cargar_Nucleos creates the connection, the adapter and its
' command builder. The save button reuses that same conn, oda and odt, so Cargar_Nucleos must have
' run first, and the Load handler makes sure it does. renombreObjetosIdioma relabels the form and
' its controls from rows fetched for a given language.
Imports System.Data.SQLite

Public Class _Nucleos
    Dim id_usuario As Integer
    Dim odt As New DataTable
    Dim pathaplicacion As String
    Dim miConexion As String
    Dim oda As SQLiteDataAdapter
    Dim odb As SQLiteCommandBuilder
    Dim conn As SQLiteConnection

#Region "Cargar objetos"

    Sub Cargar_Nucleos()

        ' Clearing empties the existing table instead of creating a new one, so the same odt that
        ' the bindings and oda.Update use is refilled in place.
        odt.Clear()

        pathaplicacion = LegacyEnvironment.DatabasePath
        miConexion = LegacySqlite.ConnectionString(pathaplicacion, False, True)
        conn = New SQLiteConnection(miConexion)
        Dim SQL As String = "Select * from Nucleos"

        oda = New SQLiteDataAdapter(SQL, conn)
        ' The command builder derives the INSERT, UPDATE and DELETE commands for oda from the
        ' select. oda.Update in the save handler relies on those generated commands.
        odb = New SQLiteCommandBuilder(oda)

        Try

            With conn
                If .State = ConnectionState.Open Then .Close()
                .Open()
                oda.Fill(odt)
                .Close()
            End With

            ' The grid and both text boxes share one BindingSource, so moving the current row in
            ' the grid also moves the row the text boxes show and edit.
            BindingSource1.DataSource = odt
            dgvNucleos.DataSource = BindingSource1

            ' This runs again after each add; a second binding of the same Text property throws,
            ' so the old bindings are removed first.
            txtNombre.DataBindings.Clear()
            txtCGiro.DataBindings.Clear()
            Dim bind1 As New Binding("Text", BindingSource1, "Nombre", True)
            txtNombre.DataBindings.Add(bind1)
            Dim bind2 As New Binding("Text", BindingSource1, "Ctegiromagnetica", True)
            txtCGiro.DataBindings.Add(bind2)

        Catch ex As Exception
            ' The connection is closed on failure too, so the next load or save does not find it
            ' left open by the failed call.
            conn.Close()
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

#End Region


    Private Sub _Nucleos_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.BringToFront()


        Cargar_Nucleos()

        ' If loading failed, odt may have fewer than three columns. This guard skips the renaming
        ' then, so indexing the columns cannot fail.
        If dgvNucleos.Columns.Count > 2 Then
            dgvNucleos.Columns(0).Visible = False
            dgvNucleos.Columns(1).HeaderText = "Name"
            dgvNucleos.Columns(2).HeaderText = "Giromagnetic constant"
        End If


    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click

        Try

            With conn
                If .State = ConnectionState.Open Then .Close()
                .Open()
                ' Writes only rows added, changed or deleted since the fill; edits stay pending in
                ' odt until this button is pressed.
                ' An edit typed into a record box stays pending in its row until EndEdit.
                Me.ValidateChildren()
                BindingSource1.EndEdit()
                oda.Update(odt)
                .Close()
            End With

        Catch ex As Exception
            conn.Close()
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try


    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click

        Dim nuevoform As Form
        ' The window is shown modeless and owned by this form, so it stays above it and closes
        ' with it.
        nuevoform = New nuevoNucleo
        nuevoform.StartPosition = FormStartPosition.CenterScreen
        Me.AddOwnedForm(nuevoform)
        nuevoform.Show()

    End Sub


    ''' <summary>
    ''' Each language row is matched on its column 3 against the control names, or against "me" for
    ''' the form's own title, and that control's Text is set to column 5. Both values are trimmed
    ''' before they are compared and used. Rows that match no listed control are ignored, and when
    ''' several rows match the same control, the last one wins.
    ''' </summary>
    Sub renombreObjetosIdioma(ByVal Idioma As Integer)

        Dim Datos As New DataTable
        ' The lookup is keyed by the language number and this form's Name, so the rows fetched
        ' belong only to this form.
        Datos = moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Me.Name)

        For Each Fila As DataRow In Datos.Rows

            If "me" = Trim(Fila(3)) Then
                Me.Text = Trim(Fila(5))

            End If
            If BindingNavigatorMoveFirstItem.Name = Trim(Fila(3)) Then
                BindingNavigatorMoveFirstItem.Text = Trim(Fila(5))
            End If
            If BindingNavigatorMovePreviousItem.Name = Trim(Fila(3)) Then
                BindingNavigatorMovePreviousItem.Text = Trim(Fila(5))
            End If
            If BindingNavigatorPositionItem.Name = Trim(Fila(3)) Then
                BindingNavigatorPositionItem.Text = Trim(Fila(5))
            End If
            If BindingNavigatorCountItem.Name = Trim(Fila(3)) Then
                BindingNavigatorCountItem.Text = Trim(Fila(5))
            End If
            If BindingNavigatorMoveNextItem.Name = Trim(Fila(3)) Then
                BindingNavigatorMoveNextItem.Text = Trim(Fila(5))
            End If
            If BindingNavigatorMoveLastItem.Name = Trim(Fila(3)) Then
                BindingNavigatorMoveLastItem.Text = Trim(Fila(5))
            End If
            If ToolStripButton2.Name = Trim(Fila(3)) Then
                ToolStripButton2.Text = Trim(Fila(5))
            End If
            If BindingNavigatorDeleteItem.Name = Trim(Fila(3)) Then
                BindingNavigatorDeleteItem.Text = Trim(Fila(5))
            End If
            If ToolStripButton1.Name = Trim(Fila(3)) Then
                ToolStripButton1.Text = Trim(Fila(5))
            End If
            If Label2.Name = Trim(Fila(3)) Then
                Label2.Text = Trim(Fila(5))
            End If
            If Label1.Name = Trim(Fila(3)) Then
                Label1.Text = Trim(Fila(5))
            End If

        Next

    End Sub

    Private Sub BindingNavigatorDeleteItem_Click(sender As Object, e As EventArgs) Handles BindingNavigatorDeleteItem.Click

    End Sub

End Class
