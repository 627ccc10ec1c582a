' Loads a spectrum stored as 32-bit integers, together with the parameters in its procs text file,
' and plots it on a ZedGraph control. The user picks sample points on the plot, and those points
' are then fitted across several acquisition folders. leer_procs fills the shared fields sweep,
' si, sf, off_set and NCPROC, which leer_1r and tsbCalcular_Click use to turn a sample index into
' an axis position. Hovering records a candidate sample. A double-click toggles that sample in
' listapSeleccionado, and Ctrl+Z, polled by the timer, removes the point added last. Each redraw
' clears the curve list and calls Mostrar_Grafica, so the spectrum goes in first and the point
' markers are added after it. tsbCalcular_Click rereads every chosen folder, gathers one value per
' folder for each picked point, and passes the result to an ajusteGrafica window.
Imports System.IO
Imports ZedGraph

Partial Public Class Form1
    Inherits StudioForm

    ' Declaración de la estructura de experimento

    ' Variables de datos

    ' Instancia del objeto coordenadas para acceso a las coordenadas de las gráficas

    '#1r binario con la señal
    Private Sub leer_1r(ByVal d_1r As String)
        ' Any failure in the format check, the open or the reads is shown in a message box.
        ' Because Mostrar_Grafica is inside the same Try, the plot is then not redrawn.
        Try
            ' Checks the folder's procs file before the binary is opened. The scale fields used
            ' below are not read here, so they must already hold this folder's values from
            ' leer_procs.
            LegacyAnalysisSafety.RequireSupportedBrukerFormat(Path.Combine(d_1r, "pdata", "1", "procs"))
            Using Br As BinaryReader = LegacyAnalysisSafety.OpenInt32ReadOnly(d_1r & "\pdata\1\1r")
                Dim ii As Integer
                Dim indice As Integer
                Dim puntero1 As Integer
                Dim puntero_1r_max As Integer
                ' Empties the point collection so that samples from a previously loaded spectrum
                ' do not survive under the same keys.
                g_XY.borrar()
                Br.BaseStream.Seek(0, SeekOrigin.Begin)
                puntero1 = 0
                indice = 0
                puntero_1r_max = 0
                puntero_1r_max = CInt(Br.BaseStream.Length)
                ' Axis step per sample. For example, sweep = 10, si = "1000" and sf = 1 give cal =
                ' 0.01. si is held as text and converted here.
                cal = sweep / (CDbl(si) * sf)
                'ccc empiezo una especie de obtencion del numero de puntos para reservar espacio en el array dinámico
                Dim k As Integer = 0
                ' Counts one sample per 4 bytes, rounding up, so a 4096-byte file gives k = 1024.
                ' numero_puntos then bounds the copy loop in Mostrar_Grafica.
                While (puntero1 < puntero_1r_max)
                    puntero1 += 4
                    k += 1
                End While
                numero_puntos = k
                'ccc fin de la obtencion del numero de puntos para reservar espacio en el array dinámico
                puntero1 = 0
                ' The loop below fills indices 0 through k - 1.
                ReDim c_XY(k)
                k = 0
                While (puntero1 < puntero_1r_max)
                    c_XY(k) = New coordenadasGrafica
                    ' Only the magnitude of each stored integer is plotted here. tsbCalcular_Click
                    ' keeps the signed value instead.
                    ii = Math.Abs(Br.ReadInt32)
                    ' frecuencia is a form field and is overwritten for every sample, so after the
                    ' loop it holds the position of the last sample.
                    frecuencia = (k * cal) - off_set
                    puntero1 += 4
                    ' Both branches store the negation of frecuencia, giving X = off_set - k *
                    ' cal. With cal = 0.01 and off_set = 10, sample 0 lands at 10 and sample 1500
                    ' at -5.
                    If (frecuencia < 0.0) Then
                        c_XY(k).X = Math.Abs(frecuencia)
                    Else
                        c_XY(k).X = frecuencia * -1.0
                    End If

                    ' Dividing by 2 ^ -NCPROC multiplies by 2 ^ NCPROC, so with NCPROC = 2 a
                    ' stored 100 becomes 400. Convert.ToInt64 then rounds the result to a whole
                    ' number.
                    c_XY(k).Y = Convert.ToInt64(Val(ii / (2 ^ -NCPROC)))
                    ' The key is the sample index as text, which is how Mostrar_Grafica reads the
                    ' entries back.
                    g_XY.añadir(CStr(k), c_XY(k))
                    k += 1
                End While
            End Using
            Mostrar_Grafica()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the plot from g_XY. It copies the first numero_puntos entries into the x and y
    ''' arrays and a new PointPairList, applies the pane styling, and adds the spectrum as one line
    ''' without symbols.
    ''' </summary>
    Private Sub Mostrar_Grafica()
        Try
            Dim d1 As Double
            ' Touching the first point before anything else means that, when this read throws, the
            ' Catch runs before the curve list is cleared. The previous plot then stays on
            ' screen.
            d1 = g_XY(0).X

            PictureBox1.Invalidate()
            ' This removes the old spectrum and every point marker. Callers that want markers back
            ' add them after this method returns.
            ZedGraphControl1.GraphPane.CurveList.Clear()
            ' Sized from numero_puntos, which leer_1r sets to the sample count of the last file it
            ' read.
            ReDim x(numero_puntos - 1)
            ReDim y(numero_puntos - 1)
            puntos = New PointPairList
            For i As Integer = 0 To (numero_puntos - 1)
                x(i) = g_XY(CStr(i)).X
                y(i) = g_XY(CStr(i)).Y
                puntos.Add(x(i), y(i))
            Next
            myPane.YAxis.Scale.FontSpec.FontColor = System.Drawing.Color.Black
            myPane.YAxis.Title.FontSpec.FontColor = System.Drawing.Color.Black

            myPane.YAxis.MajorTic.IsOpposite = False
            myPane.YAxis.MinorTic.IsOpposite = False
            myPane.YAxis.MajorGrid.IsZeroLine = False
            myPane.YAxis.Scale.Align = AlignP.Inside

            ' Reversing the X scale draws larger axis values on the left.
            myPane.XAxis.Scale.IsReverse = True
            myPane.Chart.Fill = New Fill(Color.White, Color.White, 45.0F)
            ' Added right after the clear, so the spectrum is the first entry in the curve list
            ' when myPane is the control's own pane. PointValueEvent only picks points from that
            ' first curve.
            myCurve1 = myPane.AddCurve("MNR", puntos, LegacyTheme.Accent, SymbolType.None)
            myCurve1.Label.IsVisible = False
            myCurve1.Line.Width = 1.0F
            myCurve1.Symbol.Fill = New Fill(Color.White)

            ZedGraphControl1.Visible = True
            ZedGraphControl1.BringToFront()
            ' IsShowPointValues is what makes ZedGraph raise PointValueEvent while the mouse
            ' hovers over a point.
            ZedGraphControl1.IsShowHScrollBar = True
            ZedGraphControl1.IsShowVScrollBar = True
            ZedGraphControl1.IsScrollY2 = True : ZedGraphControl1.IsShowPointValues = True
            ' AxisChange recomputes the axis ranges for the new data before the repaint.
            ZedGraphControl1.AxisChange()
            ZedGraphControl1.Invalidate()
            ZedGraphControl1.Refresh()

        Catch ex As Exception
            ' With no spectrum loaded yet, the first read above throws and nothing is reported.
            If g_XY.Count <> 0 Then MessageBox.Show(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    'Lee el archivo 'procs' para recuperar los parámetros de la adquisición
    Private Sub leer_procs(ByVal d_procs As String)
        ' Reads every line of the file first and then scans them. Each line is tested against the
        ' keys in the order of the If chain, and only the first match is applied, so a line
        ' containing two keys sets only the earlier one.
        Dim f_procs As String = d_procs & "\pdata\1\procs"
        Dim strlineaRead As StreamReader = New StreamReader(f_procs)
        Dim stlinea As String = ""
        Dim al As ArrayList = New System.Collections.ArrayList()
        Do
            stlinea = strlineaRead.ReadLine()
            If (stlinea IsNot Nothing) Then
                al.Add(stlinea)
            End If
        Loop While (stlinea IsNot Nothing)

        strlineaRead.Close()
        ' A key missing from the file leaves its field with whatever value an earlier call stored.
        For Each stlinea In al
            ' Each value is taken from a fixed character offset from the line start. Val reads the
            ' leading number and yields 0 when there is none, while CInt on the byte-order text
            ' throws for non-numeric input.
            If stlinea.Contains(bytordp) Then
                byteorder = CInt(stlinea.Substring(12))
            ElseIf stlinea.Contains(si_st) Then
                ' si stays as text and is converted with CDbl when cal is computed.
                si = stlinea.Substring(6)
            ElseIf stlinea.Contains(sw_st) Then
                sweep = Val(stlinea.Substring(8))
            ElseIf stlinea.Contains(sf_st) Then
                sf = Val(stlinea.Substring(6))
            ElseIf stlinea.Contains(off_set_st) Then
                off_set = Val(stlinea.Substring(10))
            ElseIf stlinea.Contains(NC_proc) Then
                NCPROC = Val(stlinea.Substring(11))
            End If
        Next
        strlineaRead.Close()

    End Sub

    'Evento de control de pulsación de teclas con lo que a GetAsyncKeyState
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Polling only while this form or one of its children has focus keeps keys pressed in
        ' other windows from acting here.
        If (Me.ContainsFocus) Then
            ScanKeyboard()
        End If
    End Sub

    ''' <summary>
    ''' Acts only when none of the arrow keys or F2 reports a nonzero state. Ctrl with Z arms
    ''' bl_ctrlpulsado and stops the timer, so polling pauses until ZedGraphControl1_KeyUp consumes
    ''' the flag and restarts it. P, Z and X held together store "Si" in the MiPrimeraVez setting
    ''' and save it.
    ''' </summary>
    Private Sub ScanKeyboard()

        If (GetAsyncKeyState(Keys.Right) = 0) Then
            If (GetAsyncKeyState(Keys.Left) = 0) Then
                If (GetAsyncKeyState(Keys.Up) = 0) Then
                    If (GetAsyncKeyState(Keys.Down) = 0) Then
                        If (GetAsyncKeyState(Keys.F2) = 0) Then
                            If (GetAsyncKeyState(Keys.ControlKey) <> 0) AndAlso (GetAsyncKeyState(Keys.Z) <> 0) Then
                                Me.bl_ctrlpulsado = True
                                Timer1.Stop()
                            ElseIf (GetAsyncKeyState(Keys.P) <> 0) AndAlso (GetAsyncKeyState(Keys.Z) <> 0) AndAlso (GetAsyncKeyState(Keys.X) <> 0) Then
                                My.Settings.MiPrimeraVez = "Si"
                                My.Settings.Save()
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    'Evento que controla el volver a pulsar un punto seleccionado para sacar aquellos
    'puntos seleccionados que ya no se deseen
    Private Sub ZedGraphControl1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ZedGraphControl1.KeyUp
        ' Carries out the Ctrl+Z undo armed by ScanKeyboard. It removes the entry whose iPt equals
        ' iPuntoUltimoPulsado, which is the last point added by a double-click, and then redraws
        ' the markers.
        If (bl_ctrlpulsado) Then
            bl_ctrlpulsado = False
            ' -1 means no point is pending for undo. It is reset after each undo, so a second
            ' Ctrl+Z does nothing until another point is added.
            If (iPuntoUltimoPulsado <> -1) Then
                If (listapSeleccionado.Count <> 0) Then
                    For i As Integer = 0 To listapSeleccionado.Count - 1
                        Dim k As Integer = 0
                        ' Saved before the deletion because the copy loop below must visit every
                        ' original key, including those after the gap.
                        Dim tamañolistaaux = listapSeleccionado.Count - 1
                        If (listapSeleccionado(CStr(i)).iPt = iPuntoUltimoPulsado) Then
                            Dim objlistapsel As listapuntosSeleccionados
                            Dim objpsele As puntoSeleccioando

                            ' After the deletion, the remaining entries are copied in order into a
                            ' temporary list with keys "0", "1" and so on, and the list is emptied
                            ' and refilled from it. With keys 0, 1 and 2 and key 1 removed, old 0
                            ' stays 0 and old 2 becomes 1. The form indexes this list by CStr(0 ..
                            ' Count - 1), so no gaps may remain.
                            listapSeleccionado.borrar(CStr(i))
                            objlistapsel = New listapuntosSeleccionados
                            If (listapSeleccionado.Count <> 0) Then
                                Dim lz As Integer
                                lz = 0
                                For j As Integer = 0 To tamañolistaaux
                                    objpsele = listapSeleccionado(CStr(j))
                                    ' A deleted key comes back as Nothing and is skipped.
                                    If (Not IsNothing(objpsele)) Then
                                        objlistapsel.añadir(CStr(lz), objpsele)
                                        lz += 1
                                    End If
                                Next
                                listapSeleccionado.Reinicializar()
                                For k = 0 To objlistapsel.Count - 1
                                    Dim objpselaux As puntoSeleccioando = objlistapsel(CStr(k))
                                    listapSeleccionado.añadir(CStr(k), objpselaux)
                                Next
                                ' contador_pseleccionado is the key for the next new point, so
                                ' decrementing it keeps it equal to Count if it was equal before.
                                contador_pseleccionado = contador_pseleccionado - 1
                                Exit For
                            Else
                                contador_pseleccionado = 0
                                Exit For
                            End If
                        End If
                    Next
                    ' Steps the colour index back by one so the next point added reuses it.
                    num_color_leyenda -= 1
                    iPuntoUltimoPulsado = -1
                    ' Mostrar_Grafica below redraws the spectrum first, and the loop then re-adds
                    ' one circle marker per remaining point in that point's stored colour.
                    ZedGraphControl1.GraphPane.CurveList.Clear()

                    If (listapSeleccionado.Count <> 0) Then
                        Mostrar_Grafica()
                        For k As Integer = 0 To listapSeleccionado.Count - 1
                            ZedGraphControl1.GraphPane.AddCurve("Punto",
                                                                New PointPairList From {{listapSeleccionado(CStr(k)).X, listapSeleccionado(CStr(k)).Y}},
                                                                selecciona_color(listapSeleccionado(CStr(k)).Color),
                                                                SymbolType.Circle).Label.IsVisible = False
                            myCurve1.Symbol.Fill = New Fill(System.Drawing.Color.Black)
                            Me.bl_puntoEncontrado = False
                            tsbCalcular.Enabled = True
                        Next
                        ZedGraphControl1.Invalidate()
                        ZedGraphControl1.Refresh()
                    Else
                        Mostrar_Grafica()
                        ' With no points left there is nothing to fit, so the Calcular button is
                        ' disabled.
                        tsbCalcular.Enabled = False
                    End If

                End If
            End If
            Timer1.Start()
        End If


    End Sub

    ''' <summary>
    ''' Records the spectrum sample under the cursor, which the double-click then selects, and
    ''' shows its position and intensity. Only the spectrum itself (the first curve) is picked.
    ''' </summary>
    Private Function ZedGraphControl1_PointValueEvent(ByVal sender As ZedGraphControl, ByVal pane As GraphPane, ByVal curve As CurveItem, ByVal iPt As Integer) As String Handles ZedGraphControl1.PointValueEvent
        Dim punto As PointPair = curve(iPt)
        If pane.CurveList.IndexOf(curve) = 0 Then
            iPunto = iPt
            valor_x = punto.X
            valor_y = punto.Y
            bl_puntoEncontrado = True
        End If
        ' F4 shows X with four decimals and G6 shows Y with up to six significant digits in the
        ' current culture, so X = 1.23456 appears as 1.2346. The tooltip is built for marker
        ' curves too.
        Return String.Format(Globalization.CultureInfo.CurrentCulture, "δ {0:F4} ppm · I {1:G6}", punto.X, punto.Y)
    End Function

    ''' <summary>
    ''' Acts only after PointValueEvent has found a sample (bl_puntoEncontrado) and the diffusion
    ''' mode has been entered from the menu (bl_CalcularCDifusion). A sample already listed is
    ''' removed with the same key compaction as the Ctrl+Z handler, and the plot is rebuilt.
    ''' Otherwise a new entry is added under key contador_pseleccionado with colour
    ''' num_color_leyenda and drawn as a circle marker.
    ''' </summary>
    Private Sub ZedGraphControl1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ZedGraphControl1.MouseDoubleClick

        If (bl_puntoEncontrado) Then
            If (Me.bl_CalcularCDifusion) Then
                Dim yaseleccionado As Boolean
                yaseleccionado = False

                If (listapSeleccionado.Count <> 0) Then
                    For i As Integer = 0 To listapSeleccionado.Count - 1
                        Dim k As Integer = 0
                        Dim tamañolistaaux = listapSeleccionado.Count - 1
                        ' Matching is by sample index, so double-clicking the same sample again
                        ' deselects it.
                        If (listapSeleccionado(CStr(i)).iPt = iPunto) Then
                            Dim objlistapsel As listapuntosSeleccionados
                            Dim objpsele As puntoSeleccioando
                            yaseleccionado = True
                            listapSeleccionado.borrar(CStr(i))
                            objlistapsel = New listapuntosSeleccionados
                            If (listapSeleccionado.Count <> 0) Then
                                Dim lz As Integer
                                lz = 0
                                For j As Integer = 0 To tamañolistaaux
                                    objpsele = listapSeleccionado(CStr(j))
                                    If (Not IsNothing(objpsele)) Then
                                        objlistapsel.añadir(CStr(lz), objpsele)
                                        lz += 1
                                    End If
                                Next
                                listapSeleccionado.Reinicializar()
                                For k = 0 To objlistapsel.Count - 1
                                    Dim objpselaux As puntoSeleccioando = objlistapsel(CStr(k))
                                    listapSeleccionado.añadir(CStr(k), objpselaux)
                                Next
                                contador_pseleccionado = contador_pseleccionado - 1
                                Exit For
                            Else
                                contador_pseleccionado = 0
                                Exit For
                            End If
                        End If
                    Next

                End If

                If (Not yaseleccionado) Then
                    Dim puntoobjeto As puntoSeleccioando
                    puntoobjeto = New puntoSeleccioando
                    puntoobjeto.X = valor_x
                    puntoobjeto.Y = valor_y
                    puntoobjeto.iPt = Me.iPunto
                    ' Remembered so that Ctrl+Z can remove this point later.
                    iPuntoUltimoPulsado = Me.iPunto
                    puntoobjeto.Color = Me.num_color_leyenda
                    puntoobjeto.Leyenda = Me.num_color_leyenda
                    ' The key is the current counter, which equals Count while keys stay
                    ' consecutive. The marker below is read back through this same key.
                    listapSeleccionado.añadir(CStr(contador_pseleccionado), puntoobjeto)
                    contador_pseleccionado += 1
                    ZedGraphControl1.GraphPane.AddCurve("Punto",
                                                        New PointPairList From {{listapSeleccionado(CStr(contador_pseleccionado - 1)).X, listapSeleccionado(CStr(contador_pseleccionado - 1)).Y}},
                                                        selecciona_color(puntoobjeto.Color), SymbolType.Circle).Label.IsVisible = False
                    myCurve1.Symbol.Fill = New Fill(System.Drawing.Color.Black)
                    ZedGraphControl1.Invalidate()
                    ZedGraphControl1.Refresh()
                    ' Clearing the flag means another hover over the spectrum is needed before the
                    ' next double-click acts.
                    Me.bl_puntoEncontrado = False
                    ' Each new point takes the next colour index. selecciona_color defines indices
                    ' 0 to 20.
                    num_color_leyenda += 1
                    tsbCalcular.Enabled = True
                Else
                    ' On this path the curves are cleared and the spectrum and remaining markers
                    ' are redrawn, which also drops the marker of the point just deselected.
                    ZedGraphControl1.GraphPane.CurveList.Clear()
                    If (listapSeleccionado.Count <> 0) Then
                        Mostrar_Grafica()
                        For k As Integer = 0 To listapSeleccionado.Count - 1
                            ZedGraphControl1.GraphPane.AddCurve("Punto",
                                                                New PointPairList From {{listapSeleccionado(CStr(k)).X, listapSeleccionado(CStr(k)).Y}},
                                                                selecciona_color(listapSeleccionado(CStr(k)).Color),
                                                                SymbolType.Circle).Label.IsVisible = False
                            myCurve1.Symbol.Fill = New Fill(System.Drawing.Color.Black)
                            Me.bl_puntoEncontrado = False
                            tsbCalcular.Enabled = True
                        Next
                        ZedGraphControl1.Invalidate()
                        ZedGraphControl1.Refresh()
                    Else
                        Mostrar_Grafica()
                        tsbCalcular.Enabled = False
                    End If

                End If
            End If
        Else
            ' Reached only when no hovered sample is pending. The message appears once more than
            ' 20 colour indices have been used.
            If (Me.num_color_leyenda > 20) Then
                MessageBox.Show("Limited to 20 points, consult support.example", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    'Selecciona el color del punto entre los 20 posibles
    Function selecciona_color(ByVal colour As Integer) As Color
        ' Maps indices 0 to 20 to fixed colours; for example, 3 gives Magenta. Any other value
        ' matches no Case and returns the default Color value, Color.Empty.
        Dim color_lapiz As Color
        Select Case colour
            Case 0
                color_lapiz = System.Drawing.Color.Black
            Case 1
                color_lapiz = System.Drawing.Color.DarkBlue
            Case 2
                color_lapiz = System.Drawing.Color.LightBlue
            Case 3
                color_lapiz = System.Drawing.Color.Magenta
            Case 4
                color_lapiz = System.Drawing.Color.Yellow
            Case 5
                color_lapiz = System.Drawing.Color.Green
            Case 6
                color_lapiz = System.Drawing.Color.Orange
            Case 7
                color_lapiz = System.Drawing.Color.Purple
            Case 8
                color_lapiz = System.Drawing.Color.Brown
            Case 9
                color_lapiz = System.Drawing.Color.DarkGreen
            Case 10
                color_lapiz = System.Drawing.Color.Gray
            Case 11
                color_lapiz = System.Drawing.Color.RosyBrown
            Case 12
                color_lapiz = System.Drawing.Color.Salmon
            Case 13
                color_lapiz = System.Drawing.Color.CadetBlue
            Case 14
                color_lapiz = System.Drawing.Color.SkyBlue
            Case 15
                color_lapiz = System.Drawing.Color.Aquamarine
            Case 16
                color_lapiz = System.Drawing.Color.Tan
            Case 17
                color_lapiz = System.Drawing.Color.Turquoise
            Case 18
                color_lapiz = System.Drawing.Color.YellowGreen
            Case 19
                color_lapiz = System.Drawing.Color.Chocolate
            Case 20
                color_lapiz = System.Drawing.Color.Bisque
        End Select

        Return color_lapiz

    End Function

    'Evento que selecciona la primera carpeta para poder calcular el coeficiente de difusion 'D'
    Private Sub CalcularCoeficienteDeDifusiónToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CalcularCoeficienteDeDifusiónToolStripMenuItem.Click
        'Visualización de la carpetas con ese experimento, para seleccionar una y cargar la primera gráfica 
        Me.bl_CalcularCDifusion = True
        ' Clears the whole keyItemexperimento array, then fills its first slots with the
        ' child-node texts of the tree node whose text matches the current experiment's name.
        ' Slots past the last child stay Nothing.
        For i As Integer = 0 To keyItemexperimento.Count - 1
            keyItemexperimento(i) = Nothing
        Next
        For Each nodo As TreeNode In TreeView1.Nodes
            If (Me.experimento(experimentoactual).nombre = nodo.Text) Then
                For k As Integer = 0 To nodo.Nodes.Count - 1
                    keyItemexperimento(k) = nodo.Nodes.Item(k).Text
                Next
            End If
        Next

        Dim formcarpexperi As seleccionarCarpetas
        formcarpexperi = New seleccionarCarpetas
        ' The folder form opens only when procesadoexperimento returns True. It is modeless and
        ' owned by this form. The menu items are switched so that adding points stays disabled
        ' until NuevaSelección re-enables it.
        If (formcarpexperi.procesadoexperimento(experimento(experimentoactual), keyItemexperimento)) Then

            Me.AddOwnedForm(formcarpexperi)
            formcarpexperi.StartPosition = FormStartPosition.CenterParent
            formcarpexperi.Show()
            Me.tsbAñadirPuntos.Enabled = False
            Me.CalcularCoeficienteDeDifusiónToolStripMenuItem.Enabled = False
            Me.NuevaSelecciónDePuntosToolStripMenuItem.Enabled = True
            Me.tsbSeleccionarNuevosPuntos.Enabled = True
        Else
            MessageBox.Show("Must select a point first", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    Sub wForm()
        Dim f As waitForm
        f = New waitForm
        f.StartPosition = FormStartPosition.CenterScreen
        ' Application.Run starts a message loop on the calling thread and blocks until the wait
        ' form closes. The caller therefore needs a thread of its own to keep working.
        Application.Run(f)
    End Sub
    ''' <summary>
    ''' Opens an ajusteGrafica window with the given counter, directory, name, user, lines and
    ''' folders, then increments numero_ajustegrafica. Unlike tsbCalcular_Click, it sets no owner
    ''' and no language.
    ''' </summary>
    Sub dografica(ByVal na As Integer, ByVal dp As String, ByVal n As Integer, ByVal iu As Integer, ByVal ra As rectasaajustar, ByVal ce As carpetasExperimento, ByVal ea As Integer, ByVal ne As Integer)
        Dim obg As ajusteGrafica
        obg = New ajusteGrafica
        obg.numeroforms(na)
        obg.directoriodp(dp, CStr(n), CStr(iu))
        obg.rectas_ajustas(ra)
        obg.copiar_carpetasexperimentos(ce, ea, ne)
        numero_ajustegrafica += 1
        obg.Show()
    End Sub


    'Evento que recoge todas las señales demanda por el usuario
    Private Sub tsbCalcular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCalcular.Click
        ' For each selected point, rereads every chosen folder and collects one puntoajuste per
        ' folder, then opens an ajusteGrafica window with the lists. Any exception, including a
        ' failed completeness check, goes to LegacyEnvironment.ReportError, and no result window
        ' opens.
        Using scope As New LegacyBusyScope(Me)
            Try
                Dim carpetasExperimentos As carpetasExperimento = Nothing
                Dim badSelection As String = Nothing
                ' When the folder list cannot be obtained, the reason is shown in the status strip
                ' and nothing is computed.
                If Not TryGetNativeFitFolders(carpetasExperimentos, badSelection) Then
                    tsslNotificacion.Text = badSelection
                    tsslNotificacion.ToolTipText = badSelection
                    Exit Sub
                End If

                Dim indicecarpeta As Integer
                Dim indicerectas As Integer
                indicecarpeta = 0
                indicerectas = 0

                Dim almacen_puntos As puntosaajustar
                Dim objpuntoajuste As puntoajuste
                Dim objpuntoseleccionado As puntoSeleccioando
                Dim objcarpetaseleccionada As carpetasYAseleccionadas
                Dim objrectaaajustar As rectasaajustar
                Dim directorioexp As String
                Dim nombreexperimento As String
                Dim totalpuntos As Integer
                Dim ppseleccionado As Integer

                objrectaaajustar = New rectasaajustar
                directorioexp = experimento(experimentoactual).directorio
                nombreexperimento = experimento(experimentoactual).nombre
                Dim sDirectorios() As String
                ReDim sDirectorios(carpetasExperimentos.Count - 1)

                ' The outer loop runs over points and the inner loop over folders. With 2 points
                ' and 3 folders, the result holds 2 lists keyed "0" and "1", each with 3 entries
                ' keyed "0" to "2".
                For l As Integer = 0 To listapSeleccionado.Count - 1
                    almacen_puntos = New puntosaajustar
                    ' NaN marks that no folder has yet supplied the review centre for this point.
                    ' The first folder's position at the selected index is then used as the centre
                    ' for all folders.
                    Dim selectedTimeReview As Double = Double.NaN
                    ppseleccionado = listapSeleccionado(CStr(l)).iPt

                    For k As Integer = 0 To carpetasExperimentos.Count - 1
                        objcarpetaseleccionada = New carpetasYAseleccionadas
                        objcarpetaseleccionada = carpetasExperimentos(CStr(k))
                        If (objcarpetaseleccionada.Seleccionada) Then
                            Dim Str1_procs As String = objcarpetaseleccionada.Carpeta
                            ' The folder name is the second space-separated token of Carpeta. A
                            ' value with fewer than two tokens throws IndexOutOfRangeException.
                            Dim SubStr As String() = Str1_procs.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                            Dim d_1r As String = directorioexp & "\" & SubStr(1) & "\pdata\1\1r"
                            Dim d_procs As String = directorioexp & "\" & SubStr(1)

                            LegacyAnalysisSafety.RequireSupportedBrukerFormat(Path.Combine(d_procs, "pdata", "1", "procs"))

                            ' Overwrites the shared acquisition fields with this folder's
                            ' parameters, so cal and off_set below apply per folder.
                            leer_procs(d_procs)
                            Using Br As BinaryReader = LegacyAnalysisSafety.OpenInt32ReadOnly(d_1r)
                                Dim ii As Integer
                                Dim indice As Integer
                                Dim puntero1 As Integer
                                Dim puntero_1r_max As Integer
                                Br.BaseStream.Seek(0, SeekOrigin.Begin)
                                puntero1 = 0
                                indice = 0
                                puntero_1r_max = 0
                                puntero_1r_max = CInt(Br.BaseStream.Length)
                                cal = sweep / (CDbl(si) * sf)
                                'ccc empiezo una especie de obtencion del numero de puntos para reservar espacio en el array dinámico
                                Dim k2 As Integer = 0
                                Dim coordenadas(2) As coordenadasGrafica

                                While (puntero1 < puntero_1r_max)
                                    puntero1 += 4
                                    k2 += 1
                                End While
                                ReDim coordenadas(k2)

                                Dim nxrefsignal(k2 - 1) As Double
                                Dim nyrefsignal(k2 - 1) As Double
                                puntero1 = 0
                                k2 = 0
                                ' First pass. Unlike leer_1r, the signed value is kept and X is
                                ' not negated. nxrefsignal and nyrefsignal hold the same positions
                                ' and the unrounded intensities for the review measure.
                                While (puntero1 < puntero_1r_max)
                                    coordenadas(k2) = New coordenadasGrafica
                                    ii = Br.ReadInt32
                                    frecuencia = (k2 * cal) - off_set
                                    puntero1 += 4
                                    coordenadas(k2).X = frecuencia
                                    coordenadas(k2).Y = Convert.ToInt64(Val(ii / (2 ^ -NCPROC)))
                                    nxrefsignal(k2) = frecuencia
                                    nyrefsignal(k2) = ii / (2 ^ -NCPROC)
                                    k2 += 1
                                End While

                                'cambiado, ahora el punto seleccionado no proceda de ninguna
                                'de las carpetas sino que sea el punto 3 es decir:ppseleccionado

                                puntero1 = 0
                                indice = 0
                                ' The value reported for the point comes from PeakMaximum, given
                                ' this folder's coordinates, its sample count and the selected
                                ' index, rather than from the raw sample at that index.
                                Dim cvmax As Double = LegacyAnalysisSafety.PeakMaximum(coordenadas, puntero_1r_max \ 4, ppseleccionado)

                                ' The first pass consumed the stream, so it is rewound. The second
                                ' pass only uses the position at index ppseleccionado.
                                Br.BaseStream.Seek(0, SeekOrigin.Begin)
                                While (puntero1 < puntero_1r_max)

                                    objpuntoajuste = New puntoajuste
                                    ii = Br.ReadInt32
                                    frecuencia = (indice * cal) - off_set
                                    puntero1 += 4

                                    'Ahora pruebo a modificar los resultados
                                    frecuencia = (indice * cal) - off_set
                                    ' At most one sample per folder matches. If ppseleccionado
                                    ' lies past the end of this file, no entry is added for the
                                    ' folder.
                                    If indice = ppseleccionado Then
                                        'ciudado: al reves las columnas. como uso el la clase puntoAjuste para almacenar X e Y cambiadas el front no me sale bien.
                                        'lo lógico no respetado es X=frecuencia y Y=pSeleccionado

                                        objpuntoajuste.X = frecuencia
                                        objpuntoajuste.Y = cvmax
                                        If (Double.IsNaN(selectedTimeReview)) Then selectedTimeReview = frecuencia
                                        objpuntoajuste.ReviewCenter = selectedTimeReview
                                        objpuntoajuste.SignedWindowReview =
                                            PelbeTor.Focus.AcquiredReview.Measure(nxrefsignal, nyrefsignal, selectedTimeReview, 0.04)

                                        ' The keys count selected folders only, so they stay
                                        ' consecutive even when folders are skipped.
                                        almacen_puntos.añadir(CStr(indicecarpeta), objpuntoajuste)
                                    End If
                                    indice += 1
                                End While
                            End Using
                            indicecarpeta += 1
                        End If

                    Next

                    ' The check compares against every folder in carpetasExperimentos, so it
                    ' passes only when each folder was selected and each supplied the sample.
                    If Not almacen_puntos.Count = carpetasExperimentos.Count Then
                        Throw New InvalidDataException("No se han obtenido todos los puntos de la señal. Revisa las adquisiciones seleccionadas.")
                    End If
                    objrectaaajustar.añadir(CStr(indicerectas), almacen_puntos)
                    indicerectas += 1
                    ' The folder key restarts at 0 for the next point.
                    indicecarpeta = 0
                Next
                Dim obg As ajusteGrafica
                obg = New ajusteGrafica
                obg.numeroforms(numero_ajustegrafica)
                obg.directoriodp(directorioexp, nombreexperimento, CStr(identidad_usuario))
                obg.rectas_ajustas(objrectaaajustar)
                obg.copiar_carpetasexperimentos(carpetasExperimentos, experimentoactual, numeroExperimento)
                obg.renombreObjetosIdioma(My.Settings.Idioma)
                Me.AddOwnedForm(obg)
                ' The wait form is closed before the result window is shown.
                waitForm.cerrar()
                obg.Show()
                ' The counter passed to numeroforms for the next result window.
                numero_ajustegrafica += 1
                Me.yaCalculado = True
            Catch ex As Exception
                LegacyEnvironment.ReportError(ex)
            End Try
        End Using

    End Sub

    Private Sub SalirToolStripMenuItem_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Acts only after a folder selection (bl_yaheseleccionadocarpeta). It leaves diffusion mode,
    ''' drops all points and redraws the bare spectrum. It also resets the key and colour counters,
    ''' so the next point gets key "0" and colour 0.
    ''' </summary>
    Private Sub NuevaSelecciónDePuntosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NuevaSelecciónDePuntosToolStripMenuItem.Click
        If bl_yaheseleccionadocarpeta = True Then
            bl_yaheseleccionadocarpeta = False
            carpExp.Clear() 'borramos la selección anterior
            bl_CalcularCDifusion = False
            listapSeleccionado.Clear()
            Me.tsbCalcular.Enabled = False
            Me.Mostrar_Grafica()
            Me.contador_pseleccionado = 0
            Me.num_color_leyenda = 0

            Me.tsbAñadirPuntos.Enabled = True
            Me.CalcularCoeficienteDeDifusiónToolStripMenuItem.Enabled = True
            Me.NuevaSelecciónDePuntosToolStripMenuItem.Enabled = False
            Me.tsbSeleccionarNuevosPuntos.Enabled = False

        Else
            MessageBox.Show("Not yet selected any experiment to try", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Opens the sequences window for the current user, owned by this form, with the interface
    ''' language from settings.
    ''' </summary>
    Private Sub SecuenciasPropiasToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SecuenciasPropiasToolStripMenuItem.Click
        Dim obsecuencias As secuenciasPropias
        obsecuencias = New secuenciasPropias
        obsecuencias.identidadusuario(identidad_usuario)
        obsecuencias.StartPosition = FormStartPosition.CenterParent
        Me.AddOwnedForm(obsecuencias)
        obsecuencias.renombreObjetosIdioma(My.Settings.Idioma)
        obsecuencias.Show()
    End Sub

    ''' <summary>
    ''' Each click opens a new modeless window owned by this form, with its labels set from the
    ''' Idioma setting.
    ''' </summary>
    Private Sub NuevoPatrónToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NuevoPatrónToolStripMenuItem.Click
        Dim formPatron As nuevoPatron

        formPatron = New nuevoPatron
        Me.AddOwnedForm(formPatron)
        formPatron.renombreObjetosIdioma(My.Settings.Idioma)
        formPatron.Show()
    End Sub

    Private Sub NuevoNúcleoToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NuevoNúcleoToolStripMenuItem.Click
        Dim formNucleo As nuevoNucleo
        formNucleo = New nuevoNucleo
        Me.AddOwnedForm(formNucleo)
        formNucleo.renombreObjetosIdioma(My.Settings.Idioma)
        formNucleo.StartPosition = FormStartPosition.CenterParent
        formNucleo.Show()
    End Sub

    Private Sub ViscosidadToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ViscosidadToolStripMenuItem.Click
        Dim formViscosidad As nuevaViscosidad
        formViscosidad = New nuevaViscosidad
        Me.AddOwnedForm(formViscosidad)
        formViscosidad.renombreObjetosIdioma(My.Settings.Idioma)
        formViscosidad.StartPosition = FormStartPosition.CenterParent
        formViscosidad.Show()
    End Sub

End Class
