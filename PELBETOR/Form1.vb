' Declares the fields of Form1, a designer-generated partial form derived from StudioForm. The
' fields fall into groups: Excel interop handles, an off-screen Bitmap and Graphics pair for
' drawing, numeric and text parameters, ZedGraph plotting state, designer controls that raise
' events, and toolbar items and flags for workspace folders. No field has an initializer, so each
' starts at its language default (Nothing, zero or False) until other code in the class assigns
' it.
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports Microsoft.Office.Interop
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports Excel = Microsoft.Office.Interop.Excel
Imports MySql.Data.MySqlClient
Imports System.Data.SQLite
Imports System.Net.Mail
Imports System.Threading
Imports PelbeTor.SmallMolecules
Imports System.Drawing
Imports ZedGraph


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits StudioForm

#Region "Variables"
    ' ------Variables obligadas para realizar exportar a Excel-----------'

    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vkey As Integer) As Short

    ''' <summary>
    ''' objApp holds a COM reference to the Excel application, and objBook holds a workbook within
    ''' it. Both stay Nothing until export code creates them.
    ''' </summary>
    Private objApp As Excel.Application
    ''' <summary>
    ''' Excel._Workbook is the interop interface that carries the workbook's methods and properties
    ''' but not its events. Code that only drives the workbook can use it without event binding.
    ''' </summary>
    Private objBook As Excel._Workbook

    ''' <summary>
    ''' A plain String that stays Nothing until assigned. Code that reads it as a path must first
    ''' make sure it has been set.
    ''' </summary>
    Private directorio_dp As String
    ''' <summary>
    ''' rtBufferImagen and rtBufferGrafico are used as a pair. A Graphics object created for a
    ''' Bitmap must be disposed before the Bitmap is replaced or disposed, or it keeps drawing into
    ''' the old image.
    ''' </summary>
    Private rtBufferImagen As Bitmap 'Imagen en la que computo
    Private rtBufferGrafico As Graphics 'Objeto con el que computo
    ''' <summary>
    ''' gTrabajo is a separate Bitmap from rtBufferImagen. Drawing can therefore finish in the
    ''' buffer before the result is copied here, so half-drawn frames are not shown.
    ''' </summary>
    Private gTrabajo As Bitmap 'Imagen que trataré de mostrar finalmente

    'Se usan para dibujar imágenes en modo de fusión SourceInvert

    'Extraido de las subrutinas leerdetabla

    ' For Spline
    Private NCPROC As Integer
    ''' <summary>
    ''' byteorder, sweep, off_set, sf, cal and frecuencia are numeric, so each reads as 0 until
    ''' assigned, and si reads as Nothing. Any calculation that divides by one of them gets Infinity
    ''' or NaN for Doubles, or an error for Integers, if it runs before they are filled.
    ''' </summary>
    Private byteorder As Integer
    Private si As String
    Private sweep As Double
    Private off_set As Double
    Private sf As Double
    Private cal As Double
    Private frecuencia As Double

    'Variables relacionadas con la gráfica
    Private valor_x As Double
    ''' <summary>
    ''' valor_x and valor_y both default to 0.0. A reading taken before they are set therefore looks
    ''' like the origin rather than an empty value.
    ''' </summary>
    Private valor_y As Double
    ''' <summary>
    ''' iPunto defaults to 0, which is also the first valid array index. A zero value cannot tell
    ''' "first point" apart from "not yet chosen".
    ''' </summary>
    Private iPunto As Integer

    ''' <summary>
    ''' x and y are declared without bounds, so they are Nothing until ReDim or assignment. Reading
    ''' Length or an element before that throws NullReferenceException.
    ''' </summary>
    Private x() As Double
    Private y() As Double
    ''' <summary>
    ''' In ZedGraph, a GraphPane owns the axes and the list of curves. A LineItem is one curve in
    ''' that list, and a PointPairList holds the X/Y pairs a curve can draw from.
    ''' </summary>
    Private myPane As ZedGraph.GraphPane
    Private puntos As ZedGraph.PointPairList
    Private myCurve1 As ZedGraph.LineItem

    ''' <summary>
    ''' puntoSeleccionado is Nothing until a point is picked. Code that reads its X or Y must check
    ''' for Nothing first.
    ''' </summary>
    Private puntoSeleccionado As ZedGraph.PointPair

    'Este valor se da a la fuerza de los datos bidescendentes
    'y se calcula el coeficiente de difusión en x=0

    Public identidad_usuario As Integer

#End Region

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Declaring the controls WithEvents lets Handles clauses attach event procedures to them. If
    ''' one of these fields is assigned a new control, the handlers move to the new instance and
    ''' stop firing for the old one.
    ''' </summary>
    Friend WithEvents ofd_ne As System.Windows.Forms.OpenFileDialog
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolStripContainer1 As System.Windows.Forms.ToolStripContainer
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabelUsuario As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsL_Usuario As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabelPerfil As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tssl_Perfil As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents NuevoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AbrirToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GuardarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImprimirToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VistapreviadeimpresiónToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents NuevoToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents AbrirToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents GuardarToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImprimirToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CortarToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CopiarToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PegarToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents AyudaToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents InicioSesiónToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NuevoToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents AbrirToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents GuardarToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImprimirToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents CortarToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents CopiarToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents PegarToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents AyudaToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ArchivoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InicioSesiónToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NuevoToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AbrirToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GuardarToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GuardarcomoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ImprimirToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VistapreviadeimpresiónToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SalirToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeshacerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RehacerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CortarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopiarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PegarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SeleccionartodoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HerramientasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PersonalizarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpcionesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadingCircle1 As MRG.Controls.UI.LoadingCircle
    Friend WithEvents ToolStripLabelDirectorio As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsCDirectorioProyectos As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents UpdatePELBETORToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As ToolStripMenuItem
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents tsbMaxpoint As ToolStripButton
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents OpenFileDialog1 As OpenFileDialog

    ''' <summary>
    ''' The workspace toolbar fields are plain Private, not WithEvents. Their events can only be
    ''' handled through AddHandler, and a handler added that way stays on the instance it was added
    ''' to.
    ''' </summary>
    Private workspaceLocationStrip As System.Windows.Forms.ToolStrip
    ''' <summary>
    ''' updatingWorkspaceFolders, loadingWorkspaceFolders and workspaceSessionInstalled all start as
    ''' False. Each is only True after code in the class sets it.
    ''' </summary>
    Private updatingWorkspaceFolders As Boolean
    Private loadingWorkspaceFolders As Boolean
    Private workspaceSessionInstalled As Boolean
    ''' <summary>
    ''' displayedSessionKey starts as Nothing, so a comparison against it fails until a key has been
    ''' stored. In VB, the = operator treats Nothing as equal to an empty string, while
    ''' String.Equals does not.
    ''' </summary>
    Private displayedSessionKey As String
    Private workspaceChooseButton As System.Windows.Forms.ToolStripButton
    Private workspaceManageButton As System.Windows.Forms.ToolStripButton

End Class
