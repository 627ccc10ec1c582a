' Exports the fitted chart and its selected points as a PDF report, and sets this form's captions
' and grid headers from language rows loaded for the form's name. The PDF handler draws the title,
' logo, project name and chart image. It then walks the checked rows of dgvPuntos and, for each
' one, the matching checked rows of dgvDatos, moving a running Y coordinate down and starting a
' new page once it reaches 774. renombrearDGV reads idiomaSeleccionado, which
' renombreObjetosIdioma assigns, so the header pass depends on that value already being set.
' Editing the G2 start box reruns calcular_pendiente both while typing and on validation.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Drawing.Printing
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PelbeTor.SmallMolecules.Windows.FormsMachineControls
Imports PelbeTor.SmallMolecules.Data.Helpers

Partial Public Class ajusteGrafica
    Inherits StudioForm

    ''' <summary>
    ''' Builds the PDF in memory, saves it to the TEMP folder beside the executable and opens a
    ''' visorPDF window owned by this form. Any exception, including one rethrown from the drawing
    ''' block, ends up in the message box at the bottom, so nothing is saved after a failure.
    ''' </summary>
    Private Sub AImgenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AImgenToolStripMenuItem.Click
        Try
            ' Layout is in PDF points: posx is the left margin for every text column, stepx is the
            ' line height, and CoordenadaY is the running vertical position that every block
            ' advances.
            Dim stepx As Integer = 15 'Separa la última línea con la actual
            Dim posx As Integer = 80
            Dim CoordenadaY As Integer = 114 'Guarda las coordenadas y del texto

            Dim dt_imagenes As New DataTable
            ' The user's row supplies column 1 as the organization key, and the organization's
            ' first row is then read.
            dt_imagenes = solicitudesBBDD.Cargar_Organziaion_where_idOrganziacion(solicitudesBBDD.Cargar_Usuario_where_idUsuario(id_usuario).Rows(0).Item(1))
            'Cargamos la imagen
            Try
                ' Column 14 is cast to a byte array; if the cell holds DBNull or something else,
                ' the cast throws and the empty Catch lets the report continue without it.
                Dim tempArray0 As Byte() = CType(dt_imagenes.Rows(0).Item(14), Byte())
                If tempArray0 IsNot Nothing Then
                    Using sWrC As New System.IO.MemoryStream(tempArray0, 0, tempArray0.Length)
                        sWrC.Write(tempArray0, 0, tempArray0.Length)
                        Dim bm_LogoImagenEmpresa As Drawing.Bitmap = Bitmap.FromStream(sWrC, True)
                    End Using
                End If
            Catch ex As Exception

            End Try

            Dim pdf As PdfDocument = New PdfDocument
            'pdf es el deocumento
            'page la páginas que van dentor de pdf
            If My.Settings.Idioma = 1 Then
                pdf.Info.Title = "Infome: Gráfica " + Now.ToShortDateString
                pdf.Info.Author = "PelbeTor"
            ElseIf My.Settings.Idioma = 2 Then
                pdf.Info.Title = "Report: Chart " + Now.ToShortDateString
                pdf.Info.Author = "PelbeTor"
            ElseIf My.Settings.Idioma = 3 Then
                pdf.Info.Title = "Vortrag: Grafik " + Now.ToShortDateString
                pdf.Info.Author = "PelbeTor"
            End If
            ' Any drawing error ends the page content early and is passed on to the outer handler,
            ' so the document is neither saved nor shown.
            Try

                Dim gfx As XGraphics = XGraphics.FromPdfPage(pdf.AddPage())
                ' Runs before the first XFont is built, so the Verdana fonts below are created
                ' after it.
                PdfFonts.Install()
                Dim Fuente As XFont = New XFont("Verdana", 16, XFontStyle.Bold) 'Tamaño de la fuente
                '####Titulo
                If My.Settings.Idioma = 1 Then
                    gfx.DrawString("Gráfica ajuste", Fuente, XBrushes.Black, calculoPosicion(50, 93, 0, 0, 0, 0, 370), XStringFormats.Center)
                    gfx.DrawString(Now.ToShortDateString.ToString, Fuente, XBrushes.Black, calculoPosicion(50, 100, 20, 0, 1, 0, 370), XStringFormats.Center)
                ElseIf My.Settings.Idioma = 2 Then
                    gfx.DrawString("Set chart", Fuente, XBrushes.Black, calculoPosicion(50, 93, 0, 0, 0, 0, 370), XStringFormats.Center)
                    gfx.DrawString(Now.ToShortDateString.ToString, Fuente, XBrushes.Black, calculoPosicion(50, 100, 20, 0, 1, 0, 370), XStringFormats.Center)
                ElseIf My.Settings.Idioma = 3 Then
                    gfx.DrawString("Grafik eingestellten", Fuente, XBrushes.Black, calculoPosicion(50, 93, 0, 0, 0, 0, 370), XStringFormats.Center)
                    gfx.DrawString(Now.ToShortDateString.ToString, Fuente, XBrushes.Black, calculoPosicion(50, 100, 20, 0, 1, 0, 370), XStringFormats.Center)
                End If

                gfx.DrawImage(ToXImage(My.Resources.LogotipoPelbeTorPequeño), calculoPosicion(40, 80, 0, 0, 0, 0, 0))

                'defino la fuentes
                Dim fuenteTitulo As XFont = New XFont("Verdana", 14, XFontStyle.Bold) 'Tamaño de la fuente
                Dim fuenteNormal As XFont = New XFont("Verdana", 12, XFontStyle.Regular) 'Tamaño de la fuente
                Dim fuenteSubtitulo As XFont = New XFont("Verdana", 11, XFontStyle.Bold) 'Tamaño de la fuente
                Dim fuenteCursiva As XFont = New XFont("Verdana", 10, XFontStyle.Italic) 'Tamaño de la fuente
                Dim fuenteMuycurishi As XFont = New XFont("Verdana", 10, XFontStyle.Bold) 'Tamaño de la fuente
                Dim fuenteEtiqueta As XFont = New XFont("Verdana", 10, XFontStyle.Regular) 'Tamaño de la fuente
                Dim fuentepie As XFont = New XFont("Verdana", 6, XFontStyle.Bold) 'Tamaño de la fuente

                Dim titulo As String = "Projects name: " + tstb_NombreProyecto.Text
                If My.Settings.Idioma = 1 Then
                    titulo = "Nombre del proyecto: " + tstb_NombreProyecto.Text
                ElseIf My.Settings.Idioma = 2 Then
                    titulo = "Projects name: " + tstb_NombreProyecto.Text
                ElseIf My.Settings.Idioma = 3 Then
                    titulo = "Name des Versuch: " + tstb_NombreProyecto.Text
                End If

                Dim apositivofin As Integer = titulo.Length - posx

                gfx.DrawString(titulo, fuenteTitulo, XBrushes.Black, New XRect(posx, 94, 50, 50), XStringFormats.TopLeft)

                ' The chart is drawn one line below the start: 114 + 15 = 129.
                CoordenadaY = CoordenadaY + stepx

                Dim grafica As XImage = ToXImage(zgcGrafica.GetImage()) 'Codigo de la grafica para convertir a Ximage y poder meterlo dentro

                Dim ancho As Integer = 430
                ' Height keeps a 250:140 aspect ratio: 430 * 140 / 250 = 240.8 points.
                gfx.DrawImage(grafica, posx, CoordenadaY, ancho, (((ancho * 140) / 250)))

                ' Reserves 17 lines for the chart and then two blank lines: 129 + 255 + 30 = 414.
                ' With these constants, the page check that follows does not start a new page.
                CoordenadaY = CoordenadaY + (stepx * 17)

                CoordenadaY = CoordenadaY + (2 * stepx)
                If CoordenadaY >= 774 Then
                    gfx = XGraphics.FromPdfPage(pdf.AddPage())
                    CoordenadaY = 50
                End If


                '####################
                '####TABLA

                Dim space As Integer
                If My.Settings.Idioma = 1 Then
                    titulo = "Puntos ajustados en el proyecto"
                ElseIf My.Settings.Idioma = 2 Then
                    titulo = "Projects set points"
                ElseIf My.Settings.Idioma = 3 Then
                    titulo = "Versuch eingestellten Punkte"
                End If

                space = posx

                gfx.DrawString(titulo, fuenteSubtitulo, XBrushes.Black, New XRect(space, CoordenadaY, 50, 50), XStringFormats.TopLeft)

                Dim maxcarac As Integer = 0

                ' maxcarac is the longest column-4 text minus one, taken over every row including
                ' unchecked ones. It sets one column width shared by all the m/n/r and G2 lines.
                For Each fila As DataGridViewRow In dgvPuntos.Rows
                    titulo = fila.Cells(4).Value
                    If maxcarac < (titulo.Length - 1) Then
                        maxcarac = titulo.Length - 1
                    End If
                Next
                For Each fila As DataGridViewRow In dgvPuntos.Rows
                    ' Only points whose first cell is checked are printed.
                    If fila.Cells(0).Value = True Then
                        Dim texto As String = fila.Cells(3).Value
                        Dim numero As Integer
                        ' The point number is the second space-separated token of column 3, cut at
                        ' '@'. For example, "X 3@Y" gives 3. A text without a space makes the
                        ' index fail and aborts the whole report.
                        numero = texto.Split(" ")(1).Split("@")(0)

                        CoordenadaY = CoordenadaY + stepx

                        ' The page check runs before the point header, the G2 header and each data
                        ' line, and a new page restarts at Y = 50. The label and value lines are
                        ' placed without their own check.
                        If CoordenadaY >= 774 Then
                            gfx = XGraphics.FromPdfPage(pdf.AddPage())
                            CoordenadaY = 50
                        End If
                        titulo = texto
                        space = posx
                        gfx.DrawString(titulo, fuenteMuycurishi, XBrushes.Black, New XRect(space, CoordenadaY, 50, 50), XStringFormats.TopLeft)

                        CoordenadaY = CoordenadaY + stepx
                        titulo = "m: "
                        space = posx
                        gfx.DrawString(titulo, fuenteEtiqueta, XBrushes.Black, New XRect(space, CoordenadaY, 50, 50), XStringFormats.TopLeft)
                        Dim h As Integer = maxcarac

                        titulo = "n:"
                        ' Each next column starts 10 + 125*h/17 points further right. With
                        ' maxcarac = 8 that is 10 + 58.82, so from posx 80 the result is rounded
                        ' to 149 when stored in the Integer.
                        space = space + 10 + ((125 * h) / 17)
                        gfx.DrawString(titulo, fuenteEtiqueta, XBrushes.Black, New XRect(space, CoordenadaY, 50, 50), XStringFormats.TopLeft)

                        h = maxcarac

                        titulo = "r:"
                        space = space + 10 + ((125 * h) / 17)
                        gfx.DrawString(titulo, fuenteEtiqueta, XBrushes.Black, New XRect(space, CoordenadaY, 50, 50), XStringFormats.TopLeft)

                        CoordenadaY = CoordenadaY + stepx

                        ' The value line mirrors the label line above it: columns 4, 5 and 6 go
                        ' under m, n and r at the same offsets.
                        titulo = fila.Cells(4).Value
                        space = posx
                        gfx.DrawString(titulo, fuenteEtiqueta, XBrushes.Black, New XRect(space, CoordenadaY, 50, 50), XStringFormats.TopLeft)

                        h = maxcarac

                        titulo = fila.Cells(5).Value
                        space = space + 10 + ((125 * h) / 17)
                        gfx.DrawString(titulo, fuenteEtiqueta, XBrushes.Black, New XRect(space, CoordenadaY, 50, 50), XStringFormats.TopLeft)

                        h = maxcarac

                        titulo = fila.Cells(6).Value
                        space = space + 10 + ((125 * h) / 17)
                        gfx.DrawString(titulo, fuenteEtiqueta, XBrushes.Black, New XRect(space, CoordenadaY, 50, 50), XStringFormats.TopLeft)

                        CoordenadaY = CoordenadaY + stepx

                        If CoordenadaY >= 774 Then
                            gfx = XGraphics.FromPdfPage(pdf.AddPage())
                            CoordenadaY = 50
                        End If

                        titulo = "G2"
                        space = posx
                        gfx.DrawString(titulo, fuenteEtiqueta, XBrushes.Black, New XRect(space, CoordenadaY, 50, 50), XStringFormats.TopLeft)

                        h = maxcarac
                        titulo = "Ln(I/Io)"
                        space = space + 10 + ((125 * h) / 17)
                        gfx.DrawString(titulo, fuenteEtiqueta, XBrushes.Black, New XRect(space, CoordenadaY, 50, 50), XStringFormats.TopLeft)

                        For Each fila2 As DataGridViewRow In dgvDatos.Rows
                            ' Data rows are matched by cell 0 equal to the point number minus one.
                            ' Point 3 therefore lists the dgvDatos rows whose cell 0 is 2, and
                            ' only those with cell 7 checked.
                            If fila2.Cells(0).Value = numero - 1 Then
                                If fila2.Cells(7).Value = True Then

                                    CoordenadaY = CoordenadaY + stepx

                                    If CoordenadaY >= 774 Then
                                        gfx = XGraphics.FromPdfPage(pdf.AddPage())
                                        CoordenadaY = 50
                                    End If
                                    ' Cell 1 goes under G2 and cell 4 under Ln(I/Io), using the
                                    ' same column step as the m/n/r lines.
                                    titulo = fila2.Cells(1).Value
                                    space = posx
                                    gfx.DrawString(titulo, fuenteEtiqueta, XBrushes.Black, New XRect(space, CoordenadaY, 50, 50), XStringFormats.TopLeft)

                                    h = maxcarac
                                    titulo = fila2.Cells(4).Value
                                    space = space + 10 + ((125 * h) / 17)
                                    gfx.DrawString(titulo, fuenteEtiqueta, XBrushes.Black, New XRect(space, CoordenadaY, 50, 50), XStringFormats.TopLeft)

                                End If
                            End If

                        Next
                    End If
                Next

            Catch ex As Exception
                Throw
            End Try
            '##################


            'TERMINA LA PARTE DE LAS PÁGINAS PDF
            Dim document As String = System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath) + "\\TEMP\\doctemp.pdf"
            ' A fixed file name is used, so each export overwrites the previous one.
            pdf.Save(document)
            Dim frmEnsayo As New visorPDF()
            frmEnsayo.StartPosition = FormStartPosition.CenterScreen
            AddOwnedForm(frmEnsayo)
            frmEnsayo.Show()
        Catch ex As Exception
            ' Every failure, whether from the database lookup, parsing, drawing or saving, is
            ' reported only by its message.
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the language for the later grid-header pass. It then matches the trimmed column 3 of
    ''' each loaded row against toolbar and button names and copies the trimmed column 5 into the
    ''' matching control's Text.
    ''' </summary>
    Public Sub renombreObjetosIdioma(Idioma As Integer)
        idiomaSeleccionado = Idioma
        Dim dt_Lengua_seleccionado As New DataTable
        ' Rows are loaded for this form's Name, so the same table serves every form that uses this
        ' scheme.
        dt_Lengua_seleccionado = moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Me.Name)
        For Each row As DataRow In dt_Lengua_seleccionado.Rows
            If tsb_parametros.Name = Trim(row.Item(3)) Then
                Dim texto As String = Trim(row.Item(5))
                tsb_parametros.Text = texto
            End If
            If GuardarToolStripButton.Name = Trim(row.Item(3)) Then
                Dim texto As String = Trim(row.Item(5))
                GuardarToolStripButton.Text = texto
            End If
            If ToolStripDropDownButton1.Name = Trim(row.Item(3)) Then
                Dim texto As String = Trim(row.Item(5))
                ToolStripDropDownButton1.Text = texto
            End If
            If APostScriptToolStripMenuItem.Name = Trim(row.Item(3)) Then
                Dim texto As String = Trim(row.Item(5))
                APostScriptToolStripMenuItem.Text = texto
            End If
            If AImgenToolStripMenuItem.Name = Trim(row.Item(3)) Then
                Dim texto As String = Trim(row.Item(5))
                AImgenToolStripMenuItem.Text = texto
            End If
            If btnCancelar.Name = Trim(row.Item(3)) Then
                Dim texto As String = Trim(row.Item(5))
                btnCancelar.Text = texto
            End If
            If ToolStripLabel1.Name = Trim(row.Item(3)) Then
                Dim texto As String = Trim(row.Item(5))
                Me.ToolStripLabel1.Text = texto
            End If
        Next
    End Sub

    ''' <summary>
    ''' Uses idiomaSeleccionado, so call it after renombreObjetosIdioma. Keys are literal strings
    ''' naming a grid and column index; a row whose key matches none of them is ignored.
    ''' </summary>
    Public Sub renombrearDGV()

        Dim dt_Lengua_seleccionado As New DataTable
        dt_Lengua_seleccionado = moduloBBDD.Cargar_Lengua_seleccionado(idiomaSeleccionado, Me.Name)
        For Each row As DataRow In dt_Lengua_seleccionado.Rows
            Dim control As String = Trim(row.Item(3))
            ' Only columns 0–3 of dgvPuntos and column 7 of dgvDatos are relabelled; other headers
            ' keep their designer text.
            If "dgvPuntos.columns(0).headertext" = Trim(row.Item(3)) Then
                Dim texto As String = Trim(row.Item(5))
                dgvPuntos.Columns(0).HeaderText = texto
            End If
            If "dgvPuntos.columns(1).headertext" = Trim(row.Item(3)) Then
                Dim texto As String = Trim(row.Item(5))
                dgvPuntos.Columns(1).HeaderText = texto
            End If
            If "dgvPuntos.columns(3).headertext" = Trim(row.Item(3)) Then
                Dim texto As String = Trim(row.Item(5))
                dgvPuntos.Columns(3).HeaderText = texto
            End If
            If "dgvPuntos.columns(2).headertext" = Trim(row.Item(3)) Then
                Dim texto As String = Trim(row.Item(5))
                dgvPuntos.Columns(2).HeaderText = texto
            End If
            If "dgvDatos.columns(7).headertext" = Trim(row.Item(3)) Then
                Dim texto As String = Trim(row.Item(5))
                dgvDatos.Columns(7).HeaderText = texto
            End If
        Next
    End Sub

    Private Sub APostScriptToolStripMenuItem_MouseMove(sender As Object, e As MouseEventArgs) Handles APostScriptToolStripMenuItem.MouseMove
        ' Records the cursor position relative to the hovered menu item into x_trial and y_trial;
        ' the other menu item's handler below does the same.
        x_trial = e.X
        y_trial = e.Y
    End Sub

    Private Sub AImgenToolStripMenuItem_MouseMove(sender As Object, e As MouseEventArgs) Handles AImgenToolStripMenuItem.MouseMove
        x_trial = e.X
        y_trial = e.Y
    End Sub

    Private Sub tstbStartG2_Validated(sender As Object, e As EventArgs) Handles tstbStartG2.Validated

        ' Mono validates every child when a window closes, so only a start the user edited is
        ' recalculated here.
        If Not tstbStartG2.Modified Then Exit Sub
        ' Clearing the flag means a later validation without a new edit skips the recalculation.
        tstbStartG2.Modified = False
        calcular_pendiente()

    End Sub

    ''' <summary>
    ''' Recalculates on every text change. Errors are discarded here, so an intermediate value that
    ''' makes calcular_pendiente throw leaves the form unchanged, unlike the Validated path, which
    ''' lets them propagate.
    ''' </summary>
    Private Sub tstbStartG2_TextChanged(sender As Object, e As EventArgs) Handles tstbStartG2.TextChanged

        Try
            calcular_pendiente()
        Catch ex As Exception

        End Try

    End Sub


End Class
