' Restyles the fit form: it rebuilds the toolbar, builds four metric boxes, sets the grids'
' headers and measured widths, and keeps a split workspace in proportion as the window changes.
' Grid binding, cell and data-row events go through QueueFitStudioSummary, which defers a single
' UpdateFitStudioSummary through BeginInvoke. That update reads the current dgvPuntos row, or else
' the first odtPuntos row, and counts included points in dgvDatos. fitStudioConfigured holds
' sizing back until the layout is composed, and fitStudioSizing stops SizeFitWorkspace from
' re-entering through events raised by its own changes. fitStudioSplitFraction keeps the user's
' split ratio so that resizes can restore it.
Imports System.IO 'Librería para leer archivos
Imports System.Management 'Librería para acceder al microprocesador
Imports System.Globalization
Imports ZedGraph
Imports PdfSharp
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing

Partial Public Class ajusteGrafica
    Inherits StudioForm

#Region "Fit Studio v2 presentation layer (UI only)"

    ''' <summary>
    ''' The snapshot is keyed by DataRow, then by column name, with element 0 of the array holding
    ''' the cell value and element 1 the colour. Grid rows are matched through their bound
    ''' DataRowView. Rows missing from the snapshot and column names the grid no longer has are
    ''' skipped.
    ''' </summary>
    Private Sub RestoreFitUnboundCells(ByVal snapshot As Dictionary(Of DataRow, Dictionary(Of String, Object()))) ' Repaint color/style cells after a data bound grid rebuild.
        For Each row As DataGridViewRow In dgvPuntos.Rows
            Dim drv As DataRowView = TryCast(row.DataBoundItem, DataRowView)
            If drv Is Nothing OrElse Not snapshot.ContainsKey(drv.Row) Then Continue For
            For Each item As KeyValuePair(Of String, Object()) In snapshot(drv.Row)
                If Not dgvPuntos.Columns.Contains(item.Key) Then Continue For
                Dim cell As DataGridViewCell = row.Cells(item.Key)
                ' The value is written only when it differs, so unchanged cells raise no
                ' value-changed events.
                If Not Object.Equals(cell.Value, item.Value(0)) Then cell.Value = item.Value(0)
                ' Only column 2 takes the saved colour as its back colour. Every other restored
                ' cell is set to Color.Empty, so it inherits the column or grid style again.
                cell.Style.BackColor = If(cell.ColumnIndex = 2, CType(item.Value(1), Color), Color.Empty)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Every button and drop-down shows text only and takes the toolbar font, so all items share
    ''' the taller 11.5 pt metrics.
    ''' </summary>
    Private Sub ConfigureFitToolbar() ' Convert the serialized project controls into one continuous top toolbar.
        ToolStrip1.Dock = DockStyle.Fill : ToolStrip1.AutoSize = False : ToolStrip1.GripStyle = ToolStripGripStyle.Hidden : ToolStrip1.CanOverflow = True : ToolStrip1.Padding = New Padding(8, 3, 8, 3) : ToolStrip1.Margin = New Padding(0, 0, 0, 6) : ToolStrip1.BackColor = Color.White : ToolStrip1.Font = New Font("Segoe UI", 11.5F)
        For Each item As ToolStripItem In ToolStrip1.Items
            item.Font = ToolStrip1.Font : item.Margin = New Padding(3, 1, 3, 1)
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripDropDownButton Then
                item.DisplayStyle = ToolStripItemDisplayStyle.Text : item.Padding = New Padding(8, 3, 8, 3)
            End If
        Next
        ' Relabels the designer items in Spanish; the names stay as declared, so handlers wired to
        ' them are unchanged.
        tsb_parametros.Text = "Difusión" : GuardarToolStripButton.Text = "Guardar" : tsdbInforme.Text = "Informe" : ToolStripDropDownButton1.Text = "Exportar gráfica" : ToolStripLabel1.Text = "Proyecto" : ToolStripLabel2.Text = "Inicio G²"
        ' The project name box is 230 px and the G² start box 74 px. Both heights come from
        ' ConfigureFitToolbarTextBox.
        ConfigureFitToolbarTextBox(tstb_NombreProyecto, 230) : ConfigureFitToolbarTextBox(tstbStartG2, 74) : tstbStartG2.TextBox.TextAlign = HorizontalAlignment.Center
        ' Items in this array come first in this order. Any other items are kept and appended
        ' after them in their previous relative order.
        Dim desired() As ToolStripItem = {ToolStripLabel1, tstb_NombreProyecto, toolStripSeparator, ToolStripLabel2, tstbStartG2, GuardarToolStripButton, ToolStripDropDownButton1, tsb_parametros, tsdbInforme, ImprimirToolStripButton, AyudaToolStripButton}
        Dim remaining As New List(Of ToolStripItem)
        ' The leftovers are collected before Items.Clear, because after the clear only the array
        ' and this list still hold them.
        For Each item As ToolStripItem In ToolStrip1.Items
            If Array.IndexOf(desired, item) < 0 Then remaining.Add(item)
        Next
        ToolStrip1.Items.Clear() : ToolStrip1.Items.AddRange(desired)
        For Each item As ToolStripItem In remaining
            ToolStrip1.Items.Add(item)
        Next
        ' The project label and name box get their own full-width strip, so the name can grow into
        ' the space the main toolbar does not use. The strip has no overflow, so the name box is
        ' never pushed into a menu.
        fitStudioProjectStrip = New ToolStrip() With {.Name = "FitProjectStrip", .Dock = DockStyle.Fill, .AutoSize = False, .GripStyle = ToolStripGripStyle.Hidden, .CanOverflow = False, .BackColor = Color.White, .Padding = New Padding(8, 3, 8, 3), .Margin = New Padding(0), .Font = ToolStrip1.Font}
        ' The tooltip follows the text on every change, so a name too long for the box can still
        ' be read in full.
        fitStudioProjectStrip.Items.Add(ToolStripLabel1) : fitStudioProjectStrip.Items.Add(tstb_NombreProyecto) : tstb_NombreProyecto.TextBox.Name = "FitProjectName" : tstb_NombreProyecto.ToolTipText = tstb_NombreProyecto.Text : AddHandler tstb_NombreProyecto.TextChanged, Sub(s, args) tstb_NombreProyecto.ToolTipText = tstb_NombreProyecto.Text
    End Sub

    ''' <summary>
    ''' Example: strip client width 700, padding 8+8, label with margins 80 and box margins 4+8
    ''' gives 700-16-80-12-6 = 586 px. A 200 px strip gives 86, which the 160 px floor raises to
    ''' 160.
    ''' </summary>
    Private Sub FitProjectViewportChanged(ByVal sender As Object, ByVal e As EventArgs) ' A separate dock strip uses leftover width for the project name.
        If fitStudioProjectStrip Is Nothing Then Return
        Dim fixedWidth As Integer = ToolStripLabel1.GetPreferredSize(Size.Empty).Width + ToolStripLabel1.Margin.Horizontal
        tstb_NombreProyecto.Width = Math.Max(160, fitStudioProjectStrip.ClientSize.Width - fitStudioProjectStrip.Padding.Horizontal - fixedWidth - tstb_NombreProyecto.Margin.Horizontal - 6)
    End Sub

    ''' <summary>
    ''' AutoSize is turned off on the item so the explicit Size holds. The height is the inner
    ''' TextBox's preferred height plus 2 for the single-pixel border.
    ''' </summary>
    Private Sub ConfigureFitToolbarTextBox(ByVal item As ToolStripTextBox, ByVal width As Integer) ' Keep metadata fields visible and compact in the taller toolbar.
        item.Font = New Font("Segoe UI", 11.5F) : item.TextBox.Font = item.Font : item.TextBox.AutoSize = True : item.TextBox.BorderStyle = BorderStyle.FixedSingle : item.AutoSize = False : item.Size = New Size(width, item.TextBox.PreferredHeight + 2) : item.Margin = New Padding(4, 0, 8, 0) : item.Padding = New Padding(0)
    End Sub

    ''' <summary>
    ''' Four equal 25 % columns in one full-height row. fitStudioMetrics is assigned before any
    ''' FitMetric call because FitMetric reads its control count to number the labels.
    ''' </summary>
    Private Function CreateFitMetrics() As Control ' The four fit indicators stay aligned in light-blue boxes.
        Dim metricsLayout As New TableLayoutPanel() With {.Name = "FitMetrics", .Dock = DockStyle.Fill, .ColumnCount = 4, .RowCount = 1, .Margin = New Padding(0), .Padding = New Padding(0)}
        fitStudioMetrics = metricsLayout : For index As Integer = 0 To 3 : metricsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 25)) : Next : metricsLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        ' Each Add completes before the next FitMetric runs, so the four value labels are numbered
        ' 0, 1, 2 and 3 from left to right.
        metricsLayout.Controls.Add(FitMetric("Pendiente · m", fitStudioSlope), 0, 0) : metricsLayout.Controls.Add(FitMetric("Ordenada · n", fitStudioIntercept), 1, 0) : metricsLayout.Controls.Add(FitMetric("Correlación", fitStudioCorrelation), 2, 0) : metricsLayout.Controls.Add(FitMetric("Incluidos · total", fitStudioIncluded), 3, 0)
        Return metricsLayout
    End Function

    ''' <summary>
    ''' The value label is created here and handed back through ByRef, which fills the caller's
    ''' field, such as fitStudioSlope. SizeFitWorkspace and UpdateFitStudioSummary later work on
    ''' that field.
    ''' </summary>
    Private Function FitMetric(ByVal caption As String, ByRef value As System.Windows.Forms.Label) As Panel ' A fixed caption row protects the smaller value from clipping.
        Dim metricPanel As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .BackColor = Color.FromArgb(239, 247, 249), .Padding = New Padding(8, 5, 8, 5), .Margin = New Padding(4, 0, 4, 6), .ColumnCount = 1, .RowCount = 2}
        metricPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100)) : metricPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 22)) : metricPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        Dim metricNumber As String = fitStudioMetrics.Controls.Count.ToString(CultureInfo.InvariantCulture)
        ' The value starts as an em dash, which is the same placeholder FitMetricText returns when
        ' a metric cannot be shown.
        value = New System.Windows.Forms.Label() With {.Name = "FitMetricValue" & metricNumber, .AccessibleName = caption, .Text = "—", .Dock = DockStyle.Fill, .ForeColor = StudioTheme.Accent, .Font = New Font("Segoe UI Semibold", 19), .TextAlign = ContentAlignment.MiddleCenter, .AutoEllipsis = True, .MinimumSize = New Size(0, 36), .Margin = New Padding(0), .Tag = "studio:metric-value"}
        Dim captionLabel As New System.Windows.Forms.Label() With {.Name = "FitMetricCaption" & metricNumber, .Text = caption, .Dock = DockStyle.Fill, .ForeColor = StudioTheme.Muted, .Font = New Font("Segoe UI", 10.5F), .AutoEllipsis = True, .TextAlign = ContentAlignment.MiddleCenter, .Margin = New Padding(0), .Tag = "studio:metric-caption"}
        metricPanel.Controls.Add(captionLabel, 0, 0) : metricPanel.Controls.Add(value, 0, 1)
        Return metricPanel
    End Function

    ''' <summary>
    ''' Called on every binding completion, because rebinding can regenerate columns and lose their
    ''' settings. Sorting is disabled on both grids, so clicking a header cannot reorder the rows.
    ''' </summary>
    Private Sub ConfigureFitColumns() ' Keep rebinding safe while making column intent explicit.
        For Each grid As DataGridView In New DataGridView() {dgvPuntos, dgvDatos}
            For Each column As DataGridViewColumn In grid.Columns : column.SortMode = DataGridViewColumnSortMode.NotSortable : Next
        Next
        ' The first seven dgvPuntos columns have fixed meanings, so nothing is styled until at
        ' least seven exist.
        If dgvPuntos.Columns.Count >= 7 Then
            ' Grid-level auto-sizing is turned off so the measured widths set below are not
            ' overridden.
            dgvPuntos.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None : dgvPuntos.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None : dgvPuntos.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False
            dgvPuntos.Columns(0).HeaderText = "Ver" : dgvPuntos.Columns(1).HeaderText = "Modelo" : dgvPuntos.Columns(2).HeaderText = "Color" : dgvPuntos.Columns(3).HeaderText = "Señal" : dgvPuntos.Columns(4).HeaderText = "m" : dgvPuntos.Columns(5).HeaderText = "n" : dgvPuntos.Columns(6).HeaderText = "|r|"
            For index As Integer = 4 To 6
                dgvPuntos.Columns(index).DefaultCellStyle.Format = "G6" : dgvPuntos.Columns(index).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next
            ' These values are minimum widths for columns 0–6; FitColumnWidth widens a column if
            ' its header or content needs more. Any column past the seventh uses 84 but is hidden.
            Dim baseWidths() As Integer = {44, 116, 58, 120, 84, 96, 86}
            fitStudioColumnWidth = 0
            For index As Integer = 0 To dgvPuntos.Columns.Count - 1
                Dim column As DataGridViewColumn = dgvPuntos.Columns(index)
                column.Visible = index < 7 : column.AutoSizeMode = DataGridViewAutoSizeColumnMode.None : column.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter : column.HeaderCell.Style.Padding = New Padding(3, 4, 3, 4) : column.DefaultCellStyle.Padding = New Padding(4, 3, 4, 3) : column.DefaultCellStyle.WrapMode = DataGridViewTriState.False
                Dim columnWidth As Integer = If(index < baseWidths.Length, baseWidths(index), 84)
                Dim fitWidth As Integer = FitColumnWidth(dgvPuntos, column, columnWidth) : column.MinimumWidth = fitWidth : column.Width = fitWidth
                ' fitStudioColumnWidth ends as the sum of the visible columns' fitted widths.
                If column.Visible Then fitStudioColumnWidth += fitWidth
            Next
            ' The signal column takes the leftover width. Its MinimumWidth from the measurement
            ' stays in place, so it never shrinks below its content.
            dgvPuntos.Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            dgvPuntos.Columns(3).ToolTipText = "Señal cuyos indicadores se muestran junto a la gráfica."
            dgvPuntos.Columns(4).ToolTipText = "Pendiente del ajuste de la señal."
            dgvPuntos.Columns(5).ToolTipText = "Ordenada en el origen del ajuste."
            dgvPuntos.Columns(6).ToolTipText = "Magnitud de la correlación del ajuste."
            ' Each row is 36 px, and SizeFitWorkspace uses the tallest visible row to size the
            ' table area.
            For Each row As DataGridViewRow In dgvPuntos.Rows : row.Height = 36 : Next
            If dgvPuntos.Rows.Count > 0 Then dgvPuntos.FirstDisplayedScrollingRowIndex = 0
        End If
        ' Needs eight dgvDatos columns, since column 7 is the include flag that
        ' UpdateFitStudioSummary reads as a Boolean.
        If dgvDatos.Columns.Count >= 8 Then
            dgvDatos.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False
            dgvDatos.Columns(1).HeaderText = "G²" : dgvDatos.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill : dgvDatos.Columns(1).MinimumWidth = 110 : dgvDatos.Columns(1).FillWeight = 40 : dgvDatos.Columns(1).DefaultCellStyle.Format = "G6"
            dgvDatos.Columns(4).HeaderText = "ln(I / I₀)" : dgvDatos.Columns(4).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill : dgvDatos.Columns(4).MinimumWidth = 140 : dgvDatos.Columns(4).FillWeight = 45 : dgvDatos.Columns(4).DefaultCellStyle.Format = "G6"
            dgvDatos.Columns(7).HeaderText = "Incluir" : dgvDatos.Columns(7).AutoSizeMode = DataGridViewAutoSizeColumnMode.None : dgvDatos.Columns(7).MinimumWidth = 86 : dgvDatos.Columns(7).Width = 86
            For Each index As Integer In {1, 4, 7}
                dgvDatos.Columns(index).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter : dgvDatos.Columns(index).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next
        End If
        ' Before composition the workspace controls may not exist, so the reflow waits for
        ' fitStudioConfigured.
        If fitStudioConfigured Then SizeFitWorkspace(True)
    End Sub

    ''' <summary>
    ''' The result is the largest of four values: the minimum; the header text plus 12, plus 18 when
    ''' the column is sortable; each cell's formatted text plus 18; and, for a combo column, each
    ''' option plus 30. Example: minimum 58 and a "Color" header measuring 40 gives 40+12 = 52, so
    ''' 58 is returned.
    ''' </summary>
    Private Function FitColumnWidth(ByVal grid As DataGridView, ByVal column As DataGridViewColumn, ByVal minimum As Integer) As Integer ' Measure actual text so columns fit the content instead of being arbitrarily wide.
        ' Column fonts fall back to the grid defaults when the column style sets none.
        Dim headerFont As Font = If(column.HeaderCell.Style.Font, grid.ColumnHeadersDefaultCellStyle.Font), bodyFont As Font = If(column.DefaultCellStyle.Font, grid.DefaultCellStyle.Font)
        Dim measureOptions As TextFormatFlags = TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding
        ' After ConfigureFitColumns every column is NotSortable, whose enum value is 0, so no room
        ' is added for a sort glyph.
        Dim sortArrow As Integer = If(CInt(column.SortMode) = 0, 0, 18)
        Dim measuredWidth As Integer = Math.Max(minimum, TextRenderer.MeasureText(column.HeaderText, headerFont, Size.Empty, measureOptions).Width + 12 + sortArrow)
        For Each row As DataGridViewRow In grid.Rows
            ' The new-row placeholder holds no data and would only measure empty text.
            If row.IsNewRow Then Continue For
            ' FormattedValue applies the column format, such as G6, so the measured text matches
            ' what is drawn.
            Dim cellText As String = Convert.ToString(row.Cells(column.Index).FormattedValue, CultureInfo.CurrentCulture)
            measuredWidth = Math.Max(measuredWidth, TextRenderer.MeasureText(cellText, bodyFont, Size.Empty, measureOptions).Width + 18)
        Next
        ' A combo column must fit every option.
        If TypeOf column Is DataGridViewComboBoxColumn Then
            For Each item As Object In CType(column, DataGridViewComboBoxColumn).Items
                measuredWidth = Math.Max(measuredWidth, TextRenderer.MeasureText(Convert.ToString(item, CultureInfo.CurrentCulture), bodyFont, Size.Empty, measureOptions).Width + 30)
            Next
        End If
        Return measuredWidth
    End Function

    ''' <summary>
    ''' resetSplit is True here, so the splitter is placed again from the remembered fraction for
    ''' the new size.
    ''' </summary>
    Private Sub FitViewportChanged(ByVal sender As Object, ByVal e As EventArgs) ' Reflow when the window or selected tab changes.
        SizeFitWorkspace(True)
    End Sub

    ''' <summary>
    ''' Moves made by SizeFitWorkspace itself are ignored through fitStudioSizing, so only user
    ''' drags change the fraction. Example: distance 420 with 1050 px available stores 0.4.
    ''' </summary>
    Private Sub FitSplitterMoved(ByVal sender As Object, ByVal e As SplitterEventArgs) ' Remember the user's splitter position.
        If Not fitStudioSizing AndAlso Not fitStudioSplit Is Nothing Then
            Dim availableWidth As Integer = fitStudioSplit.ClientSize.Width - fitStudioSplit.SplitterWidth
            If availableWidth > 0 Then fitStudioSplitFraction = CDbl(fitStudioSplit.SplitterDistance) / availableWidth
        End If
        ' False keeps the dragged distance and only clamps it to the panel minimum sizes.
        SizeFitWorkspace(False)
    End Sub

    ''' <summary>
    ''' fitStudioSizing blocks re-entry while this runs, because changing SplitterDistance raises
    ''' SplitterMoved, which calls back here.
    ''' </summary>
    Private Sub SizeFitWorkspace(ByVal resetSplit As Boolean) ' Size the controls only after the UI has been composed.
        If Not fitStudioConfigured OrElse fitStudioSizing OrElse fitStudioSplit Is Nothing Then Return
        fitStudioSizing = True
        Try
            ' Windows shorter than 760 px get a 62 px header with the subtitle hidden; taller ones
            ' get 90 px.
            Dim compact As Boolean = ClientSize.Height < 760
            If Not fitStudioFrame Is Nothing Then fitStudioFrame.RowStyles(0).Height = If(compact, 62, 90)
            If Not fitStudioHeader Is Nothing Then
                For Each headerControl As Control In fitStudioHeader.Controls
                    If Convert.ToString(headerControl.Tag, CultureInfo.InvariantCulture) = "studio:subtitle" Then headerControl.Visible = Not compact
                Next
                fitStudioHeader.Height = If(compact, 62, 90)
            End If
            Dim totalWidth As Integer = fitStudioSplit.ClientSize.Width - fitStudioSplit.SplitterWidth
            Dim minimumLeft As Integer = fitStudioSplit.Panel1MinSize, minimumRight As Integer = totalWidth - fitStudioSplit.Panel2MinSize
            ' When the two panel minimum sizes cannot both fit, the method leaves early. The
            ' Finally block still clears the flag, but the summary refresh below is skipped.
            If minimumRight < minimumLeft Then Return
            ' Example: 1000 px available and a fraction of 0.55 targets 550. The result is then
            ' clamped between Panel1MinSize and the width minus Panel2MinSize.
            Dim targetDistance As Integer = If(resetSplit, CInt(totalWidth * fitStudioSplitFraction), fitStudioSplit.SplitterDistance)
            targetDistance = Math.Max(minimumLeft, Math.Min(minimumRight, targetDistance))
            If targetDistance <> fitStudioSplit.SplitterDistance Then fitStudioSplit.SplitterDistance = targetDistance
            If Not fitStudioPlotContents Is Nothing Then fitStudioPlotContents.RowStyles(0).Height = 72
            If Not fitStudioTables Is Nothing Then
                ' The row height starts from the template and grows to the tallest visible row.
                Dim visibleRows As Integer = 0, rowHeight As Integer = dgvPuntos.RowTemplate.Height
                For Each row As DataGridViewRow In dgvPuntos.Rows
                    If Not row.IsNewRow AndAlso row.Visible Then visibleRows += 1 : rowHeight = Math.Max(rowHeight, row.Height)
                Next
                ' Room is made for between one and three rows. Example: a 40 px header, 36 px rows
                ' and five visible rows give 40+108+2 = 150. With no rows, 40+36+2 = 78 is raised
                ' to 90.
                Dim tableHeight As Integer = Math.Max(90, dgvPuntos.ColumnHeadersHeight + (rowHeight * Math.Max(1, Math.Min(3, visibleRows))) + 2)
                Dim rowHeightStyle As Integer = 46 + tableHeight + 10 ' Fija cabeceras, filas y espacio inferior antes de que el contenido escape de la tabla.
                ' The row style is written only when it changes by more than 0.1, which avoids
                ' needless layout passes.
                If Math.Abs(fitStudioTables.RowStyles(1).Height - rowHeightStyle) > 0.1F Then fitStudioTables.RowStyles(1).Height = rowHeightStyle
            End If
            ' The metric value font is 16.5 pt when the left panel is under 640 px wide and 19 pt
            ' otherwise. Padding and margins shrink along with it.
            Dim valueSmall As Boolean = fitStudioSplit.Panel1.ClientSize.Width < 640, valueSize As Single = If(valueSmall, 16.5F, 19F)
            For Each value As System.Windows.Forms.Label In {fitStudioSlope, fitStudioIntercept, fitStudioCorrelation, fitStudioIncluded}
                If Not value Is Nothing Then
                    ' A new Font is created only when the size actually changes.
                    If Math.Abs(value.Font.SizeInPoints - valueSize) > 0.1F Then value.Font = New Font("Segoe UI Semibold", valueSize)
                    If Not value.Parent Is Nothing Then
                        Dim metricPadding As Integer = If(valueSmall, 4, 8), metricMargin As Integer = If(valueSmall, 2, 4)
                        value.Parent.Padding = New Padding(metricPadding, 3, metricPadding, 3)
                        value.Parent.Margin = New Padding(metricMargin, 0, metricMargin, 6)
                    End If
                End If
            Next
            ' The project name width is recomputed too, since the header and the strip may have
            ' resized.
            FitProjectViewportChanged(Me, EventArgs.Empty)
            If Not fitStudioFrame Is Nothing Then fitStudioFrame.PerformLayout()
        Finally
            ' The flag is cleared even if an exception occurs, so later resizes are not blocked
            ' for good.
            fitStudioSizing = False
        End Try
        ' Runs outside the Try, so it only happens when sizing completed without an early return
        ' or exception.
        UpdateFitStudioSummary()
    End Sub

    ''' <summary>
    ''' Clicks the existing command only while it is enabled, so its own checks and handlers decide
    ''' what happens.
    ''' </summary>
    Private Sub ContinueOriginalDiffusionCommand(ByVal sender As Object, ByVal e As EventArgs) ' The status action reuses the existing flow's rules.
        If tsb_parametros.Enabled Then tsb_parametros.PerformClick()
    End Sub

    Private Sub FitCommandEnabledChanged(ByVal sender As Object, ByVal e As EventArgs) ' The status action mirrors the command's enabled state.
        If Not fitStudioContinue Is Nothing Then fitStudioContinue.Enabled = tsb_parametros.Enabled
    End Sub

    ''' <summary>
    ''' A burst of binding, cell and row events before the message loop runs gives only one summary
    ''' update. BeginInvoke needs a window handle, hence the handle check.
    ''' </summary>
    Private Sub QueueFitStudioSummary(ByVal sender As Object, ByVal e As EventArgs) ' Coalesce summary refreshes into one deferred update.
        If Not fitStudioConfigured OrElse fitStudioSummaryPending OrElse Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return
        fitStudioSummaryPending = True
        Me.BeginInvoke(New MethodInvoker(Sub()
                                             ' The pending flag is cleared before the update, so
                                             ' events raised during the update can queue another
                                             ' one.
                                             fitStudioSummaryPending = False
                                             If Not Me.IsDisposed Then UpdateFitStudioSummary()
                                         End Sub))
    End Sub

    Private Sub FitBindingChanged(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs) ' Normalize binding changes into the v2 geometry.
        ' Columns are restyled first, and the summary is deferred until after the rebind.
        ConfigureFitColumns()
        QueueFitStudioSummary(sender, EventArgs.Empty)
    End Sub

    Private Sub FitCellChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) ' Cell edits refresh the summary.
        QueueFitStudioSummary(sender, EventArgs.Empty)
    End Sub

    Private Sub FitDataChanged(ByVal sender As Object, ByVal e As DataRowChangeEventArgs) ' Data row changes refresh the summary.
        QueueFitStudioSummary(sender, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Does nothing until the metric labels exist. The selected row comes from the current
    ''' dgvPuntos row.
    ''' </summary>
    Private Sub UpdateFitStudioSummary() ' Mirror the existing legacy indicators for the selected row/context.
        If fitStudioSlope Is Nothing Then Return
        Dim selected As DataRow = Nothing
        If Not dgvPuntos.CurrentRow Is Nothing Then
            Dim currentView As DataRowView = TryCast(dgvPuntos.CurrentRow.DataBoundItem, DataRowView)
            If Not currentView Is Nothing Then selected = currentView.Row
        End If
        ' Falls back to the first odtPuntos row when no bound row is current.
        If selected Is Nothing AndAlso odtPuntos.Rows.Count > 0 Then selected = odtPuntos.Rows(0)
        fitStudioSlope.Text = FitMetricText(selected, "m") : fitStudioIntercept.Text = FitMetricText(selected, "n") : fitStudioCorrelation.Text = FitMetricText(selected, "|r|")
        ' Name the selected signal in the caption and show the fit diagnostic in the tooltip.
        If Not fitStudioSignalCaption Is Nothing Then
            ' The signal name comes from the "Recta" column. It is empty when the row is missing
            ' or deleted, the column is absent, or the value is null.
            Dim signalName As String = If(selected Is Nothing OrElse selected.RowState = DataRowState.Deleted OrElse Not selected.Table.Columns.Contains("Recta") OrElse selected.IsNull("Recta"), "", Convert.ToString(selected("Recta"), CultureInfo.CurrentCulture))
            fitStudioSignalCaption.Text = If(String.IsNullOrWhiteSpace(signalName), "Atenuación de la señal", "Atenuación · " & signalName)
            fitStudioTips.SetToolTip(fitStudioSignalCaption, fitStudioSignalCaption.Text)
            Dim signalDiagnostic As String = ""
            ' The selected row's index in odtPuntos is passed in. When the signal cannot be
            ' fitted, the caption changes and the diagnostic text becomes its tooltip.
            If Not selected Is Nothing AndAlso Not LegacyAnalysisSafety.CanFitSignal(odtDatos, odtPuntos.Rows.IndexOf(selected), signalDiagnostic) Then
                fitStudioSignalCaption.Text = "Ajuste pendiente · revisa los puntos incluidos"
                fitStudioTips.SetToolTip(fitStudioSignalCaption, signalDiagnostic)
            End If
        End If
        Dim included As Integer = 0, visiblePoints As Integer = 0
        ' Only visible, real rows count. A flag cell that is Nothing or DBNull counts as not
        ' included. Example: ten visible rows with seven checked gives "7 / 10".
        For Each row As DataGridViewRow In dgvDatos.Rows
            If row.IsNewRow OrElse Not row.Visible Then Continue For
            visiblePoints += 1
            If row.Cells.Count > 7 AndAlso Not row.Cells(7).Value Is Nothing AndAlso Not IsDBNull(row.Cells(7).Value) AndAlso Convert.ToBoolean(row.Cells(7).Value, CultureInfo.InvariantCulture) Then included += 1
        Next
        fitStudioIncluded.Text = If(visiblePoints > 0, included.ToString(CultureInfo.CurrentCulture) & " / " & visiblePoints.ToString(CultureInfo.CurrentCulture), "—") : fitStudioTips.SetToolTip(fitStudioIncluded, "Puntos incluidos / total de puntos de las filas visibles. Puede reunir varias señales.")
        Dim reason As String = ""
        ' The continue action needs the diffusion command enabled and CanContinueToDiffusion to
        ' pass; the reason text it returns is not shown here.
        If Not fitStudioContinue Is Nothing Then fitStudioContinue.Enabled = tsb_parametros.Enabled AndAlso CanContinueToDiffusion(reason)
    End Sub

    ''' <summary>
    ''' Returns an em dash for a missing or deleted row, an absent or null column, a signal that
    ''' cannot be fitted, a value that will not parse, NaN or infinity. Valid values get up to five
    ''' decimals without trailing zeros, so 0.1234567 becomes "0.12346" in the current culture.
    ''' </summary>
    Private Function FitMetricText(ByVal row As DataRow, ByVal column As String) As String ' Show a metric only when the signal can be fitted.
        If row Is Nothing OrElse row.RowState = DataRowState.Deleted OrElse Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return "—"
        Dim diagnostic As String = ""
        If Not LegacyAnalysisSafety.CanFitSignal(odtDatos, odtPuntos.Rows.IndexOf(row), diagnostic) Then Return "—"
        Dim metricValue As Double
        ' The value is turned into text and parsed back with the invariant culture, so the stored
        ' number is read the same way whatever the user's locale.
        If Not Double.TryParse(Convert.ToString(row(column), CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture, metricValue) OrElse Double.IsNaN(metricValue) OrElse Double.IsInfinity(metricValue) Then Return "—"
        Return metricValue.ToString("0.#####", CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Returns scientificNavigationDetached unchanged.
    ''' </summary>
    Friend ReadOnly Property ScientificFitNeedsNewProject As Boolean ' Exposes the dependent-window close decision.
        Get
            Return scientificNavigationDetached
        End Get
    End Property

#End Region

End Class
