' Builds two exports of the fitted graph: a one-page PDF cover drawn with PdfSharp, and an EPS
' file written line by line in PostScript. The PDF path starts at the menu item, which only opens
' an owned options form. Imprimir_PFD is public and takes the chosen options. It reads the current
' user's row and that user's organization row, places text with calculoPosicion, saves to a fixed
' temp path and opens an owned viewer form. The PostScript path asks for a file name and writes a
' header, procedure definitions, the axes, a legend, and one line with markers per row ticked in
' the Mostrar column of dgvPuntos, taking colours from odtDatos through selecciona_color and
' markers from dgvDatos. It switches the thread culture to en-US while writing numbers and
' restores it in Finally.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Partial Public Class ajusteGrafica
    Inherits StudioForm

    ''' <summary>
    ''' Any error raised while creating or showing the options form is shown in a message box
    ''' instead of propagating. The form is shown modeless and owned by this form, so WinForms
    ''' minimizes and closes it together with this one.
    ''' </summary>
    Private Sub APDFToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles APDFToolStripMenuItem.Click
        Try
            Dim oinformeGraficapdf As New opcionesInformeGraficapdf
            oinformeGraficapdf.StartPosition = FormStartPosition.CenterScreen
            Me.AddOwnedForm(oinformeGraficapdf)
            oinformeGraficapdf.Show()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' titulo, asunto and keywords go only into the PDF metadata, not onto the page. The
    ''' organization block is drawn only when datosOrganizacion is True, and any exception here
    ''' reaches the caller.
    ''' </summary>
    Public Sub Imprimir_PFD(datosOrganizacion As Boolean, logotipo As Boolean, nombre As Boolean, telefono As Boolean,
                            email As Boolean, titulo As String, asunto As String, keywords As String)

        ' Column and spacing of the cover text, in points from the top-left corner of the page.
        Dim espaciamiento As Integer = 15
        Dim x_texto As Integer = 100
        Dim y_texto As Integer = 114
        Dim cadena_texto As String
        Dim odtOrganziacion = New DataTable
        Dim odtUsuario = New DataTable
        ' Rows(0) is read without a check, so the user table and the organization table must each
        ' return at least one row. Column 1 of the user row is the organization id passed to the
        ' second query.
        odtUsuario = solicitudesBBDD.Cargar_Usuario_where_idUsuario(id_usuario)

        odtOrganziacion = solicitudesBBDD.Cargar_Organziaion_where_idOrganziacion(odtUsuario.Rows(0)(1))
        'crear pdf
        Dim pdf As PdfDocument = New PdfDocument()
        ' The title joins the given text with today's date, in the current culture's short format.
        pdf.Info.Title = "Infome: " & titulo & " " & Now.ToShortDateString
        pdf.Info.Author = "PelbeTor"
        pdf.Info.Subject = asunto
        pdf.Info.Keywords = keywords
        '##  Portada
        Dim page As PdfSharp.Pdf.PdfPage = pdf.AddPage
        Dim gfx As XGraphics = XGraphics.FromPdfPage(page)


        ' Runs before the first XFont is built, so whatever it sets up is in place when the
        ' Verdana fonts are created below.
        PdfFonts.Install()
        Dim fuente As XFont = New XFont("Verdana", 16, XFontStyle.Bold)

        ' The heading is centred on the point (470, 50): X = 120 + 350 and Y = 50, with no steps
        ' taken.
        gfx.DrawString("Informe", fuente, XBrushes.Black, calculoPosicion(50, 120, 0, 0, 0, 0, 350), XStringFormats.Center)
        ' One vertical step of 20 puts the date 20 points under the heading, and its X is 450
        ' because mH here is 100.
        gfx.DrawString(Now.ToShortDateString.ToString, fuente, XBrushes.Black, calculoPosicion(50, 100, 20, 0, 1, 0, 350), XStringFormats.Center)
        ' The logo's top-left corner is placed at (100, 40).
        gfx.DrawImage(ToXImage(My.Resources.LogotipoPelbeTorPequeño), calculoPosicion(40, 100, 0, 0, 0, 0, 0))

        Dim fuente_datos As XFont = New XFont("Verdana", 14, XFontStyle.Bold)
        Dim fuente_datos_sencillo As XFont = New XFont("Verdana", 10, XFontStyle.Italic)
        '%% Nombre del proyecto    
        cadena_texto = "Nombre del proyecto: 120jm56cg1"
        cadena_texto = "Nombre del proyecto: " & tstb_NombreProyecto.Text
        Dim numlineas As Integer = cadena_texto.Length - x_texto
        ' With TopLeft alignment the text starts at the rectangle's corner, (100, 94), which is 20
        ' points above where the first organization line lands.
        gfx.DrawString(cadena_texto, fuente_datos, XBrushes.Black, New XRect(x_texto, 94, 50, 50), XStringFormats.TopLeft)


        '%% Datos de la organziacion    
        If datosOrganizacion Then
            '%% Nombre de la organziacion
            cadena_texto = odtOrganziacion.Rows(0)(3)
            ' Each line advances y_texto before drawing, so the name sits at 114 + 15 = 129 and
            ' the sixth line, the phone, at 204.
            y_texto += espaciamiento
            gfx.DrawString(cadena_texto, fuente_datos_sencillo, XBrushes.Black, New XRect(x_texto, y_texto, 50, 50), XStringFormats.TopLeft)
            '%% Email
            cadena_texto = odtOrganziacion.Rows(0)(9)
            y_texto += espaciamiento
            gfx.DrawString(cadena_texto, fuente_datos_sencillo, XBrushes.Black, New XRect(x_texto, y_texto, 50, 50), XStringFormats.TopLeft)
            '%% Direccion
            cadena_texto = odtOrganziacion.Rows(0)(5) & " " & odtOrganziacion.Rows(0)(4)
            y_texto += espaciamiento
            gfx.DrawString(cadena_texto, fuente_datos_sencillo, XBrushes.Black, New XRect(x_texto, y_texto, 50, 50), XStringFormats.TopLeft)
            '%% Localidad
            cadena_texto = odtOrganziacion.Rows(0)(6) & " " & odtOrganziacion.Rows(0)(7)
            y_texto += espaciamiento
            gfx.DrawString(cadena_texto, fuente_datos_sencillo, XBrushes.Black, New XRect(x_texto, y_texto, 50, 50), XStringFormats.TopLeft)
            '%% Pais
            cadena_texto = odtOrganziacion.Rows(0)(12) & " " & odtOrganziacion.Rows(0)(10)
            y_texto += espaciamiento
            gfx.DrawString(cadena_texto, fuente_datos_sencillo, XBrushes.Black, New XRect(x_texto, y_texto, 50, 50), XStringFormats.TopLeft)
            '%% telefono
            cadena_texto = odtOrganziacion.Rows(0)(11)
            y_texto += espaciamiento
            gfx.DrawString(cadena_texto, fuente_datos_sencillo, XBrushes.Black, New XRect(x_texto, y_texto, 50, 50), XStringFormats.TopLeft)
        End If


        ' Saved as the other reports are, to TEMP\doctemp.pdf beside the program, and shown in the
        ' report viewer, which opens it with the program associated with .pdf.
        Dim pdfNombre As String = Path.Combine(Application.StartupPath, "TEMP", "doctemp.pdf")
        ' Save creates the file with FileMode.Create, so each export replaces the previous
        ' doctemp.pdf. The TEMP folder must already exist next to the program.
        pdf.Save(pdfNombre)
        '  ## guardar y abrir
        Dim verpdf As New visorPDF()
        verpdf.StartPosition = FormStartPosition.CenterScreen
        Me.AddOwnedForm(verpdf)
        ' The viewer is shown only after Save has returned, so the file it opens is complete.
        verpdf.Show()
    End Sub

    ''' <summary>
    ''' Returns a margin plus a number of equal steps on each axis: X = mH + nH*dH + modo and Y = mV
    ''' + nV*dV. For example, (50, 100, 20, 0, 1, 0, 350) gives X = 100 + 0 + 350 = 450 and Y = 50 +
    ''' 1*20 = 70.
    ''' </summary>
    Private Function calculoPosicion(mV As Integer, mH As Integer, dV As Integer, dH As Integer, nV As Integer, nH As Integer, modo As Integer) As XPoint
        Dim punto As New PdfSharp.Drawing.XPoint
        punto.X = mH + (nH * dH)
        punto.Y = mV + (nV * dV)
        punto.X = punto.X + modo
        Return punto
    End Function

    ''' <summary>
    ''' Writes an EPS graph in this order: fixed axes, then a legend square and label for each
    ''' ticked row, then, inside a clip, one line and its markers for each ticked row. Choosing
    ''' Cancel writes nothing, and an existing file is overwritten.
    ''' </summary>
    Private Sub APostScriptToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles APostScriptToolStripMenuItem.Click

        ' Kept so the ramp box is read in the caller's culture after the switch to en-US below,
        ' and so the Finally block puts that culture back even when writing the file throws.
        Dim temp As CultureInfo = Thread.CurrentThread.CurrentCulture

        ' The Try has no Catch, so errors from the dialog, the writer or the row parsing reach the
        ' caller, while Finally still restores the culture.
        Try

            ' sfdExcel is shared with other exports, so its extension, filter and title are set
            ' again each time before it is shown.
            sfdExcel.DefaultExt = "*.ps"
            sfdExcel.Filter = "PostScript  | *.ps"
            sfdExcel.Title = "Guarde el archivo ps"
            sfdExcel.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            Dim resultadosdf As DialogResult = sfdExcel.ShowDialog


            If resultadosdf <> DialogResult.Cancel Then
                Dim ruta As String = sfdExcel.FileName

                ' The Using block disposes the writer, which flushes and closes the file, even
                ' when an exception leaves the block early.
                Using writer As StreamWriter = New StreamWriter(ruta)
                    Dim ncolor As Double
                    Dim rColor As Double
                    Dim gColor As Double
                    Dim bColor As Double

                    ' cabezera,            
                    writer.WriteLine("%!PS-Adobe-3.0 EPSF-3.0")
                    writer.WriteLine("%%BoundingBox: 40 80 550 580") ' utilizadao por programas para colocar el ps en otros documentos
                    writer.WriteLine("%%Title: " & tstb_NombreProyecto.Text)
                    writer.WriteLine("%%Creator: Juan Pérez Gómez - autor@correo.example")
                    writer.WriteLine("%%CreationDate: " & Now.ToShortDateString)
                    writer.WriteLine("%%EndComments")
                    writer.WriteLine("")
                    '##  Definiciones
                    ' Conversión de pulgadas a "puntos" (1/72th pulgadas)
                    writer.WriteLine("/inch {72 mul} def")
                    ' Abreviaturas para funciones utilizadas comúnmente
                    ' Moverse a un punto absoluto (versión más corta)
                    writer.WriteLine("/Pa { moveto } def")
                    ' Moverse a un punto relativo
                    writer.WriteLine("/Pr { rmoveto } def")
                    ' Poned un círculo donde estáis
                    writer.WriteLine("/Pl { 12 0 360 arc gsave 1 setgray fill grestore stroke } def")
                    ' Unir con una línea desde donde estáis
                    writer.WriteLine("/Pd { rlineto } def")
                    ' Unir con una línea a un punto
                    writer.WriteLine("/Lt { lineto } def")
                    ' Siguiente posición horizontal (+2 puntos)
                    writer.WriteLine("/Pdr { currentpoint pop 2 add } def")
                    ' Trazar y volver al punto actual
                    writer.WriteLine("/Draw { currentpoint stroke moveto } def")
                    ' Mostrar y recoger
                    writer.WriteLine("/Np { grestore gsave showpage grestore } def")
                    ' Clip
                    writer.WriteLine("/Clip { /Cury exch def /Curx exch def /Clly exch def /Cllx exch def grestore gsave newpath Cllx Clly moveto Curx Clly lineto Curx Cury lineto Cllx Cury lineto closepath clip newpath } def")
                    ' Axis label
                    writer.WriteLine("/AxisLabel { /Name exch def /Isotope exch def /Symbol findfont 64 scalefont setfont (d) show /Helvetica findfont 64 scalefont setfont (\050) show /Helvetica findfont 40 scalefont setfont 0 30 rmoveto Isotope show 0 -30 rmoveto /Helvetica findfont 64 scalefont setfont Name show (\051) show } def")
                    ' Label superscript (Eg: J^3)
                    writer.WriteLine("/LabelSuper { /Super exch def /Label exch def  Label show /Helvetica findfont 40 scalefont setfont 0 30 rmoveto Super show 0 -30 rmoveto /Helvetica findfont 64 scalefont setfont } def")
                    writer.WriteLine("")
                    ' Seleccionar el tamaño de letra "Helvetica"
                    writer.WriteLine("/Helvetica findfont 60 scalefont setfont")
                    writer.WriteLine("")

                    '### rutina de datos ###

                    writer.WriteLine("/box {")
                    ' Body of box. It takes x and y from the stack for moveto and traces a
                    ' one-inch square counter-clockwise. It only builds the path, so each caller
                    ' follows it with fill.
                    writer.WriteLine("newpath")
                    writer.WriteLine("moveto")
                    writer.WriteLine("1 inch 0 inch rlineto")
                    writer.WriteLine("0 inch 1 inch rlineto")
                    writer.WriteLine("-1 inch 0 inch rlineto")
                    writer.WriteLine("closepath")
                    writer.WriteLine("} def")
                    writer.WriteLine("")

                    writer.WriteLine("")
                    ' Scaling comes before the translate, so the 200 200 shift is in scaled units:
                    ' the frame corner at (120, 250) lands at 0.24*320 = 76.8 and 0.24*450 = 108
                    ' points. This gsave is the state that Clip's grestore returns to, so the
                    ' scale, line width and font survive the clip.
                    writer.WriteLine("0.24 dup scale 4 setlinewidth 2 setlinecap 2 setlinejoin [] 0 setdash 200 200 translate gsave")
                    writer.WriteLine("")


                    ' cuadricula
                    writer.WriteLine("120 250 Pa 0 1900 Pd 1800 0 Pd 0 -1900 Pd -1800 0 Pd Draw")
                    ' Ten ticks sit on the bottom edge, 180 units apart from 120 to 1740, one for
                    ' each 0.1 step, so one whole unit is 1800 drawing units.
                    writer.WriteLine("120 250 Pa 0 -30 Pd Draw")
                    writer.WriteLine("300 250 Pa 0 -30 Pd Draw")
                    writer.WriteLine("480 250 Pa 0 -30 Pd Draw")
                    writer.WriteLine("660 250 Pa 0 -30 Pd Draw")
                    writer.WriteLine("840 250 Pa 0 -30 Pd Draw")
                    writer.WriteLine("1020 250 Pa 0 -30 Pd Draw")
                    writer.WriteLine("1200 250 Pa 0 -30 Pd Draw")
                    writer.WriteLine("1380 250 Pa 0 -30 Pd Draw")
                    writer.WriteLine("1560 250 Pa 0 -30 Pd Draw")
                    writer.WriteLine("1740 250 Pa 0 -30 Pd Draw")

                    ' Each label is centred under its tick by moving left half its stringwidth,
                    ' and sits 90 units below the axis line.
                    writer.WriteLine("120 (0.0) stringwidth pop 2 div sub 160 Pa (0.0) show")
                    writer.WriteLine("300 (0.1) stringwidth pop 2 div sub 160 Pa (0.1) show")
                    writer.WriteLine("480 (0.2) stringwidth pop 2 div sub 160 Pa (0.2) show")
                    writer.WriteLine("660 (0.3) stringwidth pop 2 div sub 160 Pa (0.3) show")
                    writer.WriteLine("840 (0.4) stringwidth pop 2 div sub 160 Pa (0.4) show")
                    writer.WriteLine("1020 (0.5) stringwidth pop 2 div sub 160 Pa (0.5) show")
                    writer.WriteLine("1200 (0.6) stringwidth pop 2 div sub 160 Pa (0.6) show")
                    writer.WriteLine("1380 (0.7) stringwidth pop 2 div sub 160 Pa (0.7) show")
                    writer.WriteLine("1560 (0.8) stringwidth pop 2 div sub 160 Pa (0.8) show")
                    writer.WriteLine("1740 (0.9) stringwidth pop 2 div sub 160 Pa (0.9) show")

                    ' The axis title is drawn at the right end as G with a superscript 2 by
                    ' LabelSuper, followed by the units.
                    writer.WriteLine("1850 160 Pa (G) (2) LabelSuper ((a.u.)) show")

                    writer.WriteLine("")
                    'ABSISAS
                    writer.WriteLine("90 2000 Pa 30 0 Pd Draw")
                    writer.WriteLine("90 1750 Pa 30 0 Pd Draw")
                    writer.WriteLine("90 1500 Pa 30 0 Pd Draw")
                    writer.WriteLine("90 1250 Pa 30 0 Pd Draw")
                    writer.WriteLine("90 1000 Pa 30 0 Pd Draw")
                    writer.WriteLine("90 750 Pa 30 0 Pd Draw")
                    writer.WriteLine("90 500 Pa 30 0 Pd Draw")
                    writer.WriteLine("90 250 Pa 30 0 Pd Draw")
                    writer.WriteLine("gsave")
                    ' PostScript ignores the line that starts with %, so the label is drawn
                    ' horizontally with its start at (80 - 180, 2100), which is (-100, 2100).
                    writer.WriteLine("80 2100 translate")
                    writer.WriteLine("%90 rotate")
                    writer.WriteLine("-180 0 Pa (Ln(I/Io)) show")
                    writer.WriteLine("grestore")
                    ' Labels are right-aligned so they end at x 80, 10 units left of the ticks,
                    ' and each sits 20 units below its tick.
                    writer.WriteLine("80 (0.0) stringwidth pop sub 1980 Pa (0.0) show")
                    writer.WriteLine("80 (-1.0) stringwidth pop sub 1730 Pa (-1.0) show")
                    writer.WriteLine("80 (-2.0) stringwidth pop sub 1480 Pa (-2.0) show")
                    writer.WriteLine("80 (-3.0) stringwidth pop sub 1230 Pa (-3.0) show")
                    writer.WriteLine("80 (-4.0) stringwidth pop sub 980 Pa (-4.0) show")
                    writer.WriteLine("80 (-5.0) stringwidth pop sub 730 Pa (-5.0) show")
                    writer.WriteLine("80 (-6.0) stringwidth pop sub 480 Pa (-6.0) show")
                    writer.WriteLine("80 (-7.0) stringwidth pop sub 230 Pa (-7.0) show")

                    ' comprobar que el fomrato del punto es el correcto
                    Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
                    Dim generator As New Random()

                    ' contar seleccionados
                    Dim ndatosSeleccionados As Integer = 0

                    ' The first pass only counts the ticked rows, so the height of the legend is
                    ' known before any entry is written.
                    For Each row As DataGridViewRow In dgvPuntos.Rows
                        Dim dgvCell = New DataGridViewCheckBoxCell()


                        ' comprobar la casillas de verificación
                        dgvCell = row.Cells("Mostrar")

                        If dgvCell.Value = True Then
                            ndatosSeleccionados += 1
                        End If
                    Next
                    Dim valorInicial As Integer

                    ' Sets the height of the first legend entry. With up to 9 selected it is 2200
                    ' plus 100 per selected row, so 5 selected give 2700. With more selected it
                    ' is 3200.
                    If ndatosSeleccionados <= 9 Then
                        valorInicial = 2200 + (100 * ndatosSeleccionados)
                    Else
                        valorInicial = 3200
                    End If

                    ' puntos
                    Dim nuevaColuma As Integer = 0
                    ' nuevaColuma counts the entries in the current legend column. contadorTotal
                    ' is that column's x shift: 0 at first, then 600.
                    Dim contadorTotal As Integer = 0
                    For Each row As DataGridViewRow In dgvPuntos.Rows
                        Dim dgvCell = New DataGridViewCheckBoxCell()


                        ' comprobar la casillas de verificación
                        dgvCell = row.Cells("Mostrar")

                        If dgvCell.Value = True Then
                            ' en la primera casilla si respeta el formato (texto 'punto' más un espacio) más el resto
                            Dim numPuntosPelbeTor As String() = Convert.ToString(row.Cells(3).Value).Split(" "c)(1).Split("@"c)

                            ' buscar a qué grupo está asignado el punto
                            Dim color As Integer
                            ' Looks for the group whose column 0 equals the point number minus one
                            ' and takes its colour index from column 5. A VB local declared inside
                            ' a loop keeps its value between passes, so when nothing matches,
                            ' color stays as it was for the previous ticked row, or 0 for the
                            ' first one.
                            For i As Integer = 0 To odtDatos.Rows.Count - 1
                                If CDbl(numPuntosPelbeTor(0)) - 1 = odtDatos.Rows(i).Item(0) Then
                                    ' encontrar
                                    color = CInt(odtDatos.Rows(i).Item(5))
                                    Exit For
                                End If
                            Next

                            ' Each byte channel is divided by 255 to give the 0 to 1 values that
                            ' setrgbcolor takes, so 128 is written as about 0.50196.
                            Dim colorElegido = selecciona_color(color)

                            rColor = colorElegido.R / 255
                            gColor = colorElegido.G / 255
                            bColor = colorElegido.B / 255
                            writer.WriteLine("gsave")
                            writer.WriteLine(rColor & " " & gColor & " " & bColor & "  setrgbcolor")

                            ' Entries stack downwards 100 units apart. With 5 ticked rows the
                            ' first entry is at 2700, then 2600, then 2500.
                            Dim colnuevah = valorInicial - (nuevaColuma * 100)

                            Dim filanuevaV = 80 + (contadorTotal)
                            ' The translate sits between gsave and grestore, so every entry starts
                            ' from the same origin. box then draws its square 100 units to the
                            ' right of that origin.
                            writer.WriteLine(filanuevaV & " " & colnuevah & " translate")
                            writer.WriteLine("100 0 box")
                            writer.WriteLine("fill")
                            writer.WriteLine("grestore")

                            writer.WriteLine("gsave")
                            writer.WriteLine(rColor & " " & gColor & " " & bColor & "  setrgbcolor")
                            writer.WriteLine(filanuevaV & " " & colnuevah & " translate")
                            ' The label is placed at (200, 15) from the same translated origin, so
                            ' it sits to the right of the coloured square.
                            writer.WriteLine("200 15 Pa (@ " & Convert.ToString(numPuntosPelbeTor(1)) & " ppm) show")
                            writer.WriteLine("grestore")


                            nuevaColuma += 1

                            ' After ten entries the legend restarts at 3200 with a 600-unit shift.
                            ' Every later group of ten restarts the same way.
                            If nuevaColuma = 10 Then
                                valorInicial = 3200
                                nuevaColuma = 0
                                contadorTotal = 600
                            End If
                        End If
                    Next
                    ' Clip takes llx lly urx ury. It goes back to the state saved during setup and
                    ' clips to 100..1920 by 250..2150, so any lines and markers beyond that area
                    ' are cut off.
                    writer.WriteLine("100 250 1920 2150 Clip")
                    For Each row As DataGridViewRow In dgvPuntos.Rows
                        Dim dgvCell = New DataGridViewCheckBoxCell()


                        dgvCell = row.Cells("Mostrar")
                        If dgvCell.Value = True Then

                            ' Column 5 sets where the line starts and column 4 sets how far it
                            ' rises or falls across the 1800-unit run.
                            Dim limitXNuevo As Double = 250 * row.Cells(5).Value

                            Dim limitY As Double = 251 * row.Cells(4).Value

                            Dim color As Integer
                            For i As Integer = 0 To odtDatos.Rows.Count - 1
                                Dim numPuntosGrupo As String() = row.Cells(3).Value.ToString.Split(" "c)(1).Split("@"c)
                                If CDbl(numPuntosGrupo(0)) - 1 = odtDatos.Rows(i).Item(0) Then
                                    ' encontrar
                                    color = CInt(odtDatos.Rows(i).Item(5))
                                    Exit For
                                End If
                            Next

                            Dim colorElegido = selecciona_color(color)
                            rColor = colorElegido.R / 255
                            gColor = colorElegido.G / 255
                            bColor = colorElegido.B / 255

                            Dim limitYTotal As Double = limitY
                            Dim ratio As Double = limitYTotal / 1680 '1680 es el valor más alto utilizado, en el caso de 1200 sería dos más

                            ' For example, column 5 = -1 gives limitXNuevo = -250, so the line
                            ' starts at 2004 - 375 = 1629. With column 4 = -2 it then runs 1800
                            ' right and 502 down, ending at (1920, 1127).
                            Dim lineanuevaY As Integer = 2004 + (Convert.ToInt32(limitXNuevo) * 1.5)

                            writer.WriteLine(rColor & " " & gColor & " " & bColor & "  setrgbcolor")
                            writer.WriteLine("120 " & lineanuevaY & " Pa 1800 " & Convert.ToInt32(limitY) & " Pd Draw")
                            ' newpath clears the current point left by Draw, so the first marker's
                            ' arc is not joined to the end of the line. Each Pl ends with stroke,
                            ' which clears it again.
                            writer.WriteLine("newpath")


                            Dim numPuntosPelbeTor As String() = row.Cells(3).Value.ToString.Split(" "c)(1).Split("@"c)


                            Dim controlPuntosTexto As Integer = 0
                            ' The marker walk starts one step right of the line's origin (120,
                            ' 2004) and follows the slope ratio. With ratio -502/1680, about
                            ' -0.2988, the first y is 2004 - 4.18, which is stored as 2000.
                            Dim x_Ajuste As Integer = 134
                            Dim x_AjusteAnterior = 120
                            Dim y_Ajuste As Integer = 0
                            Dim y_AjusteAnterior As Integer = 2004
                            y_Ajuste = y_AjusteAnterior + (ratio * (x_Ajuste - x_AjusteAnterior))

                            ' tstbStartG2 is read with temp, the culture saved at the start, so it
                            ' is parsed the way the user typed it. Its value, 0.1, 0.08 or 0.04,
                            ' chooses how markers are placed.
                            If Convert.ToDouble(tstbStartG2.Text, temp) = 0.08 Then
                                y_Ajuste = y_AjusteAnterior + (ratio * (x_Ajuste - x_AjusteAnterior))
                            ElseIf Convert.ToDouble(tstbStartG2.Text, temp) = 0.04 Then
                                y_Ajuste = y_AjusteAnterior + (ratio * (x_Ajuste - x_AjusteAnterior))
                            ElseIf tstbStartG2.Text = "Sigmoid" Then

                            End If

                            x_AjusteAnterior = x_Ajuste

                            x_Ajuste += 12
                            ' Every dgvDatos row whose column 0 equals the point number minus one
                            ' belongs to this line. Only the rows that also have column 7 set get
                            ' a marker.
                            For Each rowDatos As DataGridViewRow In dgvDatos.Rows
                                If rowDatos.Cells(0).Value = CDbl(numPuntosPelbeTor(0)) - 1 AndAlso rowDatos.Cells(7).Value Then
                                    If Convert.ToDouble(tstbStartG2.Text, temp) = 0.1 Then ' Disminución Exponencial
                                        ' For example, column 4 = -2 gives y = 2004 - 500 = 1504
                                        ' on the vertical scale of 250 per unit.
                                        y_Ajuste = 2004 + rowDatos.Cells(4).Value * 250
                                    ElseIf Convert.ToDouble(tstbStartG2.Text, temp) = 0.08 Then ' Disminución linearl
                                        ' At its own G² (cell 1) on the axis of the line: 1800 units a unit from 120.
                                        x_Ajuste = CInt(120 + rowDatos.Cells(1).Value * 1800)
                                        y_Ajuste = 2000 + rowDatos.Cells(4).Value * 250
                                    ElseIf Convert.ToDouble(tstbStartG2.Text, temp) = 0.04 Then ' Sigmoid
                                        y_Ajuste = 2004 + rowDatos.Cells(4).Value * 250
                                    End If
                                    ' Pl draws a circle of radius 12, filled white, with an
                                    ' outline in the line's colour.
                                    writer.WriteLine(x_Ajuste & " " & y_Ajuste & " Pl")
                                End If

                                ' Every row in the group moves x forward, ticked or not, so an
                                ' unticked row still leaves a gap. In mode 0.1 the steps are 40,
                                ' 63, 86, growing by 23; in mode 0.04 they are 10, 20, 30. Mode
                                ' 0.08 takes x from the row instead.
                                If rowDatos.Cells(0).Value = CDbl(numPuntosPelbeTor(0)) - 1 Then
                                    If Convert.ToDouble(tstbStartG2.Text, temp) = 0.1 Then
                                        y_AjusteAnterior = y_Ajuste
                                        x_AjusteAnterior = x_Ajuste
                                        x_Ajuste = x_Ajuste + 40 + (controlPuntosTexto * 23)
                                        y_Ajuste = y_AjusteAnterior + (ratio * (x_Ajuste - x_AjusteAnterior))
                                    ElseIf Convert.ToDouble(tstbStartG2.Text, temp) = 0.04 Then
                                        y_AjusteAnterior = y_Ajuste
                                        x_AjusteAnterior = x_Ajuste
                                        x_Ajuste = x_Ajuste + 10 + (controlPuntosTexto * 10)
                                        y_Ajuste = y_AjusteAnterior + (ratio * (x_Ajuste - x_AjusteAnterior))
                                    End If

                                    ' Counts the group's rows seen so far, which sets how much the
                                    ' next step grows.
                                    controlPuntosTexto += 1

                                End If
                            Next


                        End If
                    Next

                    ' showpage outputs the finished page after the last line, and the Using block
                    ' then closes the file.
                    writer.WriteLine("showpage")
                End Using

            End If
        Finally
            ' The culture saved at the start is put back whether the file was written, the dialog
            ' was cancelled or an exception left the Try.
            Thread.CurrentThread.CurrentCulture = temp
        End Try

    End Sub


End Class
