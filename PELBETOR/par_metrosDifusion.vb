' Declares the controls and form-level state of a Windows Forms class deriving from StudioForm,
' and holds no executable logic of its own. The controls come in paired Chen and Wirtz variants
' for sphere, cylinder and ellipsoid, with text boxes, check boxes and plot controls for each.
' Alongside them sit the shared state: numeric fit results, SQLite data adapters, project and user
' identifiers, and flags tracking layout and navigation. The class is declared Partial, so its
' members can be spread across several declarations and still form one class.
Imports MySql.Data.MySqlClient
Imports System.Data.SQLite
Imports System.Math
Imports Microsoft.Office.Interop
Imports ZedGraph
Imports System.Drawing.Imaging
Imports System.Xml.Linq

'Paquetes para exportar
Imports System.Data.OleDb
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class parámetrosDifusion
    Inherits StudioForm

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods attach to these controls through Handles clauses. Assigning a new
    ''' control to one of these fields moves those handlers to the new instance. Friend makes the
    ''' fields reachable from anywhere in the same assembly.
    ''' </summary>
    Friend WithEvents chkWirtzElipsoide As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox35 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox36 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox37 As System.Windows.Forms.PictureBox
    Friend WithEvents txtChenCilindro As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox38 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox39 As System.Windows.Forms.PictureBox
    Friend WithEvents txtWirtzCilindro As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox40 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox33 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox41 As System.Windows.Forms.PictureBox
    Friend WithEvents txtChenElipsoide As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox42 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox43 As System.Windows.Forms.PictureBox
    Friend WithEvents txtWirtzElipsoide As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox44 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handlers may touch these controls
    ''' directly, and the timer does nothing until it is enabled.
    ''' </summary>
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents txtQ As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents txtFactorChenEsfera As System.Windows.Forms.TextBox
    Friend WithEvents txtFactorWirtzEsfera As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox46 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox45 As System.Windows.Forms.PictureBox
    Friend WithEvents txtFactorChenCilindro As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox48 As System.Windows.Forms.PictureBox
    Friend WithEvents txtFactorWirtzCilindro As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox47 As System.Windows.Forms.PictureBox
    Friend WithEvents txtFactorWirtzElipsoide As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox50 As System.Windows.Forms.PictureBox
    Friend WithEvents txtFactorChenElipsoide As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox49 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox21 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox20 As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox11 As System.Windows.Forms.PictureBox
    Friend WithEvents txtrd As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox10 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox9 As System.Windows.Forms.PictureBox
    Friend WithEvents cbxD_formatamaño As System.Windows.Forms.ComboBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents txtfriccion As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtViscosidad As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtTemperatura As System.Windows.Forms.TextBox
    Friend WithEvents cbxFluido As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents TabControl3 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage10 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage11 As System.Windows.Forms.TabPage
    Friend WithEvents TabControl4 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage13 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage14 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Only three fields use the ModernPlotControl type here, while twelve GraphPane fields are
    ''' declared below.
    ''' </summary>
    Friend WithEvents zgcCilindroWirtz As ModernPlotControl
    Friend WithEvents zgcEsferaChen As ModernPlotControl
    Friend WithEvents zgcElipsoideWirtz As ModernPlotControl
    Friend WithEvents APDFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ALatexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtDminBPP As System.Windows.Forms.TextBox
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents txtCodDpatron As System.Windows.Forms.TextBox
    Friend WithEvents cbxDNombre As System.Windows.Forms.ComboBox
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel5 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel6 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel7 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel8 As TableLayoutPanel
    Friend WithEvents AgilentSequenceToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Button2 As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents rb_smsq As RadioButton

    ''' <summary>
    ''' A plain Dim at class level is Private and starts as False, so this flag reads as no save
    ''' running until something sets it.
    ''' </summary>
    Dim scientificSaveInProgress As Boolean

    ''' <summary>
    ''' Both coordinates start at 0 until assigned.
    ''' </summary>
    Dim x_trial As Integer 'variable para guardar el punto inicial de la imagen capturar
    Dim y_trial As Integer
    Dim idiomaSeleccionado As Integer 'Variable para guardar el idioma
    Dim rtImgaen As Bitmap

    Dim idProyecto_guardado As Integer
    Dim id_patron_elegido As Integer
    Dim id_visco As Integer
    Dim tipoEcuacionViscosidad As Integer
    Dim tipoBaseViscosidad As String 'Sirve para identificar el tipo de base de la tabla de Viscosidad usada

    'Parámetros de la gráfica
    ''' <summary>
    ''' Each GraphPane field is Nothing until assigned. A pane read before assignment throws
    ''' NullReferenceException.
    ''' </summary>
    Dim Pane1 As GraphPane
    Dim Pane2 As GraphPane
    Dim Pane3 As GraphPane
    Dim Pane4 As GraphPane
    Dim Pane5 As GraphPane
    Dim Pane6 As GraphPane
    Dim Pane7 As GraphPane
    Dim Pane8 As GraphPane
    Dim Pane9 As GraphPane
    Dim Pane10 As GraphPane
    Dim Pane11 As GraphPane
    Dim Pane12 As GraphPane
    ''' <summary>
    ''' These Double fields start at 0.0. Double division by zero gives Infinity or NaN rather than
    ''' an exception, so an unset coefficient can pass silently into later arithmetic.
    ''' </summary>
    Dim coeficienteA As Double
    Dim coeficienteB As Double
    Dim coeficienteC As Double
    Dim coeficienteD As Double
    Dim factorC As Double
    Dim factorS As Double
    Dim Pwirtz As Double
    Dim Pchen As Double
    Dim Qwirtz As Double
    Dim Qchen As Double
    ''' <summary>
    ''' These stay Nothing until a result object is assigned, so any reader has to check for Nothing
    ''' first.
    ''' </summary>
    Private _chenCylinderDiagnostics As ChenIterationResult
    Private _chenEllipsoidDiagnostics As ChenIterationResult
    ''' <summary>
    ''' Both limits start at 0, so until they are assigned the allowed range collapses to the single
    ''' value 0.
    ''' </summary>
    Dim Tmax As Double 'maxima temperatura de viscosidad
    Dim Tmin As Double 'minima temperatura de viscosidad
    Dim filaDseleccionada As Integer 'Fila del DgvD que esta seleccionado
    'Tablas y enlace con base de datos
    Dim oda_Viscosidad As SQLiteDataAdapter
    Dim oda_Patrones As SQLiteDataAdapter
    ''' <summary>
    ''' A command builder creates those write commands from the select command of the adapter it is
    ''' bound to. It needs the selected rows to carry a primary key or unique column, or updates and
    ''' deletes cannot be generated.
    ''' </summary>
    Dim odc_Patrones As SQLiteCommandBuilder
    Dim oda_Misecuencia As SQLiteDataAdapter
    Dim oda_Nucleos As SQLiteDataAdapter

    ''' <summary>
    ''' This string is Nothing until assigned, so opening a connection with it before then has no
    ''' connection string to use.
    ''' </summary>
    Dim miConexion As String

    Dim pathaplicacion As String

    Dim id_usuario As Integer 'Variable para configurar los datos por usuario
    Dim idproyecto As Integer 'ID del proyecto
    ''' <summary>
    ''' An array declared without bounds is Nothing until ReDim or an assignment gives it storage,
    ''' so reading Length before that throws.
    ''' </summary>
    Dim idpuntos() As Integer
    Dim bl_guardadoAjustegrafica As Boolean
    Dim direccion As String
    Dim nombre_proyecto As String

    ''' <summary>
    ''' These two fields start as Nothing and 0 and are intended to hold an analysis and its project
    ''' id together.
    ''' </summary>
    Private pendingSavedAnalysis As XElement
    Private pendingSavedProjectId As Integer
    ''' <summary>
    ''' These three-dimensional arrays have no bounds yet. ReDim Preserve can only resize the last
    ''' dimension, so growing either of the first two dimensions loses the stored flags.
    ''' </summary>
    Dim bl_RectasWirtzChenEsfera(,,) As Boolean 'Identifica cuando debe indicar la linea de tendencia
    Dim bl_RectasWirtzChenCilindro(,,) As Boolean
    Dim bl_RectasWirtzChenElipsoide(,,) As Boolean
    Dim fila_seleccionada_muestra As Integer
    ''' <summary>
    ''' The single strings and their split arrays are separate fields, so the arrays only match the
    ''' strings if they are rebuilt each time the strings change.
    ''' </summary>
    Dim Valor_P As String
    Dim Valor_D As String
    Dim Valor_P_separado() As String
    Dim Valor_D_separado() As String
    Dim direccion_acqus As String 'Dirección del archivo ascii-guide.acqus que se abre para leer el D y P leidos por los instrumentos
    ''' <summary>
    ''' These timing values start at 0. The Bruker pair is kept apart from the working pair, so each
    ''' can hold a different value.
    ''' </summary>
    Dim DeltaMayuscula As Double
    Dim DeltaMinuscula As Double
    Dim DeltaMayusculaBruker As Double 'Almacena el valor de tiempo Delta11 en la importación previa usada para leer los datos de los experimentos
    Dim DeltaMinusculaBruker As Double
    Dim D1muestra As Double
    ''' <summary>
    ''' These two values are held as text, while the gradient-shape pair below is Double, so
    ''' comparing or combining them needs an explicit conversion.
    ''' </summary>
    Dim DeltaM_misecuencia As String
    Dim DeltaMin_misecuencia As String
    Dim DeltaM_formagradiente As Double
    Dim DeltaMin_formagradiente As Double
    Dim delta_entre_gradientes As Double

    ''' <summary>
    ''' Each text value has a Double counterpart below. The two are independent fields, and nothing
    ''' in their declarations keeps them in step.
    ''' </summary>
    Dim T_DSTE As String
    Dim T_DSTEBPP As String
    Dim T_STEBPP As String
    Dim T_DSTE_numero As Double
    Dim T_DSTEBPP_numero As Double
    Dim T_STEBPP_numero As Double
    Dim nombre_real As String 'Contine el nombre traducido de los etiquetados del espectro RMN (ie. traducido de 41 a Pirogalol)
    Dim PrimerItem_carpetaexperimentos As Integer 'Identifica el numero del item del carpetaExperimentos en el que se presionó "seleccionar desde arhivo"
    ''' <summary>
    ''' All of these layout and navigation flags start as False, and the object references start as
    ''' Nothing until the layout code creates them.
    ''' </summary>
    Private scientificLayoutConfigured As Boolean
    Private scientificShapePage As TabPage
    Private scientificConditionsCard As Control
    Private diffusionWorkspace As TableLayoutPanel
    Private arrangingDiffusion As Boolean
    ''' <summary>
    ''' A ToolTip shows nothing until text is set for a given control, and it stays Nothing here
    ''' until it is created.
    ''' </summary>
    Private scientificValueHints As ToolTip
    ''' <summary>
    ''' The pause flag and the two per-timer flags are separate Booleans, so the state of each timer
    ''' can be recorded independently of the pause.
    ''' </summary>
    Private scientificNavigationPaused As Boolean
    Private scientificNavigationTimer1 As Boolean
    Private scientificNavigationTimer2 As Boolean
    ''' <summary>
    ''' Declared with a fully qualified type, unlike the designer fields above, and Nothing until a
    ''' Label is created and assigned.
    ''' </summary>
    Private scientificNavigationNotice As System.Windows.Forms.Label

End Class
