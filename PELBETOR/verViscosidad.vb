''' <summary>
''' Fills the form's fields from one viscosity record fetched by id, then shows the equation picture
''' and selects the radio button that match the record. renombreObjetosIdioma relabels controls from
''' language rows for a language code. cargarViscosidad compares column 9 with rbtBd's current
''' caption, so whether it matches depends on whether the relabelling has already run.
''' </summary>
Public Class verViscosidad
    ''' <summary>
    ''' Holds the table from the latest load and is replaced on each call to cargarViscosidad.
    ''' </summary>
    Dim odt As New DataTable

    Private Sub verViscosidad_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub
    Public Sub cargarViscosidad(id As Integer)
        odt = solicitudesparalagestionDatos.CargarViscosidad_where_id_viscosidad(id)
        ' If no row matches the id, the controls keep their previous values.
        If odt.Rows.Count <> 0 Then
            Dim row As DataRow = odt.Rows.Item(0)
            txtNombre.Text = row.Item(1)
            txtA.Text = row.Item(2)
            txtB.Text = row.Item(3)
            txtC.Text = row.Item(4)
            txtD.Text = row.Item(5)
            txtT_min.Text = row.Item(6)
            txtT_max.Text = row.Item(7)

            If My.Settings.Idioma = 1 Then
                ' Column 8 is a zero-based equation index shown one-based, so 0 becomes "Ecuación
                ' 1"; a language code other than 1 to 3 leaves the combo text unchanged.
                ComboBox1.Text = "Ecuación " & (CInt(row.Item(8)) + 1)
            ElseIf My.Settings.Idioma = 2 Then
                ComboBox1.Text = "Equation " & (CInt(row.Item(8)) + 1)
            ElseIf My.Settings.Idioma = 3 Then
                ComboBox1.Text = "Gleichung " & (CInt(row.Item(8)) + 1)
            End If

            If row.Item(8) = 0 Then
                pcbE1.Visible = True
                pcbE2.Visible = False
                pcbE3.Visible = False
            ElseIf row.Item(8) = 1 Then
                pcbE2.Visible = True
                pcbE1.Visible = False
                pcbE3.Visible = False
            Else
                pcbE3.Visible = True
                pcbE1.Visible = False
                pcbE2.Visible = False
            End If
            ' If the stored text differs from rbtBd's caption, rbtBn is selected instead.
            If row.Item(9) = rbtBd.Text Then
                rbtBd.Checked = True
            Else
                rbtBd.Checked = False
                rbtBn.Checked = True
            End If

        End If

    End Sub
    Public Sub renombreObjetosIdioma(ByVal Idioma As Integer)
        Dim data As New DataTable
        Dim newtext As String
        data = moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Me.Name)
        For Each row As DataRow In data.Rows
            ' Column 3 holds the control name and column 5 its new text, both trimmed before use.
            If Label10.Name = Trim(row(3)) Then
                newtext = Trim(row(5))
                Label10.Text = newtext
            End If
            If Label1.Name = Trim(row(3)) Then
                newtext = Trim(row(5))
                Label1.Text = newtext
            End If

            If rbtBn.Name = Trim(row(3)) Then
                newtext = Trim(row(5))
                rbtBn.Text = newtext
            End If
            If rbtBd.Name = Trim(row(3)) Then
                newtext = Trim(row(5))
                rbtBd.Text = newtext
            End If
            If GroupBox2.Name = Trim(row(3)) Then
                newtext = Trim(row(5))
                GroupBox2.Text = newtext
            End If
            If Label7.Name = Trim(row(3)) Then
                newtext = Trim(row(5))
                Label7.Text = newtext
            End If
            If Label6.Name = Trim(row(3)) Then
                newtext = Trim(row(5))
                Label6.Text = newtext
            End If

            ' The literal "me" stands for the form's own title.
            If "me" = Trim(row(3)) Then
                newtext = Trim(row(5))
                Me.Text = newtext
            End If
        Next
    End Sub
End Class
