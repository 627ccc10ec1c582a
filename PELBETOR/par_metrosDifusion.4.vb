' Event handlers of the diffusion parameters form fill the calculated-points table
' odtPuntoscalculados with per-sample values taken from the keyed tables in _rectaDP, and track
' which points have a nucleus assigned. Two menu items switch between a fixed set of entries
' (Bruker mode) and a user sequence chosen in tscbxMisecuencia, whose TextChanged handler sums the
' entries named by codes. Both menu handlers detach that handler while they clear its text. The
' select and edit buttons set or clear the nucleus in column 3 and the flag in column 7, and the
' RowEnter handler of dgvPendiente keeps those buttons and the dgvD selection in step with the
' chosen row. Most paths end by setting bl_Calcular_D or bl_Calcular_D_todospuntos, which other
' code reads to decide what to recompute.
Imports MySql.Data.MySqlClient
Imports PELBETOR.BaseDeDatos
Partial Public Class parámetrosDifusion
    Inherits StudioForm


    ''' <summary>
    ''' Appends a copy of a source row to odt_Patrones, taking columns 1 through 9 by position;
    ''' column 0 is not copied, so the new row keeps whatever default that column has, and both
    ''' tables need at least ten columns in the same order.
    ''' </summary>
    Sub cargar_patrones(odr As DataRow)
        Dim lo_odr As DataRow = odt_Patrones.NewRow
        lo_odr(1) = odr(1)
        lo_odr(2) = odr(2)
        lo_odr(3) = odr(3)
        lo_odr(4) = odr(4)
        lo_odr(5) = odr(5)
        lo_odr(6) = odr(6)
        lo_odr(7) = odr(7)
        lo_odr(8) = odr(8)
        lo_odr(9) = odr(9)
        odt_Patrones.Rows.Add(lo_odr)
    End Sub

    Public Sub obtener_direccion_acqus(st_address As String)
        direccion_acqus = st_address
    End Sub

    Private Sub btnNuevopatron_Click(sender As Object, e As EventArgs) Handles btnNuevopatron.Click
        ' The form is owned by this one and shown modeless, so it stays above this form and closes
        ' with it, and this handler returns at once without waiting for a new pattern.
        Dim oNP As New nuevoPatron
        AddOwnedForm(oNP)
        oNP.Show()
    End Sub

    Private Sub cbxD_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxD.SelectedIndexChanged
        ' SelectedIndex is -1 when the box is emptied, and the guard skips that case; otherwise
        ' the combo index is used directly as a row index of odt_Patrones, so the combo items must
        ' be in the same order as the table rows.
        If cbxD.SelectedIndex >= 0 Then
            ' Moving the binding position makes the controls bound to odt_Patrones show the chosen
            ' pattern.
            Me.BindingContext(odt_Patrones).Position = cbxD.SelectedIndex
            id_patron_elegido = odt_Patrones.Rows(cbxD.SelectedIndex)(0)
            bl_Calcular_D = True
        End If
    End Sub

    ''' <summary>
    ''' Works as a toggle. Clicking while checked unchecks it and, if bl_Misecuencia is set, checks
    ''' the user-sequence item and shows its combo; otherwise both items stay unchecked. Clicking
    ''' while unchecked switches to Bruker mode and rewrites the deltas of every matching point.
    ''' </summary>
    Private Sub SecuenciaBrukerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SecuenciaBrukerToolStripMenuItem.Click
        'Llamo a las claves de _rectaDP
        If SecuenciaBrukerToolStripMenuItem.Checked() = True Then
            SecuenciaBrukerToolStripMenuItem.Checked = False
            If bl_Misecuencia = True Then
                MiSecuenciaToolStripMenuItem.Checked = True
                tscbxMisecuencia.Visible = True
                Exit Sub
            End If

        Else

            ' The keys are copied into an array so the loop below can reach them by index o; that
            ' loop is bounded by _rectaDP.Count, so it depends on Count matching the number of
            ' keys.
            Dim Claves_misecuencia_hash = _rectaDP.Claves
            Dim Claves_misecuencia(Claves_misecuencia_hash.Count - 1) As String
            Dim intContador As Integer = 0

            For Each Clave In Claves_misecuencia_hash
                Claves_misecuencia(intContador) = Clave
                intContador += 1

            Next

            'aqui utilizo odt_Puntos calculados y si Row(1)=Claves(i)

            For o As Integer = 0 To _rectaDP.Count - 1
                If Not odtPuntoscalculados.Rows.Count = 0 Then
                    For i As Integer = 0 To odtPuntoscalculados.Rows.Count - 1
                        Dim st_nombre_i As String = odtPuntoscalculados.Rows(i)(0)
                        ' Column 0 must hold at least two space-separated words: the second word
                        ' is compared with the key, and a name with no space throws on
                        ' nombre_i(1).
                        Dim nombre_i = st_nombre_i.Split(" ")
                        Dim parte1 = nombre_i(1).Split("@")
                        If nombre_i(1) = Claves_misecuencia(o) Then
                            With _rectaDP(Claves_misecuencia(o))
                                ' Fixed entries of the key's table are used. Entry 30 gives P
                                ' divided by 1000 for column 4, entry 20 gives D times 1000 for
                                ' column 5, and entry 1 gives D unscaled for column 6.
                                odtPuntoscalculados.Rows(i)(4) = .Item(30).P / 1000 'miP
                                odtPuntoscalculados.Rows(i)(5) = .Item(20).D * 1000 'miDeMuestra
                                odtPuntoscalculados.Rows(i)(6) = .Item(1).D 'miDTMeP
                                ' Column 9 joins D of entry 20 times 1000 and P of entry 30
                                ' divided by 1000 with "$$". For example, 2.5 and 0.1 give
                                ' "2.5$$0.1", written with the current culture's decimal
                                ' separator.
                                odtPuntoscalculados.Rows(i)(9) = CType(CType(.Item(20).D, Double) * 1000, Double).ToString &
                                    "$$" &
                                    CType(.Item(30).P / 1000, Double).ToString

                                ' Column 8 takes D of entry 16 times 1000.
                                odtPuntoscalculados.Rows(i)(8) = CType(.Item(16).D * 1000, Double)
                            End With
                        End If
                    Next
                End If
            Next
            ' The shared deltas go back to the stored Bruker values.
            DeltaMayuscula = DeltaMayusculaBruker
            DeltaMinuscula = DeltaMinusculaBruker

            ' Detached so that clearing the text below does not run tscbxMisecuencia_TextChanged
            ' and overwrite the columns just written with sequence sums; the handler is attached
            ' again at the end.
            RemoveHandler tscbxMisecuencia.TextChanged, AddressOf tscbxMisecuencia_TextChanged
            tscbxMisecuencia.Text = ""
            SecuenciaBrukerToolStripMenuItem.Checked = True
            MiSecuenciaToolStripMenuItem.Checked = False
            tscbxMisecuencia.Visible = False
            bl_Calcular_D = True

            AddHandler tscbxMisecuencia.TextChanged, AddressOf tscbxMisecuencia_TextChanged

        End If
    End Sub

    ''' <summary>
    ''' Mirrors the Bruker item. When Bruker is checked, it hands over to the user sequence if
    ''' bl_Misecuencia is set. Otherwise this click returns the form to Bruker mode. Unlike the
    ''' Bruker handler, this path does not rewrite the point columns; instead it copies the Bruker
    ''' deltas into the sample text boxes.
    ''' </summary>
    Private Sub MiSecuenciaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MiSecuenciaToolStripMenuItem.Click
        If SecuenciaBrukerToolStripMenuItem.Checked = True Then
            SecuenciaBrukerToolStripMenuItem.Checked = False

            If bl_Misecuencia = True Then
                MiSecuenciaToolStripMenuItem.Checked = True
                tscbxMisecuencia.Visible = True
                Exit Sub
            End If
        Else
            ' Same detach, clear and reattach pattern as the Bruker handler, so emptying the combo
            ' does not recompute sums.
            RemoveHandler tscbxMisecuencia.TextChanged, AddressOf tscbxMisecuencia_TextChanged
            tscbxMisecuencia.Text = ""

            DeltaMayuscula = DeltaMayusculaBruker
            DeltaMinuscula = DeltaMinusculaBruker
            SecuenciaBrukerToolStripMenuItem.Checked = True
            MiSecuenciaToolStripMenuItem.Checked = False
            tscbxMisecuencia.Visible = False
            'Creo que no será suficientecalcular D en el textoCambiado de tscbxMisecuencia
            txtDeMuestra.Text = DeltaMayuscula
            txtdMuestra.Text = DeltaMinuscula
            bl_Calcular_D = True
            AddHandler tscbxMisecuencia.TextChanged, AddressOf tscbxMisecuencia_TextChanged
        End If

    End Sub

    ''' <summary>
    ''' Handles btnSeleccionarM. Column 3 gets the nucleus text and column 7 becomes True, either
    ''' for every row when chkMismonucleo is checked or only for the row at
    ''' fila_seleccionada_muestra, which dgvPendiente_RowEnter sets.
    ''' </summary>
    Private Sub btnAceptarM_Click(sender As Object, e As EventArgs) Handles btnSeleccionarM.Click 'btnseleccionarM
        'Asigna el nucleo seleccionado a cada puntoCalculado
        If chkMismonucleo.Checked = True Then
            For o As Integer = 0 To odtPuntoscalculados.Rows.Count - 1
                With odtPuntoscalculados.Rows(o)
                    .Item(3) = cbxNucleo.Text
                    .Item(7) = True
                End With
            Next
            ' Every row now has a nucleus, so all points can be recomputed.
            bl_Calcular_D_todospuntos = True
            ' Fluid, viscosity and shape fields are emptied whenever the nucleus assignment
            ' changes, so they must be entered again.
            VaciarFluido()
            txtViscosidad.Text = vbNullString
            txtResfera.Text = vbNullString
            txtCilindro.Text = vbNullString
            txtElipsoide.Text = vbNullString
            txtElipsoidea.Text = vbNullString
            txtElipsoideb.Text = vbNullString
            txtCilindroa.Text = vbNullString
            txtCilindrob.Text = vbNullString
        Else
            With odtPuntoscalculados.Rows(fila_seleccionada_muestra)
                .Item(3) = cbxNucleo.Text
                .Item(7) = True
            End With
            ' The first row with column 7 False clears both flags and stops the scan. With rows
            ' True, False, True it stops at the second row; with rows True, True, bl_Calcular_D
            ' ends True and the check below also sets bl_Calcular_D_todospuntos.
            For i As Integer = 0 To odtPuntoscalculados.Rows.Count - 1
                If odtPuntoscalculados.Rows(i)(7) = False Then

                    bl_Calcular_D = False
                    bl_Calcular_D_todospuntos = False
                    Exit For
                Else
                    bl_Calcular_D = True
                End If
            Next
            If bl_Calcular_D = True Then
                bl_Calcular_D_todospuntos = True
            End If
            VaciarFluido()
            txtViscosidad.Text = vbNullString
            txtResfera.Text = vbNullString
            txtCilindro.Text = vbNullString
            txtElipsoide.Text = vbNullString
            txtElipsoidea.Text = vbNullString
            txtElipsoideb.Text = vbNullString
            txtCilindroa.Text = vbNullString
            txtCilindrob.Text = vbNullString
        End If
        ' The buttons swap, so only editing is offered until the assignment is cleared.
        btnEditarM.Enabled = True
        btnSeleccionarM.Enabled = False

    End Sub

    ' Empties the fluid box without running its selection handler for the first fluid: under
    ' Mono, emptying the Text of the bound combo selects its first row, and only a further
    ' SelectedIndex = -1 leaves the box empty, as Text alone does on Windows.
    Private Sub VaciarFluido()
        RemoveHandler cbxFluido.SelectedIndexChanged, AddressOf cbxFluido_SelectedIndexChanged
        cbxFluido.Text = vbNullString
        cbxFluido.SelectedIndex = -1
        AddHandler cbxFluido.SelectedIndexChanged, AddressOf cbxFluido_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Reverses btnAceptarM_Click: it clears the nucleus text and the column 7 flag for all rows or
    ''' only the selected one, and turns off both recompute flags because at least one point now
    ''' lacks a nucleus.
    ''' </summary>
    Private Sub btnEditarM_Click(sender As Object, e As EventArgs) Handles btnEditarM.Click
        'Borro los nucleos
        If chkMismonucleo.Checked = True Then
            For o As Integer = 0 To odtPuntoscalculados.Rows.Count - 1
                With odtPuntoscalculados.Rows(o)
                    .Item(3) = ""
                    .Item(7) = False
                End With
            Next
            VaciarFluido()
            txtViscosidad.Text = vbNullString
            txtResfera.Text = vbNullString
            txtCilindro.Text = vbNullString
            txtElipsoide.Text = vbNullString
            txtElipsoidea.Text = vbNullString
            txtElipsoideb.Text = vbNullString
            txtCilindroa.Text = vbNullString
            txtCilindrob.Text = vbNullString
        Else
            With odtPuntoscalculados.Rows(fila_seleccionada_muestra)
                .Item(3) = ""
                .Item(7) = False
            End With
            VaciarFluido()
            txtViscosidad.Text = vbNullString
            txtResfera.Text = vbNullString
            txtCilindro.Text = vbNullString
            txtElipsoide.Text = vbNullString
            txtElipsoidea.Text = vbNullString
            txtElipsoideb.Text = vbNullString
            txtCilindroa.Text = vbNullString
            txtCilindrob.Text = vbNullString
        End If

        bl_Calcular_D_todospuntos = False
        btnEditarM.Enabled = False
        btnSeleccionarM.Enabled = True
        bl_Calcular_D = False

    End Sub

    ''' <summary>
    ''' In dgvD, rows whose first cell equals the full name of the chosen sample are selected and
    ''' the others are deselected, and cbxD_formatamaño moves to the matching entry of odtDFormas.
    ''' </summary>
    Private Sub dgvPendiente_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvPendiente.RowEnter
        If e.RowIndex >= 0 Then
            fila_seleccionada_muestra = e.RowIndex
            'Busco en dgvD la fila con la muestra seleccionada en dgvPendiente.
            If dgvD.Rows.Count > 0 Then
                For i As Integer = 0 To dgvPendiente.Rows.Count - 1
                    Dim st_nombre_i As String = dgvPendiente.Rows(fila_seleccionada_muestra).Cells(0).Value
                    ' The name must contain a space, because the next line reads nombre_i(1).
                    Dim nombre_i() As String = st_nombre_i.Split(" ")
                    Dim parte1 = nombre_i(1).Split("@")
                    If dgvD.Rows.Count > 0 Then
                        For o As Integer = 0 To dgvD.Rows.Count - 1

                            If st_nombre_i = dgvD.Rows(o).Cells(0).Value Then
                                dgvD.Rows(o).Selected = True
                                If cbxD_formatamaño.Items.Count > 0 Then

                                    For j As Integer = 0 To odtDFormas.Rows.Count - 1
                                        Dim dForma_st As String = odtDFormas.Rows(j)(0)
                                        ' Entries are compared by the trimmed text before the
                                        ' first "#", so "A 1 # x" matches the name "A 1". If
                                        ' several entries match, the last one wins because the
                                        ' loop does not stop.
                                        Dim dForma As String = Trim(dForma_st.Split("#")(0))
                                        If dForma = st_nombre_i Then
                                            cbxD_formatamaño.SelectedIndex = j

                                        End If
                                    Next
                                End If
                            Else
                                dgvD.Rows(o).Selected = False
                            End If
                        Next
                    End If
                Next
            End If

            ' The dgvPendiente row index is used as a row index of odtPuntoscalculados, so both
            ' must list the points in the same order; column 7 then decides which button is
            ' enabled.
            If odtPuntoscalculados.Rows(e.RowIndex)(7) = False Then
                btnSeleccionarM.Enabled = True
                btnEditarM.Enabled = False
            Else
                btnSeleccionarM.Enabled = False
                btnEditarM.Enabled = True
            End If

        End If
    End Sub

    Private Sub tscbxMisecuencia_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tscbxMisecuencia.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Recomputes both deltas of matching points from the user sequence. Columns 3 and 4 of the
    ''' selected odt_secuencia row hold '+'-separated codes, each a letter and an entry number. D
    ''' adds D of that entry times 1000, and P adds P of that entry divided by 1000, read from the
    ''' table of each key of _rectaDP.
    ''' </summary>
    Private Sub tscbxMisecuencia_TextChanged(sender As Object, e As EventArgs) Handles tscbxMisecuencia.TextChanged
        If tscbxMisecuencia.SelectedIndex >= 0 Then
            If odt_secuencia.Rows.Count > 0 Then

                DeltaM_misecuencia = odt_secuencia.Rows(tscbxMisecuencia.SelectedIndex)(3) 'Delta May bruker
                DeltaMin_misecuencia = odt_secuencia.Rows(tscbxMisecuencia.SelectedIndex)(4) 'Delta Min bruker
                ' The sums start at zero because the code below adds to them with +=.
                DeltaMayuscula = 0
                DeltaMinuscula = 0
                ' For example, column 3 "D20" and column 4 "P30" give the same columns 5 and 4 as
                ' Bruker mode. An empty element, such as one left by a trailing "+", throws on
                ' st_codigoNT2(0).
                Dim aDmayusculas() As String = DeltaM_misecuencia.Split("+")
                Dim aDminusculas() As String = DeltaMin_misecuencia.Split("+")

                Dim Claves_misecuencia_hash = _rectaDP.Claves
                Dim Claves_misecuencia(Claves_misecuencia_hash.Count - 1) As String
                Dim intContador As Integer = 0

                For Each Clave In Claves_misecuencia_hash
                    Claves_misecuencia(intContador) = Clave
                    intContador += 1
                Next

                'aqui utilizo odt_Puntos calculados y si Row(1)=Claves(i)

                For o As Integer = 0 To _rectaDP.Count - 1

                    Dim HTnucleos = _rectaDP(Claves_misecuencia(o))
                    For i As Integer = 0 To aDminusculas.Length - 1

                        Dim st_codigoNT2 = aDminusculas(i)
                        ' The first character picks the kind; letters other than D and P add
                        ' nothing.
                        Dim st_ltric As String = st_codigoNT2(0)
                        Dim intTamanobuscar As Integer
                        Dim intCondicion As Integer
                        ' The number is built by string concatenation with implicit conversion
                        ' back to Integer: for "D20", 0 & "2" gives 2, then 2 & "0" gives 20. A
                        ' non-digit after the letter makes the conversion fail.
                        For j As Integer = 1 To st_codigoNT2.Length - 1
                            If st_ltric = "D" Then
                                intTamanobuscar = intTamanobuscar & st_codigoNT2(j)
                            ElseIf st_ltric = "P" Then
                                intCondicion = intCondicion & st_codigoNT2(j)
                            End If
                        Next
                        If st_ltric = "D" Then
                            Dim bp = HTnucleos(intTamanobuscar)
                            DeltaMinuscula += bp.D * 1000
                        ElseIf st_ltric = "P" Then
                            Dim bp = HTnucleos(intCondicion)
                            DeltaMinuscula += bp.P / 1000
                        End If
                        ' In VB, a Dim without an initializer inside a loop keeps its value across
                        ' iterations, so without this reset the next code's digits would be
                        ' appended: 20 followed by "5" would give 205.
                        intTamanobuscar = 0
                        intCondicion = 0
                    Next


                    ' Same parsing as above, summed into DeltaMayuscula from column 3.
                    For i As Integer = 0 To aDmayusculas.Length - 1

                        Dim st_codigoNT2 = aDmayusculas(i)
                        Dim st_ltric As String = st_codigoNT2(0)
                        Dim intTamanobuscar As Integer
                        Dim intCondicion As Integer
                        For j As Integer = 1 To st_codigoNT2.Length - 1
                            If st_ltric = "D" Then
                                intTamanobuscar = intTamanobuscar & st_codigoNT2(j)
                            ElseIf st_ltric = "P" Then
                                intCondicion = intCondicion & st_codigoNT2(j)
                            End If
                        Next
                        If st_ltric = "D" Then
                            Dim bp = HTnucleos(intTamanobuscar)
                            DeltaMayuscula += bp.D * 1000
                        ElseIf st_ltric = "P" Then
                            Dim bp = HTnucleos(intCondicion)
                            DeltaMayuscula += bp.P / 1000
                        End If
                        intTamanobuscar = 0
                        intCondicion = 0
                    Next

                    If Not odtPuntoscalculados.Rows.Count = 0 Then
                        For i As Integer = 0 To odtPuntoscalculados.Rows.Count - 1
                            Dim st_nombre_i As String = odtPuntoscalculados.Rows(i)(0)
                            Dim nombre_i = st_nombre_i.Split(" ")
                            Dim parte1 = nombre_i(1).Split("@")
                            If nombre_i(1) = Claves_misecuencia(o) Then
                                With odtPuntoscalculados.Rows(i)
                                    .Item(4) = DeltaMinuscula 'delta de muestra
                                    .Item(5) = DeltaMayuscula
                                    ' Columns 6, 8 and 9 come from the same fixed entries (1, 16,
                                    ' 20 and 30) as in Bruker mode; only columns 4 and 5 depend on
                                    ' the sequence.
                                    .Item(6) = HTnucleos(1).D 'D del núcleo menos entonces delta=delta muestra - DTMeP
                                    .Item(9) = CType(CType(HTnucleos(20).D, Double) * 1000, Double).ToString &
                                        "$$" &
                                        CType(HTnucleos(30).P / 1000, Double).ToString

                                    .Item(8) = CType(HTnucleos(16).D * 1000, Double) 'RadioHidrodinámico
                                End With
                            End If
                        Next
                        ' Reset so the next key's sums start from zero; this reset sits inside the
                        ' row-count check.
                        DeltaMayuscula = 0
                        DeltaMinuscula = 0
                    End If

                Next
            End If
        End If
        ' Set even when nothing is selected or odt_secuencia is empty.
        bl_Calcular_D = True 'Esto me hace recalcular D en el método CellValueChanged
    End Sub

End Class
