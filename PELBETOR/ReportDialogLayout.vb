' Rebuilds three report-option dialogs by taking their existing designer controls and moving them
' into a new tree of TableLayoutPanels that replaces the form's contents. Apply looks up every
' control by name through Find, pins data bindings, and then builds four parts: a header row, an
' optional metadata block, the checkbox sections and a footer with the buttons. Put and ResetGroup
' do the placing and restyling. The Applied set is shared state: it makes a second call on the
' same form do nothing, and a form leaves it when it is disposed.
Imports System.Collections.Generic

''' <summary>
''' Organiza las ventanas de opciones de informe en un orden estable y sin
''' barras de desplazamiento.</summary>
Friend Module ReportDialogLayout
    ''' <summary>
    ''' Forms already rebuilt. A second pass would nest the rebuilt tree again. An entry is added
    ''' only after a build succeeds, and it is removed on Disposed.
    ''' </summary>
    Private ReadOnly Applied As New HashSet(Of Form)()

    ''' <summary>Aplica la distribución visual de opciones de informe.</summary>
    Friend Sub Apply(ByVal window As Form)
        If window Is Nothing OrElse window.IsDisposed OrElse Applied.Contains(window) Then Return

        ' Only these three dialog types get the layout; any other form returns untouched. The
        ' non-adjustment, non-PDF type gets the "Excel" subtitle.
        Dim isAdjustment As Boolean = TypeOf window Is opcionesInformaGrafica
        Dim isPdf As Boolean = TypeOf window Is opcionesInformeGraficapdf
        If Not isAdjustment AndAlso Not isPdf AndAlso Not TypeOf window Is opcionesInformeDifusion Then Return

        ' All lookups run before anything is changed. If a control is missing or ambiguous, Find
        ' throws InvalidOperationException and leaves the window in its designer state.
        Dim observablesGroup = Find(Of GroupBox)(window, "GroupBox1")
        Dim identityGroup = Find(Of GroupBox)(window, "GroupBox2")
        Dim accept = Find(Of Button)(window, "btnAceptar")
        Dim returnButton = Find(Of Button)(window, "btnVolver")
        ' hasDiffusion selects the larger design size, the metadata row and the experiment group.
        ' For the adjustment dialog, experimentGroup and the three arrays stay Nothing and are
        ' never read.
        Dim hasDiffusion As Boolean = isPdf OrElse TypeOf window Is opcionesInformeDifusion
        Dim experimentGroup As GroupBox = If(hasDiffusion, Find(Of GroupBox)(window, "GroupBox3"), Nothing)

        Dim observables() As CheckBox = {Find(Of CheckBox)(window, "chkDatosGrInvestigacion"), Find(Of CheckBox)(window, "chkLogotipo")}
        Dim identity() As CheckBox = {Find(Of CheckBox)(window, "chkNombre"), Find(Of CheckBox)(window, "chkTelefono"), Find(Of CheckBox)(window, "chkeMail")}
        Dim experimentOptions As CheckBox() = If(hasDiffusion, {Find(Of CheckBox)(window, "chkCExperimento"),
                                                               Find(Of CheckBox)(window, "chkPuntos"),
                                                               Find(Of CheckBox)(window, "chkGRegresion"),
                                                               Find(Of CheckBox)(window, "chkMuestra"),
                                                               Find(Of CheckBox)(window, "chkPatrón"),
                                                               Find(Of CheckBox)(window, "chkFViscos"),
                                                               Find(Of CheckBox)(window, "chkDifusion"),
                                                               Find(Of CheckBox)(window, "chkFTamaño")}, Nothing)
        Dim metadataLabels As Label() = If(hasDiffusion, {Find(Of Label)(window, "Label1"),
                                                          Find(Of Label)(window, "Label2"),
                                                          Find(Of Label)(window, "Label3")}, Nothing)
        Dim metadataInputs As TextBox() = If(hasDiffusion, {Find(Of TextBox)(window, "txtTitulo"),
                                                            Find(Of TextBox)(window, "txtAsunto"),
                                                            Find(Of TextBox)(window, "txtKeywords")}, Nothing)
        ' Se fijan los enlaces de datos antes de mover los controles.
        PinBindings(window)

        ' ResumeLayout sits in Finally, so layout is resumed even if styling or placement throws
        ' partway through.
        window.SuspendLayout()
        Try
            window.AutoScaleMode = AutoScaleMode.None
            window.Font = New Drawing.Font("Segoe UI", 11.0F)
            window.BackColor = StudioTheme.Background
            window.Text = "PelbeTor · Opciones de informe"
            ' The window is sized to the design, clamped to the screen's working area minus 72.
            ' Example: a diffusion dialog on a 1366×728 work area gets min(960, max(700, 1294)) =
            ' 960 by min(700, max(420, 656)) = 656. AutoScrollMinSize = design then scrolls the
            ' missing 44 pixels.
            Dim design As New Drawing.Size(If(hasDiffusion, 960, 900), If(hasDiffusion, 700, 470))
            Dim area As Drawing.Rectangle = Screen.FromControl(window).WorkingArea
            window.ClientSize = New Drawing.Size(Math.Min(design.Width, Math.Max(700, area.Width - 72)),
                                                 Math.Min(design.Height, Math.Max(420, area.Height - 72)))
            window.MinimumSize = New Drawing.Size(760, 500)
            window.MaximumSize = Drawing.Size.Empty
            window.AutoScroll = True
            window.AutoScrollMinSize = design
            window.StartPosition = FormStartPosition.CenterParent

            ' Docked to the top with a fixed design height, the page keeps its full height inside
            ' the scrolling form instead of shrinking with the client area.
            Dim page As New TableLayoutPanel() With {
                .Name = "ReportOptionsFrame",
                .Dock = DockStyle.Top,
                .Height = design.Height,
                .ColumnCount = 1
            }
            ' The rows are header (94), metadata (142, diffusion only), options (fills) and footer
            ' (56). The options and footer row indexes shift by one when the metadata row is
            ' present.
            page.RowCount = If(hasDiffusion, 4, 3)
            page.Padding = New Padding(18, 14, 18, 14)
            page.Margin = New Padding(0)
            page.AutoSize = False
            page.BackColor = StudioTheme.Background
            With page
                .ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
                .RowStyles.Add(New RowStyle(SizeType.Absolute, 94.0F))
                If hasDiffusion Then .RowStyles.Add(New RowStyle(SizeType.Absolute, 142.0F))
                .RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
                .RowStyles.Add(New RowStyle(SizeType.Absolute, 56.0F))
            End With

            Dim subtitle As String = If(isAdjustment,
                "Informe del ajuste",
                "Informe de difusión · " & If(isPdf, "PDF", "Excel"))
            Put(page, StudioTheme.Header("Resultados / Opciones de informe", subtitle,
                "Elige los datos que acompañarán al resultado."), 0, 0)

            If hasDiffusion Then
                Dim metadata As New TableLayoutPanel() With {
                    .Name = "ReportMetadata",
                    .Dock = DockStyle.Fill,
                    .ColumnCount = 2,
                    .RowCount = 3,
                    .Margin = New Padding(2, 0, 2, 8),
                    .Padding = New Padding(6, 2, 6, 2),
                    .BackColor = Drawing.Color.White
                }
                metadata.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150.0F))
                metadata.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
                ' Each of the three rows pairs a label with a text box. The text box is wrapped in
                ' a Panel so it fills the cell while keeping its own margin.
                For row As Integer = 0 To 2
                    metadata.RowStyles.Add(New RowStyle(SizeType.Percent, 33.333332F))
                    metadataLabels(row).Font = New Drawing.Font("Segoe UI", 10.5F)
                    metadataLabels(row).ForeColor = StudioTheme.Muted
                    metadataLabels(row).AutoSize = False
                    metadataLabels(row).TextAlign = Drawing.ContentAlignment.MiddleLeft
                    Put(metadata, metadataLabels(row), 0, row)
                    StudioTheme.StyleInput(metadataInputs(row), False)
                    metadataInputs(row).AutoSize = False
                    metadataInputs(row).Height = 34
                    Dim slot As New Panel() With {.Dock = DockStyle.Fill, .Margin = New Padding(0, 4, 4, 4)}
                    metadataInputs(row).Dock = DockStyle.Fill
                    slot.Controls.Add(metadataInputs(row))
                    Put(metadata, slot, 1, row)
                    ' Put forces Margin to 3, so the panel's margin from the initializer is lost
                    ' and has to be set again here, after placement.
                    slot.Margin = New Padding(0, 4, 4, 4)
                Next
                Put(page, metadata, 0, 1)
            End If

            Dim options As New TableLayoutPanel() With {
                .Name = "ReportOptionSections",
                .Dock = DockStyle.Fill,
                .ColumnCount = 2,
                .RowCount = 1,
                .Margin = New Padding(0)
            }
            ' The two equal columns hold the checkbox groups. For diffusion dialogs they are the
            ' stacked observables/identity column on the left and the experiment options on the
            ' right.
            options.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
            options.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
            options.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
            ' ResetGroup must run before the groups are placed, since it clears and refills each
            ' group's controls.
            ResetGroup(observablesGroup, observables)
            ResetGroup(identityGroup, identity)
            If isAdjustment Then
                Put(options, observablesGroup, 0, 0)
                Put(options, identityGroup, 1, 0)
            Else
                ' Los observables y la identificación se apilan en la columna
                ' izquierda; las opciones del experimento ocupan la derecha.
                Dim condition As New TableLayoutPanel() With {
                    .Name = "ReportIdentitySections",
                    .Dock = DockStyle.Fill,
                    .ColumnCount = 1,
                    .RowCount = 3,
                    .Margin = New Padding(0)
                }
                condition.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
                ' The fixed heights fit each group: 2 checkboxes × 34 = 68 plus 20 of vertical
                ' padding for the first, and 3 × 34 = 102 plus 20 for the second, with the rest
                ' left for the group title.
                condition.RowStyles.Add(New RowStyle(SizeType.Absolute, 120.0F))
                condition.RowStyles.Add(New RowStyle(SizeType.Absolute, 154.0F))
                condition.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
                Put(condition, observablesGroup, 0, 0)
                Put(condition, identityGroup, 0, 1)
                Put(options, condition, 0, 0)
                ResetGroup(experimentGroup, experimentOptions)
                Put(options, experimentGroup, 1, 0)
            End If
            Put(page, options, 0, If(hasDiffusion, 2, 1))

            Dim footer As New TableLayoutPanel() With {
                .Name = "ReportOptionsFooter",
                .Dock = DockStyle.Fill,
                .ColumnCount = 3,
                .RowCount = 1,
                .Margin = New Padding(0, 8, 0, 0)
            }
            ' The percent column takes all the spare width, which pushes the two 166-pixel button
            ' columns to the right edge.
            footer.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
            footer.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 166.0F))
            footer.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 166.0F))
            footer.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
            StudioTheme.StyleButton(returnButton, False)
            StudioTheme.StyleButton(accept, True)
            Put(footer, returnButton, 1, 0)
            Put(footer, accept, 2, 0)
            ' These margins are set after Put for the same reason as above: Put resets Margin to
            ' 3.
            returnButton.Margin = New Padding(0, 2, 10, 2)
            accept.Margin = New Padding(0, 2, 0, 2)
            Put(page, footer, 0, If(hasDiffusion, 3, 2))
            footer.Margin = New Padding(2, 8, 2, 0)

            ' The reused controls are already inside page by this point. Clearing drops every
            ' designer control that was not reused from the window.
            window.Controls.Clear()
            window.Controls.Add(page)
            Applied.Add(window)
            AddHandler window.Disposed, Sub(sender, args) Applied.Remove(CType(sender, Form))
        Finally
            window.ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the group's title, empties the group, and refills it with a one-column list. Each
    ''' checkbox gets a 34-pixel row, and a final percent row absorbs the leftover height so the
    ''' boxes stay at the top. Example: three options give RowCount 4.
    ''' </summary>
    Private Sub ResetGroup(ByVal group As GroupBox, ByVal options As CheckBox())
        Dim title As String = group.Text
        group.Controls.Clear()
        ' El tamaño mínimo y máximo del diseñador no se hereda al rediseñar la ventana.
        group.MinimumSize = Drawing.Size.Empty
        group.MaximumSize = Drawing.Size.Empty
        group.AutoSize = False
        StudioTheme.StyleGroup(group, title, "")
        group.Padding = New Padding(12, 12, 12, 8)
        Dim list As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = options.Length + 1,
            .Margin = New Padding(0)
        }
        list.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        For index As Integer = 0 To options.Length - 1
            list.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0F))
            Dim [option] As CheckBox = options(index)
            [option].AutoSize = False
            [option].Font = New Drawing.Font("Segoe UI", 11.5F)
            [option].ForeColor = StudioTheme.Ink
            [option].TextAlign = Drawing.ContentAlignment.MiddleLeft
            [option].CheckAlign = Drawing.ContentAlignment.MiddleLeft
            [option].Padding = New Padding(6, 0, 6, 0)
            Put(list, [option], 0, index)
            ' The margin is set after Put, which otherwise leaves Margin at 3.
            [option].Margin = New Padding(0)
        Next
        list.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        group.Controls.Add(list)
    End Sub

    ''' <summary>
    ''' Places a control in a single cell, filled, with Margin 3 and spans reset to 1. Callers that
    ''' need another margin set it after this call.
    ''' </summary>
    Private Sub Put(ByVal table As TableLayoutPanel, ByVal control As Control, ByVal column As Integer, ByVal row As Integer)
        control.Dock = DockStyle.Fill
        control.Margin = New Padding(3)
        table.Controls.Add(control, column, row)
        table.SetColumnSpan(control, 1)
        table.SetRowSpan(control, 1)
    End Sub

    ''' <summary>
    ''' Searches the whole control tree by name. It throws unless exactly one control matches and
    ''' that control is of type T.
    ''' </summary>
    Private Function Find(Of T As Control)(ByVal window As Form, ByVal name As String) As T
        Dim found() As Control = window.Controls.Find(name, True)
        If found.Length <> 1 OrElse Not TypeOf found(0) Is T Then
            Throw New InvalidOperationException("No se encuentra la opción de informe: " & name)
        End If
        Return CType(found(0), T)
    End Function

    ''' <summary>
    ''' Walks the tree recursively. For a bound control, reading BindingContext returns the context
    ''' inherited from its parent, and assigning it back makes that context the control's own. The
    ''' bindings then keep the same context after the control is moved to a new parent.
    ''' </summary>
    Private Sub PinBindings(ByVal parent As Control)
        For Each child As Control In parent.Controls
            If child.DataBindings.Count > 0 Then child.BindingContext = child.BindingContext
            If child.HasChildren Then PinBindings(child)
        Next
    End Sub
End Module
