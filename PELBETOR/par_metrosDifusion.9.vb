' Builds a formatted report on the first sheet of a new Excel workbook and then shows Excel to the
' user. Its content comes from the user's and organization's database rows, the form's controls
' and several result tables. Sections are written top to bottom in a fixed order, with
' renglonActual as the cursor for the next free row and one boolean argument for each optional
' section. Images reach the sheet through the Windows clipboard, which replaces the clipboard's
' contents. Most result sections sit in their own Try with an empty Catch, so a failure there only
' cuts that section short; any other failure reaches the outer Catch, which discards the workbook
' and quits Excel.
Imports Microsoft.Office.Interop


Partial Public Class parámetrosDifusion
    Inherits StudioForm

    ''' <summary>
    ''' Each boolean chooses one optional block, and the blocks appear in the order their If tests
    ''' run below, not in argument order. titulo and asunto are written only when they compare
    ''' unequal to Nothing; VB string comparison treats Nothing and the empty string as equal, so
    ''' empty text also omits its row. GRegresion on its own only reserves rows near the top; the
    ''' chart and its series are built inside the Pajustados block. logotipo can be switched off
    ''' inside the method when the stored logo cannot be read.
    ''' </summary>
    Public Sub Imprimir_EXCEL(datosOrganizacion As Boolean, logotipo As Boolean, nombre As Boolean, telefono As Boolean, email As Boolean, titulo As String, asunto As String, keywords As String, CarExperimento As Boolean, GRegresion As Boolean, Pajustados As Boolean, PMuestra As Boolean, PPatron As Boolean, FViscoso As Boolean, Difusion As Boolean, FTamaño As Boolean)

        ' The busy scope is created with the form and disposed by the Using on every exit path,
        ' including after the outer Catch has shown its message and shut Excel down.
        Using scope As New LegacyBusyScope(Me)
            ' Declared before the Try so the outer Catch can see them: both start as Nothing, and
            ' the cleanup there closes or quits only what was actually created before the failure.
            Dim aplicacionExcel As Excel.Application = Nothing
            Dim libro As Excel._Workbook = Nothing
            Dim hoja As Excel._Worksheet
            ' Missing.Value stands for an omitted optional COM argument; it fills the file-name
            ' and routing parameters when the workbook is closed in the outer Catch.
            Dim sinValor As Object = System.Reflection.Missing.Value

            Try
                '***************************************************************
                '* Iniciamos Excel y abrimos un libro en blanco y seleccionamos
                '* la primera hoja
                '***************************************************************
                Dim dtUsuario As New DataTable
                Dim dtOrganizacion As New DataTable
                Dim incremento As Integer = 0
                ' Only the first row of each table is used. If the user query returns no row,
                ' indexing throws before Excel has been started, so the outer Catch shows the
                ' message and its cleanup finds both COM references still Nothing. Column 1 of the
                ' user row is the key passed to the organization query.
                dtUsuario = solicitudesBBDD.Cargar_Usuario_where_idUsuario(id_usuario)
                dtOrganizacion = solicitudesBBDD.Cargar_Organziaion_where_idOrganziacion(dtUsuario.Rows(0)(1))
                ' Stays Nothing when the stored logo bytes are Nothing; logotipo is not cleared in
                ' that case, only when reading or decoding the bytes throws.
                Dim imagenLogotipo As Bitmap = Nothing
                Try

                    Dim byteImage As Byte()
                    ' Column 14 of the organization row holds the logo bytes. A value that cannot
                    ' be converted to a Byte array, such as a database null, throws here and lands
                    ' in the Catch below, which turns the logo section off.
                    byteImage = dtOrganizacion.Rows(0)(14)

                    If Not byteImage Is Nothing Then
                        ' The stream wraps the same array it then writes into, so the write leaves
                        ' the content unchanged and moves the position to the end. The decoded
                        ' image is copied into a new Bitmap because GDI+ needs the source stream
                        ' for as long as an image created from it is alive, and both the stream
                        ' and img are disposed when these Using blocks end.
                        Using ms As New IO.MemoryStream(byteImage, 0, byteImage.Length)
                            ms.Write(byteImage, 0, byteImage.Length)
                            Using img = Image.FromStream(ms, True)
                                imagenLogotipo = New Bitmap(img)
                            End Using
                        End Using
                    End If

                Catch ex As Exception
                    ' A failure while reading or decoding suppresses only the organization logo;
                    ' the rest of the report is still built.
                    logotipo = False
                End Try
                Dim oldCI As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture

                ' A new Excel instance is started for each call and kept hidden until every
                ' section has been written, so the sheet is not seen while it is being filled; it
                ' is made visible just before the method returns.
                aplicacionExcel = New Excel.ApplicationClass
                ' Workbooks.Add with a missing template argument creates a default blank workbook;
                ' Worksheets.Item is 1-based, so item 1 is its first sheet, the only one the
                ' report uses.
                libro = aplicacionExcel.Workbooks.Add(System.Reflection.Missing.Value)
                hoja = libro.Worksheets.Item(1)

                hoja.Visible = Excel.XlSheetVisibility.xlSheetVisible
                hoja.Activate()
                ' The application logo is scaled to 18 percent of its size on each axis and
                ' rounded to whole pixels; for a 500 by 300 image that gives 90 by 54. The scaled
                ' copy is put on the clipboard because Worksheet.Paste inserts the clipboard's
                ' contents.
                Clipboard.SetDataObject(New Bitmap(My.Resources.LogotipoPelbeTor1, CInt(System.Math.Round(My.Resources.LogotipoPelbeTor1.Width * 0.18)), CInt(System.Math.Round(My.Resources.LogotipoPelbeTor1.Height * 0.18))))

                Dim rng As Excel.Range = Nothing
                ' rng is the paste destination, so the scaled logo's top-left corner lands on A1.
                ' The picture floats over the cells and does not move the row cursor, which is why
                ' the title rows below can share its rows.
                rng = hoja.Range("A1", Reflection.Missing.Value)
                hoja.Paste(rng, Clipboard.GetDataObject.GetData(Windows.Forms.DataFormats.Bitmap))
                ' F1:G1 is merged and right-aligned so the title sits at the right edge of the A
                ' to G block; the full-width rows further down also span A to G.
                hoja.Range("F1:G1").Merge(Reflection.Missing.Value)
                hoja.Range("F1:G1").Value = "INFORME"

                hoja.Range("F1:G1").Font.Bold = True
                hoja.Range("F1:G1").Font.Size = 16
                hoja.Range("F1:G1").HorizontalAlignment = Excel.XlHAlign.xlHAlignRight

                hoja.Range("F2:G2").Merge(Reflection.Missing.Value)
                ' ToShortDateString formats today's date with the current thread culture's short
                ' date pattern, and that string is what is written to the merged cell.
                hoja.Range("F2:G2").Value = Now.ToShortDateString
                hoja.Range("F2:G2").Font.Size = 12
                hoja.Range("F2:G2").HorizontalAlignment = Excel.XlHAlign.xlHAlignRight

                hoja.Range("A3:G3").Merge(Reflection.Missing.Value)
                hoja.Range("A3:G3").Value = "Nombre del proyecto: " & nombre_proyecto
                hoja.Range("A3:G3").Font.Bold = True
                hoja.Range("A3:G3").Font.Size = 14
                ' renglonActual holds the last row already used. Each section below either
                ' advances it before writing or writes at it and advances afterwards, and every
                ' later position, including the rows reserved for the chart, depends on it. Row 4
                ' stays empty as a spacer.
                Dim renglonActual As Integer = 3

                ' The organization block fills the fixed rows 5 to 10 from columns 3, 9, 5 with 4,
                ' 6 with 7, 12 with 10, and 11 of the organization row. Each pair is joined by one
                ' space, and the first row is 14 point while the rest are 10 point.
                If datosOrganizacion = True Then
                    hoja.Range("A5:G5").Merge(Reflection.Missing.Value)
                    hoja.Range("A5:G5").Value = dtOrganizacion.Rows(0)(3)
                    hoja.Range("A5:G5").Font.Italic = True
                    hoja.Range("A5:G5").Font.Size = 14

                    hoja.Range("A6:G6").Merge(Reflection.Missing.Value)
                    hoja.Range("A6:G6").Value = dtOrganizacion.Rows(0)(9)
                    hoja.Range("A6:G6").Font.Italic = True
                    hoja.Range("A6:G6").Font.Size = 10

                    hoja.Range("A7:G7").Merge(Reflection.Missing.Value)
                    hoja.Range("A7:G7").Value = dtOrganizacion.Rows(0)(5) & " " & dtOrganizacion.Rows(0)(4)
                    hoja.Range("A7:G7").Font.Italic = True
                    hoja.Range("A7:G7").Font.Size = 10

                    hoja.Range("A8:G8").Merge(Reflection.Missing.Value)
                    hoja.Range("A8:G8").Value = dtOrganizacion.Rows(0)(6) & " " & dtOrganizacion.Rows(0)(7)
                    hoja.Range("A8:G8").Font.Italic = True
                    hoja.Range("A8:G8").Font.Size = 10

                    hoja.Range("A9:G9").Merge(Reflection.Missing.Value)
                    hoja.Range("A9:G9").Value = dtOrganizacion.Rows(0)(12) & " " & dtOrganizacion.Rows(0)(10)
                    hoja.Range("A9:G9").Font.Italic = True
                    hoja.Range("A9:G9").Font.Size = 10

                    hoja.Range("A10:G10").Merge(Reflection.Missing.Value)
                    hoja.Range("A10:G10").Value = dtOrganizacion.Rows(0)(11)
                    hoja.Range("A10:G10").Font.Italic = True
                    hoja.Range("A10:G10").Font.Size = 10
                    renglonActual = 10
                Else
                    ' When the organization block is omitted, incremento becomes 135 and is later
                    ' subtracted from the chart's top offset, which moves the chart up: its top
                    ' becomes 197 − 135 = 62 points instead of 167 with the block shown. It has no
                    ' effect unless both GRegresion and Pajustados are set.
                    incremento = 106 + 29
                End If

                ' The organization logo is stretched to a fixed 154 by 115 pixels, whatever its
                ' aspect ratio, and pasted with its corner at F5, beside the organization rows.
                ' renglonActual is set to 10 even without the organization block, so the text
                ' below starts under the logo. If the stored bytes were Nothing, imagenLogotipo is
                ' still Nothing here and the Bitmap constructor throws into the outer Catch.
                If logotipo = True Then
                    Clipboard.SetDataObject(New Bitmap(imagenLogotipo, 154, 115))
                    Dim rang As Excel.Range = Nothing
                    rang = hoja.Range("F5", Reflection.Missing.Value)
                    hoja.Paste(rang, Clipboard.GetDataObject.GetData(Windows.Forms.DataFormats.Bitmap))
                    renglonActual = 10
                End If

                ' With the regression chart requested, 15 rows are skipped to leave room for it
                ' near the top; otherwise a single spacer row is skipped. Starting from 10, the
                ' cursor becomes 25 or 11.
                If GRegresion = True Then
                    renglonActual = renglonActual + 15
                Else
                    renglonActual = renglonActual + 1
                End If

                ' The two nombre blocks run back to back. The first writes the bold "Usuario"
                ' caption, and the second writes the user's columns 5 and 6 joined by a space;
                ' each takes its own row and advances the cursor before writing.
                If nombre = True Then
                    renglonActual = renglonActual + 1
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Merge(Reflection.Missing.Value)
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Value = "Usuario"
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Bold = True
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Size = 10
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                End If

                If nombre = True Then
                    renglonActual = renglonActual + 1
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Merge(Reflection.Missing.Value)
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Value = dtUsuario.Rows(0)(5) & " " & dtUsuario.Rows(0)(6)
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Bold = False
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Size = 10
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                End If

                ' The three contact blocks cover each combination of the two flags and write at
                ' most one row. telefono alone writes user column 8, email alone writes column 7,
                ' both write column 8 then column 7 separated by a space, and neither writes
                ' nothing.
                If telefono = True And email = False Then
                    renglonActual = renglonActual + 1
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Merge(Reflection.Missing.Value)
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Value = dtUsuario.Rows(0)(8)
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Bold = False
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Size = 10
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                End If

                If telefono = False Then
                    If email = True Then
                        renglonActual = renglonActual + 1
                        hoja.Range("A" & renglonActual & ":G" & renglonActual).Merge(Reflection.Missing.Value)
                        hoja.Range("A" & renglonActual & ":G" & renglonActual).Value = dtUsuario.Rows(0)(7)
                        hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Bold = False
                        hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Size = 10
                        hoja.Range("A" & renglonActual & ":G" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                    End If
                End If
                If telefono = True Then
                    If email = True Then
                        renglonActual = renglonActual + 1
                        hoja.Range("A" & renglonActual & ":G" & renglonActual).Merge(Reflection.Missing.Value)
                        hoja.Range("A" & renglonActual & ":G" & renglonActual).Value = dtUsuario.Rows(0)(8) & " " & dtUsuario.Rows(0)(7)
                        hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Bold = False
                        hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Size = 10
                        hoja.Range("A" & renglonActual & ":G" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                    End If
                End If
                ' One empty row separates the contact details from the objectives. titulo and
                ' asunto write at the cursor and only then advance, so when both are omitted the
                ' results heading follows this gap directly.
                renglonActual = renglonActual + 1

                ' Written at the current row and then advanced, unlike the contact rows above,
                ' which advance first.
                If titulo <> Nothing Then
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Merge(Reflection.Missing.Value)
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Value = "Objetivos: " & titulo
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Bold = True
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Size = 12
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                    renglonActual = renglonActual + 1
                End If

                If asunto <> Nothing Then
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Merge(Reflection.Missing.Value)
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Value = "Importancia: " & asunto
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Bold = True
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Size = 10
                    hoja.Range("A" & renglonActual & ":G" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                    renglonActual = renglonActual + 1
                End If

                ' The results heading is written in every report, whatever the flags, and each
                ' result section that follows starts on the row after it.
                hoja.Range("A" & renglonActual & ":G" & renglonActual).Merge(Reflection.Missing.Value)
                hoja.Range("A" & renglonActual & ":G" & renglonActual).Value = "Resultados del experimento"
                hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Bold = True
                hoja.Range("A" & renglonActual & ":G" & renglonActual).Font.Size = 12
                hoja.Range("A" & renglonActual & ":G" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                renglonActual = renglonActual + 1

                ' Writes one row. The pulse sequence caption goes in A:B, with the text of the
                ' first checked option in C, tested in the order rbPGSE, rbSTEBPP, rbDTSE,
                ' rbDTSEBPP. The gradient shape caption goes in D:E with its value in F. If none
                ' of the four options is checked, A to C stay empty. The shape is "Seno" only when
                ' rbSeno is checked and "Rectangular" in every other case, and pulso is reused to
                ' hold it.
                If CarExperimento = True Then
                    Dim pulso As String
                    Dim forma As String

                    If rbPGSE.Checked Then
                        pulso = "Secuencia de pulsos: "
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Merge(Reflection.Missing.Value)
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Value = pulso
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Font.Bold = True
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Font.Size = 10
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        ' The option's own caption text is what reaches the report, so changing
                        ' the control's Text changes the cell.
                        pulso = rbPGSE.Text
                        hoja.Range("C" & renglonActual).Value = pulso
                        hoja.Range("C" & renglonActual).Font.Bold = False
                        hoja.Range("C" & renglonActual).Font.Size = 10
                        hoja.Range("C" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                    ElseIf rbSTEBPP.Checked Then
                        pulso = "Secuencia de pulsos: "
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Merge(Reflection.Missing.Value)
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Value = pulso
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Font.Bold = True
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Font.Size = 10
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        pulso = rbSTEBPP.Text
                        hoja.Range("C" & renglonActual).Value = pulso
                        hoja.Range("C" & renglonActual).Font.Bold = False
                        hoja.Range("C" & renglonActual).Font.Size = 10
                        hoja.Range("C" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                    ElseIf rbDTSE.Checked Then
                        pulso = "Secuencia de pulsos: "
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Merge(Reflection.Missing.Value)
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Value = pulso
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Font.Bold = True
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Font.Size = 10
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        pulso = rbDTSE.Text
                        hoja.Range("C" & renglonActual).Value = pulso
                        hoja.Range("C" & renglonActual).Font.Bold = False
                        hoja.Range("C" & renglonActual).Font.Size = 10
                        hoja.Range("C" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                    ElseIf rbDTSEBPP.Checked Then
                        pulso = "Secuencia de pulsos: "
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Merge(Reflection.Missing.Value)
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Value = pulso
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Font.Bold = True
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).Font.Size = 10
                        hoja.Range("A" & renglonActual & ":B" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        pulso = rbDTSEBPP.Text
                        hoja.Range("C" & renglonActual).Value = pulso
                        hoja.Range("C" & renglonActual).Font.Bold = False
                        hoja.Range("C" & renglonActual).Font.Size = 10
                        hoja.Range("C" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                    End If
                    If rbSeno.Checked Then
                        forma = "Forma del gradiente: "
                        hoja.Range("D" & renglonActual & ":E" & renglonActual).Merge(Reflection.Missing.Value)
                        hoja.Range("D" & renglonActual & ":E" & renglonActual).Value = forma
                        hoja.Range("D" & renglonActual & ":E" & renglonActual).Font.Bold = True
                        hoja.Range("D" & renglonActual & ":E" & renglonActual).Font.Size = 10
                        hoja.Range("D" & renglonActual & ":E" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        pulso = "Seno"
                        hoja.Range("F" & renglonActual).Value = pulso
                        hoja.Range("F" & renglonActual).Font.Bold = False
                        hoja.Range("F" & renglonActual).Font.Size = 10
                        hoja.Range("F" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                    Else
                        forma = "Forma del gradiente: "
                        hoja.Range("D" & renglonActual & ":E" & renglonActual).Merge(Reflection.Missing.Value)
                        hoja.Range("D" & renglonActual & ":E" & renglonActual).Value = forma
                        hoja.Range("D" & renglonActual & ":E" & renglonActual).Font.Bold = True
                        hoja.Range("D" & renglonActual & ":E" & renglonActual).Font.Size = 10
                        hoja.Range("D" & renglonActual & ":E" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        pulso = "Rectangular"
                        hoja.Range("F" & renglonActual).Value = pulso
                        hoja.Range("F" & renglonActual).Font.Bold = False
                        hoja.Range("F" & renglonActual).Font.Size = 10
                        hoja.Range("F" & renglonActual).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                    End If
                    renglonActual = renglonActual + 1
                End If

                ' The sample block writes five rows per row of odtPuntoscalculados. An exception
                ' anywhere, such as a label that does not parse, silently ends the loop at that
                ' point: rows already written stay, renglonActual keeps the value it reached, and
                ' the following sections carry on from there.
                Try
                    If PMuestra = True Then
                        ' odtPuntoscalculados also drives the diffusion and shape sections, so all
                        ' three list the same peaks in the same order.
                        For Each te As DataRow In odtPuntoscalculados.Rows
                            Dim datosL As String() = CStr(te.Item(0)).Split(CChar(" "))
                            Dim datosLo As String() = datosL(1).Split(CChar("@"))
                            Dim numero As Integer = datosLo(0)

                            Dim textoCelda As String
                            If True Then
                                textoCelda = "A" & renglonActual & ":B" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                ' Each peak takes five rows: the label with its number and ppm,
                                ' then headings m, r and Núcleo over columns 1 to 3, then headings
                                ' δ, Δ, D1, D16 and Temp over columns 4, 5, 6 and 8. The Temp
                                ' column shows the sample temperature box.
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = CStr(te.Item(0))
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                ' The label row continues with "Número:" in C, numero in D, "ppm:"
                                ' in E and the text after "@" in F, all bold; the cursor advances
                                ' only after F.
                                textoCelda = "C" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = "Número:"
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "D" & renglonActual
                                ' numero is written as an Integer, while the ppm part in F is
                                ' passed as the string cut from the label.
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = numero
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "E" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = "ppm:"
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "F" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = datosLo(1)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                                renglonActual = renglonActual + 1

                                textoCelda = "A" & renglonActual & ":B" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = "m"
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "C" & renglonActual & ":D" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = "r"
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "E" & renglonActual & ":F" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = "Núcleo"
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                                renglonActual = renglonActual + 1

                                textoCelda = "A" & renglonActual & ":B" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = te.Item(1)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = False
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "C" & renglonActual & ":D" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = te.Item(2)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = False
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "E" & renglonActual & ":F" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = te.Item(3)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = False
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                                renglonActual = renglonActual + 1

                                textoCelda = "A" & renglonActual & ":B" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = "δ"
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "C" & renglonActual & ":D" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = "Δ"
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                ' Merge on a single cell such as E, F or G leaves the layout as it
                                ' is; only the two-column ranges join cells.
                                textoCelda = "E" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = "D1"
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "F" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = "D16"
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "G" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = "Temp"
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                renglonActual = renglonActual + 1
                                textoCelda = "A" & renglonActual & ":B" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = te.Item(4)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = False
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "C" & renglonActual & ":D" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = te.Item(5)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = False
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "E" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = te.Item(6)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = False
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "F" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = te.Item(8)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = False
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                textoCelda = "G" & renglonActual
                                hoja.Range(textoCelda, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(textoCelda, Reflection.Missing.Value).Value = txtTemp_muestra.Text
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Bold = True
                                hoja.Range(textoCelda, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(textoCelda, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                                renglonActual = renglonActual + 1
                            End If

                        Next
                    End If
                Catch ex As Exception
                End Try

                Try
                    If PPatron = True Then
                        ' Writes one row: the bold caption in A:B, the D value exactly as cbxD
                        ' displays it with a "D: " prefix in C:D, and the fixed units text in E:F.
                        ' The combo text is copied verbatim, so it carries whatever number format
                        ' the control shows.
                        Dim Rango As String = "A" & renglonActual & ":B" & renglonActual
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "Parámetros del patrón"
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "C" & renglonActual & ":D" & renglonActual
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "D: " & cbxD.Text
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "E" & renglonActual & ":F" & renglonActual
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "10(-9)m2s(-1)"
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                        renglonActual = renglonActual + 1

                    End If
                Catch ex As Exception
                End Try

                ' Writes two rows: a bold caption, then the fluid name from cbxFluido in A:B, the
                ' temperature caption in C:D, the txtTemperatura text in E, and the viscosity
                ' caption and value in F and G. The viscosity text goes through Format with the
                ' named "Scientific" format before it is written.
                Try
                    If FViscoso = True Then
                        Dim Rango As String = "A" & renglonActual & ":B" & renglonActual
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "Propiedades fluido viscoso"
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                        renglonActual = renglonActual + 1

                        Rango = "A" & renglonActual & ":B" & renglonActual
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "Nombre: " & cbxFluido.Text
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "C" & renglonActual & ":D" & renglonActual
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "Temperatura (K): "
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "E" & renglonActual
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = txtTemperatura.Text
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "F" & renglonActual
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "Viscosidad: "
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "G" & renglonActual
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = Format(txtViscosidad.Text, "Scientific")
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                        renglonActual = renglonActual + 1

                    End If
                Catch ex As Exception
                End Try

                ' Writes a heading row, then two rows per row of odtPuntoscalculados: the peak
                ' label, and a row with the "fcorrector" and "Difusión" values from columns 1 and
                ' 2 of odtD_calculado followed by the units text. contadorD pairs the peaks with
                ' odtD_calculado by position, so the nth peak reads the nth row. If that table has
                ' fewer rows, the access throws and the empty Catch ends the section after the
                ' rows already written.
                Try
                    If Difusion = True Then

                        Dim Rango As String = "A" & renglonActual & ":B" & renglonActual
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "Difusión"
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 12
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        renglonActual = renglonActual + 1
                        Dim contadorD As Integer = 0
                        For Each te As DataRow In odtPuntoscalculados.Rows
                            Rango = "A" & renglonActual & ":B" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = te.Item(0)
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                            renglonActual = renglonActual + 1

                            Rango = "A" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "fcorrector: "
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                            Rango = "B" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = odtD_calculado.Rows(contadorD).Item(1)
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "C" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "Difusión: "
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                            Rango = "D" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = odtD_calculado.Rows(contadorD).Item(2)
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "E" & renglonActual & ":F" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "10(-9)m2s(-1)"
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                            contadorD = contadorD + 1
                            renglonActual = renglonActual + 1
                        Next
                    End If
                Catch ex As Exception
                End Try

                Try
                    ' Writes a heading row, then six rows per peak: the label, the sphere row, the
                    ' cylinder row, the cylinder a/b row, the ellipsoid row and the ellipsoid a/b
                    ' row. Each length is followed by an "Å" cell. A text box that fails to parse
                    ' throws, and the empty Catch ends the section after the rows already written.
                    If FTamaño = True Then

                        Dim Rango As String = "A" & renglonActual & ":C" & renglonActual

                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "Forma y tamaño molecular"
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 12
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                        renglonActual = renglonActual + 1

                        ' The viscosity and the shape values are recomputed inside this loop for
                        ' each peak, from the current form state and that peak's reff.
                        For Each te As DataRow In odtPuntoscalculados.Rows
                            Rango = "A" & renglonActual & ":B" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = te.Item(0)
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                            renglonActual = renglonActual + 1

                            Rango = "A" & renglonActual & ":B" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "Esfera: "
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            ' Viscosity at the sample temperature. When bl_txtViscosidadManual is
                            ' False it is computed from coeficienteA to coeficienteD and the
                            ' txtTemperatura text; otherwise it is read from txtViscosidad.
                            ' tipoEcuacionViscosidad picks the exponent: p = A + B/T + C·T + D·T²
                            ' for 2, p = A + B/T for 1, and p = A·T^B for 0. tipoBaseViscosidad,
                            ' in Spanish or English wording, chooses 10^p or e^p, and the result
                            ' is multiplied by 10^−3.
                            Dim ViscosidadTemperatura As Double

                            If bl_txtViscosidadManual = False Then
                                ' Type 2 is handled inside this branch; types 1 and 0 go to the
                                ' ElseIf branches at the end of this If, which compare only the
                                ' Spanish base names.
                                If tipoEcuacionViscosidad = 2 Then
                                    If tipoEcuacionViscosidad = 2 Then 'Potencial
                                        If tipoBaseViscosidad = "Base decimal" Then
                                            ' Worked example with A = −1, B = 300, C = D = 0 and T
                                            ' = 300: p = −1 + 1 = 0, so the decimal base gives
                                            ' 10^0 × 10^−3 = 0.001, and the natural base gives the
                                            ' same because e^0 = 1.
                                            Dim potencia As Double = (coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * CDbl(txtTemperatura.Text) ^ 2)
                                            ViscosidadTemperatura = (10 ^ (potencia)) * (10 ^ (-3))
                                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                            Dim potencia As Double = (coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * CDbl(txtTemperatura.Text) ^ 2)
                                            ViscosidadTemperatura = (Math.E ^ (potencia)) * (10 ^ (-3))
                                        End If
                                        If tipoBaseViscosidad = "Decimal base" Then
                                            Dim potencia As Double = (coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * CDbl(txtTemperatura.Text) ^ 2)
                                            ViscosidadTemperatura = (10 ^ (potencia)) * (10 ^ (-3))
                                        ElseIf tipoBaseViscosidad = "Neperian base" Then
                                            Dim potencia As Double = (coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * CDbl(txtTemperatura.Text) ^ 2)
                                            ViscosidadTemperatura = (Math.E ^ (potencia)) * (10 ^ (-3))
                                        End If
                                    ElseIf tipoEcuacionViscosidad = 1 Then 'Exponencial
                                        If tipoBaseViscosidad = "Base decimal" Then
                                            Dim potencia As Double = (coeficienteA + coeficienteB / CDbl(txtTemperatura.Text))
                                            ViscosidadTemperatura = (10 ^ (potencia)) * (10 ^ (-3))
                                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                            Dim potencia As Double = (coeficienteA + coeficienteB / CDbl(txtTemperatura.Text))
                                            ViscosidadTemperatura = (Math.E ^ (potencia)) * (10 ^ (-3))
                                        End If
                                        If tipoBaseViscosidad = "Decimal base" Then
                                            Dim potencia As Double = (coeficienteA + coeficienteB / CDbl(txtTemperatura.Text))
                                            ViscosidadTemperatura = (10 ^ (potencia)) * (10 ^ (-3))
                                        ElseIf tipoBaseViscosidad = "Neperian base" Then
                                            Dim potencia As Double = (coeficienteA + coeficienteB / CDbl(txtTemperatura.Text))
                                            ViscosidadTemperatura = (Math.E ^ (potencia)) * (10 ^ (-3))
                                        End If
                                    ElseIf tipoEcuacionViscosidad = 0 Then 'Logarítmica
                                        If tipoBaseViscosidad = "Base decimal" Then
                                            Dim potencia As Double = (coeficienteA * (CDbl(txtTemperatura.Text) ^ (coeficienteB)))
                                            ViscosidadTemperatura = (10 ^ (potencia)) * (10 ^ (-3))
                                        ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                            Dim potencia As Double = (coeficienteA * (CDbl(txtTemperatura.Text) ^ (coeficienteB)))
                                            ViscosidadTemperatura = (Math.E ^ (potencia)) * (10 ^ (-3))
                                        End If
                                        If tipoBaseViscosidad = "Decimal base" Then
                                            Dim potencia As Double = (coeficienteA * (CDbl(txtTemperatura.Text) ^ (coeficienteB)))
                                            ViscosidadTemperatura = (10 ^ (potencia)) * (10 ^ (-3))
                                        ElseIf tipoBaseViscosidad = "Neperian base" Then
                                            Dim potencia As Double = (coeficienteA * (CDbl(txtTemperatura.Text) ^ (coeficienteB)))
                                            ViscosidadTemperatura = (Math.E ^ (potencia)) * (10 ^ (-3))
                                        End If
                                    End If
                                ElseIf tipoEcuacionViscosidad = 1 Then  'Exponencial
                                    ' For type 1 with A = 2, B = −300 and T = 300: p = 2 − 1 = 1,
                                    ' giving 10 × 10^−3 = 0.01 in base 10, or about 2.718 × 10^−3
                                    ' in base e.
                                    If tipoBaseViscosidad = "Base decimal" Then
                                        Dim potencia As Double = (coeficienteA + coeficienteB / CDbl(txtTemperatura.Text))
                                        ViscosidadTemperatura = (10 ^ (potencia)) * (10 ^ (-3))
                                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                        Dim potencia As Double = (coeficienteA + coeficienteB / CDbl(txtTemperatura.Text))
                                        ViscosidadTemperatura = (Math.E ^ (potencia)) * (10 ^ (-3))
                                    End If
                                ElseIf tipoEcuacionViscosidad = 0 Then 'Logarítmica
                                    ' For type 0, p = A·T^B; with A = 0.5, B = 0 and any positive
                                    ' T, p = 0.5, so the decimal base gives about 3.162 × 10^−3.
                                    If tipoBaseViscosidad = "Base decimal" Then
                                        Dim potencia As Double = (coeficienteA * (CDbl(txtTemperatura.Text) ^ (coeficienteB)))
                                        ViscosidadTemperatura = (10 ^ (potencia)) * (10 ^ (-3))
                                    ElseIf tipoBaseViscosidad = "Base neperiana" Then
                                        Dim potencia As Double = (coeficienteA * (CDbl(txtTemperatura.Text) ^ (coeficienteB)))
                                        ViscosidadTemperatura = (Math.E ^ (potencia)) * (10 ^ (-3))
                                    End If
                                End If
                            Else
                                ' The manual value is converted from text with the current
                                ' culture; a non-numeric entry throws, and the section's empty
                                ' Catch ends it.
                                ViscosidadTemperatura = txtViscosidad.Text
                            End If


                            ' reff is the radius taken from the matching odtDFormas row. A VB
                            ' local declared inside a loop body without an initializer keeps its
                            ' value between iterations, so if no row matches this peak, reff still
                            ' holds the previous peak's radius, or 0 for the first peak.
                            Dim reff As Double

                            ' Column 0 of odtDFormas is split at "#", and its first part is
                            ' compared with the peak label, both sides trimmed. The loop does not
                            ' stop at a match, so when several rows share a label, the last one
                            ' supplies column 5.
                            For j = 0 To odtDFormas.Rows.Count - 1
                                Dim dato() As String = CStr(odtDFormas.Rows(j).Item(0)).Split(CChar("#"))

                                If Trim(te.Item(0)) = Trim(dato(0)) Then
                                    reff = CDbl(odtDFormas.Rows(j).Item(5)) ' Radio de Storken
                                End If
                            Next
                            ' The molec. diffussion coefficient
                            Dim Dif As Double = Format((reff / (factorC * Math.PI * ViscosidadTemperatura)) * (10 ^ (10)), "Standard")

                            ' The box text is read with Spanish (es-ES) number rules, where the
                            ' comma is the decimal mark. The box is then overwritten with the
                            ' result as current-culture text, and the CDbl(txtP.Text) calls that
                            ' follow read it with the current culture. This rewrite of the form
                            ' control runs once for every peak in the loop; a point left by the
                            ' previous peak's rewrite is read as the decimal mark.
                            txtP.Text = CDbl(Convert.ToDouble(txtP.Text.Replace(".", ","), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")))
                            ' qaux = 0.312 + 0.565/p + 0.1/p² and rhh = (2p²/3)^(1/3) / (ln p +
                            ' qaux). For p = 2: qaux = 0.312 + 0.2825 + 0.025 = 0.6195,
                            ' (8/3)^(1/3) ≈ 1.387 and ln 2 ≈ 0.693, so rhh ≈ 1.387 / 1.313 ≈
                            ' 1.056. p = 0 divides by zero, and p below 0 makes the logarithm NaN.
                            Dim qaux As Double = 0.312 + (0.565 / CDbl(txtP.Text)) + (0.1 / (CDbl(txtP.Text) ^ 2))
                            Dim rhh As Double = ((2 * CDbl(txtP.Text) ^ 2 / 3) ^ (1 / 3)) / (Math.Log(CDbl(txtP.Text)) + qaux) ' The hydrodynamic radious

                            'ecu.of.rH
                            ' Dif coeff. corrected for nonsoft results
                            Dim reff2 As Double = Format((reff / (rhh * factorC * Math.PI * ViscosidadTemperatura)) * (10 ^ (10)), "Standard")
                            ' The cylinder's b is nucleoEsferico = (2·reff2³ / (3p))^(1/3), and
                            ' its a is nucleoP = p·b. With reff2 = 3 and p = 2: 2·27 / 6 = 9,
                            ' whose cube root is about 2.08, so b = 2.08 and a = 4.16.
                            Dim nucleoEsferico As Double = Format((((2 * (reff2 ^ 3)) / (3 * CDbl(txtP.Text))) ^ (1 / 3)), "Standard") ' The nucleus coeff.
                            Dim nucleoP As Double = Format((CDbl(txtP.Text) * (nucleoEsferico)), "Standard")

                            ' txtQ goes through the same culture handling as txtP above and is
                            ' likewise rewritten on every peak.
                            txtQ.Text = CDbl(Convert.ToDouble(txtQ.Text.Replace(".", ","), System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")))
                            Dim L As Double
                            Dim reeElipsoide As Double
                            Dim aElipsoide As Double
                            Dim bElipsoide As Double

                            ' The ratio q picks the formula. For q ≥ 1 the arctangent form is
                            ' used, and for q < 1 the logarithmic form. At exactly q = 1 the
                            ' arctangent branch would compute 0/0, so L takes the sphere's value
                            ' 1. Values of q at or below 0 give NaN or infinities.
                            If CDbl(txtQ.Text) >= 1 Then
                                ' L comes from ChenIteration.EllipsoidShapeFactor applied to q,
                                ' and reeElipsoide then uses the same expression as Dif with L as
                                ' an extra divisor.
                                L = ChenIteration.EllipsoidShapeFactor(CDbl(txtQ.Text))

                                reeElipsoide = Format(reff / (L * factorC * Math.PI * ViscosidadTemperatura) * (10 ^ 10), "Standard") ' The molec. diffussion coeff.
                                ' In this branch a = reeElipsoide / q^(1/3) and b = q·a; with
                                ' reeElipsoide = 4 and q = 8, a = 4 / 2 = 2 and b = 16.
                                aElipsoide = Format(reeElipsoide / CDbl(txtQ.Text) ^ (1 / 3), "Standard")
                                bElipsoide = Format(CDbl(txtQ.Text) * aElipsoide, "Standard")

                            Else
                                ' L = √(1 − q²) / (q^(2/3) · ln((1 + √(1 − q²)) / q)). For q =
                                ' 0.6: √0.64 = 0.8, 0.6^(2/3) ≈ 0.711 and ln(1.8 / 0.6) = ln 3 ≈
                                ' 1.099, so L ≈ 0.8 / 0.782 ≈ 1.02.
                                L = Math.Sqrt(1 - CDbl(txtQ.Text) ^ 2)
                                L = L / ((CDbl(txtQ.Text) ^ (2 / 3)) * Math.Log((1 + Math.Sqrt(1 - CDbl(txtQ.Text) ^ 2)) / CDbl(txtQ.Text)))

                                reeElipsoide = Format(reff / (L * factorC * Math.PI * ViscosidadTemperatura) * (10 ^ 10), "Standard") ' The molec. diffussion coeff.
                                ' Unlike the branch for q ≥ 1, a here divides by q^(2/3), while b
                                ' is still q·a. With reeElipsoide = 4 and q = 0.125, q^(2/3) =
                                ' 0.25, so a = 16 and b = 2.
                                aElipsoide = Format(reeElipsoide / CDbl(txtQ.Text) ^ (2 / 3), "Standard")
                                bElipsoide = Format(CDbl(txtQ.Text) * aElipsoide, "Standard")
                            End If

                            ' The sphere row holds the bold caption already written in A:B, Dif in
                            ' C and the "Å" unit in D, all on one row, and then the cursor moves
                            ' on.
                            Rango = "C" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = Dif
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "D" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "Å"
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                            renglonActual = renglonActual + 1

                            Rango = "A" & renglonActual & ":B" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "Cilindro: "
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            ' The cylinder row shows reff2. The row after it holds a = nucleoP in
                            ' B and b = nucleoEsferico in E, each followed by its unit.
                            Rango = "C" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = reff2
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "D" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "Å"
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                            renglonActual = renglonActual + 1

                            Rango = "A" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "a: "
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "B" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = nucleoP
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "C" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "Å"
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "D" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "b: "
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "E" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = nucleoEsferico
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "F" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "Å"
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                            renglonActual = renglonActual + 1

                            Rango = "A" & renglonActual & ":B" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "Elipsoide: "
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            ' The ellipsoid row shows reeElipsoide. The row after it holds the a
                            ' and b from whichever q branch ran above.
                            Rango = "C" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = reeElipsoide
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "D" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "Å"
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                            renglonActual = renglonActual + 1

                            Rango = "A" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "a: "
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "B" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = aElipsoide
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "C" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "Å"
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "D" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "b: "
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            Rango = "E" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = bElipsoide
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft


                            Rango = "F" & renglonActual
                            hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                            hoja.Range(Rango, Reflection.Missing.Value).Value = "Å"
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                            hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                            hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                            renglonActual = renglonActual + 1
                        Next
                    End If
                Catch ex As Exception
                End Try
                ' The fitted-points block uses its own cursor, renglonActualImagen, which starts
                ' one row below renglonActual, and writes one table per row of odt_puntos.
                ' renglonActual is not advanced here, so this block must remain the last one
                ' written. It has no inner Try, so a failure here reaches the outer Catch, and the
                ' whole workbook is discarded.
                If Pajustados = True Then

                    Dim renglonActualImagen As Integer = renglonActual + 1
                    ' contadorPinc is 0 until some peak has at least one data row and then stays
                    ' 1. It is added to the cursor at the start of each peak, so the next block
                    ' begins on the row after the last one written. Until it becomes 1, a new
                    ' block starts on the previous block's "G2" heading row.
                    Dim contadorPinc As Integer = 0
                    Dim chte As Excel.Chart = Nothing

                    ' The chart is 420 by 210 points and sits at the sheet's left edge. Its top
                    ' offset is 167 points with the organization block and 197 − incremento = 62
                    ' points without it; the 15 rows reserved earlier are the space set aside for
                    ' it.
                    If GRegresion = True Then
                        Dim oChartObjects As Excel.ChartObjects = hoja.ChartObjects(Type.Missing)
                        Dim oChartObject As Excel.ChartObject

                        If datosOrganizacion Then
                            oChartObject = oChartObjects.Add(0, 167 - incremento, 420, 210)
                        Else
                            oChartObject = oChartObjects.Add(0, 197 - incremento, 420, 210)
                        End If
                        chte = oChartObject.Chart


                        ' A scatter chart with lines. The axes are looked up through Axes(…).Item
                        ' by type and group: the category (x) axis is titled "Ln(I/Io)" and the
                        ' value (y) axis "G2 Rel". When GRegresion is off, chte stays Nothing, and
                        ' only the tables are written.
                        chte.ChartType = Excel.XlChartType.xlXYScatterLines
                        Dim axesX As Excel.Axes = chte.Axes(Reflection.Missing.Value, Excel.XlAxisGroup.xlPrimary)
                        axesX.Item(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).HasTitle = True
                        axesX.Item(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).AxisTitle.Characters().Text = "Ln(I/Io)"

                        Dim axesY As Excel.Axes = chte.Axes(Reflection.Missing.Value, Excel.XlAxisGroup.xlPrimary)
                        axesY.Item(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary).HasTitle = True
                        axesY.Item(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary).AxisTitle.Characters().Text = "G2 Rel"

                    End If

                    ' Each row of odt_puntos gives one block. Its label is parsed exactly like the
                    ' sample block's, and the block holds a caption row, a heading row for m, n
                    ' and r, a value row from columns 1 to 3, and then the "G2" and "Ln(I/Io)"
                    ' headings followed by the data rows.
                    For Each fila As DataRow In odt_puntos.Rows
                        renglonActualImagen = renglonActualImagen + contadorPinc
                        Dim texto As String = fila.Item(0)
                        Dim datosL As String() = texto.Split(CChar(" "))
                        Dim datosLo As String() = datosL(1).Split(CChar("@"))
                        Dim numero As Integer = datosLo(0)

                        Dim Rango As String = "A" & renglonActualImagen & ":B" & renglonActualImagen
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = texto
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "C" & renglonActualImagen
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "Número:"
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "D" & renglonActualImagen
                        hoja.Range(Rango, Reflection.Missing.Value).Value = numero
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "E" & renglonActualImagen
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "ppm:"
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "F" & renglonActualImagen
                        hoja.Range(Rango, Reflection.Missing.Value).Value = datosLo(1)
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                        renglonActualImagen = renglonActualImagen + 1

                        Rango = "A" & renglonActualImagen & ":B" & renglonActualImagen
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "m"
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "C" & renglonActualImagen & ":D" & renglonActualImagen
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "n"
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "E" & renglonActualImagen & ":F" & renglonActualImagen
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "r"
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                        renglonActualImagen = renglonActualImagen + 1

                        Rango = "A" & renglonActualImagen & ":B" & renglonActualImagen
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = fila.Item(1)
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "C" & renglonActualImagen & ":D" & renglonActualImagen
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = fila.Item(2)
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "E" & renglonActualImagen & ":F" & renglonActualImagen
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = fila.Item(3)
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                        renglonActualImagen = renglonActualImagen + 1

                        ' "G2" and "Ln(I/Io)" head the merged pairs B:C and D:E. The data rows use
                        ' the same pairs, which is why the series below read columns B and D.
                        Rango = "B" & renglonActualImagen & ":C" & renglonActualImagen
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "G2"
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        Rango = "D" & renglonActualImagen & ":E" & renglonActualImagen
                        hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                        hoja.Range(Rango, Reflection.Missing.Value).Value = "Ln(I/Io)"
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = True
                        hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                        hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        ' renglonInicial is the first data row, one below the headings. odt_datos
                        ' rows belong to this peak when column 0 equals numero − 1, so label
                        ' number 3 selects rows whose column 0 is 2. Matching rows write column 1
                        ' under G2 and column 4 under Ln(I/Io), in table order, and the table is
                        ' scanned in full for each peak.
                        Dim renglonInicial As Integer = renglonActualImagen + 1
                        For Each dato As DataRow In odt_datos.Rows
                            If dato.Item(0) = numero - 1 Then
                                renglonActualImagen = renglonActualImagen + 1

                                Rango = "B" & renglonActualImagen & ":C" & renglonActualImagen
                                hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(Rango, Reflection.Missing.Value).Value = dato.Item(1)
                                hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                                hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                Rango = "D" & renglonActualImagen & ":E" & renglonActualImagen
                                hoja.Range(Rango, Reflection.Missing.Value).Merge(Reflection.Missing.Value)
                                hoja.Range(Rango, Reflection.Missing.Value).Value = dato.Item(4)
                                hoja.Range(Rango, Reflection.Missing.Value).Font.Bold = False
                                hoja.Range(Rango, Reflection.Missing.Value).Font.Size = 10
                                hoja.Range(Rango, Reflection.Missing.Value).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                                contadorPinc = 1
                            End If
                        Next
                        ' renglonFinal is the last row written for this peak, and the chart series
                        ' below spans renglonInicial to renglonFinal.
                        Dim renglonFinal As Integer = renglonActualImagen

                        If Not chte Is Nothing Then

                            ' Each peak adds one series named with its label. The x values come
                            ' from column B and the y values from column D, the left cells of the
                            ' merged G2 and Ln(I/Io) pairs. The series refers to the cells, so the
                            ' chart shows whatever they hold.
                            Dim objAx As Excel.Series = CType(chte.SeriesCollection(Reflection.Missing.Value), Excel.SeriesCollection).NewSeries
                            objAx.Name = texto
                            Rango = "B" & renglonInicial & ":B" & renglonFinal
                            objAx.XValues = hoja.Range(Rango, Reflection.Missing.Value)

                            Rango = "D" & renglonInicial & ":D" & renglonFinal
                            objAx.Values = hoja.Range(Rango, Reflection.Missing.Value)
                        End If
                    Next
                    If Not chte Is Nothing Then
                        ' Refresh redraws the chart once, after every peak's series has been
                        ' added.
                        chte.Refresh()
                    End If

                End If

                ' Excel is shown with the unsaved workbook open and left running for the user to
                ' save or close. Only the sheet reference is set to Nothing here, and Excel is not
                ' quit on success.
                aplicacionExcel.Visible = True

                hoja = Nothing
            Catch ex As Exception
                ' Any exception not absorbed by a section's empty Catch ends up here. The message
                ' is shown with an information icon, and the partly built report is thrown away.
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Try
                    If Not (libro Is Nothing) Then
                        Try
                            ' Saved is set to False and Close is then called with SaveChanges
                            ' False, so the workbook closes without saving and without a prompt. A
                            ' failure while closing is written to the trace output rather than
                            ' shown, leaving the message already displayed as the only one.
                            libro.Saved = False
                            libro.Close(False, sinValor, sinValor)
                        Catch exClose As Exception
                            Trace.TraceError("No se pudo cerrar el libro del informe: " & exClose.ToString())
                        End Try
                    End If
                Finally
                    ' The references are cleared in Finally, so they are dropped whether or not
                    ' the close succeeded.
                    hoja = Nothing
                    libro = Nothing
                End Try
                If Not (aplicacionExcel Is Nothing) Then
                    Try
                        ' Quit ends the Excel instance this call started. A failure is traced, and
                        ' the variable is cleared either way.
                        aplicacionExcel.Quit()
                    Catch exApp As Exception
                        Trace.TraceError("No se pudo cerrar Excel tras el error del informe: " & exApp.ToString())
                    End Try
                    aplicacionExcel = Nothing
                End If
            End Try
        End Using
    End Sub

End Class
