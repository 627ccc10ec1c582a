' Turns each row of odtPuntoscalculados into a scaled value measured against the patrón settings,
' and fills odtD_calculado, which backs the dgvD grid. A timer tick does this work only while the
' three calculation flags are all set. It first works out the patrón's effective time,
' tauMayusculaPGSE, from txtDe and txtDem; the formula depends on the patrón sequence text and the
' gradient shape text. Each point is then handled by the formula for the checked sequence radio
' button and shape radio button. Its column 1 value is divided by a nucleus factor, a squared
' small-delta ratio and a time ratio, then multiplied by cbxD over txtm. Afterwards the tick calls
' difusionFormayTamaño, resets the selection and the WirtzChen flag arrays, clears bl_Calcular_D
' so the next tick does nothing, and may refresh the radius.
Imports Microsoft.VisualBasic.CompilerServices
Imports Microsoft.Office.Interop
Imports System.Globalization
Imports System.Math
Imports ZedGraph
Imports PelbeTor.SmallMolecules

Partial Public Class parámetrosDifusion
    Inherits StudioForm
#Region "Calcular Valor D en el punto analizado"

    ''' <summary>
    ''' Fires on every timer tick, but does work only while bl_Calcular_D, bl_Calcular_D_todospuntos
    ''' and bl_Temperatura_introducida are all True.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim DDRec As Double

        If bl_Calcular_D And bl_Calcular_D_todospuntos And bl_Temperatura_introducida Then
            ' Both patrón times are parsed with the es-ES culture, where the comma is the decimal
            ' separator, so "2,5" reads as 2.5; a text that does not parse throws FormatException.
            Dim tau As Double = Convert.ToDouble(txtDe.Text, CultureInfo.CreateSpecificCulture("es-ES"))
            ' deltasmayuscula is twice the txtDem value, so 3 gives 6. PGSE and DSTE keep
            ' deltasminuscula at the single value, so Δ/6 and Δ/8 below equal a third and a
            ' quarter of the single small delta.
            Dim deltasmayuscula As Double = Convert.ToDouble(txtDem.Text, CultureInfo.CreateSpecificCulture("es-ES")) * 2

            Dim deltasminuscula As Double
            Dim deltasmagic As Double
            Dim D3 As Double
            Dim factorQnaturalNucleo As Double
            'DECLARACIONES PARA PGSE/PGSTE
            Dim tauStudio1PGSE As Double
            Dim tauStudio2PGSE As Double
            Dim tauMayusculaPGSE As Double
            Dim factorForma As Double
            Dim E0studioH As Double
            Dim Dstudio0 As Double
            Dim factorP As Double
            Dim factorQ As Double
            Dim factorA As Double
            'PGSE O PGSTE


            If txtSecuenciaPatron.Text = "PGSE/PGSTE" Then
                deltasminuscula = Convert.ToDouble(txtDem.Text, CultureInfo.CreateSpecificCulture("es-ES"))

                If txtFgradiente.Text = "Rectangular" Then
                    ' Example: tau 100 and txtDem 3 give deltasmayuscula 6 and tauMayusculaPGSE
                    ' 100 − 1 = 99. That is tau minus a third of the small delta, the same
                    ' correction the rectangular point formulas apply as DeltaMin/3.
                    tauMayusculaPGSE = tau - deltasmayuscula / 6
                ElseIf txtFgradiente.Text = "Seno" Then
                    factorForma = 4 / Pow(PI, 2)
                    ' The 4/π² factor (about 0.405) folded in here comes back out for sine points,
                    ' which put the same factor in their denominator, so for a sine patrón and
                    ' sine points it cancels.
                    tauMayusculaPGSE = (tau - deltasmayuscula / 8) * factorForma
                ElseIf txtFgradiente.Text = "SMSQ" Then
                    factorForma = 0.81
                    ' The coefficient (1484π² − 207)/(4860π²) works out to about 0.30103, the same
                    ' as 2·(0.5 − tauSMSQ) in the SMSQ point branch. The 0.81 here matches the two
                    ' 0.9 factors applied there.
                    tauMayusculaPGSE = (tau - ((1484 * Pow(PI, 2) - 207) / (4860 * Pow(PI, 2))) * deltasminuscula) * factorForma
                End If

            ElseIf txtSecuenciaPatron.Text = "STE-BPP" Then
                ' For STE-BPP the small delta is doubled, in step with the doubling of column 4 in
                ' the STE-BPP point loop.
                deltasminuscula = Convert.ToDouble(txtDem.Text, CultureInfo.CreateSpecificCulture("es-ES")) * 2

                If txtFgradiente.Text = "Rectangular" Then
                    ' txtDminBPP gives the gap between gradients, and half of it is subtracted, as
                    ' the point formulas subtract half of column 8. Example: tau 100, txtDem 3
                    ' (deltasmayuscula 6) and gap 2 give 100 − 2 − 1 = 97.
                    tauMayusculaPGSE = tau - deltasmayuscula * 1 / 3 - Convert.ToDouble(txtDminBPP.Text, CultureInfo.CreateSpecificCulture("es-ES")) / 2
                ElseIf txtFgradiente.Text = "Seno" Then
                    factorForma = 4 * Pow(1 / PI, 2)
                    tauMayusculaPGSE = (tau - deltasmayuscula * 5 / 16 - Convert.ToDouble(txtDminBPP.Text, CultureInfo.CreateSpecificCulture("es-ES")) / 2) * factorForma
                ElseIf txtFgradiente.Text = "SMSQ" Then
                    factorForma = 0.81
                    ' The coefficient (6344π² − 207)/(4·4860π²) is about 0.32526, which agrees
                    ' with the 0.32525 used for SMSQ points in the STE-BPP loop.
                    tauMayusculaPGSE = (tau - ((6344 * Pow(PI, 2) - 207) / (4860 * 4 * Pow(PI, 2))) * deltasmayuscula - Convert.ToDouble(txtDminBPP.Text, CultureInfo.CreateSpecificCulture("es-ES")) / 2) * factorForma

                End If


            ElseIf txtSecuenciaPatron.Text = "DSTE" Then
                ' DSTE keeps the single small delta, so deltasmayuscula/4 is half of it, matching
                ' the DeltaMin/2 term in the DSTE point factorQ. Only rectangular and sine shapes
                ' are handled for this sequence.
                deltasminuscula = Convert.ToDouble(txtDem.Text, CultureInfo.CreateSpecificCulture("es-ES"))

                If txtFgradiente.Text = "Rectangular" Then
                    tauMayusculaPGSE = tau - deltasmayuscula / 3
                ElseIf txtFgradiente.Text = "Seno" Then
                    factorForma = 4 / Pow(PI, 2)
                    tauMayusculaPGSE = (tau - deltasmayuscula / 4) * factorForma
                End If

            End If

            If rbSeno.Checked = True Then
                DeltaM_formagradiente = DeltaMayuscula
                DeltaMin_formagradiente = DeltaMinuscula
            End If
            If rbRec.Checked = True Then
                DeltaM_formagradiente = DeltaMayuscula
                DeltaMin_formagradiente = DeltaMinuscula
            End If

            ' Each sequence block clears odtD_calculado before adding rows, so if more than one of
            ' these radio buttons were checked, only the last block's rows would remain.
            If rbPGSE.Checked = True Then
                odtD_calculado.Clear()
                Dim odtPuntosAuxiliarD_PGSE As DataTable = odtPuntoscalculados
                ' With no points the table stays empty and the grid is not rebound, but the steps
                ' after this If still run.
                If odtPuntosAuxiliarD_PGSE.Rows.Count <> 0 Then
                    For r As Integer = 0 To odtPuntosAuxiliarD_PGSE.Rows.Count - 1
                        ' factorQnaturalNucleo is 1 when the point's nucleus (column 3) equals
                        ' txtNucleo. Otherwise it is the squared ratio of both nuclei's odt_Nucleo
                        ' column 2 values, found by name in column 1. Values 2 and 4 give 0.25.
                        ' When a name appears twice the last row wins, and when a name is not
                        ' found the variable keeps its value from an earlier row.
                        If Not (txtNucleo.Text = odtPuntosAuxiliarD_PGSE.Rows(r)(3)) Then
                            If odt_Nucleo.Rows.Count <> 0 Then
                                For q As Integer = 0 To odt_Nucleo.Rows.Count - 1
                                    If txtNucleo.Text = odt_Nucleo.Rows(q)(1) Then
                                        tauStudio2PGSE = Convert.ToDouble(odt_Nucleo.Rows(q)(2), CultureInfo.CreateSpecificCulture("es-ES"))
                                    End If
                                    If odtPuntosAuxiliarD_PGSE.Rows(r)(3) = odt_Nucleo.Rows(q)(1) Then
                                        tauStudio1PGSE = Convert.ToDouble(odt_Nucleo.Rows(q)(2), CultureInfo.CreateSpecificCulture("es-ES"))
                                    End If
                                Next
                            End If
                            factorQnaturalNucleo = Pow((tauStudio1PGSE / tauStudio2PGSE), 2)

                        Else
                            factorQnaturalNucleo = 1
                        End If


                        ' Columns 5 and 4 give the point's big and small delta. They go into
                        ' shared fields, so after the loop those fields hold the last row's
                        ' values.
                        DeltaM_formagradiente = CDbl(odtPuntosAuxiliarD_PGSE.Rows(r)(5))
                        DeltaMin_formagradiente = CDbl(odtPuntosAuxiliarD_PGSE.Rows(r)(4))
                        ' The point's shape comes from the radio buttons, not from the patrón
                        ' shape text, so a sine point can be scaled against a rectangular patrón.
                        If rbSeno.Checked = True Then
                            ' D3 is the squared ratio of the point's small delta to the patrón's;
                            ' 3 against 2 gives 2.25.
                            D3 = Pow((DeltaMin_formagradiente / deltasminuscula), 2)
                            ' Example: big delta 50 and small delta 4 give 50 − 1 = 49, and over a
                            ' tauMayusculaPGSE of 98 that is 0.5.
                            deltasmagic = (DeltaM_formagradiente - DeltaMin_formagradiente / 4) / tauMayusculaPGSE

                            factorForma = 4 * Pow(1 / PI, 2)
                            ' Column 1 is divided by the combined factor, then multiplied by cbxD
                            ' and divided by txtm. Column 1 = 10 with a nucleus factor of 1, D3 =
                            ' 1, deltasmagic = 0.5 and factorForma ≈ 0.405 gives about 49.3 before
                            ' the cbxD/txtm scaling.
                            DDRec = (Convert.ToDouble(odtPuntosAuxiliarD_PGSE.Rows(r)(1), CultureInfo.CreateSpecificCulture("es-ES")) / (factorQnaturalNucleo * D3 * deltasmagic * factorForma)) * Convert.ToDouble(cbxD.Text, CultureInfo.CreateSpecificCulture("es-ES")) / Convert.ToDouble(txtm.Text, CultureInfo.CreateSpecificCulture("es-ES"))
                            Dim nFilaD_pgse_seno As DataRow = odtD_calculado.NewRow
                            ' Output column 0 copies the point's key, column 1 holds only the
                            ' inverse combined factor and column 2 the scaled result; every branch
                            ' fills the rows this way.
                            nFilaD_pgse_seno(0) = odtPuntosAuxiliarD_PGSE.Rows(r)(0)
                            nFilaD_pgse_seno(1) = 1 / (factorQnaturalNucleo * D3 * deltasmagic * factorForma)
                            nFilaD_pgse_seno(2) = DDRec
                            odtD_calculado.Rows.Add(nFilaD_pgse_seno)
                        ElseIf rbRec.Checked = True Then
                            D3 = Pow((DeltaMin_formagradiente / deltasminuscula), 2)
                            ' Rectangular points subtract a third of the small delta, as the
                            ' rectangular patrón formula does.
                            deltasmagic = (DeltaM_formagradiente - DeltaMin_formagradiente / 3) / tauMayusculaPGSE
                            DDRec = (Convert.ToDouble(odtPuntosAuxiliarD_PGSE.Rows(r)(1), CultureInfo.CreateSpecificCulture("es-ES")) / (factorQnaturalNucleo * D3 * deltasmagic)) * Convert.ToDouble(cbxD.Text, CultureInfo.CreateSpecificCulture("es-ES")) / Convert.ToDouble(txtm.Text, CultureInfo.CreateSpecificCulture("es-ES"))
                            Dim nFila As DataRow = odtD_calculado.NewRow
                            nFila(0) = odtPuntosAuxiliarD_PGSE.Rows(r)(0)
                            nFila(1) = 1 / (factorQnaturalNucleo * D3 * deltasmagic)
                            nFila(2) = DDRec
                            odtD_calculado.Rows.Add(nFila)
                        ElseIf rb_smsq.Checked = True Then
                            D3 = Pow((DeltaMin_formagradiente / deltasminuscula), 2)
                            ' tauSMSQ comes to about 0.3495, so 2·(tauSMSQ − 0.5) is about −0.301,
                            ' and the numerator is the big delta minus about 0.301 of the small
                            ' delta.
                            Dim tauSMSQ As Double = 0.34732510288065843
                            tauSMSQ += 23 / (1080 * Pow(PI, 2))
                            deltasmagic = (DeltaM_formagradiente + 2 * (tauSMSQ - 0.5) * DeltaMin_formagradiente) / tauMayusculaPGSE
                            ' The two 0.9 factors make 0.81 in all, the same factor the SMSQ
                            ' patrón formulas fold into tauMayusculaPGSE, so it cancels when both
                            ' are SMSQ.
                            deltasmagic = 0.9 * deltasmagic
                            deltasmagic = 0.9 * deltasmagic

                            Dim Fin_patron = Convert.ToDouble(odtPuntosAuxiliarD_PGSE.Rows(r)(1), CultureInfo.CreateSpecificCulture("es-ES"))

                            tauSMSQ = 0.34732510288065843
                            tauSMSQ += 23 / (1080 * Pow(PI, 2))

                            Dim DeltaM_SMSQ As Double = (DeltaM_formagradiente + 2 * (tauSMSQ - 0.5) * DeltaMin_formagradiente)
                            DeltaM_SMSQ = 0.9 * DeltaM_SMSQ
                            DeltaM_SMSQ = 0.9 * DeltaM_SMSQ

                            Dim a1DSMSQ As Double

                            a1DSMSQ = Fin_patron / (Pow(DeltaMin_formagradiente, 2) * Pow(26.75, 2) * DeltaM_SMSQ)

                            ' Same division and cbxD/txtm scaling as the other shapes, with
                            ' Fin_patron as the column 1 value.
                            DDRec = (Fin_patron / (factorQnaturalNucleo * D3 * deltasmagic)) * Convert.ToDouble(cbxD.Text, CultureInfo.CreateSpecificCulture("es-ES")) / Convert.ToDouble(txtm.Text, CultureInfo.CreateSpecificCulture("es-ES"))
                            Dim nFila As DataRow = odtD_calculado.NewRow
                            nFila(0) = odtPuntosAuxiliarD_PGSE.Rows(r)(0)
                            nFila(1) = 1 / (factorQnaturalNucleo * D3 * deltasmagic)
                            nFila(2) = DDRec
                            odtD_calculado.Rows.Add(nFila)

                        End If
                    Next
                    ' Binding after the loop shows all rows at once; column 0, the point key, is
                    ' hidden from view.
                    dgvD.DataSource = odtD_calculado
                    dgvD.Columns(0).Visible = False
                End If

                odtPuntosAuxiliarD_PGSE = Nothing
                ' difusionFormayTamaño runs only after odtD_calculado is filled for every point,
                ' so it sees the complete set of results.
                difusionFormayTamaño()
                cbxD_formatamaño.DisplayMember = "Características del punto"
                filaDseleccionada = 0
                bl_cbxD_formatamaño = True
                ' ReDim without Preserve discards the earlier flags, so all start False, sized to
                ' odtDFormas after difusionFormayTamaño has run. An empty odtDFormas gives an
                ' upper bound of −1, a zero-length first dimension.
                ReDim bl_RectasWirtzChenEsfera(odtDFormas.Rows.Count - 1, 1, 1)
                ReDim bl_RectasWirtzChenCilindro(odtDFormas.Rows.Count - 1, 1, 1)
                ReDim bl_RectasWirtzChenElipsoide(odtDFormas.Rows.Count - 1, 1, 1)

            End If
            'STEBBPPINVERTIDOOOOOOOOO
            If rbSTEBPP.Checked = True Then
                DeltaMin_formagradiente = DeltaMin_formagradiente * 2

                odtD_calculado.Clear()
                Dim odtPuntosAuxiliarD_STEBPP As DataTable = odtPuntoscalculados
                If odtPuntosAuxiliarD_STEBPP.Rows.Count <> 0 Then

                    ' The nucleus factor is worked out exactly as in the PGSE loop.
                    For r As Integer = 0 To odtPuntosAuxiliarD_STEBPP.Rows.Count - 1
                        If Not (txtNucleo.Text = odtPuntosAuxiliarD_STEBPP.Rows(r)(3)) Then
                            If odt_Nucleo.Rows.Count <> 0 Then
                                For q As Integer = 0 To odt_Nucleo.Rows.Count - 1
                                    If txtNucleo.Text = odt_Nucleo.Rows(q)(1) Then
                                        tauStudio2PGSE = Convert.ToDouble(odt_Nucleo.Rows(q)(2), CultureInfo.CreateSpecificCulture("es-ES"))
                                    End If
                                    If odtPuntosAuxiliarD_STEBPP.Rows(r)(3) = odt_Nucleo.Rows(q)(1) Then
                                        tauStudio1PGSE = Convert.ToDouble(odt_Nucleo.Rows(q)(2), CultureInfo.CreateSpecificCulture("es-ES"))
                                    End If
                                Next
                            End If
                            factorQnaturalNucleo = Pow((tauStudio1PGSE / tauStudio2PGSE), 2)
                        Else
                            factorQnaturalNucleo = 1
                        End If
                        DeltaM_formagradiente = CDbl(odtPuntosAuxiliarD_STEBPP.Rows(r)(5))
                        ' The point's small delta is doubled to match an STE-BPP patrón's doubled
                        ' deltasminuscula. Column 8 gives the gap, half of which every shape
                        ' formula subtracts.
                        DeltaMin_formagradiente = CDbl(odtPuntosAuxiliarD_STEBPP.Rows(r)(4) * 2)
                        delta_entre_gradientes = CDbl(odtPuntosAuxiliarD_STEBPP.Rows(r)(8))
                        If rbSeno.Checked = True Then
                            D3 = Pow((DeltaMin_formagradiente / deltasminuscula), 2)

                            factorForma = 4 * Pow(1 / PI, 2)
                            ' Example: big delta 50, doubled small delta 16 and gap 2 give 50 − 5
                            ' − 1 = 44, times 4/π² ≈ 17.8, before the division by
                            ' tauMayusculaPGSE.
                            deltasmagic = (DeltaM_formagradiente - 5 * DeltaMin_formagradiente / 16 - delta_entre_gradientes / 2) * factorForma
                            deltasmagic = deltasmagic / tauMayusculaPGSE
                            DDRec = (Convert.ToDouble(odtPuntosAuxiliarD_STEBPP.Rows(r)(1), CultureInfo.CreateSpecificCulture("es-ES")) / (factorQnaturalNucleo * D3 * deltasmagic)) * Convert.ToDouble(cbxD.Text, CultureInfo.CreateSpecificCulture("es-ES")) / Convert.ToDouble(txtm.Text, CultureInfo.CreateSpecificCulture("es-ES"))
                            Dim nFilaD_stebpp_seno As DataRow = odtD_calculado.NewRow
                            nFilaD_stebpp_seno(0) = odtPuntosAuxiliarD_STEBPP.Rows(r)(0)
                            Dim D3studioH = 1 / (factorQnaturalNucleo * D3 * deltasmagic)
                            nFilaD_stebpp_seno(1) = D3studioH
                            nFilaD_stebpp_seno(2) = DDRec
                            odtD_calculado.Rows.Add(nFilaD_stebpp_seno)
                        ElseIf rbRec.Checked = True Then
                            D3 = Pow((DeltaMin_formagradiente / deltasminuscula), 2)
                            ' Uses the same terms as the rectangular STE-BPP patrón formula: a
                            ' third of the small delta and half the gap.
                            deltasmagic = (DeltaM_formagradiente - DeltaMin_formagradiente / 3 - delta_entre_gradientes / 2) / tauMayusculaPGSE
                            DDRec = (Convert.ToDouble(odtPuntosAuxiliarD_STEBPP.Rows(r)(1), CultureInfo.CreateSpecificCulture("es-ES")) / (factorQnaturalNucleo * D3 * deltasmagic)) * Convert.ToDouble(cbxD.Text, CultureInfo.CreateSpecificCulture("es-ES")) / Convert.ToDouble(txtm.Text, CultureInfo.CreateSpecificCulture("es-ES"))
                            Dim nFilaD_stebpp_rec As DataRow = odtD_calculado.NewRow
                            nFilaD_stebpp_rec(0) = odtPuntosAuxiliarD_STEBPP.Rows(r)(0)
                            nFilaD_stebpp_rec(1) = 1 / (factorQnaturalNucleo * D3 * deltasmagic)
                            nFilaD_stebpp_rec(2) = DDRec
                            odtD_calculado.Rows.Add(nFilaD_stebpp_rec)
                        ElseIf rb_smsq.Checked = True Then
                            D3 = Pow((DeltaMin_formagradiente / deltasminuscula), 2)
                            deltasmagic = 0.81
                            ' The 0.81 factor and the 0.32525 coefficient match the SMSQ STE-BPP
                            ' patrón formula (coefficient ≈ 0.32526), so equal timings give a time
                            ' ratio close to 1.
                            deltasmagic = deltasmagic * (DeltaM_formagradiente - DeltaMin_formagradiente * 0.32525 - delta_entre_gradientes / 2) / tauMayusculaPGSE
                            DDRec = (Convert.ToDouble(odtPuntosAuxiliarD_STEBPP.Rows(r)(1), CultureInfo.CreateSpecificCulture("es-ES")) / (factorQnaturalNucleo * D3 * deltasmagic)) * Convert.ToDouble(cbxD.Text, CultureInfo.CreateSpecificCulture("es-ES")) / Convert.ToDouble(txtm.Text, CultureInfo.CreateSpecificCulture("es-ES"))
                            Dim nFilaD_stebpp_rec As DataRow = odtD_calculado.NewRow
                            nFilaD_stebpp_rec(0) = odtPuntosAuxiliarD_STEBPP.Rows(r)(0)
                            nFilaD_stebpp_rec(1) = 1 / (factorQnaturalNucleo * D3 * deltasmagic)
                            nFilaD_stebpp_rec(2) = DDRec
                            odtD_calculado.Rows.Add(nFilaD_stebpp_rec)
                        End If
                    Next
                    dgvD.DataSource = odtD_calculado
                    dgvD.Columns(0).Visible = False
                End If

                odtPuntosAuxiliarD_STEBPP = Nothing
                difusionFormayTamaño()
                cbxD_formatamaño.DisplayMember = "Características del punto"
                filaDseleccionada = 0
                bl_cbxD_formatamaño = True
                ReDim bl_RectasWirtzChenEsfera(odtDFormas.Rows.Count - 1, 1, 1)
                ReDim bl_RectasWirtzChenCilindro(odtDFormas.Rows.Count - 1, 1, 1)
                ReDim bl_RectasWirtzChenElipsoide(odtDFormas.Rows.Count - 1, 1, 1)

            End If
            'DEfinicion del Dsomething DSTE o DSTEBBP
            If rbDTSE.Checked = True Then
                odtD_calculado.Clear()
                Dim odtPuntosaAuxiliarD As DataTable = odtPuntoscalculados
                If odtPuntosaAuxiliarD.Rows.Count <> 0 Then

                    For r As Integer = 0 To odtPuntosaAuxiliarD.Rows.Count - 1
                        ' Same nucleus lookup as above; E0studioH holds the txtNucleo value and
                        ' Dstudio0 the point's.
                        If Not (txtNucleo.Text = odtPuntosaAuxiliarD.Rows(r)(3)) Then
                            If odt_Nucleo.Rows.Count <> 0 Then
                                For q As Integer = 0 To odt_Nucleo.Rows.Count - 1
                                    If txtNucleo.Text = odt_Nucleo.Rows(q)(1) Then
                                        E0studioH = Convert.ToDouble(odt_Nucleo.Rows(q)(2), CultureInfo.CreateSpecificCulture("es-ES"))
                                    End If
                                    If odtPuntosaAuxiliarD.Rows(r)(3) = odt_Nucleo.Rows(q)(1) Then
                                        Dstudio0 = Convert.ToDouble(odt_Nucleo.Rows(q)(2), CultureInfo.CreateSpecificCulture("es-ES"))
                                    End If
                                Next
                            End If

                            factorQnaturalNucleo = Pow((Dstudio0 / E0studioH), 2)
                        Else
                            factorQnaturalNucleo = 1
                        End If

                        DeltaM_formagradiente = CDbl(odtPuntosaAuxiliarD.Rows(r)(5))
                        DeltaMin_formagradiente = CDbl(odtPuntosaAuxiliarD.Rows(r)(4))
                        ' In the sine case, column 4 and every delta1_DSTE entry equal to
                        ' DeltaMin_misecuencia are scaled by 0.636.
                        If rbSeno.Checked = True Then
                            factorP = Pow((odtPuntosaAuxiliarD.Rows(r)(4) * 0.636) / Convert.ToDouble(txtDem.Text, CultureInfo.CreateSpecificCulture("es-ES")), 2)
                            For aux_for As Integer = 0 To delta1_DSTE.Length - 1
                                ' Each delta1_DSTE entry is a code with a D or a P. "D16" splits
                                ' on D into {"", "16"}, goes through Valor_D_numerico and is
                                ' multiplied by 1000. A code without D, such as "P1", splits on P,
                                ' goes through Valor_P_numerico and is divided by 1000. A code
                                ' with neither letter has no index 1 and throws.
                                Dim Dim_primer_numero() As String = delta1_DSTE(aux_for).Split("D")
                                If Dim_primer_numero.Length = 1 Then
                                    Dim_primer_numero = delta1_DSTE(aux_for).Split("P")
                                    delta1_DSTE_numero(aux_for) = Valor_P_numerico(Dim_primer_numero(1)) / 1000
                                    If delta1_DSTE(aux_for) = DeltaMin_misecuencia Then
                                        delta1_DSTE_numero(aux_for) = delta1_DSTE_numero(aux_for) * 0.636
                                    End If
                                Else
                                    delta1_DSTE_numero(aux_for) = Valor_D_numerico(Dim_primer_numero(1)) * 1000
                                    If delta1_DSTE(aux_for) = DeltaMin_misecuencia Then
                                        delta1_DSTE_numero(aux_for) = delta1_DSTE_numero(aux_for) * 0.636
                                    End If
                                End If
                            Next
                            If T_DSTE = DeltaMin_misecuencia Then 'Es decir si el un gradiente de lectura ha sido utilizado como elemento del ciclo de espera Tx, su duración no será D/2 sinoo D/2*2*0.636
                                T_DSTE_numero = Valor_D_numerico(16) * 0.636
                            End If

                            If DeltaMin_misecuencia = "D16" Then
                                delta_entre_gradientes = delta_entre_gradientes * 0.636
                            End If
                        Else
                            ' Rectangular: factorP uses the raw column 4 value over txtDem, and
                            ' the delta1_DSTE entries are decoded without any 0.636 scaling.
                            factorP = Pow(odtPuntosaAuxiliarD.Rows(r)(4) / txtDem.Text, 2)
                            For aux_for As Integer = 0 To delta1_DSTE.Length - 1
                                Dim Dim_primer_numero() As String = delta1_DSTE(aux_for).Split("D")
                                If Dim_primer_numero.Length = 1 Then
                                    Dim_primer_numero = delta1_DSTE(aux_for).Split("P")
                                    delta1_DSTE_numero(aux_for) = Valor_P_numerico(Dim_primer_numero(1)) / 1000
                                Else
                                    delta1_DSTE_numero(aux_for) = Valor_D_numerico(Dim_primer_numero(1)) * 1000
                                End If
                            Next
                            ' In the rectangular case T_DSTE_numero is rebuilt from
                            ' Valor_D_numerico(16) times 1000 on every row.
                            T_DSTE_numero = Valor_D_numerico(16) * 1000
                        End If
                        'Dsomething ajustado de DSTE (E0 en Ts necesita corrección por el gradiente pulsado complejo del STE (Gt)) 
                        Dim Dsomething = delta1_DSTE_numero(0) * 0.5 - delta1_DSTE_numero(1) * 2 - delta1_DSTE_numero(2) - delta1_DSTE_numero(3) * 2 - delta1_DSTE_numero(4) * 3 - delta1_DSTE_numero(5)
                        ' Dsomething needs at least six decoded entries. Entries 10, 1, 1, 1, 1, 1
                        ' give 5 − 2 − 1 − 2 − 3 − 1 = −4, and with T_DSTE_numero at 20 this line
                        ' stores 2·(20 − 4) = 32.
                        T_DSTE_numero = 2 * (T_DSTE_numero + Dsomething)
                        ' factorQ is 4/π² times the big delta minus half the small delta, over the
                        ' patrón time, for both shapes. Example: 50 and 4 give 48 × 0.405 ≈ 19.5,
                        ' and over 39 about 0.5.
                        factorQ = 4 / Pow(PI, 2)
                        factorQ = factorQ * (DeltaM_formagradiente - (DeltaMin_formagradiente / 2))
                        factorQ = factorQ / tauMayusculaPGSE
                        ' Squared ratio of the row's small delta to the patrón's deltasminuscula;
                        ' 2 against 4 gives 0.25.
                        factorP = Pow((DeltaMin_formagradiente / deltasminuscula), 2)
                        'Aqui se empieza a corregir el cálculo del tauMayusculaPGSE debido al DSTE
                        'section del Elemento patrón

                        Dim numerator = CDbl(odtPuntosaAuxiliarD.Rows(r)(1))
                        ' The three factors are combined into one divisor for column 1, and the
                        ' result is scaled by cbxD over txtm like the other sequences.
                        Dim denominator = factorQnaturalNucleo * factorP * factorQ
                        Dim dterm = Convert.ToDouble(cbxD.Text, CultureInfo.CreateSpecificCulture("es-ES"))
                        Dim mterm = Convert.ToDouble(txtm.Text, CultureInfo.CreateSpecificCulture("es-ES"))
                        Dim dprom_S As Double = numerator / denominator * dterm / mterm

                        Dim nFilaD_DSTE1 As DataRow = odtD_calculado.NewRow
                        nFilaD_DSTE1(0) = odtPuntosaAuxiliarD.Rows(r)(0)
                        nFilaD_DSTE1(1) = 1 / (factorQnaturalNucleo * factorP * factorQ)
                        nFilaD_DSTE1(2) = dprom_S
                        odtD_calculado.Rows.Add(nFilaD_DSTE1)

                    Next
                    dgvD.DataSource = odtD_calculado
                    dgvD.Columns(0).Visible = False
                End If

                odtPuntosaAuxiliarD = Nothing
                difusionFormayTamaño()
                cbxD_formatamaño.DisplayMember = "Características del punto"
                filaDseleccionada = 0
                bl_cbxD_formatamaño = True
                ReDim bl_RectasWirtzChenEsfera(odtDFormas.Rows.Count - 1, 1, 1)
                ReDim bl_RectasWirtzChenCilindro(odtDFormas.Rows.Count - 1, 1, 1)
                ReDim bl_RectasWirtzChenElipsoide(odtDFormas.Rows.Count - 1, 1, 1)
            End If

            'DSTE-BPP
            If rbDTSEBPP.Checked = True Then
                odtD_calculado.Clear()
                Dim odtPuntosAuxiliarDSTEBBP As DataTable = odtPuntoscalculados
                If odtPuntosAuxiliarDSTEBBP.Rows.Count <> 0 Then

                    For r As Integer = 0 To odtPuntosAuxiliarDSTEBBP.Rows.Count - 1
                        ' Same nucleus factor as in the DSTE loop.
                        If Not (txtNucleo.Text = odtPuntosAuxiliarDSTEBBP.Rows(r)(3)) Then
                            If odt_Nucleo.Rows.Count <> 0 Then
                                For q As Integer = 0 To odt_Nucleo.Rows.Count - 1
                                    If txtNucleo.Text = odt_Nucleo.Rows(q)(1) Then
                                        E0studioH = Convert.ToDouble(odt_Nucleo.Rows(q)(2), CultureInfo.CreateSpecificCulture("es-ES"))
                                    End If
                                    If odtPuntosAuxiliarDSTEBBP.Rows(r)(3) = odt_Nucleo.Rows(q)(1) Then
                                        Dstudio0 = Convert.ToDouble(odt_Nucleo.Rows(q)(2), CultureInfo.CreateSpecificCulture("es-ES"))
                                    End If
                                Next
                            End If

                            factorQnaturalNucleo = Pow((Dstudio0 / E0studioH), 2)
                        Else
                            factorQnaturalNucleo = 1
                        End If

                        DeltaM_formagradiente = CDbl(odtPuntosAuxiliarDSTEBBP.Rows(r)(5))
                        DeltaMin_formagradiente = CDbl(odtPuntosAuxiliarDSTEBBP.Rows(r)(4))
                        ' The gap is read again from column 8 for each row, so the 0.636 scaling
                        ' further down applies once per row.
                        delta_entre_gradientes = CDbl(odtPuntosAuxiliarDSTEBBP.Rows(r)(8))
                        If rbSeno.Checked = True Then
                            ' This factorP feeds dprom_S directly. Column 4 of 5 and txtDem 3 give
                            ' (5 × 0.636 / 3)² ≈ 1.124.
                            factorP = Pow((odtPuntosAuxiliarDSTEBBP.Rows(r)(4) * 0.636) / Convert.ToDouble(txtDem.Text, CultureInfo.CreateSpecificCulture("es-ES")), 2)
                            For aux_for As Integer = 0 To delta1_DSTE.Length - 1
                                Dim Dim_primer_numero() As String = delta1_DSTE(aux_for).Split("D")
                                If Dim_primer_numero.Length = 1 Then
                                    Dim_primer_numero = delta1_DSTE(aux_for).Split("P")
                                    delta1_DSTE_numero(aux_for) = Valor_P_numerico(Dim_primer_numero(1)) / 1000
                                    If delta1_DSTE(aux_for) = DeltaMin_misecuencia Then
                                        delta1_DSTE_numero(aux_for) = delta1_DSTE_numero(aux_for) * 0.636
                                    End If
                                Else
                                    delta1_DSTE_numero(aux_for) = Valor_D_numerico(Dim_primer_numero(1)) * 1000
                                    If delta1_DSTE(aux_for) = DeltaMin_misecuencia Then
                                        delta1_DSTE_numero(aux_for) = delta1_DSTE_numero(aux_for) * 0.636
                                    End If
                                End If
                            Next
                            ' T_DSTE_numero starts each row from Valor_D_numerico(16) times 1000,
                            ' then is scaled by 0.636 when T_DSTE equals DeltaMin_misecuencia.
                            T_DSTE_numero = Valor_D_numerico(16) * 1000
                            If T_DSTE = DeltaMin_misecuencia Then 'Es decir si el un gradiente de lectura ha sido utilizado como elemento del ciclo de espera Tx, su duración no será D/2 sinoo D/2*2*0.636
                                T_DSTE_numero = T_DSTE_numero * 0.636
                            End If

                            ' When DeltaMin_misecuencia is "D16", the gap for this row is scaled
                            ' by 0.636 before it enters factorA.
                            If DeltaMin_misecuencia = "D16" Then
                                delta_entre_gradientes = delta_entre_gradientes * 0.636
                            End If
                        Else
                            ' Rectangular: the plain squared ratio of column 4 to txtDem, so 6
                            ' over 3 gives 4.
                            factorP = Pow(odtPuntosAuxiliarDSTEBBP.Rows(r)(4) / Convert.ToDouble(txtDem.Text, CultureInfo.CreateSpecificCulture("es-ES")), 2)
                            For aux_for As Integer = 0 To delta1_DSTE.Length - 1
                                Dim Dim_primer_numero() As String = delta1_DSTE(aux_for).Split("D")
                                If Dim_primer_numero.Length = 1 Then
                                    Dim_primer_numero = delta1_DSTE(aux_for).Split("P")
                                    delta1_DSTE_numero(aux_for) = Valor_P_numerico(Dim_primer_numero(1)) / 1000
                                Else
                                    delta1_DSTE_numero(aux_for) = Valor_D_numerico(Dim_primer_numero(1)) * 1000
                                End If
                            Next
                            T_DSTE_numero = Valor_D_numerico(16) * 1000
                        End If
                        'Dsomething ajustado de DSTE (E0 en Ts necesita corrección por el gradiente pulsado complejo del STE (Gt)) 
                        Dim Dsomething As Double = delta1_DSTE_numero(0) * 0.5 - delta1_DSTE_numero(1) * 2 - delta1_DSTE_numero(2) - delta1_DSTE_numero(3) * 2 - delta1_DSTE_numero(4) * 3 - delta1_DSTE_numero(5)
                        ' Doubles the sum of the decoded T value and Dsomething, giving the time
                        ' term that factorA starts from.
                        T_DSTE_numero = 2 * (T_DSTE_numero + Dsomething)

                        ' Example: T 10, small delta 3 and gap 2 give 10 + 4 + 3 = 17 before the
                        ' division by the reference's tauMayusculaPGSE, as in the other sequences.
                        factorA = T_DSTE_numero + (4 * DeltaMin_formagradiente / 3) + (3 * delta_entre_gradientes / 2)
                        ' Dividing by tauMayusculaPGSE makes factorA a ratio to the patrón time,
                        ' so 17 over 34 gives 0.5.
                        factorA = factorA / tauMayusculaPGSE

                        ' The measured value, cbxD.Text and txtm.Text are parsed with the es-ES
                        ' culture, as elsewhere.
                        Dim dprom_S As Double = Convert.ToDouble(odtPuntosAuxiliarDSTEBBP.Rows(r)(1), CultureInfo.CreateSpecificCulture("es-ES")) / (factorQnaturalNucleo * factorP * factorA) * Convert.ToDouble(cbxD.Text, CultureInfo.CreateSpecificCulture("es-ES")) / Convert.ToDouble(txtm.Text, CultureInfo.CreateSpecificCulture("es-ES"))

                        Dim nFilaD_DSTE1 As DataRow = odtD_calculado.NewRow
                        nFilaD_DSTE1(0) = odtPuntosAuxiliarDSTEBBP.Rows(r)(0)
                        nFilaD_DSTE1(1) = 1 / (factorQnaturalNucleo * factorP * factorA) 'factorA=(Ts+2*Tg)** con Tg de STEBBPP
                        nFilaD_DSTE1(2) = dprom_S
                        odtD_calculado.Rows.Add(nFilaD_DSTE1)

                    Next
                    dgvD.DataSource = odtD_calculado
                    dgvD.Columns(0).Visible = False
                End If
                odtPuntosAuxiliarDSTEBBP = Nothing
                difusionFormayTamaño()
                cbxD_formatamaño.DisplayMember = "Características del punto"
                filaDseleccionada = 0
                bl_cbxD_formatamaño = True
                ReDim bl_RectasWirtzChenEsfera(odtDFormas.Rows.Count - 1, 1, 1)
                ReDim bl_RectasWirtzChenCilindro(odtDFormas.Rows.Count - 1, 1, 1)
                ReDim bl_RectasWirtzChenElipsoide(odtDFormas.Rows.Count - 1, 1, 1)

            End If
            ' Clearing bl_Calcular_D stops later ticks from redoing the work until it is set
            ' again; bl_factorQ and bl_factorP are set True after every run.
            bl_Calcular_D = False
            bl_factorQ = True
            bl_factorP = True
            ' In VB, comparing a string to Nothing with = is also True for an empty string, so an
            ' empty fluid or point selection skips the radius update.
            If cbxFluido.Text = Nothing OrElse cbxD_formatamaño.Text = Nothing Then
            Else
                'ACTUALIZO EL RADIO ATÓMICO
                If bl_recalcularRadio = True Then
                    ' Only when bl_recalcularRadio is True does txtP get the text "2" before
                    ' calcularradioatomico runs.
                    txtP.Text = 2
                    Call calcularradioatomico()
                End If
            End If
        End If

    End Sub
#End Region

End Class
