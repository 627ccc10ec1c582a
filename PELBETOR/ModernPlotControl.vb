Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports OxyPlot
Imports OxyPlot.Annotations
Imports OxyPlot.Axes
Imports OxyPlot.Series
Imports OxyPlot.WindowsForms
Imports ZedGraph

''' <summary>
''' ZedGraphControl-compatible host that renders its chart with OxyPlot.
''' Existing plotting code can keep interacting with the public ZedGraph model;
''' this control mirrors that model into OxyPlot.
''' </summary>
Partial Public Class ModernPlotControl
    Inherits ZedGraphControl

    Private ReadOnly modernView As PlotView
    Private ReadOnly pointTip As New ToolTip() With {.InitialDelay = 150, .ReshowDelay = 50}
    Private pendingSync As Boolean
    Private synchronizing As Boolean
    Private axisX As ModernLinearAxis
    Private axisY As ModernLinearAxis
    Private lastHoverTick As Integer
    Private lastHoverLocation As Point
    Private lastDataFingerprint As Long
    ''' <summary>
    ''' Marks that a fingerprint exists, so a first sync whose fingerprint happens to equal the
    ''' default 0 does not restore a stale zoom.
    ''' </summary>
    Private hasDataFingerprint As Boolean
    ' Modo activo del botón Y-scale: 0 = Auto (±0.10), 1 = Full, 2 = Manual (manualLow/High).
    ' Smart Y-scale button mode: 0 = Auto (±0.10), 1 = Full, 2 = Manual (manualLow/High).
    Private focusMode As Integer = 0
    Private manualLow As Double = -1, manualHigh As Double = 1
    Private scaleMenu As ContextMenuStrip
    ' Punto de pulsación derecha y si hubo arrastre (desplazamiento) desde entonces.
    ' Right-button press point and whether a pan drag followed it.
    Private rightDownAt As Point
    Private rightPanned As Boolean
    Private appliedScale As PelbeTor.Focus.AcquiredReview.View
    Private scaleFingerprint As Long
    ' El botón marca cambio de modo/escala; el acople reevalúa. Evita el autoescalado.
    ' Button click/mode change marks a pending change; sync then recomputes the scale.
    Private scaleChanged As Boolean = True
    Private resetInspectionPending As Boolean
    Private resonanceSelectionMode As Boolean
    Private inspectionPointer As Point
    Private hasInspectionPointer As Boolean
    Private ReadOnly registeredOverlays As New List(Of Control)()
    Private ReadOnly overlayClientOrigins As New Dictionary(Of Control, Point)()
    Private Shared ReadOnly originalPointEvent As FieldInfo =
        GetType(ZedGraphControl).GetField("PointValueEvent", BindingFlags.Instance Or BindingFlags.NonPublic)

    Private Function SpectrumDisplay() As Boolean
        ' Y-scale modes and the right-click menu exist only on controls with one of these names.
        ' Renaming the control turns them off, and SetAcquiredManualY then throws.
        Return Name = "ZedGraphControl1" OrElse Name = "zgcEspectro"
    End Function

    Private Sub SetMode(mode As Integer)
        If mode = 2 Then
            ' A cancelled or blank input returns "", which leaves the mode unchanged. The defaults
            ' use G10 so the current range round-trips closely.
            Dim v1 = InputBox("Y min", "Y · manual", axisY.ActualMinimum.ToString("G10")) : If v1 = "" Then Return
            Dim v2 = InputBox("Y max", "Y · manual", axisY.ActualMaximum.ToString("G10")) : If v2 = "" Then Return
            Dim lo, hi As Double
            ' Input is parsed with the current culture, so the decimal separator follows the
            ' user's locale. The width check rejects pairs whose difference overflows, such as
            ' -1e308 and 1e308.
            If Not Double.TryParse(v1, NumberStyles.Float, CultureInfo.CurrentCulture, lo) OrElse
               Not Double.TryParse(v2, NumberStyles.Float, CultureInfo.CurrentCulture, hi) OrElse
               Not IsFinite(lo) OrElse Not IsFinite(hi) OrElse hi <= lo OrElse Not IsFinite(hi - lo) Then
                MessageBox.Show("Y min < Y max") : Return
            End If
            SetAcquiredManualY(lo, hi)
        Else
            ' El botón no reescala aquí: marca que el modo cambió y el acople
            ' lanzado por ResetInspection recalcula la escala.
            ' Mode changes are applied by the sync that ResetInspection runs.
            focusMode = mode : scaleChanged = True : ResetInspection()
        End If
    End Sub

    ''' <summary>
    ''' Applies a manually specified Y domain for the acquired spectrograph.
    ''' Throws rather than falling back to automatic scaling when the bounds are invalid.
    ''' </summary>
    Public Sub SetAcquiredManualY(low As Double, high As Double)
        If Not SpectrumDisplay() OrElse Not IsFinite(low) OrElse Not IsFinite(high) OrElse
           high <= low OrElse Not IsFinite(high - low) Then
            Throw New ArgumentOutOfRangeException("Y min < Y max")
        End If
        ' scaleChanged makes the sync started by ResetInspection recompute the scale with these
        ' bounds.
        manualLow = low : manualHigh = high : focusMode = 2 : scaleChanged = True
        ResetInspection()
    End Sub

    ' Aplica la escala Y del modo activo. El subtítulo marca solo el modo Y
    ' porque el botón no rehace el zoom X.
    ' Applies the Y scale of the active mode. The subtitle names only the Y mode,
    ' because the button never resets X zoom.
    Private Sub ApplySpectrumDisplay(model As PlotModel, key As Long)
        If Not SpectrumDisplay() Then Return
        If scaleMenu Is Nothing Then
            scaleMenu = New ContextMenuStrip()
            scaleMenu.Items.Add("Y · Auto (±0.10 ppm)", Nothing, Sub() SetMode(0))
            scaleMenu.Items.Add("Y · Completa / Full", Nothing, Sub() SetMode(1))
            scaleMenu.Items.Add("Y · Manual…", Nothing, Sub() SetMode(2))
            AddHandler scaleMenu.Opening, Sub(s, e)
                                              e.Cancel = rightPanned
                                              rightPanned = False
                                          End Sub
            modernView.ContextMenuStrip = scaleMenu
        End If
        ' The scale is recomputed only when there is none yet, a mode change is pending, or the
        ' data fingerprint moved. Otherwise the stored result is reused, so a repaint never
        ' re-autoscales.
        If appliedScale Is Nothing OrElse scaleChanged OrElse key <> scaleFingerprint Then
            Dim series As LineSeries() = model.Series.OfType(Of LineSeries)().ToArray()
            appliedScale = PelbeTor.Focus.AcquiredReview.Scale(
                series.Select(Function(s) (From p In s.Points Select p.X).ToArray()).ToArray(),
                series.Select(Function(s) (From p In s.Points Select p.Y).ToArray()).ToArray(),
                Double.NegativeInfinity, Double.PositiveInfinity, focusMode, manualLow, manualHigh)
            scaleFingerprint = key : scaleChanged = False
        End If
        ' The computed range is applied if Detail is set, the mode is not Auto, or both ZedGraph Y
        ' bounds are automatic. In Auto mode without Detail, an explicit ZedGraph Y range is kept.
        If model.Series.Count > 0 AndAlso
           (appliedScale.Detail OrElse focusMode <> 0 OrElse
            (GraphPane.YAxis.Scale.MinAuto AndAlso GraphPane.YAxis.Scale.MaxAuto)) Then
            ' This overrides any explicit range that ApplyLegacyRange copied onto axisY.
            axisY.Minimum = appliedScale.Low : axisY.Maximum = appliedScale.High
            ' The model is rebuilt on every sync, so these markers are added fresh each time and
            ' never pile up.
            For Each x As Double In appliedScale.Above
                model.Annotations.Add(New TextAnnotation() With {.Text = "▲", .TextPosition = New OxyPlot.DataPoint(x, appliedScale.High), .TextVerticalAlignment = VerticalAlignment.Top, .StrokeThickness = 0})
            Next
            For Each x As Double In appliedScale.Below
                model.Annotations.Add(New TextAnnotation() With {.Text = "▼", .TextPosition = New OxyPlot.DataPoint(x, appliedScale.Low), .TextVerticalAlignment = VerticalAlignment.Bottom, .StrokeThickness = 0})
            Next
        End If
        ' appliedScale cannot be Nothing here, because the block above fills it on first use.
        model.Subtitle = (If(focusMode = 2, "Y manual", If(appliedScale.Detail, "Y auto ±0.10 ppm", "Y full"))) & " · Y ▾ (clic derecho / right-click)"
    End Sub

    Public Sub New()
        BackColor = Color.White

        modernView = New PlotView() With {
            .Name = "OxyPlotView",
            .Dock = DockStyle.Fill,
            .BackColor = Color.White,
            .TabStop = True,
            .AllowDrop = True
        }
        ' Rueda: zoom; Ctrl+izquierdo: zoom por rectángulo; Alt+izquierdo, botón
        ' derecho o central: desplazamiento.
        ' Wheel: zoom. Ctrl+left: zoom rectangle. Alt+left, right or middle drag: pan.
        Dim controller = New PlotController()
        ' All default OxyPlot gestures are removed, leaving only the bindings below. Unmodified
        ' left click stays free for click forwarding and double-click selection.
        controller.UnbindAll()
        controller.BindMouseWheel(PlotCommands.ZoomWheel)
        controller.BindMouseDown(OxyMouseButton.Left, OxyModifierKeys.Control, PlotCommands.ZoomRectangle)
        controller.BindMouseDown(OxyMouseButton.Left, OxyModifierKeys.Alt, PlotCommands.PanAt)
        controller.BindMouseDown(OxyMouseButton.Right, PlotCommands.PanAt)
        controller.BindMouseDown(OxyMouseButton.Middle, PlotCommands.PanAt)
        ' The Home key resets zoom and pan and rebuilds the model.
        controller.BindKeyDown(OxyKey.Home, New DelegatePlotCommand(Of OxyKeyEventArgs)(
            Sub(view, activeController, input)
                ResetInspection()
                input.Handled = True
            End Sub))
        modernView.Controller = controller
        Controls.Add(modernView)
        modernView.BringToFront()
        AddHandler modernView.MouseDown, Sub(s, e)
                                             If e.Button = MouseButtons.Right Then
                                                 rightDownAt = e.Location
                                                 rightPanned = False
                                             End If
                                         End Sub
        AddHandler modernView.MouseMove, AddressOf ModernMouseMove
        AddHandler modernView.MouseEnter, AddressOf ModernMouseEnter
        AddHandler modernView.MouseLeave, AddressOf ModernMouseLeave
        ' Native ZedGraph selection expects the plot control to receive Ctrl+click.
        ' OxyPlot owns the PlotView surface, so forward the click to keep app selection working.
        AddHandler modernView.MouseClick, Sub(s, e) MyBase.OnMouseClick(e)
        AddHandler modernView.MouseDoubleClick, AddressOf ModernMouseDoubleClick
        ' El cursor muestra el modo real: Ctrl aplica zoom y Alt arrastra el plot.
        ' Cursor reflects the real mode (Ctrl zooms, Alt pans).
        AddHandler modernView.KeyDown, Sub(s, e)
                                           ' Key down only updates the cursor. Key up also goes to
                                           ' the base handler.
                                           If hasInspectionPointer Then UpdateInspectionCursor(inspectionPointer, e.Modifiers)
                                       End Sub
        AddHandler modernView.KeyUp, Sub(s, e)
                                         If hasInspectionPointer Then UpdateInspectionCursor(inspectionPointer, e.Modifiers)
                                         MyBase.OnKeyUp(e)
                                     End Sub
        ' Forward drag input (DragEnter/Over/Drop/Leave) to the base control's overrides.
        AddHandler modernView.DragEnter, Sub(s, e) MyBase.OnDragEnter(e)
        AddHandler modernView.DragOver, Sub(s, e) MyBase.OnDragOver(e)
        AddHandler modernView.DragDrop, Sub(s, e) MyBase.OnDragDrop(e)
        AddHandler modernView.DragLeave, Sub(s, e) MyBase.OnDragLeave(e)

        ' The OxyPlot view draws above the ZedGraph pane; mirror visible bounds every paint.
        AddHandler modernView.Paint, Sub(s, e) MirrorVisibleBounds()

        ' The handle does not exist yet, so a queued sync would be dropped; this call builds the
        ' model directly.
        SynchronizePlot()
    End Sub

    <Browsable(False)>
    Public ReadOnly Property PlotView As PlotView
        Get
            Return modernView
        End Get
    End Property

    ''' <summary>
    ''' Shows the cross cursor for resonance selection, which uses the unmodified
    ''' double-click gesture. Ctrl still performs zoom and Alt still pans.
    ''' </summary>
    <Browsable(False)>
    Public Property IsResonanceSelectionMode As Boolean
        Get
            Return resonanceSelectionMode
        End Get
        Set(value As Boolean)
            resonanceSelectionMode = value
            If hasInspectionPointer Then UpdateInspectionCursor(inspectionPointer, Control.ModifierKeys) Else modernView.Cursor = Cursors.Default
        End Set
    End Property

    Friend Sub UpdateInspectionCursor(location As Point, modifiers As Keys)
        inspectionPointer = location
        ' Pointer presence is recomputed from the location on every call; a point outside the view
        ' clears it.
        hasInspectionPointer = modernView.ClientRectangle.Contains(location)
        If Not hasInspectionPointer OrElse modernView.Model Is Nothing OrElse Not modernView.Model.PlotArea.Contains(location.X, location.Y) Then
            ' Alt is tested before Control, so holding both shows the pan cursor.
            modernView.Cursor = Cursors.Default
        ElseIf (modifiers And Keys.Alt) <> Keys.None Then
            modernView.Cursor = Cursors.Hand
        ElseIf (modifiers And Keys.Control) <> Keys.None Then
            modernView.Cursor = Cursors.Cross
        Else
            ' Resonance selection deliberately uses the double-click gesture.
            modernView.Cursor = If(resonanceSelectionMode, Cursors.Cross, Cursors.Default)
        End If
    End Sub

    Private Sub ModernMouseEnter(sender As Object, e As EventArgs)
        UpdateInspectionCursor(modernView.PointToClient(Cursor.Position), Control.ModifierKeys)
    End Sub

    Private Sub ModernMouseLeave(sender As Object, e As EventArgs)
        pointTip.Hide(modernView)
        hasInspectionPointer = False
        modernView.Cursor = Cursors.Default
    End Sub

    <Browsable(False)>
    Public ReadOnly Property RenderedSeriesCount As Integer
        Get
            Return If(modernView.Model Is Nothing, 0, modernView.Model.Series.Count)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RenderedPointCount As Integer
        Get
            Dim points As Integer
            If modernView.Model IsNot Nothing Then
                For Each series In modernView.Model.Series
                    Dim line = TryCast(series, LineSeries)
                    If line IsNot Nothing Then points += line.Points.Count
                Next
            End If
            Return points
        End Get
    End Property

    Public Overrides Sub AxisChange()
        MyBase.AxisChange()
        SynchronizePlot()
    End Sub

    ''' <summary>
    ''' Mirror data and invalidate this plot even when the caller only
    ''' synchronises/refreshes it, without AxisChange.
    ''' </summary>
    Public Overrides Sub Refresh()
        ' The base constructor runs before modernView is assigned, so any override it reaches sees
        ' Nothing.
        If modernView IsNot Nothing Then
            SynchronizePlot()
        End If
        MyBase.Refresh()
    End Sub

    Protected Overrides Sub OnInvalidated(e As InvalidateEventArgs)
        MyBase.OnInvalidated(e)
        QueueSynchronization()
    End Sub

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        QueueSynchronization()
    End Sub

    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        MyBase.OnSizeChanged(e)
        QueueSynchronization()
    End Sub

    Protected Overrides Sub OnLayout(e As LayoutEventArgs)
        MyBase.OnLayout(e)
        If modernView IsNot Nothing Then
            ' Designer metadata can contain assignment chrome from the legacy designer.
            For Each child As Control In Controls
                ' registeredOverlays is also checked for Nothing, because field initializers run
                ' only after the base constructor. Every child other than the view and registered
                ' overlays is hidden.
                If child IsNot modernView AndAlso (registeredOverlays Is Nothing OrElse Not registeredOverlays.Contains(child)) Then
                    child.Visible = False
                End If
            Next
            modernView.BringToFront()
            If registeredOverlays IsNot Nothing Then
                For Each overlay In registeredOverlays
                    ' Diseñador/WinForms volvía a presentarlo en 0,0 al hacer layout.
                    ' WinForms may relayout an overlay back to 0,0 on each cycle.
                    If Not overlay.IsDisposed AndAlso overlay.Parent Is Me Then
                        overlay.BringToFront()
                        Dim origin As Point
                        ' Moves an overlay back to its stored origin only when layout has shifted
                        ' it.
                        If overlayClientOrigins.TryGetValue(overlay, origin) AndAlso overlay.Location <> origin Then overlay.Location = origin
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Register companion controls created at runtime on this formatted plot.
    ''' The ownership stays in ZedGraphControl.Controls so callers keep the normal WinForms
    ''' contract; the layout sweep keeps registered overlays visible and in place.
    ''' </summary>
    Friend Sub RegisterOverlayControl(overlay As Control, Optional clientOrigin As Point? = Nothing)
        If overlay Is Nothing Then Throw New ArgumentNullException(NameOf(overlay))
        ' The overlay must already be a child of this control; this method never reparents.
        If overlay.Parent IsNot Me Then Throw New ArgumentException("The overlay must be a child of this plot.", NameOf(overlay))

        If Not registeredOverlays.Contains(overlay) Then registeredOverlays.Add(overlay)
        If clientOrigin.HasValue Then overlayClientOrigins(overlay) = clientOrigin.Value
        ' Runs the layout sweep now, so the overlay is shown and placed immediately.
        PerformLayout()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' Las capas ZedGraph quedan detrás del plot OxyPlot; solo se pinta el fondo vacío.
        ' ZedGraph layers remain behind the OxyPlot surface; only an empty background is painted.
        e.Graphics.Clear(Color.White)
    End Sub

    Private Sub QueueSynchronization()
        ' The pendingSync flag turns any number of invalidations into one posted sync. BeginInvoke
        ' needs a window handle, so nothing is queued before the handle exists.
        If modernView Is Nothing OrElse synchronizing OrElse pendingSync OrElse IsDisposed OrElse Not IsHandleCreated Then Return

        pendingSync = True
        BeginInvoke(New MethodInvoker(Sub()
                                          pendingSync = False
                                          ' The control may be disposed between posting and
                                          ' running this callback.
                                          If Not IsDisposed Then SynchronizePlot()
                                      End Sub))
    End Sub

    ''' <summary>
    ''' Copy the current ZedGraph model into the OxyPlot model without resetting the
    ''' existing view state. This is deliberately inexpensive, so it is also used as the
    ''' paint-time failsafe for callers that call Refresh() instead of AxisChange().
    ''' </summary>
    Public Sub SynchronizePlot()
        If modernView Is Nothing OrElse synchronizing OrElse IsDisposed Then Return

        ' While this flag is set, nested SynchronizePlot or QueueSynchronization calls return at
        ' once. The Finally block clears it even when a step throws.
        synchronizing = True
        Try
            Dim graph = GraphPane
            ' The view range must be read here, before axisX and axisY are replaced by new axes
            ' below. Non-finite values mean there is no range to restore.
            Dim viewMinX = If(axisX Is Nothing, Double.NaN, axisX.UserViewMinimum)
            Dim viewMaxX = If(axisX Is Nothing, Double.NaN, axisX.UserViewMaximum)
            Dim viewMinY = If(axisY Is Nothing, Double.NaN, axisY.UserViewMinimum)
            Dim viewMaxY = If(axisY Is Nothing, Double.NaN, axisY.UserViewMaximum)
            ' The seed is the curve count, so adding or removing a curve changes the fingerprint
            ' even when it has no points.
            Dim dataFingerprint As Long = graph.CurveList.Count
            ' A control under 380 by 210 pixels uses smaller fonts. Example: 360 by 300 is compact
            ' because the width is below 380.
            Dim compactPlot As Boolean = Width < 380 OrElse Height < 210
            Dim tickFontSize As Double = If(compactPlot, 14, 15)
            Dim titleFontSize As Double = If(compactPlot, 15, 16)
            Dim model = New PlotModel() With {
                .Background = OxyColors.White,
                .TextColor = OxyColor.FromRgb(33, 52, 72),
                .PlotAreaBorderColor = OxyColor.FromRgb(215, 225, 234),
                .PlotAreaBorderThickness = New OxyThickness(1),
                .DefaultFont = "Segoe UI",
                .DefaultFontSize = tickFontSize,
                .Title = If(graph.Title.IsVisible, graph.Title.Text, ""),
                .TitleFontSize = 18,
                .TitleFontWeight = 600,
                .TitlePadding = 8,
                .Padding = New OxyThickness(10),
                .IsLegendVisible = False
            }

            ' Eje X abajo, eje Y a la izquierda; se respeta IsReverse de ZedGraph.
            ' X axis at the bottom, Y axis on the left; ZedGraph's IsReverse is kept.
            axisX = CreateAxis(AxisPosition.Bottom, DisplayAxisTitle(graph.XAxis.Title.Text, compactPlot), graph.XAxis.Scale.IsReverse, tickFontSize, titleFontSize)
            axisY = CreateAxis(AxisPosition.Left, DisplayAxisTitle(graph.YAxis.Title.Text, compactPlot), graph.YAxis.Scale.IsReverse, tickFontSize, titleFontSize)
            ApplyLegacyRange(graph.XAxis.Scale, axisX)
            ApplyLegacyRange(graph.YAxis.Scale, axisY)
            model.Axes.Add(axisX)
            model.Axes.Add(axisY)

            For Each curve As CurveItem In graph.CurveList
                If Not curve.IsVisible Then Continue For

                Dim line = TryCast(curve, LineItem)
                Dim stroke As OxyColor = OxyColor.FromArgb(curve.Color.A, curve.Color.R, curve.Color.G, curve.Color.B)
                ' Black curves are drawn in teal. Red curves change only on controls whose name
                ' contains Wirtz or Chen; if the name has both, the Chen color wins because it is
                ' set last.
                If curve.Color.ToArgb() = Color.Black.ToArgb() Then stroke = OxyColor.FromRgb(0, 127, 137)
                If curve.Color.ToArgb() = Color.Red.ToArgb() Then
                    If Name.IndexOf("Wirtz", StringComparison.OrdinalIgnoreCase) >= 0 Then stroke = OxyColor.FromRgb(0, 124, 137)
                    If Name.IndexOf("Chen", StringComparison.OrdinalIgnoreCase) >= 0 Then stroke = OxyColor.FromRgb(79, 103, 180)
                End If

                Dim series = New LineSeries() With {
                    .Title = If(curve.Label.IsVisible, curve.Label.Text, ""),
                    .Color = stroke,
                    .StrokeThickness = 1.7,
                    .MarkerType = MarkerType.None,
                    .TrackerFormatString = "{1}: {2:0.0000}" & Environment.NewLine & "{3}: {4:0.0000}"
                }

                If line IsNot Nothing Then
                    ' Line width is never thinner than 1.5.
                    series.StrokeThickness = Math.Max(1.5, line.Line.Width)
                    If Not line.Line.IsVisible Then series.LineStyle = LineStyle.None
                    If line.Symbol.IsVisible AndAlso line.Symbol.Type <> SymbolType.None Then
                        series.MarkerType = ToModernMarker(line.Symbol.Type)
                        ' The marker size is half the ZedGraph symbol size, clamped to 3 to 6.
                        ' Example: size 7 gives 3.5, and size 14 gives 6.
                        series.MarkerSize = Math.Max(3.0, Math.Min(6.0, line.Symbol.Size / 2.0))
                        series.MarkerFill = OxyColors.White
                        series.MarkerStroke = stroke
                        series.MarkerStrokeThickness = 1.5
                    End If
                End If

                For i As Integer = 0 To curve.NPts - 1
                    Dim point = curve(i)
                    series.Points.Add(New OxyPlot.DataPoint(point.X, point.Y))
                    dataFingerprint = FoldFingerprint(dataFingerprint, point.X)
                    dataFingerprint = FoldFingerprint(dataFingerprint, point.Y)
                Next

                model.Series.Add(series)
            Next

            ' Modo/escala: decidido en el acople del botón, no aquí, así que el
            ' repintado no se comporta como un reajuste automático.
            ' Mode/scale: set at the button click sync; repainting changes nothing.
            ApplySpectrumDisplay(model, dataFingerprint)

            ' The previous zoom is restored only when the data fingerprint is unchanged and no
            ' reset is pending. New data, or a reset, keeps the freshly computed ranges.
            If Not resetInspectionPending AndAlso hasDataFingerprint AndAlso dataFingerprint = lastDataFingerprint Then
                If IsFinite(viewMinX) AndAlso IsFinite(viewMaxX) Then axisX.Zoom(viewMinX, viewMaxX)
                If IsFinite(viewMinY) AndAlso IsFinite(viewMaxY) Then axisY.Zoom(viewMinY, viewMaxY)
            End If
            lastDataFingerprint = dataFingerprint
            hasDataFingerprint = True

            modernView.Model = model
            ' The flag is cleared only after the new model is published, so a sync that throws
            ' leaves the reset pending.
            resetInspectionPending = False
            ' Fuerza el redibujado del modelo recién publicado.
            ' Forces a redraw of the newly published model.
            modernView.InvalidatePlot(True)
            modernView.BringToFront()
        Finally
            synchronizing = False
        End Try
    End Sub

    ''' <summary>
    ''' Reset the active OxyPlot view and invalidate every data/axes snapshot.
    ''' </summary>
    Private Sub ResetInspection()
        resetInspectionPending = True
        ' Axes are reset on the outgoing model, and the pending flag stops the sync from restoring
        ' the old zoom. Refresh then repaints at once.
        If modernView.Model IsNot Nothing Then modernView.Model.ResetAllAxes()
        SynchronizePlot()
        modernView.Refresh()
    End Sub

    Private Shared Function FoldFingerprint(value As Long, sample As Double) As Long
        ' Rotates the running value left by 7 bits, then XORs in the raw bits of the sample, so
        ' the same values in another order almost always give a different result. Example: value 1
        ' and sample 0.0 give 128, because 0.0 has all-zero bits.
        Return ((value << 7) Or (CType(value >> 57, Long) And &H7FL)) Xor BitConverter.DoubleToInt64Bits(sample)
    End Function

    Private Function DisplayAxisTitle(title As String, compact As Boolean) As String
        ' Matching ignores case and surrounding spaces. Titles with no match, and the r0 or rd
        ' cases whose name test fails, return the original text unchanged.
        Select Case If(title, "").Trim().ToLowerInvariant()
            Case "g2", "g²" : Return "G²"
            Case "ln(i/i0)", "ln(i/io)", "ln(i/i₀)" : Return "ln(I / I₀)"
            Case "ro", "r0", "r₀" : If Name.StartsWith("zgcIter", StringComparison.OrdinalIgnoreCase) Then Return "Radio · Å"
            Case "rd" : If Name.IndexOf("Wirtz", StringComparison.OrdinalIgnoreCase) >= 0 OrElse Name.IndexOf("Chen", StringComparison.OrdinalIgnoreCase) >= 0 Then Return If(compact, "r del disolvente · Å", "Radio del disolvente · Å")
            Case "cwirtz" : Return "Factor C · Wirtz"
            Case "cchen" : Return "Factor C · Chen"
        End Select
        Return title
    End Function

    ' Ensambla los ejes de fuente de OxyPlot.
    ' Assembles the OxyPlot source axes.
    Private Shared Function CreateAxis(position As AxisPosition, title As String, reverse As Boolean, tickFontSize As Double, titleFontSize As Double) As ModernLinearAxis
        Dim axis = New ModernLinearAxis() With {
            .Position = position,
            .Title = title,
            .TitleFontSize = titleFontSize
        }
        axis.FontSize = tickFontSize
        axis.TitleFontWeight = 600
        axis.AxisTitleDistance = 9
        axis.AxisTickToLabelDistance = 5
        ' Bottom axes get 85 pixels per major step and left axes 65, so X labels have more room.
        axis.IntervalLength = If(position = AxisPosition.Bottom, 85, 65)
        ' Reversal swaps the start and end positions; the data range itself is unchanged.
        axis.StartPosition = If(reverse, 1, 0)
        axis.EndPosition = If(reverse, 0, 1)
        axis.MajorGridlineStyle = LineStyle.Solid
        axis.MinorGridlineStyle = LineStyle.None
        axis.MajorGridlineColor = OxyColor.FromRgb(232, 238, 244)
        axis.AxislineStyle = LineStyle.Solid
        axis.AxislineColor = OxyColor.FromRgb(160, 179, 194)
        axis.TicklineColor = OxyColor.FromRgb(160, 179, 194)
        axis.MinorTickSize = 0
        axis.MinimumPadding = 0.03
        axis.MaximumPadding = 0.06
        axis.StringFormat = "0.####"
        Return axis
    End Function

    ' Copiar los rangos del modelo original sin perder la normalización de escala
    ' automática que ZedGraph y OxyPlot aplican por separado.
    ' Copy explicit ranges without overriding the automatic scale normalization.
    Private Shared Sub ApplyLegacyRange(scale As Scale, axis As LinearAxis)
        ' Automatic or non-finite ZedGraph bounds leave that side to OxyPlot's own autoscaling.
        If Not scale.MinAuto AndAlso IsFinite(scale.Min) Then axis.Minimum = scale.Min
        If Not scale.MaxAuto AndAlso IsFinite(scale.Max) Then axis.Maximum = scale.Max
    End Sub

    Private Shared Function ToModernMarker(symbol As SymbolType) As MarkerType
        Select Case symbol
            Case SymbolType.Diamond
                Return MarkerType.Diamond
            Case SymbolType.Square
                Return MarkerType.Square
            Case SymbolType.Triangle
                Return MarkerType.Triangle
            Case SymbolType.XCross
                Return MarkerType.Cross
            Case SymbolType.Plus
                Return MarkerType.Plus
            Case Else
                Return MarkerType.Circle
        End Select
    End Function

    Private Shared Function IsFinite(value As Double) As Boolean
        Return Not Double.IsNaN(value) AndAlso Not Double.IsInfinity(value)
    End Function

    ''' <summary>
    ''' Copia el área de trazado de OxyPlot al rectángulo del gráfico ZedGraph.
    ''' Mirrors the OxyPlot plot area into the ZedGraph chart rectangle.
    ''' </summary>
    Private Sub MirrorVisibleBounds()
        If modernView.Model Is Nothing OrElse axisX Is Nothing OrElse axisY Is Nothing Then Return

        Dim area = modernView.Model.PlotArea
        If area.Width <= 0 OrElse area.Height <= 0 Then Return

        ' With IsRectAuto off, ZedGraph keeps the plot area OxyPlot last drew. ZedGraph geometry
        ' then matches the visible chart.
        GraphPane.Chart.IsRectAuto = False
        GraphPane.Chart.Rect = New RectangleF(CSng(area.Left), CSng(area.Top), CSng(area.Width), CSng(area.Height))
    End Sub

    Public Function DataToClient(x As Double, y As Double) As PointF
        ' Before the first sync there are no axes, and the result is PointF.Empty.
        If axisX Is Nothing OrElse axisY Is Nothing Then Return PointF.Empty

        Return New PointF(CSng(axisX.Transform(x)),
                          CSng(axisY.Transform(y)))
    End Function

    Public Function ClientToData(location As PointF) As OxyPlot.DataPoint
        If axisX Is Nothing OrElse axisY Is Nothing Then Return OxyPlot.DataPoint.Undefined

        Return New OxyPlot.DataPoint(axisX.InverseTransform(location.X),
                             axisY.InverseTransform(location.Y))
    End Function

    ''' <summary>
    ''' Locate the nearest sample among the original data provided to ZedGraph.
    ''' This lets double-click selection keep the snapping precision of the workbook
    ''' while the interactive surface remains OxyPlot.
    ''' </summary>
    Public Function FindNearestOriginalPoint(location As PointF, maximumDistance As Double, ByRef curveIndex As Integer, ByRef pointIndex As Integer) As Boolean
        curveIndex = -1 : pointIndex = -1
        ' Both indices stay -1 whenever the method returns False.
        If axisX Is Nothing OrElse axisY Is Nothing OrElse modernView.Model Is Nothing OrElse Not modernView.Model.PlotArea.Contains(location.X, location.Y) Then Return False
        Dim bestDistance As Double = maximumDistance * maximumDistance

        For c As Integer = 0 To GraphPane.CurveList.Count - 1
            Dim curve As CurveItem = GraphPane.CurveList(c)
            If Not curve.IsVisible Then Continue For

            For i As Integer = 0 To curve.NPts - 1
                Dim point As PointPair = curve(i)
                Dim screenX As Double = axisX.Transform(point.X)
                Dim screenY As Double = axisY.Transform(point.Y)
                Dim squaredDistance As Double = (screenX - location.X) ^ 2 + (screenY - location.Y) ^ 2

                ' Squared distances avoid a square root; a radius of 18 becomes 324. An exact tie
                ' with the limit counts only while nothing has been found yet. Among equal later
                ' candidates, the earliest curve and point wins.
                If squaredDistance < bestDistance OrElse (curveIndex < 0 AndAlso squaredDistance = bestDistance) Then
                    bestDistance = squaredDistance : curveIndex = c : pointIndex = i
                End If
            Next
        Next
        Return curveIndex >= 0
    End Function

    ''' <summary>
    ''' Raises the ZedGraph PointValueEvent for the original sample within 18 pixels of the
    ''' location, as ZedGraph itself does on hover, and returns the handlers' text ("" when no
    ''' sample is near or no handler answers).
    ''' </summary>
    Public Function DescribeNearestOriginalPoint(location As PointF) As String
        Dim curveIndex, pointIndex As Integer
        If Not FindNearestOriginalPoint(location, 18, curveIndex, pointIndex) Then Return ""
        Dim handler = TryCast(originalPointEvent.GetValue(Me), [Delegate])
        If handler Is Nothing Then Return ""
        Return If(TryCast(handler.DynamicInvoke(Me, GraphPane, GraphPane.CurveList(curveIndex), pointIndex), String), "")
    End Function

    Private Sub ModernMouseMove(sender As Object, e As MouseEventArgs)
        ' Hover is skipped while a button is held, so panning and rectangle zoom stay free of
        ' tooltip work.
        If (e.Button And MouseButtons.Right) <> MouseButtons.None AndAlso
           (Math.Abs(e.X - rightDownAt.X) > SystemInformation.DragSize.Width OrElse
            Math.Abs(e.Y - rightDownAt.Y) > SystemInformation.DragSize.Height) Then rightPanned = True
        If e.Button <> MouseButtons.None Then Return

        UpdateInspectionCursor(New Point(e.X, e.Y), Control.ModifierKeys)
        Dim now As Integer = Environment.TickCount
        ' Tooltip lookups run at most once per 30 ms while the pointer stays within the 18-pixel
        ' snap radius of the last lookup; a move beyond it is looked up at once, so the tooltip never
        ' keeps describing a sample the pointer has left. Widening to Long keeps the subtraction from
        ' overflowing when TickCount wraps to negative.
        If Math.Abs(CLng(now) - CLng(lastHoverTick)) < 30 AndAlso
           (e.X - lastHoverLocation.X) ^ 2 + (e.Y - lastHoverLocation.Y) ^ 2 <= 324 Then Return
        lastHoverTick = now : lastHoverLocation = e.Location

        Dim description = DescribeNearestOriginalPoint(New PointF(e.X, e.Y))
        If description.Length > 0 AndAlso IsShowPointValues Then
            pointTip.SetToolTip(modernView, description)
        Else
            pointTip.Hide(modernView)
        End If
    End Sub

    Private Sub ModernMouseDoubleClick(sender As Object, e As MouseEventArgs)
        ' El doble clic izquierdo sin modificadores dispara la selección de resonancia
        ' (Ctrl y Alt quedan para zoom y desplazamiento).
        ' Double-click selection uses the unmodified gesture. Ctrl and Alt are reserved for
        ' the zoom and pan behaviour that every formatted ZedGraph surface shares here.
        Dim curveIndex, pointIndex As Integer
        ' Double-clicks with Ctrl or Alt are ignored, and the base double-click is raised only
        ' when a sample lies within 18 pixels.
        If (Control.ModifierKeys And (Keys.Control Or Keys.Alt)) = 0 AndAlso
           FindNearestOriginalPoint(New PointF(e.X, e.Y), 18, curveIndex, pointIndex) Then
            DescribeNearestOriginalPoint(New PointF(e.X, e.Y))
            MyBase.OnMouseDoubleClick(e)
            ' Queues a sync because the base double-click handlers may have changed the ZedGraph
            ' curves.
            QueueSynchronization()
        End If
    End Sub

    ''' <summary>
    ''' Produce a static bitmap of the formatted OxyPlot surface. Exports use the same
    ''' model as on-screen interaction, which prevents drawing a stale legacy ZedGraph canvas.
    ''' </summary>
    Public Function GetImage() As Image
        ' Syncs first so the exported image shows the current ZedGraph data.
        SynchronizePlot()
        Dim exporter = New OxyPlot.WindowsForms.PngExporter() With {
            .Width = Math.Max(120, Width),
            .Height = Math.Max(100, Height),
            .Resolution = 96
        }
        Return exporter.ExportToBitmap(modernView.Model)
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then pointTip.Dispose()
        If disposing AndAlso scaleMenu IsNot Nothing Then scaleMenu.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private Class ModernLinearAxis
        Inherits LinearAxis

        Public ReadOnly Property UserViewMinimum As Double
            Get
                Return ViewMinimum
            End Get
        End Property

        Public ReadOnly Property UserViewMaximum As Double
            Get
                Return ViewMaximum
            End Get
        End Property
    End Class
End Class
