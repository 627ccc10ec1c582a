' Recomputes and plots a correction factor against radius when the user leaves the P boxes, and
' validates the Q boxes before handing off to the ellipsoid routines. For each radius step, each P
' handler runs a fixed-point loop. The loop recomputes viscosity from the chosen equation unless
' it was typed by hand, derives a diffusion radius from friction, viscosity and the current
' factor, and then recomputes the factor. It stops when two passes differ by no more than Epsilon,
' when it detects a stalled oscillation, or after 100 passes. The viscosity key and validate
' handlers set bl_txtViscosidadManual, which these loops read to decide whether to overwrite
' txtViscosidad. A grid row-enter handler mirrors the chosen parameter into dgvPendiente and
' cbxD_formatamaño.
#Region "Imports"

Imports System
Imports System.Math
Imports Excel = Microsoft.Office.Interop.Excel
Imports ZedGraph
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
#End Region
Partial Public Class parámetrosDifusion
    Inherits StudioForm

#Region "Variables de carácter global"

    'FLORY RANDALL

    'FRICCIÓN
    'PARÁMETROS ELÍPTICOS


#End Region


#Region "PARÁMETROS ELÍPTICOS"
    ''' <summary>
    ''' Runs when focus leaves txtPWirtz; e.Cancel is never set, so focus moves on even after a
    ''' warning. Accepted values are numeric and at least 1 (the &gt; 0 test adds nothing to &gt;=
    ''' 1). The value is stored in Pwirtz, and Puntos9 is rebuilt with one point per radius step:
    ''' with deltaRd 0.5 and numIterRd 4 the radii are 0.5, 1.0, 1.5 and 2.0.
    ''' </summary>
    Private Sub txtPWirtz_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtPWirtz.Validating
        ' An empty box compares equal to Nothing in VB string comparison, so it is ignored without
        ' a message.
        If txtPWirtz.Text <> Nothing Then
            If IsNumeric(txtPWirtz.Text) = True Then
                ' For example, 0.5 reaches the message at 147, while 1 passes.
                If CDbl(txtPWirtz.Text) > 0 AndAlso CDbl(txtPWirtz.Text) >= 1 Then
                    Pwirtz = CDbl(txtPWirtz.Text)
                    Dim br_IteracionesSuperadas As Boolean = False
                    Dim Radio As Double
                    Dim Rx As Double
                    Dim Dr As Double
                    Dim dPr As Double
                    Dim Kesf As Double
                    Dim Cesf As Double
                    Dim coeficienteTemperatura As Double
                    Dim Fr1 As Double
                    Dim Fr2 As Double
                    Dim Fr3 As Double
                    Dim DrSc As Double
                    Dim Dtend As Double
                    Dim Dreal As Double
                    Radio = 0
                    ' Old points and curves are cleared so each validation shows only the curve
                    ' from this run.
                    Puntos9.Clear()
                    zgcCilindroWirtz.GraphPane.CurveList.Clear()
                    zgcCilindroWirtz.Invalidate()
                    zgcCilindroWirtz.Refresh()
                    For i As Integer = 0 To numIterRd - 1
                        Radio = Radio + deltaRd
                        Rx = Radio
                        ' Every radius step restarts from the txtCilindro value, so each step's
                        ' iteration is independent of the previous step's result.
                        Dr = CDbl(txtCilindro.Text)
                        Rx = Radio
                        ' This seed is overwritten at the top of the loop before it is ever
                        ' compared.
                        Cesf = 6
                        ' The starting factor is Kesf = 6 / (3Rx/(2Dr) + 1/(1+Rx/Dr)). With Rx =
                        ' Dr: 6 / (1.5 + 0.5) = 3; as Rx approaches 0 it tends to 6 / (0 + 1) = 6.
                        dPr = 3 * Rx / (2 * Dr)
                        DrSc = 1 / (1 + Rx / Dr)
                        Kesf = 6 / (dPr + DrSc)
                        Dim p As Integer = 0
                        Dim DifCesfCtes As Double = 1
                        ' DifCesfCtes starts at 1 so the first pass runs whenever Epsilon is below
                        ' 1; the loop continues while successive Kesf values differ by more than
                        ' Epsilon.
                        Do While Math.Abs(DifCesfCtes) > Epsilon
                            Cesf = Kesf
                            ' When the user typed the viscosity, the typed text is used unchanged;
                            ' otherwise it is recomputed from txtTemperatura and coefficients A to
                            ' D on every pass, giving the same value each time because none of
                            ' these inputs change inside the loop.
                            If bl_txtViscosidadManual = False Then
                                If tipoEcuacionViscosidad = 2 Then
                                    'tipoEcuacionViscosidad=2;	Eta=a+b/T+cT+dT**2
                                    If tipoBaseViscosidad = "Base decimal" Then
                                        coeficienteTemperatura = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * CDbl(txtTemperatura.Text) ^ 2
                                        txtViscosidad.Text = 10 ^ coeficienteTemperatura * (10 ^ -3)
                                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                        coeficienteTemperatura = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * CDbl(txtTemperatura.Text) ^ 2
                                        txtViscosidad.Text = Math.E ^ coeficienteTemperatura * (10 ^ -3)
                                    End If
                                ElseIf tipoEcuacionViscosidad = 1 Then
                                    'tipoEcuacionViscosidad=1;	Eta=a+b/T;
                                    If tipoBaseViscosidad = "Base decimal" Then
                                        ' The string is divided directly, relying on VB's implicit
                                        ' string-to-Double conversion.
                                        coeficienteTemperatura = coeficienteA + coeficienteB / txtTemperatura.Text
                                        txtViscosidad.Text = 10 ^ coeficienteTemperatura * (10 ^ -3)
                                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                        coeficienteTemperatura = coeficienteA + coeficienteB / txtTemperatura.Text
                                        txtViscosidad.Text = Math.E ^ coeficienteTemperatura * (10 ^ -3)
                                    End If
                                ElseIf tipoEcuacionViscosidad = 0 Then
                                    'tipoEcuacionViscosidad=0;	Eta=a*T**b;
                                    If tipoBaseViscosidad = "Base decimal" Then
                                        ' Power-law form a·T^b, then the same base and 10^-3
                                        ' scaling as the other equations.
                                        coeficienteTemperatura = coeficienteA * CDbl(txtTemperatura.Text) ^ (coeficienteB)
                                        txtViscosidad.Text = 10 ^ coeficienteTemperatura * (10 ^ -3)
                                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                        coeficienteTemperatura = coeficienteA * CDbl(txtTemperatura.Text) ^ (coeficienteB)
                                        txtViscosidad.Text = Math.E ^ coeficienteTemperatura * (10 ^ -3)
                                    End If
                                End If
                            End If                                                'Fin Si comprobación y cálculo de la Viscosidad en base al modelo de ecuación elegido.
                            Dim Y0Esf As Double
                            Dim XESF As Double
                            ' Y0Esf and XESF depend only on Pwirtz, so they are the same on every
                            ' pass. For Pwirtz = 1: Y0Esf = 0.977, Log(1) = 0, and XESF =
                            ' (2/3)^(1/3) / 0.977 ≈ 0.894. VB's 1/3 is a floating division, and
                            ' Log is the natural logarithm from System.Math.
                            Y0Esf = 0.312 + 0.565 / Pwirtz + 0.1 / Pwirtz ^ 2
                            XESF = (2 * Pwirtz ^ 2 / 3) ^ (1 / 3) / (Log(Pwirtz) + Y0Esf)
                            'Extraer el radio de Difusión
                            Dr = Format(CDbl(txtfriccion.Text) / (XESF * Kesf * Math.PI * CDbl(txtViscosidad.Text)) * 10 ^ 10, "Standard")
                            ' Same factor formula as the seed, now using the radius derived from
                            ' the previous Kesf; this feedback is what the loop drives to a fixed
                            ' point.
                            dPr = 3 * Rx / (2 * Dr)
                            DrSc = 1 / (1 + Rx / Dr)
                            Kesf = 6 / (dPr + DrSc)
                            p = p + 1
                            DifCesfCtes = Kesf - Cesf
                            ' Differences from passes 96–98 are kept to detect a loop that
                            ' oscillates instead of converging.
                            If p = 96 Then
                                Fr1 = DifCesfCtes
                            ElseIf p = 97 Then
                                Fr2 = DifCesfCtes
                            ElseIf p = 98 Then
                                Fr3 = DifCesfCtes
                            ElseIf p = 99 Then
                                If Dtend < 0 Then
                                    Dtend = Dtend * -1
                                End If
                                If Dreal < 0 Then
                                    Dreal = Dreal * -1
                                End If
                                ' Dtend and Dreal measure how much the size of the change shrank
                                ' between consecutive passes. For an oscillation with Fr1 = 0.02,
                                ' Fr2 = −0.02 and Fr3 = 0.02, both are 0; when both are below
                                ' Epsilon the loop is treated as stalled.
                                Dtend = Math.Abs(Fr1) - Math.Abs(Fr2)
                                Dreal = Math.Abs(Fr2) - Math.Abs(Fr3)
                                If Dtend < Epsilon And Dreal < Epsilon Then
                                    ' Averaging the last two values picks the midpoint of a
                                    ' two-value oscillation and accepts it as the result for this
                                    ' radius.
                                    Kesf = (Kesf + Cesf) / 2
                                    Exit Do
                                End If
                            End If
                            If p = 100 Then
                                br_IteracionesSuperadas = True
                                Exit Do
                            End If
                        Loop
                        If br_IteracionesSuperadas = True Then
                            MessageBox.Show("Se ha superado en numero de iteraciones para la convervencia", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit For
                        End If
                        ' x is the radius and y is the converged factor for that radius.
                        Puntos9.Add(Radio, Kesf)
                    Next
                    ' A single red line with no symbols and a hidden legend label; AxisChange
                    ' rescales the axes to the new data before the repaint.
                    Dim curveF As LineItem = Pane9.AddCurve("", Puntos9, Color.Red, SymbolType.None)
                    curveF.Label.IsVisible = False
                    curveF.Line.Width = 1
                    curveF.Symbol.Fill = New Fill(Color.White)
                    zgcCilindroWirtz.IsAutoScrollRange = True
                    zgcCilindroWirtz.IsScrollY2 = True
                    zgcCilindroWirtz.IsShowPointValues = True
                    zgcCilindroWirtz.IsAutoScrollRange = True
                    zgcCilindroWirtz.AxisChange()
                    zgcCilindroWirtz.Invalidate()
                    zgcCilindroWirtz.Refresh()
                Else
                    MessageBox.Show("Debe de ser un valor mayor que 1", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Else
                MessageBox.Show("Debe de ser un valor numérico", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same procedure as txtPWirtz_Validating, but it uses Pchen, Puntos10, Pane10 and
    ''' zgcCilindroChen, a different factor formula, and it also refreshes txtCilindroa and
    ''' txtCilindrob on each pass.
    ''' </summary>
    Private Sub txtPChen_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtPChen.Validating
        If txtPChen.Text <> Nothing Then
            If IsNumeric(txtPChen.Text) = True Then
                If CDbl(txtPChen.Text) > 0 AndAlso CDbl(txtPChen.Text) >= 1 Then
                    Pchen = CDbl(txtPChen.Text)
                    Dim br_IteracionesSuperadas As Boolean = False
                    Dim Radio As Double
                    Dim Rx As Double
                    Dim Dr As Double
                    Dim dPr As Double
                    Dim Kesf As Double
                    Dim Cesf As Double
                    Dim coeficienteTemperatura As Double
                    Dim Fr1 As Double
                    Dim Fr2 As Double
                    Dim Fr3 As Double
                    Dim DrSc As Double
                    Dim Dtend As Double
                    Dim Dreal As Double
                    Radio = 0
                    Puntos10.Clear()
                    zgcCilindroChen.GraphPane.CurveList.Clear()
                    zgcCilindroChen.Invalidate()
                    zgcCilindroChen.Refresh()
                    For i As Integer = 0 To numIterRd - 1
                        Radio = Radio + deltaRd
                        Rx = Radio
                        Dr = CDbl(txtCilindro.Text)
                        Rx = Radio
                        Cesf = 6
                        ' The factor here is Kesf = 6 / (1 + 0.695·(Rx/Dr)^2.234). With Rx = Dr: 6
                        ' / 1.695 ≈ 3.54; as Rx approaches 0 it tends to 6.
                        dPr = Rx / Dr
                        dPr = dPr ^ 2.234
                        DrSc = 1 + 0.695 * dPr
                        Kesf = 6 / DrSc
                        Dim p As Integer = 0
                        Dim DifCesfCtes As Double = 1
                        Do While Math.Abs(DifCesfCtes) > Epsilon
                            Cesf = Kesf
                            If bl_txtViscosidadManual = False Then
                                If tipoEcuacionViscosidad = 2 Then
                                    'tipoEcuacionViscosidad=2;	Eta=a+b/T+cT+dT**2
                                    If tipoBaseViscosidad = "Base decimal" Then
                                        coeficienteTemperatura = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * CDbl(txtTemperatura.Text) ^ 2
                                        txtViscosidad.Text = 10 ^ coeficienteTemperatura * (10 ^ -3)
                                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                        coeficienteTemperatura = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * CDbl(txtTemperatura.Text) ^ 2
                                        txtViscosidad.Text = Math.E ^ coeficienteTemperatura * (10 ^ -3)
                                    End If
                                ElseIf tipoEcuacionViscosidad = 1 Then
                                    'tipoEcuacionViscosidad=1;	Eta=a+b/T;
                                    If tipoBaseViscosidad = "Base decimal" Then
                                        coeficienteTemperatura = coeficienteA + coeficienteB / txtTemperatura.Text
                                        txtViscosidad.Text = 10 ^ coeficienteTemperatura * (10 ^ -3)
                                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                        coeficienteTemperatura = coeficienteA + coeficienteB / txtTemperatura.Text
                                        txtViscosidad.Text = Math.E ^ coeficienteTemperatura * (10 ^ -3)
                                    End If
                                ElseIf tipoEcuacionViscosidad = 0 Then
                                    'tipoEcuacionViscosidad=0;	Eta=a*T**b;
                                    If tipoBaseViscosidad = "Base decimal" Then
                                        coeficienteTemperatura = coeficienteA * CDbl(txtTemperatura.Text) ^ (coeficienteB)
                                        txtViscosidad.Text = 10 ^ coeficienteTemperatura * (10 ^ -3)
                                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                        coeficienteTemperatura = coeficienteA * CDbl(txtTemperatura.Text) ^ (coeficienteB)
                                        txtViscosidad.Text = Math.E ^ coeficienteTemperatura * (10 ^ -3)
                                    End If
                                End If
                            End If                                                'Fin Si comprobación y cálculo de la Viscosidad en base al modelo de ecuación elegido.
                            Dim Y0Esf As Double
                            Dim XESF As Double
                            ' Same XESF as the Wirtz handler, but built from Pchen.
                            Y0Esf = 0.312 + 0.565 / Pchen + 0.1 / Pchen ^ 2
                            XESF = (2 * Pchen ^ 2 / 3) ^ (1 / 3) / (Log(Pchen) + Y0Esf)
                            'Extraer el radio de Difusión
                            Dr = Format(CDbl(txtfriccion.Text) / (XESF * Kesf * Math.PI * CDbl(txtViscosidad.Text)) * 10 ^ 10, "Standard")
                            dPr = Rx / Dr
                            dPr = dPr ^ 2.234
                            DrSc = 1 + 0.695 * dPr
                            Kesf = 6 / DrSc
                            p = p + 1
                            DifCesfCtes = Kesf - Cesf
                            If p = 96 Then
                                Fr1 = DifCesfCtes
                            ElseIf p = 97 Then
                                Fr2 = DifCesfCtes
                            ElseIf p = 98 Then
                                Fr3 = DifCesfCtes
                            ElseIf p = 99 Then
                                If Dtend < 0 Then
                                    Dtend = Dtend * -1
                                End If
                                If Dreal < 0 Then
                                    Dreal = Dreal * -1
                                End If
                                Dtend = Math.Abs(Fr1) - Math.Abs(Fr2)
                                Dreal = Math.Abs(Fr2) - Math.Abs(Fr3)
                                If Dtend < Epsilon And Dreal < Epsilon Then
                                    Kesf = (Kesf + Cesf) / 2
                                    Exit Do
                                End If
                            End If
                            If p = 100 Then
                                br_IteracionesSuperadas = True
                                Exit Do
                            End If
                            ' a = sqrt((4·c³/3)·P), with c from txtCilindro and P from txtP,
                            ' followed by b = P·a, where a is read back already rounded to two
                            ' decimals. For c = 1 and P = 3: a = sqrt(4) = 2.00 and b = 6.00.
                            ' These lines run on every pass that does not exit early and always
                            ' give the same result.
                            txtCilindroa.Text = Format(Math.Sqrt(4 * CDbl(txtCilindro.Text) ^ 3 / 3 * CDbl(txtP.Text)), "Standard")
                            txtCilindrob.Text = Format(CDbl(txtP.Text) * CDbl(txtCilindroa.Text), "Standard")
                        Loop
                        If br_IteracionesSuperadas = True Then
                            MessageBox.Show("Se ha superado en numero de iteraciones para la convervencia", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit For
                        End If
                        Puntos10.Add(Radio, Kesf)
                    Next
                    Dim curveF As LineItem = Pane10.AddCurve("", Puntos10, Color.Red, SymbolType.None)
                    curveF.Label.IsVisible = False
                    curveF.Line.Width = 1
                    curveF.Symbol.Fill = New Fill(Color.White)
                    ' Unlike the Wirtz chart, this one also shows scroll bars.
                    zgcCilindroChen.IsShowHScrollBar = True
                    zgcCilindroChen.IsShowVScrollBar = True
                    zgcCilindroChen.IsAutoScrollRange = True
                    zgcCilindroChen.IsScrollY2 = True
                    zgcCilindroChen.IsShowPointValues = True
                    zgcCilindroChen.IsAutoScrollRange = True
                    zgcCilindroChen.AxisChange()
                    zgcCilindroChen.Invalidate()
                    zgcCilindroChen.Refresh()
                Else
                    MessageBox.Show("Debe de ser un valor mayor que 1", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Else
                MessageBox.Show("Debe de ser un valor numérico", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same numeric and ≥ 1 rule as the P boxes and then calls calcularElipsoideWirtz
    ''' without arguments, so that routine must read what it needs from the form. Invalid input only
    ''' shows a message, and focus still leaves the box.
    ''' </summary>
    Private Sub txtQWirtz_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtQWirtz.Validating
        If txtQWirtz.Text <> Nothing Then
            If IsNumeric(txtQWirtz.Text) = True Then
                If CDbl(txtQWirtz.Text) > 0 AndAlso CDbl(txtQWirtz.Text) >= 1 Then
                    calcularElipsoideWirtz()
                    'GENERAR GRÁFICO DONDE RADIO ESFERA = F(DIFUSIÓN)
                Else
                    MessageBox.Show("Debe de ser un valor mayor que 1", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                MessageBox.Show("Debe de ser un valor numérico", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Same check as txtQWirtz_Validating, delegating to calcularElipsoideChen.
    ''' </summary>
    Private Sub txtQChen_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtQChen.Validating
        If txtQChen.Text <> Nothing Then
            If IsNumeric(txtQChen.Text) = True Then
                If CDbl(txtQChen.Text) > 0 AndAlso CDbl(txtQChen.Text) >= 1 Then
                    calcularElipsoideChen()
                    'GENERAR GRÁFICO DONDE RADIO ESFERA = F(DIFUSIÓN)
                Else
                    MessageBox.Show("Debe de ser un valor mayor que 1", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Else
                MessageBox.Show("Debe de ser un valor numérico", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End If
    End Sub
#End Region



#Region "DATAGRIDVIEW"
    ''' <summary>
    ''' The first cell of the entered dgvD row is the key. Every dgvPendiente row whose first cell
    ''' equals it is selected and every other row is deselected. On a match, cbxD_formatamaño moves
    ''' to the same index, which assumes its items follow the order of dgvPendiente's rows.
    ''' </summary>
    Private Sub dgvD_RowEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvD.RowEnter
        If dgvD.Rows.Count > 0 Then
            Dim parametro As String = dgvD.Rows(e.RowIndex).Cells.Item(0).Value
            If dgvD.Rows.Count > 0 Then
                For i As Integer = 0 To dgvPendiente.Rows.Count - 1
                    ' Each dgvPendiente first cell must contain a space, or ss(1) throws; a DBNull
                    ' cell makes CStr throw first.
                    Dim ss() As String = CStr(dgvPendiente.Rows(i).Cells.Item(0).Value).Split(" ")
                    Dim sr() As String = ss(1).Split("@")
                    If dgvPendiente.Rows(i).Cells.Item(0).Value = parametro Then
                        dgvPendiente.Rows(i).Selected = True
                        If cbxD_formatamaño.Items.Count > 0 Then
                            ' The Count > 0 check only guards an empty list; an index i at or
                            ' beyond the item count still raises ArgumentOutOfRangeException.
                            cbxD_formatamaño.SelectedIndex = i
                        End If
                    Else
                        dgvPendiente.Rows(i).Selected = False
                    End If
                Next
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' KeyDown fires before the key changes the text. Backspace or Delete in an empty box leaves
    ''' the flag False; any other key marks the viscosity as typed by hand. Validating returns it to
    ''' the equations when the text is not numeric.
    ''' </summary>
    Private Sub txtViscosidad_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtViscosidad.KeyDown
        If txtViscosidad.Text = Nothing AndAlso (e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete) Then
            bl_txtViscosidadManual = False
        Else
            bl_txtViscosidadManual = True
        End If
    End Sub

    ''' <summary>
    ''' A numeric entry triggers calcularradioatomico and sets bl_recalcularRadio. Any other text,
    ''' including an empty box, is cleared, so later calculations get their viscosity from the
    ''' selected equation again.
    ''' </summary>
    Private Sub txtViscosidad_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtViscosidad.Validating
        If IsNumeric(txtViscosidad.Text) = True Then
            calcularradioatomico()
            bl_recalcularRadio = True
        Else
            bl_txtViscosidadManual = False
            txtViscosidad.Text = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Application.Run starts a message loop on the calling thread and returns only when wf closes.
    ''' Calling it on a thread that already runs a loop raises InvalidOperationException.
    ''' </summary>
    Sub wForm()
        Dim wf As New waitForm()
        wf.StartPosition = FormStartPosition.CenterScreen
        System.Windows.Forms.Application.Run(wf)
    End Sub

End Class
