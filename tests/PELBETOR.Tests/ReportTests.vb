Imports System.Reflection
Imports System.Globalization

Public Class ReportTests
    ''' <summary>
    ''' Both public and non-public members are searched, so Answer finds the message box's text
    ''' field whatever its visibility.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>The fit window with the synthetic attenuation ln(I/Io) = -2.5·G², opened as LegacyReviewSession does.</summary>
    Private Shared Function OpenFitWindow(folder As String, Optional lineCount As Integer = 1) As PELBETOR.ajusteGrafica
        ' The eight points follow I = 10⁶·exp(-2.5·G²) with G from 0.08 to 0.64, so G² runs from
        ' 0.0064 to 0.4096. Measured from the first point, the last ln(I/Io) is -2.5·(0.4096 −
        ' 0.0064) = -1.008, which is the value the Excel and PostScript tests look for.
        Dim points As New PELBETOR.puntosaajustar()
        Dim lines As New PELBETOR.rectasaajustar()
        Dim folders As New PELBETOR.carpetasExperimento()
        For i As Integer = 0 To 7
            ' For i = 0 this gives 0.08, and for i = 7 it gives 0.64.
            Dim g As Double = 0.08 * (i + 1)
            points.añadir(i.ToString(), New PELBETOR.puntoajuste With {.X = 4.2, .Y = 1000000.0 * Math.Exp(-2.5 * g * g)})
            ' Each point gets a selected experiment folder under the same key, named Experiment 1
            ' to Experiment 8.
            folders.añadir(i.ToString(), New PELBETOR.carpetasYAseleccionadas With {.Carpeta = "Experiment " & (i + 1), .Seleccionada = True})
        Next
        ' Every line is added with the same points object, so with lineCount 2 both lines hold
        ' identical data. The diffusion Excel test depends on this when it expects equal size
        ' rows.
        For line = 0 To lineCount - 1
            lines.añadir(line.ToString(), points)
        Next
        Dim root = Path.Combine(folder, "synthetic-bruker")
        For acquisition As Integer = 1 To 8
            ' The session's private static WriteSpectrum is reached through reflection and writes
            ' one spectrum per acquisition number, 1 to 8, each into its own subfolder of root,
            ' one for each experiment folder.
            GetType(PELBETOR.LegacyReviewSession).GetMethod("WriteSpectrum", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, New Object() {Path.Combine(root, acquisition.ToString()), acquisition})
        Next
        Dim fit As New PELBETOR.ajusteGrafica()
        ' The window gets the data directory, then the lines, then the folder range 0 to 7, which
        ' covers all eight folders.
        fit.directoriodp(root, "Sintético", "1")
        fit.rectas_ajustas(lines)
        fit.copiar_carpetasexperimentos(folders, 0, 7)
        ' The start G is written in the current culture, so the window reads it as the first
        ' point's G, 0.08.
        DirectCast(Member(fit, "tstbStartG2"), ToolStripTextBox).Text = 0.08.ToString(CultureInfo.CurrentCulture)
        fit.Show()
        Pump()
        Return fit
    End Function

    ''' <summary>The fit window and, through its Difusión button, the diffusion window filled so it computes D: standard H2O, PGSE, rectangular, water at 298,15 K.</summary>
    Private Shared Function OpenDiffusionWindow(fit As PELBETOR.ajusteGrafica) As PELBETOR.parámetrosDifusion
        ' The button opens the diffusion window, and Last picks the newest one if others are still
        ' open.
        DirectCast(Member(fit, "tsb_parametros"), ToolStripButton).PerformClick()
        Pump()
        Dim form = Application.OpenForms.OfType(Of PELBETOR.parámetrosDifusion)().Last()
        ' Both timers are stopped so that their tick handlers run only when the test calls them
        ' below, in a fixed order, rather than whenever a tick arrives.
        DirectCast(Member(form, "Timer1"), Timer).Stop()
        DirectCast(Member(form, "Timer2"), Timer).Stop()
        DirectCast(Member(form, "cbxDNombre"), ComboBox).SelectedIndex = 1
        DirectCast(Member(form, "rbPGSE"), RadioButton).Checked = True
        DirectCast(Member(form, "rbRec"), RadioButton).Checked = True
        DirectCast(Member(form, "txtTemp_muestra"), TextBox).Text = "298,15"
        DirectCast(Member(form, "chkMismonucleo"), CheckBox).Checked = True
        DirectCast(Member(form, "cbxNucleo"), ComboBox).SelectedIndex = 0
        ' The Validating handler is called directly because no focus change happens to raise it.
        ' The sequence then runs: accept the settings, Timer1's tick, the fluid choice with its
        ' change handler, and last Timer2's tick, which leaves the computed D in the window.
        Invoke(form, "txtTemp_muestra_Validating", form, New ComponentModel.CancelEventArgs())
        Invoke(form, "btnAceptarM_Click", form, EventArgs.Empty)
        Invoke(form, "Timer1_Tick", form, EventArgs.Empty)
        DirectCast(Member(form, "cbxFluido"), ComboBox).SelectedIndex = 0
        Invoke(form, "cbxFluido_SelectedIndexChanged", form, EventArgs.Empty)
        Invoke(form, "Timer2_Tick", form, EventArgs.Empty)
        Return form
    End Function

    <Fact>
    Public Sub DiffusionPdfReportHoldsTheSlopeAndTheDiffusionCoefficient()
        Dim folder = NewDataFolder()
        Dim fit = OpenFitWindow(folder)
        Dim diffusion = OpenDiffusionWindow(fit)
        Try
            ' The report is always written to TEMP\doctemp.pdf under the startup path. Deleting it
            ' first stops a file from an earlier run from passing the checks; File.Delete raises
            ' no error when the file is missing.
            Dim report = Path.Combine(Application.StartupPath, "TEMP", "doctemp.pdf")
            File.Delete(report)
            Invoke(diffusion, "APDFToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            Dim options = Application.OpenForms.OfType(Of PELBETOR.opcionesInformeGraficapdf)().Last()
            DirectCast(Member(options, "chkPuntos"), CheckBox).Checked = True
            DirectCast(Member(options, "chkDifusion"), CheckBox).Checked = True
            DirectCast(Member(options, "chkFTamaño"), CheckBox).Checked = True
            DirectCast(Member(options, "btnAceptar"), Button).PerformClick()
            Pump()
            ' The PDF viewer window being open shows that the export went through.
            Assert.True(Application.OpenForms.OfType(Of PELBETOR.visorPDF)().Any())
            ' Given "-" as its output, pdftotext writes the extracted text to standard output, so
            ' pdftotext must be on the PATH.
            Using pdftotext = Process.Start(New ProcessStartInfo("pdftotext", """" & report & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                Dim text = pdftotext.StandardOutput.ReadToEnd()
                Assert.Contains("Puntos ajustados en el proyecto", text)
                ' The slope is expected as the current culture prints -2.5, and the coefficient
                ' below is expected in the same format.
                Assert.Contains((-2.5).ToString(CultureInfo.CurrentCulture), text)
                ' The coefficient is read from column 2 of the first row of the window's D table.
                Dim coefficient = CDbl(DirectCast(Member(diffusion, "odtD_calculado"), DataTable).Rows(0)(2))
                Assert.Contains(coefficient.ToString(CultureInfo.CurrentCulture), text)
                ' The ellipsoid's a and b as the window shows them (Q = 2), not the cylinder's.
                Dim ellipsoid = text.Substring(text.IndexOf("Elipsoide"))
                Assert.Contains(DirectCast(Member(diffusion, "txtElipsoidea"), TextBox).Text, ellipsoid)
                Assert.Contains(DirectCast(Member(diffusion, "txtElipsoideb"), TextBox).Text, ellipsoid)
            End Using
            ' Again on an English machine, with the organisation and its logo: P "2,5" and Q "1,5"
            ' print 2.5 and 1.5 after the row's write-back, and the stored logo is one image more.
            Dim images = ImageCount(report)
            Dim culture = Threading.Thread.CurrentThread.CurrentCulture
            ' The previous culture is restored in Finally, so a failing export cannot leave en-US
            ' in place for later tests.
            Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            Try
                DirectCast(Member(diffusion, "txtP"), TextBox).Text = "2,5"
                DirectCast(Member(diffusion, "txtQ"), TextBox).Text = "1,5"
                Invoke(diffusion, "APDFToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                options = Application.OpenForms.OfType(Of PELBETOR.opcionesInformeGraficapdf)().Last()
                DirectCast(Member(options, "chkPuntos"), CheckBox).Checked = True
                DirectCast(Member(options, "chkDifusion"), CheckBox).Checked = True
                DirectCast(Member(options, "chkFTamaño"), CheckBox).Checked = True
                DirectCast(Member(options, "chkDatosGrInvestigacion"), CheckBox).Checked = True
                DirectCast(Member(options, "chkLogotipo"), CheckBox).Checked = True
                DirectCast(Member(options, "btnAceptar"), Button).PerformClick()
                Pump()
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Using pdftotext = Process.Start(New ProcessStartInfo("pdftotext", """" & report & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                Dim text = pdftotext.StandardOutput.ReadToEnd()
                ' The \s on each side makes the value match as its own token after its label.
                Assert.Matches("P:\s+2\.5\s", text)
                Assert.Matches("Q:\s+1\.5\s", text)
            End Using
            Assert.Equal(images + 1, ImageCount(report))
        Finally
            fit.Close()
        End Try
    End Sub

    ''' <summary>Pictures drawn in the PDF (pdfimages lists each one as "image", its transparency as "mask").</summary>
    Private Shared Function ImageCount(pdf As String) As Integer
        Using pdfimages = Process.Start(New ProcessStartInfo("pdfimages", "-list """ & pdf & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' pdfimages -list prints header lines and then a table whose third column is the type.
            ' Only lines whose third space-separated field is "image" are counted, so mask rows
            ' and header lines are left out; an empty line has no third field, so
            ' ElementAtOrDefault gives Nothing.
            Return pdfimages.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).ElementAtOrDefault(2) = "image")
        End Using
    End Function

    ''' <summary>Runs the action while a timer answers each modal window it opens: a file dialog is accepted, a message box closed; returns the message texts.</summary>
    Private Shared Function Answer(action As Action) As List(Of String)
        Dim texts As New List(Of String)
        ' The timer ticks every 200 ms while the action runs, because a modal dialog's own message
        ' loop keeps delivering the ticks. Using disposes the timer once the action returns, after
        ' which nothing else is answered.
        Using answerer As New Timer With {.Interval = 200}
            AddHandler answerer.Tick, Sub()
                                          ' ToList takes a snapshot, because closing a form
                                          ' changes OpenForms while it is being enumerated.
                                          For Each open As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                              ' Mono's message box keeps its text in msgbox_text.
                                              Dim message = open.GetType().GetField("msgbox_text", Flags)
                                              If message Is Nothing Then
                                                  ' Any other modal form, such as a file dialog, is
                                                  ' accepted through its AcceptButton.
                                                  DirectCast(open.AcceptButton, Button).PerformClick()
                                              Else
                                                  texts.Add(CStr(message.GetValue(open)))
                                                  open.Close()
                                              End If
                                          Next
                                      End Sub
            answerer.Start()
            action()
        End Using
        ' The texts come in the order the message boxes were closed, and the list is empty when
        ' none appeared.
        Return texts
    End Function

    <Fact>
    Public Sub FitPdfReportOpensTheViewerWhichReportsAMissingReader()
        Dim folder = NewDataFolder()
        Dim fit = OpenFitWindow(folder)
        Try
            Dim report = Path.Combine(Application.StartupPath, "TEMP", "doctemp.pdf")
            File.Delete(report)
            Invoke(fit, "APDFToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            Dim options = Application.OpenForms.OfType(Of PELBETOR.opcionesInformeGraficapdf)().Last()
            ' The options dialog is left at its defaults, so only OK is pressed.
            DirectCast(Member(options, "btnAceptar"), Button).PerformClick()
            Pump()
            Assert.True(File.Exists(report))
            Dim viewer = Application.OpenForms.OfType(Of PELBETOR.visorPDF)().Last()
            ' No xdg-open on this machine: the viewer's own message instead of a crash.
            Dim texts = Answer(Sub() DirectCast(Member(viewer, "OpenPdfButton"), Button).PerformClick())
            ' Only the opening of the viewer's message is checked.
            Assert.Contains(texts, Function(t) t.StartsWith("No se ha podido abrir el lector PDF"))
            viewer.Close()
        Finally
            fit.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PostScriptExportFromTheFitWindowHoldsThePlot()
        Dim folder = NewDataFolder()
        ' Two identical lines, so hiding one of them is visible in the legend.
        Dim fit = OpenFitWindow(folder, 2)
        Try
            ' The second line is hidden: the legend counts only the shown line.
            DirectCast(Member(fit, "dgvPuntos"), DataGridView).Rows(1).Cells("Mostrar").Value = False
            Dim target = Path.Combine(folder, "ajuste.ps")
            ' Setting the save dialog's file name in advance means Answer's accept click saves the
            ' export to target.
            DirectCast(Member(fit, "sfdExcel"), SaveFileDialog).FileName = target
            ' An empty list means no message box appeared during the export.
            Assert.Empty(Answer(Sub() Invoke(fit, "APostScriptToolStripMenuItem_Click_1", Nothing, EventArgs.Empty)))
            Dim postScript = File.ReadAllText(target)
            Assert.StartsWith("%!PS-Adobe-3.0 EPSF-3.0", postScript)
            ' The fit line, and the first and last points at x = 120 + 1800·G², y = 2000 + 250·ln(I/Io).
            Assert.Contains("120 2010 Pa 1800 -628 Pd Draw", postScript)
            ' Tracing the formula: the first point has G² = 0.0064, so x = 120 + 11.52 ≈ 132 and y
            ' = 2000 + 250·0 = 2000. The last point has G² = 0.4096, so x = 120 + 737.28 ≈ 857 and
            ' y = 2000 − 252 = 1748.
            Assert.Contains("132 2000 Pl", postScript)
            Assert.Contains("857 1748 Pl", postScript)
            Assert.Contains("80 2300 translate", postScript)
        Finally
            fit.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ExcelReportFromTheFitWindowHoldsTheFitPoints()
        Dim folder = NewDataFolder()
        Dim fit = OpenFitWindow(folder)
        Try
            Invoke(fit, "AExcelToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            Dim options = Application.OpenForms.OfType(Of PELBETOR.opcionesInformaGrafica)().Last()
            DirectCast(Member(options, "btnAceptar"), Button).PerformClick()
            Pump()
            ' All Excel-*.tsv files in the data folder's TEMP are joined, so the checks pass
            ' whichever file holds the points.
            Dim sheet = String.Join(Environment.NewLine, Directory.GetFiles(Path.Combine(folder, "TEMP"), "Excel-*.tsv").Select(AddressOf File.ReadAllText))
            ' 0.4096 is the last G² (0.64²), and -1.008 is its ln(I/Io) measured from the first
            ' point; both are written with a decimal dot.
            Assert.Contains("0.4096", sheet)
            Assert.Contains("-1.008", sheet)
        Finally
            fit.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DiffusionExcelReportHoldsTheSlopeAndTheDiffusionCoefficient()
        Dim folder = NewDataFolder()
        Dim fit = OpenFitWindow(folder, 2)
        Dim diffusion = OpenDiffusionWindow(fit)
        Try
            Invoke(diffusion, "AExcelToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            Dim options = Application.OpenForms.OfType(Of PELBETOR.opcionesInformeDifusion)().Last()
            DirectCast(Member(options, "chkPuntos"), CheckBox).Checked = True
            DirectCast(Member(options, "chkDifusion"), CheckBox).Checked = True
            DirectCast(Member(options, "chkMuestra"), CheckBox).Checked = True
            DirectCast(Member(options, "btnAceptar"), Button).PerformClick()
            Pump()
            Dim sheet = String.Join(Environment.NewLine, Directory.GetFiles(Path.Combine(folder, "TEMP"), "Excel-*.tsv").Select(AddressOf File.ReadAllText))
            ' The fit's row m, n, r; n is the intercept of the line, not a constant.
            Dim fitRow = DirectCast(Member(diffusion, "odt_puntos"), DataTable).Rows(0)
            ' r is 1 because the synthetic points lie exactly on the line, and the intercept is
            ' formatted invariantly to match the sheet.
            Assert.Contains(String.Join(vbTab, "-2.5", "", Convert.ToString(fitRow(2), CultureInfo.InvariantCulture), "", "1"), sheet)
            ' The sample's δ 2 ms and Δ 50 ms under their own headings.
            Assert.Contains(String.Join(vbTab, "δ", "", "Δ", "", "D1", "D16", "Temp") & Environment.NewLine & String.Join(vbTab, "2", "", "50", ""), sheet)
            ' D is compared against the first row's column 2 of the window's D table, formatted
            ' invariantly.
            Assert.Contains("Difusión: " & vbTab & Convert.ToString(DirectCast(Member(diffusion, "odtD_calculado"), DataTable).Rows(0)(2), CultureInfo.InvariantCulture), sheet)
            ' Again on an English machine with the sizes: P "2,5" and Q "1,5" give both (equal) lines
            ' the same cylinder and ellipsoid, though the first line's write-back left points in the boxes.
            Dim before = Directory.GetFiles(Path.Combine(folder, "TEMP"), "Excel-*.tsv")
            Dim culture = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            Try
                DirectCast(Member(diffusion, "txtP"), TextBox).Text = "2,5"
                DirectCast(Member(diffusion, "txtQ"), TextBox).Text = "1,5"
                ' The temperature is typed with a dot, as en-US expects.
                DirectCast(Member(diffusion, "txtTemperatura"), TextBox).Text = "298.15"
                Invoke(diffusion, "AExcelToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                options = Application.OpenForms.OfType(Of PELBETOR.opcionesInformeDifusion)().Last()
                DirectCast(Member(options, "chkFTamaño"), CheckBox).Checked = True
                DirectCast(Member(options, "btnAceptar"), Button).PerformClick()
                Pump()
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Dim rows = Directory.GetFiles(Path.Combine(folder, "TEMP"), "Excel-*.tsv").Except(before).SelectMany(AddressOf File.ReadAllLines).ToList()
            For Each shape In {"Cilindro: ", "Elipsoide: "}
                Dim sizes = rows.Where(Function(l) l.StartsWith(shape)).ToList()
                ' There is one row per shape for each of the two identical lines. The rows must be
                ' equal and must not contain Infinity.
                Assert.Equal(2, sizes.Count)
                Assert.DoesNotContain("Infinity", sizes(0))
                Assert.Equal(sizes(0), sizes(1))
            Next
        Finally
            fit.Close()
        End Try
    End Sub
End Class
