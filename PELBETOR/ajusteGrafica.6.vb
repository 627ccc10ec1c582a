' Exports the current fit results to a new Excel workbook as a printable report, using the grid of
' fitted lines, the point table and the ZedGraph chart on this form. User and organisation rows
' are loaded from the database first, and their values fill the report header and contact lines.
' The sheet is then filled from top to bottom with a running row counter, so each optional section
' pushes the later ones down. Images go in by putting a bitmap on the Windows clipboard and
' pasting it at a cell, so each paste depends on the SetDataObject call just before it. For each
' checked line, its coefficients and used points are written as a block, and those point cells
' feed a series in an embedded Excel chart.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles
Imports Excel = Microsoft.Office.Interop.Excel
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports ZedGraph
Imports OxyPlot
Imports System.Globalization

Partial Public Class ajusteGrafica
    Inherits StudioForm

#Region "Export"


    ''' <summary>
    ''' The flags choose the optional sections: datosOrganizacion writes organisation fields on rows
    ''' 5 to 10, logotipo pastes the stored organisation image at F5, and nombre, telefono and email
    ''' choose the researcher lines. The user's clipboard content is replaced by the last pasted
    ''' image.
    ''' </summary>
    Public Sub imprimir_Excel(datosOrganizacion As Boolean, logotipo As Boolean, nombre As Boolean, telefono As Boolean, email As Boolean)

        ' Saved so the Finally block can put the caller's culture back on every path, including
        ' after an exception.
        Dim oldCI As CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim usuario As DataTable
        Dim organizacion As DataTable
        Dim miExcel As Excel.Application = Nothing

        Try
            usuario = New DataTable
            organizacion = New DataTable

            ' The organisation is looked up by column 1 of the first user row. An empty user table
            ' throws here, before Excel is started.
            usuario = solicitudesBBDD.Cargar_Usuario_where_idUsuario(id_usuario)
            organizacion = solicitudesBBDD.Cargar_Organziaion_where_idOrganziacion(usuario.Rows(0).Item(1))

            ' Column 14 holds the organisation image bytes. A database null leaves bm as Nothing.
            Dim bImg() As Byte = If(IsDBNull(organizacion.Rows(0).Item(14)), Nothing, CType(organizacion.Rows(0).Item(14), Byte()))
            Dim bm As System.Drawing.Bitmap = Nothing

            If Not bImg Is Nothing Then
                Using ms = New System.IO.MemoryStream(bImg, 0, bImg.Length)
                    ' Convertimos el array de bytes en formato btmap de la imagen.
                    ms.Write(bImg, 0, bImg.Length)
                    ' GDI+ needs the source stream alive for the image's lifetime. Copying into a
                    ' new Bitmap inside the Using blocks gives bm pixels that stay valid after the
                    ' stream is disposed.
                    Using img = Image.FromStream(ms, True)
                        bm = New System.Drawing.Bitmap(img)
                    End Using
                End Using
            End If

            ' From here on, interop calls and formatting run under en-US. For example,
            ' Now.ToShortDateString() below produces a US-style date regardless of the user's
            ' regional settings.
            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

            ' Define el aplicativo Excel
            miExcel = New Excel.Application()
            ' Creamos un libro de trabajo
            Dim oLibro As Excel._Workbook = miExcel.Workbooks.Add
            ' Obtenemos una hoja de la colección de todas las hojas del libro.
            Dim oHoja As Excel._Worksheet

            ' Excel collections are 1-based, so index 1 is the first sheet of the new workbook.
            oHoja = oLibro.Worksheets(1)
            ' Activamos la hoja
            oHoja.Visible = Excel.XlSheetVisibility.xlSheetVisible
            oHoja.Activate()

            ' Copiamos al portapapeles
            Clipboard.SetDataObject(New Bitmap(My.Resources.LogotipoPelbeTor, Convert.ToInt32(My.Resources.LogotipoPelbeTor.Width * 0.2), Convert.ToInt32(My.Resources.LogotipoPelbeTor.Height * 0.2)))

            Dim rango As Excel.Range = Nothing
            ' Obtenemos el rango
            rango = oHoja.Range("A1")

            ' Pegamos el portapapeles en el rango
            oHoja.Paste(rango, Clipboard.GetDataObject.GetData(DataFormats.Bitmap))

            ' Añadimos el texto del las columnas
            oHoja.Range("F1:G1").Merge()
            ' On a merged range, the value and formatting land in its top-left cell, F1.
            oHoja.Range("F1:G1").Value = "INFORME"
            oHoja.Range("F1:G1").Font.Bold() = True
            oHoja.Range("F1:G1").Font.Size() = 16
            oHoja.Range("F1:G1").HorizontalAlignment = Excel.XlHAlign.xlHAlignRight

            oHoja.Range("F2:G2").Merge()
            oHoja.Range("F2:G2").Value = Now.ToShortDateString()
            oHoja.Range("F2:G2").Font.Size() = 14

            ' Añadimos el texto del las columnas
            oHoja.Range("A3:G3").Merge()
            oHoja.Range("A3:G3").Value = "Nombre del proyecto: " & tstb_NombreProyecto.Text
            oHoja.Range("A3:G3").Font.Bold() = True
            oHoja.Range("A3:G3").Font.Size() = 14

            ' fila tracks the last row in use, so later sections start at fila + 1. With no
            ' organisation data and no logo it stays 3.
            Dim fila As Integer = 3

            ' Row 4 is left blank. The organisation columns are written by index, and some rows
            ' join two columns with a space.
            If datosOrganizacion = True Then

                oHoja.Range("A5:G5").Merge()
                oHoja.Range("A5:G5").Value = organizacion.Rows(0).Item(3)
                oHoja.Range("A5:G5").Font.Italic() = True
                oHoja.Range("A5:G5").Font.Size() = 14

                oHoja.Range("A6:G6").Merge()
                oHoja.Range("A6:G6").Value = organizacion.Rows(0).Item(9)
                oHoja.Range("A6:G6").Font.Italic() = True
                oHoja.Range("A6:G6").Font.Size() = 10

                oHoja.Range("A7:G7").Merge()
                oHoja.Range("A7:G7").Value = organizacion.Rows(0).Item(5) & " " & organizacion.Rows(0).Item(4)
                oHoja.Range("A7:G7").Font.Italic() = True
                oHoja.Range("A7:G7").Font.Size() = 10

                oHoja.Range("A8:G8").Merge()
                oHoja.Range("A8:G8").Value = organizacion.Rows(0).Item(6) & " " & organizacion.Rows(0).Item(7)
                oHoja.Range("A8:G8").Font.Italic() = True
                oHoja.Range("A8:G8").Font.Size() = 10

                oHoja.Range("A9:G9").Merge()
                oHoja.Range("A9:G9").Value = organizacion.Rows(0).Item(12) & " " & organizacion.Rows(0).Item(10)
                oHoja.Range("A9:G9").Font.Italic() = True
                oHoja.Range("A9:G9").Font.Size() = 10

                oHoja.Range("A10:G10").Merge()
                oHoja.Range("A10:G10").Value = organizacion.Rows(0).Item(11)
                oHoja.Range("A10:G10").Font.Italic() = True
                oHoja.Range("A10:G10").Font.Size() = 10

                ' Both the organisation block and the logo set fila to 10, so either one pushes
                ' the graph down to row 11.
                fila = 10

            End If


            If logotipo = True Then

                ' Copiamos al portapapeles
                Clipboard.SetDataObject(New Bitmap(bm, 154, 115))

                Dim rango2 As Excel.Range = Nothing
                ' Obtenemos el rango
                rango2 = oHoja.Range("F5")

                ' Pegamos el portapapeles en el rango
                oHoja.Paste(rango2, Clipboard.GetDataObject.GetData(DataFormats.Bitmap))

                ' The logo is pasted at F5, beside the organisation text, so it occupies the same
                ' rows 5 to 10.
                fila = 10

            End If

            'Exportar grafica
            Dim graph As Bitmap = zgcGrafica.GetImage
            ' Width and height are scaled by different factors. For example, an 800x600 chart
            ' image is pasted as 408x360.
            Clipboard.SetDataObject(New Bitmap(graph, Convert.ToInt32(graph.Width * 0.51), Convert.ToInt32(graph.Height * 0.6)))

            Dim rango3 As Excel.Range = Nothing
            ' Obtenemos el rango
            rango3 = oHoja.Range("A" & fila + 1)

            ' Pegamos el portapapeles en el rango
            oHoja.Paste(rango3, Clipboard.GetDataObject.GetData(DataFormats.Bitmap))
            ' Fifteen rows are reserved for the pasted graph. With organisation data the graph
            ' starts at A11 and fila becomes 25. Without it, the graph starts at A4 and fila
            ' becomes 18.
            fila = fila + 15

            ' The "Investigador" heading appears only when at least one contact flag is set.
            If nombre = True Or telefono = True Or email = True Then
                fila = fila + 1
                oHoja.Range("A" & fila & ":" & "G" & fila).Merge()
                oHoja.Range("A" & fila & ":" & "G" & fila).Value = "Investigador"
                oHoja.Range("A" & fila & ":" & "G" & fila).Font.Bold() = True
                oHoja.Range("A" & fila & ":" & "G" & fila).Font.Size() = 14
                ' -4131 is Excel's left horizontal alignment constant, used on every text row
                ' below.
                oHoja.Range("A" & fila & ":" & "G" & fila).HorizontalAlignment = -4131
            End If

            If nombre = True Then

                fila = fila + 1
                oHoja.Range("A" & fila & ":" & "G" & fila).Merge()
                ' User columns 5 and 6 are joined with a space to form the name line.
                oHoja.Range("A" & fila & ":" & "G" & fila).Value = usuario.Rows(0).Item(5) & " " & usuario.Rows(0).Item(6)
                oHoja.Range("A" & fila & ":" & "G" & fila).Font.Bold() = False
                oHoja.Range("A" & fila & ":" & "G" & fila).Font.Size() = 10
                oHoja.Range("A" & fila & ":" & "G" & fila).HorizontalAlignment = -4131
            End If

            ' These three branches cover every phone and email combination, so at most one contact
            ' row is written. User column 8 is written for the phone and column 7 for the email.
            ' When both are set they share one row, phone first.
            If telefono = True AndAlso email = False Then
                fila = fila + 1
                oHoja.Range("A" & fila & ":" & "G" & fila).Merge()
                oHoja.Range("A" & fila & ":" & "G" & fila).Value = usuario.Rows(0).Item(8)
                oHoja.Range("A" & fila & ":" & "G" & fila).Font.Bold() = False
                oHoja.Range("A" & fila & ":" & "G" & fila).Font.Size() = 10
                oHoja.Range("A" & fila & ":" & "G" & fila).HorizontalAlignment = -4131
            End If

            If telefono = False AndAlso email = True Then
                fila = fila + 1
                oHoja.Range("A" & fila & ":" & "G" & fila).Merge()
                oHoja.Range("A" & fila & ":" & "G" & fila).Value = usuario.Rows(0).Item(7)
                oHoja.Range("A" & fila & ":" & "G" & fila).Font.Bold() = False
                oHoja.Range("A" & fila & ":" & "G" & fila).Font.Size() = 10
                oHoja.Range("A" & fila & ":" & "G" & fila).HorizontalAlignment = -4131
            End If

            If telefono = True AndAlso email = True Then
                fila = fila + 1
                oHoja.Range("A" & fila & ":" & "G" & fila).Merge()
                oHoja.Range("A" & fila & ":" & "G" & fila).Value = usuario.Rows(0).Item(8) & " " & usuario.Rows(0).Item(7)
                oHoja.Range("A" & fila & ":" & "G" & fila).Font.Bold() = False
                oHoja.Range("A" & fila & ":" & "G" & fila).Font.Size() = 10
                oHoja.Range("A" & fila & ":" & "G" & fila).HorizontalAlignment = -4131

            End If

            ' Example with organisation data, name and phone: the heading is on row 26, the name
            ' on 27, the phone on 28, and this title on 29, so the first line block starts at row
            ' 30.
            fila = fila + 1
            oHoja.Range("A" & fila & ":" & "G" & fila).Merge()
            oHoja.Range("A" & fila & ":" & "G" & fila).Value = "Resultados del experimento"
            oHoja.Range("A" & fila & ":" & "G" & fila).Font.Bold() = True
            oHoja.Range("A" & fila & ":" & "G" & fila).Font.Size() = 14
            oHoja.Range("A" & fila & ":" & "G" & fila).HorizontalAlignment = -4131

            Dim f As Integer = fila + 1
            Dim n As Integer = 0
            ' The embedded chart is placed at fixed point offsets (left 10, top 80, size 300x250),
            ' not at a cell tied to fila. Each checked line adds one series to its collection.
            Dim series As Excel.SeriesCollection = CType(oHoja.ChartObjects, Excel.ChartObjects).Add(10, 80, 300, 250).Chart.SeriesCollection

            ' Unchecked grid rows produce nothing. The checkbox is expected in the first cell of
            ' each row.
            For Each ro As DataGridViewRow In dgvPuntos.Rows
                Dim chk As New DataGridViewCheckBoxCell()
                Dim celdaCheck As DataGridViewCheckBoxCell = ro.Cells(0)

                If celdaCheck.Value = True Then

                    ' f still points at the last row written by the previous block, so n = 1 moves
                    ' to the next free row. n stays 0 only until the first block's headings are
                    ' written, which keeps the first block on fila + 1.
                    f = f + n


                    ' The grid must be bound through a DataView or DataTable. Otherwise the export
                    ' stops with this message through the Catch block.
                    Dim vistaFila As DataRowView = TryCast(ro.DataBoundItem, DataRowView)
                    If vistaFila Is Nothing Then
                        Throw New InvalidOperationException("No se encuentra la señal que se va a exportar.")
                    End If
                    Dim fila_actual As DataRow = vistaFila.Row

                    Dim recta As String = Convert.ToString(fila_actual("Recta"))

                    ' The "Recta" text is split on a space, and the second token on "@". For
                    ' example, a value like "Recta 2@50" gives num_recta 2 and the ppm text "50".
                    Dim recta_filtrada() As String = recta.Split(" ")

                    Dim recta_filtrada_num_recta() As String = recta_filtrada(1).Split("@")


                    'Exportamos los datos de la recta
                    Dim num_recta As Integer = recta_filtrada_num_recta(0)

                    ' Each block uses, from row f: the title row (line text, number, ppm), a row
                    ' of m/n/r labels, a row of their values, a row of point headings, and then
                    ' one row per used point. From row 30 the point rows start at 34.
                    Dim rango_recta As String = "A" & f & ":" & "B" & f

                    oHoja.Range(rango_recta).Merge()
                    oHoja.Range(rango_recta).Value = recta
                    oHoja.Range(rango_recta).Font.Bold() = True
                    oHoja.Range(rango_recta).Font.Size() = 10
                    oHoja.Range(rango_recta).HorizontalAlignment = -4131

                    rango_recta = "C" & f

                    oHoja.Range(rango_recta).Value = "Número:"
                    oHoja.Range(rango_recta).Font.Bold() = True
                    oHoja.Range(rango_recta).Font.Size() = 10
                    oHoja.Range(rango_recta).HorizontalAlignment = -4131
                    rango_recta = "D" & f
                    oHoja.Range(rango_recta).Value = num_recta
                    oHoja.Range(rango_recta).Font.Bold() = True
                    oHoja.Range(rango_recta).Font.Size() = 10
                    oHoja.Range(rango_recta).HorizontalAlignment = -4131

                    rango_recta = "E" & f
                    oHoja.Range(rango_recta).Value = "ppm:"
                    oHoja.Range(rango_recta).Font.Bold() = True
                    oHoja.Range(rango_recta).Font.Size() = 10
                    oHoja.Range(rango_recta).HorizontalAlignment = -4131
                    rango_recta = "F" & f
                    oHoja.Range(rango_recta).Value = recta_filtrada_num_recta(1)
                    oHoja.Range(rango_recta).Font.Bold() = True
                    oHoja.Range(rango_recta).Font.Size() = 10
                    oHoja.Range(rango_recta).HorizontalAlignment = -4131

                    f = f + 1
                    rango_recta = "A" & f & ":" & "B" & f

                    oHoja.Range(rango_recta).Merge()
                    oHoja.Range(rango_recta).Value = "m"
                    oHoja.Range(rango_recta).Font.Bold() = True
                    oHoja.Range(rango_recta).Font.Size() = 10
                    oHoja.Range(rango_recta).HorizontalAlignment = -4131

                    rango_recta = "C" & f & ":" & "D" & f

                    oHoja.Range(rango_recta).Merge()
                    oHoja.Range(rango_recta).Value = "n"
                    oHoja.Range(rango_recta).Font.Bold() = True
                    oHoja.Range(rango_recta).Font.Size() = 10
                    oHoja.Range(rango_recta).HorizontalAlignment = -4131

                    rango_recta = "E" & f & ":" & "F" & f

                    oHoja.Range(rango_recta).Merge()
                    oHoja.Range(rango_recta).Value = "r"
                    oHoja.Range(rango_recta).Font.Bold() = True
                    oHoja.Range(rango_recta).Font.Size() = 10
                    oHoja.Range(rango_recta).HorizontalAlignment = -4131

                    f = f + 1

                    rango_recta = "A" & f & ":" & "B" & f
                    oHoja.Range(rango_recta).Merge()
                    ' The m, n and |r| values come directly from the grid's bound row, so their
                    ' cell formatting follows the stored type.
                    oHoja.Range(rango_recta).Value = fila_actual("m")
                    oHoja.Range(rango_recta).Font.Bold() = False
                    oHoja.Range(rango_recta).Font.Size() = 10
                    oHoja.Range(rango_recta).HorizontalAlignment = -4131

                    rango_recta = "C" & f & ":" & "D" & f
                    oHoja.Range(rango_recta).Merge()
                    oHoja.Range(rango_recta).Value = fila_actual("n")
                    oHoja.Range(rango_recta).Font.Bold() = False
                    oHoja.Range(rango_recta).Font.Size() = 10
                    oHoja.Range(rango_recta).HorizontalAlignment = -4131

                    rango_recta = "E" & f & ":" & "F" & f
                    oHoja.Range(rango_recta).Merge()
                    oHoja.Range(rango_recta).Value = fila_actual("|r|")
                    oHoja.Range(rango_recta).Font.Bold() = False
                    oHoja.Range(rango_recta).Font.Size() = 10
                    oHoja.Range(rango_recta).HorizontalAlignment = -4131

                    ''Exportamos los datos de la recta

                    f = f + 1
                    rango_recta = "B" & f & ":" & "C" & f
                    oHoja.Range(rango_recta).Merge()
                    oHoja.Range(rango_recta).Value = "G2"
                    oHoja.Range(rango_recta).Font.Bold() = True
                    oHoja.Range(rango_recta).Font.Size() = 10
                    oHoja.Range(rango_recta).HorizontalAlignment = -4131

                    rango_recta = "D" & f & ":" & "E" & f
                    oHoja.Range(rango_recta).Merge()
                    oHoja.Range(rango_recta).Value = "Ln(I/Io)"
                    oHoja.Range(rango_recta).Font.Bold() = True
                    oHoja.Range(rango_recta).Font.Size() = 10
                    oHoja.Range(rango_recta).HorizontalAlignment = -4131


                    ' f2 is the first point row and is kept so the chart series can span from it
                    ' down to the last written point.
                    Dim f2 As Integer = f + 1
                    n = 1
                    'Exportamos los puntos usados
                    For Each row As DataRow In odtDatos.Rows

                        If row(0) = num_recta - 1 AndAlso row(7) = True Then


                            f = f + 1
                            rango_recta = "B" & f & ":" & "C" & f
                            oHoja.Range(rango_recta).Merge()
                            ' Column 1 goes under the G2 heading and column 4 under Ln(I/Io),
                            ' matching the X and Y ranges the series uses.
                            oHoja.Range(rango_recta).Value = row(1)
                            oHoja.Range(rango_recta).Font.Bold() = False
                            oHoja.Range(rango_recta).Font.Size() = 10
                            oHoja.Range(rango_recta).HorizontalAlignment = -4131

                            rango_recta = "D" & f & ":" & "E" & f
                            oHoja.Range(rango_recta).Merge()
                            oHoja.Range(rango_recta).Value = row(4)
                            oHoja.Range(rango_recta).Font.Bold() = False
                            oHoja.Range(rango_recta).Font.Size() = 10
                            oHoja.Range(rango_recta).HorizontalAlignment = -4131

                            n = 1
                        End If
                    Next
                    ' The series reads the used points just written, G2 in column B and
                    ' Ln(I/Io) in column D, from the first point row f2 to f.
                    Dim serie As Excel.Series = series.NewSeries()
                    serie.Name = recta
                    serie.XValues = oHoja.Range("B" & f2 & ":B" & f)
                    serie.Values = oHoja.Range("D" & f2 & ":D" & f)

                End If
            Next

            ' Hacemos el libro visible y mostramos la vista preliminar
            miExcel.Visible = True
            ' Excel is left running and visible for the user on success. Only the reference to the
            ' sheet is dropped.
            oLibro.PrintPreview()
            oHoja = Nothing

        Catch ex As Exception
            ' Any failure above, such as an empty user or organisation table or a malformed
            ' "Recta" text, ends here as a message box. The unfinished workbook is discarded.
            If miExcel IsNot Nothing Then
                ' With alerts off, Quit does not stop to ask about saving the unsaved workbook.
                miExcel.DisplayAlerts = False
                miExcel.Quit()
            End If
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ' Restored after both the success path and the Catch, so a failed export does not
            ' leave the thread in en-US.
            System.Threading.Thread.CurrentThread.CurrentCulture = oldCI

        End Try

    End Sub

#End Region

End Class
