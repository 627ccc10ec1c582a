' Loads the Patrones table from the SQLite database into the shared DataTable odt, shows it in a
' grid through BindingSource1, and writes grid and text-box edits back to the database.
' cargarPatrones builds the connection, adapter and command builder that the save button later
' reuses, so it must run before any save. The load handler fills the table and then relabels the
' grid columns. Other buttons open the form for a new pattern, and renombreObjetosIdioma sets
' control captions from rows chosen by language and form name.
Imports System.Data.SQLite
Imports PelbeTor.SmallMolecules

Public Class _Patrones
    Dim pathaplicacion As String
    Dim miConexion As String
    Dim oda As SQLiteDataAdapter
    Dim odb As SQLiteCommandBuilder
    Dim conn As SQLiteConnection
    ''' <summary>
    ''' Created once with the form and refilled by each load, so every binding keeps pointing at the
    ''' same table.
    ''' </summary>
    Dim odt As New DataTable
    ''' <summary>
    ''' Both buttons open nuevoPatron without blocking and return at once. As an owned form, it
    ''' stays above this one and closes with it.
    ''' </summary>
    Private Sub BindingNavigatorAddNewItem_Click(sender As Object, e As EventArgs) Handles BindingNavigatorAddNewItem.Click, ToolStripButton2.Click
        Dim f As New nuevoPatron
        f.StartPosition = FormStartPosition.CenterScreen
        Me.AddOwnedForm(f)
        f.Show()
    End Sub

    Public Sub cargarPatrones()
        ' Emptying the table first means Fill starts from nothing instead of adding the database
        ' rows on top of those already shown.
        odt.Clear()
        pathaplicacion = LegacyEnvironment.DatabasePath
        miConexion = LegacySqlite.ConnectionString(pathaplicacion, False, True)
        conn = New SQLiteConnection(miConexion)

        Dim sSQL As String = "Select * from Patrones"

        oda = New SQLiteDataAdapter(sSQL, conn)
        ' The builder derives insert, update and delete commands from the select for oda.Update.
        ' Update and delete need Patrones to have a primary key.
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

            ' The grid and both text boxes share BindingSource1, so moving the grid's row also
            ' moves the boxes.
            BindingSource1.DataSource = odt
            dgvPatrones.DataSource = BindingSource1

            ' Nombre and Dpatron must be columns of Patrones, so both boxes follow the grid's
            ' current row.
            ' This runs again after each add; a second binding of the same Text property throws,
            ' so the old bindings are removed first.
            txtPatron.DataBindings.Clear()
            txtDifusion.DataBindings.Clear()
            Dim Newbind As Binding = New Binding("Text", BindingSource1, "Nombre", True)
            txtPatron.DataBindings.Add(Newbind)
            Dim Newbind1 As Binding = New Binding("Text", BindingSource1, "Dpatron", True)
            txtDifusion.DataBindings.Add(Newbind1)


        Catch ex As Exception
            ' A failure here can leave the grid without a data source. The load handler checks for
            ' that before touching the columns.
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' Runs on success and on failure, and closing an already closed connection does
            ' nothing.
            conn.Close()
        End Try
    End Sub

    Private Sub _Patrones_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.BringToFront()
        cargarPatrones()
        ' With no data source the grid has no columns, so the indexing below would throw.
        If dgvPatrones.DataSource Is Nothing Then
            Return
        End If

        ' The indexes assume Patrones has at least fifteen columns in this order. The first two
        ' stay hidden, and column 2 appears as Diffusion.
        dgvPatrones.Columns(0).Visible = False
        dgvPatrones.Columns(1).Visible = False
        dgvPatrones.Columns(2).HeaderText = "Diffusion"
        dgvPatrones.Columns(3).HeaderText = "m"
        dgvPatrones.Columns(4).HeaderText = "Delta"
        dgvPatrones.Columns(5).HeaderText = "delta"
        dgvPatrones.Columns(6).HeaderText = "|r|"
        dgvPatrones.Columns(7).HeaderText = "D1"
        dgvPatrones.Columns(8).HeaderText = "Nucleus"
        dgvPatrones.Columns(9).HeaderText = "Giromagntic Constant"
        dgvPatrones.Columns(10).HeaderText = "Sequence"
        dgvPatrones.Columns(11).HeaderText = "Pulse Shape"
        dgvPatrones.Columns(12).HeaderText = "Temperature"
        dgvPatrones.Columns(13).HeaderText = "Delta BPP"
        dgvPatrones.Columns(14).HeaderText = "Name"
    End Sub

    ''' <summary>
    ''' Uses the conn set by the last cargarPatrones call, so the save works only after a load has
    ''' run.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Try
            With conn
                If .State = ConnectionState.Open Then
                    .Close()
                End If
                .Open()
                ' Writes every added, changed or deleted row in odt through the builder's
                ' commands. It reuses the connection and adapter from the last cargarPatrones
                ' call.
                ' An edit typed into a record box stays pending in its row until EndEdit.
                Me.ValidateChildren()
                BindingSource1.EndEdit()
                oda.Update(odt)
                .Close()
            End With

        Catch ex As Exception
            ' Closing here lets the next save attempt reopen the connection cleanly.
            conn.Close()
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Each row of the language table is tested against every listed control: column 3 holds the
    ''' control name ("me" means the form caption) and column 5 the text. A row that names no
    ''' control is ignored. When two rows name the same control, the later one wins. Both columns
    ''' must be non-null, because converting DBNull to String throws.
    ''' </summary>
    Sub renombreObjetosIdioma(Idioma As Integer)

        Dim ds As New DataTable

        ds = Cargar_Lengua_seleccionado(Idioma, Me.Name)

        For Each fila As DataRow In ds.Rows

            If "me" = Trim(fila(3)) Then
                Dim t As String = Trim(fila(5))

                Me.Text = t
            End If

            If Me.BindingNavigatorMoveFirstItem.Name = Trim(fila(3)) Then
                Dim t As String = Trim(fila(5))
                Me.BindingNavigatorMoveFirstItem.Text = t
            End If

            If Me.BindingNavigatorMovePreviousItem.Name = Trim(fila(3)) Then
                Dim t As String = Trim(fila(5))
                Me.BindingNavigatorMovePreviousItem.Text = t
            End If

            If Me.BindingNavigatorPositionItem.Name = Trim(fila(3)) Then
                Dim t As String = Trim(fila(5))
                Me.BindingNavigatorPositionItem.Text = t
            End If

            If Me.BindingNavigatorCountItem.Name = Trim(fila(3)) Then
                Dim t As String = Trim(fila(5))
                Me.BindingNavigatorCountItem.Text = t
            End If

            If Me.BindingNavigatorMoveNextItem.Name = Trim(fila(3)) Then
                Dim t As String = Trim(fila(5))
                Me.BindingNavigatorMoveNextItem.Text = t
            End If

            If Me.BindingNavigatorMoveLastItem.Name = Trim(fila(3)) Then
                Dim t As String = Trim(fila(5))
                Me.BindingNavigatorMoveLastItem.Text = t
            End If

            If Me.ToolStripButton2.Name = Trim(fila(3)) Then
                Dim t As String = Trim(fila(5))
                Me.ToolStripButton2.Text = t
            End If

            If Me.BindingNavigatorDeleteItem.Name = Trim(fila(3)) Then
                Dim t As String = Trim(fila(5))
                Me.BindingNavigatorDeleteItem.Text = t
            End If

            If Me.ToolStripButton1.Name = Trim(fila(3)) Then
                Dim t As String = Trim(fila(5))
                Me.ToolStripButton1.Text = t
            End If

            If Me.Label2.Name = Trim(fila(3)) Then
                Dim t As String = Trim(fila(5))
                Me.Label2.Text = t
            End If

            If Me.Label1.Name = Trim(fila(3)) Then
                Dim t As String = Trim(fila(5))
                Me.Label1.Text = t
            End If

        Next
    End Sub

End Class
