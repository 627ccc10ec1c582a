' Builds the attenuation-fit window and a read-only review dialog, and checks the inputs that
' fitting needs. ShowSignedWindowFit pairs each resonance's points with their acquisition folders
' and their unique odtDatos rows, then passes the collected arrays to AcquiredReview for a fit, a
' positive-intensity control and per-acquisition status, and shows them as plot tabs over a text
' report. RequireInitialFitSources guards the shared rectasAajustar and carpetaexperimetos
' collections. ConfigureFitStudio rebuilds the form's layout once and rewires the grid and table
' events. Unbound dgvPuntos cell values are captured before this rebuild and restored after it,
' because re-parenting the grids can discard them.
Imports System.Globalization
Imports ZedGraph
Imports PelbeTor.Focus

Partial Public Class ajusteGrafica
    Inherits StudioForm

    ''' <summary>
    ''' Builds a modal dialog with one plot tab per resonance that has complete evidence and a text
    ''' report covering all resonances. Resonances that fail matching get a message and no tab.
    ''' </summary>
    Private Sub ShowSignedWindowFit(sender As Object, e As EventArgs)
        ' Idioma 1 selects the Spanish texts. Any other value gives English. Numeric formats still
        ' follow the current culture.
        Dim spanish As Boolean = My.Settings.Idioma = 1
        Dim review As System.Text.StringBuilder = New System.Text.StringBuilder()
        ' The TabControl is created before the loop so each resonance can add a tab. Disposing it
        ' at the end also disposes every plot built here.
        Using tabs As TabControl = New TabControl() With {.Dock = DockStyle.Fill}
            review.AppendLine(If(Not spanish, "Read only: fixed ±0.04 ppm signed mean. The slope uses G², not D. The historical maximum fit is unchanged.", "Sólo lectura: ventana fija ±0,04 ppm, media firmada. La pendiente usa G², no es D. El ajuste histórico de máximos no cambia."))
            review.AppendLine(If(Not spanish, "Noise per acquisition: 1.4826 × MAD from ≥16 independent equal-width windows. Manual exclusions are respected.", "Ruido por adquisición: 1,4826 × MAD de ≥16 ventanas independientes de igual anchura. Se respetan las exclusiones manuales."))
            ' index is both the key into rectasAajustar and the value compared with column 0 of
            ' odtDatos. Resonance k therefore only matches rows whose identity is k.
            For index As Integer = 0 To rectasAajustar.Count - 1
                Dim puntos As puntosaajustar = rectasAajustar(index)
                Dim intensities As Generic.List(Of Double) = New Generic.List(Of Double)()
                Dim reviews As Generic.List(Of AcquiredReview.Row) = New Generic.List(Of AcquiredReview.Row)()
                Dim included As Generic.List(Of Boolean) = New Generic.List(Of Boolean)()
                Dim experiments As Generic.List(Of String) = New Generic.List(Of String)()
                For row As Integer = 0 To puntos.Count - 1
                    Dim point As puntoajuste = puntos(row)
                    ' Stops at the first point without a signed-window review, or with no
                    ' acquisition at the same position. The count check after the loop then
                    ' rejects the whole resonance instead of fitting a partial series.
                    If point.SignedWindowReview Is Nothing OrElse row >= carpetaexperimetos.Count Then Exit For
                    Dim experiment As String = carpetaexperimetos(row).Carpeta
                    ' A row matches when column 10 (Experimento) equals the folder name and column
                    ' 0 (Identidad, an Int16) equals the peak index.
                    Dim records As Data.DataRow() = odtDatos.Rows.Cast(Of Data.DataRow)().Where(Function(x) x(10).ToString() = experiment AndAlso Convert.ToInt32(x(0), CultureInfo.InvariantCulture) = index).ToArray()
                    ' Zero matches and duplicate matches both abort collection. For example, two
                    ' rows with the same folder and identity leave reviews shorter than puntos.
                    If records.Length <> 1 Then Exit For
                    ' Column 1 is the x value of every plotted point and regression end. Column 7
                    ' is the stored inclusion flag passed to the fit and to Status.
                    intensities.Add(CDbl(records(0)(1)))
                    reviews.Add(point.SignedWindowReview)
                    included.Add(CBool(records(0)(7)))
                    experiments.Add(experiment)
                Next
                ' All-or-nothing: every point of the resonance must have a review and exactly one
                ' row. Otherwise no fit is attempted and the resonance gets only this message
                ' line.
                If reviews.Count <> puntos.Count OrElse reviews.Count = 0 Then
                    review.AppendLine(If(Not spanish, "No signed spectral evidence or unique row match. No fit.", "Sin evidencia espectral original o sin correspondencia unívoca de filas. No se ajusta."))
                    Continue For
                End If
                ' Fit and the positive control receive identical arrays in the same order. Their
                ' Included flags therefore line up with intensities, reviews and experiments by
                ' position.
                Dim fit = AcquiredReview.Fit(intensities.ToArray(), reviews.ToArray(), included.ToArray())
                Dim positive As AcquiredReview.Regression = AcquiredReview.AllPositiveControl(intensities.ToArray(), reviews.ToArray(), included.ToArray())
                ' The tab is named after the first point's ReviewCenter in G5 format. Two
                ' resonances with centres that round alike share a tab title.
                Dim tab As TabPage = New TabPage(String.Format("δ {0:G5}", puntos(0).ReviewCenter))
                Dim pane As ModernPlotControl = New ModernPlotControl() With {.Dock = DockStyle.Fill}
                tab.Controls.Add(pane)
                tabs.TabPages.Add(tab)
                Dim plot As ZedGraph.GraphPane = pane.GraphPane
                plot.Title.Text = "ln(I/I₀) · S/N ≥ 5"
                plot.YAxis.Title.Text = "ln(I/I₀)"
                plot.XAxis.Title.Text = "G²"
                Dim signedPoints As PointPairList = New PointPairList()
                Dim minorPoints As PointPairList = New PointPairList()
                Dim regressionPoints As PointPairList = New PointPairList()
                For point As Integer = 0 To reviews.Count - 1
                    ' Points whose log ratio is NaN are left off the plot but still appear in the
                    ' text table further down.
                    If Double.IsNaN(fit.LogRatio(point)) Then Continue For
                    ' Splits plotted points by the fit's own inclusion result, not the stored
                    ' column 7 flag. Points the fit dropped are drawn grey.
                    If fit.Included(point) Then
                        signedPoints.Add(intensities(point), fit.LogRatio(point))
                    Else
                        minorPoints.Add(intensities(point), fit.LogRatio(point))
                    End If
                Next
                plot.AddCurve("S/N ≥ 5", signedPoints, Color.DodgerBlue, SymbolType.Circle).Line.IsVisible = False
                plot.AddCurve("Excl.", minorPoints, Color.Gray, SymbolType.Circle).Line.IsVisible = False
                ' A NaN Rate means the fit was rejected. In that case only the scatter series are
                ' drawn and no line is added.
                If Not Double.IsNaN(fit.Rate) Then
                    ' Uses the index overload of Where, so fit.Included is read at the same
                    ' position as each x value.
                    Dim selected As Double() = intensities.Where(Function(value, row) fit.Included(row)).ToArray()
                    ' The line is drawn between the smallest and largest included x. For example,
                    ' included x values 0.1, 0.4 and 0.9 give a segment from (0.1, Predict(0.1))
                    ' to (0.9, Predict(0.9)).
                    regressionPoints.Add(selected.Min(), fit.Predict(selected.Min()))
                    regressionPoints.Add(selected.Max(), fit.Predict(selected.Max()))
                    plot.AddCurve("OLS", regressionPoints, Color.DarkOrange, SymbolType.None)
                End If
                ' Rescales the axes to the series just added. Without it the pane keeps its
                ' default ranges.
                pane.AxisChange()
                ' Reports how many points the fit included out of all points collected for this
                ' resonance.
                review.AppendLine().AppendLine(String.Format("δ={0:G6} ppm · {1}/{2} · S/N ≥ 5", puntos(0).ReviewCenter, fit.Included.Where(Function(x) x).Count(), reviews.Count))
                ' The positive control counts its own inclusions. Its R² prints as a dash when it
                ' is NaN.
                review.AppendLine(String.Format("I > 0 · {0}/{1} · R² = {2}", positive.Included.Where(Function(x) x).Count(), reviews.Count, If(Not Double.IsNaN(positive.RSquared), positive.RSquared.ToString("G8"), "—")))
                ' Prints the negated slope against G² with R² when a fit exists. Otherwise it
                ' prints the requirements the fit failed.
                review.AppendLine(If(Not Double.IsNaN(fit.Rate), String.Format("−m (G²) = {0:G9} · R² = {1:G8}", fit.Rate, fit.RSquared), If(Not spanish, "No fit: an anchor, five levels and a decreasing slope are required.", "Sin ajuste: se exige el ancla, cinco niveles y pendiente decreciente.")))
                review.AppendLine("Exp.  |  I  |  σ  |  S/N  |  n ventanas/windows  |  estado/status")
                For point As Integer = 0 To reviews.Count - 1
                    ' Status receives the stored inclusion flag, so manual exclusions show in this
                    ' table even where the fit's own flags differ.
                    review.AppendLine(String.Format("{0}  |  {1:G6}  |  {2:G5}  |  {3:G5}  |  {4}  |  {5}", experiments(point), reviews(point).Intensity, reviews(point).Sigma, reviews(point).Snr, reviews(point).Windows, AcquiredReview.Status(intensities(point), reviews(point), included(point))))
                Next
            Next
            ' The dialog is modal and owned by this form. Disposing it when the Using block ends
            ' releases the split and text box.
            Using page As Form = New Form() With {.Text = "ln(I/I₀) · S/N ≥ 5", .Width = 700, .Height = 560, .StartPosition = FormStartPosition.CenterParent}
                Dim split As SplitContainer = New SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal, .Height = 500, .SplitterDistance = 240}
                split.Panel1.Controls.Add(tabs)
                ' When no resonance produced a tab, the plot panel collapses and the report fills
                ' the dialog.
                split.Panel1Collapsed = tabs.TabPages.Count = 0
                split.Panel2.Controls.Add(New TextBox() With {.Dock = DockStyle.Fill, .ReadOnly = True, .Multiline = True, .ScrollBars = ScrollBars.Vertical, .Text = review.ToString()})
                page.Controls.Add(split)
                page.ShowDialog(Me)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Rewrites the default start gradient in the current culture's number format. For example, in
    ''' a culture with a comma separator "0.08" becomes "0,08".
    ''' </summary>
    Friend Sub NormalizeInitialFitGradient()
        ' Only the exact invariant text "0.08" is rewritten. Any value the user typed is left
        ' untouched.
        If String.Equals(tstbStartG2.Text, "0.08", StringComparison.Ordinal) Then
            ' The handler is detached so that this programmatic change does not run the normal
            ' TextChanged logic.
            RemoveHandler tstbStartG2.TextChanged, AddressOf Me.tstbStartG2_TextChanged

            Try
                tstbStartG2.Text = (0.08).ToString(CultureInfo.CurrentCulture)
            Finally
                ' Reattaching in Finally keeps the handler wired even if setting the text throws.
                AddHandler tstbStartG2.TextChanged, AddressOf Me.tstbStartG2_TextChanged
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Throws InvalidDataException with a user-facing Spanish message at the first inconsistency.
    ''' On success it returns with no effect.
    ''' </summary>
    Friend Sub RequireInitialFitSources()
        If rectasAajustar Is Nothing OrElse rectasAajustar.Count = 0 Then Throw New IO.InvalidDataException("No se han recibido resonancias para ajustar. Vuelve a seleccionarlas en el espectro.")
        ' At least two acquisitions are required, so a ramp with a single acquisition is rejected
        ' before any per-signal check.
        If carpetaexperimetos Is Nothing OrElse carpetaexperimetos.Count < 2 Then Throw New IO.InvalidDataException("El ajuste necesita una rampa con al menos dos adquisiciones seleccionadas.")

        For index As Integer = 0 To rectasAajustar.Count - 1
            ' Signals and points are looked up by invariant-culture string keys "0", "1" and so
            ' on, not by integer position.
            Dim puntos As puntosaajustar = rectasAajustar(index.ToString(CultureInfo.InvariantCulture))
            If puntos Is Nothing OrElse puntos.Count < 2 Then Throw New IO.InvalidDataException("La señal " & (index + 1).ToString(CultureInfo.CurrentCulture) & " no contiene al menos dos puntos. Revisa la rampa seleccionada.")
            ' Each signal must have one point per selected acquisition. For example, 5
            ' acquisitions and a signal with 4 points fails here.
            If puntos.Count <> carpetaexperimetos.Count Then Throw New IO.InvalidDataException("La señal y las adquisiciones seleccionadas no contienen el mismo número de puntos.")

            For point As Integer = 0 To puntos.Count - 1
                ' Checks every key from "0" to Count−1, so a gap in the key sequence is caught
                ' even when the counts agree.
                If puntos(point.ToString(CultureInfo.InvariantCulture)) Is Nothing Then Throw New IO.InvalidDataException("Falta un punto de la señal seleccionada. Vuelve a cargar la rampa.")
                If carpetaexperimetos(point.ToString(CultureInfo.InvariantCulture)) Is Nothing Then Throw New IO.InvalidDataException("Falta la adquisición correspondiente a un punto de la señal.")
            Next point
        Next index
    End Sub

    ''' <summary>
    ''' Gives other code the signal/points split that ConfigureFitStudio creates. It is Nothing
    ''' until that has run.
    ''' </summary>
    Friend ReadOnly Property FitWorkspaceSplit As SplitContainer
        Get
            Return fitStudioSplit
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored column width value unchanged.
    ''' </summary>
    Friend ReadOnly Property FitRequiredTableWidth As Integer
        Get
            Return fitStudioColumnWidth
        End Get
    End Property

    ''' <summary>
    ''' Lets callers outside the form's events build the layout. Repeated calls do nothing after the
    ''' first.
    ''' </summary>
    Friend Sub PrepareFitPresentation()
        ConfigureFitStudio(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Replaces the designer layout with the studio layout: header, project strip and toolbar, a
    ''' signal/points split above the signals table, and a footer.
    ''' </summary>
    Private Sub ConfigureFitStudio(sender As Object, e As EventArgs)
        ' The flag is set only after the new layout is in place, so a rebuild that threw can be
        ' retried.
        If fitStudioConfigured Then Return
        ' Detached during the rebuild and reattached in Finally, so cell-state changes caused by
        ' re-parenting and restoring cells do not reach its handler.
        RemoveHandler dgvPuntos.CellStateChanged, AddressOf Me.dgvPuntos_CellStateChanged
        ' Unbound cell values and colours must be taken before the grids are moved, because
        ' rebinding regenerates the rows.
        Dim unboundCells As Dictionary(Of DataRow, Dictionary(Of String, Object())) = CaptureFitUnboundCells()
        ' Assigning the current, possibly inherited, BindingContext stores it on each grid, so the
        ' grid keeps that context while it is moved under new parents.
        dgvPuntos.BindingContext = dgvPuntos.BindingContext
        dgvDatos.BindingContext = dgvDatos.BindingContext
        DataGridView1.BindingContext = DataGridView1.BindingContext
        DataGridView2.BindingContext = DataGridView2.BindingContext
        DataGridView3.BindingContext = DataGridView3.BindingContext

        ' Layout stays suspended while controls are added and is resumed in Finally.
        SuspendLayout()
        Try
            Dim monitor As Rectangle = Screen.FromControl(Me).WorkingArea
            AutoScaleMode = AutoScaleMode.None
            Font = New Font("Segoe UI", 11.0F)
            MinimumSize = New Size(1000, 660)
            ' Caps the client area at 1400×900 and leaves margin on smaller screens. For example,
            ' a 1920×1040 working area gives 1400×900, and 1280×720 gives 1216×644.
            ClientSize = New Size(Math.Min(1400, monitor.Width - 64), Math.Min(900, monitor.Height - 76))
            StartPosition = FormStartPosition.Manual
            ' Centres the form on its monitor. Math.Max keeps the top-left corner inside the
            ' working area when the form is larger than the monitor.
            Location = New Point(monitor.Left + Math.Max(0, (monitor.Width - Width) \ 2), monitor.Top + Math.Max(0, (monitor.Height - Height) \ 2))
            BackColor = StudioTheme.Background
            Text = "PelbeTor · Ajuste de atenuación"
            fitStudioTips = New ToolTip() With {.AutoPopDelay = 12000, .InitialDelay = 350, .ReshowDelay = 100}
            ' The tooltip component is not parented to a control, so it is disposed together with
            ' the form.
            AddHandler Disposed, Sub(s, args) fitStudioTips.Dispose()

            Dim header As Control = StudioTheme.Header("02 / AJUSTE DE LA SEÑAL", "Atenuación y ajuste", "Revisa la recta, los puntos incluidos y la señal antes de continuar.")
            header.Dock = DockStyle.Fill
            fitStudioHeader = header
            ConfigureFitToolbar()

            ' The project strip gets a fixed 40 px row. The toolbar takes the rest of the 88 px
            ' row that the frame gives this panel.
            Dim projectAndCommands As TableLayoutPanel = New TableLayoutPanel() With {.Name = "FitProjectAndCommands", .Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 2, .Margin = New Padding(0)}
            projectAndCommands.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
            projectAndCommands.RowStyles.Add(New RowStyle(SizeType.Absolute, 40.0F))
            projectAndCommands.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
            projectAndCommands.Controls.Add(fitStudioProjectStrip, 0, 0)
            projectAndCommands.Controls.Add(ToolStrip1, 0, 1)

            ' A 72 px metrics band sits above the graph, and the graph fills the remaining height.
            Dim plotColumn As TableLayoutPanel = New TableLayoutPanel() With {.Name = "FitPlotContents", .Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 2, .Margin = New Padding(0), .Padding = New Padding(0)}
            fitStudioPlotContents = plotColumn
            plotColumn.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
            plotColumn.RowStyles.Add(New RowStyle(SizeType.Absolute, 72.0F))
            plotColumn.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
            plotColumn.Controls.Add(CreateFitMetrics(), 0, 0)
            zgcGrafica.Dock = DockStyle.Fill
            zgcGrafica.Margin = New Padding(0)
            plotColumn.Controls.Add(zgcGrafica, 0, 1)
            plotColumn.SetColumnSpan(zgcGrafica, 1)
            plotColumn.SetRowSpan(zgcGrafica, 1)

            ' The ByRef overload stores the caption label in fitStudioSignalCaption so it can be
            ' retitled later.
            Dim signalBody As Panel = CreateFitDataCard("Atenuación de la señal", plotColumn, fitStudioSignalCaption)
            StudioTheme.StyleGrid(dgvPuntos)
            StudioTheme.StyleGrid(dgvDatos)
            dgvPuntos.RowHeadersVisible = False
            dgvPuntos.Dock = DockStyle.Fill
            dgvDatos.Dock = DockStyle.Fill
            ConfigureFitColumns()
            Dim tableBody As Panel = CreateFitDataCard("Señales ajustadas · selecciona una señal", dgvPuntos)
            Dim pointsBody As Panel = CreateFitDataCard("Puntos del ajuste", dgvDatos)

            Dim tables As TableLayoutPanel = New TableLayoutPanel() With {.Name = "FitDataCards", .Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 2, .Margin = New Padding(0)}
            fitStudioTables = tables
            tables.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
            tables.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
            ' The signals table keeps a fixed 176 px height at the bottom. Only the split above it
            ' grows with the window.
            tables.RowStyles.Add(New RowStyle(SizeType.Absolute, 176.0F))
            tableBody.Margin = New Padding(0, 10, 0, 0)

            fitStudioSplit = New SplitContainer() With {
                .Name = "FitWorkspaceSplit",
                .Dock = DockStyle.Fill,
                .Orientation = Orientation.Vertical,
                .SplitterWidth = 10,
                .BackColor = StudioTheme.Background,
                .Margin = New Padding(0)
            }
            fitStudioSplit.Panel1.Controls.Add(signalBody)
            fitStudioSplit.Panel2.Controls.Add(pointsBody)
            signalBody.Dock = DockStyle.Fill
            pointsBody.Dock = DockStyle.Fill
            signalBody.Margin = New Padding(0)
            pointsBody.Margin = New Padding(0)
            ' The split is given a width before its minimum panel sizes are set. The 900 px floor
            ' leaves room for 480 + 10 + 400.
            fitStudioSplit.Size = New Size(Math.Max(900, ClientSize.Width - 32), 430)
            fitStudioSplit.Panel1MinSize = 480
            fitStudioSplit.Panel2MinSize = 400
            ' Clamps the stored fraction between the two minimums. For example, a 1368 px width
            ' with a fraction of 0.6 gives 820, which lies within 480 and 1368−10−400 = 958.
            fitStudioSplit.SplitterDistance = Math.Max(fitStudioSplit.Panel1MinSize, Math.Min(fitStudioSplit.Width - fitStudioSplit.SplitterWidth - fitStudioSplit.Panel2MinSize, CInt(fitStudioSplit.Width * fitStudioSplitFraction)))
            tables.Controls.Add(fitStudioSplit, 0, 0)
            tables.Controls.Add(tableBody, 0, 1)

            Dim footer As TableLayoutPanel = New TableLayoutPanel() With {.Name = "FitActionFooter", .Dock = DockStyle.Fill, .ColumnCount = 3, .RowCount = 1, .Padding = New Padding(0, 8, 0, 0), .Margin = New Padding(0)}
            footer.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 144.0F))
            footer.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
            footer.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 254.0F))
            ' The one row fills the footer. Left auto-sized, Mono sizes it from the button's
            ' current height (56 px, docked in the designer's table), not its designed 39 px.
            footer.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
            btnCancelar.Text = "Cerrar ajuste"
            btnCancelar.Dock = DockStyle.Fill
            btnCancelar.Margin = New Padding(0, 0, 0, 0)
            StudioTheme.StyleButton(btnCancelar, False)
            Dim hint As System.Windows.Forms.Label = New System.Windows.Forms.Label() With {.Text = "Zoom: rueda · Mover: Alt + arrastrar", .Dock = DockStyle.Fill, .ForeColor = StudioTheme.Muted, .TextAlign = ContentAlignment.MiddleCenter, .Margin = New Padding(16, 0, 16, 0), .Font = New Font("Segoe UI", 10.5F), .AutoEllipsis = True, .Tag = "studio:hint"}
            ' Starts with the same enabled state as tsb_parametros. FitCommandEnabledChanged is
            ' hooked later to follow that command.
            fitStudioContinue = New Button() With {.Name = "ContinueToDiffusionButton", .Text = "Continuar a difusión  →", .Dock = DockStyle.Fill, .Margin = New Padding(0), .Enabled = tsb_parametros.Enabled}
            StudioTheme.StyleButton(fitStudioContinue, True)
            AddHandler fitStudioContinue.Click, AddressOf Me.ContinueOriginalDiffusionCommand
            footer.Controls.Add(btnCancelar, 0, 0)
            footer.Controls.Add(hint, 1, 0)
            footer.Controls.Add(fitStudioContinue, 2, 0)
            ' Enter triggers continuing to diffusion and Escape triggers closing, through the
            ' footer buttons.
            AcceptButton = fitStudioContinue
            CancelButton = btnCancelar

            Dim frame As TableLayoutPanel = New TableLayoutPanel() With {.Name = "FitStudioFrame", .Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 4, .Padding = New Padding(16, 12, 16, 14), .Margin = New Padding(0)}
            fitStudioFrame = frame
            frame.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
            ' Fixed rows for the header (90), commands (88) and footer (54). The tables take all
            ' remaining height.
            frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 90.0F))
            frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 88.0F))
            frame.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
            frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 54.0F))
            frame.Controls.Add(header, 0, 0)
            frame.Controls.Add(projectAndCommands, 0, 1)
            frame.Controls.Add(tables, 0, 2)
            frame.Controls.Add(footer, 0, 3)

            ' Removing the designer controls is what triggers the rebinding that
            ' CaptureFitUnboundCells guards against.
            Controls.Clear()
            Controls.Add(frame)
            ' Puts the captured values back, matching rows by their DataRow now that the grid rows
            ' have been regenerated.
            RestoreFitUnboundCells(unboundCells)
            ' Set before the resize handlers are attached and SizeFitWorkspace runs, so code that
            ' checks the flag sees the finished layout.
            fitStudioConfigured = True
            AddHandler fitStudioSplit.SizeChanged, AddressOf Me.FitViewportChanged
            AddHandler fitStudioSplit.SplitterMoved, AddressOf Me.FitSplitterMoved
            AddHandler ClientSizeChanged, AddressOf Me.FitViewportChanged
            AddHandler fitStudioProjectStrip.SizeChanged, AddressOf Me.FitProjectViewportChanged
            SizeFitWorkspace(True)

            ' Data and selection events are attached only after the rebuild, so the restore above
            ' does not trigger summary refreshes.
            AddHandler dgvPuntos.SelectionChanged, AddressOf QueueFitStudioSummary
            AddHandler dgvPuntos.DataBindingComplete, AddressOf FitBindingChanged
            AddHandler dgvDatos.DataBindingComplete, AddressOf FitBindingChanged
            AddHandler dgvDatos.CellValueChanged, AddressOf FitCellChanged
            AddHandler dgvPuntos.CellValueChanged, AddressOf FitCellChanged
            AddHandler odtPuntos.RowChanged, AddressOf FitDataChanged
            AddHandler odtDatos.RowChanged, AddressOf FitDataChanged
            AddHandler tsb_parametros.EnabledChanged, AddressOf FitCommandEnabledChanged
            UpdateFitStudioSummary()
        Finally
            ' Resumes layout and restores the CellStateChanged handler whether or not the rebuild
            ' threw.
            ResumeLayout(True)
            AddHandler dgvPuntos.CellStateChanged, AddressOf Me.dgvPuntos_CellStateChanged
        End Try
        ' Queued after layout resumes, so the summary reflects final sizes as well as the
        ' immediate UpdateFitStudioSummary call.
        QueueFitStudioSummary(Me, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Convenience overload for cards whose caption is never retitled. The caption reference is
    ''' discarded.
    ''' </summary>
    Private Function CreateFitDataCard(title As String, body As Control) As Panel
        Dim caption As System.Windows.Forms.Label = Nothing
        Return CreateFitDataCard(title, body, caption)
    End Function

    Private Function CreateFitDataCard(title As String, body As Control, ByRef caption As System.Windows.Forms.Label) As Panel
        Dim card As Panel = StudioTheme.Card("", "", body)
        card.Padding = New Padding(8)
        ' Each call creates a new bold title label and returns it through the ByRef parameter.
        caption = New System.Windows.Forms.Label() With {.Text = title, .Dock = DockStyle.Top, .Height = 30, .Font = New Font("Segoe UI", 11.5F, FontStyle.Bold), .ForeColor = StudioTheme.Ink, .TextAlign = ContentAlignment.MiddleLeft, .Margin = New Padding(0), .AutoEllipsis = True, .Tag = "studio:card-title"}
        ' Added after the body, the caption is docked before earlier siblings, so its 30 px top
        ' strip is reserved ahead of filled content.
        card.Controls.Add(caption)
        Return card
    End Function

    ''' <summary>
    ''' Returns, for each data-bound dgvPuntos row, the value and back colour of every column that
    ''' has no DataPropertyName. The result is keyed by the underlying DataRow. An empty grid gives
    ''' an empty dictionary.
    ''' </summary>
    Private Function CaptureFitUnboundCells() As Dictionary(Of DataRow, Dictionary(Of String, Object()))
        Dim result As Dictionary(Of DataRow, Dictionary(Of String, Object())) = New Dictionary(Of DataRow, Dictionary(Of String, Object()))()
        For Each row As DataGridViewRow In dgvPuntos.Rows
            Dim source As DataRowView = TryCast(row.DataBoundItem, DataRowView)
            ' Rows without a DataRowView, such as a new-row placeholder, cannot be matched again
            ' after rebinding and are skipped.
            If source Is Nothing Then Continue For
            Dim cells As Dictionary(Of String, Object()) = New Dictionary(Of String, Object())()
            For Each cell As DataGridViewCell In row.Cells
                ' Only unbound columns are saved, because bound columns come back from the
                ' DataTable by themselves. Each entry is keyed by column name as {value, back
                ' colour}.
                If String.IsNullOrEmpty(cell.OwningColumn.DataPropertyName) Then cells(cell.OwningColumn.Name) = New Object() {cell.Value, cell.Style.BackColor}
            Next
            ' A DataRow that appears twice keeps only its last captured set of cells.
            result(source.Row) = cells
        Next
        Return result
    End Function
End Class
