' Draws a ZedGraph chart for each signal checked in the points grid, showing its selected measured
' data and the curve fitted from its stored slope and intercept. The chart is redrawn whenever the
' relevant grid checkboxes or fit-type cells change. odtPuntos holds one row per signal, with
' slope and intercept in columns 1 and 2. odtDatos holds the measurements, each tied to a signal
' by column 0 and selected by column 7. The same selection feeds a parámetrosDifusion form for the
' next analysis step, and a save that stores the project, its spectrum files, signals and data
' rows in one LegacyProjectStore scope. Pending grid edits are committed before each of these
' reads, so the tables match what the user sees.
Option Explicit On
Option Infer Off

Imports ZedGraph
Partial Public Class ajusteGrafica
    Inherits StudioForm

    '--------------------------------------------------------------------------------------------------------------------------
    Private Sub muestra_grafica()
        ' Set once any checked signal passes the fit check; only then are the scroll, point-value
        ' and axis settings applied after the loop.
        Dim ScientificFitNeedsConfirmation As Boolean = False
        ' Removes every curve before redrawing, so each call rebuilds the chart from the tables
        ' instead of adding to the previous drawing.
        Me.zgcGrafica.GraphPane.CurveList.Clear()
        Me.zgcGrafica.Invalidate()
        Me.zgcGrafica.Refresh()
        ' Runs before the loop, which reads slope and intercept from odtPuntos columns 1 and 2, so
        ' the curves use the recalculated values.
        Me.recalcular_pendiente()
        Me.inicializado = True

        ' Grid row i is treated as signal i: it indexes odtPuntos and is matched against odtDatos
        ' column 0, so the grid and both tables must stay in the same order.
        For i As Integer = 0 To Me.dgvPuntos.Rows.Count - 1
            Dim check As New DataGridViewCheckBoxCell
            Dim dgvcbc_check As DataGridViewCheckBoxCell = CType(Me.dgvPuntos.Rows(i).Cells("Mostrar"), DataGridViewCheckBoxCell)
            Dim celdaTipo As New DataGridViewComboBoxCell
            celdaTipo = CType(Me.dgvPuntos.Rows(i).Cells("Tipo"), DataGridViewComboBoxCell)
            ' check si esta en la tabla y se pued pintar
            If dgvcbc_check.Value = True Then
                Dim fitEligibilityMessage As String = ""

                ' A signal rejected by the check is skipped entirely; the message the check fills
                ' is not shown here.
                If Not LegacyAnalysisSafety.CanFitSignal(Me.odtDatos, i, fitEligibilityMessage) Then
                    Continue For
                End If
                ScientificFitNeedsConfirmation = True
                ' The fit type decides the drawing: "Lineal" plots ln(I/Io), "Exponencial" plots
                ' I/Io and "Ambos" plots both. Any other value draws nothing for this signal,
                ' though the flag above is already set.
                If celdaTipo.Value = "Lineal" Then
                    'ajuste lineal
                    Dim pl_puntosPrevios As New PointPairList
                    ' Worked example: slope -0.002 and intercept 0.5 at G2 = 100 give 100 * -0.002
                    ' + 0.5 = 0.3 for the fitted point.
                    Dim double_pendiente As Double = CDbl(Me.odtPuntos.Rows(i).Item(1))
                    Dim double_ordenada As Double = CDbl(Me.odtPuntos.Rows(i).Item(2))
                    ' Only rows of this signal (column 0 = i) that are selected (column 7 True)
                    ' contribute, so deselected points drop out of both the fitted and the
                    ' measured curves.
                    For j As Integer = 0 To Me.odtDatos.Rows.Count - 1
                        If Me.odtDatos.Rows(j).Item(0) = i And Me.odtDatos.Rows(j).Item(7) = True Then
                            pl_puntosPrevios.Add(Me.odtDatos.Rows(j).Item(1),
                                                         Me.odtDatos.Rows(j).Item(1) * double_pendiente + double_ordenada)
                        End If
                    Next

                    ' Ends up holding the color code of the last matching data row; with no
                    ' matching rows it stays 0, which selecciona_color turns into black.
                    Dim colorPunto As Integer
                    Dim symbols As Integer

                    Dim puntos As New PointPairList
                    For k As Integer = 0 To Me.odtDatos.Rows.Count - 1
                        If Me.odtDatos.Rows(k).Item(0) = i And Me.odtDatos.Rows(k).Item(7) = True Then
                            ' Measured points use column 1 as x and column 4 as y, the value
                            ' plotted under the ln(I/Io) axis title.
                            puntos.Add(Me.odtDatos.Rows(k).Item(1),
                                                 Me.odtDatos.Rows(k).Item(4))

                            colorPunto = Me.odtDatos.Rows(k).Item(5)
                            symbols = Me.odtDatos.Rows(k).Item(6)
                            Dim resultado_lineal As LineItem = Me.zgcGrafica.GraphPane.AddCurve("Punto", puntos, selecciona_color(colorPunto), SymbolType.Circle)
                            resultado_lineal.Label.IsVisible = False

                        End If
                    Next
                    With Me.zgcGrafica.GraphPane
                        .Title.Text = ""
                        .XAxis.Title.Text = "G2"
                        .YAxis.Title.Text = "ln(I/Io)"
                        .XAxis.MajorGrid.IsVisible = True
                        .YAxis.MajorGrid.IsVisible = True
                        ' The fitted curve takes the last data point's color but white-filled
                        ' diamonds, so it matches its signal yet stays distinct from the circles
                        ' of the measured data.
                        Dim ajustado As LineItem = .AddCurve("Gráfica de puntos ajustados", pl_puntosPrevios, selecciona_color(colorPunto), SymbolType.Diamond)
                        ajustado.Label.IsVisible = False
                        ajustado.Line.Width = 1.0F
                        ajustado.Symbol.Fill = New Fill(System.Drawing.Color.White)
                    End With
                ElseIf celdaTipo.Value = "Exponencial" Then
                    Dim pl_puntosPrevios As New PointPairList
                    Dim double_pendiente As Double = CDbl(Me.odtPuntos.Rows(i).Item(1))
                    Dim double_ordenada As Double = CDbl(Me.odtPuntos.Rows(i).Item(2))
                    For j As Integer = 0 To Me.odtDatos.Rows.Count - 1
                        If Me.odtDatos.Rows(j).Item(0) = i And Me.odtDatos.Rows(j).Item(7) = True Then
                            ' Same formula passed through Math.Exp: with the numbers above, e^0.3
                            ' ≈ 1.35.
                            pl_puntosPrevios.Add(Me.odtDatos.Rows(j).Item(1),
                                                         Math.Exp(Me.odtDatos.Rows(j).Item(1) * double_pendiente + double_ordenada))
                        End If
                    Next

                    Dim colorPunto As Integer
                    Dim symbols As Integer

                    Dim puntos As New PointPairList
                    For k As Integer = 0 To Me.odtDatos.Rows.Count - 1
                        If Me.odtDatos.Rows(k).Item(0) = i And Me.odtDatos.Rows(k).Item(7) = True Then
                            ' The exponential view plots column 3 as y, matching the I/Io axis
                            ' title.
                            puntos.Add(Me.odtDatos.Rows(k).Item(1),
                                                 Me.odtDatos.Rows(k).Item(3))

                            colorPunto = Me.odtDatos.Rows(k).Item(5)
                            symbols = Me.odtDatos.Rows(k).Item(6)
                            Dim resultado_lineal As LineItem = Me.zgcGrafica.GraphPane.AddCurve("Punto", puntos, selecciona_color(colorPunto), SymbolType.Circle)
                            resultado_lineal.Label.IsVisible = False

                        End If
                    Next
                    With Me.zgcGrafica.GraphPane
                        .Title.Text = ""
                        .XAxis.Title.Text = "G2"
                        .YAxis.Title.Text = "I/Io"
                        .XAxis.MajorGrid.IsVisible = True
                        .YAxis.MajorGrid.IsVisible = True
                        Dim ajustado As LineItem = .AddCurve("Gráfica de puntos ajustados", pl_puntosPrevios, selecciona_color(colorPunto), SymbolType.Diamond)
                        ajustado.Label.IsVisible = False
                        ajustado.Line.Width = 1.0F
                        ajustado.Symbol.Fill = New Fill(System.Drawing.Color.White)
                    End With
                ElseIf celdaTipo.Value = "Ambos" Then
                    Dim pl_puntosPrevios As New PointPairList
                    Dim pl_exp As New PointPairList
                    Dim double_pendiente As Double = CDbl(Me.odtPuntos.Rows(i).Item(1))
                    Dim double_ordenada As Double = CDbl(Me.odtPuntos.Rows(i).Item(2))
                    For j As Integer = 0 To Me.odtDatos.Rows.Count - 1
                        ' Like the single-fit branches, this one tests column 7, so only the
                        ' selected points of the signal are drawn and fitted.
                        If Me.odtDatos.Rows(j).Item(0) = i And Me.odtDatos.Rows(j).Item(7) = True Then
                            ' Both fitted lists are filled in one pass with the same x values, so
                            ' the linear and exponential curves have matching points.
                            pl_puntosPrevios.Add(Me.odtDatos.Rows(j).Item(1),
                                                         Me.odtDatos.Rows(j).Item(1) * double_pendiente + double_ordenada)
                            pl_exp.Add(Me.odtDatos.Rows(j).Item(1),
                                     Math.Exp(Me.odtDatos.Rows(j).Item(1) * double_pendiente + double_ordenada))
                        End If
                    Next

                    Dim colorPunto As Integer
                    Dim symbols As Integer

                    Dim puntos As New PointPairList
                    Dim puntos2 As New PointPairList

                    For k As Integer = 0 To Me.odtDatos.Rows.Count - 1
                        If Me.odtDatos.Rows(k).Item(0) = i And Me.odtDatos.Rows(k).Item(7) = True Then
                            ' puntos takes column 4 for the linear view and puntos2 takes column 3
                            ' for the exponential view; both are drawn on the same axes.
                            puntos.Add(Me.odtDatos.Rows(k).Item(1),
                                                 Me.odtDatos.Rows(k).Item(4))
                            puntos2.Add(Me.odtDatos.Rows(k).Item(1),
                                                 Me.odtDatos.Rows(k).Item(3))

                            colorPunto = Me.odtDatos.Rows(k).Item(5)
                            symbols = Me.odtDatos.Rows(k).Item(6)
                            Dim resultado_lineal As LineItem = Me.zgcGrafica.GraphPane.AddCurve("Punto", puntos, selecciona_color(colorPunto), SymbolType.Circle)
                            Dim resultado_exp As LineItem = Me.zgcGrafica.GraphPane.AddCurve("Punto", puntos2, selecciona_color(colorPunto), SymbolType.Circle)
                            resultado_lineal.Label.IsVisible = False
                            resultado_exp.Label.IsVisible = False
                        End If
                    Next
                    With Me.zgcGrafica.GraphPane
                        .Title.Text = ""
                        .XAxis.Title.Text = "G2"
                        ' A single y axis carries both scales, so its title names both.
                        .YAxis.Title.Text = "ln(I/Io) y I/Io"
                        .XAxis.MajorGrid.IsVisible = True
                        .YAxis.MajorGrid.IsVisible = True
                        Dim ajustado As LineItem = .AddCurve("Gráfica de puntos ajustados", pl_puntosPrevios, selecciona_color(colorPunto), SymbolType.Diamond)
                        Dim ajustado_exp As LineItem = .AddCurve("Gráfica de puntos ajustados", pl_exp, selecciona_color(colorPunto), SymbolType.Diamond)
                        ajustado.Label.IsVisible = False
                        ajustado.Line.Width = 1.0F
                        ajustado.Symbol.Fill = New Fill(System.Drawing.Color.White)

                        ajustado_exp.Label.IsVisible = False
                        ajustado_exp.Line.Width = 1.0F
                        ajustado_exp.Symbol.Fill = New Fill(System.Drawing.Color.White)
                    End With
                End If
            End If
        Next

        If ScientificFitNeedsConfirmation Then
            Me.zgcGrafica.IsShowHScrollBar = True
            Me.zgcGrafica.IsShowVScrollBar = True
            Me.zgcGrafica.IsAutoScrollRange = True
            Me.zgcGrafica.IsScrollY2 = True
            Me.zgcGrafica.IsShowPointValues = True
            ' AxisChange recomputes the axis ranges from the new curves; without it the axes would
            ' keep the scale of the previous drawing.
            Me.zgcGrafica.AxisChange()
            Me.zgcGrafica.Invalidate()
            Me.zgcGrafica.Refresh()
            ScientificFitNeedsConfirmation = False
        End If
        ' Rebinding the two auxiliary grids shows the tables' current contents after the redraw.
        Me.DataGridView2.DataSource = Me.odtPuntos
        Me.DataGridView1.DataSource = Me.odtDatos

    End Sub

    Private Sub dgvPuntos_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPuntos.RowEnter
        ' Stores the entered cell so other members can read the current position in the points
        ' grid.
        Me.filadgvPuntos = e.RowIndex
        Me.columnadgvPuntos = e.ColumnIndex

        ' RowIndex -1 is the header row. Any exception raised while showing the row's data is
        ' discarded, so entering a row never fails.
        If e.RowIndex <> -1 Then
            Try
                mostrar_datos_actual(e.RowIndex)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Maps color codes 0 to 20 to fixed colors. Any other code leaves the Select without a Return,
    ''' so the function yields the default Color value.
    ''' </summary>
    Public Function selecciona_color(ByVal colour As Integer) As System.Drawing.Color
        Select Case colour
            Case 0
                Return System.Drawing.Color.Black
            Case 1
                Return System.Drawing.Color.DarkBlue
            Case 2
                Return System.Drawing.Color.LightBlue
            Case 3
                Return System.Drawing.Color.Magenta
            Case 4
                Return System.Drawing.Color.Yellow
            Case 5
                Return System.Drawing.Color.Green
            Case 6
                Return System.Drawing.Color.Orange
            Case 7
                Return System.Drawing.Color.Purple
            Case 8
                Return System.Drawing.Color.Brown
            Case 9
                Return System.Drawing.Color.DarkGreen
            Case 10
                Return System.Drawing.Color.Gray
            Case 11
                Return System.Drawing.Color.RosyBrown
            Case 12
                Return System.Drawing.Color.Salmon
            Case 13
                Return System.Drawing.Color.CadetBlue
            Case 14
                Return System.Drawing.Color.SkyBlue
            Case 15
                Return System.Drawing.Color.Aquamarine
            Case 16
                Return System.Drawing.Color.Tan
            Case 17
                Return System.Drawing.Color.Turquoise
            Case 18
                Return System.Drawing.Color.YellowGreen
            Case 19
                Return System.Drawing.Color.Chocolate
            Case 20
                Return System.Drawing.Color.Bisque
        End Select
    End Function

    Private Sub dgvDatos_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvDatos.CellContentClick
        If e.RowIndex <> -1 Then
            ' Column 7 is the selection checkbox tested by the redraw, the save and the diffusion
            ' step. CellContentClick fires before the new value is committed; EndEdit pushes it
            ' into the data so the redraw sees the clicked state.
            If Me.dgvDatos.CurrentCell.ColumnIndex = 7 Then
                Me.dgvDatos.EndEdit()
                Me.muestra_grafica()
            End If

        End If
    End Sub

    Private Sub dgvPuntos_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPuntos.CellContentClick
        If e.RowIndex <> -1 Then
            ' Clicks in columns 0 and 2 change what is drawn. EndEdit commits the clicked value
            ' first, for the same reason as in the data grid.
            If Me.dgvPuntos.CurrentCell.ColumnIndex = 0 OrElse Me.dgvPuntos.CurrentCell.ColumnIndex = 2 Then
                Me.dgvPuntos.EndEdit()
                Me.muestra_grafica()
            End If

        End If
    End Sub

    Private Sub dgvPuntos_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPuntos.CellEndEdit
        If e.RowIndex <> -1 Then
            ' Redraws when editing of column 2 finishes, which also covers changes that did not
            ' end in a content click.
            If Me.dgvPuntos.CurrentCell.ColumnIndex = 2 Then
                Me.muestra_grafica()
            End If
        End If
    End Sub

    Sub wForm()
        ' Application.Run starts a message loop for the wait form on the calling thread and
        ' returns only when that form closes.
        Dim espera As New waitForm
        espera.StartPosition = FormStartPosition.CenterScreen
        Application.Run(espera)
    End Sub

    Private Sub tsb_parametros_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsb_parametros.Click
        ' The busy scope wraps the whole handler, including the early returns and the rethrow at
        ' the end.
        Using New LegacyBusyScope(Me)
            Me.dgvDatos.EndEdit()
            Me.dgvPuntos.EndEdit()

            Dim rejectionMessage As String = ""
            ' A rejection stops here and shows its reason, before any form is created.
            If Not CanContinueToDiffusion(rejectionMessage) Then
                MessageBox.Show(rejectionMessage, "Revisar el ajuste", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim continuedExistingScientificFit As Boolean = False
            ' True means the request was fully handled and nothing more is opened. Otherwise the
            ' output flag records whether an existing fit is being continued, which later decides
            ' the call to ExplainChangedFit.
            If ResumeScientificAnalysis(continuedExistingScientificFit) Then
                Return
            End If

            Dim startsNewProject As Boolean = Me.ScientificFitNeedsNewProject

            Dim temp2 As New parámetrosDifusion
            Try
                ' The save button is disabled after a successful save. So the stored project id
                ' and point ids are passed only for an already saved project that is not being
                ' replaced by a new one.
                If Not startsNewProject AndAlso Not Me.GuardarToolStripButton.Enabled Then
                    temp2.identidades_proyecto_puntos(Me.idproyecto, Me.cantidadPuntos)
                End If
                ' Must run before obtener_direccion_acqus, which receives the ruta_acqus set here.
                carpeta_leer_acqus()
                temp2.obtener_direccion_acqus(Me.ruta_acqus)

                Dim odtPuntos_pasar As New DataTable
                Dim odtDatos_pasar As New DataTable

                ' Clone copies only the columns, so both tables start empty and receive just the
                ' rows chosen below.
                odtPuntos_pasar = Me.odtPuntos.Clone
                ' The schema comes from odt_datos_guardado, while the rows are copied from
                ' dgvDatos cells by position, so the grid's column order must match that table.
                odtDatos_pasar = Me.odt_datos_guardado.Clone

                '*******************************************************************************************************************************************************
                'Selecciono que puntos quiero pasar
                '*******************************************************************************************************************************************************
                If Me.odtPuntos.Rows.Count <> 0 Then
                    ' Grid row j is used directly as an index into odtPuntos, so the points grid
                    ' must list the signals in table order.
                    For j As Integer = 0 To Me.dgvPuntos.Rows.Count - 1
                        Dim check As New DataGridViewCheckBoxCell
                        Dim dgvcbc_check As DataGridViewCheckBoxCell = CType(Me.dgvPuntos.Rows(j).Cells("Mostrar"), DataGridViewCheckBoxCell)
                        ' check si esta en la tabla y se pued pintar
                        If dgvcbc_check.Value Then
                            Dim fila As DataRow
                            fila = odtPuntos_pasar.NewRow
                            For i As Integer = 0 To Me.odtPuntos.Columns.Count - 1
                                fila(i) = Me.odtPuntos.Rows(j).Item(i)
                            Next
                            odtPuntos_pasar.Rows.Add(fila)
                            For Each row As DataGridViewRow In Me.dgvDatos.Rows
                                If (row.Cells(7).Value = True) Then
                                    ' Takes the signal's position from its identifier text: the
                                    ' second space-separated token, cut at the first '@'. Example:
                                    ' "P 3@x" gives 3, so selected data rows whose column 0 is 2
                                    ' are copied, since the 1-based position is compared with the
                                    ' 0-based signal index.
                                    Dim posicion_punto_actual As Integer = CType(CStr(Me.odtPuntos.Rows(j).Item(0)).Split(" "c)(1).Split("@"c)(0), Integer)
                                    If (row.Cells(0).Value = posicion_punto_actual - 1) Then
                                        Dim fila_datos As DataRow
                                        fila_datos = odtDatos_pasar.NewRow
                                        For i As Integer = 0 To row.Cells.Count - 1
                                            fila_datos(i) = row.Cells(i).Value
                                        Next
                                        odtDatos_pasar.Rows.Add(fila_datos)
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If

                '*******************************************************************************************************************************************************

                Dim element As Integer = 0
                ' element is the index of the first selected data row, or 0 when none is selected;
                ' carpeta_leer_acqus computes the same index.
                If Me.odtDatos.Rows.Count <> 0 Then
                    For i As Integer = 0 To Me.odtDatos.Rows.Count - 1
                        If Me.odtDatos.Rows(i).Item(7) = True Then
                            element = i
                            Exit For
                        End If
                    Next
                End If
                temp2.copiar_carpetasexperimentos(Me.carpetaexperimetos, element)
                temp2.renombreObjetosIdioma(Me.idiomaSeleccionado)
                temp2.copiar_puntos(odtPuntos_pasar, odtDatos_pasar)
                ' A new project is passed id 0 and flag 0. Otherwise the saved id is passed, with
                ' flag -1 when the graph adjustment has been saved. The chart image is captured at
                ' this moment, so it shows the last drawing.
                temp2.nombres_proyecto(Me.tstb_NombreProyecto.Text, Me.directorio, Me.id_usuario, CType(Me.zgcGrafica.GetImage, Bitmap), If(startsNewProject, 0, Me.idProyecto_guardado), If(Not startsNewProject AndAlso Me.bl_AjusteGrafica_guardado, -1, 0), Me.nombre)
                temp2.guardadoAjustegrafica(Me.GuardarToolStripButton.Enabled)

                ' As an owned form it is minimized and closed together with this window.
                Me.AddOwnedForm(temp2)
                temp2.Show()
                RegisterScientificAnalysis(temp2)
                ' The change explanation is shown only when an existing fit is continued or a new
                ' project is started.
                If continuedExistingScientificFit OrElse startsNewProject Then
                    temp2.ExplainChangedFit(startsNewProject)
                End If

            Catch
                ' If any setup step fails, the half-built form is disposed and the same exception
                ' is rethrown, ending the busy scope on the way out.
                temp2.Dispose()
                Throw
            End Try
        End Using

    End Sub
    Private Sub carpeta_leer_acqus()
        ' With an empty table, ruta_acqus keeps its previous value.
        If Me.odtDatos.Rows.Count <> 0 Then
            Dim element As Integer = 0
            For i As Integer = 0 To Me.odtDatos.Rows.Count - 1
                If Me.odtDatos.Rows(i).Item(7) = True Then
                    element = i
                    Exit For
                End If
            Next
            Dim tempcar As New carpetasYAseleccionadas
            ' The folder text is looked up with the row index as a string key. Its second
            ' space-separated token names the experiment folder under directorio.
            Dim parameters() As String = Me.carpetaexperimetos(CStr(element)).Carpeta.Split(" "c)
            ' Example: a token of "12" gives directorio + "\12\acqus".
            Me.ruta_acqus = Me.directorio + "\" + parameters(1) + "\acqus"
        End If

    End Sub
    Private Sub GuardarToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GuardarToolStripButton.Click
        Try
            ' Commits pending edits so the checkbox values read below are current.
            Me.dgvPuntos.EndEdit()
            Me.dgvDatos.EndEdit()
            ' ValidateChildren returns False when a control's validation is cancelled. The
            ' exception then goes to the Catch, which reports it and keeps the button enabled.
            If Not Me.ValidateChildren Then
                Throw New InvalidOperationException("Revisa los valores antes de guardar el proyecto.")
            End If
            Me.RequireProjectSaveReady()

            Dim selectedLines As New List(Of DataGridViewRow)
            For Each row As DataGridViewRow In Me.dgvPuntos.Rows
                ' IsNewRow excludes the grid's blank entry row, which belongs to no signal.
                If Not row.IsNewRow AndAlso Convert.ToBoolean(row.Cells(0).Value) Then
                    selectedLines.Add(row)
                End If
            Next
            If selectedLines.Count = 0 Then
                Throw New InvalidOperationException("Selecciona al menos una recta para guardar.")
            End If

            Dim binario As Byte() = Nothing
            Dim procs As Byte() = Nothing
            Dim carpeta As String = ""
            ' The spectrum and its parameters are read only from the folder of the first selected
            ' data row, named by the second space-separated token of column 10.
            For i As Integer = 0 To Me.odtDatos.Rows.Count - 1
                If Convert.ToBoolean(Me.odtDatos.Rows(i).Item(7)) Then
                    carpeta = Convert.ToString(Me.odtDatos.Rows(i).Item(10)).Split(" "c)(1)
                    binario = ReadBinaryFile(System.IO.Path.Combine(Me.directorio, carpeta, "pdata", "1", "1r"))
                    procs = ReadBinaryFile(System.IO.Path.Combine(Me.directorio, carpeta, "pdata", "1", "procs"))
                    Exit For
                End If
            Next

            ' Checked before any database work, so a missing file aborts the save with nothing
            ' written.
            If binario Is Nothing OrElse procs Is Nothing Then
                Throw New System.IO.FileNotFoundException("No se encuentran el espectro y sus parámetros originales. El proyecto no se ha guardado parcialmente.")
            End If

            ' Both arrays are sized to the selected lines; index i pairs each inserted point id
            ' with the identifier text of the same row.
            Dim vint_Puntos(selectedLines.Count - 1) As Integer
            Dim vint_puntosIdentificacion(selectedLines.Count - 1) As String
            Dim projectId As Integer

            ' Every insert goes through one scope. Commit is reached only after all of them
            ' succeed; an exception leaves the Using block without it.
            Using scope As LegacyProjectStore.ProjectSaveScope = LegacyProjectStore.BeginSave(Me.id_usuario)
                projectId = scope.InsertProject(Me.tstb_NombreProyecto.Text, Me.directorio, Me.nombre, Date.Now, binario, procs)

                For i As Integer = 0 To selectedLines.Count - 1
                    Dim row As DataGridViewRow = selectedLines(i)
                    ' Nine values are taken from cells 3 through 11 in order; values(1), from cell
                    ' 4, is then converted to Double before storing.
                    Dim values(8) As Object
                    For col As Integer = 0 To 8
                        values(col) = row.Cells(col + 3).Value
                    Next
                    values(1) = Convert.ToDouble(row.Cells(4).Value)

                    vint_Puntos(i) = scope.InsertPoint(projectId, values)
                    vint_puntosIdentificacion(i) = Convert.ToString(row.Cells(3).Value)

                    ' Same identifier parsing as the diffusion step, but with invariant culture;
                    ' subtracting 1 gives the 0-based signal index compared with data column 0.
                    Dim pointPosition As Integer = Int32.Parse(vint_puntosIdentificacion(i).Split(" "c)(1).Split("@"c)(0), Globalization.CultureInfo.InvariantCulture) - 1
                    For Each filaDatos As DataGridViewRow In Me.dgvDatos.Rows
                        If filaDatos.IsNewRow Then
                            Continue For
                        End If
                        If Convert.ToInt32(filaDatos.Cells(0).Value) = pointPosition AndAlso
                                Convert.ToBoolean(filaDatos.Cells(7).Value) Then
                            ' Stores columns 1 to 6 and 8 to 10 of the data row under the new
                            ' point id, leaving out column 0 (signal index) and column 7
                            ' (selection).
                            scope.InsertData(projectId, vint_Puntos(i), New Object() {
                                filaDatos.Cells(1).Value, filaDatos.Cells(2).Value, filaDatos.Cells(3).Value, filaDatos.Cells(4).Value, filaDatos.Cells(5).Value,
                                filaDatos.Cells(6).Value, filaDatos.Cells(8).Value, filaDatos.Cells(9).Value, filaDatos.Cells(10).Value
                            })
                        End If
                    Next
                Next

                scope.Commit()
            End Using

            ' The form state changes only after Commit, so a failed save leaves the previous ids
            ' untouched. These are the values tsb_parametros_Click passes on for a saved project.
            Me.idproyecto = projectId
            Me.idProyecto_guardado = projectId
            Me.cantidadPuntos = vint_Puntos
            Me.cantidadPuntosIdentificacion = vint_puntosIdentificacion
            Me.bl_AjusteGrafica_guardado = True
            ' A disabled button marks the project as saved; tsb_parametros_Click checks this to
            ' decide whether to pass the stored ids.
            Me.GuardarToolStripButton.Enabled = False
        Catch ex As Exception
            ' Re-enabled so the user can retry. The error is handed to
            ' LegacyEnvironment.ReportError instead of propagating.
            Me.GuardarToolStripButton.Enabled = True
            LegacyEnvironment.ReportError(ex)
        End Try

    End Sub

End Class
