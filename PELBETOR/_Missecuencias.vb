' Loads the signed-in user's rows from the misecuencia SQLite table into one DataTable and shows
' them through a single BindingSource, which drives the grid, the navigator and the name and date
' boxes together. usuario must run first, because it creates the connection, adapter and command
' builder that the save button reuses to write edits back. A second button opens the
' secuenciasPropias form for the same user id. renombreObjetosIdioma relabels the form and its
' controls from language rows.
Imports System.Data.SQLite

Public Class _Missecuencias
    ''' <summary>
    ''' Set by usuario; it filters the query and is passed on to the secuenciasPropias form.
    ''' </summary>
    Dim id_usuario As Integer
    ''' <summary>
    ''' The one table behind every bound control; usuario clears its rows before refilling, so
    ''' repeated calls replace rows instead of appending.
    ''' </summary>
    Dim odt As New System.Data.DataTable
    Dim pathaplicacion As String
    Dim miConexion As String
    Dim oda As SQLiteDataAdapter
    ''' <summary>
    ''' Derives insert, update and delete commands from the adapter's select, which lets the save
    ''' button call Update without hand-written SQL; this needs the selected table to expose a
    ''' primary key.
    ''' </summary>
    Dim odb As SQLiteCommandBuilder
    Dim conn As SQLiteConnection

    Public Sub usuario(id As Integer)
        ' Without this, a second call would add the user's rows again beside the old ones.
        odt.Clear()
        id_usuario = id
        pathaplicacion = LegacyEnvironment.DatabasePath
        miConexion = LegacySqlite.ConnectionString(pathaplicacion, False, True)

        conn = New SQLiteConnection(miConexion)
        Dim Sentencia As String
        ' For id 7 the query becomes "Select * from misecuencia where id_usuario=7".
        Sentencia = "Select * from misecuencia where id_usuario=" & id_usuario & ""
        oda = New SQLiteDataAdapter(Sentencia, conn)
        odb = New SQLiteCommandBuilder(oda)
        Try
            With conn
                ' The connection object is reused, so a still-open connection is closed before
                ' Open to avoid an error.
                If .State = ConnectionState.Open Then .Close()
                .Open()
                oda.Fill(odt)
                .Close()
            End With
            BindingSource1.DataSource = odt
            dgvMisecuencia.DataSource = BindingSource1
            ' Called directly so the columns are hidden and renamed at once; the handler never
            ' reads its arguments, so Nothing is accepted.
            dgvMisecuencia_DataBindingComplete(dgvMisecuencia, Nothing)
            ' This runs again after each add; a second binding of the same Text property throws,
            ' so the old bindings are removed first.
            txtNombre.DataBindings.Clear()
            txtFecha.DataBindings.Clear()
            Dim bind_name = New Binding("Text", BindingSource1, "Nombredelasecuencia", True)
            txtNombre.DataBindings.Add(bind_name)
            Dim bind_date = New Binding("Text", BindingSource1, "Fecha", True)
            txtFecha.DataBindings.Add(bind_date)

        Catch ex As Exception
            conn.Close()
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Mono binds the grid again when its handle is created, once the form is shown, and so
    ''' rebuilds the columns; they are hidden and named again after every binding.
    ''' </summary>
    Private Sub dgvMisecuencia_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvMisecuencia.DataBindingComplete
        ' Columns are chosen by position from "Select *", so the table must return at least six
        ' columns in this order, or these lines throw.
        dgvMisecuencia.Columns(0).Visible = False
        dgvMisecuencia.Columns(1).Visible = False
        dgvMisecuencia.Columns(2).HeaderText = "Nombre"
        dgvMisecuencia.Columns(3).HeaderText = "Δ"
        dgvMisecuencia.Columns(4).HeaderText = "δ"
        dgvMisecuencia.Columns(5).HeaderText = "Fecha"
    End Sub

    Private Sub _Missecuencias_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        Me.BringToFront()
        dgvMisecuencia.Columns(1).HeaderText = "Name"

    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Try
            With conn
                If .State = ConnectionState.Open Then .Close()
                .Open()
                ' Edits and navigator deletions change only odt until this Update writes them to
                ' the database.
                ' An edit typed into a record box stays pending in its row until EndEdit.
                Me.ValidateChildren()
                BindingSource1.EndEdit()
                ' Runs the builder's commands for each added, changed or deleted row and then
                ' marks the rows unchanged, so pressing save again without edits writes nothing.
                oda.Update(odt)
                .Close()
            End With


        Catch ex As Exception
            ' conn is still Nothing if usuario never ran, and the guard keeps the handler from
            ' failing again while reporting the error.
            If conn IsNot Nothing Then conn.Close()
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        Dim frm As New secuenciasPropias
        frm.identidadusuario(id_usuario)
        frm.StartPosition = FormStartPosition.CenterScreen
        ' As an owned form it stays above this form and is minimized and closed with it.
        Me.AddOwnedForm(frm)
        frm.Show()
    End Sub

    Public Sub renombreObjetosIdioma(ByVal Idioma As Integer)
        Dim dtlabel As New DataTable
        ' Each returned row names a control in column 3 and gives its text in column 5; the row
        ' whose name is "me" sets the form's own title.
        dtlabel = moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Me.Name)
        ' Every row is checked against each control; rows naming no control are ignored, and a
        ' later row with the same name overrides an earlier one.
        For Each row As DataRow In dtlabel.Rows
            If "me" = Trim(row.Item(3)) Then
                Dim label As String
                label = Trim(row.Item(5)) : Me.Text = label
            End If

            If BindingNavigatorMoveFirstItem.Name = Trim(row.Item(3)) Then
                Dim label As String
                label = Trim(row.Item(5)) : BindingNavigatorMoveFirstItem.Text = label
            End If
            If BindingNavigatorMovePreviousItem.Name = Trim(row.Item(3)) Then
                Dim label As String
                label = Trim(row.Item(5)) : BindingNavigatorMovePreviousItem.Text = label
            End If
            If BindingNavigatorPositionItem.Name = Trim(row.Item(3)) Then
                Dim label As String
                label = Trim(row.Item(5)) : BindingNavigatorPositionItem.Text = label
            End If
            If BindingNavigatorCountItem.Name = Trim(row.Item(3)) Then
                Dim label As String
                label = Trim(row.Item(5)) : BindingNavigatorCountItem.Text = label
            End If
            If BindingNavigatorMoveNextItem.Name = Trim(row.Item(3)) Then
                Dim label As String
                label = Trim(row.Item(5)) : BindingNavigatorMoveNextItem.Text = label
            End If
            If BindingNavigatorMoveLastItem.Name = Trim(row.Item(3)) Then
                Dim label As String
                label = Trim(row.Item(5)) : BindingNavigatorMoveLastItem.Text = label
            End If
            If ToolStripButton2.Name = Trim(row.Item(3)) Then
                Dim label As String
                label = Trim(row.Item(5)) : ToolStripButton2.Text = label
            End If
            If BindingNavigatorDeleteItem.Name = Trim(row.Item(3)) Then
                Dim label As String
                label = Trim(row.Item(5)) : BindingNavigatorDeleteItem.Text = label
            End If
            If ToolStripButton1.Name = Trim(row.Item(3)) Then
                Dim label As String
                label = Trim(row.Item(5)) : ToolStripButton1.Text = label
            End If
            If Label2.Name = Trim(row.Item(3)) Then
                Dim label As String
                label = Trim(row.Item(5)) : Label2.Text = label
            End If
            If Label1.Name = Trim(row.Item(3)) Then
                Dim label As String
                label = Trim(row.Item(5)) : Label1.Text = label
            End If
        Next
    End Sub
End Class
