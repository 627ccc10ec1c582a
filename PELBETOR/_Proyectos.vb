' Shows one user's projects in an editable grid and saves the edits. `usuario` loads the project
' table into `odt`. The Load handler binds `odt` through `BindingSource1` to the grid and to the
' two text boxes, so all three follow the same current row. The save button validates, commits
' pending edits into `odt`, writes them with `LegacyProjectStore.SaveProjectEdits`, then rebuilds
' the project tree of an open `_gestionDatos` form. `renombreObjetosIdioma` relabels the form and
' its controls from a language table.
Imports System.Data.SQLite

Public Class _Proyectos

    Dim id_usuario As Int32
    ''' <summary>
    ''' Shared by `usuario`, the Load binding and the save handler; `usuario` replaces the instance
    ''' outright.
    ''' </summary>
    Dim odt As New DataTable
    Private pathaplicacion As String
    Dim miConexion As String
    Dim oda As SQLiteDataAdapter
    Dim odb As SQLiteCommandBuilder
    Dim conn As SQLiteConnection

    ''' <summary>
    ''' Call this before the form loads, because Load binds whatever `odt` holds at that moment and
    ''' nothing rebinds it later.
    ''' </summary>
    Public Sub usuario(ByVal id As Int32)
        id_usuario = id
        odt = LegacyProjectStore.ReadProjects("detail", id)
    End Sub

    Private Sub _Proyectos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.BringToFront()

        BindingSource1.DataSource = odt
        dgvProyectos.DataSource = BindingSource1
        ' Columns are hidden and titled by position, so the table from `ReadProjects` needs at
        ' least five columns in this order, or indexing throws.
        dgvProyectos.Columns(0).Visible = False
        dgvProyectos.Columns(1).HeaderText = "Experiment"
        dgvProyectos.Columns(2).HeaderText = "Experiment path"
        dgvProyectos.Columns(3).HeaderText = "Name"
        dgvProyectos.Columns(4).HeaderText = "Date"
        ' The text boxes share the grid's `BindingSource`, so they show the selected row; `odt`
        ' must contain columns named `Nombredelexperimento` and `Nombredelaruta`.
        Dim binding As New Binding("Text", BindingSource1, "Nombredelexperimento", True)
        txtExperimento.DataBindings.Add(binding)
        Dim Binding2 As New Binding("Text", BindingSource1, "Nombredelaruta", True)
        txtRuta.DataBindings.Add(Binding2)

    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Try
            ' If any child's Validating handler cancels, the thrown exception skips the save and
            ' is passed to `ReportError` like any other failure.
            If Not ValidateChildren() Then
                Throw New InvalidOperationException("Revisa los valores del proyecto antes de guardar.")
            End If

            ' The order matters: the grid first pushes its open cell edit into the bound row, then
            ' the `BindingSource` commits that row into `odt`, so the store receives the latest
            ' values.
            dgvProyectos.EndEdit()
            BindingSource1.EndEdit()
            LegacyProjectStore.SaveProjectEdits(odt)

            ' The tree is refreshed only when the management form is open; its nodes are cleared
            ' before `ReCargarArbol` refills them.
            Dim gestionForm = TryCast(Application.OpenForms("_gestionDatos"), _gestionDatos)
            If gestionForm IsNot Nothing Then
                gestionForm.tvProyectos.Nodes.Clear()
                gestionForm.ReCargarArbol()
            End If
        Catch ex As Exception
            LegacyEnvironment.ReportError(ex)
        End Try
    End Sub


    Sub renombreObjetosIdioma(ByVal Idioma As Integer)
        Dim automateObject As DataTable = New DataTable()
        ' Rows are looked up by language and by this form's `Name`.
        automateObject = moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Name)
        For Each RowAutomateObject As DataRow In automateObject.Rows
            ' Column 3 holds a control name and column 5 its text; "me" targets the form caption.
            ' Each row is compared with every control. A row that matches none changes nothing,
            ' and a later row for the same name overwrites an earlier one.
            If "me" = Trim(RowAutomateObject.Item(3)) Then
                Dim myFormNombre As String = Trim(RowAutomateObject.Item(5))
                Text = myFormNombre
            End If

            If BindingNavigatorMoveFirstItem.Name = Trim(RowAutomateObject.Item(3)) Then
                Dim myFormBindingNavigatorMoveFirstItemText As String = Trim(RowAutomateObject.Item(5))
                BindingNavigatorMoveFirstItem.Text = myFormBindingNavigatorMoveFirstItemText
            End If

            If BindingNavigatorMovePreviousItem.Name = Trim(RowAutomateObject.Item(3)) Then
                Dim myFormBindingNavigatorMovePreviousItemText As String = Trim(RowAutomateObject.Item(5))
                BindingNavigatorMovePreviousItem.Text = myFormBindingNavigatorMovePreviousItemText
            End If

            If BindingNavigatorPositionItem.Name = Trim(RowAutomateObject.Item(3)) Then
                Dim myFormBindingNavigatorPositionItemText As String = Trim(RowAutomateObject.Item(5))
                BindingNavigatorPositionItem.Text = myFormBindingNavigatorPositionItemText
            End If

            If BindingNavigatorCountItem.Name = Trim(RowAutomateObject.Item(3)) Then
                Dim myFormBindingNavigatorCountItemText As String = Trim(RowAutomateObject.Item(5))
                BindingNavigatorCountItem.Text = myFormBindingNavigatorCountItemText
            End If

            If BindingNavigatorMoveNextItem.Name = Trim(RowAutomateObject.Item(3)) Then
                Dim myFormBindingNavigatorMoveNextItemText As String = Trim(RowAutomateObject.Item(5))
                BindingNavigatorMoveNextItem.Text = myFormBindingNavigatorMoveNextItemText
            End If

            If BindingNavigatorMoveLastItem.Name = Trim(RowAutomateObject.Item(3)) Then
                Dim myFormBindingNavigatorMoveLastItemText As String = Trim(RowAutomateObject.Item(5))
                BindingNavigatorMoveLastItem.Text = myFormBindingNavigatorMoveLastItemText
            End If

            If BindingNavigatorDeleteItem.Name = Trim(RowAutomateObject.Item(3)) Then
                Dim myFormBindingNavigatorDeleteItemText As String = Trim(RowAutomateObject.Item(5))
                BindingNavigatorDeleteItem.Text = myFormBindingNavigatorDeleteItemText
            End If

            If ToolStripButton1.Name = Trim(RowAutomateObject.Item(3)) Then
                Dim myFormToolStripButton1Text As String = Trim(RowAutomateObject.Item(5))
                ToolStripButton1.Text = myFormToolStripButton1Text
            End If

            If Label2.Name = Trim(RowAutomateObject.Item(3)) Then
                Dim myFormLabel2Text As String = Trim(RowAutomateObject.Item(5))
                Label2.Text = myFormLabel2Text
            End If

            If Label1.Name = Trim(RowAutomateObject.Item(3)) Then
                Dim myFormLabel1Text As String = Trim(RowAutomateObject.Item(5))
                Label1.Text = myFormLabel1Text
            End If

        Next
    End Sub

End Class
