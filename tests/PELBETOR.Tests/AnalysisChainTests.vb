Imports System.Globalization
Imports System.Reflection
Imports System.Text

''' <summary>
''' The main analysis chain on a synthetic Bruker series: tree and spectrum, acquisition range,
''' fit, diffusion coefficient and sphere radius, save.
''' </summary>
Public Class AnalysisChainTests
    ' Decay rate of the synthetic ramp: the peak of acquisition p (1 to 8) is 1e6·exp(−K·G²) with
    ' G = 0.08·p, the gradient ramp the fit window assumes for up to 12 acquisitions.
    Private Const K As Double = 2.5
    Private Const PeakIndex As Integer = 72
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>Writes root\Synth\1…8: procs, 1r (one Gaussian peak) and acqus with wrapped D and P lists.</summary>
    Private Shared Function WriteSeries(root As String) As String
        Dim experiment = Path.Combine(root, "Synth")
        For p = 1 To 8
            Dim folder = Path.Combine(experiment, p.ToString(CultureInfo.InvariantCulture))
            Dim pdata = Path.Combine(folder, "pdata", "1")
            Directory.CreateDirectory(pdata)
            File.WriteAllLines(Path.Combine(pdata, "procs"), {"##$BYTORDP= 0", "##$SI= 256", "##$SW_p= 5120", "##$SF= 400", "##$OFFSET= 10", "##$NC_proc= 0"}, Encoding.ASCII)
            Dim height = 1000000.0 * Math.Exp(-K * (0.08 * p) ^ 2)
            Using writer As New BinaryWriter(File.Create(Path.Combine(pdata, "1r")))
                For i = 0 To 255
                    writer.Write(CInt(Math.Round(height * Math.Exp(-((i - PeakIndex) / 3.0) ^ 2))))
                Next
            End Using
            ' D1 = 2 s, D16 = 0.0002 s, D20 = Δ = 0.1 s, P30 = δ = 1500 µs; eight values a line.
            Dim d(63) As String, pw(63) As String
            For i = 0 To 63
                d(i) = "0.001" : pw(i) = "10"
            Next
            d(1) = "2" : d(16) = "0.0002" : d(20) = "0.1" : pw(30) = "1500"
            Dim lines As New List(Of String) From {"##TITLE= SYNTHETIC", "##$D= (0..63)"}
            For i = 0 To 63 Step 8
                lines.Add(String.Join(" ", d, i, 8))
            Next
            lines.Add("##$DATE= 0")
            lines.Add("##$P= (0..63)")
            For i = 0 To 63 Step 8
                lines.Add(String.Join(" ", pw, i, 8))
            Next
            lines.Add("##$PACOIL= 0")
            lines.Add("##END=")
            File.WriteAllLines(Path.Combine(folder, "acqus"), lines, Encoding.ASCII)
        Next
        Return experiment
    End Function

    ''' <summary>Closes every modal box the action shows and returns the texts it held.</summary>
    Private Shared Function Boxes(action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                            If open.Modal Then
                                                ' Mono's message box paints its text; it keeps it in msgbox_text.
                                                Dim message = open.GetType().GetField("msgbox_text", Flags)
                                                texts.Add(open.Text & " " & If(message Is Nothing, "", CStr(message.GetValue(open))))
                                                open.Close()
                                            End If
                                        Next
                                    End Sub
            closer.Start()
            action()
            Pump(300)
        End Using
        Return texts
    End Function

    ''' <summary>Main window with the working folder loaded into its tree.</summary>
    Private Shared Function OpenMain(ByRef experiment As String) As Form1
        Dim data = NewDataFolder()
        experiment = WriteSeries(Path.Combine(data, "bruker"))
        Dim main As New Form1()
        main.Show()
        Pump()
        DirectCast(Member(main, "Timer1"), Timer).Stop()
        Invoke(main, "cargarDirecctoriosBBDD", Path.GetDirectoryName(experiment))
        Return main
    End Function

    ''' <summary>Range dialog for the loaded experiment, with "De" and "Hasta" set to list indices.</summary>
    Private Shared Function ChooseRange(main As Form1, first As Integer, last As Integer) As List(Of String)
        Dim dialog As New seleccionarCarpetas()
        dialog.Show(main)
        Assert.True(dialog.procesadoexperimento(DirectCast(Member(main, "experimento"), experimento())(0), DirectCast(Member(main, "keyItemexperimento"), String())))
        SetField(dialog, "int_de", first)
        SetField(dialog, "int_hasta", last)
        Return Boxes(Sub() Invoke(dialog, "Button1_Click", dialog, EventArgs.Empty))
    End Function

    ''' <summary>Range 1…8, the peak picked, "Atenuación y difusión": returns the fit window.</summary>
    Private Shared Function Fit(main As Form1) As ajusteGrafica
        Assert.Empty(ChooseRange(main, 0, 7))
        SetField(main, "bl_CalcularCDifusion", True)
        Dim picked As New puntoSeleccioando With {.iPt = PeakIndex}
        Invoke(Member(main, "listapSeleccionado"), "añadir", "0", picked)
        Assert.Empty(Boxes(Sub() Invoke(main, "tsbCalcular_Click", main, EventArgs.Empty)))
        Return main.OwnedForms.OfType(Of ajusteGrafica)().Single()
    End Function

    <Fact>
    Public Sub TreeClickDrawsTheSpectrumInPpm()
        Dim experiment As String = Nothing
        Using main = OpenMain(experiment)
            Dim tree = DirectCast(Member(main, "TreeView1"), TreeView)
            Assert.Equal({"1", "2", "3", "4", "5", "6", "7", "8"}, tree.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
            Invoke(main, "TreeView1_NodeMouseClick", tree, New TreeNodeMouseClickEventArgs(tree.Nodes(0).Nodes(0), MouseButtons.Left, 1, 0, 0))
            Dim pane = DirectCast(Member(main, "ZedGraphControl1"), ZedGraph.ZedGraphControl).GraphPane
            Assert.Equal(256, pane.CurveList(0).Points.Count)
            Assert.Equal(10.0, pane.CurveList(0).Points(0).X, 9)
            ' ppm(k) = OFFSET − k·SW_p/(SI·SF) = 10 − 72·0.05
            Assert.Equal(6.4, pane.CurveList(0).Points(PeakIndex).X, 9)
            Assert.True(pane.XAxis.Scale.IsReverse)
        End Using
    End Sub

    <Fact>
    Public Sub ReversedRangeIsRefused()
        Dim experiment As String = Nothing
        Using main = OpenMain(experiment)
            Dim texts = ChooseRange(main, 7, 0)
            Assert.Contains(texts, Function(t) t.Contains("menor que el final"))
            Assert.False(CBool(Member(main, "bl_yaheseleccionadocarpeta")))
        End Using
    End Sub

    <Fact>
    Public Sub FitSlopeOfTheRampIsMinusK()
        Dim experiment As String = Nothing
        Using main = OpenMain(experiment)
            Dim window = Fit(main)
            Dim points = DirectCast(Member(window, "odtPuntos"), DataTable)
            Assert.Equal(1, points.Rows.Count)
            Assert.Equal(-K, CDbl(points.Rows(0)(1)), 3)
            Assert.Equal(1.0, CDbl(points.Rows(0)(3)), 6)
            window.Close()
        End Using
    End Sub
    ''' <summary>Fit → "Difusión": the diffusion window with standard 2 (H2O, PGSE, rectangular), water at 298,15 K.</summary>
    Private Shared Function Diffusion(window As ajusteGrafica) As parámetrosDifusion
        Dim before = Application.OpenForms.OfType(Of parámetrosDifusion)().ToArray()
        Assert.Empty(Boxes(Sub() Invoke(window, "tsb_parametros_Click", window, EventArgs.Empty)))
        Dim form = Application.OpenForms.OfType(Of parámetrosDifusion)().Except(before).Single()
        DirectCast(Member(form, "Timer1"), Timer).Stop()
        DirectCast(Member(form, "Timer2"), Timer).Stop()
        DirectCast(Member(form, "cbxDNombre"), ComboBox).SelectedIndex = 1
        DirectCast(Member(form, "rbPGSE"), RadioButton).Checked = True
        DirectCast(Member(form, "rbRec"), RadioButton).Checked = True
        DirectCast(Member(form, "txtTemp_muestra"), TextBox).Text = "298,15"
        DirectCast(Member(form, "chkMismonucleo"), CheckBox).Checked = True
        DirectCast(Member(form, "cbxNucleo"), ComboBox).SelectedIndex = 0
        Dim fluid = DirectCast(Member(form, "cbxFluido"), ComboBox)
        ' A fluid chosen before Aplicar is cleared by it, without computing water on the way.
        Assert.Empty(Boxes(Sub()
                               Invoke(form, "txtTemp_muestra_Validating", form, New ComponentModel.CancelEventArgs())
                               fluid.SelectedIndex = 1
                               Invoke(form, "btnAceptarM_Click", form, EventArgs.Empty)
                           End Sub))
        Assert.Equal(-1, fluid.SelectedIndex)
        Assert.Empty(Boxes(Sub()
                               Invoke(form, "Timer1_Tick", form, EventArgs.Empty)
                               fluid.SelectedIndex = 0
                               Invoke(form, "cbxFluido_SelectedIndexChanged", form, EventArgs.Empty)
                               Invoke(form, "Timer2_Tick", form, EventArgs.Empty)
                           End Sub))
        Return form
    End Function

    <Fact>
    Public Sub DiffusionCoefficientAndSphereRadiusAgreeWithStejskalTanner()
        Dim experiment As String = Nothing
        Using main = OpenMain(experiment)
            Dim window = Fit(main)
            Dim form = Diffusion(window)
            Dim row = DirectCast(Member(form, "odtPuntoscalculados"), DataTable).Rows(0)
            ' D1 is read from D[1] in seconds; δ = P30/1000 ms, Δ = D20·1000 ms.
            Assert.Equal(2.0, CDbl(row(6)), 9)
            Dim slope = CDbl(row(1)), small = CDbl(row(4)), large = CDbl(row(5))
            Assert.Equal(1.5, small, 9)
            Assert.Equal(100.0, large, 9)
            ' Stejskal–Tanner against the standard (H2O: D 2,299, m −18,325, Δ 50, δ 1,5), rectangular PGSE:
            ' D = m/((δ/δref)²·(Δ−δ/3)/(Δref−δref/3))·Dref/mref ≈ 0,15603 (·10⁻⁹ m²/s for m = −2,5).
            Dim expected = slope / ((small / 1.5) ^ 2 * (large - small / 3) / (50 - 1.5 / 3)) * 2.299 / -18.325
            Assert.Equal(expected, CDbl(DirectCast(Member(form, "odtD_calculado"), DataTable).Rows(0)(2)), 9)
            ' Water at 298,15 K: η = 10^(A + B/T + C·T + D·T²)·10⁻³ ≈ 8,908·10⁻⁴ Pa·s; sphere R = kB·T·10⁹/(D·6πη)·10¹⁰ ≈ 15,71 Å.
            Dim t = 298.15
            Dim viscosity = 10 ^ (-24.699813 + 3370.5418 / t + 0.061646383 * t - 0.00005664222 * t * t) * 0.001
            Assert.Equal(viscosity, CDbl(DirectCast(Member(form, "txtViscosidad"), TextBox).Text), 12)
            Dim radius = 1.3806504E-23 * t * 1000000000.0 / expected / (6 * Math.PI * viscosity) * 10000000000.0
            ' The form carries the friction as text with three significant digits, so the radius
            ' it shows can differ from the exact one by about 0,01 Å.
            Assert.Equal(radius, CDbl(DirectCast(Member(form, "txtResfera"), TextBox).Text), 1)
            ' SMSQ in both the standard and the sample: Δ is shortened by (1484π²−207)/(4860π²)·δ ≈ 0,301·δ in both.
            DirectCast(Member(form, "txtFgradiente"), TextBox).Text = "SMSQ"
            DirectCast(Member(form, "rb_smsq"), RadioButton).Checked = True
            SetField(form, "bl_Calcular_D", True)
            Invoke(form, "Timer1_Tick", form, EventArgs.Empty)
            Dim shortening = (1484 * Math.PI ^ 2 - 207) / (4860 * Math.PI ^ 2)
            Dim smsq = slope / ((small / 1.5) ^ 2 * (large - shortening * small) / (50 - shortening * 1.5)) * 2.299 / -18.325
            Assert.Equal(smsq, CDbl(DirectCast(Member(form, "odtD_calculado"), DataTable).Rows(0)(2)), 9)
            window.Close()
        End Using
    End Sub
    ''' <summary>The catalogue manager of the fit's user, with the project node clicked: the gestionProyectos it opens.</summary>
    Private Shared Function OpenSavedProject(user As Integer, name As String) As gestionProyectos
        Dim manager As New _gestionDatos()
        manager._identidad_usuario(user)
        manager.Show()
        Pump()
        Dim tree = DirectCast(Member(manager, "tvProyectos"), TreeView)
        Dim node = tree.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = name)
        Assert.Empty(Boxes(Sub() Invoke(manager, "tvProyectos_NodeMouseClick", tree, New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0))))
        Return DirectCast(Member(manager, "SplitContainer1"), SplitContainer).Panel2.Controls.OfType(Of gestionProyectos)().Single()
    End Function

    <Fact>
    Public Sub SaveFromTheFitListsTheProjectInTheCatalogue()
        Dim experiment As String = Nothing
        Using main = OpenMain(experiment)
            Dim window = Fit(main)
            DirectCast(Member(window, "tstb_NombreProyecto"), ToolStripTextBox).Text = "Ajuste sintético"
            ' Save validates the ramp start box, which fits again before the rows are stored.
            Assert.Empty(Boxes(Sub() Invoke(window, "GuardarToolStripButton_Click", window, EventArgs.Empty)))
            Dim project = OpenSavedProject(CInt(Member(window, "id_usuario")), "Ajuste sintético")
            Dim lines = DirectCast(Member(project, "dgvRectas"), DataGridView)
            Assert.Equal(1, lines.Rows.Count)
            Assert.Equal("Recta 1@6,40", CStr(lines.Rows(0).Cells("Nombrerecta").Value))
            Assert.Equal(-K, CDbl(lines.Rows(0).Cells("m").Value), 3)
            project.FindForm().Dispose()
            ' Closing the fit must tear it down without a handler touching the disposed plot.
            window.Close()
            Assert.True(window.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub SaveFromTheDiffusionWindowListsTheProjectAndAbrirAnalisisReopensIt()
        Dim experiment As String = Nothing
        Using main = OpenMain(experiment)
            Dim window = Fit(main)
            DirectCast(Member(window, "tstb_NombreProyecto"), ToolStripTextBox).Text = "Difusión sintética"
            Dim form = Diffusion(window)
            ' Save validates every box; the solvent radius has no default.
            DirectCast(Member(form, "txtrd"), TextBox).Text = "1,4"
            Assert.Empty(Boxes(Sub() Invoke(form, "GuardarToolStripButton_Click", form, EventArgs.Empty)))
            Dim project = OpenSavedProject(CInt(Member(window, "id_usuario")), "Difusión sintética")
            Assert.Equal(1, DirectCast(Member(project, "dgvRectas"), DataGridView).Rows.Count)
            ' "Abrir análisis" rebuilds the fit and diffusion windows, owned by the manager, from the saved copy.
            Assert.Empty(Boxes(Sub() DirectCast(Member(project, "btnAbrirAnalisis"), Button).PerformClick()))
            Dim reopened = Application.OpenForms.OfType(Of parámetrosDifusion)().Single(Function(f) f IsNot form)
            Assert.Same(project.FindForm().TopLevelControl, reopened.Owner.Owner)
            Assert.Equal(CStr(Member(Of DataTable)(form, "odt_puntos").Rows(0)("Recta")), CStr(Member(Of DataTable)(reopened, "odt_puntos").Rows(0)("Recta")))
            Assert.Equal(CDbl(Member(Of DataTable)(form, "odtD_calculado").Rows(0)(2)), CDbl(Member(Of DataTable)(reopened, "odtD_calculado").Rows(0)(2)))
            Assert.Equal(Member(Of TextBox)(form, "txtResfera").Text, Member(Of TextBox)(reopened, "txtResfera").Text)
            reopened.Owner.Close()
            project.FindForm().Dispose()
            window.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ReturnToTheFitAndContinueResumesTheSameDiffusionWindow()
        Dim experiment As String = Nothing
        Using main = OpenMain(experiment)
            Dim window = Fit(main)
            Dim form = Diffusion(window)
            Dim count = Application.OpenForms.OfType(Of parámetrosDifusion)().Count()
            Invoke(form, "Button4_Click", form, EventArgs.Empty)
            Assert.False(form.Visible)
            Assert.True(window.Visible)
            ' The fit is unchanged, so "Difusión" brings back the window with its results.
            Assert.Empty(Boxes(Sub() Invoke(window, "tsb_parametros_Click", window, EventArgs.Empty)))
            Assert.Equal(count, Application.OpenForms.OfType(Of parámetrosDifusion)().Count())
            Assert.True(form.Visible)
            Assert.Equal(1, DirectCast(Member(form, "odtD_calculado"), DataTable).Rows.Count)
            window.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DroppingOneFitOnAnotherMergesTheLinesWithoutABlankRow()
        Dim experiment As String = Nothing
        Using main = OpenMain(experiment)
            Dim source = Fit(main)
            Assert.Empty(Boxes(Sub() Invoke(main, "tsbCalcular_Click", main, EventArgs.Empty)))
            Dim target = main.OwnedForms.OfType(Of ajusteGrafica)().Single(Function(f) f IsNot source)
            ' What Timer1_Tick hands to DoDragDrop when both buttons are held on the source's graph.
            Dim dragged = DirectCast(Member(source, "odtDatos"), DataTable).Copy()
            dragged.TableName = CStr(Member(source, "numero_forms"))
            Dim plot = Member(target, "zgcGrafica")
            Dim drop As New DragEventArgs(New DataObject(dragged), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
            Invoke(target, "zgcGrafica_DragEnter", plot, drop)
            Assert.Equal(DragDropEffects.Copy, drop.Effect)
            Assert.Empty(Boxes(Sub() Invoke(target, "zgcGrafica_DragDrop", plot, drop)))
            Dim points = DirectCast(Member(target, "odtPuntos"), DataTable)
            Assert.Equal({"Recta 1@6,40", "Recta 2@6,40"}, points.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))
            Assert.All(points.Rows.Cast(Of DataRow)(), Sub(r) Assert.Equal(-K, CDbl(r(1)), 3))
            ' The grid shows the two lines and no empty row after them.
            Dim grid = DirectCast(Member(target, "dgvPuntos"), DataGridView)
            Assert.Equal({"Recta 1@6,40", "Recta 2@6,40"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("Recta").Value)))
            source.Close()
            target.Close()
        End Using
    End Sub
End Class
