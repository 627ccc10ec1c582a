' Declares the state of a form that inherits StudioForm, and its constructor and disposal. The
' fields hold a SQLite connection with adapters, command builders and DataTables for the
' Proyectos, Puntos, Datos and DraganddropDatos tables. They also hold query strings, a ZedGraph
' pane and curve, and labels, panels and a split container for a summary area with slope,
' intercept and correlation labels. The constructor builds the designer controls, and Dispose
' releases the designer component container before the base form.
Imports Microsoft.VisualBasic
Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports PelbeTor.SmallMolecules.IO
Imports PelbeTor.SmallMolecules.Model
Imports OxyPlot
Imports DOCUMENT = PdfSharp.Pdf.PdfDocument

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ajusteGrafica
    Inherits StudioForm

    'Required by the Windows Form Designer

    Dim x_trial As Integer
    Dim y_trial As Integer

    Dim rtImgaen As Bitmap
    Dim idProyecto_guardado As Integer

    Dim bl_AjusteGrafica_guardado As Boolean = False
    Dim idiomaSeleccionado As Integer
    Dim HoverZGraph As Boolean = False

    Dim contar As String 'Para contar la muestra seleccionada
    Dim he_entrado_dragdrop As Boolean = False
    Dim odt_copiar As New DataTable
    Dim numero_forms As Integer = 0
    Dim tecla As Keys = New Keys()
    Dim teclapulsada As Boolean = False

    Dim cmd As SQLiteCommand
    ''' <summary>
    ''' Visual Basic gives the upper bound, not the length, so each of these arrays has 51 slots,
    ''' indexed 0 to 50.
    ''' </summary>
    Dim cantidadPuntos(50) As Integer  'array para almacenar el numero de datos de cada punto
    Dim cantidadPuntosIdentificacion(50) As String  'array para almacenar el numero Identificacion de puntos
    Dim idproyecto As Integer
    Dim odt_proyecto As New DataTable
    Dim odt_puntos As New DataTable
    Dim odt_datos As New DataTable
    Dim odt_proyectoid As New DataTable
    Dim odt_puntosid As New DataTable
    Dim odt_ddDatos As New DataTable
    Dim oda_proyecto As SQLiteDataAdapter
    Dim oda_puntos As SQLiteDataAdapter
    Dim oda_datos As SQLiteDataAdapter
    Dim oda_ddDatos As SQLiteDataAdapter
    Dim oda_Cproyecto As SQLiteDataAdapter
    Dim odc_datos As SQLiteCommandBuilder
    Dim odc_proyecto As SQLiteCommandBuilder
    Dim odc_puntos As SQLiteCommandBuilder
    Dim odc_ddDatos As SQLiteCommandBuilder
    ''' <summary>
    ''' Both of these queries select only rows whose id column equals 0.
    ''' </summary>
    Dim sql_datos As String = "Select * from Datos where ((id_datos = 0))"
    Dim sql_proyecto As String = "Select * from Proyectos where ((id_proyecto = 0))"
    ''' <summary>
    ''' These two queries return every row of their table, ordered by id column.
    ''' </summary>
    Dim sql_puntos As String = "Select * from Puntos ORDER BY Id_puntos ASC"
    Dim sql_ddDatos As String = "Select * from DraganddropDatos ORDER BY id_DraganddropDatos"
    ''' <summary>
    ''' Descending order with LIMIT 1 returns the single highest Id_proyecto. On an empty Proyectos
    ''' table it returns no row at all.
    ''' </summary>
    Dim sql As String = "SELECT Proyectos.Id_proyecto FROM Proyectos ORDER BY Proyectos.Id_proyecto DESC LIMIT 1"
    ''' <summary>
    ''' Same pattern for Puntos, giving the highest Id_puntos, or no row when the table is empty.
    ''' </summary>
    Dim sqlpuntosultimo As String = "SELECT Puntos.Id_puntos FROM Puntos ORDER BY Puntos.Id_puntos DESC LIMIT 1"
    ''' <summary>
    ''' Both connection objects exist as soon as the form is constructed, but nothing in this part
    ''' sets a connection string on them or opens them.
    ''' </summary>
    Dim oConexionAccess As New SQLiteConnection
    Dim oConexionSQL As New SqlClient.SqlConnection
    Dim miConexionAccess As String
    Dim odt_datos_guardado As New DataTable
    Dim bindingSource_datos As New BindingSource

    Dim factorAchura As Double
    Dim factorAltura As Double
    Dim muestro As Boolean = False

    Dim rectasAajustar As rectasaajustar = New rectasaajustar()

    Dim odtPuntos As DataTable = New DataTable
    Dim odtDatos As DataTable = New DataTable
    Dim odtDatosMostrar As DataTable = New DataTable

    Private myPane As ZedGraph.GraphPane
    Private myCurve As ZedGraph.LineItem

    Private filadgvPuntos As Integer
    Private columnadgvPuntos As Integer

    Private inicializado As Boolean = False
    Dim id_usuario As Integer
    Private directorio As String
    Private nombre As String
    Private pathaplicacion As String

    Public carpetaexperimetos As New carpetasExperimento
    Private experimento_actual As Integer
    Private ruta_acqus As String
    Private Const FitMetricTileHeight As Integer = 72
    Private fitStudioConfigured As Boolean
    Private fitStudioSummaryPending As Boolean
    Private fitStudioSlope As Label
    Private fitStudioIntercept As Label
    Private fitStudioCorrelation As Label
    Private fitStudioIncluded As Label
    Private fitStudioContinue As Button
    Private fitStudioSplit As SplitContainer
    Private fitStudioMetrics As TableLayoutPanel
    Private fitStudioPlotContents As TableLayoutPanel
    Private fitStudioTables As TableLayoutPanel
    Private fitStudioSignalCaption As Label
    Private fitStudioFrame As TableLayoutPanel
    Private fitStudioHeader As Control
    Private fitStudioProjectStrip As ToolStrip
    Private fitStudioSplitFraction As Double = 0.6
    Private fitStudioTips As ToolTip
    Private fitStudioColumnWidth As Integer
    Private fitStudioSizing As Boolean
    Private pendingSavedAnalysis As Xml.Linq.XElement
    Private pendingSavedProjectId As Integer
    Private scientificNavigationWindow As parámetrosDifusion
    Private scientificNavigationFitSignature, scientificNavigationOwnerSignature As String
    Private scientificNavigationSavedProjectId As Integer
    Private scientificNavigationDetached As Boolean

    ''' <summary>
    ''' Win32 import from user32. In the returned Short, the high bit is set while the given virtual
    ''' key is held down at the moment of the call.
    ''' </summary>
    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vkey As Integer) As Short

    ''' <summary>
    ''' InitializeComponent creates and places the designer controls, so it must run before any code
    ''' touches those controls.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para el Diseñador
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base form's Dispose run even if releasing the component container
        ' throws.
        Try
            ' Managed components are released only when disposing is True, that is, when Dispose
            ' is called explicitly and not from finalization.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
