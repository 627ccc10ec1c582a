' Drives the diffusion-parameter window: it turns a chosen fluid and sample temperature into a
' viscosity, then derives equivalent sphere, cylinder and ellipsoid sizes from a friction value
' and that viscosity. Choosing a fluid loads viscosity coefficients and a valid temperature range
' into shared fields. Temperature validation normalises the decimal separator and copies the value
' to txtTemperatura, which every formula reads. calcularradioatomico computes the viscosity and
' the sphere radius, then calls the cylinder and ellipsoid routines. A combo of computed D values,
' built by difusionFormayTamaño, records the selected row and raises a flag that Timer2 polls to
' rerun the Wirtz and Chen calculations that the checkboxes enable for that row.
Partial Public Class parámetrosDifusion
    Inherits StudioForm

    ''' <summary>
    ''' Polls for work instead of reacting directly: cbxD_formatamaño_SelectedIndexChanged only sets
    ''' bl_cbxD_formatamaño, and this tick does the recalculation once, clearing the flag at the
    ''' end. If no row is selected, the combo text is empty or bl_recalcularRadio is off, the flag
    ''' stays set and the work is tried again on the next tick.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        If bl_cbxD_formatamaño = True Then
            If (filaDseleccionada >= 0 AndAlso cbxD_formatamaño.Text <> Nothing AndAlso bl_recalcularRadio = True) Then
                'Proceso para dado un D lo relaciones con el factor y el tamaño (radio) de la partícula elipsoidal

                'recalculamos algunos de los valores en función de la forma, cilindro, o elipsoide
                refrescoestadoWirtzChen()
                If bl_txtRd = True Then
                    ' The four shape routines run only when bl_txtRd is set, and always before the
                    ' factor calculations that follow.
                    calcularCilindroChen()
                    calcuolarCilindroWirtz()
                    calcularElipsoideWirtz()
                    calcularElipsoideChen()
                End If

                ' The factor calculations need radius text; an empty string compares equal to
                ' Nothing in VB, so with txtrd empty the whole block is skipped, but the flag is
                ' still cleared.
                If txtrd.Text <> Nothing Then
                    '[Esfera]
                    If bl_RectasWirtzChenEsfera(filaDseleccionada, 1, 0) = True Then
                        ' Index (fila,1,0) holds the Wirtz choice and (fila,0,1) the Chen choice,
                        ' as written in refrescoestadoWirtzChen; the cylinder and ellipsoid arrays
                        ' use the same layout.
                        CalculofactorWirtzEsfera()
                    End If
                    If bl_RectasWirtzChenEsfera(filaDseleccionada, 0, 1) = True Then
                        CalculofactorChenEsfera()
                    End If
                    '[Cilindro]
                    If bl_RectasWirtzChenCilindro(filaDseleccionada, 1, 0) = True Then
                        calculoWirtzCilindro()
                    End If
                    If bl_RectasWirtzChenCilindro(filaDseleccionada, 0, 1) = True Then
                        calculochenCilindro()
                    End If
                    '[Elipsoide]
                    If bl_RectasWirtzChenElipsoide(filaDseleccionada, 1, 0) = True Then

                        calculoWirtzElipsoide()
                    End If
                    If bl_RectasWirtzChenElipsoide(filaDseleccionada, 0, 1) = True Then
                        calculoChenElipsoide()
                    End If
                End If

                ' Cleared only after a full pass, so one selection change triggers exactly one
                ' recalculation.
                bl_cbxD_formatamaño = False

            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes the six checkboxes into the three flag arrays for the current filaDseleccionada only;
    ''' other rows keep their stored values, so each row keeps its own choice. filaDseleccionada
    ''' must be a valid first index of the arrays.
    ''' </summary>
    Private Sub refrescoestadoWirtzChen()
        'Refresco las variables de informacion según los estados de los checkbox

        'Esfera
        If chkWirtz.Checked = True Then
            bl_RectasWirtzChenEsfera(filaDseleccionada, 1, 0) = True
        Else
            bl_RectasWirtzChenEsfera(filaDseleccionada, 1, 0) = False
        End If
        If chkChen.Checked = True Then
            bl_RectasWirtzChenEsfera(filaDseleccionada, 0, 1) = True
        Else
            bl_RectasWirtzChenEsfera(filaDseleccionada, 0, 1) = False
        End If
        'Cilindro
        If chkWirtzCilindro.Checked = True Then
            bl_RectasWirtzChenCilindro(filaDseleccionada, 1, 0) = True
        Else
            bl_RectasWirtzChenCilindro(filaDseleccionada, 1, 0) = False
        End If
        If chkChenCilindro.Checked = True Then
            bl_RectasWirtzChenCilindro(filaDseleccionada, 0, 1) = True
        Else
            bl_RectasWirtzChenCilindro(filaDseleccionada, 0, 1) = False
        End If
        'Elipsoide
        If chkWirtzElipsoide.Checked = True Then
            bl_RectasWirtzChenElipsoide(filaDseleccionada, 1, 0) = True
        Else
            bl_RectasWirtzChenElipsoide(filaDseleccionada, 1, 0) = False
        End If
        If chkChenElipsoide.Checked = True Then
            bl_RectasWirtzChenElipsoide(filaDseleccionada, 0, 1) = True
        Else
            bl_RectasWirtzChenElipsoide(filaDseleccionada, 0, 1) = False
        End If
    End Sub
    ''' <summary>
    ''' Adds one combo entry for each pair of rows in odtD_calculado and odtPuntoscalculados whose
    ''' column 0 (the point title) is equal, then rebinds cbxD_formatamaño to the resulting table.
    ''' </summary>
    Private Sub difusionFormayTamaño()
        'Proceso para relacionar los D con la forma y el tamaño (radio) de la partícula

        'para cada punto elegido
        odtDFormas.Clear()

        For a = 0 To odtD_calculado.Rows.Count - 1
            Dim separartitulo As String = odtPuntoscalculados.Rows(a).Item(0)
            Dim separartitulo2 = separartitulo.Split(" ")
            Dim temp = separartitulo2(1).Split("@")

            'para cada calculo de D 
            For b = 0 To odtD_calculado.Rows.Count - 1
                'si son el mismo punto
                If odtD_calculado.Rows(b).Item(0) = odtPuntoscalculados.Rows(a).Item(0) Then
                    Dim newrow As DataRow
                    newrow = odtDFormas.NewRow

                    ' The display text joins fields with " # " and " ## " markers;
                    ' cbxD_formatamaño_SelectedIndexChanged takes everything before the first '#'
                    ' as the point title, so the title must not itself contain '#'.
                    newrow(0) = separartitulo + "   #   D= " + Format(odtD_calculado.Rows(b).Item(2), "Standard") + "   ##   factor= " + Format(odtD_calculado.Rows(b).Item(1), "Standard") + "   ##   m= " + Format(odtPuntoscalculados.Rows(a).Item(1), "Standard") + "   ##   |r|= " & odtPuntoscalculados.Rows(a).Item(2)
                    ' Columns 1 to 4 keep the raw D, factor, m and |r| values beside the formatted
                    ' text, so they can be read without parsing it.
                    newrow(1) = odtD_calculado.Rows(b).Item(2)
                    newrow(2) = odtD_calculado.Rows(b).Item(1)
                    newrow(3) = odtPuntoscalculados.Rows(a).Item(1)
                    newrow(4) = odtPuntoscalculados.Rows(a).Item(2)
                    ' Column 5 is kb times the temperature from txtTemperatura times 1e9, divided
                    ' by this row's D, in scientific format; CDbl throws if the temperature text
                    ' is not numeric.
                    newrow(5) = Format(kb * CDbl(txtTemperatura.Text) * 1000000000 / odtD_calculado.Rows(b).Item(2), "Scientific")
                    odtDFormas.Rows.Add(newrow)
                End If
            Next
        Next
        ' Detaching the handler while DataSource and DisplayMember change keeps the binding's own
        ' index changes from running it. Otherwise it would set filaDseleccionada and
        ' bl_cbxD_formatamaño and make Timer2 recalculate for a row the user never chose.
        RemoveHandler cbxD_formatamaño.SelectedIndexChanged, AddressOf Me.cbxD_formatamaño_SelectedIndexChanged

        cbxD_formatamaño.DataSource = odtDFormas
        cbxD_formatamaño.DisplayMember = "Características del punto"
        AddHandler cbxD_formatamaño.SelectedIndexChanged, AddressOf Me.cbxD_formatamaño_SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Changing the sequence type marks D for recalculation through bl_Calcular_D.
    ''' </summary>
    Private Sub rbPGSE_CheckedChanged(sender As Object, e As EventArgs) Handles rbPGSE.CheckedChanged
        bl_Calcular_D = True
        rb_smsq.Enabled = True
    End Sub

    Private Sub rbSTE_CheckedChanged(sender As Object, e As EventArgs) Handles rbSTEBPP.CheckedChanged
        bl_Calcular_D = True
        rb_smsq.Enabled = True
        ' Selecting this sequence also forces rbSeno, whose own handler sets bl_Calcular_D again.
        rbSeno.Checked = True
    End Sub

    Private Sub rbDTSE_CheckedChanged(sender As Object, e As EventArgs) Handles rbDTSEBPP.CheckedChanged
        If rbDTSEBPP.Checked Then
            ' Choosing rbDTSEBPP forces rbPGSE on, so the rbPGSE handler runs too and flags D for
            ' recalculation.
            rbPGSE.Checked = True
        End If
    End Sub

    Private Sub rbSeno_CheckedChanged(sender As Object, e As EventArgs) Handles rbSeno.CheckedChanged
        bl_Calcular_D = True
    End Sub

    Private Sub rbTrap_CheckedChanged(sender As Object, e As EventArgs)
        bl_Calcular_D = True
    End Sub

    Private Sub rbRec_CheckedChanged(sender As Object, e As EventArgs) Handles rbRec.CheckedChanged
        bl_Calcular_D = True
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' When the owner is an ajusteGrafica and ReturnScientificToFit returns True, the window
        ' stays open; with any other owner, no owner or a False result, it closes.
        Dim Parent = TryCast(Owner, ajusteGrafica)
        If Parent IsNot Nothing AndAlso Parent.ReturnScientificToFit(Me) Then
            Exit Sub
        End If
        Close()
    End Sub

    Private Sub txtSecuenciaPatron_TextChanged(sender As Object, e As EventArgs) Handles txtSecuenciaPatron.TextChanged

    End Sub

    Private Sub txtTemp_muestra_TextChanged(sender As Object, e As EventArgs) Handles txtTemp_muestra.TextChanged

    End Sub

    Private Sub rbDTSE_CheckedChanged_1(sender As Object, e As EventArgs) Handles rbDTSE.CheckedChanged
        If rbDTSE.Checked Then
        End If
    End Sub


    Private Sub cbxFluido_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxFluido.SelectedIndexChanged
        'Obtenemos los coeficientes necesarios para aplicar las fórmulas del cálculo de la viscosidad
        If cbxFluido.SelectedIndex >= 0 Then
            ' The row is looked up by SelectedIndex directly, so the combo items must be in the
            ' same order as the odt_Viscosidad rows. Columns: 0 id, 2 to 5 coefficients A to D, 6
            ' and 7 Tmin and Tmax, 8 equation type, 9 base name.
            id_visco = odt_Viscosidad.Rows(cbxFluido.SelectedIndex).Item(0)
            ' Parsing with the es-ES culture reads comma-decimal strings the same way whatever the
            ' machine's culture is.
            coeficienteA = Convert.ToDouble(odt_Viscosidad.Rows(cbxFluido.SelectedIndex).Item(2), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES"))
            coeficienteB = Convert.ToDouble(odt_Viscosidad.Rows(cbxFluido.SelectedIndex).Item(3), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES"))
            coeficienteC = Convert.ToDouble(odt_Viscosidad.Rows(cbxFluido.SelectedIndex).Item(4), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES"))
            coeficienteD = Convert.ToDouble(odt_Viscosidad.Rows(cbxFluido.SelectedIndex).Item(5), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES"))
            Tmin = Convert.ToDouble(odt_Viscosidad.Rows(cbxFluido.SelectedIndex).Item(6), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES"))
            Tmax = Convert.ToDouble(odt_Viscosidad.Rows(cbxFluido.SelectedIndex).Item(7), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES"))
            tipoEcuacionViscosidad = odt_Viscosidad.Rows(cbxFluido.SelectedIndex).Item(8)
            tipoBaseViscosidad = odt_Viscosidad.Rows(cbxFluido.SelectedIndex).Item(9)
            ' Clearing the manual flag makes calcularradioatomico compute the viscosity from these
            ' coefficients instead of keeping a typed value.
            bl_txtViscosidadManual = False
        Else
            ' With no fluid selected the bounds become 0, which txtTemp_muestra_Validating treats
            ' as no range and skips its check.
            coeficienteA = 0
            coeficienteB = 0
            coeficienteC = 0
            coeficienteD = 0
            Tmin = 0
            Tmax = 0
        End If


        If bl_Temperatura_introducida = True Then
            If bl_Calcular_D_todospuntos Then
                If cbxFluido.Text <> Nothing Then
                    ' The range is inclusive. With Tmin 273 and Tmax 373, 373 passes; 374 clears
                    ' the sphere, cylinder and ellipsoid boxes and sets bl_recalcularRadio to
                    ' False. That stops txtfriccion and Timer2 from recalculating until a valid
                    ' temperature is given.
                    If Tmin <= CDbl(txtTemperatura.Text) AndAlso CDbl(txtTemperatura.Text) <= Tmax Then
                        txtTemp_muestra.BackColor = Color.FromArgb(224, 224, 224)
                        calcularradioatomico()
                        bl_recalcularRadio = True
                    Else
                        MessageBox.Show("Cambie el valor de la temperatura ya que no se encuentra entre los valores de temperatura mínima: " & Tmin & " y temperatura máxima: " & Tmax, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        txtTemp_muestra.BackColor = Color.Red
                        bl_recalcularRadio = False
                        txtResfera.Text = vbNullString
                        txtCilindro.Text = vbNullString
                        txtElipsoide.Text = vbNullString
                        txtElipsoidea.Text = vbNullString
                        txtElipsoideb.Text = vbNullString
                        txtCilindroa.Text = vbNullString
                        txtCilindrob.Text = vbNullString
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub txtTemp_muestra_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles txtTemp_muestra.Validating
        If IsNumeric(txtTemp_muestra.Text) Then
            bl_Temperatura_introducida = True
            Dim temp As String() = txtTemp_muestra.Text.Split(".")
            If temp.Length > 1 Then
                ' A decimal point becomes the current culture's decimal separator, so with a comma
                ' separator "37.5" is stored as "37,5". txtTemperatura
                ' gets the same text, and every formula reads the temperature from there through
                ' CDbl with the current culture.
                txtTemp_muestra.Text = temp(0) & System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator & temp(1)
            End If
            ' txtTemperatura is the copy every formula reads, so it changes only for numeric
            ' input; a rejected entry leaves the previous temperature there.
            txtTemperatura.Text = txtTemp_muestra.Text
        Else
            bl_Temperatura_introducida = False
            ToolTipProximaVersion.Show("Enter right temperature", txtTemp_muestra, 2000)
        End If

        If bl_Temperatura_introducida = True Then
            ' A Double compares equal to Nothing when it is 0, so the range check runs only when
            ' both bounds are non-zero, i.e. after a fluid has been loaded.
            If Tmax <> Nothing AndAlso Tmin <> Nothing Then
                If Tmin <= CDbl(txtTemperatura.Text) AndAlso CDbl(txtTemperatura.Text) <= Tmax Then
                    txtTemp_muestra.BackColor = Color.White
                Else
                    MessageBox.Show("Change the temperature value between minimum temperature: " & Tmin & " and maximum temperature: " & Tmax, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    txtTemp_muestra.BackColor = Color.Red
                End If
            End If
        End If
        ' The viscosity text must not be empty here; setting bl_recalcularRadio first also lets
        ' later friction edits and Timer2 recalculate.
        If bl_Temperatura_introducida = True Then
            If txtViscosidad.Text <> Nothing Then
                bl_recalcularRadio = True
                calcularradioatomico()
            End If
        End If
    End Sub


    Private Sub cbxD_formatamaño_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxD_formatamaño.SelectedIndexChanged
        ' Only records the row and raises the flag; Timer2_Tick does the recalculation on its next
        ' tick.
        filaDseleccionada = cbxD_formatamaño.SelectedIndex
        bl_cbxD_formatamaño = True

        Dim temp = cbxD_formatamaño.Text
        ' The text before the first '#' is the point title built in difusionFormayTamaño; it is
        ' matched against column 0 of dgvD and dgvPendiente.
        temp = Trim(temp.Split("#")(0))
        ' index seleccionado es igual a la columna seleccionada

        If dgvD.Rows.Count > 0 Then
            ' Selects every dgvD row whose title matches and deselects the rest. dgvPendiente is
            ' updated only when a dgvD row matches, so if none matches its selection is left as it
            ' was.
            For a = 0 To dgvD.Rows.Count - 1
                If dgvD.Rows(a).Cells(0).Value = temp Then
                    dgvD.Rows(a).Selected = True

                    For b = 0 To dgvPendiente.Rows.Count - 1
                        If dgvPendiente.Rows(b).Cells(0).Value = temp Then
                            dgvPendiente.Rows(b).Selected = True
                        Else
                            dgvPendiente.Rows(b).Selected = False
                        End If
                    Next
                Else
                    dgvD.Rows(a).Selected = False
                End If
            Next
        End If
    End Sub


    Private Sub txtfriccion_TextChanged(sender As Object, e As EventArgs) Handles txtfriccion.TextChanged

        ' Friction edits recalculate only while bl_recalcularRadio is set, i.e. after a valid
        ' temperature and viscosity.
        If bl_recalcularRadio = True Then
            If txtfriccion.Text <> Nothing Then
                calcularradioatomico()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Computes the viscosity from the loaded fluid unless it was entered by hand, then the sphere
    ''' radius, then calls the cylinder and ellipsoid routines, which read the friction and
    ''' viscosity boxes. Any parse failure, such as an empty friction box, ends in the message box
    ''' and leaves the later results unchanged.
    ''' </summary>
    Private Sub calcularradioatomico()
        Try
            'Viscosidad in kg/m*s

            ' Calculamos la viscosidad
            txtTemp_muestra.BackColor = Color.White

            If bl_txtViscosidadManual = False Then
                ' Equation types: 2 is A+B/T+C·T+D·T², 1 is A+B/T and 0 is A·T^B. The result is an
                ' exponent raised to base 10 or e, chosen by the base name, then scaled by 10^-3.
                ' A base name that matches neither leaves txtViscosidad as it was.
                If tipoEcuacionViscosidad = 2 Then
                    'A+B/T+C*T+D*T2
                    If tipoEcuacionViscosidad = 2 Then
                        If tipoBaseViscosidad = "Base decimal" OrElse tipoBaseViscosidad = "Decimal base" Then
                            Dim pot As Double = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * CDbl(txtTemperatura.Text) ^ 2
                            txtViscosidad.Text = 10 ^ pot * 10 ^ -3
                        Else
                            If tipoBaseViscosidad = "Base neperiana" Then
                                Dim pot As Double = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * CDbl(txtTemperatura.Text) ^ 2
                                txtViscosidad.Text = Math.E ^ pot * 10 ^ -3
                            End If
                        End If
                    Else
                        If tipoEcuacionViscosidad = 1 Then
                            'A+B/T
                            If tipoBaseViscosidad = "Base decimal" OrElse tipoBaseViscosidad = "Decimal base" Then
                                Dim pot As Double = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text)
                                ' Example with type 1 in decimal base, A = -1, B = 300, T = 300:
                                ' pot = -1 + 1 = 0, so the viscosity is 10^0 × 10^-3 = 0.001.
                                txtViscosidad.Text = 10 ^ pot * 10 ^ -3
                            Else
                                If tipoBaseViscosidad = "Base neperiana" Then
                                    Dim pot As Double = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text)
                                    txtViscosidad.Text = Math.E ^ pot * 10 ^ -3
                                End If
                            End If
                        Else
                            If tipoEcuacionViscosidad = 0 Then
                                'A*T^b
                                If tipoBaseViscosidad = "Base decimal" OrElse tipoBaseViscosidad = "Decimal base" Then
                                    Dim pot As Double = coeficienteA * CDbl(txtTemperatura.Text) ^ coeficienteB
                                    txtViscosidad.Text = 10 ^ pot * 10 ^ -3
                                Else
                                    If tipoBaseViscosidad = "Base neperiana" Then
                                        Dim pot As Double = coeficienteA * CDbl(txtTemperatura.Text) ^ coeficienteB
                                        txtViscosidad.Text = Math.E ^ pot * 10 ^ -3
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    If tipoEcuacionViscosidad = 1 Then
                        'A+B/T
                        If tipoBaseViscosidad = "Base decimal" OrElse tipoBaseViscosidad = "Decimal base" Then
                            Dim pot As Double = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text)
                            txtViscosidad.Text = 10 ^ pot * 10 ^ -3
                        Else
                            If tipoBaseViscosidad = "Base neperiana" Then
                                Dim pot As Double = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text)
                                txtViscosidad.Text = Math.E ^ pot * 10 ^ -3
                            End If
                        End If
                    Else
                        If tipoEcuacionViscosidad = 0 Then
                            'A*T^b
                            If tipoBaseViscosidad = "Base decimal" OrElse tipoBaseViscosidad = "Decimal base" Then
                                Dim pot As Double = coeficienteA * CDbl(txtTemperatura.Text) ^ coeficienteB
                                txtViscosidad.Text = 10 ^ pot * 10 ^ -3
                            Else
                                If tipoBaseViscosidad = "Base neperiana" Then
                                    Dim pot As Double = coeficienteA * CDbl(txtTemperatura.Text) ^ coeficienteB
                                    txtViscosidad.Text = Math.E ^ pot * 10 ^ -3
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            'Referente a los tamaños obtenidos partiendo del ajuste de X frente Y
            'Por el método de la esfera
            'Y radio de una esfera
            txtResfera.Text = Format(CDbl(txtfriccion.Text) / (factorC * Math.PI * CDbl(txtViscosidad.Text)) * 10 ^ 10, "Standard")
            ' The cylinder and ellipsoid routines run after the sphere radius and rely on
            ' txtViscosidad having just been written above.
            calcularradiocilindro()
            calcularradioelipsoide()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
    Private Sub calcularradiocilindro()

        ' Runs only when bl_factorP is set; the ratio p used in every formula below is read from
        ' txtP.
        If bl_factorP = True Then
            ' Replacing '.' with ',' before parsing as es-ES keeps the dot from being read as a
            ' thousands separator, so "2.5" reads as 2.5; the Double is then written back to txtP
            ' in the current culture.
            txtP.Text = Convert.ToDouble(txtP.Text.Replace(".", ","), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES"))

            'Referente a los tamaños obtenidos partiendo del ajuste de X frente Y

            ' ( (2p2 /3 )^(1/3))/(Ln(p) +b) 
            Dim b As Double = 0.312 + (0.565 / CDbl(txtP.Text)) + (0.1 / CDbl(txtP.Text) ^ 2)
            ' Example for p = 2: b = 0.312 + 0.2825 + 0.025 = 0.6195 and ra = (8/3)^(1/3) ≈ 1.387,
            ' so ra / (ln 2 + b) ≈ 1.387 / 1.313 ≈ 1.057, which then divides the sphere-style
            ' radius below. p must be positive for the logarithm.
            Dim ra As Double = (2 * CDbl(txtP.Text) ^ 2 / 3) ^ (1 / 3)
            ra = ra / (Math.Log(CDbl(txtP.Text)) + b)
            '[CILINDRO]

            txtCilindro.Text = Format(CDbl(txtfriccion.Text) / (ra * factorC * Math.PI * CDbl(txtViscosidad.Text)) * 10 ^ 10, "Standard")
            ' b and a are derived from the cylinder value r so that a·b² = 2r³/3 with a = p·b. For
            ' r = 10 and p = 2, b = (2000/6)^(1/3) ≈ 6.93 and a ≈ 13.87. Both steps read back the
            ' rounded "Standard" text, not the unrounded number.
            txtCilindrob.Text = Format(((2 * CDbl(txtCilindro.Text) ^ 3) / (3 * CDbl(txtP.Text))) ^ (1 / 3), "Standard")
            txtCilindroa.Text = Format(CDbl(txtP.Text) * CDbl(txtCilindrob.Text), "Standard")

        End If
    End Sub

End Class
