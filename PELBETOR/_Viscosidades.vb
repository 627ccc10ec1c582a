' Lists every row of the SQLite table Viscosidad in a grid and two bound text boxes, and writes
' edits back to the same table. cargar_viscosidades builds the connection, data adapter and
' command builder, fills the shared DataTable odt and binds it through BindingSource1. The save
' button reuses that connection and adapter, so it only works after a load has run, which the
' form's Load handler does first. The equation-type box picks which of three pictures is shown,
' and renombreObjetosIdioma relabels the form and toolbar from rows of a language table.
Imports System.Data.SQLite

Public Class _Viscosidades
    Dim id_usuario As Integer
    ''' <summary>
    ''' Kept for the form's lifetime and refilled on each load, so the grid, the text boxes and the
    ''' save step all work on this one table.
    ''' </summary>
    Dim odt As New DataTable
    Dim pathaplicacion As String
    Dim miConexion As String
    Dim oda As SQLiteDataAdapter
    ''' <summary>
    ''' Held in a field so the adapter keeps the INSERT, UPDATE and DELETE commands the builder
    ''' derives from the select text; the save button's Update depends on them.
    ''' </summary>
    Dim odb As SQLiteCommandBuilder
    Dim conn As SQLiteConnection

    Sub cargar_viscosidades()

        ' Fill adds rows to whatever the table already holds, so clearing first stops a reload
        ' from doubling every row.
        odt.Clear()

        pathaplicacion = LegacyEnvironment.DatabasePath
        miConexion = LegacySqlite.ConnectionString(pathaplicacion, False, True)
        conn = New SQLiteConnection(miConexion)
        Dim consulta As String = "Select * from Viscosidad"
        oda = New SQLiteDataAdapter(consulta, conn)
        ' The builder works from the column list of Select * from Viscosidad, so any change to
        ' that query also changes the generated write commands.
        odb = New SQLiteCommandBuilder(oda)

        Try
            With conn
                If .State = ConnectionState.Open Then
                    .Close()
                End If
                .Open()
                oda.Fill(odt)
                .Close()
            End With

            BindingSource1.DataSource = odt
            dgvViscosidades.DataSource = BindingSource1

            'enlace los datos
            ' This runs again after each add; a second binding of the same Text property throws,
            ' so the old bindings are removed first.
            txtNombre.DataBindings.Clear()
            txtTEcuacion.DataBindings.Clear()
            Dim obind = New Binding("Text", BindingSource1, "Nombre", True)
            txtNombre.DataBindings.Add(obind)
            Dim obind2 = New Binding("Text", BindingSource1, "Tipo_ecuacion", True)
            txtTEcuacion.DataBindings.Add(obind2)
        Catch ex As Exception
            conn.Close()
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub _Viscosidades_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.BringToFront()

        Call cargar_viscosidades()
        ' If the load failed and the grid has fewer than ten columns, the header setup below is
        ' skipped, because indexes 0 to 9 would be out of range.
        If dgvViscosidades.Columns.Count < 10 Then Exit Sub

        ' Indexes follow the table's column order: the first two are hidden, and the next eight
        ' get readable headers.
        dgvViscosidades.Columns(0).Visible = False
        dgvViscosidades.Columns(1).Visible = False

        dgvViscosidades.Columns(2).HeaderText = "A"
        dgvViscosidades.Columns(3).HeaderText = "B"
        dgvViscosidades.Columns(4).HeaderText = "C"
        dgvViscosidades.Columns(5).HeaderText = "D"

        dgvViscosidades.Columns(6).HeaderText = "Temperature min"
        dgvViscosidades.Columns(7).HeaderText = "Temperature max"
        dgvViscosidades.Columns(8).HeaderText = "Equation Type"
        dgvViscosidades.Columns(9).HeaderText = "Base"

    End Sub

    ''' <summary>
    ''' Uses conn and oda created in cargar_viscosidades, so this handler needs a load to have run
    ''' first.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Try
            With conn
                If .State = ConnectionState.Open Then
                    .Close()
                End If
                .Open()
                ' Writes every row added, changed or deleted in odt since the load, including rows
                ' removed with the navigator's delete button. Nothing is saved until this runs.
                ' An edit typed into a record box stays pending in its row until EndEdit.
                Me.ValidateChildren()
                BindingSource1.EndEdit()
                ' Rows are written through the builder's commands. If a write throws, the message
                ' is shown and the rest of the pending changes stay unsaved in odt.
                oda.Update(odt)
                .Close()
            End With
        Catch ex As Exception
            conn.Close()
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub BindingNavigatorAddNewItem_Click(sender As Object, e As EventArgs) Handles BindingNavigatorAddNewItem.Click

    End Sub

    ''' <summary>
    ''' The text is read as a number. 0 shows pcbE1, 1 shows pcbE2, and any other number shows
    ''' pcbE3; for example "2" or "0.5" picks pcbE3. Empty or non-numeric text leaves the pictures
    ''' as they were.
    ''' </summary>
    Private Sub txtTEcuacion_TextChanged(sender As Object, e As EventArgs) Handles txtTEcuacion.TextChanged
        Dim tipo As Double
        If txtTEcuacion.Text <> vbNullString AndAlso Double.TryParse(txtTEcuacion.Text, tipo) Then
            If tipo = 0 Then
                pcbE1.Visible = True
                pcbE2.Visible = False
                pcbE3.Visible = False
            ElseIf tipo = 1 Then
                pcbE2.Visible = True
                pcbE1.Visible = False
                pcbE3.Visible = False
            Else
                pcbE3.Visible = True
                pcbE1.Visible = False
                pcbE2.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a non-modal, owned nuevaViscosidad window, so this form stays usable while it is open.
    ''' </summary>
    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        Dim ventana As New nuevaViscosidad
        ventana.StartPosition = FormStartPosition.CenterScreen
        Me.AddOwnedForm(ventana)
        ventana.Show()
    End Sub
    ''' <summary>
    ''' Each row of the language table gives a control name in column 3 and its text in column 5,
    ''' both trimmed. "me" targets the form's title. If several rows name the same control, the last
    ''' one wins, and rows naming no listed control change nothing.
    ''' </summary>
    Public Sub renombreObjetosIdioma(Idioma As Integer)


        Dim datos As New DataTable
        datos = Cargar_Lengua_seleccionado(Idioma, Me.Name)

        For Each row As DataRow In datos.Rows
            ' The comparison is case-sensitive, so only the exact lower-case "me" sets the form
            ' title.
            If "me" = Trim(row.Item(3)) Then
                Dim txtFinal As String = Trim((row.Item(5)))
                Me.Text = txtFinal
            End If

            If BindingNavigatorMoveFirstItem.Name = Trim((row.Item(3))) Then
                Dim txtFinal As String = Trim((row.Item(5)))
                BindingNavigatorMoveFirstItem.Text = txtFinal
            End If

            If BindingNavigatorMovePreviousItem.Name = Trim((row.Item(3))) Then
                Dim txtFinal As String = Trim((row.Item(5)))
                BindingNavigatorMovePreviousItem.Text = txtFinal
            End If

            If BindingNavigatorPositionItem.Name = Trim((row.Item(3))) Then
                Dim txtFinal As String = Trim((row.Item(5)))
                BindingNavigatorPositionItem.Text = txtFinal
            End If

            If BindingNavigatorCountItem.Name = Trim((row.Item(3))) Then
                Dim txtFinal As String = Trim((row.Item(5)))
                BindingNavigatorCountItem.Text = txtFinal
            End If

            If BindingNavigatorMoveNextItem.Name = Trim((row.Item(3))) Then
                Dim txtFinal As String = Trim((row.Item(5)))
                BindingNavigatorMoveNextItem.Text = txtFinal
            End If

            If BindingNavigatorMoveLastItem.Name = Trim((row.Item(3))) Then
                Dim txtFinal As String = Trim((row.Item(5)))
                BindingNavigatorMoveLastItem.Text = txtFinal
            End If

            If ToolStripButton2.Name = Trim((row.Item(3))) Then
                Dim txtFinal As String = Trim((row.Item(5)))
                ToolStripButton2.Text = txtFinal
            End If

            If BindingNavigatorDeleteItem.Name = Trim((row.Item(3))) Then
                Dim txtFinal As String = Trim((row.Item(5)))
                BindingNavigatorDeleteItem.Text = txtFinal
            End If

            If ToolStripButton1.Name = Trim((row.Item(3))) Then
                Dim txtFinal As String = Trim((row.Item(5)))
                ToolStripButton1.Text = txtFinal
            End If

            If Label2.Name = Trim((row.Item(3))) Then
                Dim txtFinal As String = Trim((row.Item(5)))
                Label2.Text = txtFinal
            End If

            If Label1.Name = Trim((row.Item(3))) Then
                Dim txtFinal As String = Trim((row.Item(5)))
                Label1.Text = txtFinal
            End If

        Next

    End Sub

End Class
