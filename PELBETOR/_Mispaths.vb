''' <summary>
''' Shows working folders in a grid, with text boxes bound to the current row, and stores edits
''' through moduloBBDD. The DataTable odt is the shared state. usuario or the add button loads it,
''' BindPaths binds the grid and text boxes to it through BindingSource1, and save and add commit
''' pending edits into it before storing it. After each store, a hosting _gestionDatos form is told
''' to reload its paths.
''' </summary>
Public Class _Mispaths

    Private id_usuario As Integer = 1
    ''' <summary>
    ''' A table with no columns means nothing has been loaded yet, and the Load handler checks for
    ''' this.
    ''' </summary>
    Private odt As New DataTable

    Public Sub usuario(ByVal id As Integer)

        id_usuario = 1
        odt = moduloBBDD.Cargar_PathTrabajo_where_id("1")
        BindPaths()

    End Sub

    Private Sub BindPaths()

        BindingSource1.DataSource = odt
        dgvMisecuencia.DataSource = BindingSource1
        ' Calling the handler directly labels the columns right away; e is passed as Nothing,
        ' which the handler never reads.
        dgvMisecuencia_DataBindingComplete(dgvMisecuencia, Nothing)

        ' BindPaths runs again after each insert, and adding a second binding to the same Text
        ' property throws, so the old bindings, which point at the previous table, are removed
        ' first.
        txtPath.DataBindings.Clear()
        txtFecha.DataBindings.Clear()

        ' With OnValidation, typed text reaches the row only when the text box validates, so the
        ' save and add handlers call ValidateChildren first.
        txtPath.DataBindings.Add(New Binding("Text", BindingSource1, "camino", True, DataSourceUpdateMode.OnValidation))
        txtFecha.DataBindings.Add(New Binding("Text", BindingSource1, "fecha", True, DataSourceUpdateMode.OnValidation))

    End Sub


    ''' <summary>
    ''' Mono binds the grid again when its handle is created, once the form is shown, and so
    ''' rebuilds the columns; they are hidden and named again after every binding.
    ''' </summary>
    Private Sub dgvMisecuencia_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvMisecuencia.DataBindingComplete
        ' Assumes at least four columns: the first two are hidden and the third and fourth get
        ' headers.
        dgvMisecuencia.Columns(0).Visible = False
        dgvMisecuencia.Columns(1).Visible = False
        dgvMisecuencia.Columns(2).HeaderText = "Carpeta de este equipo"
        dgvMisecuencia.Columns(3).HeaderText = "Fecha"
    End Sub

    Private Sub _Mispaths_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Loads only if usuario has not already been called, so data set up before the form was
        ' shown is kept.
        If odt.Columns.Count = 0 Then
            usuario(LegacyCloud.CurrentUserId)

        End If

        Me.Text = "PelbeTor · Carpetas de este equipo"
        Me.BringToFront()

    End Sub


    Private Sub NotifyWorkspaceChanged()

        ' ParentForm is set only when this form is hosted inside another form; when it is
        ' standalone, the cast gives Nothing and no reload happens.
        Dim owner = TryCast(Me.ParentForm, _gestionDatos)
        If owner IsNot Nothing Then
            owner.recargarPATHFORM1()
        End If

    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click

        Try

            ' Validating pushes the text boxes' pending text into odt; a failure becomes an
            ' exception, which is sent to the error report.
            If Not Me.ValidateChildren() Then
                Throw New InvalidOperationException("Revise los datos de las carpetas antes de guardar.")
            End If

            ' The grid and then the binding source commit any row still being edited, so the
            ' stored table includes the last change.
            dgvMisecuencia.EndEdit()
            BindingSource1.EndEdit()
            moduloBBDD.Guardar_PathsTrabajo(odt)

            NotifyWorkspaceChanged()

        Catch ex As Exception

            LegacyEnvironment.ReportError(ex)

        End Try

    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click

        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.OK Then

            Try

                If Not Me.ValidateChildren() Then
                    Throw New InvalidOperationException("Revise los datos de las carpetas antes de agregar otra.")
                End If

                dgvMisecuencia.EndEdit()
                BindingSource1.EndEdit()
                ' Pending edits are stored first because Insert_PathTrabajo returns a new table
                ' that replaces odt, and unsaved changes in the old table would be lost.
                moduloBBDD.Guardar_PathsTrabajo(odt)

                odt = moduloBBDD.Insert_PathTrabajo(id_usuario.ToString(System.Globalization.CultureInfo.InvariantCulture), FolderBrowserDialog1.SelectedPath)
                ' The new table needs fresh bindings, or the grid and text boxes would go on
                ' showing the old one.
                BindPaths()

                NotifyWorkspaceChanged()

            Catch ex As Exception

                LegacyEnvironment.ReportError(ex)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Each row maps a trimmed control name in column 3 to trimmed text in column 5, and "me"
    ''' stands for the form caption. Rows that name no control here are ignored, and if two rows
    ''' name the same control, the later one wins.
    ''' </summary>
    Public Sub renombreObjetosIdioma(ByVal Idioma As Integer)

        Dim odtIdiomas As New DataTable
        odtIdiomas = moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Me.Name)

        For Each oDrIdioma As DataRow In odtIdiomas.Rows

            If "me" = Trim(oDrIdioma(3)) Then
                Dim traduccionme As String = Trim(oDrIdioma(5))
                Me.Text = traduccionme
            End If

            If BindingNavigatorMoveFirstItem.Name = Trim(oDrIdioma(3)) Then
                Dim traduccionmae1 As String = Trim(oDrIdioma(5))
                BindingNavigatorMoveFirstItem.Text = traduccionmae1
            End If

            If BindingNavigatorMovePreviousItem.Name = Trim(oDrIdioma(3)) Then
                Dim traduccionmae2 As String = Trim(oDrIdioma(5))
                BindingNavigatorMovePreviousItem.Text = traduccionmae2
            End If

            If BindingNavigatorPositionItem.Name = Trim(oDrIdioma(3)) Then
                Dim traduccionmae3 As String = Trim(oDrIdioma(5))
                BindingNavigatorPositionItem.Text = traduccionmae3
            End If

            If BindingNavigatorCountItem.Name = Trim(oDrIdioma(3)) Then
                Dim traduccionmae4 As String = Trim(oDrIdioma(5))
                BindingNavigatorCountItem.Text = traduccionmae4
            End If

            If BindingNavigatorMoveNextItem.Name = Trim(oDrIdioma(3)) Then
                Dim traduccionmae5 As String = Trim(oDrIdioma(5))
                BindingNavigatorMoveNextItem.Text = traduccionmae5
            End If

            If BindingNavigatorMoveLastItem.Name = Trim(oDrIdioma(3)) Then
                Dim traduccionmae6 As String = Trim(oDrIdioma(5))
                BindingNavigatorMoveLastItem.Text = traduccionmae6
            End If

            If ToolStripButton2.Name = Trim(oDrIdioma(3)) Then
                Dim traduccionmae7 As String = Trim(oDrIdioma(5))
                ToolStripButton2.Text = traduccionmae7
            End If

            If BindingNavigatorDeleteItem.Name = Trim(oDrIdioma(3)) Then
                Dim traduccionmae8 As String = Trim(oDrIdioma(5))
                BindingNavigatorDeleteItem.Text = traduccionmae8
            End If

            If ToolStripButton1.Name = Trim(oDrIdioma(3)) Then
                Dim traduccionmae10 As String = Trim(oDrIdioma(5))
                ToolStripButton1.Text = traduccionmae10
            End If

            If Label2.Name = Trim(oDrIdioma(3)) Then
                Dim traduccionmae11 As String = Trim(oDrIdioma(5))
                Label2.Text = traduccionmae11
            End If

        Next

    End Sub

End Class
