Public Class verPatron
    ''' <summary>
    ''' Holds the table from the last cargar_patron call; each call replaces it rather than adding
    ''' to it.
    ''' </summary>
    Dim odt As New DataTable()
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()

    End Sub
    ''' <summary>
    ''' Fills the view from the first row the data layer returns for the given id; any further rows
    ''' are ignored.
    ''' </summary>
    Public Sub cargar_patron(ByVal id As Integer)
        odt = solicitudesparalagestionDatos.CargarPatron_where_id_patron(id)
        ' With no matching row, the controls keep whatever they already showed.
        If odt.Rows.Count <> 0 Then
            With odt.Rows(0)
                ' Fields are read by column position 2 to 14, so reordering the query's columns
                ' shifts every field. A NULL column is shown empty.
                txtD.Text = Convert.ToString(.Item(2))
                txtm.Text = Convert.ToString(.Item(3))
                txtDe.Text = Convert.ToString(.Item(4))
                txtDem.Text = Convert.ToString(.Item(5))
                txtr.Text = Convert.ToString(.Item(6))
                txtD1.Text = Convert.ToString(.Item(7))
                cbxNucleos.Text = Convert.ToString(.Item(8))
                txtGiro.Text = Convert.ToString(.Item(9))
                ' Column 10 is matched against the visible captions of the four radio buttons, so
                ' editing a caption breaks the match; if none matches, this call checks no button.
                If Convert.ToString(.Item(10)) = rbPGSE.Text Then
                    rbPGSE.Checked = True
                ElseIf Convert.ToString(.Item(10)) = rbDTSE.Text Then
                    rbDTSE.Checked = True
                ElseIf Convert.ToString(.Item(10)) = rbDTSEBPP.Text Then
                    rbDTSEBPP.Checked = True
                ElseIf Convert.ToString(.Item(10)) = rbSTEBPP.Text Then
                    rbSTEBPP.Checked = True
                End If
                ' Any value other than exactly "Rectangular", including an empty one, selects
                ' rbSeno.
                If Convert.ToString(.Item(11)) = "Rectangular" Then
                    rbRectangular.Checked = True
                Else
                    rbSeno.Checked = True
                End If
                txtTemp_patron.Text = Convert.ToString(.Item(12))
                txtDminBPP.Text = Convert.ToString(.Item(13))
                txtNombre.Text = Convert.ToString(.Item(14))
            End With
        End If
    End Sub

    Private Sub verPatron_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Applies captions for the chosen language from rows loaded for this form's name; column 3 of
    ''' each row holds a control name and column 5 its new text.
    ''' </summary>
    Public Sub renombreObjetosIdioma(ByVal Idioma As Integer)
        Dim dt As New DataTable
        dt = moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Me.Name)
        ' Every row is tested against each listed control, so if two rows name the same control,
        ' the later row's text wins; rows naming controls not listed here change nothing.
        For Each dfila As DataRow In dt.Rows
            If Label9.Name = Trim(dfila.Item(3)) Then
                Dim nuevoNombre As String = Trim(dfila.Item(5))
                Me.Label9.Text = nuevoNombre
            End If
            If Label6.Name = Trim(dfila.Item(3)) Then
                Dim nuevoNombre As String = Trim(dfila.Item(5))
                Me.Label6.Text = nuevoNombre
            End If
            If Label10.Name = Trim(dfila.Item(3)) Then
                Dim nuevoNombre As String = Trim(dfila.Item(5))
                Me.Label10.Text = nuevoNombre
            End If
            If GroupBox1.Name = Trim(dfila.Item(3)) Then
                Dim nuevoNombre As String = Trim(dfila.Item(5))
                Me.GroupBox1.Text = nuevoNombre
            End If
            If GroupBox2.Name = Trim(dfila.Item(3)) Then
                Dim nuevoNombre As String = Trim(dfila.Item(5))
                Me.GroupBox2.Text = nuevoNombre
            End If
            If Label24.Name = Trim(dfila.Item(3)) Then
                Dim nuevoNombre As String = Trim(dfila.Item(5))
                Me.Label24.Text = nuevoNombre
            End If
            ' A row that names the form itself sets the window title.
            If Me.Name = Trim(dfila.Item(3)) Then
                Dim nuevoNombre As String = Trim(dfila.Item(5))
                Me.Text = nuevoNombre
            End If
        Next
    End Sub
End Class
