' Restyles an existing window in place by reading its controls out of its fields through
' reflection. It hides the old navigation bar and adds a sidebar whose three buttons switch
' between the window's own three tree views. It also puts a welcome panel of catalogue cards
' behind any child forms hosted in the right-hand pane. Apply is the entry point: it uses Member
' to fetch controls by name, StyleTree to owner-draw each tree, and CreateWelcome to build the
' cards. Those cards call back into the sidebar's page switcher and into the window's own
' node-click handler. The shared Flags value lets both reflection lookups reach non-public
' instance members.
Imports System.Reflection

Friend Module ManagerPresentation
    ''' <summary>
    ''' NonPublic is needed so that Friend or Private designer fields and event handlers on the
    ''' window resolve; static members are not searched.
    ''' </summary>
    Private ReadOnly Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Friend Sub Apply(ByVal window As Form)
        ' The recursive search for the sidebar's name means a second Apply on the same window
        ' returns before anything is moved, restyled or subscribed again.
        If window Is Nothing OrElse window.IsDisposed OrElse window.Controls.Find("ManagerSidebar", True).Length > 0 Then Return

        ' These lookups run before layout is suspended. A missing member throws
        ' MissingMemberException, and a member of another type fails the DirectCast, so the window
        ' is left untouched in either case.
        Dim splitter = DirectCast(Member(window, "SplitContainer1"), SplitContainer)
        Dim navi = DirectCast(Member(window, "NaviBar1"), Control)
        Dim dataTree = DirectCast(Member(window, "tvDatosSistema"), TreeView)
        Dim projectTree = DirectCast(Member(window, "tvProyectos"), TreeView)
        Dim operationTree = DirectCast(Member(window, "tvOperaciones"), TreeView)

        ' Layout stays suspended for the whole rebuild, and Finally resumes it even if a step
        ' throws.
        window.SuspendLayout()
        Try
            window.AutoScroll = False
            window.AutoScrollMinSize = Size.Empty
            window.AutoScaleMode = AutoScaleMode.None
            window.BackColor = StudioTheme.Background
            window.WindowState = FormWindowState.Normal
            window.Text = "PelbeTor · Catálogos y proyectos"

            Dim work = Screen.FromControl(window).WorkingArea
            ' Both sizes are clamped to the screen's working area. For example, a 1366x728 work
            ' area gives a minimum of 1120x728 and a client size of Min(1280, 1318) x Min(820,
            ' 656), which is 1280x656.
            window.MinimumSize = New Size(Math.Min(1120, work.Width), Math.Min(740, work.Height))
            window.ClientSize = New Size(Math.Min(1280, work.Width - 48), Math.Min(820, work.Height - 72))

            splitter.BackColor = StudioTheme.BorderColor
            splitter.Panel1.BackColor = Color.White
            splitter.Panel2.BackColor = StudioTheme.Background
            ' Fixing Panel1 keeps the sidebar width constant on resize, so extra width goes to
            ' Panel2; the 1-pixel splitter painted in the border colour reads as a divider line.
            splitter.FixedPanel = FixedPanel.Panel1
            splitter.SplitterWidth = 1
            splitter.Panel1MinSize = 248
            splitter.Panel2MinSize = 620
            splitter.SplitterDistance = 272
            ' The old navigation control is only hidden, so it stays in Panel1 underneath the
            ' sidebar.
            navi.Visible = False

            Dim sidebar As New TableLayoutPanel() With {
                .Name = "ManagerSidebar",
                .Dock = DockStyle.Fill,
                .ColumnCount = 1,
                .RowCount = 4,
                .Padding = New Padding(14, 16, 14, 14),
                .Margin = New Padding(0),
                .BackColor = Color.White
            }
            sidebar.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100!))
            ' Row heights are 80 for the wordmark, 148 for the three buttons, the remainder for
            ' the tree pages, and 42 for the session line.
            sidebar.RowStyles.Add(New RowStyle(SizeType.Absolute, 80!))
            sidebar.RowStyles.Add(New RowStyle(SizeType.Absolute, 148!))
            sidebar.RowStyles.Add(New RowStyle(SizeType.Percent, 100!))
            sidebar.RowStyles.Add(New RowStyle(SizeType.Absolute, 42!))

            Dim wordmark = LegacyBranding.CreateWordmark(240, 64)
            Dim brand As New PictureBox() With {
                .Name = "ManagerBrand",
                .Dock = DockStyle.Fill,
                .Image = wordmark,
                .SizeMode = PictureBoxSizeMode.Zoom,
                .Margin = New Padding(4, 0, 4, 12),
                .BackColor = Color.White
            }
            sidebar.Controls.Add(brand, 0, 0)
            ' The wordmark bitmap is created here, so its release is tied to the window's
            ' disposal.
            AddHandler window.Disposed, Sub() wordmark.Dispose()

            Dim buttons As New TableLayoutPanel() With {
                .Name = "ManagerNavigationButtons",
                .Dock = DockStyle.Fill,
                .ColumnCount = 1,
                .RowCount = 3,
                .Margin = New Padding(0, 2, 0, 7)
            }
            buttons.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100!))
            For index = 0 To 2
                buttons.RowStyles.Add(New RowStyle(SizeType.Percent, 100! / 3.0))
            Next
            sidebar.Controls.Add(buttons, 0, 1)

            Dim host As New Panel() With {
                .Name = "ManagerTreeHost",
                .Dock = DockStyle.Fill,
                .Margin = New Padding(0, 8, 0, 0),
                .BackColor = Color.White
            }
            sidebar.Controls.Add(host, 0, 2)

            ' Labels, source trees, pages and buttons are matched by index, so position 1 is
            ' always the project tree.
            Dim labels = {"Datos", "Proyectos", "Funciones"}
            Dim sourceTrees = {dataTree, projectTree, operationTree}
            Dim pages As New List(Of Panel)()
            Dim pageButtons As New List(Of Button)()

            For index = 0 To 2
                Dim tree = sourceTrees(index)
                Dim page As New Panel() With {
                    .Name = "ManagerNavigationPage" & index.ToString(),
                    .Dock = DockStyle.Fill,
                    .BackColor = Color.White,
                    .Visible = index = 0
                }

                ' Only the project tree gets taller rows and wrapped text. Setting Parent moves
                ' each tree out of its original container and into its page.
                StyleTree(tree, index = 1)
                tree.Parent = page
                tree.Dock = DockStyle.Fill

                host.Controls.Add(page)
                pages.Add(page)

                Dim button As New Button() With {
                    .Name = "ManagerNavButton" & index.ToString(),
                    .Text = labels(index),
                    .Dock = DockStyle.Fill,
                    .FlatStyle = FlatStyle.Flat,
                    .Margin = New Padding(0, 3, 0, 3),
                    .Padding = New Padding(14, 0, 0, 0),
                    .TextAlign = ContentAlignment.MiddleLeft,
                    .Font = New Font("Segoe UI Semibold", 11.0!),
                    .Cursor = Cursors.Hand,
                    .UseVisualStyleBackColor = False
                }
                button.FlatAppearance.BorderSize = 0
                buttons.Controls.Add(button, 0, index)
                pageButtons.Add(button)
            Next

            ' The project count is the number of top-level nodes at the time Apply runs; the label
            ' is not refreshed afterwards.
            Dim session As New Label() With {
                .Name = "ManagerSession",
                .Text = If(LegacyCloud.IsAuthenticated, LegacyCloud.CurrentUserName, "Sesión local") & " · " & projectTree.Nodes.Count.ToString() & " proyectos",
                .Dock = DockStyle.Fill,
                .Font = New Font("Segoe UI", 10.5!),
                .ForeColor = StudioTheme.Muted,
                .TextAlign = ContentAlignment.BottomLeft,
                .AutoEllipsis = True,
                .Margin = New Padding(4, 7, 4, 0)
            }
            sidebar.Controls.Add(session, 0, 3)
            splitter.Panel1.Controls.Add(sidebar)
            ' Panel1 still holds the hidden navigation control, so the sidebar is raised to be the
            ' docked control on top.
            sidebar.BringToFront()

            ' selectPage shows one page, highlights its button and resizes the sidebar, with the
            ' project page getting a wider sidebar.
            Dim selectPage As Action(Of Integer) =
                Sub(selected)
                    For index = 0 To pages.Count - 1
                        pages(index).Visible = index = selected
                        pageButtons(index).BackColor = If(index = selected, StudioTheme.SoftAccent, Color.White)
                        pageButtons(index).ForeColor = If(index = selected, StudioTheme.Accent, StudioTheme.Muted)
                    Next
                    pages(selected).BringToFront()

                    Dim target = If(selected = 1, 350, 272)
                    ' The target width is capped so that Panel2 keeps its minimum width, and it
                    ' never falls below Panel1's minimum. For example, a 1000-pixel splitter gives
                    ' a cap of 1000-620-1 = 379, so projects get 350. At 900 the cap is 279, so
                    ' projects get 279. At 800 the cap is 179, which is lifted to 248, so every
                    ' page gets 248.
                    splitter.SplitterDistance = Math.Min(target, Math.Max(splitter.Panel1MinSize, splitter.Width - splitter.Panel2MinSize - splitter.SplitterWidth))
                    sourceTrees(selected).Invalidate()
                End Sub

            For index = 0 To pageButtons.Count - 1
                ' A For variable is one for the whole loop; each button keeps its own copy.
                Dim pageIndex = index
                AddHandler pageButtons(index).Click, Sub() selectPage(pageIndex)
            Next
            ' The initial call applies the selected colours, which the button constructors did not
            ' set.
            selectPage(0)

            ' The welcome panel receives selectPage so that its Open buttons can switch the
            ' sidebar to the Datos page first.
            Dim welcome As Control = CreateWelcome(window, dataTree, selectPage)
            splitter.Panel2.Controls.Add(welcome)
            ' Sent to the back so that child forms docked in Panel2 cover it.
            welcome.SendToBack()

            ' The welcome panel is hidden while any visible, undisposed Form is hosted in Panel2
            ' and shown otherwise.
            Dim showWelcome As Action =
                Sub()
                    If welcome.IsDisposed Then Return
                    Dim hasForm = False
                    For Each control As Control In splitter.Panel2.Controls
                        Dim form = TryCast(control, Form)
                        If form IsNot Nothing AndAlso Not form.IsDisposed AndAlso form.Visible Then
                            hasForm = True
                            Exit For
                        End If
                    Next
                    welcome.Visible = Not hasForm
                    If welcome.Visible Then welcome.BringToFront()
                End Sub

            ' Every Form added to Panel2 re-evaluates the welcome panel when it is shown, hidden
            ' or disposed; removal is handled by ControlRemoved below.
            AddHandler splitter.Panel2.ControlAdded,
                Sub(sender, e)
                    Dim form = TryCast(e.Control, Form)
                    If form IsNot Nothing Then
                        AddHandler form.VisibleChanged, Sub() showWelcome()
                        AddHandler form.Disposed, Sub() showWelcome()
                    End If
                End Sub
            AddHandler splitter.Panel2.ControlRemoved, Sub() showWelcome()
            showWelcome()

            ' If the window hosts an MdiClient, it is recoloured and pushed behind so that it does
            ' not cover the splitter.
            For Each control As Control In window.Controls
                Dim client = TryCast(control, MdiClient)
                If client IsNot Nothing Then
                    client.BackColor = StudioTheme.Background
                    client.SendToBack()
                End If
            Next

            splitter.BringToFront()
        Finally
            window.ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a header row, a two-column by three-row grid of six cards, and a footer hint. Each
    ''' card's Open button selects the matching top-level node of the data tree, by position, and
    ''' forwards a synthetic click to the window.
    ''' </summary>
    Private Function CreateWelcome(ByVal window As Form, ByVal tree As TreeView, ByVal activate As Action(Of Integer)) As Control
        Dim panel As New TableLayoutPanel() With {
            .Name = "ManagerWelcomePanel",
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 3,
            .Padding = New Padding(28, 24, 28, 24),
            .BackColor = StudioTheme.Background,
            .Margin = New Padding(0)
        }
        panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100!))
        panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 114!))
        panel.RowStyles.Add(New RowStyle(SizeType.Percent, 100!))
        panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 48!))
        panel.Controls.Add(StudioTheme.Header("DATOS Y REFERENCIAS", "Catálogos y proyectos", "Consulta tus registros y prepara las condiciones del análisis."), 0, 0)

        Dim cards As New TableLayoutPanel() With {
            .Name = "ManagerCatalogueCards",
            .Dock = DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 3,
            .Margin = New Padding(0)
        }
        cards.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50!))
        cards.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50!))
        For index = 0 To 2
            cards.RowStyles.Add(New RowStyle(SizeType.Percent, 100! / 3.0))
        Next

        Dim titles = {"Experimentos", "Patrones", "Viscosidades", "Núcleos", "Mis secuencias", "Mis carpetas"}
        Dim descriptions = {
            "Proyectos y ubicaciones guardadas.",
            "Referencias para el cálculo de difusión.",
            "Fluidos y relaciones de viscosidad.",
            "Constantes de los núcleos disponibles.",
            "Tus parámetros de secuencia.",
            "Carpetas de trabajo de tu sesión."
        }

        For index = 0 To titles.Length - 1
            Dim content As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 2, .Margin = New Padding(0)}
            content.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100!))
            content.RowStyles.Add(New RowStyle(SizeType.Percent, 100!))
            content.RowStyles.Add(New RowStyle(SizeType.Absolute, 36!))
            content.Controls.Add(New Label() With {
                .Text = descriptions(index),
                .Dock = DockStyle.Fill,
                .Font = New Font("Segoe UI", 10.5!),
                .ForeColor = StudioTheme.Muted,
                .TextAlign = ContentAlignment.TopLeft,
                .Margin = New Padding(0)
            }, 0, 0)

            Dim open As New Button() With {.Name = "ManagerOpenCatalogue" & index.ToString(), .Text = "Abrir", .Dock = DockStyle.Fill, .Margin = New Padding(0), .Cursor = Cursors.Hand}
            StudioTheme.StyleButton(open, False)
            ' A per-iteration copy, so each button's handler keeps its own node position.
            Dim itemIndex = index
            AddHandler open.Click,
                Sub()
                    ' If the tree has fewer top-level nodes than this card's position, the button
                    ' does nothing.
                    If tree.Nodes.Count <= itemIndex Then Return
                    activate(0)
                    tree.SelectedNode = tree.Nodes(itemIndex)
                    tree.Nodes(itemIndex).EnsureVisible()
                    ' The window's own non-public node-click handler is invoked with a synthetic
                    ' single left click on the node, so the window reacts as if the user had
                    ' clicked it.
                    window.GetType().GetMethod("tvDatosSistema_NodeMouseClick", Flags).Invoke(window, New Object() {tree, New TreeNodeMouseClickEventArgs(tree.Nodes(itemIndex), MouseButtons.Left, 1, 0, 0)})
                End Sub
            content.Controls.Add(open, 0, 1)

            Dim card = StudioTheme.Card(titles(index), "", content)
            card.Name = "ManagerCatalogueCard" & index.ToString()
            card.Margin = New Padding(5)
            ' Cards fill row by row, two per row: index 3 goes to column 1, row 1, and index 4 to
            ' column 0, row 2.
            cards.Controls.Add(card, index Mod 2, index \ 2)
        Next
        panel.Controls.Add(cards, 0, 1)

        panel.Controls.Add(New Label() With {
            .Text = "Selecciona una categoría en Datos o explora tus proyectos en la barra lateral.",
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 10.5!),
            .ForeColor = StudioTheme.Muted,
            .TextAlign = ContentAlignment.BottomLeft,
            .Margin = New Padding(5, 6, 5, 0)
        }, 0, 2)

        Return panel
    End Function

    ''' <summary>
    ''' Makes the tree owner-drawn with full-row highlight rectangles. The project tree uses
    ''' 64-pixel rows with word wrapping; the others use 46-pixel single-line rows.
    ''' </summary>
    Private Sub StyleTree(ByVal tree As TreeView, ByVal projectTree As Boolean)
        tree.BackColor = Color.White
        tree.ForeColor = StudioTheme.Ink
        tree.BorderStyle = BorderStyle.None
        tree.Font = New Font("Segoe UI", 11.0!)
        tree.ItemHeight = If(projectTree, 64, 46)
        tree.HideSelection = False
        tree.FullRowSelect = True
        tree.ShowLines = False
        tree.ShowRootLines = False
        tree.Indent = 12
        tree.ShowNodeToolTips = True
        tree.DrawMode = TreeViewDrawMode.OwnerDrawAll
        ' Tooltips copy the text of the top-level nodes only as it stands at styling time; child
        ' nodes and later nodes get none.
        For Each treeNode As TreeNode In tree.Nodes
            treeNode.ToolTipText = treeNode.Text
        Next

        AddHandler tree.DrawNode,
            Sub(sender, e)
                Dim selected = e.Node Is tree.SelectedNode
                ' The row is inset 2 pixels at each side and 3 pixels top and bottom. Math.Max
                ' keeps the width and height at least 1 when the tree is very narrow.
                Dim row As New Rectangle(2, e.Bounds.Y + 3, Math.Max(1, tree.ClientSize.Width - 4), Math.Max(1, tree.ItemHeight - 6))
                Using background As New SolidBrush(If(selected, StudioTheme.SoftAccent, Color.White))
                Using foreground As New SolidBrush(If(selected, StudioTheme.Accent, StudioTheme.Ink))
                    e.Graphics.FillRectangle(background, row)
                    Dim label = e.Node.Text
                    ' These three node texts are shown as "Mis carpetas"; the node's own Text is
                    ' left unchanged.
                    If label = "Mis paths" OrElse label = "Own paths" OrElse label = "Meine paths" Then label = "Mis carpetas"
                    ' Every child level uses the same 22-pixel indent; only top-level nodes use
                    ' 12.
                    Dim indent = If(e.Node.Level > 0, 22, 12)
                    Dim textRow As New Rectangle(row.X + indent, row.Y + 3, Math.Max(1, row.Width - indent - 8), Math.Max(1, row.Height - 6))
                    Dim format = TextFormatFlags.EndEllipsis Or TextFormatFlags.HidePrefix Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPadding
                    format = format Or If(projectTree, TextFormatFlags.WordBreak, TextFormatFlags.SingleLine)
                    Using font As New Font("Segoe UI", 11.0!, If(selected, FontStyle.Bold, FontStyle.Regular))
                        TextRenderer.DrawText(e.Graphics, label, font, textRow, If(selected, StudioTheme.Accent, StudioTheme.Ink), format)
                    End Using
                End Using
                End Using
            End Sub

        ' The highlight depends on SelectedNode, so the whole tree is repainted after each
        ' selection to clear the old row's colours.
        AddHandler tree.AfterSelect, Sub() tree.Invalidate()
    End Sub

    ''' <summary>
    ''' Looks up a field first and then a property, so a field wins if both exist with that name. It
    ''' throws MissingMemberException, naming the type, when neither is found.
    ''' </summary>
    Private Function Member(ByVal instance As Object, ByVal name As String) As Object
        Dim field = instance.GetType().GetField(name, Flags)
        If field IsNot Nothing Then Return field.GetValue(instance)
        Dim property_ = instance.GetType().GetProperty(name, Flags)
        If property_ IsNot Nothing Then Return property_.GetValue(instance, Nothing)
        Throw New MissingMemberException(instance.GetType().Name, name)
    End Function
End Module
