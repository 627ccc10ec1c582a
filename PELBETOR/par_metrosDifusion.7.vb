' Computes particle radii for cylinder and ellipsoid models from a friction value, a solvent
' viscosity and a shape factor, using two correction schemes, and plots how the radius evolves.
' The Wirtz routines work directly on the form's text boxes. Each pass recomputes the viscosity
' from temperature unless it was entered by hand, turns the current factor into a new radius, and
' turns that radius back into a factor, until the factor settles or 1000 passes are done. The Chen
' routines pass the same inputs to ChenIteration.Solve, keep its result in a diagnostics field,
' and either plot its radius path or report why it failed. The check-box handlers record per-row
' selections in shared flag arrays indexed by filaDseleccionada, and a shared handler builds the
' hover text for the six size-and-shape plots.
Imports System.ComponentModel
Imports System.Globalization
Imports ZedGraph

Partial Public Class parámetrosDifusion
    Inherits StudioForm


    ''' <summary>
    ''' Fixed-point loop for the cylinder. The factor starts at 6, and each pass derives a radius
    ''' from the factor and then a new factor from that radius. It ends when two successive factors
    ''' agree within Epsilon. Results go to txtWirtzCilindro, txtaCilindroWirtz, txtbCilindroWirtz
    ''' and txtFactorWirtzCilindro.
    ''' </summary>
    Private Sub calculoWirtzCilindro()
        Puntos3.Clear()
        zgcIterCilindroWirtz.GraphPane.CurveList.Clear()
        zgcIterCilindroWirtz.Invalidate()
        zgcIterCilindroWirtz.Refresh()

        ' Rstokes comes from the solvent radius in txtrd and Ra is the starting radius in
        ' txtCilindro. Both are parsed by CDbl with the current culture.
        Dim Rstokes As Double = CDbl(txtrd.Text)
        Dim Ra As Double = CDbl(txtCilindro.Text)
        Dim Rwirtz As Double
        Dim Fcilindro As Double = 6.0#

        ' Factor F = 6/(3·rd/(2R) + 1/(1+rd/R)). With rd = R this gives 1.5 + 0.5 = 2, so F = 3.
        ' With rd = 0.5R it gives 0.75 + 0.667, so F ≈ 4.24. As rd/R tends to 0, F tends to 6,
        ' which is Fcilindro's starting value, so a negligible solvent radius can end the loop
        ' before its first pass.
        Dim A As Double = 3 * Rstokes / (2 * Ra)
        Dim B As Double = 1 / (1 + Rstokes / Ra)
        Rwirtz = 6 / (A + B)

        ' Puntos3 starts with (0, starting radius) and gains (pass number, radius) after every
        ' pass, which is the curve plotted below.
        Dim i As Integer = 0
        Puntos3.Add(0, Ra)
        ' On entry to each pass, Rwirtz holds the factor recomputed from the latest radius and
        ' Fcilindro holds the factor that produced that radius.
        While Math.Abs(Rwirtz - Fcilindro) > Epsilon
            Fcilindro = Rwirtz

            ' Unless the viscosity is manual, it is rebuilt from txtTemperatura. Equation type 2
            ' is A + B/T + C·T + D·T², type 1 is A + B/T, and type 0 is A·T^B. The result is
            ' raised to base 10 or e according to tipoBaseViscosidad, scaled by 10^-3 and written
            ' into txtViscosidad, which the radius step then reads back. Any other type or base
            ' string leaves txtViscosidad unchanged.
            If bl_txtViscosidadManual = False Then
                If tipoEcuacionViscosidad = 2 Then
                    If tipoBaseViscosidad = "Base decimal" Then
                        Dim logarithm As Double
                        logarithm = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * (CDbl(txtTemperatura.Text) ^ 2)
                        txtViscosidad.Text = ((10 ^ logarithm) * (10 ^ (-3)))

                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                        Dim logarithm As Double
                        logarithm = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * (CDbl(txtTemperatura.Text) ^ 2)
                        txtViscosidad.Text = ((Math.E ^ logarithm) * (10 ^ (-3)))
                    End If
                ElseIf tipoEcuacionViscosidad = 1 Then
                    If tipoBaseViscosidad = "Base decimal" Then
                        Dim logarithm As Double
                        logarithm = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text)
                        txtViscosidad.Text = ((10 ^ logarithm) * (10 ^ (-3)))

                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                        Dim logarithm As Double
                        logarithm = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text)
                        txtViscosidad.Text = ((Math.E ^ logarithm) * (10 ^ (-3)))
                    End If
                ElseIf tipoEcuacionViscosidad = 0 Then
                    If tipoBaseViscosidad = "Base decimal" Then
                        Dim logarithm As Double
                        logarithm = (coeficienteA * CDbl(txtTemperatura.Text) ^ coeficienteB)
                        txtViscosidad.Text = ((10 ^ logarithm) * (10 ^ (-3)))

                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                        Dim logarithm As Double
                        logarithm = (coeficienteA * CDbl(txtTemperatura.Text) ^ coeficienteB)
                        txtViscosidad.Text = ((Math.E ^ logarithm) * (10 ^ (-3)))
                    End If
                End If
            End If

            Dim Beta, a1 As Double

            ' Periods in txtP become commas and the text is parsed with the es-ES culture, where
            ' the comma is the decimal separator. The Double is then written back through VB's
            ' implicit conversion with the current culture, which is the form the following CDbl
            ' calls read.
            txtP.Text = Convert.ToDouble(txtP.Text.Replace(".", ","), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES"))

            ' Cylinder shape factor from the axial ratio p: Beta = (2p²/3)^(1/3) / (ln p + 0.312 +
            ' 0.565/p + 0.1/p²). For p = 10, a1 ≈ 0.3695, ln 10 ≈ 2.3026 and (66.67)^(1/3) ≈
            ' 4.055, so Beta ≈ 1.518.
            a1 = 0.312 + 0.565 / CDbl(txtP.Text) + 0.1 / (CDbl(txtP.Text) ^ 2)
            Beta = (2 * (CDbl(txtP.Text) ^ 2) / 3) ^ (1 / 3)
            Beta = Beta / (Math.Log(CDbl(txtP.Text)) + a1)

            ' Radius = friction / (Beta·F·π·viscosity)·10^10, where F is this pass's factor. It is
            ' formatted as "Standard" (two decimals), and the next line rereads that text, so the
            ' following factor is computed from the rounded radius.
            txtWirtzCilindro.Text = Format(CDbl(txtfriccion.Text) / (Beta * Rwirtz * Math.PI * CDbl(txtViscosidad.Text)) * (10 ^ 10), "Standard")
            Ra = CDbl(txtWirtzCilindro.Text)
            A = 3 * Rstokes / (2 * Ra)
            B = 1 / (1 + Rstokes / Ra)
            Rwirtz = 6 / (A + B)
            i = i + 1
            Puntos3.Add(i, Ra)
            ' Hard cap: after 1000 passes the loop exits whether or not the factor has settled,
            ' and the caption then shows 1000.
            If i = 1000 Then
                Exit While
            End If
        End While

        ' If the loop never ran, the count shown is 0 and txtWirtzCilindro keeps its earlier
        ' content for the semi-axis lines below.
        gb3.Text = st_Iteracion & " " & CStr(i)

        ' The curve is added to Pane3 with hidden legend and hollow markers. AxisChange rescales
        ' the axes to the new points before the redraw.
        Dim IterCilindroWirtz As LineItem = Pane3.AddCurve("", Puntos3, Color.Red, SymbolType.Circle)
        IterCilindroWirtz.Label.IsVisible = False
        IterCilindroWirtz.Line.Width = 1.0F
        IterCilindroWirtz.Symbol.Fill = New Fill(Color.White)
        zgcIterCilindroWirtz.IsAutoScrollRange = True
        zgcIterCilindroWirtz.IsScrollY2 = True
        zgcIterCilindroWirtz.IsShowPointValues = True
        zgcIterCilindroWirtz.IsAutoScrollRange = True
        zgcIterCilindroWirtz.AxisChange()
        zgcIterCilindroWirtz.Invalidate()
        zgcIterCilindroWirtz.Refresh()

        ' Semi-axes from the final radius R and axial ratio p: b = (4R³/(3p))^(1/3) and a = p·b.
        ' For R = 10 and p = 2, b ≈ 8.74 and a ≈ 17.47. Both are computed from the rounded values
        ' held in the text boxes.
        txtbCilindroWirtz.Text = Format((4 * (CDbl(txtWirtzCilindro.Text) ^ 3) / (3 * CDbl(txtP.Text))) ^ (1 / 3), "Standard")
        txtaCilindroWirtz.Text = Format(CDbl(txtP.Text) * CDbl(txtbCilindroWirtz.Text), "Standard")
        ' The factor shown is Fcilindro, the one that produced the final radius, not the Rwirtz
        ' recomputed from it. After convergence the two differ by at most Epsilon.
        txtFactorWirtzCilindro.Text = Format(Fcilindro, "Standard")


    End Sub
    ''' <summary>
    ''' Plots radius against axial ratio for a fixed factor, using the same Beta and radius formulas
    ''' as the Wirtz cylinder but without rounding. The loop runs numIterP + 1 times and axialRatio
    ''' is incremented before use, so deltaP = 0.5 and numIterP = 3 give p = 1.5, 2, 2.5, 3.
    ''' txtViscosidad is read as it stands, not recomputed.
    ''' </summary>
    Private Sub graficaChenCilindroP(factorCChen As Double)
        Puntos10.Clear()
        zgcCilindroChen.GraphPane.CurveList.Clear()
        zgcCilindroChen.Invalidate()
        zgcCilindroChen.Refresh()

        Dim axialRatio As Double = 1
        Dim FcilindroChen As Double = factorCChen

        For i As Integer = 0 To numIterP
            axialRatio += deltaP
            Dim Beta, a1 As Double
            Dim RChen As Double

            a1 = 0.312 + 0.565 / axialRatio + 0.1 / (axialRatio ^ 2)
            Beta = (2 * (axialRatio ^ 2) / 3) ^ (1 / 3)
            Beta = Beta / (Math.Log(axialRatio) + a1)
            RChen = CDbl(txtfriccion.Text) / (Beta * FcilindroChen * Math.PI * CDbl(txtViscosidad.Text)) * (10 ^ 10)

            Puntos10.Add(axialRatio, RChen)
        Next
        Dim iterCilindroChen As LineItem = Pane10.AddCurve("", Puntos10, Color.Red, SymbolType.Circle)
        iterCilindroChen.Label.IsVisible = False
        iterCilindroChen.Line.Width = 1.0F
        iterCilindroChen.Symbol.Fill = New Fill(Color.White)
        zgcCilindroChen.IsAutoScrollRange = True
        zgcCilindroChen.IsScrollY2 = True
        zgcCilindroChen.IsShowPointValues = True
        zgcCilindroChen.IsAutoScrollRange = True
        zgcCilindroChen.AxisChange()
        zgcCilindroChen.Invalidate()
        zgcCilindroChen.Refresh()

    End Sub
    ''' <summary>
    ''' The outputs are cleared first, so a failed or rejected solve leaves no stale values. The
    ''' Solve result, with its convergence flag, radius path, final radius, factor and pass count,
    ''' is kept in _chenCylinderDiagnostics for use elsewhere.
    ''' </summary>
    Private Sub calculochenCilindro()
        Puntos4.Clear()
        zgcIterCilindroChen.GraphPane.CurveList.Clear()
        txtChenCilindro.Clear()
        txtaCilindroChen.Clear()
        txtbCilindroChen.Clear()
        txtFactorChenCilindro.Clear()

        Try
            Dim axialRatio As Double = CDbl(txtP.Text)
            _chenCylinderDiagnostics = ChenIteration.Solve(
                CDbl(txtfriccion.Text), ChenFluidViscosity(),
                ChenIteration.CylinderShapeFactor(axialRatio),
                CDbl(txtrd.Text), CDbl(txtCilindro.Text))

            ' Returning early still runs the Finally block, which rescales the now-empty graph.
            If Not _chenCylinderDiagnostics.Converged Then
                gb4.Text = "Chen · " & _chenCylinderDiagnostics.FailureReason
                Return
            End If

            Dim r As ChenIterationResult = _chenCylinderDiagnostics
            ' Each RadiusPath entry is plotted against its index, matching the Wirtz plot's
            ' pass-number axis.
            For i As Integer = 0 To r.RadiusPath.Count - 1
                Puntos4.Add(CDbl(i), r.RadiusPath(i))
            Next

            txtChenCilindro.Text = Format(r.RadiusAngstrom, "Standard")
            ' Same semi-axis formula as the Wirtz cylinder, but applied to the unrounded radius.
            Dim shortSemiAxis As Double =
                (4 * r.RadiusAngstrom ^ 3 / (3 * axialRatio)) ^ (1 / 3)
            txtbCilindroChen.Text = Format(shortSemiAxis, "Standard")
            txtaCilindroChen.Text = Format(axialRatio * shortSemiAxis, "Standard")
            txtFactorChenCilindro.Text = Format(r.Factor, "Standard")
            gb4.Text = st_Iteracion & " " & CStr(r.Iterations) & " · convergió"

            Dim IterCilindroChen As LineItem =
                Pane4.AddCurve("", Puntos4, Color.Red, SymbolType.Circle)
            IterCilindroChen.Label.IsVisible = False
            IterCilindroChen.Line.Width = 1.0F
            IterCilindroChen.Symbol.Fill = New Fill(Color.White)
        Catch ex As Exception
            _chenCylinderDiagnostics = ChenIteration.Failure(ex.Message, Nothing)
            Puntos4.Clear()
            zgcIterCilindroChen.GraphPane.CurveList.Clear()
            txtChenCilindro.Clear()
            txtaCilindroChen.Clear()
            txtbCilindroChen.Clear()
            txtFactorChenCilindro.Clear()
            gb4.Text = "Chen · cálculo no válido"
        Finally
            ' Runs on success, early return and exception alike, so the chart always reflects the
            ' current point list.
            zgcIterCilindroChen.IsAutoScrollRange = True
            zgcIterCilindroChen.IsScrollY2 = True
            zgcIterCilindroChen.IsShowPointValues = True
            zgcIterCilindroChen.AxisChange()
            zgcIterCilindroChen.Invalidate()
            zgcIterCilindroChen.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Same loop as calculoWirtzCilindro, but starting from txtElipsoide and using the ellipsoid
    ''' shape factor for the axis ratio q in txtQ.
    ''' </summary>
    Private Sub calculoWirtzElipsoide()

        Puntos5.Clear()
        zgcIterElipsoideWirtz.GraphPane.CurveList.Clear()
        zgcIterElipsoideWirtz.Invalidate()
        zgcIterElipsoideWirtz.Refresh()

        Dim Rstokes As Double = CDbl(txtrd.Text)
        Dim Ra As Double = CDbl(txtElipsoide.Text)
        Dim Rwirtz As Double
        Dim FcilindroElip As Double = 6.0#

        Dim A As Double = 3 * Rstokes / (2 * Ra)
        Dim B As Double = 1 / (1 + Rstokes / Ra)
        Rwirtz = 6 / (A + B)

        Dim i As Integer = 0
        Puntos5.Add(0, Ra)
        While Math.Abs(Rwirtz - FcilindroElip) > Epsilon
            FcilindroElip = Rwirtz

            If bl_txtViscosidadManual = False Then
                If tipoEcuacionViscosidad = 2 Then
                    If tipoBaseViscosidad = "Base decimal" Then
                        Dim logarithm As Double
                        logarithm = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * (CDbl(txtTemperatura.Text) ^ 2)
                        txtViscosidad.Text = ((10 ^ logarithm) * (10 ^ (-3)))

                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                        Dim logarithm As Double
                        logarithm = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * (CDbl(txtTemperatura.Text) ^ 2)
                        txtViscosidad.Text = ((Math.E ^ logarithm) * (10 ^ (-3)))
                    End If
                ElseIf tipoEcuacionViscosidad = 1 Then
                    If tipoBaseViscosidad = "Base decimal" Then
                        Dim logarithm As Double
                        logarithm = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text)
                        txtViscosidad.Text = ((10 ^ logarithm) * (10 ^ (-3)))

                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                        Dim logarithm As Double
                        logarithm = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text)
                        txtViscosidad.Text = ((Math.E ^ logarithm) * (10 ^ (-3)))
                    End If

                ElseIf tipoEcuacionViscosidad = 0 Then
                    If tipoBaseViscosidad = "Base decimal" Then
                        Dim logarithm As Double
                        logarithm = (coeficienteA * CDbl(txtTemperatura.Text) ^ coeficienteB)
                        txtViscosidad.Text = ((10 ^ logarithm) * (10 ^ (-3)))

                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                        Dim logarithm As Double
                        logarithm = (coeficienteA * CDbl(txtTemperatura.Text) ^ coeficienteB)
                        txtViscosidad.Text = ((Math.E ^ logarithm) * (10 ^ (-3)))

                    End If
                End If
            End If

            ' The radius is rewritten only when bl_factorQ is True. Otherwise Ra rereads the
            ' unchanged txtWirtzElipsoide, so from the second pass on the factor repeats and the
            ' loop ends there.
            If bl_factorQ = True Then
                'factor q>=1
                If CDbl(txtQ.Text) >= 1 Then
                    Dim betaP As Double = ChenIteration.EllipsoidShapeFactor(CDbl(txtQ.Text))
                    txtWirtzElipsoide.Text = Format(CDbl(txtfriccion.Text) / (betaP * Rwirtz * Math.PI * CDbl(txtViscosidad.Text)) * (10 ^ 10), "Standard")

                    'factor q<1
                Else
                    Dim gammaQ, betaP As Double
                    ' For q < 1: betaP = √(1−q²) / (q^(2/3)·ln((1+√(1−q²))/q)). For q = 0.5 this
                    ' is 0.866/(0.630·1.317) ≈ 1.044. q must be above 0 for the logarithm and the
                    ' division.
                    gammaQ = Math.Sqrt(1 - CDbl(txtQ.Text) ^ 2)
                    betaP = CDbl(txtQ.Text) ^ (2 / 3) * Math.Log((1 + Math.Sqrt(1 - CDbl(txtQ.Text) ^ 2)) / CDbl(txtQ.Text))
                    betaP = gammaQ / betaP
                    txtWirtzElipsoide.Text = Format(CDbl(txtfriccion.Text) / (betaP * Rwirtz * Math.PI * CDbl(txtViscosidad.Text)) * (10 ^ 10), "Standard")

                End If
            End If

            Ra = CDbl(txtWirtzElipsoide.Text)
            A = 3 * Rstokes / (2 * Ra)
            B = 1 / (1 + Rstokes / Ra)
            Rwirtz = 6 / (A + B)
            i = i + 1
            Puntos5.Add(i, Ra)
            If i = 1000 Then
                Exit While
            End If
        End While
        ' Semi-axes from the final radius R. For q ≥ 1, a = R/q^(1/3) and b = q·a, so a²·b = R³.
        ' For example, q = 8 and R = 10 give a = 5 and b = 40. For q < 1, the divisor is q^(2/3)
        ' instead.
        If CDbl(txtQ.Text) >= 1 Then
            txtaElipsoideWirtz.Text = Format(CDbl(txtWirtzElipsoide.Text) / (CDbl(txtQ.Text) ^ (1 / 3)), "Standard")
            txtbElipsoideWirtz.Text = Format(CDbl(txtQ.Text) * CDbl(txtaElipsoideWirtz.Text), "Standard")
        Else
            txtaElipsoideWirtz.Text = Format(CDbl(txtWirtzElipsoide.Text) / (CDbl(txtQ.Text) ^ (2 / 3)), "Standard")
            txtbElipsoideWirtz.Text = Format(CDbl(txtQ.Text) * CDbl(txtaElipsoideWirtz.Text), "Standard")
        End If
        gb5.Text = st_Iteracion & " " & CStr(i)

        Dim IterElipsoideWirtz As LineItem = Pane5.AddCurve("", Puntos5, Color.Red, SymbolType.Circle)
        IterElipsoideWirtz.Label.IsVisible = False
        IterElipsoideWirtz.Line.Width = 1.0F
        IterElipsoideWirtz.Symbol.Fill = New Fill(Color.White)
        zgcIterElipsoideWirtz.IsAutoScrollRange = True
        zgcIterElipsoideWirtz.IsScrollY2 = True
        zgcIterElipsoideWirtz.IsShowPointValues = True
        zgcIterElipsoideWirtz.IsAutoScrollRange = True
        zgcIterElipsoideWirtz.AxisChange()
        zgcIterElipsoideWirtz.Invalidate()
        zgcIterElipsoideWirtz.Refresh()
        ' As in the cylinder case, the factor shown is the one that produced the final radius.
        txtFactorWirtzElipsoide.Text = Format(FcilindroElip, "Standard")

    End Sub

    ''' <summary>
    ''' Mirrors calculochenCilindro, using EllipsoidShapeFactor(q), the starting radius from
    ''' txtElipsoide, and _chenEllipsoidDiagnostics as the stored result.
    ''' </summary>
    Private Sub calculoChenElipsoide()
        Puntos6.Clear()
        zgcIterElipsoideChen.GraphPane.CurveList.Clear()
        txtChenElipsoide.Clear()
        txtaElipsoideChen.Clear()
        txtbElipsoideChen.Clear()
        txtFactorChenElipsoide.Clear()

        Try
            Dim factorq As Double = CDbl(txtQ.Text)
            _chenEllipsoidDiagnostics = ChenIteration.Solve(
                CDbl(txtfriccion.Text), ChenFluidViscosity(),
                ChenIteration.EllipsoidShapeFactor(factorq),
                CDbl(txtrd.Text), CDbl(txtElipsoide.Text))

            If Not _chenEllipsoidDiagnostics.Converged Then
                gb6.Text = "Chen · " & _chenEllipsoidDiagnostics.FailureReason
                Return
            End If

            Dim r As ChenIterationResult = _chenEllipsoidDiagnostics
            For i As Integer = 0 To r.RadiusPath.Count - 1
                Puntos6.Add(CDbl(i), r.RadiusPath(i))
            Next

            txtChenElipsoide.Text = Format(r.RadiusAngstrom, "Standard")
            Dim shortSemiAxis As Double
            ' Uses the same split on q as the Wirtz ellipsoid, applied to the unrounded radius.
            ' The value divided by q^(1/3) or q^(2/3) goes to txtaElipsoideChen, and q times it
            ' goes to txtbElipsoideChen.
            If factorq >= 1 Then
                shortSemiAxis = r.RadiusAngstrom / factorq ^ (1 / 3)
            Else
                shortSemiAxis = r.RadiusAngstrom / factorq ^ (2 / 3)
            End If
            txtaElipsoideChen.Text = Format(shortSemiAxis, "Standard")
            txtbElipsoideChen.Text = Format(factorq * shortSemiAxis, "Standard")
            txtFactorChenElipsoide.Text = Format(r.Factor, "Standard")
            gb6.Text = st_Iteracion & " " & CStr(r.Iterations) & " · convergió"

            Dim IterElipsoideChen As LineItem =
                Pane6.AddCurve("", Puntos6, Color.Red, SymbolType.Circle)
            IterElipsoideChen.Label.IsVisible = False
            IterElipsoideChen.Line.Width = 1.0F
            IterElipsoideChen.Symbol.Fill = New Fill(Color.White)
        Catch ex As Exception
            _chenEllipsoidDiagnostics = ChenIteration.Failure(ex.Message, Nothing)
            Puntos6.Clear()
            zgcIterElipsoideChen.GraphPane.CurveList.Clear()
            txtChenElipsoide.Clear()
            txtaElipsoideChen.Clear()
            txtbElipsoideChen.Clear()
            txtFactorChenElipsoide.Clear()
            gb6.Text = "Chen · cálculo no válido"
        Finally
            zgcIterElipsoideChen.IsAutoScrollRange = True
            zgcIterElipsoideChen.IsScrollY2 = True
            zgcIterElipsoideChen.IsShowPointValues = True
            zgcIterElipsoideChen.AxisChange()
            zgcIterElipsoideChen.Invalidate()
            zgcIterElipsoideChen.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Each selection array is indexed (row, 1, 0) for Wirtz and (row, 0, 1) for Chen, with the row
    ''' taken from filaDseleccionada. The sphere and cylinder handlers also blank their result box
    ''' when unchecked. Every handler sets bl_cbxD_formatamaño.
    ''' </summary>
    Private Sub CheckBox4_CheckedChanged(sender As Object, e As EventArgs) Handles chkWirtz.CheckedChanged
        If chkWirtz.Checked = True Then
            bl_RectasWirtzChenEsfera(filaDseleccionada, 1, 0) = True
        Else
            bl_RectasWirtzChenEsfera(filaDseleccionada, 1, 0) = False
            txtRwirtz.Text = ""
        End If
        bl_cbxD_formatamaño = True
    End Sub

    Private Sub chkChen_CheckedChanged(sender As Object, e As EventArgs) Handles chkChen.CheckedChanged
        If chkChen.Checked = True Then
            bl_RectasWirtzChenEsfera(filaDseleccionada, 0, 1) = True
        Else
            bl_RectasWirtzChenEsfera(filaDseleccionada, 0, 1) = False
            txtRChen.Text = ""
        End If
        bl_cbxD_formatamaño = True
    End Sub

    Private Sub chkWirtzCilindro_CheckedChanged(sender As Object, e As EventArgs) Handles chkWirtzCilindro.CheckedChanged
        If chkWirtzCilindro.Checked = True Then
            bl_RectasWirtzChenCilindro(filaDseleccionada, 1, 0) = True
        Else
            bl_RectasWirtzChenCilindro(filaDseleccionada, 1, 0) = False
            txtWirtzCilindro.Text = Nothing
        End If
        bl_cbxD_formatamaño = True
    End Sub

    Private Sub chkChenCilindro_CheckedChanged(sender As Object, e As EventArgs) Handles chkChenCilindro.CheckedChanged
        If chkChenCilindro.Checked = True Then
            bl_RectasWirtzChenCilindro(filaDseleccionada, 0, 1) = True
        Else
            bl_RectasWirtzChenCilindro(filaDseleccionada, 0, 1) = False
            txtChenCilindro.Text = Nothing
        End If
        bl_cbxD_formatamaño = True
    End Sub

    ''' <summary>
    ''' The ellipsoid handlers only toggle the flag and leave their result boxes as they are.
    ''' </summary>
    Private Sub chkWirtzElipsoide_CheckedChanged(sender As Object, e As EventArgs) Handles chkWirtzElipsoide.CheckedChanged
        If chkWirtzElipsoide.Checked = True Then
            bl_RectasWirtzChenElipsoide(filaDseleccionada, 1, 0) = True
        Else
            bl_RectasWirtzChenElipsoide(filaDseleccionada, 1, 0) = False
        End If
        bl_cbxD_formatamaño = True
    End Sub

    Private Sub chkChenElipsoide_CheckedChanged(sender As Object, e As EventArgs) Handles chkChenElipsoide.CheckedChanged
        If chkChenElipsoide.Checked = True Then
            bl_RectasWirtzChenElipsoide(filaDseleccionada, 0, 1) = True
        Else
            bl_RectasWirtzChenElipsoide(filaDseleccionada, 0, 1) = False
        End If
        bl_cbxD_formatamaño = True
    End Sub


    ''' <summary>
    ''' A numeric entry sets bl_cbxD_formatamaño and bl_txtRd. For a non-numeric entry only the
    ''' message appears; e.Cancel stays unset, so focus still moves on and both flags keep their
    ''' values.
    ''' </summary>
    Private Sub txtrd_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtrd.Validating
        If IsNumeric(txtrd.Text) Then
            bl_cbxD_formatamaño = True
            If bl_txtRd = False Then
                bl_txtRd = True
            End If
        Else
            MessageBox.Show("Debe ser un valor numérico para el radio del disolvente", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    Private Sub zgcEsferaWirtz_Load(sender As Object, e As EventArgs) Handles zgcEsferaWirtz.Load

    End Sub

    ''' <summary>
    ''' Text shown for the point under the cursor on the six size-and-shape plots: the curve (shape
    ''' and formulation) and the point's solvent radius rd in Å and factor C, as the axes title them.
    ''' </summary>
    Private Function zgcFactorC_PointValueEvent(ByVal sender As ZedGraphControl, ByVal pane As GraphPane, ByVal curve As CurveItem, ByVal iPt As Integer) As String Handles zgcEsferaWirtz.PointValueEvent, zgcEsferaChen.PointValueEvent, zgcCilindroWirtz.PointValueEvent, zgcCilindroChen.PointValueEvent, zgcElipsoideWirtz.PointValueEvent, zgcElipsoideChen.PointValueEvent
        ' Takes the point under the cursor from the hovered curve by its index.
        Dim punto As PointPair = curve(iPt)
        Dim forma As String
        ' Idioma "2" selects English names, "3" selects German, and any other value selects
        ' Spanish. For the ellipsoid, "2" and "3" share the same word.
        If sender Is zgcEsferaWirtz OrElse sender Is zgcEsferaChen Then
            forma = If(My.Settings.Idioma = "2", "Sphere", If(My.Settings.Idioma = "3", "Kugel", "Esfera"))
        ElseIf sender Is zgcCilindroWirtz OrElse sender Is zgcCilindroChen Then
            forma = If(My.Settings.Idioma = "2", "Cylinder", If(My.Settings.Idioma = "3", "Zylinder", "Cilindro"))
        Else
            forma = If(My.Settings.Idioma = "2" OrElse My.Settings.Idioma = "3", "Ellipsoid", "Elipsoide")
        End If
        ' The three Wirtz charts are named explicitly; every other sender is labelled Chen.
        Dim modelo As String = If(sender Is zgcEsferaWirtz OrElse sender Is zgcCilindroWirtz OrElse sender Is zgcElipsoideWirtz, "Wirtz", "Chen")
        ' X is shown with four decimals and Y in general format with up to six significant digits,
        ' both in the current culture. A point (1.5, 4.235) on zgcCilindroWirtz with Spanish
        ' settings reads "Cilindro · Wirtz · rd 1,5000 Å · C 4,235".
        Return String.Format(CultureInfo.CurrentCulture, "{0} · {1} · rd {2:F4} Å · C {3:G6}", forma, modelo, punto.X, punto.Y)
    End Function
End Class
