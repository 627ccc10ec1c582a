' Builds a PDF report of a diffusion experiment and opens it in a viewer window. It reads the
' current user's row and that user's organisation row from the database, then draws sections in a
' fixed top-to-bottom order from the form's controls and data tables. Each boolean parameter
' switches one section on or off. A running vertical cursor, ypos, carries the position from
' section to section, and a new page is started wherever ypos reaches 774. Most sections sit in
' their own Try, so a failing section is skipped and the rest of the report is still drawn. The
' only exception is the adjusted-points section, whose error ends the report. The finished
' document is saved to a fixed file under the program folder before the viewer is shown.
Imports MySql.Data.MySqlClient
Imports OxyPlot
Imports OxyPlot.Series
Imports OxyPlot.Axes
Imports OxyPlot.WindowsForms
Imports PdfSharp
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports ZedGraph
Imports System.IO

Partial Public Class parámetrosDifusion
    Inherits StudioForm

#Region "Clases"
#End Region

#Region "Funciones y procedimientos"
#Region "Informe"
    ''' <summary>
    ''' Every flag from datosOrganizacion to email controls the header, and every flag from
    ''' CarExperimento to FTamaño controls a results section. titulo, asunto and keywords are
    ''' written to the PDF metadata and are also printed in the header when they are not empty.
    ''' </summary>
    Public Sub Imprimir_PFD(datosOrganizacion As Boolean, logotipo As Boolean, nombre As Boolean, telefono As Boolean, email As Boolean, titulo As String, asunto As String, keywords As String, CarExperimento As Boolean, GRegresion As Boolean, Pajustados As Boolean, PMuestra As Boolean, PPatron As Boolean, FViscoso As Boolean, Difusion As Boolean, FTamaño As Boolean)
        ' The Try sits inside the Using block, so the busy scope is disposed whether the report
        ' succeeds or ends in the message box at the bottom.
        Using New LegacyBusyScope(Me)
            Try
                ' xpos is not an x coordinate: every step down the page adds it to ypos as the
                ' line height of 15 points. inicio is the left margin of the text column.
                Dim xpos As Integer = 15
                Dim inicio As Integer = 80
                ' ypos starts just below the project-name line at y = 94, so the first header line
                ' that advances the cursor lands at 129.
                Dim ypos As Integer = 114
                Dim tabla_organizacion As New DataTable
                Dim tabla_organizacion_final As New DataTable
                ' The organisation id is column 1 of the user row. An empty result from either
                ' query makes Rows(0) throw, and the outer Catch then shows the message and no PDF
                ' is made.
                tabla_organizacion = solicitudesBBDD.Cargar_Usuario_where_idUsuario(id_usuario)
                tabla_organizacion_final = solicitudesBBDD.Cargar_Organziaion_where_idOrganziacion(tabla_organizacion.Rows(0).Item(1))
                'Aquí tenemos que añadir el logo a partir de la cadena binaria
                Dim logoempresa As Bitmap = Nothing
                Try
                    ' Column 14 holds the organisation logo as bytes. A DBNull there fails the
                    ' cast, and so does unreadable image data. Either way the inner Catch switches
                    ' the logo off, and the report goes on without it.
                    Dim data As Byte() = DirectCast(tabla_organizacion_final.Rows(0).Item(14), Byte())
                    If Not (data Is Nothing) Then
                        ' The stream wraps the array that was read from the row. Writing the same
                        ' bytes back leaves its content unchanged.
                        Using ms As New MemoryStream(data, 0, data.Length)
                            ms.Write(data, 0, data.Length)
                            ' Copied out of the stream, which closes here, as the Excel report does.
                            Using img = Image.FromStream(ms, True)
                                logoempresa = New Bitmap(img)
                            End Using
                        End Using
                    End If
                Catch ex As Exception
                    ' logoempresa also stays Nothing in this case, so the drawing step below skips
                    ' the logo on both counts.
                    logotipo = False
                End Try
                Dim cadena As String
                Dim longitud_cadena As Integer
                Dim longitud_cadena_AscI As Integer
                Dim Pdocument As New PdfDocument
                ' The title carries the short date in the current culture, so two reports made on
                ' the same day get the same title.
                Pdocument.Info.Title = "Infome: " & titulo & " " & Now.ToShortDateString
                Pdocument.Info.Author = "PelbeTor"
                Pdocument.Info.Subject = asunto
                Pdocument.Info.Keywords = keywords
                ' gfx always draws on the newest page. Each page break below replaces it with the
                ' graphics of a freshly added page.
                Dim gfx As XGraphics = XGraphics.FromPdfPage(Pdocument.AddPage())
                ''PágIINA 1
                PdfFonts.Install()
                Dim tamaño_titulo As New XFont("Verdana", 16, XFontStyle.Bold)
                ' The centred title, the date and the program's own logo are placed through
                ' calculoPosicion. Unlike the rest of the page, they do not use the ypos cursor.
                gfx.DrawString("Informe", tamaño_titulo, XBrushes.Black, calculoPosicion(50, 120, 0, 0, 0, 0, 370), XStringFormats.Center)
                gfx.DrawString(Now.ToShortDateString.ToString, tamaño_titulo, XBrushes.Black, calculoPosicion(50, 100, 20, 0, 1, 0, 370), XStringFormats.Center)
                gfx.DrawImage(ToXImage(My.Resources.LogotipoPelbeTorPequeño), calculoPosicion(40, 80, 0, 0, 0, 0, 0))
                Dim Tamaño_texto As New XFont("Verdana", 14, XFontStyle.Bold)
                Dim tamaño_texto_nombre As New XFont("Verdana", 12, XFontStyle.Regular)
                Dim Tamaño_subtitulo As New XFont("Verdana", 11, XFontStyle.Bold)
                Dim tamaño_texto_dato As New XFont("Verdana", 10, XFontStyle.Italic)
                Dim tamaño_texto_unidades As New XFont("Verdana", 10, XFontStyle.Bold)
                Dim tamaño_texto_dato_pequeño As New XFont("Verdana", 10, XFontStyle.Regular)
                Dim tamaño_texto_dato_minusculo As New XFont("Verdana", 6, XFontStyle.Bold)
                cadena = "Nombre del proyecto: " & nombre_proyecto
                longitud_cadena = cadena.Length - inicio
                ' Here, and in every DrawString below, the 50 × 50 rectangle is only an anchor.
                ' With TopLeft alignment the text starts at its top-left corner.
                gfx.DrawString(cadena, Tamaño_texto, XBrushes.Black, New XRect(inicio, 94, 50, 50), XStringFormats.TopLeft)
                ' Six organisation lines are drawn from columns 3, 9, 5+4, 6+7, 12+10 and 11, each
                ' one 15 points lower. With the cursor starting at 114, they land at y = 129, 144
                ' and so on down to 204.
                If datosOrganizacion = True Then
                    cadena = tabla_organizacion_final.Rows(0).Item(3)
                    ypos = ypos + xpos
                    gfx.DrawString(cadena, tamaño_texto_dato, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                    cadena = tabla_organizacion_final.Rows(0).Item(9)
                    ypos = ypos + xpos
                    gfx.DrawString(cadena, tamaño_texto_dato, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                    cadena = tabla_organizacion_final.Rows(0).Item(5) & " " & tabla_organizacion_final.Rows(0).Item(4)
                    ypos = ypos + xpos
                    gfx.DrawString(cadena, tamaño_texto_dato, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                    cadena = tabla_organizacion_final.Rows(0).Item(6) & " " & tabla_organizacion_final.Rows(0).Item(7)
                    ypos = ypos + xpos
                    gfx.DrawString(cadena, tamaño_texto_dato, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                    cadena = tabla_organizacion_final.Rows(0).Item(12) & " " & tabla_organizacion_final.Rows(0).Item(10)
                    ypos = ypos + xpos
                    gfx.DrawString(cadena, tamaño_texto_dato, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                    cadena = tabla_organizacion_final.Rows(0).Item(11)
                    ypos = ypos + xpos
                    gfx.DrawString(cadena, tamaño_texto_dato, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                End If
                ' The organisation logo sits right of the organisation lines, at the 154 × 115
                ' pixels (115 × 86 points) that the Excel reports paste at F5.
                If logoempresa IsNot Nothing Then
                    ' The logo's top edge matches the first organisation line at y = 129 and
                    ' reaches down to y = 215. A logo that loaded is disposed even when logotipo
                    ' is off and it was not drawn.
                    If logotipo = True Then gfx.DrawImage(ToXImage(logoempresa), 400, 129, 115, 86)
                    logoempresa.Dispose()
                End If
                If nombre = True Then
                    ypos = ypos + xpos
                    cadena = "Usuario: "
                    gfx.DrawString(cadena, tamaño_texto_dato_minusculo, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                End If
                If nombre = True Then
                    cadena = tabla_organizacion.Rows(0).Item(5) & " " & tabla_organizacion.Rows(0).Item(6)
                    Dim inicio_alfinalizar As Integer = inicio + 35
                    ' The name's length minus one is kept for placing the phone and email further
                    ' along the same line. When nombre is off, this value is still 0, so those
                    ' items start at inicio + 12.
                    longitud_cadena_AscI = cadena.Length - 1
                    gfx.DrawString(cadena, tamaño_texto_dato_minusculo, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                End If
                ' Phone (user column 8), email (column 7) or both are drawn on the current line,
                ' after the name. When nombre is off, ypos has not moved, so they land on the line
                ' last used above. For a 9-character name, the length kept is 8, and 125 × 8 / 17
                ' ≈ 58.8. So x = 80 + 12 + 58.8 = 150.8, stored as 151 because the result goes
                ' into an Integer.
                If telefono = True And email = False Then
                    cadena = tabla_organizacion.Rows(0).Item(8)
                    Dim inicio_alfinalizar As Integer = inicio + 12 + 125 * longitud_cadena_AscI / 17
                    gfx.DrawString(cadena, tamaño_texto_dato_minusculo, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                End If
                If telefono = False Then
                    If email = True Then
                        cadena = tabla_organizacion.Rows(0).Item(7)
                        Dim inicio_alfinalizar As Integer = inicio + 12 + 125 * longitud_cadena_AscI / 17
                        gfx.DrawString(cadena, tamaño_texto_dato_minusculo, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                    End If
                End If
                If telefono = True Then
                    If email = True Then
                        cadena = tabla_organizacion.Rows(0).Item(8) & " " & tabla_organizacion.Rows(0).Item(7)
                        ' The column-8 and column-7 values are joined with one space and start at
                        ' the same x as a phone or email printed alone.
                        Dim inicio_alfinalizar As Integer = inicio + 12 + 125 * longitud_cadena_AscI / 17
                        gfx.DrawString(cadena, tamaño_texto_dato_minusculo, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                    End If
                End If
                If GRegresion = True Then
                    ypos = ypos + xpos
                    ' The regression image is drawn 430 points wide and (430 × 140) / 250 = 240.8
                    ' points tall. The cursor then moves down 15 × 17 = 255 points, which clears
                    ' the image with room to spare.
                    Dim imagenRegresion As XImage = ToXImage(rtImgaen)
                    Dim Ancho As Integer = 430
                    gfx.DrawImage(imagenRegresion, inicio, ypos, Ancho, (Ancho * 140) / 250)
                    ypos = ypos + xpos * 17
                Else
                    ypos = ypos + xpos
                End If
                ' In Visual Basic, comparing a String with Nothing treats Nothing as the empty
                ' string. So an empty title and a missing title both skip this line, and the same
                ' rule holds for asunto and keywords below.
                If titulo <> Nothing Then
                    cadena = "Objetivos:"
                    gfx.DrawString(cadena, tamaño_texto_nombre, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                    cadena = titulo
                    Dim inicio_alfinalizar As Integer = inicio + 65
                    gfx.DrawString(cadena, tamaño_texto_nombre, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                End If
                ' Importancia shares the cursor's current line when there is no Objetivos line.
                ' When both are present, it moves one line down so the two do not overlap.
                If asunto <> Nothing And titulo = Nothing Then
                    cadena = "Importancia:"
                    gfx.DrawString(cadena, tamaño_texto_nombre, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                    cadena = asunto
                    Dim inicio_alfinalizar As Integer = inicio + 85
                    gfx.DrawString(cadena, tamaño_texto_nombre, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                ElseIf asunto <> Nothing And titulo <> Nothing Then
                    ypos = ypos + xpos
                    cadena = "Importancia:"
                    gfx.DrawString(cadena, tamaño_texto_nombre, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                    cadena = asunto
                    Dim inicio_alfinalizar As Integer = inicio + 85
                    gfx.DrawString(cadena, tamaño_texto_nombre, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                End If
                ' Keywords go on a new line only if an Objetivos or Importancia line was drawn.
                ' Otherwise they take the current line themselves.
                If asunto <> Nothing Or titulo <> Nothing Then
                    If keywords <> Nothing Then
                        ypos = ypos + xpos
                        cadena = "Keywords:"
                        gfx.DrawString(cadena, tamaño_texto_nombre, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                        cadena = keywords
                        Dim inicio_alfinalizar As Integer = inicio + 65
                        gfx.DrawString(cadena, tamaño_texto_nombre, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                    End If
                ElseIf asunto = Nothing And titulo = Nothing Then
                    If keywords <> Nothing Then
                        cadena = "Keywords:"
                        gfx.DrawString(cadena, tamaño_texto_nombre, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                        cadena = keywords
                        Dim inicio_alfinalizar As Integer = inicio + 65
                        gfx.DrawString(cadena, tamaño_texto_nombre, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                    End If
                End If
                ' Two line heights separate the header from the results heading. This step happens
                ' even when every optional header line was skipped.
                ypos = ypos + xpos * 2
                cadena = "Resultados del experimento"
                gfx.DrawString(cadena, Tamaño_subtitulo, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                If CarExperimento = True Then
                    ' Only the first checked option in the order PGSE, STEBPP, DTSE, DTSEBPP is
                    ' printed. Each branch moves two lines down before writing the label and the
                    ' option's text.
                    If rbPGSE.Checked Then
                        ypos = ypos + xpos * 2
                        cadena = "Secuencia de pulsos: "
                        gfx.DrawString(cadena, tamaño_texto_unidades, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                        cadena = rbPGSE.Text
                        Dim inicio_alfinalizar As Integer = inicio + 125
                        gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                    ElseIf rbSTEBPP.Checked Then
                        ypos = ypos + xpos * 2
                        cadena = "Secuencia de pulsos: "
                        gfx.DrawString(cadena, tamaño_texto_unidades, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                        cadena = rbSTEBPP.Text
                        Dim inicio_alfinalizar As Integer = inicio + 125
                        gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                    ElseIf rbDTSE.Checked Then
                        ypos = ypos + xpos * 2
                        cadena = "Secuencia de pulsos: "
                        gfx.DrawString(cadena, tamaño_texto_unidades, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                        cadena = rbDTSE.Text
                        Dim inicio_alfinalizar As Integer = inicio + 125
                        gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                    ElseIf rbDTSEBPP.Checked Then
                        ypos = ypos + xpos * 2
                        cadena = "Secuencia de pulsos: "
                        gfx.DrawString(cadena, tamaño_texto_unidades, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                        cadena = rbDTSEBPP.Text
                        Dim inicio_alfinalizar As Integer = inicio + 125
                        gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                    End If

                    ' The gradient label is placed after whatever cadena holds at this point. If
                    ' no pulse option was checked, cadena still holds the results heading and ypos
                    ' has not moved, so the label lands on the heading's line.
                    longitud_cadena_AscI = cadena.Length - 1
                    ' For a 4-character pulse text, the length kept is 3, so the label starts at
                    ' 80 + 150 + 125 × 3 / 17 ≈ 252. "Seno" then starts 100 + 22 points further,
                    ' at about 374. "Rectangular" (length 10) starts at 252 + 100 + 73.5, stored
                    ' as 426.
                    If rbSeno.Checked Then
                        cadena = "Forma del gradiente: "
                        Dim inicio_alfinalizar As Integer = inicio + 150 + 125 * longitud_cadena_AscI / 17
                        gfx.DrawString(cadena, tamaño_texto_unidades, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                        cadena = "Seno"
                        longitud_cadena_AscI = cadena.Length - 1
                        inicio_alfinalizar = inicio_alfinalizar + 100 + 125 * longitud_cadena_AscI / 17
                        gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                    Else
                        cadena = "Forma del gradiente: "
                        Dim inicio_alfinalizar As Integer = inicio + 150 + 125 * longitud_cadena_AscI / 17
                        gfx.DrawString(cadena, tamaño_texto_unidades, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                        cadena = "Rectangular"
                        longitud_cadena_AscI = cadena.Length - 1
                        inicio_alfinalizar = inicio_alfinalizar + 100 + 125 * longitud_cadena_AscI / 17
                        gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                    End If
                End If

                ' These two widths start at -1 so that any point name is longer. The first width
                ' is the longest point name minus one, and it sets where the "Numero:" column
                ' starts on every row, so the columns line up.
                Dim Mayor_longitud_cadena_AscI As Integer = -1
                Dim Mayor_longitud_cadena_AscI_aux As Integer = -1
                Try
                    For Each fila As DataRow In odtPuntoscalculados.Rows
                        cadena = fila(0)
                        If Mayor_longitud_cadena_AscI < cadena.Length - 1 Then
                            Mayor_longitud_cadena_AscI = cadena.Length - 1
                        End If
                        Dim auxs As String() = CStr(fila(0)).Split(CType(" ", Char))
                        Dim auxs2 As String() = auxs(1).Split(CType("@", Char))
                        If Mayor_longitud_cadena_AscI_aux < auxs2(1).Length - 1 Then
                            Mayor_longitud_cadena_AscI_aux = cadena.Length - 1
                        End If
                    Next

                    If PMuestra = True Then
                        Dim m As Integer
                        For Each fila As DataRow In odtPuntoscalculados.Rows

                            ypos = ypos + xpos
                            ' The page-break check runs once per point, before its name line. The
                            ' six further lines of the same point follow on that page without
                            ' another check.
                            If ypos >= 774 Then
                                gfx = XGraphics.FromPdfPage(Pdocument.AddPage())
                                ypos = 50
                            End If

                            ' The integer before "@" is the point number m, and the text after it
                            ' is printed as the ppm value. A non-numeric m fails the conversion
                            ' and ends this section through the Catch.
                            Dim auxs As String() = CStr(fila(0)).Split(CType(" ", Char))
                            Dim auxs2 As String() = auxs(1).Split(CType("@", Char))
                            m = auxs2(0)

                            cadena = fila(0)
                            gfx.DrawString(cadena, tamaño_texto_unidades, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                            longitud_cadena_AscI = Mayor_longitud_cadena_AscI
                            cadena = "Numero:"
                            ' With a longest name of 12 characters, the width is 11, and 125 × 11
                            ' / 17 ≈ 80.9. So "Numero:" starts at 80 + 50 + 80.9 ≈ 211 on every
                            ' row, whatever the row's own name length.
                            Dim inicio_alfinalizar As Integer = inicio + 50 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                            longitud_cadena_AscI = cadena.Length - 1
                            cadena = CStr(m)
                            ' From here on, each item starts after the previous one. The previous
                            ' text's length minus one, times 125/17 (about 7.35 points per
                            ' character), is added to a fixed gap of 20 points.
                            inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                            longitud_cadena_AscI = cadena.Length - 1
                            cadena = "ppm:"
                            inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                            longitud_cadena_AscI = cadena.Length - 1
                            cadena = auxs2(1)
                            inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            ' Point numbers in the names are 1-based, while column 0 of odt_datos
                            ' holds them 0-based, hence m − 1. The first matching row gives a
                            ' 12-point colour square from column 5, and a point with no matching
                            ' row gets no square.
                            For j = 0 To odt_datos.Rows.Count - 1
                                If (m - 1) = odt_datos.Rows(j).Item(0) Then
                                    longitud_cadena_AscI = Mayor_longitud_cadena_AscI_aux
                                    inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                                    gfx.DrawRectangle(New XSolidBrush(selecciona_colorBrush(odt_datos.Rows(j).Item(5))), New XRect(inicio_alfinalizar, ypos, 12, 12))
                                    Exit For
                                End If
                            Next
                            ypos = ypos + xpos

                            ' The point's details follow in fixed columns at inicio, +150, +300
                            ' and, for the last item, +375. Two label rows each sit above a value
                            ' row: m, r, Núcleo take table columns 1 to 3, and δ, Δ, D16 take
                            ' columns 4, 5 and 8, with the temperature from the text box.
                            cadena = "m"
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                            inicio_alfinalizar = inicio + 150
                            cadena = "r"
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            inicio_alfinalizar = inicio_alfinalizar + 150
                            cadena = "Núcleo"
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            ypos = ypos + xpos

                            cadena = fila(1)
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                            inicio_alfinalizar = inicio + 150
                            cadena = fila(2)
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            inicio_alfinalizar = inicio_alfinalizar + 150
                            cadena = fila(3)
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            ypos = ypos + xpos

                            cadena = "δ"
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                            inicio_alfinalizar = inicio + 150
                            cadena = "Δ"
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            inicio_alfinalizar = inicio_alfinalizar + 150
                            cadena = "D16"
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            inicio_alfinalizar = inicio_alfinalizar + 75
                            cadena = "Temperatura K"
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            ypos = ypos + xpos

                            cadena = fila(4)
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio, ypos, 50, 50), XStringFormats.TopLeft)
                            inicio_alfinalizar = inicio + 150
                            cadena = fila(5)
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            inicio_alfinalizar = inicio_alfinalizar + 150
                            cadena = fila(8)
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            inicio_alfinalizar = inicio_alfinalizar + 75
                            cadena = txtTemp_muestra.Text
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                        Next
                    End If
                Catch ex As Exception
                End Try

                Try
                    ' The standard's diffusion value is printed as the combo box's text,
                    ' unchanged, followed by its unit.
                    If PPatron = True Then
                        ypos = ypos + xpos * 2
                        If ypos >= 774 Then
                            gfx = XGraphics.FromPdfPage(Pdocument.AddPage())
                            ypos = 50
                        End If
                        cadena = "Parámetros del patrón:"
                        Dim inicio_alfinalizar As Integer = inicio
                        gfx.DrawString(cadena, tamaño_texto_unidades, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                        longitud_cadena_AscI = cadena.Length - 1
                        cadena = "D: " & cbxD.Text
                        inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                        gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                        longitud_cadena_AscI = cadena.Length - 1
                        cadena = "10(-9)m2s(-1)"
                        inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                        gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                    End If
                    ' The fluid's name, temperature and viscosity share one line. The items after
                    ' labels that end in a space move 10 points left, and the following labels
                    ' move 10 points right, which keeps the gaps even.
                    If FViscoso = True Then
                        ypos = ypos + xpos * 2
                        If ypos >= 774 Then
                            gfx = XGraphics.FromPdfPage(Pdocument.AddPage())
                            ypos = 50
                        End If
                        cadena = "Propiedades del fluido viscoso"
                        Dim inicio_alfinalizar As Integer = inicio
                        gfx.DrawString(cadena, tamaño_texto_unidades, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                        ypos = ypos + xpos
                        cadena = "Nombre: " & cbxFluido.Text
                        inicio_alfinalizar = inicio
                        gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                        longitud_cadena_AscI = cadena.Length - 1

                        cadena = "Temperatura (K): "
                        inicio_alfinalizar = inicio_alfinalizar + 1 + 125 * longitud_cadena_AscI / 17
                        gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                        longitud_cadena_AscI = cadena.Length - 1
                        cadena = txtTemperatura.Text
                        inicio_alfinalizar = inicio_alfinalizar - 10 + 125 * longitud_cadena_AscI / 17
                        gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                        longitud_cadena_AscI = cadena.Length - 1
                        cadena = "Viscosidad: "
                        inicio_alfinalizar = inicio_alfinalizar + 10 + 125 * longitud_cadena_AscI / 17
                        gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                        longitud_cadena_AscI = cadena.Length - 1
                        cadena = txtViscosidad.Text
                        inicio_alfinalizar = inicio_alfinalizar - 10 + 125 * longitud_cadena_AscI / 17
                        gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                    End If
                Catch ex As Exception
                End Try
                Try
                    ' The n-th row of odtD_calculado is paired with the n-th point, so both tables
                    ' must list points in the same order. If odtD_calculado is shorter, indexing
                    ' it throws and the remaining points are left out without a message.
                    If Difusion = True Then
                        ypos = ypos + xpos * 2
                        If ypos >= 774 Then
                            gfx = XGraphics.FromPdfPage(Pdocument.AddPage())
                            ypos = 50
                        End If
                        cadena = "Difusión"
                        Dim inicio_alfinalizar As Integer = inicio
                        gfx.DrawString(cadena, Tamaño_subtitulo, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                        Dim n As Integer = 0
                        For Each fila As DataRow In odtPuntoscalculados.Rows
                            ' The first point skips the page check and always goes on the current
                            ' page. Every later point checks before its name line.
                            If n = 0 Then
                                ypos = ypos + xpos
                            Else
                                ypos = ypos + xpos
                                If ypos >= 774 Then
                                    gfx = XGraphics.FromPdfPage(Pdocument.AddPage())
                                    ypos = 50
                                End If
                            End If
                            cadena = fila(0)
                            inicio_alfinalizar = inicio
                            gfx.DrawString(cadena, tamaño_texto_unidades, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            ypos = ypos + xpos
                            cadena = "fcorrector:"
                            inicio_alfinalizar = inicio
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            longitud_cadena_AscI = cadena.Length - 1

                            ' Column 1 is printed as the correction factor and column 2 as the
                            ' diffusion value. Each value is placed after the previous text, using
                            ' the same 125/17 spacing per character.
                            cadena = odtD_calculado.Rows(n).Item(1)
                            inicio_alfinalizar = inicio_alfinalizar + 1 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            longitud_cadena_AscI = cadena.Length - 1

                            cadena = "Difusión: "
                            inicio_alfinalizar = inicio_alfinalizar + 1 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            longitud_cadena_AscI = cadena.Length - 1
                            cadena = odtD_calculado.Rows(n).Item(2)
                            inicio_alfinalizar = inicio_alfinalizar + 1 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            longitud_cadena_AscI = cadena.Length - 1
                            cadena = "10(-9)m2s(-1)"
                            inicio_alfinalizar = inicio_alfinalizar + 1 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            n = n + 1
                        Next
                    End If

                Catch ex As Exception

                End Try
                Try
                    If FTamaño = True Then
                        ypos = ypos + xpos * 2
                        If ypos >= 774 Then
                            gfx = XGraphics.FromPdfPage(Pdocument.AddPage())
                            ypos = 50
                        End If
                        cadena = "Forma y tamaño molecular"
                        Dim inicio_alfinalizar As Integer = inicio
                        gfx.DrawString(cadena, Tamaño_subtitulo, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                        Dim n As Integer = 0
                        For Each fila As DataRow In odtPuntoscalculados.Rows
                            If n = 0 Then
                                ypos = ypos + xpos
                            Else
                                ypos = ypos + xpos

                                If ypos >= 774 Then
                                    gfx = XGraphics.FromPdfPage(Pdocument.AddPage())
                                    ypos = 50
                                End If
                            End If
                            cadena = fila(0)
                            inicio_alfinalizar = inicio
                            gfx.DrawString(cadena, tamaño_texto_unidades, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            ypos = ypos + xpos

                            cadena = "Esfera:"
                            inicio_alfinalizar = inicio
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            Dim nwviscosidad As Double
                            ' Unless a viscosity was typed in by hand, it is computed from
                            ' coefficients A to D at the temperature in txtTemperatura, with T in
                            ' the formulas below.
                            If bl_txtViscosidadManual = False Then

                                ' Type 2 uses the exponent A + B/T + C·T + D·T², and the Else
                                ' branch handles type 1 (A + B/T) and type 0 (A·T^B). The base
                                ' setting picks 10^p or e^p, and the result is multiplied by 10⁻³.
                                ' For example, type 1 with base decimal, A = −2, B = 600 and T =
                                ' 300 gives p = 0, so the viscosity is 0.001.
                                If tipoEcuacionViscosidad = 2 Then
                                    If tipoEcuacionViscosidad = 2 Then
                                        If tipoBaseViscosidad = "Base decimal" Then
                                            Dim potencia As Double = Me.coeficienteA + Me.coeficienteB / CType(Me.txtTemperatura.Text, Double) + Me.coeficienteC * CType(Me.txtTemperatura.Text, Double) + Me.coeficienteD * Math.Pow(CType(Me.txtTemperatura.Text, Double), 2)
                                            nwviscosidad = Math.Pow(10, potencia) * Math.Pow(10, -3)
                                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                            Dim potencia As Double = Me.coeficienteA + Me.coeficienteB / CType(Me.txtTemperatura.Text, Double) + Me.coeficienteC * CType(Me.txtTemperatura.Text, Double) + Me.coeficienteD * Math.Pow(CType(Me.txtTemperatura.Text, Double), 2)
                                            nwviscosidad = Math.Pow(2.718281828459045, potencia) * Math.Pow(10, -3)
                                        End If
                                    ElseIf tipoEcuacionViscosidad = 1 Then
                                        If tipoBaseViscosidad = "Base decimal" Then
                                            Dim potencia As Double = Me.coeficienteA + Me.coeficienteB / CType(Me.txtTemperatura.Text, Double)
                                            nwviscosidad = Math.Pow(10, potencia) * Math.Pow(10, -3)
                                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                            Dim potencia As Double = Me.coeficienteA + Me.coeficienteB / CType(Me.txtTemperatura.Text, Double)
                                            nwviscosidad = Math.Pow(2.718281828459045, potencia) * Math.Pow(10, -3)
                                        End If
                                    ElseIf tipoEcuacionViscosidad = 0 Then
                                        If tipoBaseViscosidad = "Base decimal" Then
                                            Dim potencia As Double = Me.coeficienteA * Math.Pow(CType(Me.txtTemperatura.Text, Double), Me.coeficienteB)
                                            nwviscosidad = Math.Pow(10, potencia) * Math.Pow(10, -3)
                                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                            Dim potencia As Double = Me.coeficienteA * Math.Pow(CType(Me.txtTemperatura.Text, Double), Me.coeficienteB)
                                            nwviscosidad = Math.Pow(2.718281828459045, potencia) * Math.Pow(10, -3)
                                        End If
                                    End If
                                Else
                                    If tipoEcuacionViscosidad = 1 Then
                                        If tipoBaseViscosidad = "Base decimal" Then
                                            Dim potencia As Double = Me.coeficienteA + Me.coeficienteB / CType(Me.txtTemperatura.Text, Double)
                                            nwviscosidad = Math.Pow(10, potencia) * Math.Pow(10, -3)
                                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                            Dim potencia As Double = Me.coeficienteA + Me.coeficienteB / CType(Me.txtTemperatura.Text, Double)
                                            nwviscosidad = Math.Pow(2.718281828459045, potencia) * Math.Pow(10, -3)
                                        End If
                                    ElseIf tipoEcuacionViscosidad = 0 Then
                                        If tipoBaseViscosidad = "Base decimal" Then
                                            Dim potencia As Double = Me.coeficienteA * Math.Pow(CType(Me.txtTemperatura.Text, Double), Me.coeficienteB)
                                            nwviscosidad = Math.Pow(10, potencia) * Math.Pow(10, -3)
                                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                            Dim potencia As Double = Me.coeficienteA * Math.Pow(CType(Me.txtTemperatura.Text, Double), Me.coeficienteB)
                                            nwviscosidad = Math.Pow(2.718281828459045, potencia) * Math.Pow(10, -3)
                                        End If
                                    End If
                                End If
                            Else
                                ' A hand-entered viscosity is converted from the text box using
                                ' the current culture.
                                nwviscosidad = txtViscosidad.Text
                            End If
                            Dim factorForma As Double
                            ' Column 0 of odtDFormas holds entries separated by "#", and its first
                            ' part is compared with the trimmed point name. The last matching row
                            ' wins, and its column 5 gives the shape factor.
                            For i = 0 To odtDFormas.Rows.Count - 1
                                Dim elementos As String() = CStr(odtDFormas.Rows(i).Item(0)).Split(CChar("#"))
                                If Trim(fila(0)) = Trim(elementos(0)) Then
                                    factorForma = odtDFormas.Rows(i).Item(5)
                                End If
                            Next
                            ' The sphere value is factorForma / (factorC · π · η) × 10¹⁰.
                            ' Formatting with "Standard" and reading it back with CDbl rounds it
                            ' to two decimals, so 1.2345 becomes 1.23. All later values are
                            ' rounded the same way.
                            Dim nw_D_esfera As Double = CDbl(Format(factorForma / (factorC * 3.141592653589793 * nwviscosidad) * Math.Pow(10, 10), "Standard"))
                            'Este cálculo es si es elipsoide
                            Dim txtP_elipso As Double


                            ' txtP is read as es-ES (comma as decimal separator) and written back
                            ' in the current culture on every row. The CType reads below use the
                            ' current culture. A point left by that write-back is read as the
                            ' decimal mark, as the box's Validating handler turns it into a comma,
                            ' so the value stays the same from row to row in any culture.
                            txtP.Text = Convert.ToDouble(txtP.Text.Replace(".", ","), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES"))
                            ' This is the cylinder correction for axial ratio P: (2P²/3)^(1/3) /
                            ' (ln P + P4), with P4 = 0.312 + 0.565/P + 0.1/P². For P = 2, P4 =
                            ' 0.6195, and 1.3867 / (0.6931 + 0.6195) ≈ 1.0565.
                            Dim P4 = 0.312 + 0.565 / CType(txtP.Text, Double) + 0.1 / Math.Pow(CType(txtP.Text, Double), 2)
                            txtP_elipso = Math.Pow((2 * Math.Pow(CType(txtP.Text, Double), 2)) / 3, 1 / 3)
                            txtP_elipso = txtP_elipso / (Math.Log(CType(txtP.Text, Double)) + P4)

                            ' The cylinder value divides by that correction as well. So for P = 2,
                            ' the result is the sphere formula divided by about 1.0565.
                            Dim nw_D_elip As Double = CDbl(Format(factorForma / (txtP_elipso * factorC * 3.141592653589793 * nwviscosidad) * Math.Pow(10, 10), "Standard"))
                            ' One axis is (2D³ / (3P))^(1/3), and the other axis, computed next,
                            ' is P times it. For D = 2 and P = 2, that gives (16/6)^(1/3) ≈ 1.39
                            ' and then 2.78.
                            Dim caxis As Double = CDbl(Format(Math.Pow((2 * Math.Pow(nw_D_elip, 3)) / (3 * CType(txtP.Text, Double)), 1 / 3), "Standard"))
                            'Fin elipsoide
                            'Contunia cilindroide
                            Dim aaxis As Double = CDbl(Format(CType(txtP.Text, Double) * caxis, "Standard"))
                            'Fin cilindroide

                            'Empieza elipsoide
                            Dim a, b, aQ As Double

                            ' txtQ gets the same es-ES round trip as txtP on every row. Q ≥ 1 uses
                            ' an arctangent in the shape term and divides by Q^(1/3). Q < 1 uses
                            ' ln((1 + √(1 − Q²)) / Q) and divides by Q^(2/3). The second axis aQ
                            ' is Q times the first in both cases.
                            txtQ.Text = Convert.ToDouble(txtQ.Text.Replace(".", ","), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES"))
                            If CType(txtQ.Text, Double) >= 1 Then
                                b = Math.Sqrt(Math.Pow(CType(txtQ.Text, Double), 2) - 1)
                                b = b / (Math.Pow(CType(txtQ.Text, Double), 2 / 3) * Math.Atan(Math.Sqrt(Math.Pow(CType(txtQ.Text, Double), 2) - 1)))
                                a = CDbl(Format((CDbl(Format(factorForma / (b * factorC * 3.141592653589793 * nwviscosidad) * Math.Pow(10, 10), "Standard")) / Math.Pow(CType(txtQ.Text, Double), 1 / 3)), "Standard"))
                                aQ = CDbl(Format(CType(txtQ.Text, Double) * a, "Standard"))
                            Else
                                b = Math.Sqrt(1 - Math.Pow(CType(txtQ.Text, Double), 2))
                                b = b / (Math.Pow(CType(txtQ.Text, Double), 2 / 3) * (Math.Log((1 + Math.Sqrt(1 - Math.Pow(CType(txtQ.Text, Double), 2))) / (CType(txtQ.Text, Double)))))
                                a = CDbl(Format((CDbl(Format(factorForma / (b * factorC * 3.141592653589793 * nwviscosidad) * Math.Pow(10, 10), "Standard")) / Math.Pow(CType(txtQ.Text, Double), 2 / 3)), "Standard"))
                                aQ = CDbl(Format(CType(txtQ.Text, Double) * a, "Standard"))
                            End If


                            ' At this point inicio_alfinalizar is still inicio and cadena is
                            ' "Esfera:" (length 7, kept as 6). So the sphere value starts at 80 +
                            ' 1 + 125 × 6 / 17 ≈ 125.
                            longitud_cadena_AscI = cadena.Length - 1
                            ' Assigning the Double to cadena converts it with the current culture,
                            ' so the decimal mark follows the machine's settings.
                            cadena = nw_D_esfera
                            inicio_alfinalizar = inicio_alfinalizar + 1 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)



                            ypos = ypos + xpos
                            If ypos >= 774 Then
                                gfx = XGraphics.FromPdfPage(Pdocument.AddPage())
                                ypos = 50
                            End If

                            cadena = "Cilindro"
                            inicio_alfinalizar = inicio
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                            ypos = ypos + xpos
                            cadena = "P: "
                            inicio_alfinalizar = inicio
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            longitud_cadena_AscI = cadena.Length - 1

                            ' P is printed after the same es-ES conversion used in the
                            ' calculation, so the printed value matches the one the axes came
                            ' from.
                            cadena = Convert.ToDouble(txtP.Text.Replace(".", ","), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES"))
                            inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                            longitud_cadena_AscI = cadena.Length - 1
                            cadena = "a:"
                            inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                            longitud_cadena_AscI = cadena.Length - 1
                            cadena = aaxis
                            inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                            longitud_cadena_AscI = cadena.Length - 1
                            cadena = "b:"
                            ' The "b:" label uses a 10-point gap instead of 20 after the a value,
                            ' and the Elipsoide row below uses the same 10-point step before its a
                            ' value.
                            inicio_alfinalizar = inicio_alfinalizar + 10 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                            longitud_cadena_AscI = cadena.Length - 1
                            cadena = caxis
                            inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                            ypos = ypos + xpos
                            If ypos >= 774 Then
                                gfx = XGraphics.FromPdfPage(Pdocument.AddPage())
                                ypos = 50
                            End If


                            cadena = "Elipsoide"
                            inicio_alfinalizar = inicio
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            ypos = ypos + xpos
                            cadena = "Q: "
                            inicio_alfinalizar = inicio
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            longitud_cadena_AscI = cadena.Length - 1

                            cadena = Convert.ToDouble(txtQ.Text.Replace(".", ","), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES"))
                            inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                            longitud_cadena_AscI = cadena.Length - 1
                            cadena = "a:"
                            inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                            longitud_cadena_AscI = cadena.Length - 1
                            ' The ellipsoid's own a and b (aQ), as the window shows them.
                            cadena = a
                            inicio_alfinalizar = inicio_alfinalizar + 10 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                            longitud_cadena_AscI = cadena.Length - 1
                            cadena = "b:"
                            inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)

                            longitud_cadena_AscI = cadena.Length - 1
                            cadena = aQ
                            inicio_alfinalizar = inicio_alfinalizar + 20 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                        Next
                    End If
                Catch ex As Exception

                End Try

                Try
                    ' This widest width carries over from the earlier scan of point names and
                    ' grows if any column-1 value is longer. It then spaces the m, n and r
                    ' columns, and the G2 and Ln(I/Io) columns, of every adjusted point.
                    If Pajustados = True Then
                        ypos = ypos + xpos * 2
                        If ypos >= 774 Then
                            gfx = XGraphics.FromPdfPage(Pdocument.AddPage())
                            ypos = 50
                        End If
                        cadena = "Puntos ajustados en el proyecto"
                        Dim inicio_alfinalizar As Integer = inicio
                        gfx.DrawString(cadena, Tamaño_subtitulo, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                        For Each fila As DataRow In odtPuntoscalculados.Rows
                            cadena = fila(1)
                            If Mayor_longitud_cadena_AscI < cadena.Length - 1 Then
                                Mayor_longitud_cadena_AscI = cadena.Length - 1
                            End If
                        Next
                        ' These points come from odt_puntos, not odtPuntoscalculados. Each name is
                        ' parsed for its number in the same way as before, and the number is then
                        ' matched against column 0 of odt_datos as n − 1.
                        For Each fila As DataRow In odt_puntos.Rows
                            Dim nombrePunto As String = fila(0)
                            Dim auxs As String() = nombrePunto.Split(CType(" ", Char))
                            Dim auxs2 As String() = auxs(1).Split(CType("@", Char))
                            Dim n As Integer = auxs2(0)
                            ypos = ypos + xpos
                            If ypos >= 774 Then
                                gfx = XGraphics.FromPdfPage(Pdocument.AddPage())
                                ypos = 50
                            End If
                            cadena = nombrePunto
                            inicio_alfinalizar = inicio
                            gfx.DrawString(cadena, tamaño_texto_unidades, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            ypos = ypos + xpos
                            cadena = "m: "
                            inicio_alfinalizar = inicio
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            longitud_cadena_AscI = Mayor_longitud_cadena_AscI
                            cadena = "n:"
                            inicio_alfinalizar = inicio_alfinalizar + 10 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            longitud_cadena_AscI = Mayor_longitud_cadena_AscI
                            cadena = "r:"
                            inicio_alfinalizar = inicio_alfinalizar + 10 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            ypos = ypos + xpos
                            cadena = fila(1)
                            inicio_alfinalizar = inicio
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            longitud_cadena_AscI = Mayor_longitud_cadena_AscI
                            cadena = fila(2)
                            inicio_alfinalizar = inicio_alfinalizar + 10 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            longitud_cadena_AscI = Mayor_longitud_cadena_AscI
                            cadena = fila(3)
                            inicio_alfinalizar = inicio_alfinalizar + 10 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            ypos = ypos + xpos
                            If ypos >= 774 Then
                                gfx = XGraphics.FromPdfPage(Pdocument.AddPage())
                                ypos = 50
                            End If
                            cadena = "G2"
                            inicio_alfinalizar = inicio
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            longitud_cadena_AscI = Mayor_longitud_cadena_AscI
                            cadena = "Ln(I/Io)"
                            inicio_alfinalizar = inicio_alfinalizar + 10 + 125 * longitud_cadena_AscI / 17
                            gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                            ' Every odt_datos row of this point adds a line with column 1 under G2
                            ' and column 4 under Ln(I/Io). Each line checks for a page break
                            ' first, so long point lists continue on new pages.
                            For Each fila2 As DataRow In odt_datos.Rows
                                If (fila2.Item(0) = n - 1) Then
                                    ypos = ypos + xpos
                                    If ypos >= 774 Then
                                        gfx = XGraphics.FromPdfPage(Pdocument.AddPage())
                                        ypos = 50
                                    End If
                                    cadena = fila2.Item(1)
                                    inicio_alfinalizar = inicio
                                    gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                                    longitud_cadena_AscI = Mayor_longitud_cadena_AscI
                                    cadena = fila2.Item(4)
                                    inicio_alfinalizar = inicio_alfinalizar + 10 + 125 * longitud_cadena_AscI / 17
                                    gfx.DrawString(cadena, tamaño_texto_dato_pequeño, XBrushes.Black, New XRect(inicio_alfinalizar, ypos, 50, 50), XStringFormats.TopLeft)
                                End If
                            Next
                        Next
                    End If


                Catch ex As Exception
                    ' Unlike the other sections, an error here is passed on to the outer Catch.
                    ' The document is then not saved and the viewer does not open.
                    Throw
                End Try
                ' Visual Basic strings have no escape sequences, so \\ here is two backslashes.
                ' LegacyEnvironment makes the TEMP folder in the program folder. The fixed name means
                ' each report overwrites the previous one, and saving throws if the file is held
                ' open elsewhere, which ends in the outer Catch.
                Dim Ruta As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\\TEMP\\doctemp.pdf"

                'Fin Para crear el documento
                Pdocument.Save(Ruta)

                ' The viewer is shown without blocking and as a form owned by this one, so it
                ' stays in front of this form and closes with it.
                Dim verpdf As New visorPDF()
                verpdf.StartPosition = FormStartPosition.CenterScreen
                Me.AddOwnedForm(verpdf)
                verpdf.Show()
            Catch ex As Exception
                ' Any error that reaches this point, such as a missing database row, a failed save
                ' or a rethrown adjusted-points error, is shown with the title "Información", and
                ' no viewer is opened.
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Using

    End Sub
#End Region
#End Region
End Class
