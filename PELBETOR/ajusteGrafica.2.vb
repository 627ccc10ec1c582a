' Sets up a least-squares fit window as a partial form that plots ln(I/Io) against G2. The caller
' first passes in the experiment folders, the lines to fit, and the directory, name and user
' through the three setter methods. Load then reads those values while it chooses the culture,
' adds a toolbar button, configures the ZedGraph pane and the SQLite adapter, and builds the point
' and data tables before computing slopes. ScanKeyboard polls the keyboard and sets the shared
' teclapulsada flag.
Imports System.Data.SQLite
Imports System.Globalization
Imports System.Threading
Imports OxyPlot
Imports ZedGraph

Partial Public Class ajusteGrafica
    Inherits StudioForm


    ''' <summary>
    ''' Sets teclapulsada only when no arrow key is reported and either F2 or Control is.
    ''' GetAsyncKeyState returns nonzero if the key is down or was pressed since the previous query.
    ''' This method never resets the flag to False.
    ''' </summary>
    Private Sub ScanKeyboard()

        If GetAsyncKeyState(Keys.Right) = 0 Then

            If GetAsyncKeyState(Keys.Left) = 0 Then

                If GetAsyncKeyState(Keys.Up) = 0 Then

                    If GetAsyncKeyState(Keys.Down) = 0 Then

                        If GetAsyncKeyState(Keys.F2) <> 0 Then

                            teclapulsada = True
                        Else
                            If GetAsyncKeyState(Keys.ControlKey) <> 0 Then
                                teclapulsada = True
                            End If

                        End If

                    End If

                End If

            End If

        End If

    End Sub

    Public Sub copiar_carpetasexperimentos(ByVal exp As carpetasExperimento, ByVal numexp As Integer, ByVal maxexp As Integer)
        carpetaexperimetos = exp
    End Sub
    Public Sub rectas_ajustas(ByVal ra As rectasaajustar)
        rectasAajustar = ra
    End Sub
    ''' <summary>
    ''' Load uses directorio and nombre for the window title and project box, so call this before
    ''' the form is shown.
    ''' </summary>
    Public Sub directoriodp(ByVal ddp As String, ByVal n As String, ByVal identidad_usuario As String)
        directorio = ddp
        nombre = n
        id_usuario = identidad_usuario
    End Sub
    Private Sub ajusteGrafica_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' When a pending snapshot is restored, Load returns here, so none of the setup below runs
        ' on that path.
        If RestorePendingAnalysisSnapshot() Then Return

        RequireInitialFitSources()

        ' Idioma 1, 2 and 3 pick Spanish, English and German. Any other value leaves the thread
        ' culture as it was, which also governs number formatting and parsing for the rest of
        ' Load.
        If My.Settings.Idioma = 1 Then
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-ES")
            System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("es-ES")
        ElseIf My.Settings.Idioma = 2 Then
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
            System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
        ElseIf My.Settings.Idioma = 3 Then
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("de-DE")
            System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("de-DE")
        End If

        ' Called after the culture is set, so any number handling inside uses the chosen culture.
        NormalizeInitialFitGradient()

        Dim btnZoom As ToolStripButton = New ToolStripButton("ln(I/I₀) · S/N ≥ 5")
        btnZoom.ToolTipText = "Revisar ventana firmada / Review signed window (±0.04 ppm)"
        AddHandler btnZoom.Click, AddressOf ShowSignedWindowFit
        Me.ToolStrip1.Items.Add(btnZoom)

        ' Both pan and zoom use the left button, so Alt-drag pans and Ctrl-drag zooms. A plain
        ' left drag does neither.
        zgcGrafica.PanButtons = MouseButtons.Left
        zgcGrafica.PanModifierKeys = Keys.Alt
        zgcGrafica.ZoomButtons = MouseButtons.Left
        zgcGrafica.ZoomModifierKeys = Keys.Control

        AddHandler zgcGrafica.MouseClick, AddressOf zgcGrafica_MouseDownEvent

        ' The adapter keeps a reference to oConexionAccess itself. The connection string assigned
        ' further down is what it uses when the connection opens.
        oda_ddDatos = New SQLiteDataAdapter(sql_ddDatos, oConexionAccess)
        odc_ddDatos = New SQLiteCommandBuilder(oda_ddDatos)

        Timer1.Enabled = True
        Timer1.Start()

        ' Naming the data table after the form number gives each open instance a distinct table
        ' name.
        odtDatos.TableName = CType(Me.numero_forms, String)

        ' With an Idioma value other than 1 to 3, the title keeps whatever text the form already
        ' had.
        If My.Settings.Idioma = 1 Then
            Me.Text = "(" & CStr(Me.numero_forms) & ")" & " PelbeTor: " & CType(nombre, String) & " en la ruta: " & CType(directorio, String)
        ElseIf My.Settings.Idioma = 2 Then
            Me.Text = "(" & CStr(Me.numero_forms) & ")" & " PelbeTor: " & CType(nombre, String) & " in path: " & CType(directorio, String)
        ElseIf My.Settings.Idioma = 3 Then
            Me.Text = "(" & CStr(Me.numero_forms) & ")" & " PelbeTor: " & CType(nombre, String) & " aus path: " & CType(directorio, String)
        End If

        tstb_NombreProyecto.Text = CType(nombre, String)

        myPane = zgcGrafica.GraphPane

        myPane.Title.Text = ""

        myPane.XAxis.Title.Text = "G2"
        myPane.YAxis.Title.Text = "ln(I/Io)"

        myPane.XAxis.MajorGrid.IsVisible = True
        myPane.YAxis.MajorGrid.IsVisible = True

        myPane.Chart.Fill = New ZedGraph.Fill(Color.White, Color.White, 45.0F)

        pathaplicacion = LegacyEnvironment.DatabasePath
        miConexionAccess = LegacySqlite.ConnectionString(pathaplicacion, False, True)
        oConexionAccess.ConnectionString = miConexionAccess

        ' Stores the grid size as a fraction of the form size. For example, a 300-pixel-wide grid
        ' on a 900-pixel form gives 0.333.
        Me.factorAchura = Me.dgvPuntos.Width / Me.Width
        Me.factorAltura = Me.dgvPuntos.Height / Me.Height
        Me.muestro = True

        ' Some of these declared columns are left without a name or type and are never added to a
        ' table.
        Dim f1, f2, f3, f4, f5, f6, f7 As New DataColumn
        Dim ColumnX, ColumnY, ColumnZ, ColumnW, ColumnT, ColumnU, ColumnV, ColumnL, ColumnB, ColumnC, ColumnD, ColumnA, ColumnS As New DataColumn

        odtPuntos.TableName = "Puntos señalados"

        ' Recta is the only text column in odtPuntos; every other column added to it is Double.
        f1.ColumnName = "Recta"
        f1.DataType = System.Type.GetType("System.String")
        odtPuntos.Columns.Add(f1)

        ' If adding a column throws, the error is shown and Load continues, leaving the table
        ' without that column.
        Try

            f2.ColumnName = "m"
            f2.DataType = System.Type.GetType("System.Double")
            odtPuntos.Columns.Add(f2)

        Catch ex As Exception

            MessageBox.Show(ex.Message)

        End Try

        f3.ColumnName = "n"
        f3.DataType = System.Type.GetType("System.Double")
        odtPuntos.Columns.Add(f3)

        f4.ColumnName = "|r|"
        f4.DataType = System.Type.GetType("System.Double")
        odtPuntos.Columns.Add(f4)

        ColumnW.ColumnName = "Sx"
        ColumnW.DataType = System.Type.GetType("System.Double")
        odtPuntos.Columns.Add(ColumnW)

        f5.ColumnName = "Sy"
        f5.DataType = System.Type.GetType("System.Double")
        odtPuntos.Columns.Add(f5)

        f6.ColumnName = "Sxx"
        f6.DataType = System.Type.GetType("System.Double")
        odtPuntos.Columns.Add(f6)

        f7.ColumnName = "Syy"
        f7.DataType = System.Type.GetType("System.Double")
        odtPuntos.Columns.Add(f7)

        ColumnZ.ColumnName = "Sxy"
        ColumnZ.DataType = System.Type.GetType("System.Double")
        odtPuntos.Columns.Add(ColumnZ)

        Try

            ' Int16 limits Identidad to −32768 through 32767.
            ColumnT.ColumnName = "Identidad"
            ColumnT.DataType = System.Type.GetType("System.Int16")
            odtDatos.Columns.Add(ColumnT)

        Catch ex As Exception

            MessageBox.Show(ex.Message)

        End Try

        ColumnU.ColumnName = "G2"
        ColumnU.DataType = System.Type.GetType("System.Double")
        odtDatos.Columns.Add(ColumnU)

        ColumnX.ColumnName = "I"
        ColumnX.DataType = System.Type.GetType("System.Double")
        odtDatos.Columns.Add(ColumnX)

        ColumnY.ColumnName = "I/Io"
        ColumnY.DataType = System.Type.GetType("System.Double")
        odtDatos.Columns.Add(ColumnY)

        ColumnL.ColumnName = "ln(I/Io)"
        ColumnL.DataType = System.Type.GetType("System.Double")
        odtDatos.Columns.Add(ColumnL)

        ' Color and Leyenda are stored as Int16 codes rather than as colour or text values.
        ColumnB.ColumnName = "Color"
        ColumnB.DataType = System.Type.GetType("System.Int16")
        odtDatos.Columns.Add(ColumnB)

        ColumnC.ColumnName = "Leyenda"
        ColumnC.DataType = System.Type.GetType("System.Int16")
        odtDatos.Columns.Add(ColumnC)

        ' Incluir holds a per-point Boolean alongside the numeric columns.
        ColumnD.ColumnName = "Incluir"
        ColumnD.DataType = System.Type.GetType("System.Boolean")
        odtDatos.Columns.Add(ColumnD)

        ColumnA.ColumnName = "X"
        ColumnA.DataType = System.Type.GetType("System.Double")
        odtDatos.Columns.Add(ColumnA)

        ColumnV.ColumnName = "Dicreccion"
        ColumnV.DataType = System.Type.GetType("System.String")
        odtDatos.Columns.Add(ColumnV)

        ColumnS.ColumnName = "Experimento"
        ColumnS.DataType = System.Type.GetType("System.String")
        odtDatos.Columns.Add(ColumnS)

        ' Runs last, once both odtPuntos and odtDatos have their full column sets.
        calcular_pendiente()

    End Sub

End Class
