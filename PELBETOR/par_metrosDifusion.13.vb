' Builds the diffusion parameter form's scientific layouts at runtime by moving controls that
' already exist on the form into new table layouts. It lays out the kernel group, a "Forma y
' tamaño" page with one card per geometry, and a correction workspace whose geometry and method
' tabs each get a results strip, iteration and correction panels and an equation panel. Small
' helpers wrap a control in a host panel whose padding or position is recomputed on SizeChanged,
' and each host is also placed once straight away. ScientificField builds the caption-over-value
' cell used throughout and attaches a shared tooltip that follows the value. The "Ver ecuación"
' button finds the equation panel by the name ConfigureCorrectionMethod gives it, so the method
' pages must be built for the button to do anything.
Partial Class parámetrosDifusion
    Inherits StudioForm

    ''' <summary>
    ''' Builds a two-row table for GroupBox6: a fixed 32-pixel row holding the kernel combo and the
    ''' γ box side by side, and a filling row holding Apply, Edit and the "Todas" checkbox.
    ''' PlaceDiffusionControl takes the column before the row, which is why the actions table goes
    ''' to 0, 1.
    ''' </summary>
    Private Sub ConfigureScientificNucleus()
        Dim rootTable As New TableLayoutPanel() With {
            .Name = "DiffusionNucleus",
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 2,
            .Margin = New Padding(0)
        }
        rootTable.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        rootTable.RowStyles.Add(New RowStyle(SizeType.Absolute, 32.0F))
        rootTable.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))

        ' The two value fields share the top row at 48% and 52% of its width.
        Dim valuesTable = DiffusionColumns({48.0F, 52.0F})
        PlaceDiffusionControl(valuesTable, DiffusionField("Núcleo", cbxNucleo, 58), 0, 0)
        PlaceDiffusionControl(valuesTable, DiffusionField("γ", txtCte, 22), 1, 0)
        PlaceDiffusionControl(rootTable, valuesTable, 0, 0)

        ' Apply, Edit and the checkbox take 42%, 30% and 28% of the action row.
        Dim actionsTable = DiffusionColumns({42.0F, 30.0F, 28.0F})
        btnSeleccionarM.Text = "Aplicar"
        btnSeleccionarM.AccessibleName = "Aplicar núcleo"
        btnEditarM.Text = "Editar"
        StudioTheme.StyleButton(btnSeleccionarM, True)
        StudioTheme.StyleButton(btnEditarM, False)
        PlaceDiffusionControl(actionsTable, ScientificActionHost(btnSeleccionarM), 0, 0)
        PlaceDiffusionControl(actionsTable, ScientificActionHost(btnEditarM), 1, 0)
        chkMismonucleo.Text = "Todas"
        chkMismonucleo.AccessibleName = "Aplicar el mismo núcleo a todas las señales"
        chkMismonucleo.Font = New Drawing.Font("Segoe UI", 11.0F)
        chkMismonucleo.ForeColor = StudioTheme.Ink
        ' With AutoSize off the checkbox is not resized to fit its text. Box and text are both
        ' aligned middle-left so they stay together at the left of the cell.
        chkMismonucleo.AutoSize = False
        chkMismonucleo.TextAlign = Drawing.ContentAlignment.MiddleLeft
        chkMismonucleo.CheckAlign = Drawing.ContentAlignment.MiddleLeft
        PlaceDiffusionControl(actionsTable, chkMismonucleo, 2, 0)
        ' These margins are set after placement and replace the zero margin ScientificActionHost
        ' gave both buttons.
        btnSeleccionarM.Margin = New Padding(2, 0, 4, 0)
        btnEditarM.Margin = New Padding(2, 0, 4, 0)
        chkMismonucleo.Margin = New Padding(4, 0, 0, 0)
        PlaceDiffusionControl(rootTable, actionsTable, 0, 1)
        ConfigureDiffusionGroup(GroupBox6, "Núcleo de la muestra", rootTable)
    End Sub

    ''' <summary>
    ''' Moves the button out of its designer parent into a filling panel named after it. It is
    ''' undocked and anchored to both sides so its width follows the host, and fitButton then sets
    ''' its position.
    ''' </summary>
    Private Function ScientificActionHost(actionButton As Button) As Control
        Dim host As New Panel() With {
            .Name = "ScientificActionHost_" & actionButton.Name,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0)
        }
        actionButton.Dock = DockStyle.None
        actionButton.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        actionButton.Margin = New Padding(0)
        host.Controls.Add(actionButton)
        ' Centres the button by giving the host half the leftover space as padding on each side and
        ' moving the button there, as it arrives with its designer location.
        ' Example: a 200x40 host with a 120x30 button gets padding 40, 5, 40, 5. Math.Max keeps
        ' the padding at zero when the button is larger than the host.
        Dim fitButton As New System.EventHandler(Sub(sender, e)
                                                     Dim horizontalPadding = Math.Max(0, CInt((host.Width - actionButton.Width) / 2))
                                                     Dim verticalPadding = Math.Max(0, CInt((host.Height - actionButton.Height) / 2))
                                                     host.Padding = New Padding(horizontalPadding, verticalPadding, horizontalPadding, verticalPadding)
                                                     actionButton.Location = New Drawing.Point(horizontalPadding, verticalPadding)
                                                 End Sub)
        AddHandler host.SizeChanged, fitButton
        ' Called once directly so the button is placed for the host's current size before any
        ' SizeChanged arrives.
        fitButton.Invoke(Nothing, EventArgs.Empty)
        Return host
    End Function

    ''' <summary>
    ''' Creates the tab page held in scientificShapePage, but this method does not add it to a tab
    ''' control. The content table is top-docked and autosized, with rows of 36 pixels for the
    ''' caption, 400 for the three cards and 176 for the equations. The page's AutoScroll scrolls
    ''' whenever the page is shorter than that content.
    ''' </summary>
    Private Sub ConfigureShapeWorkspace()
        scientificShapePage = New TabPage("Forma y tamaño") With {
            .Name = "ScientificShapePage",
            .AutoScroll = True,
            .BackColor = StudioTheme.Background
        }

        Dim contentTable As New TableLayoutPanel() With {
            .Dock = DockStyle.Top,
            .AutoSize = True,
            .ColumnCount = 1,
            .RowCount = 3,
            .Margin = New Padding(0)
        }
        contentTable.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        contentTable.RowStyles.Add(New RowStyle(SizeType.Absolute, 36.0F))
        contentTable.RowStyles.Add(New RowStyle(SizeType.Absolute, 400.0F))
        contentTable.RowStyles.Add(New RowStyle(SizeType.Absolute, 176.0F))

        PlaceScientificControl(contentTable, ScientificLabel("Dimensiones calculadas con las condiciones del análisis y los factores P y Q del modelo.", True), 0, 0, 1)

        Dim modelsTable As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 3,
            .RowCount = 1,
            .Margin = New Padding(0)
        }
        modelsTable.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        For columnIndex = 0 To 2
            ' Three equal columns of one third each, one per card.
            modelsTable.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.333332F))
        Next
        ' The geometry index picks the glyph: 0 is the sphere, 1 the cylinder, 2 the ellipsoid.
        ' The sphere passes Nothing for the ratio and axes, which makes the card show the
        ' spherical-model note instead of the P/Q and a/b fields.
        PlaceScientificControl(modelsTable, ScientificModelCard("Esfera", "Radio hidrodinámico", 0, txtResfera, Nothing, Nothing, Nothing), 0, 0, 1)
        PlaceScientificControl(modelsTable, ScientificModelCard("Cilindro", "Dimensiones del modelo", 1, txtCilindro, txtP, txtCilindroa, txtCilindrob), 1, 0, 1)
        PlaceScientificControl(modelsTable, ScientificModelCard("Elipsoide", "Dimensiones del modelo", 2, txtElipsoide, txtQ, txtElipsoidea, txtElipsoideb), 2, 0, 1)

        GroupBox8.Controls.Clear()
        PlaceScientificControl(contentTable, modelsTable, 0, 1, 1)
        Dim equations = ScientificGroup("Relaciones del modelo")
        ' PictureBox1 and PictureBox2 are handed to FormulaPresentation through
        ' ScientificEquations.
        equations.Controls.Add(ScientificEquations({PictureBox1, PictureBox2}))
        PlaceScientificControl(contentTable, equations, 0, 2, 1)
        scientificShapePage.Controls.Add(contentTable)

        ' Width is the page's client width less 16, with a floor of 360. An 800-pixel page gives
        ' 784, and a 300-pixel page gives 360, so the page scrolls horizontally. The handler also
        ' runs on VisibleChanged, so the width is checked again when the page is shown.
        Dim layoutShape As New System.EventHandler(Sub(sender, e)
                                                       contentTable.Width = Math.Max(360, scientificShapePage.ClientSize.Width - 16)
                                                   End Sub)
        AddHandler scientificShapePage.SizeChanged, layoutShape
        AddHandler scientificShapePage.VisibleChanged, layoutShape
        layoutShape.Invoke(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Builds a card body with three rows: 108 pixels for the big radius value and its glyph, 72
    ''' for the P or Q factor, and the rest for the a and b axes. The body is then wrapped in a
    ''' titled card by StudioTheme.Card.
    ''' </summary>
    Private Function ScientificModelCard(title As String,
                                         subtitle As String,
                                         geometry As Integer,
                                         radius As TextBox,
                                         ratio As TextBox,
                                         axisA As TextBox,
                                         axisB As TextBox) As Panel
        Dim body As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 3,
            .Margin = New Padding(0)
        }
        body.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        body.RowStyles.Add(New RowStyle(SizeType.Absolute, 108.0F))
        body.RowStyles.Add(New RowStyle(SizeType.Absolute, 72.0F))
        body.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))

        ' Primary hydrodynamic dimension with a tiny per-geometry glyph.
        Dim radiusRegion As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 2,
            .Margin = New Padding(0)
        }
        radiusRegion.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        ' The glyph gets a fixed 98-pixel column and the radius value takes the remaining width.
        radiusRegion.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 98.0F))
        radiusRegion.RowStyles.Add(New RowStyle(SizeType.Absolute, 28.0F))
        radiusRegion.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        Dim radiusCaption = ScientificLabel("Radio equivalente · Å", True)
        radiusCaption.Font = New Drawing.Font("Segoe UI", 10.5F)
        radiusCaption.TextAlign = Drawing.ContentAlignment.MiddleCenter
        PlaceScientificControl(radiusRegion, radiusCaption, 0, 0, 1)
        radiusCaption.Margin = New Padding(1, 0, 1, 0)
        ' StyleInput runs first, using the box's own ReadOnly state, so the metric font, colours
        ' and borderless look set below override it. The "studio:metric" tag is the same marker
        ' ConfigureCorrectionMethod puts on its result boxes.
        StudioTheme.StyleInput(radius, radius.ReadOnly)
        radius.Tag = "studio:metric"
        radius.Font = New Drawing.Font("Segoe UI", 28.0F, Drawing.FontStyle.Bold)
        radius.ForeColor = StudioTheme.Accent
        radius.BorderStyle = BorderStyle.None
        radius.BackColor = Drawing.Color.White
        radius.TextAlign = HorizontalAlignment.Center
        PlaceScientificControl(radiusRegion, radius, 0, 1, 1)
        PlaceScientificControl(radiusRegion, ScientificGeometryGlyph(geometry), 1, 1, 1)
        PlaceScientificControl(body, radiusRegion, 0, 0, 1)

        ' Dimensionless shape factor below, real axes when geometry needs them.
        If ratio IsNot Nothing Then
            ' Only the cylinder and ellipsoid reach this branch. Geometry 1 captions the ratio
            ' "P"; any other value captions it "Q".
            PlaceScientificControl(body, ScientificField(If(geometry = 1, "Factor de forma P", "Factor de forma Q"), ratio, True), 0, 1, 1)
            ' The a and b axis fields sit side by side in columns 0 and 1 of a single row.
            Dim axes = ScientificFieldGrid(2, 1)
            PlaceScientificControl(axes, ScientificField("a · Å", axisA, True), 0, 0, 1)
            PlaceScientificControl(axes, ScientificField("b · Å", axisB, True), 1, 0, 1)
            PlaceScientificControl(body, axes, 0, 2, 1)
        Else
            PlaceScientificControl(body, ScientificLabel("Modelo esférico" & Environment.NewLine & "Dimensión expresada en ångströms.", True), 0, 1, 1)
        End If
        Return StudioTheme.Card(title, subtitle, body)
    End Function

    ''' <summary>
    ''' Returns a white panel that draws a small shape on every Paint. Both pens, and the sphere's
    ''' brush, are disposed at the end of each paint.
    ''' </summary>
    Private Function ScientificGeometryGlyph(geometry As Integer) As Control
        Dim glyph As New Panel() With {
            .Dock = DockStyle.Fill,
            .BackColor = Drawing.Color.White,
            .Margin = New Padding(4)
        }
        AddHandler glyph.Paint, Sub(sender, e)
                                    Using ink As New Drawing.Pen(StudioTheme.BorderStrong, 1.2F),
                                          accent As New Drawing.Pen(StudioTheme.Accent, 2.0F)
                                    Dim centerX = CSng(glyph.Width / 2)
                                    Dim centerY = CSng(glyph.Height / 2)
                                    If geometry = 0 Then
                                        ' The sphere's circle grows with the panel. Its diameter
                                        ' is the smaller side less 18, centred. For a 90x70 panel,
                                        ' d = 52 and the circle starts at (19, 9), with a 10-pixel
                                        ' dot at the centre.
                                        Dim d = Math.Min(glyph.Width, glyph.Height) - 18
                                        e.Graphics.DrawEllipse(ink, CSng(centerX - d / 2), CSng(centerY - d / 2), d, d)
                                        Using dotBrush As New Drawing.SolidBrush(StudioTheme.AccentDim)
                                            e.Graphics.FillEllipse(dotBrush, centerX - 5, centerY - 5, 10, 10)
                                        End Using
                                    Else
                                        ' The cylinder and ellipsoid shapes use fixed pixel
                                        ' rectangles that do not depend on the panel size.
                                        ' Geometry 1 draws a wide 76x36 ellipse around a 36x22
                                        ' one; any other value draws a 58x58 circle around a 26x26
                                        ' one.
                                        Dim outer = If(geometry = 1, New Drawing.RectangleF(15, 24, 76, 36), New Drawing.RectangleF(24, 14, 58, 58))
                                        Dim inner = If(geometry = 1, New Drawing.RectangleF(35, 31, 36, 22), New Drawing.RectangleF(39, 27, 26, 26))
                                        e.Graphics.DrawEllipse(ink, outer)
                                        e.Graphics.DrawEllipse(accent, inner)
                                    End If
                                    End Using
                                End Sub
        Return glyph
    End Function

    ''' <summary>
    ''' Rebuilds TabPage2. The method tab controls TabControl2 to TabControl4 are wrapped in place,
    ''' and a 60-pixel header with the solvent radius and the equation button is set above the
    ''' wrapped geometry tabs in TabControl1. ConfigureCorrectionMethod then runs once for each of
    ''' the six geometry and method pages.
    ''' </summary>
    Private Sub ConfigureCorrectionWorkspace()
        TabPage2.Padding = New Padding(0, 8, 0, 0)
        TabControl1.Dock = DockStyle.Fill
        TabControl1.MinimumSize = Drawing.Size.Empty
        TabControl1.MaximumSize = Drawing.Size.Empty
        For Each methodTabs As TabControl In {TabControl2, TabControl3, TabControl4}
            ' Each method tab control must sit directly on a TabPage; any other parent makes
            ' DirectCast throw.
            Dim methodPage = DirectCast(methodTabs.Parent, TabPage)
            methodTabs.Dock = DockStyle.Fill
            methodTabs.MinimumSize = Drawing.Size.Empty
            methodTabs.MaximumSize = Drawing.Size.Empty
            methodTabs.Margin = New Padding(0)
            Dim methodNavigation = StudioTheme.WrapTabs(methodTabs)
            methodNavigation.Name = "CorrectionMethodNavigation" & methodTabs.Name
            methodPage.Controls.Add(methodNavigation)
            ' The wrapper is added to the tab control's former page and moved to the top of that
            ' page's z-order, ahead of anything else the page holds.
            methodNavigation.BringToFront()
        Next
        For Each page As TabPage In TabControl1.TabPages
            page.Padding = New Padding(0)
            page.BackColor = StudioTheme.Background
        Next

        Dim shell As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 4,
            .RowCount = 1,
            .Margin = New Padding(0),
            .Padding = New Padding(0)
        }
        ' Header columns: 232 pixels for the caption, 122 for the radius box, whatever remains for
        ' the hint text, and 178 for the button.
        shell.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 232.0F))
        shell.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 122.0F))
        shell.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        shell.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 178.0F))
        shell.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ' txtrd is made visible and its size limits are cleared so its table cell decides its
        ' size.
        txtrd.Visible = True
        txtrd.MaximumSize = Drawing.Size.Empty
        StudioTheme.StyleInput(txtrd, False)
        txtrd.TextAlign = HorizontalAlignment.Center
        PlaceScientificControl(shell, ScientificLabel("Radio del disolvente · Å", False), 0, 0, 1)
        PlaceScientificControl(shell, txtrd, 1, 0, 1)
        PlaceScientificControl(shell, ScientificLabel("Elige una geometría y un método.", True), 2, 0, 1)
        Dim equationButton As New Button() With {
            .Text = "Ver ecuación",
            .Dock = DockStyle.Fill
        }
        StudioTheme.StyleButton(equationButton, False)
        AddHandler equationButton.Click, AddressOf ShowSelectedScientificEquation
        PlaceScientificControl(shell, equationButton, 3, 0, 1)

        Dim shellHost As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 2,
            .Margin = New Padding(0)
        }
        shellHost.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        shellHost.RowStyles.Add(New RowStyle(SizeType.Absolute, 60.0F))
        shellHost.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        Dim shellCard = StudioTheme.Card("", "", shell)
        shellCard.Padding = New Padding(12, 6, 12, 6)
        PlaceScientificControl(shellHost, shellCard, 0, 0, 1)
        ' Margins are set after every child has been placed, so these 4-pixel side gaps are the
        ' ones that stand.
        For Each child As Control In shell.Controls
            child.Margin = New Padding(4, 0, 4, 0)
        Next
        ' The wrapped geometry tabs fill the second row of the host, under the 60-pixel header
        ' card.
        Dim geometryNavigation = StudioTheme.WrapTabs(TabControl1)
        geometryNavigation.Name = "CorrectionGeometryNavigation"
        PlaceScientificControl(shellHost, geometryNavigation, 0, 1, 1)
        ' Whatever the designer left on TabPage2 is removed, so shellHost becomes its only child.
        TabPage2.Controls.Clear()
        TabPage2.Controls.Add(shellHost)

        ' Each call passes a method page, its enable checkbox, iterations group and correction
        ' graph, and two parallel arrays. The arrays must have the same length, because
        ' names(index) is read for every field; a shorter names array throws
        ' IndexOutOfRangeException.
        ConfigureCorrectionMethod(
            TabPage7, chkWirtz, gb1, zgcEsferaWirtz,
            {"Radio corregido · Å", "Factor Wirtz"},
            {txtRwirtz, txtFactorWirtzEsfera})
        ConfigureCorrectionMethod(
            TabPage8, chkChen, gb2, zgcEsferaChen,
            {"Radio corregido · Å", "Factor Chen"},
            {txtRChen, txtFactorChenEsfera})
        ConfigureCorrectionMethod(
            TabPage10, chkWirtzCilindro, gb3, zgcCilindroWirtz,
            {"Factor P", "Radio · Å", "a · Å", "b · Å", "Factor Wirtz"},
            {txtPWirtz, txtWirtzCilindro, txtaCilindroWirtz, txtbCilindroWirtz, txtFactorWirtzCilindro})
        ConfigureCorrectionMethod(
            TabPage11, chkChenCilindro, gb4, zgcCilindroChen,
            {"Factor P", "Radio · Å", "a · Å", "b · Å", "Factor Chen"},
            {txtPChen, txtChenCilindro, txtaCilindroChen, txtbCilindroChen, txtFactorChenCilindro})
        ConfigureCorrectionMethod(
            TabPage13, chkWirtzElipsoide, gb5, zgcElipsoideWirtz,
            {"Factor Q", "Radio · Å", "a · Å", "b · Å", "Factor Wirtz"},
            {txtQWirtz, txtWirtzElipsoide, txtaElipsoideWirtz, txtbElipsoideWirtz, txtFactorWirtzElipsoide})
        ConfigureCorrectionMethod(
            TabPage14, chkChenElipsoide, gb6, zgcElipsoideChen,
            {"Factor Q", "Radio · Å", "a · Å", "b · Å", "Factor Chen"},
            {txtQChen, txtChenElipsoide, txtaElipsoideChen, txtbElipsoideChen, txtFactorChenElipsoide})
    End Sub

    ''' <summary>
    ''' Replaces a method page's content with a fixed-height, top-docked table of three rows: a
    ''' results strip, the iterations group beside the correction graph, and the model equations. On
    ''' resize, its width follows the page.
    ''' </summary>
    Private Sub ConfigureCorrectionMethod(
        page As TabPage,
        enabled As CheckBox,
        iterations As GroupBox,
        correction As ZedGraph.ZedGraphControl,
        names As String(),
        fields As TextBox())

        Dim equations As New List(Of PictureBox)()
        ' Only pictures lying directly on the page and wider than 120 pixels are taken as
        ' equations. Narrower ones, like anything else still on the page, go with
        ' page.Controls.Clear below.
        For Each picture As PictureBox In page.Controls.OfType(Of PictureBox)()
            If picture.Width > 120 Then equations.Add(picture)
        Next

        Dim equationsPanel = ScientificGroup("Ecuación del modelo")
        ' ShowSelectedScientificEquation searches each method page for exactly this name.
        equationsPanel.Name = "CorrectionEquations"
        equationsPanel.Controls.Add(ScientificEquations(equations.ToArray))

        ' A fixed 112-pixel column holds the checkbox, and the fields split the rest evenly. Five
        ' fields get 20% each; two fields get 50% each.
        Dim results As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = fields.Length + 1,
            .RowCount = 1,
            .Margin = New Padding(0),
            .Padding = New Padding(10, 2, 10, 2),
            .BackColor = Drawing.Color.White
        }
        results.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 112.0F))
        For index = 0 To fields.Length - 1
            results.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F / fields.Length))
        Next
        results.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))

        enabled.AutoSize = True
        enabled.Font = New Drawing.Font("Segoe UI", 12.0F, Drawing.FontStyle.Bold)
        enabled.ForeColor = StudioTheme.Accent
        ' The caption comes from the checkbox name: any name containing "Chen", in any case, shows
        ' "Chen", and every other name shows "Wirtz". So chkChenCilindro shows "Chen" and
        ' chkWirtzElipsoide shows "Wirtz".
        enabled.Text = If(enabled.Name.IndexOf("Chen", StringComparison.OrdinalIgnoreCase) >= 0, "Chen", "Wirtz")
        PlaceScientificControl(results, enabled, 0, 0, 1)

        For index = 0 To fields.Length - 1
            ' The P and Q factor boxes skip the large metric styling and get only centring.
            ' ScientificField, called next, still runs StyleInput on every field after this
            ' styling.
            If fields(index).Name <> "txtPWirtz" AndAlso
               fields(index).Name <> "txtPChen" AndAlso
               fields(index).Name <> "txtQWirtz" AndAlso
               fields(index).Name <> "txtQChen" Then
                fields(index).Tag = "studio:metric"
                fields(index).Font = New Drawing.Font("Segoe UI", 16.0F, Drawing.FontStyle.Bold)
                fields(index).ForeColor = StudioTheme.Accent
                fields(index).BorderStyle = BorderStyle.None
                fields(index).BackColor = Drawing.Color.White
            End If
            fields(index).TextAlign = HorizontalAlignment.Center
            ' The casts rely on ScientificField returning a TableLayoutPanel whose caption label
            ' sits at column 0, row 0.
            Dim resultField As TableLayoutPanel = CType(ScientificField(names(index), fields(index), True), TableLayoutPanel)
            resultField.Name = "CorrectionResult_" & fields(index).Name
            resultField.Padding = New Padding(6, 0, 6, 0)
            Dim resultCaption = CType(resultField.GetControlFromPosition(0, 0), Label)
            resultCaption.ForeColor = StudioTheme.Ink
            resultCaption.Font = New Drawing.Font("Segoe UI", 10.5F, Drawing.FontStyle.Bold)
            ' Each result cell draws its own left divider when it paints.
            AddHandler resultField.Paint, AddressOf PaintScientificResultDivider
            PlaceScientificControl(results, resultField, index + 1, 0, 1)
            resultField.Margin = New Padding(4, 0, 4, 0)
        Next

        Dim workspace As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 1,
            .Margin = New Padding(0)
        }
        workspace.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
        workspace.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
        workspace.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ' AutoSize is off and the size limits are cleared so the workspace's left half decides the
        ' group's size, and each child then fills the group.
        iterations.AutoSize = False
        iterations.MinimumSize = Drawing.Size.Empty
        iterations.MaximumSize = Drawing.Size.Empty
        StudioTheme.StyleGroup(iterations, "Convergencia de las iteraciones", "")
        For Each child As Control In iterations.Controls
            child.Dock = DockStyle.Fill
        Next
        PlaceScientificControl(workspace, iterations, 0, 0, 1)
        Dim correctionGroup = ScientificGroup("Factor de corrección")
        correction.Dock = DockStyle.Fill
        correctionGroup.Controls.Add(correction)
        PlaceScientificControl(workspace, correctionGroup, 1, 0, 1)

        ' The height of 556 is the sum of the three fixed rows: 100 + 280 + 176. The width is set
        ' by layoutEquation below, and the page's AutoScroll covers pages shorter than 556.
        Dim methodContent As New TableLayoutPanel() With {
            .Name = "CorrectionMethodContent",
            .Dock = DockStyle.Top,
            .Height = 556,
            .ColumnCount = 1,
            .RowCount = 3,
            .Padding = New Padding(0),
            .Margin = New Padding(0),
            .AutoSize = False,
            .BackColor = StudioTheme.Background
        }
        methodContent.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        methodContent.RowStyles.Add(New RowStyle(SizeType.Absolute, 100.0F))
        methodContent.RowStyles.Add(New RowStyle(SizeType.Absolute, 280.0F))
        methodContent.RowStyles.Add(New RowStyle(SizeType.Absolute, 176.0F))
        Dim resultsCard = StudioTheme.Card("", "", results)
        resultsCard.Padding = New Padding(12, 6, 12, 6)
        PlaceScientificControl(methodContent, resultsCard, 0, 0, 1)
        PlaceScientificControl(methodContent, workspace, 0, 1, 1)
        PlaceScientificControl(methodContent, equationsPanel, 0, 2, 1)

        page.Controls.Clear()
        page.Padding = New Padding(0, 6, 0, 0)
        page.BackColor = StudioTheme.Background
        page.AutoScroll = True
        page.Controls.Add(methodContent)
        ' The handler does nothing until the page has a handle and is visible. It then sets the
        ' width to the client width with a floor of 320: 700 stays 700, and 250 becomes 320. The
        ' call right after runs it once now; on a hidden page, the first width comes from
        ' VisibleChanged.
        Dim layoutEquation As New System.EventHandler(Sub(sender, e)
                                                          If Not page.IsHandleCreated OrElse Not page.Visible Then Exit Sub
                                                          methodContent.Width = Math.Max(320, page.ClientSize.Width)
                                                      End Sub)
        AddHandler page.SizeChanged, layoutEquation
        AddHandler page.VisibleChanged, layoutEquation
        layoutEquation.Invoke(page, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Draws a vertical line at x = 1, from 7 pixels below the top to 7 above the bottom. A
    ''' 40-pixel cell gets a line from 7 to 33. Math.Max stops the end from rising above the start,
    ''' so a 10-pixel cell gets a single point at 7.
    ''' </summary>
    Private Sub PaintScientificResultDivider(sender As Object, e As PaintEventArgs)
        Dim resultField = DirectCast(sender, Control)
        Using divider As New Drawing.Pen(StudioTheme.BorderColor)
            e.Graphics.DrawLine(divider, 1, 7, 1, Math.Max(7, resultField.Height - 7))
        End Using
    End Sub

    ''' <summary>
    ''' Maps the selected geometry tab to its method tab control. Index 0 gives TabControl2, index 1
    ''' gives TabControl3, and any other index, including -1 for no selection, gives TabControl4.
    ''' </summary>
    Private Sub ShowSelectedScientificEquation(sender As Object, e As EventArgs)
        Dim methodTabs As TabControl
        If TabControl1.SelectedIndex = 0 Then
            methodTabs = TabControl2
        ElseIf TabControl1.SelectedIndex = 1 Then
            methodTabs = TabControl3
        Else
            methodTabs = TabControl4
        End If
        If methodTabs.SelectedTab Is Nothing Then Exit Sub
        ' The search is recursive through the selected page. The method exits if that page holds
        ' no panel with this name.
        Dim equations = methodTabs.SelectedTab.Controls.Find("CorrectionEquations", True)
        If equations.Length = 0 Then Exit Sub
        Dim page = methodTabs.SelectedTab
        page.ScrollControlIntoView(equations(0))
        ' ScrollControlIntoView only brings the panel into view somewhere, so its top is then
        ' found in page coordinates through screen coordinates. AutoScrollPosition reads back
        ' negative, so -Y is the current offset. For example, scrolled 100 with the panel at y =
        ' 250 gives 100 + 250 - 8 = 342, which leaves an 8-pixel gap above the panel.
        Dim position = page.PointToClient(equations(0).PointToScreen(Drawing.Point.Empty))
        page.AutoScrollPosition = New Drawing.Point(0, Math.Max(0, -page.AutoScrollPosition.Y + position.Y - 8))
    End Sub

    ''' <summary>
    ''' Every caller gets the same "Relaciones del modelo" heading, including the correction pages,
    ''' whose group box is titled differently.
    ''' </summary>
    Private Function ScientificEquations(pictures As PictureBox()) As Control
        Return FormulaPresentation.CreatePanel(pictures, "Relaciones del modelo")
    End Function

    ''' <summary>
    ''' Returns a two-row cell with a 26-pixel caption above a host panel holding the field. The
    ''' field is docked to the top of the host, so its height stays its own. fitValue then sets the
    ''' vertical padding to half the spare height: a 46-pixel host with a 30-pixel box gets 8 above
    ''' and below. FontChanged is hooked too, because a new font changes a text box's height.
    ''' </summary>
    Private Function ScientificField(caption As String, field As Control, Optional centered As Boolean = False) As Control
        Dim cell As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 2,
            .Margin = New Padding(0),
            .Padding = New Padding(0)
        }
        cell.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        cell.RowStyles.Add(New RowStyle(SizeType.Absolute, 26.0F))
        cell.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        Dim captionLabel = ScientificLabel(caption, True)
        captionLabel.Font = New Drawing.Font("Segoe UI", 10.5F)
        captionLabel.Tag = "studio:field-caption"
        If centered Then captionLabel.TextAlign = Drawing.ContentAlignment.MiddleCenter
        PlaceScientificControl(cell, captionLabel, 0, 0, 1)
        captionLabel.Margin = New Padding(1, 0, 1, 0)
        Dim textControl As TextBox = TryCast(field, TextBox)
        ' Only a text box passes its ReadOnly state; every other control is styled as not
        ' read-only.
        StudioTheme.StyleInput(field, textControl IsNot Nothing AndAlso textControl.ReadOnly)
        ' The tooltip is attached before the text box is centred and before its AccessibleName is
        ' filled.
        AttachScientificValueHint(field, caption)
        If textControl IsNot Nothing Then textControl.TextAlign = HorizontalAlignment.Center
        ' The caption becomes the AccessibleName only when none is set, so a name given earlier is
        ' kept.
        If String.IsNullOrWhiteSpace(field.AccessibleName) Then field.AccessibleName = caption
        field.Visible = True
        field.MinimumSize = Drawing.Size.Empty
        field.MaximumSize = Drawing.Size.Empty
        Dim fieldHost As New Panel() With {
            .Dock = DockStyle.Fill,
            .Margin = New Padding(1, 0, 1, 0)
        }
        ' Docked, so the host padding set below centres it; an anchored field ignores that padding
        ' and keeps its designer position, which lies outside the host.
        field.Dock = DockStyle.Top
        field.Margin = New Padding(0)
        fieldHost.Controls.Add(field)
        Dim fitValue As New System.EventHandler(Sub(sender, e)
                                                    Dim horizontalPadding = Math.Max(0, CInt((fieldHost.Width - field.Width) / 2))
                                                    Dim verticalPadding = Math.Max(0, CInt((fieldHost.Height - field.Height) / 2))
                                                    fieldHost.Padding = New Padding(horizontalPadding, verticalPadding, horizontalPadding, verticalPadding)
                                                End Sub)
        AddHandler fieldHost.SizeChanged, fitValue
        AddHandler field.FontChanged, fitValue
        PlaceScientificControl(cell, fieldHost, 0, 1, 1)
        fieldHost.Margin = New Padding(1, 0, 1, 0)
        Return cell
    End Function

    ''' <summary>
    ''' Creates one ToolTip on first use, shares it among all fields and disposes it with the form.
    ''' It then sets the field's hint to its caption followed by the value.
    ''' </summary>
    Private Sub AttachScientificValueHint(field As Control, caption As String)
        If scientificValueHints Is Nothing Then
            scientificValueHints = New ToolTip() With {
                .InitialDelay = 450,
                .ReshowDelay = 100,
                .AutoPopDelay = 15000,
                .ShowAlways = True
            }
            AddHandler Me.Disposed, Sub(sender, e)
                                       scientificValueHints.Dispose()
                                   End Sub
        End If
        Dim showHint As New System.EventHandler(Sub(sender, e)
                                                    ' A non-empty string Tag takes the place of the
                                                    ' field's text in the hint, except "studio:" style
                                                    ' markers such as "studio:metric", which show the
                                                    ' value.
                                                    Dim source = TryCast(field.Tag, String)
                                                    If String.IsNullOrWhiteSpace(source) OrElse source.StartsWith("studio:", StringComparison.Ordinal) Then source = field.Text
                                                    ' A caption of "Radio · Å" and a text of "12.4" give
                                                    ' the hint "Radio · Å · 12.4".
                                                    scientificValueHints.SetToolTip(field, caption & " · " & source)
                                                End Sub)
        ' scientificHintFields.Add returns False for a field that is already registered, so
        ' TextChanged is hooked only once per field, but the hint is still set again now with this
        ' caption.
        If scientificHintFields.Add(field) Then AddHandler field.TextChanged, showHint
        showHint.Invoke(Nothing, EventArgs.Empty)
    End Sub
End Class
