Imports System.Data.SQLite
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.Reflection
Imports System.Text

''' <summary>
''' The landed pieces checked by use, in process: the shipped seed, the saved-project report
''' (gestionProyectos), the new-viscosity dialog, the main window's catalogue and tray menus, the
''' Bruker trace and the fit plot image. Message boxes the program raises are closed and recorded,
''' so a refusal can be seen and nothing waits for a click.
''' </summary>
Public Class LandedPiecesTests
    ''' <summary>
    ''' Static and non-public members are included so that reflection reaches private timer fields
    ''' and shared members.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    <Fact>
    Public Sub SeedMakesAHealthyDataFolderWhoseCatalogueTheDiffusionWindowLoads()
        NewDataFolder()
        ' The seeded database must pass the integrity check with the answer "ok".
        Assert.Equal("ok", PELBETOR.LegacySqlite.IntegrityCheck(PELBETOR.LegacyEnvironment.DatabasePath))
        Using connection = PELBETOR.LegacySqlite.OpenConnection(PELBETOR.LegacyEnvironment.DatabasePath, True)
            ' Names are sorted ignoring case, which is why "idiomas" follows
            ' "Difusion_tamaño_einstein" in the expected list. Any added or missing table fails
            ' the comparison.
            Dim tables = PELBETOR.LegacySqlite.UserTables(connection).Rows.Cast(Of DataRow)().Select(Function(row) CStr(row("TABLE_NAME"))).OrderBy(Function(name) name, StringComparer.OrdinalIgnoreCase)
            Assert.Equal({"Datos", "Difusion_difusion", "Difusion_parametros", "Difusion_rectas", "Difusion_tamaño_einstein", "idiomas", "lengua", "misecuencia", "Nucleos", "Patrones", "Proyectos", "Puntos", "Viscosidad"}, tables)
        End Using
        Using fit = NewFit(), diffusion = NewDiffusion(fit)
            ' The seed must give the diffusion window at least two standards and six nuclei.
            Assert.True(Combo(diffusion, "cbxDNombre").Items.Count >= 2)
            Assert.True(Combo(diffusion, "cbxNucleo").Items.Count >= 6)
            Dim water = WaterViscosity(diffusion, 298.15)
            ' Water's viscosity near 298.15 K is about 0.00089 Pa·s, which this narrow range
            ' brackets.
            Assert.InRange(water, 0.00088, 0.0009)
            ' The fit window is closed before Using disposes the diffusion window and the fit.
            fit.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ProjectSavedAsTheFitWindowSavesOpensWithSpectrumAndLines()
        NewDataFolder()
        ' Only the NC_proc line differs from the healthy processing text, so the spectrum must
        ' still load.
        Dim projectId = SaveProject(ProcessingBytes("##$NC_proc= 1"))
        Using report As New PELBETOR.gestionProyectos()
            report.Show()
            report.datosBusquedaBBDD(PELBETOR.LegacyCloud.CurrentUserId, "Proyecto de prueba", Nothing, projectId)
            Pump()
            Assert.Equal("Loaded", report.ArchivedSpectrumStatus)
            Assert.Equal(1, Plot(report, "zgcEspectro").GraphPane.CurveList.Count)
            Dim lines = DirectCast(report.Controls.Find("dgvRectas", True).Single(), DataGridView)
            ' The grid's new-row placeholder is skipped, so the single line SaveProject stores is
            ' counted once.
            Assert.Equal(1, lines.Rows.Cast(Of DataGridViewRow)().Count(Function(row) Not row.IsNewRow))
            Assert.Equal("Loaded", report.SavedReportPlotStatus)
            ' SaveProject stores four data points for its line, so the plotted curves must hold at
            ' least four points.
            Assert.True(Plot(report, "zgcRectas").GraphPane.CurveList.Sum(Function(curve) curve.Points.Count) >= 4)
        End Using
        ' Neither loading the spectrum nor loading the plot may write the program's error log.
        Assert.False(File.Exists(Path.Combine(PELBETOR.LegacyEnvironment.DataDirectory, "errors.log")))
    End Sub

    <Fact>
    Public Sub ProjectWithADamagedProcsBlobShowsUnavailableWithTheReason()
        NewDataFolder()
        ' Only the BYTORDP line is changed. The report must refuse the spectrum and name that key
        ' in its reason.
        Dim projectId = SaveProject(ProcessingBytes("##$BYTORDP= 1"))
        Using report As New PELBETOR.gestionProyectos()
            report.Show()
            report.datosBusquedaBBDD(PELBETOR.LegacyCloud.CurrentUserId, "Proyecto de prueba", Nothing, projectId)
            Pump()
            Assert.Equal("Unavailable", report.ArchivedSpectrumStatus)
            Assert.Contains("BYTORDP", report.ArchivedSpectrumFailure)
            Dim notice = report.Controls.Find("ArchivedSpectrumNotice", True).Single()
            ' The notice control must be shown and must carry the same failure text the report
            ' exposes.
            Assert.True(notice.Visible AndAlso notice.Text.Contains(report.ArchivedSpectrumFailure))
            Assert.Equal(0, Plot(report, "zgcEspectro").GraphPane.CurveList.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ViscosityAddedThroughTheDialogIsReadBackByTheDiffusionFluidList()
        NewDataFolder()
        Using dialog As New PELBETOR.nuevaViscosidad()
            dialog.Show()
            Pump()
            Member(Of TextBox)(dialog, "txtNombre").Text = "Disolvente de prueba"
            Member(Of ComboBox)(dialog, "ComboBox1").SelectedIndex = 1
            Member(Of RadioButton)(dialog, "rbtBd").Checked = True
            ' The four numbers use a decimal comma and must come back from the diffusion window as
            ' -1.5, 375.25, 270.5 and 330.
            Member(Of TextBox)(dialog, "txtA").Text = "-1,5"
            Member(Of TextBox)(dialog, "txtB").Text = "375,25"
            Member(Of TextBox)(dialog, "txtT_min").Text = "270,5"
            Member(Of TextBox)(dialog, "txtT_max").Text = "330"
            ' No message box may appear when the filled dialog is accepted, and afterwards the
            ' dialog must be closed or hidden.
            Assert.Empty(Answering(Sub() Member(Of Button)(dialog, "btnAceptar").PerformClick()))
            Assert.True(dialog.IsDisposed OrElse Not dialog.Visible)
        End Using
        Using fit = NewFit(), diffusion = NewDiffusion(fit)
            Dim fluids = Combo(diffusion, "cbxFluido")
            Dim index = fluids.Items.Cast(Of Object)().Select(Function(item) fluids.GetItemText(item)).ToList().IndexOf("Disolvente de prueba")
            Assert.True(index >= 0)
            fluids.SelectedIndex = index
            ' C and D have no boxes filled in the dialog, so they are read back as 0.
            Assert.Equal({-1.5, 375.25, 0, 0, 270.5, 330.0}, {"coeficienteA", "coeficienteB", "coeficienteC", "coeficienteD", "Tmin", "Tmax"}.Select(Function(name) CDbl(Member(diffusion, name))))
            Assert.Equal(1, CInt(Member(diffusion, "tipoEcuacionViscosidad")))
            Assert.Equal("Base decimal", CStr(Member(diffusion, "tipoBaseViscosidad")))
            fit.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ViscosityDialogRefusesAnEmptyName()
        NewDataFolder()
        ' Counted before the dialog opens and again after, to prove the refused save stored
        ' nothing.
        Dim before = CountRows("Viscosidad")
        Using dialog As New PELBETOR.nuevaViscosidad()
            dialog.Show()
            Pump()
            Member(Of TextBox)(dialog, "txtA").Text = "1"
            ' Only txtA is filled and the name is empty, so exactly one box must appear and the
            ' dialog must stay open.
            Dim boxes = Answering(Sub() Member(Of Button)(dialog, "btnAceptar").PerformClick())
            Assert.Equal(1, boxes.Count)
            Assert.True(dialog.Visible)
        End Using
        Assert.Equal(before, CountRows("Viscosidad"))
    End Sub

    <Fact>
    Public Sub CatalogueMenuItemsAndTrayAboutOpenTheirWindows()
        NewDataFolder()
        Using main As New PELBETOR.Form1()
            ShowAnswering(main)
            Dim strip = Member(Of ToolStrip)(main, "ToolStrip1")
            Dim menu = DirectCast(strip.Items("WorkspaceCatalogueMenu"), ToolStripDropDownButton)
            ' Opening the menu lays it out; it must not fail before any item is chosen.
            menu.ShowDropDown()
            Pump()
            Dim opened As New List(Of String)
            ' The items are copied, so clicks that change the menu cannot disturb the loop.
            For Each item In menu.DropDownItems.Cast(Of ToolStripItem)().ToList()
                Try
                    ' Each entry records the item's name and the windows it opened. Boxes are
                    ' included, so an unexpected one changes the string and fails the final
                    ' comparison.
                    opened.Add(item.Name & " -> " & String.Join(",", OpenedBy(Sub() item.PerformClick())))
                Catch ex As TypeLoadException When item.Name = "SmallMoleculeWorkbench" AndAlso ex.Message.Contains("PresentationFramework")
                    ' Mono has no WPF: the workbench's 3D view cannot be created, and the click
                    ' reaches the program's error report with this reason.
                    opened.Add(item.Name & " -> SmallMoleculeWorkbench")
                End Try
            Next
            Dim tray = Member(Of ContextMenuStrip)(main, "ContextMenuStrip1")
            ' Both tray items are expected to open the about window.
            For Each item In {"ToolStripMenuItem2", "ToolStripMenuItem3"}
                opened.Add(item & " -> " & String.Join(",", OpenedBy(Sub() tray.Items(item).PerformClick())))
            Next
            ' The expected order is the menu's item order followed by the two tray items.
            Assert.Equal({"ToolStripButtonPatron -> nuevoPatron", "ToolStripButtonNucleo -> nuevoNucleo", "ToolStripButtonViscosidad -> nuevaViscosidad",
                          "ToolStripButtonSecueciaPropia -> secuenciasPropias", "ToolStripButtonGestBBDD -> _gestionDatos",
                          "SmallMoleculeWorkbench -> SmallMoleculeWorkbench", "MwosyProjectionReport -> LegacyHelpWindow",
                          "ToolStripMenuItem2 -> LegacyAboutWindow", "ToolStripMenuItem3 -> LegacyAboutWindow"}, opened)
        End Using
        Assert.False(File.Exists(Path.Combine(PELBETOR.LegacyEnvironment.DataDirectory, "errors.log")))
    End Sub

    <Fact>
    Public Sub BrukerSpectrumShowsItsTraceInTheMainWindow()
        Dim folder = NewDataFolder()
        Dim experiment = Path.Combine(folder, "bruker", "1")
        Dim data = Path.Combine(experiment, "pdata", "1")
        Directory.CreateDirectory(data)
        ' 256 points over 5120 Hz at 400 MHz span 12.8 ppm starting from an offset of 10 ppm. The
        ' lines are separated by LF alone.
        File.WriteAllText(Path.Combine(data, "procs"), "##$BYTORDP= 0" & vbLf & "##$DTYPP= 0" & vbLf & "##$SI= 256" & vbLf & "##$SW_p= 5120" & vbLf & "##$SF= 400" & vbLf & "##$OFFSET= 10" & vbLf & "##$NC_proc= 0" & vbLf)
        Using writer As New BinaryWriter(File.Create(Path.Combine(data, "1r")))
            For sample = 0 To 255
                ' The peak is a Gaussian of height 100000 centred on sample 72, five samples wide,
                ' on a baseline of 20. BinaryWriter writes each Int32 little-endian.
                writer.Write(CInt(20 + 100000 * Math.Exp(-((sample - 72) / 5.0) ^ 2)))
            Next
        End Using
        Using main As New PELBETOR.Form1()
            ShowAnswering(main)
            ' The processing parameters are read before the data file, the order in which the
            ' window loads a spectrum.
            Invoke(main, "leer_procs", experiment)
            Invoke(main, "leer_1r", experiment)
            Dim plot = Member(Of PELBETOR.ModernPlotControl)(main, "ZedGraphControl1")
            Assert.Equal(1, plot.GraphPane.CurveList.Count)
            ' The capture reads the screen, so the whole window must lie on it.
            main.Location = Point.Empty
            main.Activate()
            ' The wait gives the window time to repaint at its new place before the screen is
            ' copied.
            Pump(500)
            Using capture As New Bitmap(plot.Width, plot.Height)
                Using graphics = System.Drawing.Graphics.FromImage(capture)
                    graphics.CopyFromScreen(plot.PointToScreen(Point.Empty), Point.Empty, plot.Size)
                End Using
                Dim trace = plot.GraphPane.CurveList(0).Color
                ' A pixel matches when its three channels together differ from the curve colour by
                ' less than 40. More than 50 such pixels show the trace was actually drawn on
                ' screen.
                Assert.True(CountPixels(capture, Function(pixel) Math.Abs(CInt(pixel.R) - trace.R) + Math.Abs(CInt(pixel.G) - trace.G) + Math.Abs(CInt(pixel.B) - trace.B) < 40) > 50)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub FitPlotImageIsDrawnAtTheRequestedSize()
        NewDataFolder()
        Using fit = NewFit()
            Dim plot = Member(Of PELBETOR.ModernPlotControl)(fit, "zgcGrafica")
            ' Without docking, the size set next stays at 420 × 310.
            plot.Dock = DockStyle.None
            plot.Size = New Size(420, 310)
            Using image = DirectCast(plot.GetImage(), Bitmap)
                Assert.Equal(plot.Size, image.Size)
                Dim background = image.GetPixel(0, 0)
                ' The top-left pixel is taken as background, and more than 1000 differing pixels
                ' show something was drawn.
                Assert.True(CountPixels(image, Function(pixel) pixel.ToArgb() <> background.ToArgb()) > 1000)
            End Using
            fit.Close()
        End Using
    End Sub

    ' --- the program's paths, as its own checks reach them ---

    ''' <summary>The fit window made from eight points of ln(I/I0) = 0.016 - 2.5·G², as LegacySmoke makes it.</summary>
    Private Function NewFit() As PELBETOR.ajusteGrafica
        Dim points As New PELBETOR.puntosaajustar()
        Dim folders As New PELBETOR.carpetasExperimento()
        For i = 0 To 7
            ' tau runs 0.08, 0.16 … 0.64. For i = 0, Y = 1e6·exp(−2.5·0.0064) = 1e6·exp(−0.016),
            ' about 984127.
            Dim tau = 0.08 * (i + 1)
            points.añadir(i.ToString(CultureInfo.InvariantCulture), New PELBETOR.puntoajuste() With {.X = 4.2, .Y = 1000000.0 * Math.Exp(-2.5 * tau * tau)})
            folders.añadir(i.ToString(CultureInfo.InvariantCulture), New PELBETOR.carpetasYAseleccionadas() With {.Carpeta = "Experiment " & (i + 1), .Seleccionada = True})
        Next
        Dim lines As New PELBETOR.rectasaajustar()
        lines.añadir("0", points)
        Dim fit As New PELBETOR.ajusteGrafica()
        fit.directoriodp(Path.GetTempPath(), "Ajuste de prueba", CStr(PELBETOR.LegacyCloud.CurrentUserId))
        fit.rectas_ajustas(lines)
        ' All eight folders are copied, indices 0 through 7, each marked selected.
        fit.copiar_carpetasexperimentos(folders, 0, 7)
        ' The start value is written in the current culture and equals the first tau, 0.08.
        Member(Of ToolStripTextBox)(fit, "tstbStartG2").Text = (0.08).ToString(CultureInfo.CurrentCulture)
        ShowAnswering(fit)
        Return fit
    End Function

    ''' <summary>The diffusion window opened on the fit's results, as the fit window opens it.</summary>
    Private Function NewDiffusion(fit As PELBETOR.ajusteGrafica) As PELBETOR.parámetrosDifusion
        Dim diffusion As New PELBETOR.parámetrosDifusion()
        ' The fit's point and data tables are read by reflection and handed over as the fit window
        ' hands them.
        diffusion.copiar_puntos(Member(Of DataTable)(fit, "odtPuntos"), Member(Of DataTable)(fit, "odtDatos"))
        ' Opening the diffusion window must raise no message box.
        Assert.Empty(Answering(Sub()
                                   diffusion.Show(fit)
                                   Pump()
                               End Sub))
        ' Its timers are stopped so nothing fires between the test's own steps.
        StopTimers(diffusion)
        Return diffusion
    End Function

    ''' <summary>Saves one project with a spectrum and one line of four points through LegacyProjectStore, as ajusteGrafica.4.vb does.</summary>
    Private Function SaveProject(procs As Byte()) As Integer
        Dim spectrum As New List(Of Byte)
        ' Eight Int32 samples give 32 bytes, in the machine's byte order from BitConverter. The
        ' eight samples match SI= 8 in ProcessingBytes.
        For Each sample In {0, 10, 300, 2000, 300, 10, 0, 5}
            spectrum.AddRange(BitConverter.GetBytes(sample))
        Next
        Using scope = PELBETOR.LegacyProjectStore.BeginSave(PELBETOR.LegacyCloud.CurrentUserId)
            Dim projectId = scope.InsertProject("Proyecto de prueba", Path.GetTempPath(), "1", Date.Now, spectrum.ToArray(), procs)
            ' The −2.5 and 0.016 in this row match the ln column 0.016 − 2.5·g2 written into the
            ' data rows below.
            Dim pointId = scope.InsertPoint(projectId, New Object() {"Recta 1@4,2", -2.5, 0.016, 1.0, 1.0, 1.0, 1.0, 1.0, 1.0})
            For i = 1 To 4
                ' g2 takes the values 0.1, 0.2, 0.3 and 0.4. For 0.2 the row stores 1000·exp(−0.5)
                ' ≈ 606.5, exp(−0.5) ≈ 0.6065 and 0.016 − 0.5 = −0.484.
                Dim g2 = 0.1 * i
                scope.InsertData(projectId, pointId, New Object() {g2, 1000 * Math.Exp(-2.5 * g2), Math.Exp(-2.5 * g2), 0.016 - 2.5 * g2, "", "", 4.2, Path.GetTempPath(), CStr(i)})
            Next
            ' Commit comes last, after the project, its point and all four data rows have been
            ' inserted in the same scope.
            scope.Commit()
            Return projectId
        End Using
    End Function

    Private Function ProcessingBytes(replacement As String) As Byte()
        Dim lines = {"##$BYTORDP= 0", "##$DTYPP= 0", "##$SI= 8", "##$SW_p= 1600", "##$SF= 400", "##$OFFSET= 3", "##$NC_proc= 0"}
        ' The prefix runs through the "=", so "##$NC_proc= 1" replaces only the line starting
        ' "##$NC_proc=". A replacement without "=" gives an empty prefix, which every line
        ' matches.
        Dim prefix = replacement.Substring(0, replacement.IndexOf("="c) + 1)
        ' The lines are joined with LF, end with an LF, and are encoded as ASCII bytes.
        Return Encoding.ASCII.GetBytes(String.Join(vbLf, lines.Select(Function(line) If(line.StartsWith(prefix), replacement, line))) & vbLf)
    End Function

    ''' <summary>Chooses water in the fluid list and lets the window evaluate its equation at the temperature.</summary>
    Private Function WaterViscosity(diffusion As PELBETOR.parámetrosDifusion, kelvin As Double) As Double
        Dim fluids = Combo(diffusion, "cbxFluido")
        ' The first name starting with "Agua" is chosen. If none exists, FindIndex gives -1, and
        ' setting SelectedIndex to -1 clears the selection.
        fluids.SelectedIndex = fluids.Items.Cast(Of Object)().Select(Function(item) fluids.GetItemText(item)).ToList().FindIndex(Function(name) name.StartsWith("Agua"))
        ' The temperature is written in the current culture, the same way a user would type it.
        Member(Of TextBox)(diffusion, "txtTemperatura").Text = kelvin.ToString(CultureInfo.CurrentCulture)
        ' The window's private viscosity routine is invoked by reflection, and its result is
        ' converted with CDbl.
        Return CDbl(Invoke(diffusion, "ChenFluidViscosity"))
    End Function

    Private Function CountRows(table As String) As Integer
        Using connection = PELBETOR.LegacySqlite.OpenConnection(PELBETOR.LegacyEnvironment.DatabasePath, True)
            ' The table name is concatenated into the SQL text; callers pass a fixed name.
            Using command As New SQLiteCommand("SELECT COUNT(*) FROM " & table, connection)
                Return Convert.ToInt32(command.ExecuteScalar())
            End Using
        End Using
    End Function

    ' --- forms and message boxes ---

    ''' <summary>Shows a window, stops its timers and returns the message boxes its load raised.</summary>
    Private Function ShowAnswering(form As Form) As List(Of String)
        Dim boxes = Answering(Sub()
                                  form.Show()
                                  Pump()
                              End Sub)
        ' The timers are stopped after the load has run, so they cannot tick during the test's
        ' asserts.
        StopTimers(form)
        Return boxes
    End Function

    Private Sub StopTimers(form As Form)
        ' The field's type may be Timer or a subclass. Private fields declared on base types are
        ' not returned by GetFields, and fields holding Nothing are skipped.
        For Each timerField In form.GetType().GetFields(Flags).Where(Function(f) GetType(Windows.Forms.Timer).IsAssignableFrom(f.FieldType))
            Dim timer = TryCast(timerField.GetValue(form), Windows.Forms.Timer)
            If timer IsNot Nothing Then timer.Stop()
        Next
    End Sub

    ''' <summary>Runs an action while a timer closes each message box that appears, and returns their texts.</summary>
    Private Function Answering(action As Action) As List(Of String)
        Dim boxes As New List(Of String)
        ' The timer ticks only while messages run: inside a modal box's own loop during the
        ' action, and during the Pump that follows.
        Using closer As New Windows.Forms.Timer() With {.Interval = 150}
            AddHandler closer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
                                            ' When the box type has a msgbox_text field, its text
                                            ' is recorded after the caption; otherwise only the
                                            ' caption is kept.
                                            Dim text = box.GetType().GetField("msgbox_text", Flags)
                                            boxes.Add(box.Text & ": " & If(text Is Nothing, "", CStr(text.GetValue(box))))
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            action()
            ' The extra pumping gives a box that opens late a chance to be seen and closed.
            Pump(300)
        End Using
        Return boxes
    End Function

    ''' <summary>Runs a command and returns the type names of the windows it opened, which are then closed.</summary>
    Private Function OpenedBy(action As Action) As List(Of String)
        ' Windows already open are remembered, so Except leaves only the ones the command opened.
        ' Boxes closed by Answering are not among them.
        Dim before = Application.OpenForms.Cast(Of Form)().ToList()
        Dim boxes = Answering(action)
        Pump(300)
        Dim opened = Application.OpenForms.Cast(Of Form)().Except(before).ToList()
        For Each window In opened
            window.Close()
        Next
        Pump()
        ' Window type names come first, then each box as "MessageBox " followed by its text.
        Return opened.Select(Function(window) window.GetType().Name).Concat(boxes.Select(Function(box) "MessageBox " & box)).ToList()
    End Function

    Private Function CountPixels(image As Bitmap, match As Func(Of Color, Boolean)) As Integer
        Dim count = 0
        For y = 0 To image.Height - 1
            For x = 0 To image.Width - 1
                ' GetPixel is read for each pixel in turn, so the count visits every pixel once.
                If match(image.GetPixel(x, y)) Then count += 1
            Next
        Next
        Return count
    End Function

    Private Function Combo(instance As Object, name As String) As ComboBox
        Return Member(Of ComboBox)(instance, name)
    End Function

    Private Function Plot(form As Form, name As String) As PELBETOR.ModernPlotControl
        Return DirectCast(form.Controls.Find(name, True).Single(), PELBETOR.ModernPlotControl)
    End Function

End Class
