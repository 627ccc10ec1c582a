' Rebuilds the molecular-analysis form in code and replaces the designer arrangement with one
' frame of four rows: a header and toolbar, a card of shared conditions, the tab control, and a
' footer with the return button. ConfigureScientificLayout does this once, behind the
' scientificLayoutConfigured flag. It pins binding contexts, then builds the shared conditions
' card and the diffusion, shape and correction workspaces before it orders the tabs and assembles
' the frame. The diffusion tab is built from equal-row and weighted-column grids, with a captioned
' input in each cell. ArrangeDiffusionViewport runs again on every layout pass and every grid
' data-binding pass to size the upper area and restyle both grids; a re-entry flag keeps it from
' recursing.
Partial Class parámetrosDifusion
    Inherits StudioForm

    Private Sub ConfigureScientificLayout()
        ' The flag is set only after the whole build succeeds, so a call that throws partway
        ' leaves it False and the next call builds again.
        If scientificLayoutConfigured Then Return
        ' Binding contexts are pinned before any control is moved to a new parent below.
        PinScientificBindingContexts(Me)
        ' Layout is suspended on the form and the tab control so that the many re-parenting steps
        ' are laid out in one pass; the Finally block resumes both even when a step throws.
        SuspendLayout()
        tcParametros.SuspendLayout()
        Try
            Text = "PelbeTor · Análisis molecular"
            AutoScaleMode = AutoScaleMode.None
            Font = New Font("Segoe UI", 11.0!)
            BackColor = StudioTheme.Background
            Dim workingArea = Screen.FromControl(Me).WorkingArea
            ' Fits the window inside the screen's working area with a margin. For a 1366×768
            ' working area this gives Min(1280, 1318) = 1280 wide and Min(900, 696) = 696 high.
            ClientSize = New Size(Math.Min(1280, workingArea.Width - 48), Math.Min(900, workingArea.Height - 72))
            ' The minimum is capped by the client size just chosen, so it can never exceed the
            ' starting size. With the 1280×696 example it becomes 1240×696 in client terms.
            MinimumSize = SizeFromClientSize(New Size(Math.Min(1240, ClientSize.Width), Math.Min(780, ClientSize.Height)))
            StartPosition = FormStartPosition.CenterParent

            ' These steps must run before the frame is assembled: the shared-conditions step
            ' creates scientificConditionsCard, which is placed in the frame's second row further
            ' down.
            ConfigureSharedScientificConditions()
            ConfigureDiffusionWorkspace()
            ConfigureShapeWorkspace()
            ConfigureCorrectionWorkspace()

            TabPage1.Text = "Difusión"
            TabPage2.Text = "Wirtz y Chen"
            ' Clearing and re-adding fixes the tab order as diffusion, shape, then Wirtz y Chen.
            ' Any page not in this list leaves the control.
            tcParametros.TabPages.Clear()
            tcParametros.TabPages.AddRange({TabPage1, scientificShapePage, TabPage2})
            tcParametros.SelectedIndex = 0
            StudioTheme.StyleTabs(tcParametros)
            For Each page As TabPage In tcParametros.TabPages
                page.BackColor = StudioTheme.Background
                page.Padding = New Padding(0, 8, 0, 0)
            Next

            ' Header strip of the frame: the title block takes the left 60% and the toolbar the
            ' right 40%.
            Dim outerLayout = New TableLayoutPanel With {
                .Dock = DockStyle.Fill,
                .ColumnCount = 2,
                .RowCount = 1,
                .Margin = New Padding(0)
            }
            outerLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 60.0!))
            outerLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40.0!))
            outerLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))

            Dim header = StudioTheme.Header("03 / Análisis molecular", "Difusión, forma y tamaño", "De las resonancias ajustadas a los modelos moleculares.")
            PlaceScientificControl(outerLayout, header, 0, 0, 1)
            header.Margin = New Padding(4, 0, 4, 0)
            ConfigureScientificToolbar()
            PlaceScientificControl(outerLayout, ToolStrip1, 1, 0, 1)

            ' Footer: the hint label takes the remaining width, and the return button sits in a
            ' fixed 184-pixel column, which leaves room around its 172-pixel width.
            Dim footerLayout = New TableLayoutPanel With {
                .Dock = DockStyle.Fill,
                .ColumnCount = 2,
                .RowCount = 1,
                .Margin = New Padding(0)
            }
            footerLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
            footerLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 184.0!))
            footerLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
            PlaceScientificControl(footerLayout, ScientificLabel("F1: ayuda de esta pantalla · Las condiciones se comparten entre los tres apartados.", True), 0, 0, 1)
            ' With validation off, leaving the screen does not trigger validation of the inputs.
            ' Setting it as CancelButton makes Escape act as a click on it.
            Button4.CausesValidation = False
            Button4.Text = "Volver al ajuste"
            Button4.Size = New Size(172, 40)
            StudioTheme.StyleButton(Button4, False)
            PlaceScientificControl(footerLayout, Button4, 1, 0, 1)
            CancelButton = Button4

            ' Frame rows from top to bottom: 92 pixels for the header, 86 for the conditions card,
            ' all remaining height for the tabs, and 48 for the footer.
            Dim workspaceFrame = New TableLayoutPanel With {
                .Name = "ScientificWorkspaceFrame",
                .Dock = DockStyle.Fill,
                .ColumnCount = 1,
                .RowCount = 4,
                .Padding = New Padding(16, 8, 16, 6),
                .Margin = New Padding(0),
                .BackColor = StudioTheme.Background
            }
            workspaceFrame.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
            workspaceFrame.RowStyles.Add(New RowStyle(SizeType.Absolute, 92.0!))
            workspaceFrame.RowStyles.Add(New RowStyle(SizeType.Absolute, 86.0!))
            workspaceFrame.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
            workspaceFrame.RowStyles.Add(New RowStyle(SizeType.Absolute, 48.0!))
            PlaceScientificControl(workspaceFrame, outerLayout, 0, 0, 1)
            outerLayout.Margin = New Padding(4, 0, 4, 0)
            PlaceScientificControl(workspaceFrame, scientificConditionsCard, 0, 1, 1)
            PlaceScientificControl(workspaceFrame, StudioTheme.WrapTabs(tcParametros), 0, 2, 1)
            PlaceScientificControl(workspaceFrame, footerLayout, 0, 3, 1)

            ' Controls already moved into the frame's tables no longer belong to the form.
            ' Clearing therefore removes only what was left in place, and the frame becomes the
            ' form's single child.
            Controls.Clear()
            Controls.Add(workspaceFrame)
            scientificLayoutConfigured = True
        Finally
            ' ResumeLayout(True) performs the pending layout at once, so the first display already
            ' uses the new arrangement.
            tcParametros.ResumeLayout(True)
            ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>
    ''' Styles the toolbar to fill its cell in the header strip. The top padding of 24 pixels lowers
    ''' the items toward the title text.
    ''' </summary>
    Private Sub ConfigureScientificToolbar()
        ToolStrip1.Dock = DockStyle.Fill
        ToolStrip1.AutoSize = False
        ToolStrip1.GripStyle = ToolStripGripStyle.Hidden
        ToolStrip1.BackColor = StudioTheme.Background
        ToolStrip1.LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow
        ToolStrip1.ImageScalingSize = New Size(20, 20)
        ToolStrip1.Padding = New Padding(6, 24, 6, 12)
        ToolStrip1.Font = New Font("Segoe UI", 11.5!)

        ' Every top-level item gets the toolbar's font and uniform spacing before the three main
        ' buttons are given captions.
        For Each item As ToolStripItem In ToolStrip1.Items
            item.ImageScaling = ToolStripItemImageScaling.SizeToFit
            item.Font = ToolStrip1.Font
            item.Margin = New Padding(3, 0, 3, 0)
            item.Padding = New Padding(6)
        Next

        GuardarToolStripButton.Text = "Guardar"
        ToolStripDropDownButton1.Text = "Secuencia"
        tsdbExportar.Text = "Exportar"

        ' Only these three buttons show their image and text side by side; other items keep their
        ' own display style.
        For Each item As ToolStripItem In {GuardarToolStripButton, ToolStripDropDownButton1, tsdbExportar}
            item.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            item.TextImageRelation = TextImageRelation.ImageBeforeText
            item.ForeColor = StudioTheme.Ink
        Next
    End Sub

    ''' <summary>
    ''' Moves the five inputs shared by all three tabs into one row and wraps that row in a card for
    ''' the frame's second row.
    ''' </summary>
    Private Sub ConfigureSharedScientificConditions()
        Dim conditionsLayout = New TableLayoutPanel With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 5,
            .RowCount = 1,
            .Padding = New Padding(0),
            .Margin = New Padding(0)
        }
        ' The five percentages add up to 100 and follow the order of the fields placed below, from
        ' resonance to friction.
        For Each proportion In {27.0F, 19.0F, 13.0F, 23.0F, 18.0F}
            conditionsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, proportion))
        Next
        conditionsLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))

        cbxD_formatamaño.DropDownWidth = 760
        ' Owner drawing with a fixed item height of 28 hands all item painting to
        ' DrawScientificResonance. DropDownList means only listed entries can be chosen, with no
        ' typed text.
        cbxD_formatamaño.DrawMode = DrawMode.OwnerDrawFixed
        cbxD_formatamaño.DropDownStyle = ComboBoxStyle.DropDownList
        cbxD_formatamaño.ItemHeight = 28
        AddHandler cbxD_formatamaño.DrawItem, AddressOf DrawScientificResonance
        cbxD_formatamaño.AccessibleName = "Resonancia del análisis molecular"
        PlaceScientificControl(conditionsLayout, ScientificField("Resonancia", cbxD_formatamaño, False), 0, 0, 1)
        PlaceScientificControl(conditionsLayout, ScientificField("Fluido", cbxFluido, False), 1, 0, 1)
        PlaceScientificControl(conditionsLayout, ScientificField("Temperatura · K", txtTemperatura, False), 2, 0, 1)
        PlaceScientificControl(conditionsLayout, ScientificField("Viscosidad · Pa·s", txtViscosidad, False), 3, 0, 1)
        PlaceScientificControl(conditionsLayout, ScientificField("Fricción", txtfriccion, False), 4, 0, 1)
        For Each control As Control In conditionsLayout.Controls
            control.Margin = New Padding(4, 0, 4, 0)
        Next

        ' GroupBox7 is emptied, and the card built from the same inputs takes its place in the
        ' layout.
        GroupBox7.Controls.Clear()
        scientificConditionsCard = StudioTheme.Card("", "", conditionsLayout)
        scientificConditionsCard.Name = "ScientificConditionsCard"
        scientificConditionsCard.Padding = New Padding(12, 8, 12, 8)
    End Sub

    ''' <summary>
    ''' Diffusion tab: conditions on top, at a fixed height that ArrangeDiffusionViewport
    ''' recalculates, and results filling the rest.
    ''' </summary>
    Private Sub ConfigureDiffusionWorkspace()
        diffusionWorkspace = New TableLayoutPanel With {
            .Name = "DiffusionWorkspace",
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 2,
            .Margin = New Padding(0),
            .Padding = New Padding(0),
            .AutoSize = False
        }
        diffusionWorkspace.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        diffusionWorkspace.RowStyles.Add(New RowStyle(SizeType.Absolute, 280.0!))
        diffusionWorkspace.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))

        Dim conditions = New TableLayoutPanel With {
            .Name = "DiffusionConditions",
            .Dock = DockStyle.Fill,
            .ColumnCount = 3,
            .RowCount = 1,
            .Margin = New Padding(0)
        }
        ' Three columns: reference pattern, sample parameters, and the pulse, gradient and nucleus
        ' choices.
        conditions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40.0!))
        conditions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 29.0!))
        conditions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 31.0!))
        conditions.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))

        ' Seven equal rows of 100/7 ≈ 14.29% each; every row holds one field or a small column
        ' group of fields.
        Dim patternLayout = DiffusionRows(7)
        Dim identityLayout = DiffusionColumns(64.0!, 36.0!)
        ' The third argument of DiffusionField is the caption column's fixed width in pixels,
        ' chosen per caption length.
        PlaceDiffusionControl(identityLayout, DiffusionField("Patrón", cbxDNombre, 62), 0, 0)
        PlaceDiffusionControl(identityLayout, DiffusionField("Núcleo", txtNucleo, 58), 1, 0)
        PlaceDiffusionControl(patternLayout, identityLayout, 0, 0)
        Dim diffusionDataLayout = DiffusionColumns(54.0!, 46.0!)
        PlaceDiffusionControl(diffusionDataLayout, DiffusionField("D · 10⁻⁹ m²/s", cbxD, 106), 0, 0)
        PlaceDiffusionControl(diffusionDataLayout, DiffusionField("|r|", txtr, 32), 1, 0)
        PlaceDiffusionControl(patternLayout, diffusionDataLayout, 0, 1)
        PlaceDiffusionControl(patternLayout, DiffusionField("Pendiente m", txtm, 106), 0, 2)
        Dim gradientLayout = DiffusionColumns(50.0!, 50.0!)
        PlaceDiffusionControl(gradientLayout, DiffusionField("δ · ms", txtDem, 62), 0, 0)
        PlaceDiffusionControl(gradientLayout, DiffusionField("Δ · ms", txtDe, 62), 1, 0)
        PlaceDiffusionControl(patternLayout, gradientLayout, 0, 3)
        Dim temperatureD1Layout = DiffusionColumns(58.0!, 42.0!)
        PlaceDiffusionControl(temperatureD1Layout, DiffusionField("Temperatura · K", txtTemp_patron, 118), 0, 0)
        PlaceDiffusionControl(temperatureD1Layout, DiffusionField("D1 · s", txtD1, 62), 1, 0)
        PlaceDiffusionControl(patternLayout, temperatureD1Layout, 0, 4)
        PlaceDiffusionControl(patternLayout, DiffusionField("Secuencia", txtSecuenciaPatron, 106), 0, 5)
        Dim bppLayout = DiffusionColumns(58.0!, 42.0!)
        PlaceDiffusionControl(bppLayout, DiffusionField("Gradiente", txtFgradiente, 82), 0, 0)
        PlaceDiffusionControl(bppLayout, DiffusionField("τ BPP · ms", txtDminBPP, 88), 1, 0)
        PlaceDiffusionControl(patternLayout, bppLayout, 0, 6)
        ' By this point DiffusionField has already moved the pattern inputs into their host
        ' panels. Clearing GroupBox2 therefore drops only its leftover designer children.
        ConfigureDiffusionGroup(GroupBox2, "Patrón de referencia", patternLayout)
        PlaceDiffusionControl(conditions, GroupBox2, 0, 0)

        Dim samplingLayout = DiffusionRows(7)
        PlaceDiffusionControl(samplingLayout, DiffusionField("Pendiente m", txtPendiente, 116), 0, 0)
        PlaceDiffusionControl(samplingLayout, DiffusionField("Correlación r", txtrmuestra, 116), 0, 1)
        PlaceDiffusionControl(samplingLayout, DiffusionField("Núcleo", txtNucleoMuestra, 116), 0, 2)
        PlaceDiffusionControl(samplingLayout, DiffusionField("δ · ms", txtdMuestra, 116), 0, 3)
        PlaceDiffusionControl(samplingLayout, DiffusionField("Δ · ms", txtDeMuestra, 116), 0, 4)
        PlaceDiffusionControl(samplingLayout, DiffusionField("D1 · s", txtD1muestra, 116), 0, 5)
        PlaceDiffusionControl(samplingLayout, DiffusionField("Temperatura · K", txtTemp_muestra, 116), 0, 6)
        ConfigureDiffusionGroup(GroupBox3, "Parámetros de la muestra", samplingLayout)
        PlaceDiffusionControl(conditions, GroupBox3, 1, 0)

        ' Right-hand column split 34/25/41 among pulse sequence, gradient shape and the nucleus
        ' group.
        Dim choices = New TableLayoutPanel With {
            .Name = "DiffusionChoices",
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 3,
            .Margin = New Padding(0)
        }
        choices.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        choices.RowStyles.Add(New RowStyle(SizeType.Percent, 34.0!))
        choices.RowStyles.Add(New RowStyle(SizeType.Percent, 25.0!))
        choices.RowStyles.Add(New RowStyle(SizeType.Percent, 41.0!))

        ' Four sequences in two columns give a 2×2 grid; three gradient shapes in three columns
        ' give one row.
        ConfigureScientificChoices(GroupBox1, "Secuencia de pulsos", {rbPGSE, rbSTEBPP, rbDTSE, rbDTSEBPP}, {"SE / PGSTE", "PGSTE–BPP", "DTSE", "DTSE–BPP"}, 2)
        ConfigureScientificChoices(GroupBox5, "Forma del gradiente", {rbSeno, rbRec, rb_smsq}, {"Senoidal", "Rectangular", "SMSQ"}, 3)
        GroupBox1.Padding = New Padding(10, 9, 10, 4)
        GroupBox5.Padding = New Padding(10, 9, 10, 4)
        PlaceDiffusionControl(choices, GroupBox1, 0, 0)
        PlaceDiffusionControl(choices, GroupBox5, 0, 1)
        ' The nucleus group is configured before it is placed in the third row of choices.
        ConfigureScientificNucleus()
        PlaceDiffusionControl(choices, GroupBox6, 0, 2)
        PlaceDiffusionControl(conditions, choices, 2, 0)
        PlaceDiffusionControl(diffusionWorkspace, conditions, 0, 0)

        ' Results area: the fitted-resonance grid takes 70% of the width and the
        ' calculated-diffusion group 30%.
        Dim results = DiffusionColumns(70.0!, 30.0!)
        results.Name = "DiffusionResults"
        StudioTheme.StyleGrid(dgvPendiente)
        Dim resonanceResults = ScientificGroup("Resonancias ajustadas")
        resonanceResults.Name = "DiffusionResonanceResults"
        ConfigureDiffusionGroup(resonanceResults, "Resonancias ajustadas", dgvPendiente)
        PlaceDiffusionControl(results, resonanceResults, 0, 0)
        ' Two fixed 32-pixel rows for the factor and D fields; the grid fills whatever height
        ' remains.
        Dim calculatedResults = New TableLayoutPanel With {
            .Name = "DiffusionCalculatedResults",
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 3,
            .Margin = New Padding(0)
        }
        calculatedResults.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        calculatedResults.RowStyles.Add(New RowStyle(SizeType.Absolute, 32.0!))
        calculatedResults.RowStyles.Add(New RowStyle(SizeType.Absolute, 32.0!))
        calculatedResults.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        PlaceDiffusionControl(calculatedResults, DiffusionField("Factor", txtf_correcion, 72), 0, 0)
        PlaceDiffusionControl(calculatedResults, DiffusionField("D · 10⁻⁹ m²/s", txtD_calculado, 112), 0, 1)
        StudioTheme.StyleGrid(dgvD)
        PlaceDiffusionControl(calculatedResults, dgvD, 0, 2)
        ConfigureDiffusionGroup(GroupBox4, "Difusión calculada", calculatedResults)
        PlaceDiffusionControl(results, GroupBox4, 1, 0)
        PlaceDiffusionControl(diffusionWorkspace, results, 0, 1)

        ' Auto-scroll is turned off and its minimum cleared so the workspace always fills the page
        ' exactly and the page shows no scroll bars.
        TabPage1.Controls.Clear()
        TabPage1.AutoScroll = False
        TabPage1.AutoScrollMinSize = Size.Empty
        TabPage1.Controls.Add(diffusionWorkspace)
        ' The arrangement is applied again on workspace layout, form layout and each grid's
        ' data-binding completion, because binding can replace the grid columns this method
        ' styles. The lambdas ignore their arguments.
        AddHandler diffusionWorkspace.Layout, AddressOf ArrangeDiffusionViewport
        AddHandler dgvPendiente.DataBindingComplete,
            Sub(sender, e)
                ArrangeDiffusionViewport(Nothing, Nothing)
            End Sub
        AddHandler dgvD.DataBindingComplete,
            Sub(sender, e)
                ArrangeDiffusionViewport(Nothing, Nothing)
            End Sub
        AddHandler Layout, AddressOf ArrangeDiffusionViewport
        ' One direct call applies the arrangement before any of those events fire.
        ArrangeDiffusionViewport(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns a single-column table with count rows of equal percentage; for 7 rows each gets
    ''' 100/7 %.
    ''' </summary>
    Private Function DiffusionRows(count As Integer) As TableLayoutPanel
        Dim rowsLayout = New TableLayoutPanel With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = count,
            .Margin = New Padding(0),
            .Padding = New Padding(0)
        }
        rowsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        For rowIndex = 0 To count - 1
            rowsLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0! / count))
        Next
        Return rowsLayout
    End Function

    ''' <summary>
    ''' Returns a single-row table with one column per weight, used as percentages. Weights of 64
    ''' and 36 split the width 64:36.
    ''' </summary>
    Private Function DiffusionColumns(ParamArray weights As Single()) As TableLayoutPanel
        Dim columnsLayout = New TableLayoutPanel With {
            .Dock = DockStyle.Fill,
            .ColumnCount = weights.Length,
            .RowCount = 1,
            .Margin = New Padding(0),
            .Padding = New Padding(0)
        }
        For Each weight In weights
            columnsLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, weight))
        Next
        columnsLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Return columnsLayout
    End Function

    ''' <summary>
    ''' Every placed control fills its cell and spans exactly one cell, which resets any span it
    ''' carried. Group boxes get a 3-pixel margin and everything else none, so only the framed
    ''' groups are separated.
    ''' </summary>
    Private Sub PlaceDiffusionControl(table As TableLayoutPanel, control As Control, column As Integer, row As Integer)
        control.Dock = DockStyle.Fill
        control.Margin = If(TypeOf control Is GroupBox, New Padding(3), New Padding(0))
        table.Controls.Add(control, column, row)
        table.SetColumnSpan(control, 1)
        table.SetRowSpan(control, 1)
    End Sub

    ''' <summary>
    ''' Turns a group box into a fixed-size frame: its children are cleared, auto-size and size
    ''' limits are removed, the title is styled, and the single content control fills it.
    ''' </summary>
    Private Sub ConfigureDiffusionGroup(group As GroupBox, title As String, content As Control)
        group.Controls.Clear()
        group.AutoSize = False
        group.MinimumSize = Size.Empty
        group.MaximumSize = Size.Empty
        StudioTheme.StyleGroup(group, title, "")
        group.Padding = New Padding(10, 9, 10, 4)
        content.Dock = DockStyle.Fill
        group.Controls.Add(content)
    End Sub

    ''' <summary>
    ''' Builds a two-column cell: a caption at a fixed width on the left and a host panel that
    ''' positions the input on the right.
    ''' </summary>
    Private Function DiffusionField(caption As String, field As Control, labelWidth As Integer) As Control
        Dim layout = New TableLayoutPanel With {
            .Name = "DiffusionField_" & field.Name,
            .Dock = DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 1,
            .Margin = New Padding(0),
            .Padding = New Padding(2, 0, 2, 0)
        }
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, CSng(labelWidth)))
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))

        Dim label = ScientificLabel(caption, True)
        label.Name = "DiffusionCaption_" & field.Name
        label.Tag = "studio:diffusion-caption"
        label.Font = New Font("Segoe UI", 10.5!)
        label.AutoEllipsis = False
        label.Margin = New Padding(0, 0, 4, 0)
        layout.Controls.Add(label, 0, 0)

        ' The input is styled and hinted before its own accessible name is checked, and that name
        ' is filled from the caption only when blank, so names set earlier, such as the resonance
        ' one, are kept.
        StudioTheme.StyleInput(field, False)
        AttachScientificValueHint(field, caption)
        If TypeOf field Is TextBox Then DirectCast(field, TextBox).TextAlign = HorizontalAlignment.Center
        If String.IsNullOrWhiteSpace(field.AccessibleName) Then field.AccessibleName = caption
        field.Visible = True
        field.MaximumSize = Size.Empty

        ' The field is hosted undocked and keeps its own height; it is placed at the host's left
        ' edge, centred vertically, and its width follows the host. The location it brings from the
        ' designer is not kept, so the bounds are set again on resize and on font change.
        Dim host = New Panel With {.Dock = DockStyle.Fill, .Margin = New Padding(0)}
        field.Dock = DockStyle.None
        field.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        field.Margin = New Padding(0)
        host.Controls.Add(field)
        ' Example: host 40 pixels high and field 28 high gives y = (40 − 28) \ 2 = 6. When the
        ' host is shorter than the field, y is clamped to 0, so the field is cut off at the bottom
        ' rather than pushed above the top.
        Dim fitField As New EventHandler(Sub(sender, e) field.SetBounds(0, Math.Max(0, (host.ClientSize.Height - field.Height) \ 2), host.ClientSize.Width, field.Height))
        AddHandler host.SizeChanged, fitField
        AddHandler field.FontChanged, fitField
        layout.Controls.Add(host, 1, 0)

        Return layout
    End Function

    ''' <summary>
    ''' Sizes the upper area of the diffusion tab and restyles both grids. It is safe to call at any
    ''' time once the workspace exists.
    ''' </summary>
    Private Sub ArrangeDiffusionViewport(sender As Object, e As EventArgs)
        ' Changing a row height or column width raises Layout again, which calls this method
        ' again; the flag stops that recursion.
        If diffusionWorkspace Is Nothing OrElse arrangingDiffusion OrElse diffusionWorkspace.IsDisposed Then Return
        arrangingDiffusion = True
        Try
            ' The upper row gets 56% of the workspace height, clamped to 276–360 pixels. A
            ' 600-pixel workspace gives 336, 400 gives 224 raised to 276, and 800 gives 448 cut to
            ' 360.
            Dim results = Math.Max(276, Math.Min(360, CInt(diffusionWorkspace.ClientSize.Height * 0.56)))
            ' The height is written only when it differs, so a repeated call does not start
            ' another layout pass.
            If CInt(diffusionWorkspace.RowStyles(0).Height) <> results Then diffusionWorkspace.RowStyles(0).Height = results

            ' Both grids are restyled on every call because bound columns can be recreated.
            ' Sorting is disabled on each column, and existing rows are set to 30 pixels because
            ' RowTemplate affects only rows added later.
            For Each grid In {dgvPendiente, dgvD}
                For Each column As DataGridViewColumn In grid.Columns
                    column.SortMode = DataGridViewColumnSortMode.NotSortable
                Next
                grid.RowHeadersVisible = False
                grid.ScrollBars = ScrollBars.Vertical
                grid.ColumnHeadersHeight = 32
                grid.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False
                grid.DefaultCellStyle.Padding = New Padding(4, 1, 4, 1)
                grid.RowTemplate.Height = 30
                For Each row As DataGridViewRow In grid.Rows
                    row.Height = 30
                Next
            Next

            ' Nine captions and widths cover columns 0–8, and column 9 is hidden, so the block
            ' needs at least ten columns. Column 0 fills the leftover width and the rest keep
            ' fixed widths.
            If dgvPendiente.Columns.Count >= 10 Then
                Dim captions = {"Señal", "m", "|r|", "Núcleo", "δ · ms", "Δ · ms", "D1 · s", "Usar", "τ BPP"}
                Dim widths = {130, 93, 88, 98, 84, 84, 79, 61, 80}
                dgvPendiente.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
                For col = 0 To captions.Length - 1
                    With dgvPendiente.Columns(col)
                        .HeaderText = captions(col)
                        .MinimumWidth = widths(col)
                        .AutoSizeMode = If(col = 0, DataGridViewAutoSizeColumnMode.Fill, DataGridViewAutoSizeColumnMode.None)
                        If col <> 0 Then .Width = widths(col)
                    End With
                Next
                dgvPendiente.Columns(9).Visible = False
            End If
            ' Column 0 (Identidad) keeps its own header and width and is hidden again, because
            ' Mono rebuilds the bound columns when PinScientificBindingContexts assigns the
            ' binding context; only columns 1 and 2 are renamed and given minimums.
            If dgvD.Columns.Count >= 3 Then
                dgvD.Columns(0).Visible = False
                dgvD.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                dgvD.Columns(1).HeaderText = "Factor"
                dgvD.Columns(2).HeaderText = "D · 10⁻⁹ m²/s"
                dgvD.Columns(1).MinimumWidth = 130
                dgvD.Columns(2).MinimumWidth = 148
            End If
        Finally
            ' The flag is cleared in Finally, so an exception during styling does not block later
            ' arrangements.
            arrangingDiffusion = False
        End Try
    End Sub

    ''' <summary>
    ''' Lays out a set of radio buttons in a grid with the given number of columns, captions them
    ''' and puts them into the group.
    ''' </summary>
    Private Sub ConfigureScientificChoices(group As GroupBox, title As String, choices As RadioButton(), captions As String(), columns As Integer)
        ' Rows = ceiling(choices / columns): 4 choices in 2 columns gives 2 rows, and 3 choices in
        ' 3 columns gives 1 row.
        Dim rows = CInt(Math.Ceiling(choices.Length / columns))
        Dim layout = New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = columns, .RowCount = rows, .Margin = New Padding(0)}
        For columnIndex = 0 To columns - 1
            layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0! / columns))
        Next
        ' The gradient-shape group replaces the equal thirds with 32/40/28, which gives the middle
        ' caption more width.
        If ReferenceEquals(group, GroupBox5) AndAlso columns = 3 Then
            layout.ColumnStyles(0).Width = 32.0!
            layout.ColumnStyles(1).Width = 40.0!
            layout.ColumnStyles(2).Width = 28.0!
        End If
        For rowIndex = 0 To rows - 1
            layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0! / rows))
        Next
        For choiceIndex = 0 To choices.Length - 1
            choices(choiceIndex).Text = captions(choiceIndex)
            choices(choiceIndex).Font = New Font("Segoe UI", 11.0!)
            choices(choiceIndex).ForeColor = StudioTheme.Ink
            choices(choiceIndex).AutoSize = True
            ' Choices fill the grid row by row: with 2 columns, index 3 goes to column 3 Mod 2 = 1
            ' and row 3 \ 2 = 1.
            PlaceScientificControl(layout, choices(choiceIndex), choiceIndex Mod columns, choiceIndex \ columns, 1)
            choices(choiceIndex).Margin = New Padding(4, 0, 4, 0)
        Next
        ' The radio buttons are already in the new layout, so clearing the group removes only its
        ' old children before the layout is added.
        group.Controls.Clear()
        StudioTheme.StyleGroup(group, title, "")
        group.Controls.Add(layout)
    End Sub

End Class
