Imports System.Globalization
Imports System.Reflection
Imports System.Text
Imports PELBETOR
Imports PELBETOR.Focus
Imports ZedGraph

''' <summary>
''' Resonance picking in the main window, the signed-window review and Y scale, and the point
''' values of the diffusion window's six result plots.
''' </summary>
Public Class PickingAndReviewTests
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    <Fact>
    Public Sub HoverAndDoubleClickPickTwoPeaksAndUndoRemovesTheSecond()
        NewDataFolder()
        ' A new folder name per run keeps spectra from earlier runs out of the way.
        Dim root = Path.Combine(Path.GetTempPath(), "pelbetor-pick-" & Guid.NewGuid().ToString("N"))
        ' scale 1 and noise 0 give clean peaks at points 64 and 180.
        WriteSpectrum(Path.Combine(root, "10"), 1.0, 0, New Random(1))
        Using main As New Form1()
            main.Show()
            Pump()
            Invoke(main, "leer_procs", Path.Combine(root, "10"))
            Invoke(main, "leer_1r", Path.Combine(root, "10"))
            ' The field is set by reflection rather than through the interface.
            SetField(main, "bl_CalcularCDifusion", True)
            Dim chart = DirectCast(Member(main, "ZedGraphControl1"), ModernPlotControl)
            ' Y · Full from the right-click menu, so the tallest peak is on the plot rather than marked ▲.
            Invoke(chart, "SetMode", 1)
            Pump()
            For Each peak In {64, 180}
                Dim point = chart.GraphPane.CurveList(0)(peak)
                ' The data point is turned into client pixels, so the hover text and the double
                ' click use the same place the user would point at.
                Dim pixel = chart.DataToClient(point.X, point.Y)
                Assert.StartsWith("δ ", chart.DescribeNearestOriginalPoint(pixel))
                ' The double-click handler is invoked directly with a two-click left-button event
                ' at that pixel.
                Invoke(chart, "ModernMouseDoubleClick", chart.PlotView, New MouseEventArgs(MouseButtons.Left, 2, CInt(pixel.X), CInt(pixel.Y), 0))
                Pump()
            Next
            Dim selected = DirectCast(Member(main, "listapSeleccionado"), listapuntosSeleccionados)
            Assert.Equal(2, selected.Count)
            ' Picks are keyed "0" and "1" in the order they were made.
            Assert.Equal(64, selected("0").iPt)
            Assert.Equal(180, selected("1").iPt)

            ' Ctrl+Z as the program reads it: the key-state stand-in answers from the X display.
            Xdotool("keydown ctrl keydown z")
            ' ScanKeyboard runs while xdotool holds both keys down. Finally releases them even if
            ' it throws, so they are not left pressed.
            Try
                Invoke(main, "ScanKeyboard")
            Finally
                Xdotool("keyup z keyup ctrl")
            End Try
            ' The key-up handler is invoked directly after the scan, with Ctrl+Z as its key data.
            Invoke(main, "ZedGraphControl1_KeyUp", chart, New KeyEventArgs(Keys.Z Or Keys.Control))
            Assert.Equal(1, selected.Count)
            Assert.Equal(64, selected("0").iPt)
            ' Owned windows are stopped and disposed before Using disposes the main window.
            For Each form In main.OwnedForms.ToArray() : Leave(form) : Next
        End Using
    End Sub

    <Fact>
    Public Sub SignedWindowReviewFitsTheRampAndReportsExcludedAndLowSignalPoints()
        NewDataFolder()
        Dim root = Path.Combine(Path.GetTempPath(), "pelbetor-ramp-" & Guid.NewGuid().ToString("N"))
        Dim random As New Random(7)
        Dim folders As New carpetasExperimento()
        ' Eight acquisitions at the program's default ramp, g = 0.08 … 0.64, I = exp(−4·G²); the
        ' last has lost its signal, so its S/N is below 5.
        For index = 0 To 7
            ' For example, index 3 gives g = 0.32 and a scale of exp(−4·0.1024) ≈ 0.664. Index 7
            ' gets scale 0, leaving only the baseline of 100 and ±300 noise.
            Dim g = 0.08 * (index + 1)
            WriteSpectrum(Path.Combine(root, (10 + index).ToString(CultureInfo.InvariantCulture)), If(index = 7, 0.0, Math.Exp(-4.0 * g * g)), 300, random)
            folders.añadir(index.ToString(CultureInfo.InvariantCulture), New carpetasYAseleccionadas() With {.Carpeta = "Experiment " & (10 + index).ToString(CultureInfo.InvariantCulture), .Seleccionada = True})
        Next
        Using main As New Form1()
            main.Show()
            Pump()
            Dim points As New listapuntosSeleccionados()
            ' A single pick at point 64 sits on the spectrum's larger peak.
            points.añadir("0", New puntoSeleccioando() With {.iPt = 64, .X = -7.5, .Y = 100000})
            ' The experiment, the user, the picks and the folders are placed in the main window's
            ' fields directly, so the calculation runs without opening files through the
            ' interface.
            SetField(main, "experimento", New experimento() {New experimento("QA ramp", root)})
            SetField(main, "experimentoactual", 0)
            SetField(main, "identidad_usuario", 1)
            SetField(main, "listapSeleccionado", points)
            SetField(main, "carpExp", folders)
            Invoke(main, "tsbCalcular_Click", Nothing, EventArgs.Empty)
            ' The calculation must leave exactly one fit window owned by the main window.
            Dim fit = main.OwnedForms.OfType(Of ajusteGrafica)().Single()
            Pump()
            ' The user excludes the fourth acquisition.
            DirectCast(Member(fit, "odtDatos"), DataTable).Rows(3)(7) = False

            Dim review As String = Nothing
            ' The review page is found by its caption. The timer stops itself, keeps the text of
            ' the page's only TextBox and closes the page.
            Dim closer As New Timer() With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        Dim page = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = "ln(I/I₀) · S/N ≥ 5")
                                        If page Is Nothing Then Return
                                        closer.Stop()
                                        review = Descendants(page).OfType(Of TextBox)().Single().Text
                                        page.Close()
                                    End Sub
            closer.Start()
            Invoke(fit, "ShowSignedWindowFit", fit, EventArgs.Empty)
            closer.Dispose()

            Assert.DoesNotContain("No fit", review)
            ' Eight acquisitions minus the excluded fourth and the silent eighth leave 6 in the
            ' fit.
            Assert.Contains(" · 6/8 · S/N ≥ 5", review)
            ' The line starts with the U+2212 minus sign, not a hyphen. The text after the prefix
            ' is split at " · R² = ".
            Dim rateLine = review.Split({Environment.NewLine}, StringSplitOptions.None).Single(Function(l) l.StartsWith("−m (G²) = "))
            Dim parts = rateLine.Substring("−m (G²) = ".Length).Split({" · R² = "}, StringSplitOptions.None)
            ' A slope near 4 matches the intensities written as exp(−4·G²).
            Assert.InRange(Double.Parse(parts(0), CultureInfo.CurrentCulture), 3.9, 4.1)
            Assert.True(Double.Parse(parts(1), CultureInfo.CurrentCulture) > 0.999)
            ' Each acquisition gets a row starting "Experiment ", including the ones left out,
            ' hence 8 rows.
            Dim table = review.Split({Environment.NewLine}, StringSplitOptions.None).Where(Function(l) l.StartsWith("Experiment ")).ToArray()
            Assert.Equal(8, table.Length)
            Assert.EndsWith("excluida / excluded", table(3))
            Assert.EndsWith("S/N < 5", table(7))
            Assert.EndsWith("en el ajuste / fitted", table(0))
            For Each form In main.OwnedForms.ToArray() : Leave(form) : Next
        End Using
    End Sub

    <Fact>
    Public Sub AutoScaleFollowsTheSmallPeakAndMarksTheTallOne()
        ' 0 … 10 ppm, a tall peak (1000) at 2 ppm and a small one (10) at 7 ppm on a zero baseline.
        Dim x = Enumerable.Range(0, 1001).Select(Function(i) i / 100.0).ToArray()
        ' Both peaks are Gaussians 0.02 ppm wide, at 2 and 7 ppm.
        Dim y = x.Select(Function(v) 1000 * Math.Exp(-((v - 2) / 0.02) ^ 2) + 10 * Math.Exp(-((v - 7) / 0.02) ^ 2)).ToArray()
        ' With mode 0 the top follows the small peak (10 to 12), and the tall peak's position is
        ' listed in Above.
        Dim auto = AcquiredReview.Scale({x}, {y}, Double.NegativeInfinity, Double.PositiveInfinity, 0, 0, 0)
        Assert.True(auto.Detail)
        Assert.InRange(auto.High, 10, 12)
        Assert.Equal({2.0}, auto.Above)
        ' With mode 1 the scale covers the tall peak, and nothing is listed as above.
        Dim full = AcquiredReview.Scale({x}, {y}, Double.NegativeInfinity, Double.PositiveInfinity, 1, 0, 0)
        Assert.False(full.Detail)
        Assert.True(full.High >= 1000 AndAlso full.Above.Count = 0)
        ' With mode 2 the given bounds −5 and 500 are kept, and the peak of 1000 lies above 500,
        ' so it is listed.
        Dim manual = AcquiredReview.Scale({x}, {y}, Double.NegativeInfinity, Double.PositiveInfinity, 2, -5, 500)
        Assert.Equal(-5.0, manual.Low)
        Assert.Equal(500.0, manual.High)
        Assert.Equal({2.0}, manual.Above)
    End Sub

    <Fact>
    Public Sub EachDiffusionResultPlotDescribesTheHoveredPoint()
        Dim output = Path.Combine(Path.GetTempPath(), "pelbetor-review-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(output, "data"))
        ' The seed database is copied into a fresh folder under the output path, which the
        ' environment is then initialized on.
        File.Copy(Path.Combine(ProgramFolder, "Data", "PelbeTor.seed.sqlite"), Path.Combine(output, "data", "PelbeTor.sqlite"))
        LegacyEnvironment.Initialize(Path.Combine(output, "data"))
        Using main As New Form1()
            main.Show()
            Pump()
            LegacyReviewSession.Prepare(main, output)
            Dim window = LegacyReviewSession.ScientificForm
            ' Only the cylinder and ellipsoid routines are run here; the two sphere plots must
            ' already hold points when they are checked.
            For Each routine In {"calcuolarCilindroWirtz", "calcularCilindroChen", "calcularElipsoideWirtz", "calcularElipsoideChen"}
                Invoke(window, routine)
            Next
            Dim expected As New Dictionary(Of String, String) From {
                {"zgcEsferaWirtz", "Esfera · Wirtz"}, {"zgcEsferaChen", "Esfera · Chen"},
                {"zgcCilindroWirtz", "Cilindro · Wirtz"}, {"zgcCilindroChen", "Cilindro · Chen"},
                {"zgcElipsoideWirtz", "Elipsoide · Wirtz"}, {"zgcElipsoideChen", "Elipsoide · Chen"}}
            For Each plot In expected
                Dim chart = DirectCast(Member(window, plot.Key), ModernPlotControl)
                ' The plot is brought to the front of its tabs, so it lays out and can be hovered.
                Dim parent As Control = chart
                ' Walking up the parents selects every enclosing tab page, so nested tabs all show
                ' the plot.
                Do While parent IsNot Nothing
                    If TypeOf parent Is TabPage AndAlso TypeOf parent.Parent Is TabControl Then DirectCast(parent.Parent, TabControl).SelectedTab = DirectCast(parent, TabPage)
                    parent = parent.Parent
                Loop
                chart.AxisChange()
                Pump(300)
                ' The second point of the first curve is hovered. Its expected text uses F4 for
                ' the radius and G6 for the concentration, in the current culture.
                Dim point = chart.GraphPane.CurveList(0)(1)
                Assert.Equal(String.Format(CultureInfo.CurrentCulture, "{0} · rd {1:F4} Å · C {2:G6}", plot.Value, point.X, point.Y),
                             chart.DescribeNearestOriginalPoint(chart.DataToClient(point.X, point.Y)))
            Next
            ' Every other open window is stopped and disposed before the main window is.
            For Each form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot main).ToArray() : Leave(form) : Next
        End Using
    End Sub

    ''' <summary>
    ''' A Bruker processed spectrum of 256 Int32 points (0.0390625 ppm each, 10 … 0 ppm) with
    ''' Gaussian peaks of height 100000·scale at point 64 and 40000·scale at point 180, plus uniform
    ''' noise of ±noise.
    ''' </summary>
    Private Shared Sub WriteSpectrum(folder As String, scale As Double, noise As Integer, random As Random)
        Dim processing = Path.Combine(folder, "pdata", "1")
        Directory.CreateDirectory(processing)
        File.WriteAllText(Path.Combine(processing, "procs"), "##$SI= 256" & vbLf & "##$SW_p= 4000" & vbLf & "##$SF= 400" & vbLf & "##$OFFSET= 10" & vbLf & "##$NC_proc= 0" & vbLf & "##$BYTORDP= 0" & vbLf & "##$DTYPP= 0" & vbLf, Encoding.ASCII)
        Using writer As New BinaryWriter(File.Create(Path.Combine(processing, "1r")))
            For point = 0 To 255
                ' Each peak is two points wide, and for point 64 the first term gives
                ' 100000·scale.
                Dim value = scale * (100000 * Math.Exp(-((point - 64) / 2.0) ^ 2) + 40000 * Math.Exp(-((point - 180) / 2.0) ^ 2))
                ' random.Next(−noise, noise + 1) includes both ends, and with noise 0 it always
                ' returns 0.
                writer.Write(CInt(100 + value + random.Next(-noise, noise + 1)))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The walk is depth-first, yielding each control before its own children.
    ''' </summary>
    Private Shared Iterator Function Descendants(parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandchild In Descendants(child)
                Yield grandchild
            Next
        Next
    End Function

    ''' <summary>
    ''' Stops a window's timers and disposes it. A fit window gets row -1 first, the program's own
    ''' way to suppress redrawing while its grid changes, since Mono raises grid events on dispose.
    ''' </summary>
    Private Shared Sub Leave(form As Form)
        ' Stops every timer field first, so none ticks while the window is being disposed.
        For Each timerField As FieldInfo In form.GetType().GetFields(Flags).Where(Function(f) GetType(Timer).IsAssignableFrom(f.FieldType))
            Dim timer = TryCast(timerField.GetValue(form), Timer)
            If timer IsNot Nothing Then timer.Stop()
        Next
        If TypeOf form Is ajusteGrafica Then SetField(form, "filadgvPuntos", -1)
        form.Dispose()
    End Sub

    Private Shared Sub Xdotool(arguments As String)
        ' xdotool must be on the path with an X display. The helper waits for it to exit, so the
        ' keys are down before ScanKeyboard runs; its exit code is not checked.
        Using run = Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False})
            run.WaitForExit()
        End Using
    End Sub

End Class
