' Restyles the main window's workspace at startup. It caps the window size to the visible screen
' area, applies fixed fonts and paddings, and moves the reference catalogue buttons off the
' toolbar into a single drop-down placed where the first of them stood. It also picks the visible
' texts from the language code in the settings through WorkspaceCaption. While the graph holds no
' curves, ConfigureWorkspaceLayout hides the graph and has ConfigureWorkspaceWelcome build a
' welcome panel inside the picture box. That panel has three step cards, an import button
' mirroring the toolbar import button, a guide button and a title font refitted on every resize.
' Handlers hooked here close the catalogue drop-down after a click, open the small-molecule
' workbench or a guide topic, and keep the welcome import button's enabled state in step with the
' toolbar.
Partial Public Class Form1
    Inherits StudioForm

    ''' <summary>
    ''' Aplica la identidad corporativa y acota las dimensiones del lienzo
    ''' al área de trabajo visible, para que la ventana entre entera en
    ''' pantallas pequeñas o escaladas.
    ''' </summary>
    Private Sub ConfigureWorkspaceLayout()
        ' Automatic scaling is switched off, so every size and padding below is taken as raw
        ' pixels and the fonts are fixed explicitly instead of scaled.
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Font = New System.Drawing.Font("Segoe UI", 11.0!)

        ' The client size is the smaller of the design size and the working area less a margin. On
        ' a 1366×728 working area this gives 1280×656, and on 1920×1040 it gives the full
        ' 1280×820. The minimum size set next takes precedence over this cap.
        Dim visibleSurface As Rectangle = Screen.FromControl(Me).WorkingArea
        Me.ClientSize = New Size(Math.Min(1280, visibleSurface.Width - 48),
                                 Math.Min(820, visibleSurface.Height - 72))
        Me.MinimumSize = New Size(1020, 680)
        ' With the 1020-pixel minimum width, the splitter distance of 280 plus the 8-pixel
        ' splitter leaves more than the 500 pixels the right panel requires, and 280 is above the
        ' left panel's 220 minimum.
        Me.SplitContainer1.Panel1MinSize = 220
        Me.SplitContainer1.Panel2MinSize = 500
        Me.SplitContainer1.IsSplitterFixed = False
        Me.SplitContainer1.SplitterWidth = 8
        Me.SplitContainer1.SplitterDistance = 280
        Me.gpbExperimentos.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.TreeView1.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.TreeView1.ItemHeight = 32
        Me.TreeView1.Indent = 22
        Me.TreeView1.ShowNodeToolTips = True
        Me.MenuStrip1.Font = New System.Drawing.Font("Segoe UI", 11.5!)
        Me.MenuStrip1.Padding = New Padding(8, 4, 8, 4)
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Font = New System.Drawing.Font("Segoe UI", 11.5!)
        Me.ToolStrip1.CanOverflow = True
        Me.ToolStrip1.Padding = New Padding(8, 5, 8, 5)
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)

        ' Applies only to the items on the strip at this moment. The catalogue drop-down is
        ' inserted later and is not covered by this loop.
        For Each workspaceItem As ToolStripItem In Me.ToolStrip1.Items
            workspaceItem.Font = Me.ToolStrip1.Font
            workspaceItem.Margin = New Padding(4, 1, 4, 1)
        Next

        ' La cinta principal queda reducida a la acción que inicia el flujo de
        ' análisis y al conjunto reconocible de los tres pasos científicos.
        For Each mainAction As ToolStripButton In {NuevoToolStripButton2, tsbAñadirPuntos, tsbCalcular}
            mainAction.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            mainAction.TextImageRelation = TextImageRelation.ImageBeforeText
            mainAction.Padding = New Padding(8, 5, 8, 5)
        Next

        ' Parallel arrays: caption i is given to button i in the loop below, so both must keep the
        ' same order and length.
        Dim referenceCatalogues As ToolStripButton() = {
            ToolStripButtonPatron, ToolStripButtonNucleo, ToolStripButtonViscosidad,
            ToolStripButtonSecueciaPropia, ToolStripButtonGestBBDD}
        Dim catalogueCaptions As String() = {
            WorkspaceCaption("Patrones", "Standards", "Standards"),
            WorkspaceCaption("Núcleos", "Nuclei", "Kerne"),
            WorkspaceCaption("Viscosidad", "Viscosity", "Viskosität"),
            WorkspaceCaption("Secuencias", "Sequences", "Sequenzen"),
            WorkspaceCaption("Catálogos", "Catalogues", "Kataloge")}
        ' The index is read before any catalogue button is removed, so the drop-down can later be
        ' inserted where the standards button stood. If that button is absent, IndexOf gives -1,
        ' and the clamp at the insert turns this into position 0.
        Dim catalogueInsertIndex As Integer = ToolStrip1.Items.IndexOf(ToolStripButtonPatron)
        Dim catalogueMenu As New ToolStripDropDownButton(WorkspaceCaption("Catálogos", "Catalogues", "Kataloge")) With {
            .Name = "WorkspaceCatalogueMenu",
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
            .TextImageRelation = TextImageRelation.ImageBeforeText,
            .Padding = New Padding(8, 4, 8, 4)}
        ' The drop-down reuses the strip's renderer so the moved buttons are drawn the same way
        ' they were on the strip.
        ' Flow top-down lays the items out as a vertical stack; Mono's vertical stack layout
        ' fails on a plain drop-down.
        catalogueMenu.DropDown = New ToolStripDropDown() With {
            .LayoutStyle = ToolStripLayoutStyle.Flow,
            .AutoSize = True,
            .Padding = New Padding(6),
            .BackColor = System.Drawing.Color.White,
            .Renderer = ToolStrip1.Renderer}
        ' The cast only succeeds because LayoutStyle was set to Flow just above, which makes
        ' LayoutSettings a FlowLayoutSettings.
        DirectCast(catalogueMenu.DropDown.LayoutSettings, FlowLayoutSettings).FlowDirection = FlowDirection.TopDown

        ' Las acciones de referencia abandonan la cinta principal y pasan al
        ' menú de catálogos.
        For index As Integer = 0 To referenceCatalogues.Length - 1
            ' Each button is taken off the main strip before it is added to the drop-down. It
            ' keeps its existing Click handlers and also gains CatalogueAction_Click, so the
            ' drop-down closes after it is used.
            ToolStrip1.Items.Remove(referenceCatalogues(index))
            referenceCatalogues(index).Text = catalogueCaptions(index)
            referenceCatalogues(index).DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            referenceCatalogues(index).TextImageRelation = TextImageRelation.ImageBeforeText
            referenceCatalogues(index).Padding = New Padding(5, 4, 5, 4)
            ' Overflow is disabled, so a moved button can never be sent to an overflow area from
            ' inside the drop-down.
            referenceCatalogues(index).Overflow = ToolStripItemOverflow.Never
            referenceCatalogues(index).Margin = New Padding(0, 2, 0, 2)
            referenceCatalogues(index).TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            catalogueMenu.DropDownItems.Add(referenceCatalogues(index))
            AddHandler referenceCatalogues(index).Click, AddressOf CatalogueAction_Click
        Next

        ' Overrides the short caption the loop gave this button with the longer wording used for
        ' the catalogue management entry.
        ToolStripButtonGestBBDD.Text =
            WorkspaceCaption("Gestionar catálogos y proyectos…", "Manage catalogues and projects…", "Kataloge und Projekte verwalten…")
        ' Adding by text creates a new item. This entry and the one below are wired to their own
        ' handlers and are not given CatalogueAction_Click.
        Dim smallMoleculeMenuItem As ToolStripItem = catalogueMenu.DropDownItems.Add(
            WorkspaceCaption("Moléculas pequeñas y referencias…",
                             "Small molecules and references…",
                             "Kleine Moleküle und Referenzen…"))
        smallMoleculeMenuItem.Name = "SmallMoleculeWorkbench"
        Dim mwosyMenuItem As ToolStripItem = catalogueMenu.DropDownItems.Add(
            WorkspaceCaption("MwOSY · informe por componentes…",
                             "MwOSY · component report…",
                             "MwOSY · Komponentenbericht…"))
        mwosyMenuItem.Name = "MwosyProjectionReport"
        AddHandler mwosyMenuItem.Click, AddressOf ShowMwosyProjection_Click
        AddHandler smallMoleculeMenuItem.Click, AddressOf ShowSmallMoleculesWorkbench_Click
        ' Inserted only after all entries are in place, so the drop-down appears fully populated
        ' at the remembered position.
        ToolStrip1.Items.Insert(Math.Max(0, catalogueInsertIndex), catalogueMenu)
        ' Uses the same language codes as WorkspaceCaption: "2" gives English, "3" gives German,
        ' and any other value gives Spanish.
        If My.Settings.Idioma = "2" Then
            NuevoToolStripButton2.Text = "Import Bruker"
            tsbAñadirPuntos.Text = "Select resonances"
            tsbCalcular.Text = "Attenuation and diffusion"
        ElseIf My.Settings.Idioma = "3" Then
            NuevoToolStripButton2.Text = "Bruker importieren"
            tsbAñadirPuntos.Text = "Resonanzen wählen"
            tsbCalcular.Text = "Abschwächung und Diffusion"
        Else
            NuevoToolStripButton2.Text = "Importar Bruker"
            tsbAñadirPuntos.Text = "Seleccionar resonancias"
            tsbCalcular.Text = "Atenuación y difusión"
        End If

        Me.StatusStrip1.Font = New System.Drawing.Font("Segoe UI", 10.5!)
        Me.StatusStrip1.Padding = New Padding(10, 5, 10, 5)
        ' With automatic sizing off, the combo keeps its set width instead of growing with the
        ' larger font.
        Me.tsCDirectorioProyectos.AutoSize = False
        Me.tsCDirectorioProyectos.Font = New System.Drawing.Font("Segoe UI", 11.5!)
        Me.tsCDirectorioProyectos.ComboBox.Font = Me.tsCDirectorioProyectos.Font
        ' Turning off integral height lets the list open at exactly 300 pixels instead of a whole
        ' multiple of the item height. The drop-down-list style limits the choice to the listed
        ' entries.
        Me.tsCDirectorioProyectos.ComboBox.IntegralHeight = False
        Me.tsCDirectorioProyectos.ComboBox.DropDownHeight = 300
        Me.tsCDirectorioProyectos.ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ConfigureWorkspaceLocationStrip()
        Me.StatusStrip1.SizingGrip = False
        Me.ContenidoToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F1
        ' Only code "1" replaces this menu text. For any other code the item keeps the text it
        ' already had.
        If My.Settings.Idioma = "1" Then
            Me.UpdatePELBETORToolStripMenuItem.Text = "Versión y soporte…"
        End If
        ' El área central muestra la bienvenida mientras no haya espectro cargado.
        If ZedGraphControl1.GraphPane.CurveList.Count = 0 Then
            PictureBox1.Dock = DockStyle.Fill
            PictureBox1.SizeMode = PictureBoxSizeMode.CenterImage
            PictureBox1.Visible = True
            ZedGraphControl1.Visible = False
            ConfigureWorkspaceWelcome()
        End If

        ' Applies the status font and margins to whatever items the status strip holds after the
        ' location strip has been configured.
        For Each workspaceStatusItem As ToolStripItem In StatusStrip1.Items
            workspaceStatusItem.Font = StatusStrip1.Font
            workspaceStatusItem.Margin = New Padding(4, 1, 4, 1)
        Next
        tsslNotificacion.DisplayStyle = ToolStripItemDisplayStyle.Text
        tsslNotificacion.Visible = True
        tsslNotificacion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        ' The window title is fixed and does not follow the language setting.
        Me.Text = "PelbeTor Legacy · Espectros y difusión"
        StudioIcons.Apply(Me)
        ' Copied after the icons are applied, so the drop-down shows whatever image the management
        ' button holds at this point.
        catalogueMenu.Image = ToolStripButtonGestBBDD.Image
    End Sub

    ''' <summary>
    ''' Muestra el texto en el idioma fijado para la interfaz de trabajo.
    ''' </summary>
    Private Function WorkspaceCaption(spanish As String, english As String, german As String) As String
        ' Any code other than "2" or "3", including "1", an empty value or Nothing, falls through
        ' to Spanish. VB string equality treats Nothing as an empty string, so a missing setting
        ' does not throw.
        If My.Settings.Idioma = "2" Then Return english
        If My.Settings.Idioma = "3" Then Return german
        Return spanish
    End Function

    ''' <summary>
    ''' The catalogue buttons keep their own Click handlers; this one only closes the drop-down
    ''' they now sit in, so it never hides the window just opened.
    ''' </summary>
    Private Sub CatalogueAction_Click(sender As Object, e As EventArgs)
        ' A moved button's owner is the drop-down. If the item sat on an ordinary strip, TryCast
        ' yields Nothing and nothing is closed.
        Dim dropDown = TryCast(DirectCast(sender, ToolStripItem).Owner, ToolStripDropDown)
        If dropDown IsNot Nothing Then dropDown.Close()
    End Sub

    Private Sub ShowSmallMoleculesWorkbench_Click(sender As Object, e As EventArgs)
        ' WorkspaceCaption returns "es" only for the Spanish fallback, so the workbench receives
        ' True for Spanish and False for English or German. It opens modeless, owned by this form.
        Dim workbench As New SmallMoleculeWorkbench(WorkspaceCaption("es", "en", "de") = "es")
        workbench.Show(Me)
    End Sub

    ''' <summary>
    ''' This edition has no local projection viewer and provides no saved projection, so the
    ''' command opens the guide's page that says so.
    ''' </summary>
    Private Sub ShowMwosyProjection_Click(sender As Object, e As EventArgs)
        LegacyHelp.ShowTopic(Me, "export")
    End Sub

    Private Sub WorkspaceWelcomeState_Changed(sender As Object, e As EventArgs)
        ' The search covers every nested level, because the button sits inside several panels. If
        ' no welcome panel exists, nothing is found and nothing changes.
        For Each importButton As Control In Controls.Find("WorkspaceWelcomeImport", True)
            importButton.Enabled = NuevoToolStripButton2.Enabled
        Next
    End Sub

    ''' <summary>
    ''' Dibuja la portada del área central cuando aún no hay trabajo activo. No sustituye
    ''' el espectro, sino que orienta sobre los tres pasos y la primera acción útil.
    ''' </summary>
    Private Sub ConfigureWorkspaceWelcome()
        ' Only direct children of the picture box are checked. A second call therefore returns
        ' early and does not build the panel twice or attach a second EnabledChanged handler.
        If PictureBox1.Controls.Find("WorkspaceWelcome", False).Length > 0 Then Return

        ' Rows from top to bottom hold the logo (76 px), title (44), description (50), step cards
        ' (228), buttons (52) and F1 hint (30). The last row takes the remaining height, so the
        ' fixed rows need 480 pixels plus 24 of vertical padding.
        Dim welcomePanel As New TableLayoutPanel() With {
            .Name = "WorkspaceWelcome",
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 7,
            .BackColor = StudioTheme.Background,
            .Padding = New Padding(22, 12, 22, 12),
            .Margin = New Padding(0)}
        welcomePanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        welcomePanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 76))
        welcomePanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 44))
        welcomePanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 50))
        welcomePanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 228))
        welcomePanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 52))
        welcomePanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30))
        welcomePanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        ' El logotipo se libera cuando se destruye su propio PictureBox.
        Dim branding As Bitmap = LegacyBranding.CreateWordmark(440, 100)
        Dim brandPicture As New PictureBox() With {
            .Name = "WorkspaceWelcomeBrand",
            .Dock = DockStyle.Fill,
            .Image = branding,
            .SizeMode = PictureBoxSizeMode.Zoom,
            .Margin = New Padding(0, 0, 0, 6),
            .BackColor = StudioTheme.Background}
        welcomePanel.Controls.Add(brandPicture, 0, 0)
        ' The bitmap is tied to the picture box's lifetime, so it is released together with the
        ' welcome panel that owns the box.
        AddHandler brandPicture.Disposed, Sub() branding.Dispose()

        Dim welcomeTitle As Label = WelcomeLabel(
            "WorkspaceWelcomeTitle",
            WorkspaceCaption("Del espectro al modelo molecular",
                             "From spectrum to molecular model",
                             "Vom Spektrum zum Molekülmodell"),
            20.0!, True, StudioTheme.Ink)
        welcomePanel.Controls.Add(welcomeTitle, 0, 1)
        welcomePanel.Controls.Add(WelcomeLabel(
            "WorkspaceWelcomeDescription",
            WorkspaceCaption("Prepara la carpeta de trabajo y sigue los tres pasos del análisis.",
                             "Choose your working folder and follow the three analysis steps.",
                             "Wähle den Arbeitsordner und folge den drei Analyseschritten."),
            11.0!, False, StudioTheme.Muted), 0, 2)

        Dim stepBoard As New TableLayoutPanel() With {
            .Name = "WorkspaceWelcomeSteps",
            .Dock = DockStyle.Fill,
            .ColumnCount = 3,
            .RowCount = 1,
            .BackColor = StudioTheme.Background,
            .Margin = New Padding(0, 0, 0, 8)}
        stepBoard.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        Dim stepTitles As String() = {
            WorkspaceCaption("Importa la rampa", "Import the ramp", "Messreihe importieren"),
            WorkspaceCaption("Revisa las señales", "Review the signals", "Signale prüfen"),
            WorkspaceCaption("Analiza los resultados", "Analyse the results", "Ergebnisse auswerten")}
        Dim stepNotes As String() = {
            WorkspaceCaption("Abre el experimento Bruker y comprueba sus adquisiciones.",
                             "Open the Bruker experiment and check its acquisitions.",
                             "Öffne das Bruker-Experiment und prüfe die Aufnahmen."),
            WorkspaceCaption("Selecciona las resonancias y revisa los puntos del ajuste.",
                             "Select resonances and review the fitted points.",
                             "Wähle Resonanzen und prüfe die Anpassungspunkte."),
            WorkspaceCaption("Continúa a difusión, forma y tamaño y Wirtz y Chen.",
                             "Continue to diffusion, shape, size and Wirtz and Chen.",
                             "Weiter zu Diffusion, Form, Größe sowie Wirtz und Chen.")}
        Dim stepDestinations As String() = {
            WorkspaceCaption("Adquisiciones Bruker", "Bruker acquisitions", "Bruker-Daten"),
            WorkspaceCaption("Resonancias y puntos", "Resonances and points", "Signale und Punkte"),
            WorkspaceCaption("Difusión, forma y tamaño", "Diffusion, shape and size", "Diffusion und Form")}
        Dim destinationLabels As New List(Of Label)
        For index As Integer = 0 To 2
            ' Three equal percentage columns, one per step card, that add up to roughly 100
            ' percent.
            stepBoard.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.333332!))
            Dim stepCard As New TableLayoutPanel() With {
                .Name = "WorkspaceWelcomeStep" & index.ToString(),
                .Dock = DockStyle.Fill,
                .ColumnCount = 1,
                .RowCount = 3,
                .Padding = New Padding(12, 10, 12, 10),
                .Margin = New Padding(4),
                .BackColor = Color.White}
            stepCard.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            stepCard.RowStyles.Add(New RowStyle(SizeType.Absolute, 40))
            stepCard.RowStyles.Add(New RowStyle(SizeType.Absolute, 48))
            stepCard.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
            ' The "00" format turns indexes 0, 1 and 2 into the step numbers 01, 02 and 03.
            stepCard.Controls.Add(WelcomeLabel(
                "WorkspaceWelcomeStepNumber" & index.ToString(),
                (index + 1).ToString("00"), 19.0!, True, StudioTheme.Accent), 0, 0)
            stepCard.Controls.Add(WelcomeLabel(
                "WorkspaceWelcomeStepTitle" & index.ToString(),
                stepTitles(index), 11.5!, True, StudioTheme.Ink), 0, 1)
            ' The note is top-aligned with a small top gap, so longer wrapped text starts just
            ' below the title in the card's stretching row.
            Dim stepNote As Label = WelcomeLabel(
                "WorkspaceWelcomeStepNote" & index.ToString(),
                stepNotes(index), 10.5!, False, StudioTheme.Muted)
            stepNote.TextAlign = ContentAlignment.TopLeft
            stepNote.Padding = New Padding(0, 8, 0, 0)
            destinationLabels.Add(stepNote)
            stepCard.Controls.Add(stepNote, 0, 2)
            stepBoard.Controls.Add(stepCard, index, 0)
        Next
        welcomePanel.Controls.Add(stepBoard, 0, 3)

        Dim actionsPanel As New FlowLayoutPanel() With {
            .Name = "WorkspaceWelcomeActions",
            .Dock = DockStyle.Fill,
            .FlowDirection = FlowDirection.LeftToRight,
            .WrapContents = False,
            .Margin = New Padding(4, 4, 0, 0)}
        Dim importButton As New Button() With {
            .Name = "WorkspaceWelcomeImport",
            .Text = WorkspaceCaption("Importar Bruker…", "Import Bruker…", "Bruker importieren…"),
            .AutoSize = True,
            .Margin = New Padding(0, 2, 10, 2)}
        StudioTheme.StyleButton(importButton, True)
        importButton.Enabled = NuevoToolStripButton2.Enabled
        ' Clicking the welcome button performs the toolbar import button's click, so both run the
        ' same import handlers. The next line keeps the two enabled states matched from then on.
        AddHandler importButton.Click, Sub() NuevoToolStripButton2.PerformClick()
        AddHandler NuevoToolStripButton2.EnabledChanged, AddressOf WorkspaceWelcomeState_Changed

        Dim helpButton As New Button() With {
            .Name = "WorkspaceWelcomeHelp",
            .Text = WorkspaceCaption("Ver la guía", "Open the guide", "Anleitung öffnen"),
            .AutoSize = True,
            .Margin = New Padding(0, 2, 10, 2)}
        StudioTheme.StyleButton(helpButton, False)
        AddHandler helpButton.Click, Sub() LegacyHelp.ShowContents(Me)
        actionsPanel.Controls.Add(importButton)
        actionsPanel.Controls.Add(helpButton)
        welcomePanel.Controls.Add(actionsPanel, 0, 4)

        welcomePanel.Controls.Add(WelcomeLabel(
            "WorkspaceWelcomeHint",
            WorkspaceCaption("F1 · Ayuda para cada pantalla",
                             "F1 · Help for each screen",
                             "F1 · Hilfe zum aktuellen Fenster"),
            10.5!, False, StudioTheme.Muted), 0, 5)
        PictureBox1.Controls.Add(welcomePanel)
        welcomePanel.BringToFront()

        ' Keeps the 20-point font that WelcomeLabel created for the title. The refit below
        ' replaces the title's font, and this reference lets both fonts be disposed together with
        ' the panel.
        Dim welcomeLabelFont As Font = welcomeTitle.Font
        Dim welcomeTitleFont As Font = New Font("Segoe UI", 17.0!, FontStyle.Bold)
        AddHandler welcomePanel.Disposed,
            Sub()
                welcomeLabelFont.Dispose()
                welcomeTitleFont.Dispose()
            End Sub

        ' Recomputes the title font from the 17-point bold base for the width available inside the
        ' panel's padding. It runs on every size change and once immediately.
        Dim refitWelcomeTypography As Action =
            Sub()
                ' Skipped once the panel is disposed or while it is narrower than 360 pixels, so
                ' the title keeps its last fitted font on very narrow layouts.
                If welcomePanel.IsDisposed OrElse welcomePanel.ClientSize.Width < 360 Then Return

                ' Width minus the 44 pixels of horizontal padding, with 220 as the floor. For
                ' example, an 800-pixel panel yields 756.
                Dim innerWidth As Integer =
                    Math.Max(220, welcomePanel.ClientSize.Width -
                                  welcomePanel.Padding.Horizontal)
                welcomeTitle.Font = StudioTheme.FitFont(
                    welcomeTitle.Text, welcomeTitleFont, innerWidth, 12.0!)
            End Sub
        AddHandler welcomePanel.SizeChanged,
            Sub() refitWelcomeTypography()
        ' The first call fits the title to the size the panel has right after being added, before
        ' any resize event arrives.
        refitWelcomeTypography()
    End Sub

    Private Function WelcomeLabel(name As String, text As String,
                                  size As Single, bold As Boolean,
                                  color As System.Drawing.Color) As Label
        ' Each label gets its own new font object. With automatic sizing off and docking set to
        ' fill, the table cell decides the label's size, and text longer than the cell is cut off
        ' with an ellipsis.
        Return New Label() With {
            .Name = name,
            .Text = text,
            .Dock = DockStyle.Fill,
            .AutoSize = False,
            .AutoEllipsis = True,
            .Font = New Font("Segoe UI", size, If(bold, FontStyle.Bold, FontStyle.Regular)),
            .ForeColor = color,
            .BackColor = System.Drawing.Color.Transparent,
            .TextAlign = ContentAlignment.MiddleLeft,
            .Margin = New Padding(0, 0, 0, 2)}
    End Function

End Class
