' Holds the per-instance state of a partial form class: SQLite query text and the DataTables
' filled from it, ZedGraph point lists, iteration counts and step sizes for fitting, flags, and
' fixed-size numeric arrays. The field initialisers run when the form is constructed, before
' InitializeComponent in the constructor body. Dispose releases the designer components and then
' always passes control to the base form.
Imports System.Data.SQLite
Imports MRG.Controls.UI
Imports ZedGraph
Imports System.Web.Script.Serialization

Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Imports MySqlConnector

Imports System.Security.Permissions

Partial Public Class parámetrosDifusion
    Inherits StudioForm

    Public carpetaexperimetos As New carpetasExperimento

    ''' <summary>
    ''' VB array bounds are upper indices, so this holds 51 counts at indices 0 to 50. The
    ''' identification array below has the same bounds.
    ''' </summary>
    Dim cantidadPuntos(50) As Integer

    Dim cantidadPuntosIdentificacion(50) As String

    Dim bl_AjusteGrafica_guardado As Boolean = False

    Dim _rectaDP As New rectaDP

#Region "Iteraciones del ajuste de la gráfica. Radio Stokes. Variables "

    Dim st_Iteracion As String = "El número de iteraciones es:"

    ''' <summary>
    ''' Each PointPairList is a separate ZedGraph series buffer. Adding to one without clearing it
    ''' appends to its earlier points.
    ''' </summary>
    Dim Puntos1 As New PointPairList
    Dim Puntos2 As New PointPairList
    Dim Puntos3 As New PointPairList
    Dim Puntos4 As New PointPairList
    Dim Puntos5 As New PointPairList
    Dim Puntos6 As New PointPairList

    Dim numIterRd As Integer = 400
    Dim deltaRd As Double = 0.01

    Dim numIterP As Integer = 2000
    Dim deltaP As Double = 0.01

    Dim Puntos7 As New PointPairList
    Dim Puntos8 As New PointPairList
    Dim Puntos9 As New PointPairList
    Dim Puntos10 As New PointPairList
    Dim Puntos11 As New PointPairList
    Dim Puntos12 As New PointPairList

    Dim Epsilon As Double = 0.0001

    Dim bl_factorP As Boolean = False
    Dim bl_factorQ As Boolean = False

    Dim bl_txtRd As Boolean = False

    Dim bl_txtViscosidadManual As Boolean = False

#End Region

    Dim kb As Double = 1.3806504E-23

    Dim odt_Viscosidad As New DataTable


    ''' <summary>
    ''' The user id is concatenated once, when the instance is created, so the query keeps the
    ''' id_usuario value from that moment.
    ''' </summary>
    Dim sqlSecuencia As String = "Select * from misecuencia where ((id_usuario =" & id_usuario & "))"


    Dim odt_secuencia As New DataTable


    Dim oConexion As New SQLiteConnection
    Dim sqlPatron As String = "Select * from Patrones"
    Dim sqlNucleo As String = "Select * from Nucleos"
    Dim sqlViscosidad As String = "Select * from Viscosidad"

    Dim odt_Patrones As New DataTable
    Dim odt_Nucleo As New DataTable
    Dim odt_puntos As New DataTable
    Dim odt_datos As New DataTable
    Dim odtPuntoscalculados As New DataTable
    Dim odtDFormas As New DataTable

    Dim bl_Misecuencia As Boolean = False


    Dim bl_recalcularRadio As Boolean = False
    Dim bl_cbxD_formatamaño As Boolean = False

    ''' <summary>
    ''' An upper bound of 10 gives 11 slots, at indices 0 to 10, in each of the P and D arrays.
    ''' </summary>
    Dim Valor_P_numerico(10) As Double
    Dim Valor_D_numerico(10) As Double

    Dim P As String = "##$P="
    Dim D As String = "##$D="

    Dim odtD_calculado As New DataTable


    Dim bl_Calcular_D As Boolean = False
    Dim bl_Calcular_D_todospuntos As Boolean = False

    Dim bl_Temperatura_introducida As Boolean = False
    ''' <summary>
    ''' Each array has six slots, at indices 0 to 5. The string arrays are paired with the numeric
    ''' arrays below, which have the same bounds.
    ''' </summary>
    Dim delta1_DSTE(5) As String
    Dim delta1_DSTEBPP(5) As String
    Dim delta1_STEBPP(5) As String

    Dim delta1_DSTE_numero(5) As Double
    Dim delta1_DSTEBPP_numero(5) As Double
    Dim delta1_STEBPP_numero(5) As Double

    ''' <summary>
    ''' Boltzmann constant in J/K, written as a numeric literal so its value does not depend
    ''' on the current culture.
    ''' </summary>
    Dim constanteKb As Double = 1.3806504E-23
    Dim bl_existeaqus As Boolean = False

    ''' <summary>
    ''' A HashSet stores each control at most once, so registering the same control twice adds
    ''' nothing.
    ''' </summary>
    Private ReadOnly scientificHintFields As New HashSet(Of Control)

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base Dispose run even if disposing the components throws. When
        ' disposing is False, the managed components are left alone.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
