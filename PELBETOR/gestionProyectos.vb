Imports System.Globalization
Imports System.Text
Imports ZedGraph

''' <summary>
''' Informe de un proyecto guardado: el espectro archivado (1r/procs) y las rectas de atenuación
''' guardadas con sus puntos. Solo lee; nunca modifica el análisis guardado ni escribe en TEMP.
''' </summary>
Public Class gestionProyectos

    ' Datos de atenuación del proyecto en el orden de la tabla Datos: 0 Id_datos, 1 id_puntos,
    ' 2 G2, 3 I, 4 I/Io, 5 ln(I/Io), 6 Color, ...
    Private odtDatos As New DataTable()
    ' Fila de dgvRectas seleccionada (-1 ninguna), como en ajusteGrafica.
    Private filadgvPuntos As Integer = -1
    Private estadoEspectro As String = "NotArchived", falloEspectro As String = "", estadoRectas As String = "NoneSelected"
    Private senalesInvalidas As Integer() = {}, avisosRectas As String() = {}
    Private idProyecto As Integer
    ' Colores de la ventana de ajuste (selecciona_color), por el índice guardado en Datos.Color.
    Private Shared ReadOnly Colores As Color() = {Color.Black, Color.DarkBlue, Color.LightBlue, Color.Magenta, Color.Yellow, Color.Green,
        Color.Orange, Color.Purple, Color.Brown, Color.DarkGreen, Color.Gray, Color.RosyBrown, Color.Salmon, Color.CadetBlue, Color.SkyBlue,
        Color.Aquamarine, Color.Tan, Color.Turquoise, Color.YellowGreen, Color.Chocolate, Color.Bisque}

    Public Sub New()
        InitializeComponent()
        zgcEspectro.RegisterOverlayControl(ArchivedSpectrumNotice)
        zgcRectas.RegisterOverlayControl(SavedReportPlotNotice)
        zgcEspectro.GraphPane.Title.Text = ""
        zgcRectas.GraphPane.Title.Text = ""
        zgcEspectro.GraphPane.XAxis.Title.Text = "ppm"
        zgcEspectro.GraphPane.YAxis.Title.Text = "Intensidad"
        zgcRectas.GraphPane.XAxis.Title.Text = "G2"
        zgcRectas.GraphPane.YAxis.Title.Text = "ln(I/Io)"
    End Sub

    Public ReadOnly Property ArchivedSpectrumStatus As String
        Get
            Return estadoEspectro
        End Get
    End Property

    Public ReadOnly Property ArchivedSpectrumFailure As String
        Get
            Return falloEspectro
        End Get
    End Property

    Public ReadOnly Property SavedReportPlotStatus As String
        Get
            Return estadoRectas
        End Get
    End Property

    Public ReadOnly Property SavedReportInvalidSignalIds As Integer()
        Get
            Return senalesInvalidas
        End Get
    End Property

    Public ReadOnly Property SavedReportPlotWarnings As String()
        Get
            Return avisosRectas
        End Get
    End Property

    ''' <summary>
    ''' Carga el proyecto identificacion (Id_proyecto) con los lectores de LegacyProjectStore, que
    ''' solo devuelven proyectos de la sesión actual.
    ''' </summary>
    Public Sub datosBusquedaBBDD(identidadUsuario As Integer, nombre As String, odt As DataTable, identificacion As Integer)
        idProyecto = identificacion
        Try
            Dim proyecto = solicitudesparalagestionDatos.CargarProyecto_where_id_proyecto(identificacion)
            If proyecto.Rows.Count = 0 Then Throw New InvalidOperationException("El proyecto ya no está disponible para esta cuenta.")
            LoadArchivedSpectrum(proyecto.Rows(0)("1r"), proyecto.Rows(0)("Procs"))

            Dim puntos = solicitudesparalagestionDatos.CargarPuntos_where_id_proyecto(identificacion)
            ' Las columnas 3 en adelante son las de Puntos: 3 Id_puntos, 5 Nombrerecta, 6 m, 7 n.
            For Each columna As DataColumn In puntos.Columns
                dgvRectas.Columns(dgvRectas.Columns.Add(columna.ColumnName, columna.ColumnName)).ReadOnly = True
            Next
            odtDatos = New DataTable()
            For Each punto As DataRow In puntos.Rows
                odtDatos.Merge(solicitudesparalagestionDatos.CargarDatos_where_id_puntos(Convert.ToInt32(punto(0), CultureInfo.InvariantCulture)))
            Next
            For Each punto As DataRow In puntos.Rows
                Dim fila = dgvRectas.Rows(dgvRectas.Rows.Add(New Object() {True, "Lineal", Nothing}.Concat(punto.ItemArray).ToArray()))
                fila.Cells(2).Style.BackColor = ColorSenal(Convert.ToInt32(punto(0), CultureInfo.InvariantCulture))
            Next
            muestra_grafica_rectas()
        Catch ex As Exception
            LegacyEnvironment.ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Valida los archivos 1r y procs guardados como el lector Bruker (Int32 little-endian) y dibuja
    ''' el espectro. Si no se puede, el gráfico queda vacío con el motivo en ArchivedSpectrumNotice.
    ''' </summary>
    Public Sub LoadArchivedSpectrum(spectrum As Object, processing As Object)
        Dim puntos As PointPairList = Nothing
        falloEspectro = ""
        If (spectrum Is Nothing OrElse Convert.IsDBNull(spectrum)) AndAlso (processing Is Nothing OrElse Convert.IsDBNull(processing)) Then
            estadoEspectro = "NotArchived"
        Else
            falloEspectro = LeerEspectro(TryCast(spectrum, Byte()), TryCast(processing, Byte()), puntos)
            estadoEspectro = If(falloEspectro = "", "Loaded", "Unavailable")
        End If
        With zgcEspectro.GraphPane
            .CurveList.Clear()
            ' Invertido como en Form1: los ppm altos a la izquierda.
            .XAxis.Scale.IsReverse = True
            If estadoEspectro = "Loaded" Then
                .AddCurve("MNR", puntos, LegacyTheme.Accent, SymbolType.None).Label.IsVisible = False
            End If
        End With
        MostrarAviso(ArchivedSpectrumNotice, If(estadoEspectro = "Loaded", "",
            If(estadoEspectro = "NotArchived", "Este proyecto no guarda su espectro.", "Espectro no disponible: " & falloEspectro) &
            " El análisis guardado sigue disponible."))
        zgcEspectro.AxisChange()
        zgcEspectro.Invalidate()
    End Sub

    ''' <summary>
    ''' Devuelve "" y los puntos de la vista previa (todas las muestras menos la última, como el
    ''' informe histórico), o el motivo por el que el archivo no se puede leer.
    ''' </summary>
    Private Function LeerEspectro(datos As Byte(), procs As Byte(), ByRef puntos As PointPairList) As String
        If datos Is Nothing Then Return "el proyecto no guarda el archivo 1r."
        If procs Is Nothing Then Return "el proyecto no guarda el archivo procs."
        If datos.Length = 0 OrElse datos.Length Mod 4 <> 0 Then Return "el espectro debe contener muestras Int32 completas; el archivo está vacío o truncado."
        If datos.Length < 8 Then Return "el espectro necesita al menos dos muestras."
        Dim valores As New Dictionary(Of String, String)
        For Each linea In Encoding.ASCII.GetString(procs).Split(ControlChars.Lf)
            Dim igual = linea.IndexOf("="c)
            If linea.StartsWith("##$", StringComparison.Ordinal) AndAlso igual > 3 Then valores(linea.Substring(3, igual - 3)) = linea.Substring(igual + 1).Trim()
        Next
        For Each marca In {"BYTORDP", "DTYPP"}
            Dim valor As Integer
            If valores.ContainsKey(marca) AndAlso (Not Integer.TryParse(valores(marca), NumberStyles.Integer, CultureInfo.InvariantCulture, valor) OrElse valor <> 0) Then
                Return "el formato " & marca & " del espectro no está soportado. Esta versión lee Int32 little-endian (BYTORDP=0, DTYPP=0)."
            End If
        Next
        Dim n As New Dictionary(Of String, Double)
        For Each clave In {"SW_p", "SF", "OFFSET", "SI", "NC_proc"}
            Dim valor As Double
            If Not valores.ContainsKey(clave) Then Return "falta " & clave & " en el archivo procs."
            If Not Double.TryParse(valores(clave), NumberStyles.Float, CultureInfo.InvariantCulture, valor) OrElse Not LegacyAnalysisSafety.IsFinite(valor) Then
                Return "el valor de " & clave & " del archivo procs no es un número finito."
            End If
            n(clave) = valor
        Next
        If n("SW_p") <= 0 OrElse n("SF") <= 0 OrElse n("SI") <= 0 OrElse n("SI") <> Math.Floor(n("SI")) Then
            Return "SW_p y SF deben ser positivos y SI una dimensión entera positiva."
        End If
        If n("NC_proc") <> Math.Floor(n("NC_proc")) Then Return "NC_proc debe ser un exponente entero."

        ' Como leer_1r: X = OFFSET - k·SW_p/(SI·SF) e Y = |muestra|·2^NC_proc.
        Dim cal = n("SW_p") / (n("SI") * n("SF"))
        puntos = New PointPairList()
        For k = 0 To datos.Length \ 4 - 1
            Dim muestra = BitConverter.ToInt32(datos, k * 4)
            If muestra = Integer.MinValue Then
                puntos = Nothing
                Return "la intensidad de la muestra " & k & " (Int32.MinValue) no tiene valor absoluto representable."
            End If
            puntos.Add(n("OFFSET") - k * cal, Math.Round(Math.Abs(muestra) * 2 ^ n("NC_proc")))
        Next
        puntos.RemoveAt(puntos.Count - 1)
        Return ""
    End Function

    ''' <summary>
    ''' Dibuja las rectas marcadas en Mostrar con sus puntos, según su Tipo. Una señal con algún
    ''' número guardado no válido (o un ajuste no finito) se omite entera y se avisa en el gráfico.
    ''' </summary>
    Private Sub muestra_grafica_rectas()
        Dim pane = zgcRectas.GraphPane
        Dim invalidas As New List(Of Integer), avisos As New List(Of String)
        Dim seleccionadas = 0, usaLineal = False, usaExponencial = False
        pane.CurveList.Clear()
        For Each fila As DataGridViewRow In dgvRectas.Rows
            If fila.IsNewRow OrElse Not Convert.ToBoolean(fila.Cells("Mostrar").Value) Then Continue For
            seleccionadas += 1
            Dim id = Convert.ToInt32(fila.Cells(3).Value, CultureInfo.InvariantCulture)
            Dim tipo = Convert.ToString(fila.Cells("Tipo").Value)
            Dim lineal = tipo = "Lineal" OrElse tipo = "Ambos", exponencial = tipo = "Exponencial" OrElse tipo = "Ambos"
            Dim curvas As New List(Of CurveItem)
            Dim motivo = CurvasSenal(id, lineal, exponencial, fila.Cells(6).Value, fila.Cells(7).Value, curvas)
            If motivo = "" Then
                pane.CurveList.AddRange(curvas)
                usaLineal = usaLineal OrElse lineal
                usaExponencial = usaExponencial OrElse exponencial
            Else
                invalidas.Add(id)
                avisos.Add("Señal " & id & " (" & Convert.ToString(fila.Cells(5).Value) & "): " & motivo)
            End If
        Next
        senalesInvalidas = invalidas.ToArray()
        avisosRectas = avisos.ToArray()
        estadoRectas = If(seleccionadas = 0, "NoneSelected", If(invalidas.Count = 0, "Loaded", If(invalidas.Count = seleccionadas, "Unavailable", "Partial")))
        MostrarAviso(SavedReportPlotNotice, If(invalidas.Count = 0, "",
            If(estadoRectas = "Partial", "Gráfica parcial: se omiten las señales con números guardados no válidos.",
               "Gráfica no disponible: ninguna señal seleccionada tiene números guardados válidos.") &
            vbCrLf & String.Join(vbCrLf, avisosRectas)))
        pane.YAxis.Title.Text = If(usaExponencial, If(usaLineal, "ln(I/Io) y I/Io", "I/Io"), "ln(I/Io)")
        zgcRectas.AxisChange()
        zgcRectas.Invalidate()
    End Sub

    ''' <summary>
    ''' Prepara las curvas de una señal como ajusteGrafica.muestra_grafica: cada punto guardado en
    ''' su propia curva "Punto" (ln(I/Io) y/o I/Io) y la recta "Gráfica de puntos ajustados"
    ''' (m·G2 + n y/o su exponencial). Devuelve "" o el motivo por el que la señal no se dibuja.
    ''' </summary>
    Private Function CurvasSenal(id As Integer, lineal As Boolean, exponencial As Boolean, pendiente As Object, ordenada As Object,
                                 curvas As List(Of CurveItem)) As String
        Dim m, n As Double, motivo As String = ""
        If Not SavedReportNumbers.TryReadValue(pendiente, m, motivo, "pendiente") OrElse
           Not SavedReportNumbers.TryReadValue(ordenada, n, motivo, "ordenada") Then Return motivo
        Dim color = ColorSenal(id), ajusteLineal As New PointPairList, ajusteExponencial As New PointPairList
        For Each dato As DataRow In odtDatos.Rows
            If Convert.ToInt32(dato(1), CultureInfo.InvariantCulture) <> id Then Continue For
            Dim g2, lnI, iIo As Double
            If Not SavedReportNumbers.TryReadValue(dato(2), g2, motivo, "G2") OrElse
               (lineal AndAlso Not SavedReportNumbers.TryReadValue(dato(5), lnI, motivo, "ln(I/Io)")) OrElse
               (exponencial AndAlso Not SavedReportNumbers.TryReadValue(dato(4), iIo, motivo, "I/Io")) Then Return motivo
            Dim y = g2 * m + n
            If Not LegacyAnalysisSafety.IsFinite(y) Then Return "el ajuste lineal no es finito en G2 = " & g2.ToString(CultureInfo.InvariantCulture) & "."
            If lineal Then
                ajusteLineal.Add(g2, y)
                curvas.Add(New LineItem("Punto", New PointPairList({g2}, {lnI}), color, SymbolType.Circle))
            End If
            If exponencial Then
                If Not LegacyAnalysisSafety.IsFinite(Math.Exp(y)) Then Return "el ajuste exponencial no es finito en G2 = " & g2.ToString(CultureInfo.InvariantCulture) & "."
                ajusteExponencial.Add(g2, Math.Exp(y))
                curvas.Add(New LineItem("Punto", New PointPairList({g2}, {iIo}), color, SymbolType.Circle))
            End If
        Next
        If lineal Then curvas.Add(New LineItem("Gráfica de puntos ajustados", ajusteLineal, color, SymbolType.Diamond))
        If exponencial Then curvas.Add(New LineItem("Gráfica de puntos ajustados", ajusteExponencial, color, SymbolType.Diamond))
        For Each curva In curvas
            curva.Label.IsVisible = False
        Next
        Return ""
    End Function

    Private Function ColorSenal(id As Integer) As Color
        For Each dato As DataRow In odtDatos.Rows
            Dim indice As Integer
            If Convert.ToInt32(dato(1), CultureInfo.InvariantCulture) = id AndAlso
               Integer.TryParse(Convert.ToString(dato(6), CultureInfo.InvariantCulture), indice) AndAlso indice >= 0 AndAlso indice < Colores.Length Then Return Colores(indice)
        Next
        Return Color.Black
    End Function

    ''' <summary>El aviso vive dentro del gráfico como overlay registrado; vacío lo oculta.</summary>
    Private Sub MostrarAviso(aviso As System.Windows.Forms.Label, texto As String)
        aviso.Text = texto
        aviso.Visible = texto <> ""
        aviso.BringToFront()
    End Sub

    Private Sub dgvRectas_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvRectas.RowEnter
        filadgvPuntos = e.RowIndex
    End Sub

    Private Sub dgvRectas_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvRectas.CurrentCellDirtyStateChanged
        If dgvRectas.IsCurrentCellDirty Then dgvRectas.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ' Cambiar Mostrar o Tipo vuelve a dibujar las rectas.
    Private Sub dgvRectas_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvRectas.CellValueChanged
        If e.RowIndex >= 0 AndAlso e.ColumnIndex <= 1 Then muestra_grafica_rectas()
    End Sub

    ''' <summary>
    ''' Reabre las ventanas de ajuste y difusión desde la copia completa del análisis guardada con el
    ''' proyecto, con la ventana de nivel superior (el gestor que la aloja) como propietaria.
    ''' </summary>
    Private Sub btnAbrirAnalisis_Click(sender As Object, e As EventArgs) Handles btnAbrirAnalisis.Click
        Try
            AnalysisSnapshotStore.Open(idProyecto, TryCast(TopLevelControl, Form))
        Catch ex As Exception
            LegacyEnvironment.ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Textos en español (1), inglés (2) o alemán (3). Text no se cambia: _gestionDatos encuentra la
    ''' ventana abierta por el nombre del proyecto.
    ''' </summary>
    Sub renombreObjetosIdioma(ByVal Idioma As Integer)
        Dim textos As String()
        Select Case Idioma
            Case 2 : textos = {"Spectrum", "Attenuation lines", "Show", "Type", "Colour", "Intensity", "Open analysis"}
            Case 3 : textos = {"Spektrum", "Abschwächungsgeraden", "Anzeigen", "Typ", "Farbe", "Stärke", "Analyse öffnen"}
            Case Else : textos = {"Espectro", "Rectas de atenuación", "Mostrar", "Tipo", "Color", "Intensidad", "Abrir análisis"}
        End Select
        lblEspectro.Text = textos(0)
        lblRectas.Text = textos(1)
        Mostrar.HeaderText = textos(2)
        Tipo.HeaderText = textos(3)
        ColorRecta.HeaderText = textos(4)
        zgcEspectro.GraphPane.YAxis.Title.Text = textos(5)
        btnAbrirAnalisis.Text = textos(6)
    End Sub
End Class
