' Stands for Microsoft.Office.Interop.Excel (Excel's COM interop assembly): a small working
' replacement written from the program's two exports, ajusteGrafica.6.vb imprimir_Excel and
' par_metrosDifusion.9.vb Imprimir_EXCEL. No Excel runs. The workbook keeps the cell values the
' code writes, and showing it (Visible = True, PrintPreview) writes each sheet as tab-separated
' text into the program's data folder, TEMP subfolder. Pictures, formats and charts are accepted
' and dropped.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    <ProgId("Excel.Application")>
    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                If value Then
                    For Each libro In Workbooks.Items
                        libro.PrintPreview()
                    Next
                End If
            End Set
        End Property
        Private _visible As Boolean
        Public Property DisplayAlerts As Boolean = True

        ''' <summary>
        ''' Empty here, so the call has no effect; in Excel, Quit closes the application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Friend ReadOnly Items As New List(Of _Workbook)

        ''' <summary>
        ''' Template is ignored, and the new workbook has no sheets until Worksheets is indexed.
        ''' Excel instead bases the workbook on the template and gives it its default sheets.
        ''' </summary>
        Public Function Add(Optional Template As Object = Nothing) As _Workbook
            Dim libro As New _Workbook
            Items.Add(libro)
            Return libro
        End Function
    End Class

    Public Class _Workbook
        Friend Numero As Integer
        Public ReadOnly Property Worksheets As New Sheets
        Public Property Saved As Boolean

        ''' <summary>
        ''' Writes each sheet to TEMP\Excel-Book{n}-Sheet{m}.tsv, one line per row, tab between columns;
        ''' n is the first number that no earlier workbook has used in the folder.
        ''' </summary>
        Public Sub PrintPreview(Optional EnableChanges As Object = Nothing)
            Dim carpeta As String = Path.GetTempPath()
            For Each ensamblado In AppDomain.CurrentDomain.GetAssemblies()
                Dim entorno As Type = ensamblado.GetType("PELBETOR.LegacyEnvironment")
                If entorno IsNot Nothing Then carpeta = Path.Combine(entorno.GetProperty("DataDirectory").GetValue(Nothing), "TEMP")
            Next
            Directory.CreateDirectory(carpeta)
            If Numero = 0 Then
                Numero = 1
                While Directory.GetFiles(carpeta, "Excel-Book" & Numero & "-Sheet*.tsv").Length > 0
                    Numero += 1
                End While
            End If
            For Each hoja In Worksheets.Items
                Dim filas = If(hoja.Celdas.Count = 0, 0, hoja.Celdas.Keys.Max(Function(c) c.Item1))
                Dim columnas = If(hoja.Celdas.Count = 0, 0, hoja.Celdas.Keys.Max(Function(c) c.Item2))
                Dim lineas As New List(Of String)
                For fila = 1 To filas
                    Dim valores As New List(Of String)
                    For columna = 1 To columnas
                        Dim valor As Object = Nothing
                        hoja.Celdas.TryGetValue((fila, columna), valor)
                        valores.Add(Convert.ToString(valor, CultureInfo.InvariantCulture))
                    Next
                    lineas.Add(String.Join(vbTab, valores))
                Next
                File.WriteAllLines(Path.Combine(carpeta, "Excel-Book" & Numero & "-Sheet" & hoja.Numero & ".tsv"), lineas)
            Next
        End Sub

        ''' <summary>
        ''' The arguments are ignored and nothing is closed or saved. The workbook stays in
        ''' Workbooks.Items, so a later Visible = True still writes its sheets; Excel would close it
        ''' and drop it from Workbooks.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
        End Sub
    End Class

    Public Class Sheets
        Friend ReadOnly Items As New List(Of _Worksheet)

        ''' <summary>1-based like Excel; a new workbook grows sheets on demand.</summary>
        Default Public ReadOnly Property Item(Index As Object) As _Worksheet
            Get
                ' Index goes through CInt, so a sheet name, which Excel also accepts, throws here
                ' instead of selecting that sheet.
                While Items.Count < CInt(Index)
                    Items.Add(New _Worksheet With {.Numero = Items.Count + 1})
                End While
                Return Items(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class _Worksheet
        Friend Numero As Integer
        ''' <summary>Cell values by (row, column), both 1-based.</summary>
        Friend ReadOnly Celdas As New Dictionary(Of (Integer, Integer), Object)
        Private ReadOnly _graficos As New ChartObjects
        Public Property Visible As XlSheetVisibility

        ''' <summary>
        ''' Empty here; in Excel this makes the sheet the active one.
        ''' </summary>
        Public Sub Activate()
        End Sub

        ''' <summary>Only Cell1 is read: "A1" or "B3:D3"; a range stands for its top-left cell.</summary>
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Dim celda As String = CStr(Cell1).Split(":"c)(0).ToUpperInvariant()
            Dim letras As String = New String(celda.TakeWhile(AddressOf Char.IsLetter).ToArray())
            Dim columna As Integer = 0
            For Each letra In letras
                columna = columna * 26 + AscW(letra) - AscW("A"c) + 1
            Next
            Return New Range With {.Hoja = Me, .Celda = (CInt(celda.Substring(letras.Length)), columna)}
        End Function

        ''' <summary>Pasted pictures are not kept.</summary>
        Public Sub Paste(Optional Destination As Object = Nothing, Optional Link As Object = Nothing)
        End Sub

        Public Function ChartObjects(Optional Index As Object = Nothing) As ChartObjects
            Return _graficos
        End Function
    End Class

    Public Class Range
        Friend Hoja As _Worksheet
        Friend Celda As (Integer, Integer)
        Public ReadOnly Property Font As New Font
        Public Property HorizontalAlignment As Object

        ''' <summary>
        ''' Empty here, so no cells are merged, unlike Excel.
        ''' </summary>
        Public Sub Merge(Optional Across As Object = Nothing)
        End Sub

        Public Property Value As Object
            Get
                Dim valor As Object = Nothing
                Hoja.Celdas.TryGetValue(Celda, valor)
                Return valor
            End Get
            Set(value As Object)
                Hoja.Celdas(Celda) = value
            End Set
        End Property
    End Class

    Public Class Font
        Public Property Bold As Object
        Public Property Italic As Object
        Public Property Size As Object
    End Class

    Public Class ChartObjects
        Public Function Add(Left As Double, Top As Double, Width As Double, Height As Double) As ChartObject
            Return New ChartObject
        End Function
    End Class

    Public Class ChartObject
        Public ReadOnly Property Chart As New Chart
    End Class

    Public Class Chart
        Private ReadOnly _series As New SeriesCollection
        Public Property ChartType As XlChartType

        Public Function SeriesCollection(Optional Index As Object = Nothing) As SeriesCollection
            Return _series
        End Function

        Public Function Axes(Optional Type As Object = Nothing, Optional AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary) As Axes
            Return New Axes
        End Function

        Public Sub Refresh()
        End Sub
    End Class

    Public Class Axes
        Public Function Item(Type As XlAxisType, Optional AxisGroup As XlAxisGroup = XlAxisGroup.xlPrimary) As Axis
            Return New Axis
        End Function
    End Class

    Public Class Axis
        Public Property HasTitle As Boolean
        Public ReadOnly Property AxisTitle As New AxisTitle
    End Class

    Public Class AxisTitle
        Private ReadOnly _caracteres As New Characters

        Public Function Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
            Return _caracteres
        End Function
    End Class

    Public Class Characters
        Public Property Text As String
    End Class

    Public Class SeriesCollection
        Public Function NewSeries() As Series
            Return New Series
        End Function
    End Class

    Public Class Series
        Public Property Name As String
        Public Property XValues As Object
        Public Property Values As Object
    End Class

    Public Enum XlHAlign
        xlHAlignLeft = -4131
        xlHAlignRight = -4152
    End Enum

    Public Enum XlSheetVisibility
        xlSheetVisible = -1
    End Enum

    Public Enum XlChartType
        xlXYScatterLines = 74
    End Enum

    Public Enum XlAxisGroup
        xlPrimary = 1
    End Enum

    Public Enum XlAxisType
        xlCategory = 1
        xlValue = 2
    End Enum

End Namespace
