' Estimates a sphere's radius by fixed-point iteration. A shape factor is computed from the ratio
' of Rd to the current radius. The radius is then recomputed from the friction text, that factor,
' π and the viscosity, scaled by 10^10, and the loop repeats until the factor changes by no more
' than Epsilon or 1000 passes have run. The Wirtz and Chen routines share this flow and differ
' only in the factor formula: each charts the radius pass by pass, then sweeps Rd upward to chart
' the factor reached at each Rd. The form's text boxes are the shared state, read and written
' through implicit String–Double conversions, so non-numeric text raises a cast error; a third
' routine charts radius against a ratio Q for a cylinder.
Imports System.Math
Imports System.Threading.Thread
Imports ZedGraph
Partial Public Class parámetrosDifusion
    Inherits StudioForm


#Region "Graficas Wirtz Esfera"
    ''' <summary>
    ''' Reads Rd and the starting radius from txtrd and txtResfera, so both must hold numbers.
    ''' Results go to txtRwirtz, txtFactorWirtzEsfera, gb1 and two charts.
    ''' </summary>
    Private Sub CalculofactorWirtzEsfera()
        ' Wirtz Esfera
        Puntos1.Clear()
        ' Clearing the curve list, and Puntos1 above, keeps earlier runs' points and curves off
        ' the chart before redrawing.
        With zgcIterEsferaWirtz
            .GraphPane.CurveList.Clear()
            .Invalidate()
            .Refresh()
        End With
        ' Valor inicial
        Dim Rd As Double = txtrd.Text
        Dim Radio As Double = txtResfera.Text
        Dim FactorWirtzEsferaViejo, FactorWirtzEsferaNuevo As Double
        ' Starting "old" at the largest Double makes the loop run at least once, so txtRwirtz is
        ' always set. With Rd = 0, fa1 = 0 and fa2 = 1, so the factor is exactly 6 and one pass
        ' runs.
        FactorWirtzEsferaViejo = Double.MaxValue
        ' The Wirtz factor is 6 / (3·Rd/(2·R) + 1/(1 + Rd/R)); for Rd = R the sum is 1.5 + 0.5 =
        ' 2, giving 3.
        Dim fa1 As Double = (3 * Rd) / (2 * Radio)
        Dim fa2 As Double = 1 / (1 + (Rd / Radio))
        FactorWirtzEsferaNuevo = 6 / (fa1 + fa2)
        Dim cont As Integer = 0
        ' Point 0 is the starting radius, so after n passes the chart shows n + 1 points.
        Puntos1.Add(0, Radio)
        Dim Reactual As Double

        While Abs(FactorWirtzEsferaNuevo - FactorWirtzEsferaViejo) > Epsilon
            FactorWirtzEsferaViejo = FactorWirtzEsferaNuevo

            ' Viscosity is recomputed only when it was not entered by hand, from txtTemperatura
            ' and coefficients A–D. Type 2 uses A + B/T + C·T + D·T², type 1 uses A + B/T and type
            ' 0 uses A·T^B. The result is raised as a power of 10 or of e by the base label, then
            ' scaled by 10^-3. Any other type or base leaves txtViscosidad unchanged, and since
            ' nothing in the loop changes these inputs, every pass gets the same value.
            If (bl_txtViscosidadManual = False) Then
                If tipoEcuacionViscosidad = 2 Then
                    If tipoBaseViscosidad = "Base decimal" Then
                        Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text) + coeficienteC * txtTemperatura.Text + coeficienteD * txtTemperatura.Text ^ 2
                        txtViscosidad.Text = ((10 ^ exp) * 10 ^ -3)
                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                        Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text) + coeficienteC * txtTemperatura.Text + coeficienteD * txtTemperatura.Text ^ 2
                        txtViscosidad.Text = ((E ^ exp) * 10 ^ -3)
                    End If
                ElseIf tipoEcuacionViscosidad = 1 Then
                    If tipoBaseViscosidad = "Base decimal" Then
                        Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text)
                        txtViscosidad.Text = ((10 ^ exp) * 10 ^ -3)
                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                        Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text)
                        txtViscosidad.Text = ((E ^ exp) * 10 ^ -3)
                    End If
                ElseIf tipoEcuacionViscosidad = 0 Then
                    If tipoBaseViscosidad = "Base decimal" Then
                        Dim exp = coeficienteA * (txtTemperatura.Text) ^ coeficienteB
                        txtViscosidad.Text = ((10 ^ exp) * 10 ^ -3)
                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                        Dim exp = coeficienteA * (txtTemperatura.Text) ^ coeficienteB
                        txtViscosidad.Text = ((E ^ exp) * 10 ^ -3)
                    End If
                End If
            End If

            ' New radius = friction / (factor · π · viscosity) · 10^10, using the factor from the
            ' previous pass.
            Reactual = ((txtfriccion.Text) / (FactorWirtzEsferaNuevo * Math.PI * (txtViscosidad.Text))) * (10.0# ^ 10.0#)
            ' Writing with the "Standard" format (two decimals, group separators) and reading the
            ' text back into Radio rounds the radius to two decimals. This loop therefore
            ' converges on rounded radii, while the sweep below keeps full precision.
            txtRwirtz.Text = Format(Reactual, "Standard")
            Radio = txtRwirtz.Text
            fa1 = (3 * Rd) / (2 * Radio)
            fa2 = 1 / (1 + (Rd / Radio))
            FactorWirtzEsferaNuevo = 6 / (fa1 + fa2)
            cont = cont + 1
            Puntos1.Add(cont, Radio)
            ' The 1000-pass cap ends the loop even if the change never drops to Epsilon.
            If cont = 1000 Then
                Exit While
            End If
        End While

        ' The count shown is the number of passes, which is at least one.
        gb1.Text = st_Iteracion & " " & cont
        ' The curve gets a red line, white-filled diamonds and no legend entry. AxisChange then
        ' rescales the axes to the new points before Invalidate and Refresh repaint.
        Dim iter1 As ZedGraph.LineItem = Pane1.AddCurve("", Puntos1, Color.Red, SymbolType.Diamond)
        iter1.Label.IsVisible = False
        iter1.Line.Width = 1
        iter1.Symbol.Fill = New Fill(Color.White)
        zgcIterEsferaWirtz.IsAutoScrollRange = True
        zgcIterEsferaWirtz.IsScrollY2 = True
        zgcIterEsferaWirtz.IsShowPointValues = True
        zgcIterEsferaWirtz.IsAutoScrollRange = True
        zgcIterEsferaWirtz.AxisChange()
        zgcIterEsferaWirtz.Invalidate()
        zgcIterEsferaWirtz.Refresh()

        ' The reported factor is the "old" value, the one used to compute the last radius in
        ' txtRwirtz, not the one recomputed from that radius.
        txtFactorWirtzEsfera.Text = Format(FactorWirtzEsferaViejo, "Standard")

        Puntos7.Clear()
        With zgcEsferaWirtz
            .GraphPane.CurveList.Clear()
            .Invalidate()
            .Refresh()
        End With

        ' The sweep carries on from the converged radius: Rd takes Reactual + deltaRd, then +
        ' 2·deltaRd, and so on. Example: converged 5.00, deltaRd 0.5, numIterRd 3 gives Rd 5.5,
        ' 6.0, 6.5.
        For i = 0 To numIterRd - 1
            ' Rd is set from the advanced Reactual, so the x value plotted below for each step is
            ' that step's Rd.
            Reactual += deltaRd
            Rd = Reactual
            ' Each sweep step restarts from the sphere radius in txtResfera, not from the previous
            ' step's result.
            Radio = txtResfera.Text
            ' With "old" at 6, a fresh factor of exactly 6 (Rd = 0) skips the inner loop; any
            ' other value runs it at least once.
            FactorWirtzEsferaViejo = 6
            fa1 = (3 * Rd) / (2 * Radio)
            fa2 = 1 / (1 + (Rd / Radio))
            FactorWirtzEsferaNuevo = 6 / (fa1 + fa2)
            cont = 0
            ' The inner loop repeats the radius iteration without rounding and without touching
            ' txtRwirtz; only txtViscosidad is rewritten.
            While Abs(FactorWirtzEsferaNuevo - FactorWirtzEsferaViejo) > Epsilon
                FactorWirtzEsferaViejo = FactorWirtzEsferaNuevo

                If (bl_txtViscosidadManual = False) Then
                    If tipoEcuacionViscosidad = 2 Then
                        If tipoBaseViscosidad = "Base decimal" Then
                            Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text) + coeficienteC * txtTemperatura.Text + coeficienteD * txtTemperatura.Text ^ 2
                            txtViscosidad.Text = ((10 ^ exp) * 10 ^ -3)
                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                            Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text) + coeficienteC * txtTemperatura.Text + coeficienteD * txtTemperatura.Text ^ 2
                            txtViscosidad.Text = ((E ^ exp) * 10 ^ -3)
                        End If
                    ElseIf tipoEcuacionViscosidad = 1 Then
                        If tipoBaseViscosidad = "Base decimal" Then
                            Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text)
                            txtViscosidad.Text = ((10 ^ exp) * 10 ^ -3)
                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                            Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text)
                            txtViscosidad.Text = ((E ^ exp) * 10 ^ -3)
                        End If
                    ElseIf tipoEcuacionViscosidad = 0 Then
                        If tipoBaseViscosidad = "Base decimal" Then
                            Dim exp = coeficienteA * (txtTemperatura.Text) ^ coeficienteB
                            txtViscosidad.Text = ((10 ^ exp) * 10 ^ -3)
                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                            Dim exp = coeficienteA * (txtTemperatura.Text) ^ coeficienteB
                            txtViscosidad.Text = ((E ^ exp) * 10 ^ -3)
                        End If
                    End If
                End If

                Radio = ((txtfriccion.Text) / (FactorWirtzEsferaNuevo * Math.PI * (txtViscosidad.Text))) * (10.0# ^ 10.0#)
                fa1 = (3 * Rd) / (2 * Radio)
                fa2 = 1 / (1 + (Rd / Radio))
                FactorWirtzEsferaNuevo = 6 / (fa1 + fa2)
                cont = cont + 1
                If cont = 1000 Then
                    Exit While
                End If
            End While

            ' One point per Rd: x is Rd and y is the last factor computed, which is the "new"
            ' value, unlike the "old" value reported for the main run.
            Puntos7.Add(Reactual, FactorWirtzEsferaNuevo)

        Next
        ' numIterRd steps give numIterRd points; if numIterRd is zero or less the loop does not
        ' run and the curve is empty.
        Dim iter2 As ZedGraph.LineItem = Pane7.AddCurve("", Puntos7, Color.Red, SymbolType.Diamond)


        iter2.Label.IsVisible = False
        iter2.Line.Width = 1
        iter2.Symbol.Fill = New Fill(Color.White)
        zgcEsferaWirtz.IsAutoScrollRange = True
        zgcEsferaWirtz.IsScrollY2 = True
        zgcEsferaWirtz.IsShowPointValues = True
        zgcEsferaWirtz.IsAutoScrollRange = True
        zgcEsferaWirtz.AxisChange()
        zgcEsferaWirtz.Invalidate()
        zgcEsferaWirtz.Refresh()

    End Sub

#End Region

    ''' <summary>
    ''' Follows the same flow as the Wirtz sphere routine, with the factor 6 / (1 +
    ''' 0.695·(Rd/R)^2.234). It writes txtRChen, txtFactorChenEsfera, gb2 and the Chen charts.
    ''' </summary>
    Private Sub CalculofactorChenEsfera()
        ' Chen Esfera
        Puntos2.Clear()
        With zgcIterEsferaChen
            .GraphPane.CurveList.Clear()
            .Invalidate()
            .Refresh()
        End With
        ' Valor inicial
        Dim Rd As Double = txtrd.Text
        Dim Radio As Double = txtResfera.Text
        Dim FactorChenEsferaViejo, FactorChenEsferaNuevo As Double
        ' Same start as the Wirtz run: at least one pass runs, also with Rd = 0.
        FactorChenEsferaViejo = Double.MaxValue
        ' Example: Rd = R gives 1^2.234 = 1, then 1 + 0.695 = 1.695, and a factor of 6 / 1.695 ≈
        ' 3.54; Rd = 0 gives exactly 6.
        FactorChenEsferaNuevo = Rd / Radio
        FactorChenEsferaNuevo = FactorChenEsferaNuevo ^ 2.234
        FactorChenEsferaNuevo = 1 + 0.695 * (FactorChenEsferaNuevo)
        FactorChenEsferaNuevo = 6 / (FactorChenEsferaNuevo)
        Dim cont As Integer = 0
        Puntos2.Add(0, Radio)
        Dim Reactual As Double

        While Abs(FactorChenEsferaNuevo - FactorChenEsferaViejo) > Epsilon
            FactorChenEsferaViejo = FactorChenEsferaNuevo

            If (bl_txtViscosidadManual = False) Then
                If tipoEcuacionViscosidad = 2 Then
                    If tipoBaseViscosidad = "Base decimal" Then
                        Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text) + coeficienteC * txtTemperatura.Text + coeficienteD * txtTemperatura.Text ^ 2
                        txtViscosidad.Text = ((10 ^ exp) * 10 ^ -3)
                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                        Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text) + coeficienteC * txtTemperatura.Text + coeficienteD * txtTemperatura.Text ^ 2
                        txtViscosidad.Text = ((E ^ exp) * 10 ^ -3)
                    End If
                ElseIf tipoEcuacionViscosidad = 1 Then
                    If tipoBaseViscosidad = "Base decimal" Then
                        Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text)
                        txtViscosidad.Text = ((10 ^ exp) * 10 ^ -3)
                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                        Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text)
                        txtViscosidad.Text = ((E ^ exp) * 10 ^ -3)
                    End If
                ElseIf tipoEcuacionViscosidad = 0 Then
                    If tipoBaseViscosidad = "Base decimal" Then
                        Dim exp = coeficienteA * (txtTemperatura.Text) ^ coeficienteB
                        txtViscosidad.Text = ((10 ^ exp) * 10 ^ -3)
                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                        Dim exp = coeficienteA * (txtTemperatura.Text) ^ coeficienteB
                        txtViscosidad.Text = ((E ^ exp) * 10 ^ -3)
                    End If
                End If
            End If

            ' As in the Wirtz run, the radius passes through txtRChen in "Standard" format, so
            ' Radio is rounded to two decimals before the next factor.
            Reactual = ((txtfriccion.Text) / (FactorChenEsferaNuevo * Math.PI * (txtViscosidad.Text))) * (10.0# ^ 10.0#)
            txtRChen.Text = Format(Reactual, "Standard")
            Radio = txtRChen.Text
            FactorChenEsferaNuevo = Rd / Radio
            FactorChenEsferaNuevo = FactorChenEsferaNuevo ^ 2.234
            FactorChenEsferaNuevo = 1 + 0.695 * (FactorChenEsferaNuevo)
            FactorChenEsferaNuevo = 6 / (FactorChenEsferaNuevo)
            cont = cont + 1
            Puntos2.Add(cont, Radio)
            If cont = 1000 Then
                Exit While
            End If
        End While

        gb2.Text = st_Iteracion & " " & (cont)
        Dim iter1 As ZedGraph.LineItem = Pane2.AddCurve("", Puntos2, Color.Red, SymbolType.Diamond)
        iter1.Label.IsVisible = False
        iter1.Line.Width = 1
        iter1.Symbol.Fill = New Fill(Color.White)
        zgcIterEsferaChen.IsAutoScrollRange = True
        zgcIterEsferaChen.IsScrollY2 = True
        zgcIterEsferaChen.IsShowPointValues = True
        zgcIterEsferaChen.IsAutoScrollRange = True
        zgcIterEsferaChen.AxisChange()
        zgcIterEsferaChen.Invalidate()
        zgcIterEsferaChen.Refresh()

        ' As with Wirtz, the shown factor is the one that produced the final radius, not the one
        ' derived from it.
        txtFactorChenEsfera.Text = Format(FactorChenEsferaViejo, "Standard")

        Puntos8.Clear()
        With zgcEsferaChen
            .GraphPane.CurveList.Clear()
            .Invalidate()
            .Refresh()
        End With

        ' Rd steps upward from the converged Chen radius by deltaRd each time, independent of
        ' where the Wirtz sweep started.
        For i = 0 To numIterRd - 1
            Reactual += deltaRd
            Rd = Reactual
            Radio = txtResfera.Text
            ' Starting "old" at 6 skips the inner loop only when the fresh factor is exactly 6.
            FactorChenEsferaViejo = 6
            FactorChenEsferaNuevo = Rd / Radio
            FactorChenEsferaNuevo = FactorChenEsferaNuevo ^ 2.234
            FactorChenEsferaNuevo = 1 + 0.695 * (FactorChenEsferaNuevo)
            FactorChenEsferaNuevo = 6 / (FactorChenEsferaNuevo)
            cont = 0
            While Abs(FactorChenEsferaNuevo - FactorChenEsferaViejo) > Epsilon
                FactorChenEsferaViejo = FactorChenEsferaNuevo

                If (bl_txtViscosidadManual = False) Then
                    If tipoEcuacionViscosidad = 2 Then
                        If tipoBaseViscosidad = "Base decimal" Then
                            Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text) + coeficienteC * txtTemperatura.Text + coeficienteD * txtTemperatura.Text ^ 2
                            txtViscosidad.Text = ((10 ^ exp) * 10 ^ -3)
                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                            Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text) + coeficienteC * txtTemperatura.Text + coeficienteD * txtTemperatura.Text ^ 2
                            txtViscosidad.Text = ((E ^ exp) * 10 ^ -3)
                        End If
                    ElseIf tipoEcuacionViscosidad = 1 Then
                        If tipoBaseViscosidad = "Base decimal" Then
                            Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text)
                            txtViscosidad.Text = ((10 ^ exp) * 10 ^ -3)
                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                            Dim exp = coeficienteA + coeficienteB / (txtTemperatura.Text)
                            txtViscosidad.Text = ((E ^ exp) * 10 ^ -3)
                        End If
                    ElseIf tipoEcuacionViscosidad = 0 Then
                        If tipoBaseViscosidad = "Base decimal" Then
                            Dim exp = coeficienteA * (txtTemperatura.Text) ^ coeficienteB
                            txtViscosidad.Text = ((10 ^ exp) * 10 ^ -3)
                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                            Dim exp = coeficienteA * (txtTemperatura.Text) ^ coeficienteB
                            txtViscosidad.Text = ((E ^ exp) * 10 ^ -3)
                        End If
                    End If
                End If

                ' Full-precision radius; txtRChen keeps the value the main run set.
                Radio = ((txtfriccion.Text) / (FactorChenEsferaNuevo * Math.PI * (txtViscosidad.Text))) * (10.0# ^ 10.0#)
                FactorChenEsferaNuevo = Rd / Radio
                FactorChenEsferaNuevo = FactorChenEsferaNuevo ^ 2.234
                FactorChenEsferaNuevo = 1 + 0.695 * (FactorChenEsferaNuevo)
                FactorChenEsferaNuevo = 6 / (FactorChenEsferaNuevo)
                cont = cont + 1
                If cont = 1000 Then
                    Exit While
                End If
            End While

            ' x is the current Rd, y the factor left at the end of the inner loop.
            Puntos8.Add(Reactual, FactorChenEsferaNuevo)

        Next
        Dim iter2 As ZedGraph.LineItem = Pane8.AddCurve("", Puntos8, Color.Red, SymbolType.Diamond)


        iter2.Label.IsVisible = False
        iter2.Line.Width = 1
        iter2.Symbol.Fill = New Fill(Color.White)
        zgcEsferaChen.IsAutoScrollRange = True
        zgcEsferaChen.IsScrollY2 = True
        zgcEsferaChen.IsShowPointValues = True
        zgcEsferaChen.IsAutoScrollRange = True
        zgcEsferaChen.AxisChange()
        zgcEsferaChen.Invalidate()
        zgcEsferaChen.Refresh()

    End Sub

#Region "Modelo de Wirtz Cilindro Policristalino"
    ''' <summary>
    ''' Plots radius against the ratio Q for a cylinder, with factorCWirtz as an extra multiplier in
    ''' the denominator. It uses the viscosity already in txtViscosidad, which is not recomputed
    ''' here.
    ''' </summary>
    Private Sub graficaWirtzCilindroP(ByVal factorCWirtz As Double)

        Puntos9.Clear()
        With zgcCilindroWirtz
            .GraphPane.CurveList.Clear()
            .Invalidate()
            .Refresh()
        End With
        ' Q starts at 1 but is incremented before use, so the first point is at 1 + deltaP. The
        ' loop runs numIterP + 1 times and ends at 1 + (numIterP + 1)·deltaP.
        Dim Q As Double = 1
        Dim FactorCilindroWirtz As Double = factorCWirtz

        For i = 0 To numIterP
            Q += deltaP
            ' The correction term is 0.312 + 0.565/Q + 0.1/Q²; at Q = 2 it is 0.312 + 0.2825 +
            ' 0.025 = 0.6195.
            Dim FPuncilindro As Double = 0.312 + (0.565 / Q) + (0.1 / Q ^ 2)
            ' de1 = (2Q²/3)^(1/3); at Q = 2 this is (8/3)^(1/3) ≈ 1.387.
            Dim de1 As Double = 2 * Q ^ 2 / 3
            de1 = de1 ^ (1 / 3)
            Dim FChenC As Double
            ' The shape factor is de1 / (ln Q + correction); at Q = 2 it is 1.387 / (0.6931 +
            ' 0.6195) ≈ 1.057.
            FChenC = de1 / (Log(Q) + FPuncilindro)
            ' Uses the same radius formula as the sphere runs, with the product FChenC ·
            ' factorCWirtz in place of the single factor.
            Dim RChenC As Double = (txtfriccion.Text / (FChenC * FactorCilindroWirtz * PI * txtViscosidad.Text)) * (10.0# ^ 10.0#)
            ' Each point has Q as x and the computed radius as y.
            Puntos9.Add(Q, RChenC)
        Next
        Dim iter3 As ZedGraph.LineItem = Pane9.AddCurve("", Puntos9, Color.Red, SymbolType.Diamond)
        iter3.Label.IsVisible = False
        iter3.Line.Width = 1
        iter3.Symbol.Fill = New Fill(Color.White)
        zgcCilindroWirtz.IsAutoScrollRange = True
        zgcCilindroWirtz.IsScrollY2 = True
        zgcCilindroWirtz.IsShowPointValues = True
        zgcCilindroWirtz.IsAutoScrollRange = True
        zgcCilindroWirtz.AxisChange()
        zgcCilindroWirtz.Invalidate()
        zgcCilindroWirtz.Refresh()

    End Sub

#End Region
End Class
