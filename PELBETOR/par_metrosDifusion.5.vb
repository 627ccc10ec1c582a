' Plots a shape factor against a distance rd that grows in deltaRd steps, for a cylinder and for
' an ellipsoid, each by two methods. It also recomputes the ellipsoid radius and semi-axes when
' the Q box is validated. The Wirtz routines run an inline fixed-point loop for each rd: a radius
' built from friction, viscosity and the current factor is fed back into 6/(Wcy+W5) until
' successive factors differ by at most Epsilon, giving up after 100 passes. The Chen routines hand
' the same sweep to ChenIteration.Solve and report failure in the pane title instead of a dialog.
' All four routines read form text boxes and shared fields such as numIterRd, deltaRd, Epsilon and
' the viscosity coefficients. Each clears its point list and curves first, so a rerun replaces its
' graph.
Imports System.Globalization
Imports ZedGraph

Partial Public Class parámetrosDifusion
    Inherits StudioForm


    'parametros para dibujar la grafica de RD vs aRD del cilindro y del elipsoide


    'Epsilon





    Private Sub calcuolarCilindroWirtz()
        'cilindro !!!

        Pwirtz = txtPWirtz.Text
        ' lnIter counts fixed-point passes for the current rd, seguir becomes True only when 100
        ' passes elapse without convergence, and deltaradio accumulates rd across the whole sweep.
        Dim lnIter As Int32
        Dim seguir As Boolean = False
        Dim deltaradio As Double = 0



        Dim rd As Double
        Dim radio As Double
        Dim frascacioncilindro As Double

        Dim i As Integer
        Dim myviscosidad As Double
        Dim myfricciontr As Double
        Dim myradio As Double
        Dim galfa As Double
        Dim w As Double
        Dim aRD As Double
        Dim W1 As Double
        Dim Wcy As Double
        Dim Wcn As Double
        Dim bcyfi = 6
        Dim bcnfi = 6
        Dim W5 As Double
        Dim W6 As Double
        Dim W7 As Double


        ' Clearing the points and curves first makes a rerun replace the previous curve instead of
        ' stacking a second one on the pane.
        Puntos9.Clear()
        zgcCilindroWirtz.GraphPane.CurveList.Clear()
        zgcCilindroWirtz.Invalidate()

        zgcCilindroWirtz.Refresh()

        ' rd is advanced before use, so the first point sits at deltaRd, not at 0, and numIterRd
        ' points are plotted unless the iteration fails.
        For i = 0 To numIterRd - 1


            deltaradio = deltaradio + deltaRd
            rd = deltaradio

            ' txtCilindro only seeds the first factor through an implicit string-to-Double
            ' conversion; later passes overwrite radio with the computed radius.
            radio = txtCilindro.Text 'cilindro
            rd = deltaradio

            bcyfi = 6
            ' Starting factor: rd = radio gives Wcy = 1.5 and W5 = 0.5, so the factor is 6/2 = 3;
            ' rd = 2·radio gives 6/(3 + 1/3) = 1.8.
            Wcy = (3 * rd) / (2 * radio)   'cuidado
            W5 = 1 / (1 + (rd / radio))  '//cilindro
            frascacioncilindro = (6 / (Wcy + W5))
            Dim frascacioncilindromu As Double

            ' The pass counter and the increment are reset for every rd, so each point gets its
            ' own 100-pass budget; the increment starts at 1 so the loop is entered whenever
            ' Epsilon is below 1.
            lnIter = 0
            Dim incrementofrascacioncilindro As Double = 1
            Dim acn As Double
            Dim gcn As Double

            ' Each pass turns the factor into a radius and the radius into a new factor; the loop
            ' ends when one pass changes the factor by at most Epsilon.
            While (Math.Abs(incrementofrascacioncilindro) > Epsilon)
                frascacioncilindromu = frascacioncilindro
                'hay que calcula la viscosidad

                If bl_txtViscosidadManual = False Then

                    ' Type 2 uses A + B/T + C·T + D·T² as the exponent, type 1 keeps A + B/T, type
                    ' 0 uses A·T^B; the base text picks 10^x or e^x and the result is scaled by
                    ' 1e-3.
                    If tipoEcuacionViscosidad = 2 Then

                        If tipoBaseViscosidad = "Base decimal" Then


                            Dim viscosidadPlogaritmo1 As Double
                            viscosidadPlogaritmo1 = coeficienteA + coeficienteB / txtTemperatura.Text + coeficienteC * txtTemperatura.Text + coeficienteD * Math.Pow(txtTemperatura.Text, 2)
                            txtViscosidad.Text = Math.Pow(10, viscosidadPlogaritmo1) * Math.Pow(10, -3)

                        ElseIf tipoBaseViscosidad = "Base neperiana" Then

                            Dim viscosidadPlogaritmo1 As Double
                            viscosidadPlogaritmo1 = coeficienteA + coeficienteB / txtTemperatura.Text + coeficienteC * txtTemperatura.Text + coeficienteD * Math.Pow(txtTemperatura.Text, 2)
                            txtViscosidad.Text = Math.Pow(Math.E, viscosidadPlogaritmo1) * Math.Pow(10, -3)
                        End If

                    ElseIf tipoEcuacionViscosidad = 1 Then

                        If tipoBaseViscosidad = "Base decimal" Then
                            Dim exponente As Double


                            exponente = coeficienteA + coeficienteB / txtTemperatura.Text
                            txtViscosidad.Text = Math.Pow(10, exponente) * Math.Pow(10, -3)

                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                            Dim exponente As Double

                            exponente = coeficienteA + coeficienteB / txtTemperatura.Text
                            txtViscosidad.Text = Math.Pow(Math.E, exponente) * Math.Pow(10, -3)
                        End If

                    ElseIf tipoEcuacionViscosidad = 0 Then
                        If tipoBaseViscosidad = "Base decimal" Then
                            Dim parte1 As Double

                            parte1 = coeficienteA * Math.Pow(txtTemperatura.Text, coeficienteB)


                            txtViscosidad.Text = Math.Pow(10, parte1) * Math.Pow(10, -3)
                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                            Dim parte1 As Double

                            parte1 = coeficienteA * Math.Pow(txtTemperatura.Text, coeficienteB)
                            txtViscosidad.Text = Math.Pow(Math.E, parte1) * Math.Pow(10, -3)
                        End If

                    End If
                End If

                ' Wirtz cylinder shape factor from the axial ratio P: W1 = 0.312 + 0.565/P +
                ' 0.1/P², factor = (2P²/3)^(1/3) / (ln P + W1). For P = 2: W1 ≈ 0.62, (8/3)^(1/3)
                ' ≈ 1.387, ln 2 ≈ 0.693, factor ≈ 1.057.
                W1 = 0.312 + 0.565 / Pwirtz + 0.1 / (Pwirtz ^ 2)
                myradio = ((2 * (Pwirtz ^ 2)) / 3) ^ (1 / 3)
                myradio = myradio / (Math.Log(Pwirtz) + W1)
                ' Radius = friction / (shape factor · current factor · π · viscosity) · 1e10; the
                ' "Standard" format rounds it to two decimals before it converts back to Double,
                ' so the loop works with the rounded radius.
                radio = Strings.Format(((txtfriccion.Text / (myradio * frascacioncilindro * Math.PI * txtViscosidad.Text)) * Math.Pow(10, 10)), "Standard")
                Wcy = (3 * rd) / (2 * radio)   'cuidado
                W5 = 1 / (1 + (rd / radio))  '//cilindro
                frascacioncilindro = (6 / (Wcy + W5))
                lnIter = lnIter + 1
                ' The signed change of the factor in this pass drives both the loop test and the
                ' oscillation check below.
                incrementofrascacioncilindro = frascacioncilindro - frascacioncilindromu

                ' From pass 97 on, the increments of passes 97, 98 and 99 are compared by
                ' magnitude to detect a steady oscillation that would never meet the Epsilon test;
                ' pass 96 does nothing.
                If lnIter = 96 Then
                ElseIf lnIter = 97 Then
                    acn = incrementofrascacioncilindro
                ElseIf lnIter = 98 Then
                    gcn = incrementofrascacioncilindro
                ElseIf lnIter = 99 Then
                    ' acn and gcn become the absolute differences ||Δ97|−|Δ98|| and ||Δ98|−|Δ99||;
                    ' increments 0.02, −0.02, 0.02 give 0 and 0, so the last two factors are
                    ' averaged and accepted.
                    acn = Math.Abs(acn) - Math.Abs(gcn)
                    gcn = Math.Abs(gcn) - Math.Abs(incrementofrascacioncilindro)
                    If acn < 0 Then
                        acn = acn * -1
                    End If
                    If gcn < 0 Then
                        gcn = gcn * -1
                    End If
                    If acn < Epsilon Then
                        If gcn < Epsilon Then
                            frascacioncilindro = (frascacioncilindro + frascacioncilindromu) / 2
                            GoTo finBucle
                        End If
                    End If
                ElseIf lnIter = 100 Then

                    ' Reaching pass 100 marks failure and jumps to finBucle, where the message is
                    ' shown.
                    seguir = True
                    GoTo finBucle
                End If

            End While

            'dibujar el grafico

finBucle:   If seguir Then
                ' On failure the sweep stops, but the points already gathered for smaller rd are
                ' still drawn below.
                MessageBox.Show("Se ha superado en numero de iteraciones para la convervencia", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit For
            End If
            ' One point per rd: the x value is rd, the y value is the accepted factor.
            Puntos9.Add(deltaradio, frascacioncilindro)

        Next
        Dim myCurva10 As LineItem
        ' The curve is drawn in red with no symbols and no legend label.
        myCurva10 = Pane9.AddCurve("", Puntos9, Color.Red, SymbolType.None)
        myCurva10.Label.IsVisible = False
        myCurva10.Line.Width = 1
        myCurva10.Symbol.Fill = New Fill(Color.White)


        zgcCilindroWirtz.IsAutoScrollRange = True
        zgcCilindroWirtz.IsScrollY2 = True
        zgcCilindroWirtz.IsShowPointValues = True
        zgcCilindroWirtz.IsAutoScrollRange = True
        ' AxisChange rescales the axes to the new points; Invalidate and Refresh then repaint at
        ' once.
        zgcCilindroWirtz.AxisChange()
        zgcCilindroWirtz.Invalidate()
        zgcCilindroWirtz.Refresh()


    End Sub



    '* Calcula la gráfica del cilindro según la formulación de Chen y Evans

    Private Sub calcularCilindroChen()

        ' Same rd sweep as the Wirtz cylinder, but each rd is solved by ChenIteration.Solve, with
        ' the shape factor computed once from P and the viscosity taken from ChenFluidViscosity.
        Puntos10.Clear()
        zgcCilindroChen.GraphPane.CurveList.Clear()

        ' Any exception from parsing a text box or from the solver empties the points and writes a
        ' message into the pane title instead of showing a dialog.
        Try
            Pchen = txtPChen.Text
            ' Neither the shape factor nor the viscosity depends on rd, so both are computed once
            ' outside the loop.
            Dim factorForma As Double = ChenIteration.CylinderShapeFactor(Pchen)
            Dim fluidViscosity As Double = ChenFluidViscosity()
            Dim frictionCoefficient As Double = txtfriccion.Text
            Dim stokesPointRadius As Double = CDbl(txtCilindro.Text)

            Dim deltaradio As Double = 0
            For i As Integer = 0 To numIterRd - 1
                deltaradio += deltaRd
                Dim result As ChenIterationResult = ChenIteration.Solve(frictionCoefficient, fluidViscosity, factorForma, deltaradio, stokesPointRadius)
                ' A single non-converged rd discards every point, including earlier ones, and
                ' shows the solver's reason in the title; Exit Sub still runs Finally, so the
                ' empty chart is repainted.
                If Not result.Converged Then
                    Puntos10.Clear()
                    Pane10.Title.Text = "Chen · " & result.FailureReason
                    Exit Sub
                End If
                Puntos10.Add(deltaradio, result.Factor)
            Next i

            ' Clearing the title removes a failure message left by an earlier run.
            Pane10.Title.Text = ""
            Dim myCurva10 As LineItem
            myCurva10 = Pane10.AddCurve("", Puntos10, Color.Red, SymbolType.None)
            myCurva10.Label.IsVisible = False
            myCurva10.Line.Width = 1
            myCurva10.Symbol.Fill = New Fill(Color.White)
        Catch ex As Exception
            Puntos10.Clear()
            Pane10.Title.Text = "Chen · cálculo no válido"
        Finally
            ' Runs after success, failure and exception alike, so the chart always reflects the
            ' current point list.
            zgcCilindroChen.IsAutoScrollRange = True
            zgcCilindroChen.IsScrollY2 = True
            zgcCilindroChen.IsShowPointValues = True
            zgcCilindroChen.AxisChange()
            zgcCilindroChen.Invalidate()
            zgcCilindroChen.Refresh()
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors the Wirtz cylinder sweep with the same loop, stop rules and 100-pass limit, but
    ''' seeds from txtElipsoide and uses a shape factor chosen by the axial ratio in txtQWirtz.
    ''' </summary>
    Private Sub calcularElipsoideWirtz()

        'ELIPSOIDE
        Qwirtz = txtQWirtz.Text
        Dim lnIter As Int32
        Dim seguir As Boolean = False
        Dim deltaradio As Double = 0


        Dim rd As Double
        Dim radio As Double
        Dim frascacionElipsoide As Double

        Dim i As Integer
        Dim myviscosidad As Double
        Dim myfricciontr As Double
        Dim myradio As Double
        Dim galfa As Double
        Dim w As Double
        Dim aRD As Double
        Dim W1 As Double
        Dim Wcy As Double
        Dim Wcn As Double
        Dim bcyfi = 6
        Dim bcnfi = 6
        Dim W5 As Double
        Dim W6 As Double
        Dim W7 As Double


        Puntos11.Clear()
        zgcElipsoideWirtz.GraphPane.CurveList.Clear()
        zgcElipsoideWirtz.Invalidate()

        zgcElipsoideWirtz.Refresh()

        For i = 0 To numIterRd - 1


            deltaradio = deltaradio + deltaRd
            rd = deltaradio

            ' As in the cylinder routine, this only seeds the first factor; the loop replaces
            ' radio each pass.
            radio = txtElipsoide.Text
            rd = deltaradio

            bcyfi = 6
            Wcy = (3 * rd) / (2 * radio)   'cuidado
            W5 = 1 / (1 + (rd / radio))
            frascacionElipsoide = (6 / (Wcy + W5))
            Dim frascacioncilindromu As Double

            lnIter = 0
            Dim incrementofrascacioncilindro As Double = 1
            Dim acn As Double
            Dim gcn As Double

            While (Math.Abs(incrementofrascacioncilindro) > Epsilon)
                frascacioncilindromu = frascacionElipsoide
                'hay que calcula la viscosidad

                If bl_txtViscosidadManual = False Then

                    ' Same viscosity rebuild as in the cylinder routine, written back to
                    ' txtViscosidad on every pass.
                    If tipoEcuacionViscosidad = 2 Then

                        If tipoBaseViscosidad = "Base decimal" Then


                            Dim viscosidadPlogaritmo1 As Double
                            viscosidadPlogaritmo1 = coeficienteA + coeficienteB / txtTemperatura.Text + coeficienteC * txtTemperatura.Text + coeficienteD * Math.Pow(txtTemperatura.Text, 2)
                            txtViscosidad.Text = Math.Pow(10, viscosidadPlogaritmo1) * Math.Pow(10, -3)

                        ElseIf tipoBaseViscosidad = "Base neperiana" Then

                            Dim viscosidadPlogaritmo1 As Double
                            viscosidadPlogaritmo1 = coeficienteA + coeficienteB / txtTemperatura.Text + coeficienteC * txtTemperatura.Text + coeficienteD * Math.Pow(txtTemperatura.Text, 2)
                            txtViscosidad.Text = Math.Pow(Math.E, viscosidadPlogaritmo1) * Math.Pow(10, -3)
                        End If

                    ElseIf tipoEcuacionViscosidad = 1 Then

                        If tipoBaseViscosidad = "Base decimal" Then
                            Dim exponente As Double


                            exponente = coeficienteA + coeficienteB / txtTemperatura.Text
                            txtViscosidad.Text = Math.Pow(10, exponente) * Math.Pow(10, -3)

                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                            Dim exponente As Double

                            exponente = coeficienteA + coeficienteB / txtTemperatura.Text
                            txtViscosidad.Text = Math.Pow(Math.E, exponente) * Math.Pow(10, -3)
                        End If

                    ElseIf tipoEcuacionViscosidad = 0 Then
                        If tipoBaseViscosidad = "Base decimal" Then
                            Dim parte1 As Double

                            parte1 = coeficienteA * Math.Pow(txtTemperatura.Text, coeficienteB)


                            txtViscosidad.Text = Math.Pow(10, parte1) * Math.Pow(10, -3)
                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                            Dim parte1 As Double

                            parte1 = coeficienteA * Math.Pow(txtTemperatura.Text, coeficienteB)
                            txtViscosidad.Text = Math.Pow(Math.E, parte1) * Math.Pow(10, -3)
                        End If

                    End If
                End If

                ' q ≥ 1 takes the prolate branch through ChenIteration.EllipsoidShapeFactor; q
                ' below 1 takes the oblate formula, so q = 1 counts as prolate.
                If txtQWirtz.Text >= 1 Then
                    'ELIPSOIDE PROLATO
                    myradio = ChenIteration.EllipsoidShapeFactor(CDbl(txtQWirtz.Text))
                    radio = Strings.Format(((txtfriccion.Text / (myradio * frascacionElipsoide * Math.PI * txtViscosidad.Text)) * Math.Pow(10, 10)), "Standard")

                Else
                    'ELIPSOIDE OBLATO
                    myradio = Math.Sqrt(1 - Math.Pow(txtQWirtz.Text, 2))
                    ' Oblate factor = √(1−q²) / (q^(2/3) · ln((1+√(1−q²))/q)), real only for 0 < q
                    ' < 1. For q = 0.5: √0.75 ≈ 0.866, 0.5^(2/3) ≈ 0.630, ln 3.732 ≈ 1.317, factor
                    ' ≈ 0.866/0.830 ≈ 1.04.
                    myradio = myradio / ((Math.Pow(txtQWirtz.Text, (2 / 3))) * Math.Log((1 + Math.Sqrt(1 - Math.Pow(txtQWirtz.Text, 2))) / txtQWirtz.Text))
                    radio = Strings.Format(((txtfriccion.Text / (myradio * frascacionElipsoide * Math.PI * txtViscosidad.Text)) * Math.Pow(10, 10)), "Standard")
                End If

                ' Same factor update as the cylinder: the new radius feeds Wcy and W5.
                Wcy = (3 * rd) / (2 * radio)   'cuidado
                W5 = 1 / (1 + (rd / radio))
                frascacionElipsoide = (6 / (Wcy + W5))
                lnIter = lnIter + 1
                incrementofrascacioncilindro = frascacionElipsoide - frascacioncilindromu

                ' Same oscillation check over passes 97 to 99 and the same failure at pass 100.
                If lnIter = 96 Then
                ElseIf lnIter = 97 Then
                    acn = incrementofrascacioncilindro
                ElseIf lnIter = 98 Then
                    gcn = incrementofrascacioncilindro
                ElseIf lnIter = 99 Then
                    acn = Math.Abs(acn) - Math.Abs(gcn)
                    gcn = Math.Abs(gcn) - Math.Abs(incrementofrascacioncilindro)
                    If acn < 0 Then
                        acn = acn * -1
                    End If
                    If gcn < 0 Then
                        gcn = gcn * -1
                    End If
                    If acn < Epsilon Then
                        If gcn < Epsilon Then
                            frascacionElipsoide = (frascacionElipsoide + frascacioncilindromu) / 2
                            GoTo finBucle
                        End If
                    End If
                ElseIf lnIter = 100 Then

                    seguir = True
                    GoTo finBucle
                End If

            End While

            'dibujar el grafico

finBucle:   If seguir Then
                ' Failure stops the sweep, and the points gathered so far are still plotted.
                MessageBox.Show("Se ha superado en numero de iteraciones para la convervencia", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit For
            End If

            Puntos11.Add(deltaradio, frascacionElipsoide)
        Next
        Dim myCurva10 As LineItem
        myCurva10 = Pane11.AddCurve("", Puntos11, Color.Red, SymbolType.None)
        myCurva10.Label.IsVisible = False
        myCurva10.Line.Width = 1
        myCurva10.Symbol.Fill = New Fill(Color.White)

        zgcElipsoideWirtz.IsAutoScrollRange = True
        zgcElipsoideWirtz.IsScrollY2 = True
        zgcElipsoideWirtz.IsShowPointValues = True
        zgcElipsoideWirtz.IsAutoScrollRange = True
        zgcElipsoideWirtz.AxisChange()
        zgcElipsoideWirtz.Invalidate()
        zgcElipsoideWirtz.Refresh()


    End Sub

    '* Calcula la gráfica del elipsoide según la formulación de Chen y Evans

    Private Sub calcularElipsoideChen()

        ' Same structure as the Chen cylinder routine, with the factor taken from Q through
        ' EllipsoidShapeFactor, the seed radius from txtElipsoide, and output to Puntos12 and
        ' Pane12.
        Puntos12.Clear()
        zgcElipsoideChen.GraphPane.CurveList.Clear()

        Try
            Qchen = txtQChen.Text
            Dim factorForma As Double = ChenIteration.EllipsoidShapeFactor(Qchen)
            Dim fluidViscosity As Double = ChenFluidViscosity()
            Dim frictionCoefficient As Double = txtfriccion.Text
            Dim stokesPointRadius As Double = CDbl(txtElipsoide.Text)

            Dim deltaradio As Double = 0
            For i As Integer = 0 To numIterRd - 1
                deltaradio += deltaRd
                Dim result As ChenIterationResult = ChenIteration.Solve(frictionCoefficient, fluidViscosity, factorForma, deltaradio, stokesPointRadius)
                ' One failed rd empties the whole curve and shows the reason; Finally still
                ' repaints.
                If Not result.Converged Then
                    Puntos12.Clear()
                    Pane12.Title.Text = "Chen · " & result.FailureReason
                    Exit Sub
                End If
                Puntos12.Add(deltaradio, result.Factor)
            Next i

            Pane12.Title.Text = ""
            Dim myCurva12 As LineItem
            myCurva12 = Pane12.AddCurve("", Puntos12, Color.Red, SymbolType.None)
            myCurva12.Label.IsVisible = False
            myCurva12.Line.Width = 1
            myCurva12.Symbol.Fill = New Fill(Color.White)
        Catch ex As Exception
            Puntos12.Clear()
            Pane12.Title.Text = "Chen · cálculo no válido"
        Finally
            zgcElipsoideChen.IsAutoScrollRange = True
            zgcElipsoideChen.IsScrollY2 = True
            zgcElipsoideChen.IsShowPointValues = True
            zgcElipsoideChen.AxisChange()
            zgcElipsoideChen.Invalidate()
            zgcElipsoideChen.Refresh()
        End Try

    End Sub

    ''' <summary>
    ''' The first statement swaps '.' for ',' and parses with es-ES culture, so "1.5" and "1,5" both
    ''' read as 1.5; it runs even when bl_factorQ is False and needs txtQ to hold a number.
    ''' </summary>
    Private Sub calcularradioelipsoide()
        'Wirtz


        txtQ.Text = Convert.ToDouble(txtQ.Text.Replace(".", ","), CultureInfo.CreateSpecificCulture("es-ES"))
        If bl_factorQ = True Then
            Dim myradio As Double
            If txtQ.Text >= 1 Then
                'ELIPSOIDE PROLATO
                myradio = ChenIteration.EllipsoidShapeFactor(CDbl(txtQ.Text))
                ' Equivalent radius = friction / (shape factor · factorC · π · viscosity) · 1e10,
                ' rounded to two decimals by the "Standard" format.
                txtElipsoide.Text = Strings.Format(((txtfriccion.Text / (myradio * factorC * Math.PI * txtViscosidad.Text)) * Math.Pow(10, 10)), "Standard")
                ' Prolate semi-axes: a = R / q^(1/3) and b = q·a, so a²·b = R³; R = 10 and q = 8
                ' give a = 5 and b = 40.
                txtElipsoidea.Text = Strings.Format((txtElipsoide.Text / (txtQ.Text ^ (1 / 3))), "Standard")
                txtElipsoideb.Text = Strings.Format((txtQ.Text * txtElipsoidea.Text), "Standard")
            Else
                'ELIPSOIDE OBLATO
                myradio = Math.Sqrt(1 - Math.Pow(txtQ.Text, 2))
                myradio = myradio / ((Math.Pow(txtQ.Text, (2 / 3))) * Math.Log((1 + Math.Sqrt(1 - Math.Pow(txtQ.Text, 2))) / txtQ.Text))
                txtElipsoide.Text = Strings.Format(((txtfriccion.Text / (myradio * factorC * Math.PI * txtViscosidad.Text)) * Math.Pow(10, 10)), "Standard")
                ' Oblate semi-axes: a = R / q^(2/3) and b = q·a, so a·b² = R³; R = 10 and q =
                ' 0.125 give a = 40 and b = 5.
                txtElipsoidea.Text = Strings.Format((txtElipsoide.Text / (txtQ.Text ^ (2 / 3))), "Standard")
                txtElipsoideb.Text = Strings.Format((txtQ.Text * txtElipsoidea.Text), "Standard")
            End If

        End If


    End Sub

    ''' <summary>
    ''' Empty text clears bl_factorQ. A positive number sets it and, when bl_recalcularRadio is on,
    ''' recomputes the ellipsoid. Other input only shows a message: e.Cancel is never set, so focus
    ''' still leaves the box and bl_factorQ keeps its earlier value.
    ''' </summary>
    Private Sub TextBox1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtQ.Validating


        If txtQ.Text = Nothing Then
            bl_factorQ = False
            Exit Sub
        Else
            'Realizo la comprobacion  para ver si es numerico o no
            If (IsNumeric(txtQ.Text)) Then
                If txtQ.Text > 0 Then
                    bl_factorQ = True
                    Dim valores As String()
                    ' Splitting on '.' and joining the first two parts with a comma turns "2.5"
                    ' into "2,5"; text with no dot is left as it is.
                    valores = txtQ.Text.Split(".")
                    If valores.Length > 1 Then
                        txtQ.Text = valores(0) & "," & valores(1)
                    End If
                    If bl_recalcularRadio = True Then
                        calcularradioelipsoide()
                        ' The flag is raised only after a recalculation has actually run.
                        bl_cbxD_formatamaño = True
                    End If
                    Exit Sub
                Else
                    MessageBox.Show("Debe de ser un valor mayor que 0", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                MessageBox.Show("Debe de ser un valor numérico", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same pattern for txtP, except the value must exceed 1 (the &gt; 0 test adds nothing) and
    ''' calcularradiocilindro does the recalculation.
    ''' </summary>
    Private Sub txtP_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtP.Validating

        If txtP.Text = Nothing Then
            bl_factorP = False
            Exit Sub
        Else
            'Realizo la comprobacion  para ver si es numerico o no
            If (IsNumeric(txtP.Text)) Then
                If txtP.Text > 0 AndAlso txtP.Text > 1 Then
                    bl_factorP = True
                    Dim valores As String()
                    valores = txtP.Text.Split(".")
                    If valores.Length > 1 Then
                        txtP.Text = valores(0) & "," & valores(1)
                    End If
                    If bl_recalcularRadio = True Then
                        calcularradiocilindro()
                        bl_cbxD_formatamaño = True
                    End If
                    Exit Sub
                Else
                    MessageBox.Show("Debe de ser un valor mayor que 1", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                MessageBox.Show("Debe de ser un valor numérico", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If


    End Sub

End Class
