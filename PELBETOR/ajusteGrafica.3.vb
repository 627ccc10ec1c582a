Imports ZedGraph
Imports System.Drawing.Drawing2D
Imports System.Globalization

Partial Public Class ajusteGrafica
    Inherits StudioForm

#Region "ajuste de puntos a curvas de degradación"

#Region "Variables para la aplicación del ajuste"
#End Region


#End Region
#Region "Ajuste con menos de 12 puntos"
    Private Sub calcular_pendiente()
        RequireInitialFitSources()
        ' The grids are unbound before the tables are emptied and refilled, then rebound once at
        ' the end.
        Me.dgvPuntos.DataSource = Nothing
        Me.dgvDatos.DataSource = Nothing
        'el siguiente codigo para el proceso vacio tablas de datos durante el proceso
        Me.odtDatos.Clear()
        Me.odtPuntos.Clear()
        Dim incremento As Double = 0.08

        Dim s As Double
        Dim ln_y, y, s_mas_1, ln_y_dividido_y0, s_mas_incremento As Double
        Dim pendiente As Double
        Dim ordenada_en_el_origen As Double
        Dim nueva_fila, nueva_filaOo As DataRow

        Dim XX As Double
        Dim columna_y As Boolean
        columna_y = False
        ' The text "Sigmoid" switches to the fixed time table below instead of evenly stepped
        ' times.
        If tstbStartG2.Text = "Sigmoid" Then
            columna_y = True
        End If
        'este es uno de los pocos casos en los que voy a hacer bucles usando una variable contador y una lista para poder manipular el objeto 
        For q As Integer = 0 To rectasAajustar.Count - 1
            Dim puntosaajustar As New puntosaajustar
            Dim hacer_ajuste As Boolean = True
            puntosaajustar = rectasAajustar(q)
            'como ahora en vez de elegir el numero de puntos iniciales espejo lo desciendo que es menos tediosos y permite mayor flexibilidad y control
            'estableceré el parámetro que define la periodicidad de los primeros puntos como una función del número de puntos con el que hice el ajuste
            If puntosaajustar.Count <= 12 And columna_y = False Then
                incremento = 0.08
            ElseIf puntosaajustar.Count <= 24 And columna_y = False Then
                incremento = 0.04
            ElseIf puntosaajustar.Count <= 48 And columna_y = False Then
                incremento = 0.02
            End If
            'lo vuelvo a hacer dependiente de la elección de descenso
            If puntosaajustar.Count = 30 Then
                hacer_ajuste = False
            End If
            'asigno unos valores iniciales a las diferentes columnas
            s = 0
            ln_y = 0
            ln_y_dividido_y0 = 0
            XX = 0
            'estas variables las voy a necesitar para sacar la regresión
            Dim sumatorio_1 As Double = 0
            Dim sumatorio_X As Double = 0
            Dim sumatorio_Y As Double = 0
            Dim sumatorio_XY As Double = 0
            Dim sumatorio_XX As Double = 0
            Dim my_r As Double = 0

            Dim indexRecta As Double
            ' The first point's x names the line in its label.
            indexRecta = puntosaajustar.Item(0).x

            'calculo la raiz cuadrada del tiempo inicial
            Try
                s_mas_incremento = Convert.ToDouble(tstbStartG2.Text)
            Catch ex As Exception
                s_mas_incremento = 0.08
            End Try
            'primero una lista para timepos uniformemente separados, y otra lista con los puntos alineados en los primeros tiempos
            If hacer_ajuste = True And columna_y = False Then
                For p As Integer = 0 To puntosaajustar.Count - 1
                    Dim puntoaajustar As New puntoajuste
                    puntoaajustar = puntosaajustar(p)
                    nueva_fila = Me.odtDatos.NewRow
                    ' Column 0 ties each point to its line. Columns 5 and 6 repeat the line index
                    ' and are later used as the colour index.
                    nueva_fila(0) = q 'tengo que definir el pin si tengo distintas rectas porque ahora voy a seleccionar un solo punto al que aplicar el ajuste directmente pero aqui almaceno varias
                    'Empiezo a colocar los datos en A2 y B2
                    If p = 0 Then
                        s = s_mas_incremento * s_mas_incremento

                        'siguientes filas
                    Else
                        ' Steps are even in the square root of s, not in s. sqrt(s_p) = start + p
                        ' * incremento. With start 0.08 and step 0.08: 0.0064, 0.0256, 0.0576.
                        s_mas_1 = Math.Sqrt(s) + incremento
                        s = s_mas_1 * s_mas_1
                    End If
                    nueva_fila(1) = s 'tiempos
                    If p = 0 Then
                        'y0 valor inicial de la velocidad en el tiempo cero
                        y = puntoaajustar.Y
                    End If
                    'ahora en columnas c,d y e calculo el logartimo de y
                    ln_y = puntoaajustar.Y
                    ' Every Y is divided by the first Y of its line, so the first point always
                    ' gives ln(1) = 0. A zero y0 gives an infinite ratio. A ratio of zero or below
                    ' makes Math.Log return -infinity or NaN.
                    ln_y_dividido_y0 = puntoaajustar.Y / y
                    XX = Math.Log(ln_y_dividido_y0)
                    nueva_fila(2) = ln_y
                    nueva_fila(3) = ln_y_dividido_y0
                    nueva_fila(4) = XX
                    nueva_fila(5) = q
                    nueva_fila(6) = q
                    'A estos nuevos puntos habra que marcarle ajuste = true porque afecta a la grafica
                    nueva_fila(7) = True
                    'Ahora incluyo el tiempo de cultivo
                    nueva_fila(8) = puntoaajustar.X
                    'Ahora relleno la columna 9 con el nombre del carpeta del documento
                    nueva_fila(9) = directorio
                    ' The folder list is indexed by point position, not by line. It must have at
                    ' least as many entries as the longest line.
                    nueva_fila(10) = carpetaexperimetos.Item(p).Carpeta
                    odtDatos.Rows.Add(nueva_fila)
                Next
            ElseIf columna_y = False Then
                incremento = 0.02
                For p As Integer = 0 To puntosaajustar.Count - 1
                    Dim puntoaajustar As New puntoajuste
                    puntoaajustar = puntosaajustar(p)
                    nueva_fila = Me.odtDatos.NewRow
                    nueva_fila(0) = q 'tengo que definir el pin si tengo distintas rectas porque ahora voy a seleccionar un solo punto al que aplicar el ajuste directmente pero aqui almaceno varias
                    'Empiezo a colocar los datos en A2 y B2
                    If p = 0 Then
                        s = s_mas_incremento * s_mas_incremento
                        'siguientes filas
                    Else
                        If p = 15 Then
                            incremento = 0.04
                        End If
                        s_mas_1 = Math.Sqrt(s) + incremento
                        s = s_mas_1 * s_mas_1
                    End If
                    nueva_fila(1) = s 'tiempos
                    If p = 0 Then
                        'y0 valor inicial de la velocidad en el tiempo cero
                        y = puntoaajustar.Y
                    End If
                    'ahora en columnas c,d y e calculo el logartimo de y
                    ln_y = puntoaajustar.Y
                    ln_y_dividido_y0 = puntoaajustar.Y / y
                    XX = Math.Log(ln_y_dividido_y0)
                    nueva_fila(2) = ln_y
                    nueva_fila(3) = ln_y_dividido_y0
                    nueva_fila(4) = XX
                    nueva_fila(5) = q
                    nueva_fila(6) = q
                    'A estos nuevos puntos habra que marcarle ajuste = true porque afecta a la grafica
                    nueva_fila(7) = True
                    'Ahora incluyo el tiempo de cultivo
                    nueva_fila(8) = puntoaajustar.X
                    'Ahora relleno la columna 9 con el nombre del carpeta del documento
                    nueva_fila(9) = directorio
                    nueva_fila(10) = carpetaexperimetos.Item(p).Carpeta
                    odtDatos.Rows.Add(nueva_fila)
                Next
                hacer_ajuste = True
                'Ahora voy a generar el caso con columna X asignado a Y
                'para este caso la primera fila de punto inicial espejo es 0.0103
            ElseIf columna_y = True Then
                incremento = 0.02
                For p As Integer = 0 To puntosaajustar.Count - 1
                    Dim puntoaajustar As New puntoajuste
                    puntoaajustar = puntosaajustar(p)
                    nueva_fila = Me.odtDatos.NewRow
                    nueva_fila(0) = q 'tengo que definir el pin si tengo distintas rectas porque ahora voy a seleccionar un solo punto al que aplicar el ajuste directmente pero aqui almaceno varias
                    'Empiezo a colocar los datos en A2 y B2
                    If p = 0 Then
                        ' This table only covers points 0 to 22. Any later point keeps the s from
                        ' point 22, so those points share one time.
                        s = 0.0103 * 0.0103
                    ElseIf p = 1 Then
                        s = 0.0158 * 0.0158
                    ElseIf p = 2 Then
                        s = 0.0242 * 0.0242
                    ElseIf p = 3 Then
                        s = 0.0369 * 0.0369
                    ElseIf p = 4 Then
                        s = 0.0559 * 0.0559
                    ElseIf p = 5 Then
                        s = 0.08380000000000001 * 0.08380000000000001
                    ElseIf p = 6 Then
                        s = 0.12380000000000001 * 0.12380000000000001
                    ElseIf p = 7 Then
                        s = 0.17920000000000003 * 0.17920000000000003
                    ElseIf p = 8 Then
                        s = 0.2522 * 0.2522
                    ElseIf p = 9 Then
                        s = 0.3425 * 0.3425
                    ElseIf p = 10 Then
                        s = 0.4459 * 0.4459
                    ElseIf p = 11 Then
                        s = 0.5540999999999999 * 0.5540999999999999
                    ElseIf p = 12 Then
                        s = 0.6575 * 0.6575
                    ElseIf p = 13 Then
                        s = 0.7478 * 0.7478
                    ElseIf p = 14 Then
                        s = 0.8208 * 0.8208
                    ElseIf p = 15 Then
                        s = 0.8762000000000001 * 0.8762000000000001
                    ElseIf p = 16 Then
                        s = 0.9162 * 0.9162
                    ElseIf p = 17 Then
                        s = 0.9440999999999999 * 0.9440999999999999
                    ElseIf p = 18 Then
                        s = 0.9631000000000001 * 0.9631000000000001
                    ElseIf p = 19 Then
                        s = 0.9758 * 0.9758
                    ElseIf p = 20 Then
                        s = 0.9842 * 0.9842
                    ElseIf p = 21 Then
                        s = 0.9897 * 0.9897
                    ElseIf p = 22 Then
                        s = 0.9933 * 0.9933
                    End If

                    nueva_fila(1) = s 'tiempos
                    If p = 0 Then
                        'y0 valor inicial de la velocidad en el tiempo cero
                        y = puntoaajustar.Y
                    End If
                    'ahora en columnas c,d y e calculo el logartimo de y
                    ln_y = puntoaajustar.Y
                    ln_y_dividido_y0 = puntoaajustar.Y / y
                    XX = Math.Log(ln_y_dividido_y0)
                    nueva_fila(2) = ln_y
                    nueva_fila(3) = ln_y_dividido_y0
                    nueva_fila(4) = XX
                    nueva_fila(5) = q
                    nueva_fila(6) = q
                    'A estos nuevos puntos habra que marcarle ajuste = true porque afecta a la grafica
                    nueva_fila(7) = True
                    'Ahora incluyo el tiempo de cultivo
                    nueva_fila(8) = puntoaajustar.X
                    'Ahora relleno la columna 9 con el nombre del carpeta del documento
                    nueva_fila(9) = directorio
                    nueva_fila(10) = carpetaexperimetos.Item(p).Carpeta
                    odtDatos.Rows.Add(nueva_fila)
                Next

            End If
                'Ahora recorro la lista con únicamente los puntos a ajustar para sacar la regresion
                Dim cuentavar As Integer = 0


                ' The initial fit uses every row of line q, whatever the column 7 flag says.
                For r As Integer = 0 To Me.odtDatos.Rows.Count - 1
                    Dim puntogen As DataRow = Me.odtDatos.Rows.Item(r)
                If puntogen.Item(0) = q Then
                    sumatorio_X += puntogen.Item(1)
                    sumatorio_Y += puntogen.Item(4)
                    sumatorio_XX += puntogen.Item(4) * puntogen.Item(4)
                    sumatorio_XY += puntogen.Item(4) * puntogen.Item(1)
                    sumatorio_1 += puntogen.Item(1) * puntogen.Item(1)
                    cuentavar += 1
                End If
                Next
                'es en este punto cuando se calcula la curva de regresión
                Dim cuenta As Integer = cuentavar

                ' Least-squares fit of column 4 (ln(y/y0)) against column 1 (s). Despite the
                ' names, sumatorio_1 is the sum of s² and sumatorio_XX is the sum of ln² terms. r
                ' is Pearson's correlation. If every s in a line is equal, or the line has one
                ' point, the denominators are zero and the results are NaN or infinity; nothing
                ' here checks for that.
                my_r = (cuenta * sumatorio_XY - sumatorio_X * sumatorio_Y) / (Math.Sqrt(cuenta * sumatorio_1 - sumatorio_X * sumatorio_X) * Math.Sqrt(cuenta * sumatorio_XX - sumatorio_Y * sumatorio_Y))

                pendiente = (cuenta * sumatorio_XY - sumatorio_X * sumatorio_Y) / (cuenta * sumatorio_1 - sumatorio_X * sumatorio_X)

                ordenada_en_el_origen = (sumatorio_1 * sumatorio_Y - sumatorio_X * sumatorio_XY) / (cuenta * sumatorio_1 - sumatorio_X * sumatorio_X)


                nueva_filaOo = Me.odtPuntos.NewRow
                nueva_filaOo.Item(0) = "Recta " & q + 1 & "@" & Convert.ToString(Format(Math.Abs(indexRecta), "Standard"))
                nueva_filaOo.Item(1) = pendiente

                nueva_filaOo.Item(2) = ordenada_en_el_origen

                ' Only the magnitude of r is kept, so the sign of the correlation lives in the
                ' slope.
                nueva_filaOo.Item(3) = Math.Abs(my_r)
                nueva_filaOo.Item(4) = sumatorio_X
                nueva_filaOo.Item(5) = sumatorio_Y
                nueva_filaOo.Item(6) = sumatorio_1
                nueva_filaOo.Item(7) = sumatorio_XX
                nueva_filaOo.Item(8) = sumatorio_XY
                Me.odtPuntos.Rows.Add(nueva_filaOo)
        Next
        'el siguiente código lo voy a utilizar para dibujar las nuevas series y superponer a la grafica original
        'actualizo la tabla para forzar el update
        Me.dgvDatos.DataSource = Me.odtDatos
        Me.dgvPuntos.DataSource = Me.odtPuntos
        Me.DataGridView1.DataSource = Me.odtPuntos

        For i As Integer = 0 To Me.dgvPuntos.Rows.Count - 1
            ' Every line starts checked and marked "Lineal".
            CType(Me.dgvPuntos.Rows(i).Cells(1), DataGridViewComboBoxCell).Value = "Lineal"
            CType(Me.dgvPuntos.Rows(i).Cells(0), DataGridViewCheckBoxCell).Value = True

        Next
        Dim list As New PointPairList
        ' Despite the names, ordenada reads column 1 (the slope) and pendiente1 reads column 2
        ' (the intercept), so the fitted y is s * slope + intercept. odtPuntos needs at least one
        ' row here.
        Dim ordenada As Double = odtPuntos.Rows(0).Item(1)
        Dim pendiente1 As Double = odtPuntos.Rows(0).Item(2)
        list.Clear()
        For p As Integer = 0 To Me.odtDatos.Rows.Count - 1
            If Me.odtDatos.Rows(p).Item(0) = 0 Then
                list.Add(odtDatos.Rows(p).Item(1), odtDatos.Rows(p).Item(1) * ordenada + pendiente1)
            End If
        Next

        'elimino las curvas que se dibujaron, si es que había
        Try
            Me.zgcGrafica.GraphPane.CurveList.Clear()

        Catch add As Exception

        End Try
        myPane.YAxis.Scale.FontSpec.FontColor = Color.DarkRed
        myPane.YAxis.Title.FontSpec.FontColor = Color.DarkRed
        myPane.YAxis.MajorTic.IsOpposite = False
        myPane.YAxis.MinorTic.IsOpposite = False
        myPane.YAxis.MajorGrid.IsZeroLine = False
        ' Align the Y axis labels so they are flush to the axis
        myPane.YAxis.Scale.Align = AlignP.Inside
        myCurve = myPane.AddCurve("Gráfica de puntos ajustados", list, selecciona_color(0), SymbolType.None)
        myCurve.Label.IsVisible = False
        myCurve.Line.Width = 1.0F
        myCurve.Symbol.Fill = New Fill(Color.White)
        Me.zgcGrafica.IsShowHScrollBar = True
        Me.zgcGrafica.IsShowVScrollBar = True
        Me.zgcGrafica.IsAutoScrollRange = True
        Me.zgcGrafica.IsScrollY2 = True
        Me.zgcGrafica.IsShowPointValues = True
        Me.zgcGrafica.IsAutoScrollRange = True
        Me.zgcGrafica.AxisChange()
        Me.zgcGrafica.Invalidate()
        Me.zgcGrafica.Refresh()
        For p As Integer = 0 To Me.odtDatos.Rows.Count - 1
            If Me.odtDatos.Rows(p).Item(0) = 0 Then
                Dim panelGrafica As GraphPane = Me.zgcGrafica.GraphPane
                Dim _pointsAdd As PointPairList

                'inizializamos la lista de puntos
                _pointsAdd = New PointPairList

                'logica de adcción de curvas
                _pointsAdd.Add(odtDatos.Rows(p).Item(1), odtDatos.Rows(p).Item(4))

                Dim densidadcelular = CInt(odtDatos.Rows(p).Item(5))
                Dim otro = CInt(odtDatos.Rows(p).Item(6))
                Dim myCurve = panelGrafica.AddCurve("Punto", _pointsAdd, selecciona_color(densidadcelular), SymbolType.Circle)
                myCurve.Label.IsVisible = False

            End If
        Next
        Me.zgcGrafica.Invalidate()
        Me.zgcGrafica.Refresh()
        ' Snapshot of the freshly built points, taken before any later edits to odtDatos.
        odt_datos_guardado = Me.odtDatos.Copy()
        Me.DataGridView2.DataSource = Me.odtPuntos

        'ahora uso el carpeta detalles para seleccionar la recta seleccionada como una nueva columna visible e invisible sin tener que ir buscandola
        For i As Integer = 0 To Me.dgvPuntos.Rows.Count - 1
            Dim _index As String() = Me.dgvPuntos.Rows(i).Cells(3).Value.ToString.Split(" "c)(1).Split("@"c)
            For j As Integer = 0 To Me.odtDatos.Rows.Count - 1
                ' The parsed string line number is compared with the numeric q + 1 through Visual
                ' Basic conversion.
                If _index(0) = odtDatos.Rows(j).Item(0) + 1 Then

                    Me.dgvPuntos.Rows(i).Cells(2).Style.BackColor = selecciona_color(CInt(odtDatos.Rows(j).Item(5)))
                End If


            Next
        Next
        Me.dgvPuntos.Columns(7).Visible = False
        Me.dgvPuntos.Columns(8).Visible = False
        Me.dgvPuntos.Columns(9).Visible = False
        Me.dgvPuntos.Columns(10).Visible = False
        Me.dgvPuntos.Columns(11).Visible = False

        ' Mono refuses a width below MinimumWidth, which the fit layout sets; .NET raised it to the minimum.
        Me.dgvPuntos.Columns(0).Width = Math.Max(50, Me.dgvPuntos.Columns(0).MinimumWidth)
        Me.dgvPuntos.Columns(1).Width = Math.Max(50, Me.dgvPuntos.Columns(1).MinimumWidth)
        Me.dgvPuntos.Columns(2).Width = Math.Max(50, Me.dgvPuntos.Columns(2).MinimumWidth)
        muestra_grafica()
        renombrearDGV()
    End Sub
    ''' <summary>
    ''' Keeps only s, ln(y/y0) and the inclusion flag (column 7) visible, and shows only the rows of
    ''' the line chosen in dgvPuntos.
    ''' </summary>
    Private Sub mostrar_datos_actual(ByVal int As Integer)
        'empiezo escondiendo todas las columnas por los datos que se pueden mostrar obviamente
        Me.dgvDatos.Columns(0).Visible = False
        Me.dgvDatos.Columns(2).Visible = False
        Me.dgvDatos.Columns(3).Visible = False
        Me.dgvDatos.Columns(8).Visible = False
        Me.dgvDatos.Columns(9).Visible = False
        Me.dgvDatos.Columns(10).Visible = False
        Me.dgvDatos.Columns(5).Visible = False
        Me.dgvDatos.Columns(6).Visible = False
        Me.dgvDatos.Columns(0).Visible = False
        Me.dgvDatos.Columns(2).Visible = False
        Me.dgvDatos.Columns(3).Visible = False
        Me.dgvDatos.Columns(8).Visible = False
        Me.dgvDatos.Columns(9).Visible = False
        Me.dgvDatos.Columns(10).Visible = False
        Me.dgvDatos.Columns(5).Visible = False
        Me.dgvDatos.Columns(6).Visible = False


        Dim index As String() = Me.dgvPuntos.Rows(int).Cells(3).Value.ToString.Split(" "c)(1).Split("@"c)
        Me.dgvDatos.Columns(7).Visible = True
        Dim otro_indicador As Boolean
        ' Mono also refuses to hide the row at the currency manager's position, which follows only a
        ' set current cell; so the current cell first moves to a row of the chosen line.
        For j As Integer = 0 To Me.odtDatos.Rows.Count - 1
            If Me.odtDatos.Rows(j).Item(0) = CType(index(0), Double) - 1 Then
                Me.dgvDatos.Rows(j).Visible = True
                Me.dgvDatos.CurrentCell = Me.dgvDatos.Rows(j).Cells(7)
                Exit For
            End If
        Next
        For j As Integer = 0 To Me.odtDatos.Rows.Count - 1
            ' The label carries line number q + 1, so 1 is subtracted to match column 0.
            otro_indicador = Not (Me.odtDatos.Rows(j).Item(0) = CType(index(0), Double) - 1)
            If otro_indicador Then
                ' A DataGridView refuses to hide the row that holds the current cell, so the
                ' current cell is cleared before rows are hidden.
                Me.dgvDatos.CurrentCell = Nothing
                Me.dgvDatos.Rows(j).Visible = False
            Else
                Me.dgvDatos.Rows(j).Visible = True
            End If
        Next
        Me.dgvDatos.Columns(0).Visible = False
        Me.dgvDatos.Columns(2).Visible = False
        Me.dgvDatos.Columns(3).Visible = False
        Me.dgvDatos.Columns(8).Visible = False
        Me.dgvDatos.Columns(9).Visible = False
        Me.dgvDatos.Columns(10).Visible = False
        Me.dgvDatos.Columns(5).Visible = False
        Me.dgvDatos.Columns(6).Visible = False
        Me.DataGridView2.DataSource = Me.odtPuntos
        Me.DataGridView1.DataSource = Me.odtDatos
    End Sub
    Private Sub ajusteGrafica_SizeChanged(sender As Object, e As EventArgs)

        'me interesa cambiar el tamaño de todos los controles anclándolos correctamente
        If muestro Then
            Dim ptl_muestra As New Point
            ptl_muestra.X = 13
            ' factorAltura is the fraction of the height given to the grids. Example: height 800
            ' and factor 0.4 put the grids at y = 465 with height 290, and give the chart 0.6 *
            ' 800 - 45 = 435.
            ptl_muestra.Y = Me.Height - (factorAltura * Me.Height) - 15
            Me.dgvPuntos.Height = factorAltura * Me.Height - 30
            Me.dgvPuntos.Location = ptl_muestra
            Me.dgvDatos.Height = factorAltura * Me.Height - 30
            ' Example: width 900 gives dgvPuntos 560 and dgvDatos 300, with dgvDatos placed at x =
            ' 575.
            Me.dgvPuntos.Width = Me.Width * 2 / 3 - 40
            Me.dgvDatos.Width = Me.Width / 3
            Dim ptl_ajuste As New Point
            ptl_ajuste.X = Me.dgvPuntos.Width + 15
            ptl_ajuste.Y = Me.Height - (factorAltura * Me.Height) - 15
            Me.dgvDatos.Location = ptl_ajuste

            Me.zgcGrafica.Height = (1 - factorAltura) * Me.Height - 45
        End If

    End Sub
    'Defino el evento que se va a producir cuando haga click en la tabla 
    Private Sub dgvPuntos_CellStateChanged(sender As Object, e As DataGridViewCellStateChangedEventArgs) Handles dgvPuntos.CellStateChanged
        ' A row value of -1 suppresses redrawing while the grid state changes. Under Mono the grid
        ' clears its selection when the closing window disposes it, after the plot is gone.
        If filadgvPuntos <> -1 AndAlso Not Me.Disposing Then
            muestra_grafica()
        End If

    End Sub
#End Region


    Private Sub recalcular_pendiente()
        ' When not initialised, nothing is recalculated, but the two side grids are still rebound.
        If inicializado Then

            Dim indexrecta As Double = Double.NaN
            Dim selected = 0
            Dim selectedIndex = -1

            ' The line to refit is taken from the first visible data row. mostrar_datos_actual
            ' leaves visible only the rows of the selected line.
            For Each row As DataGridViewRow In dgvDatos.Rows
                ' Ignoro filas nulas
                If row.IsNewRow OrElse Not row.Visible Then Continue For

                ' Este es el "rowIndex del grid", que puede no tener nada que ver con Row(0)
                ' Obtengo el rowIndex "lógico" desde el DataRow:
                Dim drv As DataRowView = TryCast(row.DataBoundItem, DataRowView)
                If drv Is Nothing Then Continue For

                selectedIndex = Convert.ToInt32(drv.Row(0), CultureInfo.InvariantCulture)

                ' Con esto solo me vale el primero visible
                Exit For
            Next

            Dim mensajeAjuste As String = ""
            If selectedIndex < 0 OrElse Not LegacyAnalysisSafety.CanFitSignal(odtDatos, selectedIndex, mensajeAjuste) Then
                Exit Sub
            End If

            Dim sumatorio_1 As Double = 0
            Dim sumatorio_x As Double = 0
            Dim sumatorio_y As Double = 0
            Dim sumatorio_xy As Double = 0
            Dim sumatorio_xx As Double = 0
            Dim my_r As Double = 0
            Dim pendiente As Double
            Dim ordenada As Double


            For p As Integer = 0 To Me.odtDatos.Rows.Count - 1
                Dim puntogen As DataRow = Me.odtDatos.Rows.Item(p)
                ' Only rows whose column 7 flag is True enter the sums. Clearing that flag in the
                ' grid drops a point from the fit. The initial fit in calcular_pendiente ignores
                ' the flag.
                ' indexrecta takes the culture time (column 8) of the first row of the line,
                ' included or not, as calcular_pendiente labels a line with the first point's x.
                If puntogen.Item(0) = selectedIndex AndAlso Double.IsNaN(indexrecta) Then indexrecta = CType(puntogen.Item(8), Double)
                If puntogen.Item(7) = True Then
                    If puntogen.Item(0) = selectedIndex Then
                        sumatorio_x += puntogen.Item(1)
                        sumatorio_y += puntogen.Item(4)
                        sumatorio_xx += puntogen.Item(4) * puntogen.Item(4)
                        sumatorio_xy += puntogen.Item(4) * puntogen.Item(1)
                        sumatorio_1 += puntogen.Item(1) * puntogen.Item(1)


                        selected += 1
                        selectedIndex = CType(puntogen.Item(0), Integer)
                    End If
                End If
            Next
            Dim cuenta As Integer = selected

            my_r = (cuenta * sumatorio_xy - sumatorio_x * sumatorio_y) / (Math.Sqrt(cuenta * sumatorio_1 - sumatorio_x * sumatorio_x) * Math.Sqrt(cuenta * sumatorio_xx - sumatorio_y * sumatorio_y))

            pendiente = (cuenta * sumatorio_xy - sumatorio_x * sumatorio_y) / (cuenta * sumatorio_1 - sumatorio_x * sumatorio_x)

            ordenada = (sumatorio_1 * sumatorio_y - sumatorio_x * sumatorio_xy) / (cuenta * sumatorio_1 - sumatorio_x * sumatorio_x)
            ' If any result is NaN or infinite, the stored row is left unchanged.
            If Not LegacyAnalysisSafety.IsFinite(my_r) OrElse Not LegacyAnalysisSafety.IsFinite(pendiente) OrElse Not LegacyAnalysisSafety.IsFinite(ordenada) Then
                Exit Sub
            End If

            Dim dataRow As DataRow
            ' Line q is stored at row q of odtPuntos, because calcular_pendiente adds exactly one
            ' row per line in order.
            dataRow = odtPuntos.Rows(selectedIndex)
            dataRow(0) = "Recta " & selectedIndex + 1 & "@" & Convert.ToString(Format(Math.Abs(indexrecta), "Standard"))
            dataRow(1) = pendiente
            dataRow(2) = ordenada
            dataRow(3) = Math.Abs(my_r)
            dataRow(4) = sumatorio_x
            dataRow(5) = sumatorio_y
            dataRow(6) = sumatorio_1
            dataRow(7) = sumatorio_xx
            dataRow(8) = sumatorio_xy
            Me.dgvPuntos.DataSource = Me.odtPuntos
        End If
        Me.DataGridView2.DataSource = Me.odtPuntos
        Me.DataGridView1.DataSource = Me.odtDatos
    End Sub
End Class
