' Loads projects, points and measured data, plus sequence, standard, viscosity and nucleus
' parameters, from a SQLite database into two DataSets, and binds them to grids and text boxes.
' Choosing a project filters its points through a data relation, and entering a point row shows a
' copy of that point's Datos rows. A timer polls the mouse buttons to start dragging the pressed
' dgvPuntos row. Dropping it on zgcP_Sistema appends the row to odtZg_Psistema and plots its
' straight line. The mouse handlers set indice_DragAndDropPuntos and pulsaBotondgvPuntos, and the
' timer and DragOver read them.
Imports System.Drawing.Text
Imports System.Drawing.Bitmap
Imports System.Drawing.Color
Imports System.Drawing.Drawing2D
Imports ZedGraph


Public Class gestionDatos


    ''' <summary>
    ''' Latch that lets one sustained press start only one drag; the timer clears it once neither
    ''' button reports a fresh press.
    ''' </summary>
    Private he_entrado_dragdrop As Boolean = False
    ''' <summary>
    ''' Set by a mouse down on dgvPuntos and cleared after DoDragDrop returns, so a drag needs a
    ''' press inside the grid first.
    ''' </summary>
    Private pulsaBotondgvPuntos As Boolean = False
    ''' <summary>
    ''' Row index under the last mouse down in dgvPuntos; HitTest gives -1 off any row, and MouseUp
    ''' resets it to -1.
    ''' </summary>
    Private indice_DragAndDropPuntos As Integer

    ''' <summary>
    ''' Each adapter fills one table from its SELECT, and its command builder derives insert, update
    ''' and delete commands from that single-table query.
    ''' </summary>
    Private oda_Nucleos As SQLite.SQLiteDataAdapter
    Private odc_Nucleos As SQLite.SQLiteCommandBuilder

    Private oda_Proyectos As SQLite.SQLiteDataAdapter
    Private odc_Proyectos As SQLite.SQLiteCommandBuilder

    Private oda_Puntos As SQLite.SQLiteDataAdapter
    Private odc_Puntos As SQLite.SQLiteCommandBuilder

    Private oda_Datos As SQLite.SQLiteDataAdapter
    Private odc_Datos As SQLite.SQLiteCommandBuilder

    Private oda_Viscosidad As SQLite.SQLiteDataAdapter
    Private odc_Viscosidad As SQLite.SQLiteCommandBuilder

    Private oda_Misecuencia As SQLite.SQLiteDataAdapter
    Private odc_Misecuencia As SQLite.SQLiteCommandBuilder
    Private oda_Patrones As SQLite.SQLiteDataAdapter
    Private odc_Patrones As SQLite.SQLiteCommandBuilder

    ''' <summary>
    ''' Win32 call giving the state of a virtual key: the high bit means the key is down, and the
    ''' low bit means it was pressed since the previous query.
    ''' </summary>
    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vkey As Integer) As Short


    ''' <summary>
    ''' Holds the point rows dropped on the chart; Load gives it the Puntos schema so dropped grid
    ''' rows can be copied by column index.
    ''' </summary>
    Private odtZg_Psistema As New DataTable
    Private miConexion As String
    Private oConexion As New SQLite.SQLiteConnection
    Private sqlViscosidad As String = "Select * from Viscosidad"
    ''' <summary>
    ''' Only rows stored with id_usuario 0 are loaded here and in sqlProyectos.
    ''' </summary>
    Private sqlMisecuencia As String = "Select * from Misecuencia where id_usuario = 0"
    Private sqlPatrones As String = "Select * from Patrones"
    Private sqlNucleos As String = "Select * from Nucleos"
    Private sqlProyectos As String = "Select * from Proyectos where id_usuario = 0"
    Private sqlPuntos As String = "Select * from Puntos"
    Private sqlDatos As String = "Select * from Datos"
    Private pathaplicacion As String


    ''' <summary>
    ''' Parameter tables are kept apart from ods, which holds only the Proyectos, Puntos and Datos
    ''' hierarchy.
    ''' </summary>
    Private odsparametros As New DataSet
    Private ods As New DataSet
    ''' <summary>
    ''' Column indices follow the Misecuencia table's column order from SELECT *, so a schema change
    ''' shifts which columns are hidden or renamed.
    ''' </summary>
    Private Sub renombrardgvMisecuencia()
        dgvMisecuencia.Columns(0).Visible = False
        dgvMisecuencia.Columns(1).Visible = False
        dgvMisecuencia.Columns(2).HeaderText = "Nombre de la secuencia"
        dgvMisecuencia.Columns(3).HeaderText = "∆"
        dgvMisecuencia.Columns(4).HeaderText = "δ"

    End Sub
    ''' <summary>
    ''' Hides the first two columns of Patrones and labels the rest by position, from column 2 to
    ''' column 13.
    ''' </summary>
    Private Sub renombrardgvPatrones()
        dgvPatrones.Columns(0).Visible = False
        dgvPatrones.Columns(1).Visible = False
        dgvPatrones.Columns(2).HeaderText = "Coeficiente Difusión"
        dgvPatrones.Columns(3).HeaderText = "Pendiente"
        dgvPatrones.Columns(4).HeaderText = "∆"
        dgvPatrones.Columns(5).HeaderText = "δ"
        dgvPatrones.Columns(6).HeaderText = "r"
        dgvPatrones.Columns(7).HeaderText = "D1"
        dgvPatrones.Columns(8).HeaderText = "Núcleo"
        dgvPatrones.Columns(9).HeaderText = "Cte Giromagnética"
        dgvPatrones.Columns(10).HeaderText = "Secuencia"
        dgvPatrones.Columns(11).HeaderText = "Forma Gradiente"
        dgvPatrones.Columns(12).HeaderText = "Temperatura K"
        dgvPatrones.Columns(13).HeaderText = "δ BPP"
    End Sub
    Private Sub gestionDatos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Opens the database, fills all seven tables, then wires the binding sources, the
        ' project-to-points relation and the column layout; the bindings need the tables filled
        ' first.
        Me.pathaplicacion = LegacyEnvironment.DatabasePath

        ' Only ods gets the invariant culture; odsparametros keeps the current culture.
        Me.ods.Locale = Globalization.CultureInfo.InvariantCulture

        miConexion = LegacySqlite.ConnectionString(pathaplicacion, False, True)
        oConexion.ConnectionString = miConexion
        oda_Proyectos = New SQLite.SQLiteDataAdapter(sqlProyectos, oConexion)
        odc_Proyectos = New SQLite.SQLiteCommandBuilder(oda_Proyectos)


        oda_Puntos = New SQLite.SQLiteDataAdapter(sqlPuntos, oConexion)
        odc_Puntos = New SQLite.SQLiteCommandBuilder(oda_Puntos)

        oda_Datos = New SQLite.SQLiteDataAdapter(sqlDatos, oConexion)
        odc_Datos = New SQLite.SQLiteCommandBuilder(oda_Datos)


        'parametro se guarda en otro dataset, si no hay que dar de alta error al recuperar datos al cerrar
        oda_Viscosidad = New SQLite.SQLiteDataAdapter(sqlViscosidad, oConexion)
        odc_Viscosidad = New SQLite.SQLiteCommandBuilder(oda_Viscosidad)
        oda_Misecuencia = New SQLite.SQLiteDataAdapter(sqlMisecuencia, oConexion)
        odc_Misecuencia = New SQLite.SQLiteCommandBuilder(oda_Misecuencia)

        oda_Patrones = New SQLite.SQLiteDataAdapter(sqlPatrones, oConexion)
        odc_Patrones = New SQLite.SQLiteCommandBuilder(oda_Patrones)

        oda_Nucleos = New SQLite.SQLiteDataAdapter(sqlNucleos, oConexion)
        odc_Nucleos = New SQLite.SQLiteCommandBuilder(oda_Nucleos)

        ' Opening once around all the fills keeps a single open connection; Fill would otherwise
        ' open and close a closed connection on each call.
        oConexion.Open()

        oda_Proyectos.Fill(ods, "Proyectos")
        oda_Puntos.Fill(ods, "Puntos")
        oda_Datos.Fill(ods, "Datos")
        oda_Viscosidad.Fill(odsparametros, "Viscosidad")
        oda_Misecuencia.Fill(odsparametros, "Misecuencia")
        oda_Patrones.Fill(odsparametros, "Patrones")
        oda_Nucleos.Fill(odsparametros, "Nucleos")
        oConexion.Close()
        ''MODIFICAR PARAMETROS

        bsMisecuencia.DataSource = odsparametros
        bsMisecuencia.DataMember = "Misecuencia"
        dgvMisecuencia.DataSource = bsMisecuencia

        ' The final True turns on formatting, so values are converted to text and back through the
        ' binding.
        txtMisecuenciaNombre.DataBindings.Add("Text", bsMisecuencia, "Nombredelasecuencia", True)
        renombrardgvMisecuencia()

        bsPatrones.DataSource = odsparametros
        bsPatrones.DataMember = "Patrones"
        dgvPatrones.DataSource = bsPatrones

        txtNombrePatrones.DataBindings.Add("Text", bsPatrones, "Nombre", True)
        txtPendientePatrones.DataBindings.Add("Text", bsPatrones, "mpatron", True)
        txtCoeficienteDifusion.DataBindings.Add("Text", bsPatrones, "Dpatron", True)
        renombrardgvPatrones()


        '1. vuelco la estructura de la tabla puntos

        odtZg_Psistema = ods.Tables("Puntos").Clone


        ''relaciones
        Dim relacionOD As DataRelation

        ' The final False skips constraint creation, so Puntos rows whose id_proyecto matches no
        ' project are still allowed.
        relacionOD = New DataRelation("ProyectoPuntos", ods.Tables("Proyectos").Columns("id_proyecto"), ods.Tables("Puntos").Columns("id_proyecto"), False)
        ods.Relations.Add(relacionOD)

        Me.BindingSourceProyectos.DataSource = ods
        Me.BindingSourceProyectos.DataMember = "Proyectos"

        ' Binding to the parent source with the relation name makes dgvPuntos list only the points
        ' of the current project.
        Me.BindingSourcePuntos.DataSource = Me.BindingSourceProyectos
        Me.BindingSourcePuntos.DataMember = "ProyectoPuntos"

        Me.dgvProyectos.DataSource = BindingSourceProyectos
        Me.dgvPuntos.DataSource = BindingSourcePuntos


        Me.txtFecha.DataBindings.Add("Text", BindingSourceProyectos, "Fecha", True)
        Me.txtNombre.DataBindings.Add("Text", BindingSourceProyectos, "Nombredelexperimento", True)
        Me.txtRuta.DataBindings.Add("Text", BindingSourceProyectos, "Nombredelaruta", True)


        ' Indices depend on the column order of the Proyectos and Puntos tables, so reordering the
        ' tables changes which columns are hidden.
        Me.dgvProyectos.Columns(6).Visible = False
        Me.dgvProyectos.Columns(1).Visible = False
        Me.dgvProyectos.Columns(0).Visible = False
        Me.dgvProyectos.Columns(3).Width = 300
        Me.dgvProyectos.Columns(2).Width = 200


        Me.dgvPuntos.Columns(0).Visible = False
        Me.dgvPuntos.Columns(1).Visible = False

        Me.dgvPuntos.Columns(5).Visible = False
        Me.dgvPuntos.Columns(6).Visible = False
        Me.dgvPuntos.Columns(7).Visible = False
        Me.dgvPuntos.Columns(8).Visible = False
        Me.dgvPuntos.Columns(9).Visible = False

        Me.dgvDatos.Columns(0).Visible = False
        Me.dgvDatos.Columns(1).Visible = False

        Me.dgvDatos.Columns(6).Visible = False
        Me.dgvDatos.Columns(7).Visible = False


    End Sub
    '------------------------------------------ GESTION DATOS
    Private Sub dgvPuntos_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPuntos.RowEnter
        ' Builds a table with the Datos schema and copies into it the Datos rows whose column 1
        ' equals the entered point's id. The grid then edits that copy and not ods.
        Dim Grupotabladatos As DataTable
        Dim Datoordenada As DataTable
        Grupotabladatos = New DataTable
        Datoordenada = New DataTable
        Grupotabladatos = ods.Tables("Datos").Clone()
        Datoordenada = ods.Tables("Datos").Clone()
        Grupotabladatos.Clear()
        Datoordenada.Clear()

        ' RowIndex is -1 for header events; those leave dgvDatos unchanged.
        If (e.RowIndex <> -1) Then
            ' Cell 0 holds the point id and cell 1 is the Puntos column 1 value; Datos rows link
            ' to a point through their own column 1.
            Dim id_punto As Integer = dgvPuntos.Rows(e.RowIndex).Cells(0).Value
            Dim id_recta As Integer = dgvPuntos.Rows(e.RowIndex).Cells(1).Value
            ' When Datos has no rows at all, dgvDatos keeps whatever source it had before.
            If (ods.Tables("Datos").Rows.Count <> 0) Then
                For a As Integer = 0 To ods.Tables("Datos").Rows.Count - 1
                    ' Example: entering a point with id 7 copies every Datos row whose column 1 is
                    ' 7, field by field.
                    If id_punto = ods.Tables("Datos").Rows(a)(1) Then
                        Dim Fila As DataRow
                        Fila = Grupotabladatos.NewRow()
                        For c As Integer = 0 To Grupotabladatos.Columns.Count - 1
                            Fila(c) = ods.Tables("Datos").Rows(a)(c)
                        Next
                        Grupotabladatos.Rows.Add(Fila)

                    End If
                Next

                If (ods.Tables("Puntos").Rows.Count <> 0) Then
                    For k As Integer = 0 To ods.Tables("Puntos").Rows.Count - 1
                        If id_recta = ods.Tables("Puntos").Rows(k)(1) Then
                            id_punto = ods.Tables("Puntos").Rows(k)(0)

                            For h As Integer = 0 To ods.Tables("Datos").Rows.Count - 1
                                If id_punto = ods.Tables("Datos").Rows(h)(1) Then
                                    Dim Fila As DataRow
                                    Fila = Datoordenada.NewRow()
                                    For j As Integer = 0 To Datoordenada.Columns.Count - 1
                                        Fila(j) = ods.Tables("Datos").Rows(h)(j)

                                    Next
                                    Datoordenada.Rows.Add(Fila)

                                End If
                            Next
                        End If
                    Next
                End If

                dgvDatos.DataSource = Grupotabladatos

            End If

        End If
    End Sub


    ''' <summary>
    ''' Maps indices 0 to 5 to fixed colours; any other value leaves the default empty Color.
    ''' </summary>
    Function selecciona_color(ByVal colour As Integer) As System.Drawing.Color
        Dim colorElegido As System.Drawing.Color = Nothing

        Select Case colour
            Case 0
                colorElegido = Color.Black

            Case 1
                colorElegido = Color.Blue
            Case 2
                colorElegido = Color.Green

            Case 3
                colorElegido = Color.Orange
            Case 4
                colorElegido = Color.Yellow
            Case 5
                colorElegido = Color.Tomato
        End Select


        Return colorElegido

    End Function
    Private Sub dgvPuntos_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvPuntos.MouseDown
        ' Remembers which row the press landed on, so the timer can start the drag from it later.
        indice_DragAndDropPuntos = dgvPuntos.HitTest(e.X, e.Y).RowIndex
        pulsaBotondgvPuntos = True
    End Sub
    ''' <summary>
    ''' Starts a drag only when the press began on a dgvPuntos row and both button queries return
    ''' -32767 (&amp;H8001) on the same tick, meaning down and pressed since the last query.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim Lbutton_derch As Boolean = False
        Dim Lbutton_izqd As Boolean = False

        ' &H1 is the left mouse button; the flag named Lbutton_derch records it.
        If GetAsyncKeyState(&H1) = -32767 Then
            'left
            Lbutton_derch = True
        End If
        ' &H2 is the right mouse button; the flag named Lbutton_izqd records it.
        If GetAsyncKeyState(&H2) = -32767 Then
            'right
            Lbutton_izqd = True
        End If
        If Not GetAsyncKeyState(&H1) = -32767 AndAlso Not GetAsyncKeyState(&H2) = -32767 Then
            he_entrado_dragdrop = False
        End If

        If pulsaBotondgvPuntos = True AndAlso indice_DragAndDropPuntos >= 0 Then
            If Lbutton_izqd = True Then
                If Lbutton_derch = True Then
                    If he_entrado_dragdrop = False Then
                        he_entrado_dragdrop = True
                        ' Selecting and repainting the row shows which row is being dragged before
                        ' the drag begins.
                        dgvPuntos.Rows(indice_DragAndDropPuntos).Selected = True
                        dgvPuntos.Refresh()

                        Dim fila As DataGridViewRow = dgvPuntos.Rows(indice_DragAndDropPuntos)

                        ' DoDragDrop does not return until the drop or cancel finishes; the row
                        ' object itself is the payload read back in zgcP_Sistema_DragDrop.
                        Me.DoDragDrop(dgvPuntos.Rows(indice_DragAndDropPuntos), DragDropEffects.Copy)
                        pulsaBotondgvPuntos = False
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the dropped row into odtZg_Psistema and adds one more curve to the pane; earlier
    ''' curves stay, so each drop adds to the plot.
    ''' </summary>
    Private Sub zgcP_Sistema_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles zgcP_Sistema.DragDrop

        Dim fila As DataGridViewRow = e.Data.GetData(GetType(DataGridViewRow))
        Dim row As DataRow
        ''''VUELCA EN EL DATATABLE  odtZg_Psistema
        row = odtZg_Psistema.NewRow()


        ' Cells include hidden columns, so the copy follows Puntos column order; the grid must not
        ' have more cells than odtZg_Psistema has columns.
        Dim n1 As Integer = fila.Cells.Count - 1
        For c As Integer = 0 To n1
            row(c) = fila.Cells(c).Value
        Next

        ''''''''''VUELCA EN EL PANEL 
        odtZg_Psistema.Rows.Add(row)


        '''''''''VUELCA EN zgcP_Sistema
        If (odtZg_Psistema.Rows.Count <> 0) Then
            ' Only the row just dropped adds a curve to the pane's existing curves.
            Dim a As Integer = odtZg_Psistema.Rows.Count - 1

                Dim listap As New PointPairList

                Dim i, b As Double

                ' Columns 2 and 3 of the point are read as slope i and intercept b of the line y =
                ' i*x + b.
                i = odtZg_Psistema.Rows(a)(2)
                b = odtZg_Psistema.Rows(a)(3)

                ' The line is drawn from x = 0.01 to x = 0.96; for example i = -2 and b = 1 give
                ' (0.01, 0.98) and (0.96, -0.92).
                listap.Add(0.01, (0.01 * i) + b)

                listap.Add(0.96, (0.96 * i) + b)

                With zgcP_Sistema.GraphPane
                    ' VENTANA Principal
                    .Title.Text = ""

                    .XAxis.Title.Text = "G2"
                    .YAxis.Title.Text = "I/Io"
                    .XAxis.MajorGrid.IsVisible = True
                    .YAxis.MajorGrid.IsVisible = True

                    Dim generador As New Random()
                    ' Each channel is drawn from 0 to 254 because the upper bound of Next is
                    ' exclusive. A new Random is created for every drop.
                    Dim r As Integer = generador.Next(0, 255)
                    Dim g As Integer = generador.Next(0, 255)
                    Dim b1 As Integer = generador.Next(0, 255)
                    Dim mi_color_con_transparencia As System.Drawing.Color
                    mi_color_con_transparencia = New System.Drawing.Color()
                    mi_color_con_transparencia = System.Drawing.Color.FromArgb(r, g, b1)

                    ' SymbolType.None draws only the line between the two points.
                    Dim Recta As LineItem = .AddCurve("Gráfica de puntos ajustados", listap, mi_color_con_transparencia, SymbolType.None)

                    Recta.Label.IsVisible = False
                    Recta.Line.Width = 1
                    Recta.Symbol.Fill = New Fill(Color.White)
                End With
        End If

        ' Axis Change:  The ZedGraphControl sets the max and min values of the Y
        ' axis based on the entire data set.  You must call this method to update
        ' the current chart.
        zgcP_Sistema.IsShowHScrollBar = True

        ' Turning on auto scroll range lets the scroll bars cover the full extent of all curves.
        zgcP_Sistema.IsShowVScrollBar = True
        zgcP_Sistema.IsAutoScrollRange = True
        zgcP_Sistema.IsScrollY2 = True

        zgcP_Sistema.IsShowPointValues = True
        ' AxisChange recomputes the axis ranges from every curve on the pane, and Invalidate with
        ' Refresh repaints with them.
        zgcP_Sistema.AxisChange()
        zgcP_Sistema.Invalidate()

        ' Refresh the graph
        zgcP_Sistema.Refresh()

    End Sub
    ''' <summary>
    ''' Copy is offered only while a row index is recorded; otherwise the effect stays None and the
    ''' drop is refused.
    ''' </summary>
    Private Sub zgcP_Sistema_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles zgcP_Sistema.DragOver
        If (indice_DragAndDropPuntos >= 0) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub
    ''' <summary>
    ''' Clearing the index here also stops the timer from starting a drag after the button is
    ''' released.
    ''' </summary>
    Private Sub dgvPuntos_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvPuntos.MouseUp
        indice_DragAndDropPuntos = -1
    End Sub


    Private Sub BindingNavigatorDeleteItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BindingNavigatorDeleteItem.Click

    End Sub

End Class
