Imports System.Reflection
Imports System.Globalization

Public Class ReportTests
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Private Shared Function Member(instance As Object, name As String) As Object
        Dim field = instance.GetType().GetField(name, Flags)
        If field IsNot Nothing Then Return field.GetValue(instance)
        Return instance.GetType().GetProperty(name, Flags).GetValue(instance, Nothing)
    End Function

    Private Shared Sub Invoke(instance As Object, name As String, ParamArray arguments() As Object)
        instance.GetType().GetMethod(name, Flags).Invoke(instance, arguments)
    End Sub

    ''' <summary>The fit window with the synthetic attenuation ln(I/Io) = -2.5·G², opened as LegacyReviewSession does.</summary>
    Private Shared Function OpenFitWindow(folder As String) As PELBETOR.ajusteGrafica
        Dim points As New PELBETOR.puntosaajustar()
        Dim lines As New PELBETOR.rectasaajustar()
        Dim folders As New PELBETOR.carpetasExperimento()
        For i As Integer = 0 To 7
            Dim g As Double = 0.08 * (i + 1)
            points.añadir(i.ToString(), New PELBETOR.puntoajuste With {.X = 4.2, .Y = 1000000.0 * Math.Exp(-2.5 * g * g)})
            folders.añadir(i.ToString(), New PELBETOR.carpetasYAseleccionadas With {.Carpeta = "Experiment " & (i + 1), .Seleccionada = True})
        Next
        lines.añadir("0", points)
        Dim root = Path.Combine(folder, "synthetic-bruker")
        For acquisition As Integer = 1 To 8
            GetType(PELBETOR.LegacyReviewSession).GetMethod("WriteSpectrum", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, New Object() {Path.Combine(root, acquisition.ToString()), acquisition})
        Next
        Dim fit As New PELBETOR.ajusteGrafica()
        fit.directoriodp(root, "Sintético", "1")
        fit.rectas_ajustas(lines)
        fit.copiar_carpetasexperimentos(folders, 0, 7)
        DirectCast(Member(fit, "tstbStartG2"), ToolStripTextBox).Text = 0.08.ToString(CultureInfo.CurrentCulture)
        fit.Show()
        Pump()
        Return fit
    End Function

    ''' <summary>The fit window and, through its Difusión button, the diffusion window.</summary>
    Private Shared Function OpenDiffusionWindow(fit As PELBETOR.ajusteGrafica) As PELBETOR.parámetrosDifusion
        DirectCast(Member(fit, "tsb_parametros"), ToolStripButton).PerformClick()
        Pump()
        Return Application.OpenForms.OfType(Of PELBETOR.parámetrosDifusion)().Last()
    End Function

    <Fact>
    Public Sub DiffusionPdfReportHoldsTheFitSlopeInTheDataFolder()
        Dim folder = NewDataFolder()
        Dim fit = OpenFitWindow(folder)
        Dim diffusion = OpenDiffusionWindow(fit)
        Try
            Invoke(diffusion, "APDFToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            Dim options = Application.OpenForms.OfType(Of PELBETOR.opcionesInformeGraficapdf)().Last()
            DirectCast(Member(options, "chkPuntos"), CheckBox).Checked = True
            DirectCast(Member(options, "btnAceptar"), Button).PerformClick()
            Pump()
            Dim report = Path.Combine(folder, "TEMP", "doctemp.pdf")
            Assert.True(Application.OpenForms.OfType(Of PELBETOR.visorPDF)().Any())
            Using pdftotext = Process.Start(New ProcessStartInfo("pdftotext", """" & report & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                Dim text = pdftotext.StandardOutput.ReadToEnd()
                Assert.Contains("Puntos ajustados en el proyecto", text)
                Assert.Contains((-2.5).ToString(CultureInfo.CurrentCulture), text)
            End Using
        Finally
            fit.Hide()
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
            Dim sheet = String.Join(Environment.NewLine, Directory.GetFiles(Path.Combine(folder, "TEMP"), "Excel-*.tsv").Select(AddressOf File.ReadAllText))
            Assert.Contains("0.4096", sheet)
            Assert.Contains("-1.008", sheet)
        Finally
            fit.Hide()
        End Try
    End Sub
End Class
