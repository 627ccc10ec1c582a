' Shows a help-center form: a sidebar lists help topics, and the selected topic appears as
' formatted text with up to three buttons for related topics. The search box and the two sidebar
' combos all feed FilterTopics, which rebuilds the topic list and picks a selection. The list's
' selection event then goes through SelectTopic to DisplayTopic, which records history and writes
' the article. Three flags shape this flow: changing stops handlers from re-running during
' code-driven edits, selectionFromFilter keeps list rebuilds out of history, and movingHistory
' keeps back/forward steps from rewriting it. UpdateHelpLayout re-fits the sidebar width and the
' related-topics row whenever the window or that row resizes.
Imports System.Globalization

Public Class LegacyHelpWindow
    Inherits StudioForm

    ''' <summary>
    ''' Built once per window; every filter pass selects from this array, and the result counter
    ''' compares against its length.
    ''' </summary>
    Private ReadOnly topics As LegacyHelpTopic() = LegacyHelpContent.BuildTopics()
    Private ReadOnly topicList As New ListBox() With {.Name = "HelpTopics"}
    Private ReadOnly query As New TextBox() With {.Name = "HelpSearch"}
    Private ReadOnly reader As New RichTextBox() With {.Name = "HelpArticle"}
    Private ReadOnly results As New Label() With {.Name = "HelpResultCount"}
    Private ReadOnly category As New ComboBox() With {.Name = "HelpCategoryCombo"}
    Private ReadOnly order As New ComboBox() With {.Name = "HelpModeCombo"}
    Private ReadOnly textSize As New ComboBox() With {.Name = "HelpTextSize"}
    Private ReadOnly backButton As New Button() With {.Name = "HelpBack", .Text = "← Atrás"}
    Private ReadOnly forwardButton As New Button() With {.Name = "HelpForward", .Text = "Adelante →"}
    Private ReadOnly related As New FlowLayoutPanel() With {.Name = "HelpRelatedTopics"}
    ''' <summary>
    ''' Topic keys in visiting order; historyIndex points at the entry currently shown and stays -1
    ''' until the first remembered topic.
    ''' </summary>
    Private ReadOnly history As New List(Of String)()
    ''' <summary>
    ''' Font cache shared by the article text, the owner-drawn list and the related buttons, keyed
    ''' by size and weight; the cached fonts are disposed when the form is disposed, so callers must
    ''' not dispose what GetFont returns.
    ''' </summary>
    Private ReadOnly fonts As New Dictionary(Of String, Font)()
    Private historyIndex As Integer = -1
    ''' <summary>
    ''' True while code itself changes the search text, category or text-size combo, so their
    ''' handlers skip refiltering and font changes.
    ''' </summary>
    Private changing As Boolean
    ''' <summary>
    ''' True while FilterTopics repopulates the list, so selections it causes are shown without
    ''' being added to history.
    ''' </summary>
    Private selectionFromFilter As Boolean
    ''' <summary>
    ''' True during back/forward moves, so DisplayTopic neither truncates nor appends history while
    ''' the index is being walked.
    ''' </summary>
    Private movingHistory As Boolean
    ''' <summary>
    ''' Base point size of body text; headings are derived from it (title +8, section heading +1).
    ''' </summary>
    Private articleSize As Single = 12.0F
    ''' <summary>
    ''' Key of the topic on screen; set to Nothing when a filter leaves no results.
    ''' </summary>
    Private activeKey As String
    Private initialSearchFocus As Boolean
    Private helpBody As TableLayoutPanel
    Private articleCard As TableLayoutPanel
    ''' <summary>
    ''' Re-entrancy guard: changing the row heights resizes the related panel, whose SizeChanged
    ''' handler calls UpdateHelpLayout again.
    ''' </summary>
    Private adjustingHelpLayout As Boolean

    ''' <summary>
    ''' initialMode 1 starts in alphabetical order and 2 focuses the search box once shown; an empty
    ''' initialTopic opens "start", and an unknown key throws from SelectTopicByKey.
    ''' </summary>
    Public Sub New(Optional ByVal initialMode As Integer = 0, Optional ByVal initialTopic As String = Nothing)
        Name = "LegacyHelpWindow"
        Tag = "studio:self-layout"
        Text = "PelbeTor · Centro de ayuda"
        ' With automatic scaling off, the fixed pixel widths and heights below are used exactly as
        ' written.
        AutoScaleMode = AutoScaleMode.None
        Font = New Font("Segoe UI", 11.0F)
        BackColor = StudioTheme.Background
        Icon = LegacyBranding.AppIcon()
        ClientSize = New Size(1120, 780)
        MinimumSize = SizeFromClientSize(New Size(900, 640))
        StartPosition = FormStartPosition.CenterParent

        ' Five rows: header, navigation bar, search row, the stretching body, and the footer.
        Dim frame As TableLayoutPanel = Table("HelpFrame", 1, 5)
        frame.Padding = New Padding(18, 12, 18, 12)
        frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 90.0F))
        frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 46.0F))
        frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 48.0F))
        frame.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 44.0F))
        frame.Controls.Add(StudioTheme.Header("Guía de PelbeTor",
                                              "Ayuda para cada paso",
                                              "Encuentra procedimientos, parámetros y soluciones sin salir de la aplicación."), 0, 0)

        ' Back, forward and home sit in fixed columns; column 3 is an empty stretching spacer that
        ' pushes the text-size label, combo and export button to the right.
        Dim navigation As TableLayoutPanel = Table("HelpNavigation", 7, 1)
        ' Table pre-fills equal percent columns, which are cleared so the explicit widths below
        ' take their place.
        navigation.ColumnStyles.Clear()
        For Each width As Integer In {100, 134, 86}
            navigation.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, width))
        Next
        navigation.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        navigation.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 66.0F))
        navigation.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 172.0F))
        navigation.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 176.0F))
        navigation.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        PlaceButton(navigation, backButton, 0, 0)
        PlaceButton(navigation, forwardButton, 1, 0)
        Dim home As New Button() With {.Name = "HelpHome", .Text = "Inicio"}
        PlaceButton(navigation, home, 2, 0)
        navigation.Controls.Add(Label("Texto", ContentAlignment.MiddleRight), 4, 0)
        ConfigureCombo(textSize)
        ' Item index i stands for 12 + 2·i points; the handler below and SetReaderFontSize both
        ' rely on this mapping.
        textSize.Items.AddRange(New Object() {"Normal · 12 pt", "Grande · 14 pt", "Muy grande · 16 pt"})
        textSize.SelectedIndex = 0
        navigation.Controls.Add(textSize, 5, 0)
        Dim export As New Button() With {.Name = "HelpExport", .Text = "Guardar guía…"}
        PlaceButton(navigation, export, 6, 0)
        frame.Controls.Add(navigation, 0, 1)

        Dim search As TableLayoutPanel = Table("HelpSearchRow", 4, 1)
        search.ColumnStyles.Clear()
        search.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 72.0F))
        search.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        search.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 92.0F))
        search.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 128.0F))
        search.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        search.Controls.Add(Label("Buscar", ContentAlignment.MiddleLeft), 0, 0)
        query.AccessibleName = "Buscar palabras en toda la ayuda"
        query.Font = New Font("Segoe UI", 12.0F)
        query.Dock = DockStyle.Fill
        query.Margin = New Padding(0, 5, 8, 5)
        search.Controls.Add(query, 1, 0)
        Dim clear As New Button() With {.Name = "HelpClearSearch", .Text = "Limpiar"}
        PlaceButton(search, clear, 2, 0)
        results.Dock = DockStyle.Fill
        results.TextAlign = ContentAlignment.MiddleRight
        results.ForeColor = StudioTheme.Muted
        results.Font = New Font("Segoe UI", 10.5F)
        search.Controls.Add(results, 3, 0)
        frame.Controls.Add(search, 0, 2)

        ' Kept in fields so UpdateHelpLayout can change the sidebar column and related-row sizes
        ' later; that method does nothing until both are set.
        Dim body As TableLayoutPanel = Table("HelpBody", 2, 1)
        helpBody = body
        body.ColumnStyles.Clear()
        body.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 280.0F))
        body.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        body.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))

        Dim sidebar As TableLayoutPanel = Table("HelpSidebar", 1, 3)
        sidebar.Padding = New Padding(12, 8, 12, 8)
        sidebar.BackColor = Color.White
        sidebar.Margin = New Padding(0, 0, 12, 0)
        sidebar.RowStyles.Add(New RowStyle(SizeType.Absolute, 38.0F))
        sidebar.RowStyles.Add(New RowStyle(SizeType.Absolute, 38.0F))
        sidebar.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ConfigureCombo(category)
        category.Items.Add("Todos los temas")
        ' Sections appear in the order they first occur in the topics; index 0 means no filter,
        ' and FilterTopics treats any index ≤ 0 that way.
        For Each caption As String In topics.Select(Function(topic) topic.Category).Distinct()
            category.Items.Add(caption)
        Next
        category.SelectedIndex = 0
        category.AccessibleName = "Filtrar ayuda por sección"
        ConfigureCombo(order)
        order.Items.AddRange(New Object() {"Orden del recorrido", "Índice alfabético"})
        order.SelectedIndex = If(initialMode = 1, 1, 0)
        order.AccessibleName = "Orden de los temas"
        sidebar.Controls.Add(category, 0, 0)
        sidebar.Controls.Add(order, 0, 1)
        topicList.Dock = DockStyle.Fill
        topicList.BorderStyle = BorderStyle.None
        topicList.Font = New Font("Segoe UI", 11.0F)
        topicList.IntegralHeight = False
        topicList.HorizontalScrollbar = False
        ' Fixed owner drawing at 70 px per item leaves room for DrawTopic's 42 px title and 18 px
        ' category line, which start 4 px down.
        topicList.DrawMode = DrawMode.OwnerDrawFixed
        topicList.ItemHeight = 70
        topicList.AccessibleName = "Temas de ayuda"
        sidebar.Controls.Add(topicList, 0, 2)
        body.Controls.Add(sidebar, 0, 0)

        Dim card As TableLayoutPanel = Table("HelpArticleCard", 1, 2)
        articleCard = card
        card.Padding = New Padding(16, 12, 16, 8)
        card.BackColor = Color.White
        card.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ' Starting height only; UpdateHelpLayout sets this row to 0 when there are no related
        ' buttons and to 44–112 otherwise.
        card.RowStyles.Add(New RowStyle(SizeType.Absolute, 92.0F))
        reader.Dock = DockStyle.Fill
        reader.ReadOnly = True
        reader.BorderStyle = BorderStyle.None
        reader.BackColor = Color.White
        reader.ForeColor = StudioTheme.Ink
        reader.DetectUrls = False
        reader.WordWrap = True
        reader.ScrollBars = RichTextBoxScrollBars.Vertical
        reader.Font = GetFont(articleSize, False)
        reader.AccessibleName = "Procedimiento y explicación del tema seleccionado"
        reader.Margin = New Padding(0)
        card.Controls.Add(reader, 0, 0)
        related.Dock = DockStyle.Fill
        related.WrapContents = True
        related.AutoScroll = True
        related.Padding = New Padding(0, 4, 0, 0)
        related.Margin = New Padding(0)
        card.Controls.Add(related, 0, 1)
        body.Controls.Add(card, 1, 0)
        frame.Controls.Add(body, 0, 3)

        Dim footer As TableLayoutPanel = Table("HelpFooter", 2, 1)
        footer.ColumnStyles.Clear()
        footer.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        footer.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 120.0F))
        footer.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        footer.Padding = New Padding(0, 6, 0, 0)
        footer.Controls.Add(Label("Sin conexión · Ctrl+F: buscar · Alt+← / →: historial", ContentAlignment.MiddleLeft), 0, 0)
        ' Because this is the CancelButton, Escape closes the form unless ProcessCmdKey uses the
        ' key first to clear a non-empty search.
        Dim closeButton As New Button() With {.Name = "CloseHelp", .Text = "Cerrar", .DialogResult = DialogResult.Cancel}
        PlaceButton(footer, closeButton, 1, 0)
        AddHandler closeButton.Click, Sub(sender, e) Close()
        CancelButton = closeButton
        frame.Controls.Add(footer, 0, 4)
        Controls.Add(frame)

        ' Handlers are attached only after the combos received their starting indexes, so those
        ' assignments did not trigger filtering on a half-built form.
        AddHandler query.TextChanged, AddressOf FilterTopics
        AddHandler category.SelectedIndexChanged, AddressOf FilterTopics
        AddHandler order.SelectedIndexChanged, AddressOf FilterTopics
        AddHandler topicList.SelectedIndexChanged, AddressOf SelectTopic
        AddHandler topicList.DrawItem, AddressOf DrawTopic
        AddHandler ClientSizeChanged, Sub(sender, e) UpdateHelpLayout()
        ' A wider or narrower related panel can change how the buttons wrap, so the row height is
        ' recalculated.
        AddHandler related.SizeChanged, Sub(sender, e) UpdateHelpLayout()
        AddHandler backButton.Click, Sub(sender, e) GoBack()
        AddHandler forwardButton.Click, Sub(sender, e) GoForward()
        AddHandler home.Click, Sub(sender, e) GoHome()
        AddHandler clear.Click, Sub(sender, e) SetSearchText("")
        AddHandler export.Click, AddressOf ExportGuide
        ' Maps combo index 0/1/2 to 12/14/16 pt; skipped while SetReaderFontSize itself sets the
        ' index.
        AddHandler textSize.SelectedIndexChanged, Sub(sender, e)
                                                        If changing OrElse textSize.SelectedIndex < 0 Then
                                                            Return
                                                        End If
                                                        SetReaderFontSize(12.0F + 2.0F * textSize.SelectedIndex)
                                                    End Sub
        AddHandler Disposed, Sub(sender, e)
                                 For Each item As Font In fonts.Values
                                     item.Dispose()
                                 Next
                             End Sub

        ' Focusing is deferred to Shown, since a control on a form that is not yet visible cannot
        ' take focus.
        initialSearchFocus = initialMode = 2
        AddHandler Shown, Sub(sender, e)
                              If initialSearchFocus Then
                                  FocusSearch()
                              End If
                          End Sub
        ' The first pass fills the list and shows its first item without recording history;
        ' SelectTopicByKey then selects the starting topic and records it as the first history
        ' entry.
        FilterTopics(Nothing, EventArgs.Empty)
        SelectTopicByKey(If(String.IsNullOrEmpty(initialTopic), "start", initialTopic))
        UpdateHelpLayout()
    End Sub

    Public ReadOnly Property TopicCount As Integer
        Get
            Return topics.Length
        End Get
    End Property

    Public ReadOnly Property SelectedTopicKey As String
        Get
            Return If(activeKey, "")
        End Get
    End Property

    Public ReadOnly Property VisibleTopicKeys As String()
        Get
            ' Keys come back in current list order, after filtering and sorting.
            Return topicList.Items.Cast(Of LegacyHelpTopic)().Select(Function(topic) topic.Key).ToArray()
        End Get
    End Property

    ''' <summary>
    ''' Null counts as empty; assigning Text raises TextChanged, which refilters.
    ''' </summary>
    Public Sub SetSearchText(ByVal value As String)
        query.Text = If(value, "")
    End Sub

    ''' <summary>
    ''' Null, empty or the "all topics" caption reset the filter; any other value must match a
    ''' section caption exactly, although FindStringExact ignores case, and unknown captions throw.
    ''' A new index raises SelectedIndexChanged, which refilters.
    ''' </summary>
    Public Sub SetCategory(ByVal value As String)
        If String.IsNullOrEmpty(value) OrElse value = "Todos los temas" Then
            category.SelectedIndex = 0
            Return
        End If

        Dim index As Integer = category.FindStringExact(value)
        If index < 0 Then
            Throw New ArgumentException("Sección de ayuda desconocida.", NameOf(value))
        End If
        category.SelectedIndex = index
    End Sub

    ''' <summary>
    ''' 1 selects alphabetical order and any other value the route order; 2 also moves focus to the
    ''' search box.
    ''' </summary>
    Public Sub SetNavigationMode(ByVal mode As Integer)
        order.SelectedIndex = If(mode = 1, 1, 0)
        If mode = 2 Then
            FocusSearch()
        End If
    End Sub

    Public Sub FocusSearch()
        query.Focus()
        query.SelectAll()
    End Sub

    ''' <summary>
    ''' Clears search and category under the changing flag so the two edits do not each refilter; a
    ''' single FilterTopics pass then rebuilds the full list. If the topic is already selected, no
    ''' selection event would fire, so DisplayTopic is called directly with history recording on.
    ''' </summary>
    Public Sub SelectTopicByKey(ByVal key As String)
        Dim topic As LegacyHelpTopic = topics.FirstOrDefault(Function(item) item.Key = key)
        If topic Is Nothing Then
            Throw New ArgumentException("Tema de ayuda desconocido: " & key)
        End If

        changing = True
        Try
            query.Clear()
            category.SelectedIndex = 0
        Finally
            changing = False
        End Try
        FilterTopics(Nothing, EventArgs.Empty)
        Dim index As Integer = topicList.Items.IndexOf(topic)
        If topicList.SelectedIndex = index Then
            DisplayTopic(topic, True)
        Else
            topicList.SelectedIndex = index
        End If
    End Sub

    ''' <summary>
    ''' Resetting the order to route mode refilters through its handler before the start topic is
    ''' selected.
    ''' </summary>
    Public Sub GoHome()
        order.SelectedIndex = 0
        SelectTopicByKey("start")
    End Sub

    ''' <summary>
    ''' Moves back only when an earlier entry exists; index 0 is the oldest entry.
    ''' </summary>
    Public Sub GoBack()
        If historyIndex > 0 Then
            historyIndex -= 1
            MoveHistory()
        End If
    End Sub

    Public Sub GoForward()
        If historyIndex < history.Count - 1 Then
            historyIndex += 1
            MoveHistory()
        End If
    End Sub

    ''' <summary>
    ''' Callers move historyIndex first. For example, with history [a, b, c] at index 2, going back
    ''' shows b at index 1 and leaves the list intact, so going forward still reaches c.
    ''' </summary>
    Private Sub MoveHistory()
        movingHistory = True
        Try
            SelectTopicByKey(history(historyIndex))
        Finally
            movingHistory = False
        End Try
        UpdateHistoryButtons()
    End Sub

    ''' <summary>
    ''' Only 12, 14 and 16 are accepted because they map onto combo indexes 0–2, e.g. (14 − 12) / 2
    ''' = 1. The active topic is redrawn without touching history; with no active topic, the "no
    ''' results" text keeps its old size.
    ''' </summary>
    Public Sub SetReaderFontSize(ByVal size As Single)
        If size <> 12.0F AndAlso size <> 14.0F AndAlso size <> 16.0F Then
            Throw New ArgumentOutOfRangeException(NameOf(size))
        End If
        articleSize = size
        changing = True
        textSize.SelectedIndex = CInt((size - 12.0F) / 2.0F)
        changing = False
        reader.Font = GetFont(size, False)
        Dim topic As LegacyHelpTopic = topics.FirstOrDefault(Function(item) item.Key = activeKey)
        If topic IsNot Nothing Then
            DisplayTopic(topic, False)
        End If
    End Sub

    ''' <summary>
    ''' Shared handler for search text, category and order changes.
    ''' </summary>
    Private Sub FilterTopics(ByVal sender As Object, ByVal e As EventArgs)
        If changing Then
            Return
        End If

        ' Remembered so the same topic stays selected if it survives the new filter.
        Dim currentKey As String = If(TryCast(topicList.SelectedItem, LegacyHelpTopic)?.Key, "")
        Dim term As String = query.Text.Trim()
        Dim caption As String = If(category.SelectedIndex <= 0, "", CStr(category.SelectedItem))
        Dim visible As IEnumerable(Of LegacyHelpTopic) = topics.Where(Function(topic) (caption.Length = 0 OrElse topic.Category = caption) AndAlso
                                                                      topic.Matches(term))

        ' With a search term, topics sort by Rank descending and ties by title, ignoring case;
        ' otherwise mode 1 sorts by title, and mode 0 keeps the array order.
        If term.Length > 0 Then
            visible = visible.OrderByDescending(Function(topic) topic.Rank(term)).
                ThenBy(Function(topic) topic.Title, StringComparer.CurrentCultureIgnoreCase)
        ElseIf order.SelectedIndex = 1 Then
            visible = visible.OrderBy(Function(topic) topic.Title, StringComparer.CurrentCultureIgnoreCase)
        End If

        ' Set before Items.Clear, so every selection change during the rebuild is treated as
        ' filter-driven and stays out of history.
        selectionFromFilter = True
        topicList.BeginUpdate()
        Try
            topicList.Items.Clear()
            For Each topic As LegacyHelpTopic In visible
                topicList.Items.Add(topic)
            Next
            ' Shows, for example, "3 de 40 temas".
            results.Text = topicList.Items.Count.ToString(CultureInfo.CurrentCulture) & " de " &
                topics.Length.ToString(CultureInfo.CurrentCulture) & " temas"

            If topicList.Items.Count > 0 Then
                Dim selected As LegacyHelpTopic = topicList.Items.Cast(Of LegacyHelpTopic)().
                    FirstOrDefault(Function(topic) topic.Key = currentKey)
                ' Keeps the previous topic when it is still listed, otherwise falls back to the
                ' first item; the resulting selection event redraws the article so highlights
                ' follow the new term.
                topicList.SelectedItem = If(selected, topicList.Items(0))
            Else
                ' With no matches, activeKey is cleared so SetReaderFontSize skips redrawing, and
                ' a short hint replaces the article.
                activeKey = Nothing
                reader.Clear()
                ClearRelated()
                AppendArticle("No hay resultados", 20.0F, True, StudioTheme.Ink)
                AppendArticle("Prueba con menos palabras, cambia la sección o pulsa Limpiar.", articleSize, False, StudioTheme.Ink)
                AppendArticle("Ejemplos: puntos ajuste · patrón difusión · Chen radio · guardar PDF", articleSize, False, StudioTheme.Muted)
                UpdateHelpLayout()
            End If
        Finally
            topicList.EndUpdate()
            selectionFromFilter = False
        End Try
        UpdateHistoryButtons()
    End Sub

    Private Sub SelectTopic(ByVal sender As Object, ByVal e As EventArgs)
        Dim topic As LegacyHelpTopic = TryCast(topicList.SelectedItem, LegacyHelpTopic)
        If topic Is Nothing Then
            Return
        End If
        ' History is recorded only for selections made outside a filter rebuild.
        DisplayTopic(topic, Not selectionFromFilter)
    End Sub

    Private Sub DisplayTopic(ByVal topic As LegacyHelpTopic, ByVal remember As Boolean)
        activeKey = topic.Key
        ' Skips the entry if the key is already current; otherwise drops any forward entries
        ' before appending. Example: history [a, b, c] at index 0, selecting d gives [a, d] at
        ' index 1.
        If remember AndAlso Not movingHistory Then
            If historyIndex < 0 OrElse history(historyIndex) <> topic.Key Then
                If historyIndex < history.Count - 1 Then
                    history.RemoveRange(historyIndex + 1, history.Count - historyIndex - 1)
                End If
                history.Add(topic.Key)
                historyIndex = history.Count - 1
            End If
        End If
        reader.Clear()
        ' The category and title lines use no blank line after them, so they sit directly above
        ' the summary; at 12 pt the title is 20 pt and section headings are 13 pt.
        AppendArticle(topic.Category.ToUpperInvariant(), 10.5F, True, StudioTheme.Accent, False)
        AppendArticle(topic.Title, articleSize + 8.0F, True, StudioTheme.Ink, False)
        AppendArticle(topic.Summary, articleSize, False, StudioTheme.Muted)
        For Each section As HelpSection In topic.Sections
            AppendArticle(section.Heading, articleSize + 1.0F, True, StudioTheme.Ink, False)
            For Each item As String In section.Paragraphs
                AppendArticle(item, articleSize, False, StudioTheme.Ink)
            Next
        Next
        ' Highlighting runs after all text is written; its Select calls move the caret, so the
        ' caret is then reset and scrolled back to the top.
        HighlightSearchTerms()
        reader.SelectionStart = 0
        reader.SelectionLength = 0
        reader.ScrollToCaret()

        ClearRelated()
        ' Up to three related keys are used; keys that match no topic are skipped. targetKey is
        ' copied per iteration so each click handler keeps its own key, and the local name related
        ' hides the field, hence Me.related.
        For Each relatedKey As String In topic.RelatedKeys.Take(3)
            Dim current As String = relatedKey
            Dim related As LegacyHelpTopic = topics.FirstOrDefault(Function(item) item.Key = current)
            If related Is Nothing Then
                Continue For
            End If
            Dim targetKey As String = related.Key
            Dim button As New Button() With {
                .Name = "HelpRelated" & Me.related.Controls.Count.ToString(CultureInfo.InvariantCulture),
                .Tag = targetKey,
                .Text = related.Title,
                .AutoSize = True,
                .AutoSizeMode = AutoSizeMode.GrowAndShrink,
                .MinimumSize = New Size(0, 34),
                .Margin = New Padding(0, 4, 8, 0)}
            StudioTheme.StyleButton(button, False)
            button.Font = GetFont(11.0F, True)
            button.Padding = New Padding(8, 2, 8, 2)
            AddHandler button.Click, Sub(sender, e) SelectTopicByKey(targetKey)
            Me.related.Controls.Add(button)
        Next
        ' The number of buttons changed, so the related row height is recalculated.
        UpdateHelpLayout()

        UpdateHistoryButtons()
    End Sub

    Private Sub UpdateHelpLayout()
        If adjustingHelpLayout OrElse helpBody Is Nothing OrElse articleCard Is Nothing Then
            Return
        End If

        adjustingHelpLayout = True
        Try
            ' Sidebar width is 280 px at a client width of 1100 or more, 270 px from 1000 to 1099,
            ' and 260 px below that.
            Dim sidebarWidth As Single = If(ClientSize.Width >= 1100, 280.0F,
                                            If(ClientSize.Width >= 1000, 270.0F, 260.0F))
            If helpBody.ColumnStyles(0).Width <> sidebarWidth Then
                helpBody.ColumnStyles(0).Width = sidebarWidth
            End If

            ' Repeats the flow panel's wrapping to measure its height: widths plus margins fill a
            ' row until the next button would overflow a non-empty row; each button counts at
            ' least 36 px plus margins. Example: available width 500 and widths 200, 200, 150 give
            ' two rows; at 40 px each, the total is 4 + 40 + 40 = 84.
            Dim availableWidth As Integer = Math.Max(1, related.ClientSize.Width - related.Padding.Horizontal)
            Dim rowWidth As Integer = 0
            Dim rowHeight As Integer = 0
            Dim totalHeight As Integer = related.Padding.Vertical
            For Each control As Control In related.Controls
                Dim controlSize As Size = control.GetPreferredSize(Size.Empty)
                Dim width As Integer = controlSize.Width + control.Margin.Horizontal
                Dim height As Integer = Math.Max(36, controlSize.Height) + control.Margin.Vertical
                If rowWidth > 0 AndAlso rowWidth + width > availableWidth Then
                    totalHeight += rowHeight
                    rowWidth = 0
                    rowHeight = 0
                End If
                rowWidth += width
                rowHeight = Math.Max(rowHeight, height)
            Next
            totalHeight += rowHeight

            ' No buttons collapse the row to 0; otherwise the row is clamped to 44–112 px (84 + 4
            ' = 88 fits), and taller content scrolls inside the panel.
            Dim relatedHeight As Single = If(related.Controls.Count = 0, 0.0F,
                                            Math.Max(44, Math.Min(112, totalHeight + 4)))
            If articleCard.RowStyles(1).Height <> relatedHeight Then
                articleCard.RowStyles(1).Height = relatedHeight
            End If
        Finally
            adjustingHelpLayout = False
        End Try
    End Sub

    ''' <summary>
    ''' Copied to an array first because removing controls changes the collection being enumerated;
    ''' each removed button is disposed as well.
    ''' </summary>
    Private Sub ClearRelated()
        For Each control As Control In related.Controls.Cast(Of Control)().ToArray()
            related.Controls.Remove(control)
            control.Dispose()
        Next
    End Sub

    Private Sub UpdateHistoryButtons()
        ' Back needs an earlier entry; forward needs a later one and no empty history.
        backButton.Enabled = historyIndex > 0
        forwardButton.Enabled = historyIndex >= 0 AndAlso historyIndex < history.Count - 1
    End Sub

    ''' <summary>
    ''' Moves the selection to the end so the appended text takes this font and color; the
    ''' background is reset to white so new runs start unhighlighted, and blankLine adds an empty
    ''' line after the text.
    ''' </summary>
    Private Sub AppendArticle(ByVal value As String, ByVal size As Single, ByVal bold As Boolean,
                              ByVal color As Color, Optional ByVal blankLine As Boolean = True)
        reader.SelectionStart = reader.TextLength
        reader.SelectionFont = GetFont(size, bold)
        reader.SelectionColor = color
        reader.SelectionBackColor = Color.White
        reader.AppendText(value & Environment.NewLine & If(blankLine, Environment.NewLine, ""))
    End Sub

    ''' <summary>
    ''' Marks each search token wherever it appears, ignoring case and diacritics (so "difusion"
    ''' also finds "difusión"), with at most 100 matches per token.
    ''' </summary>
    Private Sub HighlightSearchTerms()
        Dim compare As CompareInfo = CultureInfo.CurrentCulture.CompareInfo
        For Each term As String In HelpSearchText.Tokens(query.Text)
            Dim position As Integer = 0
            For count As Integer = 0 To 99
                If position >= reader.TextLength Then
                    Exit For
                End If
                position = compare.IndexOf(reader.Text, term, position, CompareOptions.IgnoreCase Or CompareOptions.IgnoreNonSpace)
                If position < 0 Then
                    Exit For
                End If
                reader.Select(position, Math.Min(term.Length, reader.TextLength - position))
                reader.SelectionBackColor = Color.FromArgb(255, 244, 199)
                ' Advances by at least one character so an empty token cannot match the same
                ' position forever.
                position += Math.Max(1, term.Length)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Keys look like "10.5b" or "12r"; invariant formatting keeps the decimal point stable across
    ''' cultures, and repeated calls return the same Font instance.
    ''' </summary>
    Private Function GetFont(ByVal size As Single, ByVal bold As Boolean) As Font
        Dim key As String = size.ToString(CultureInfo.InvariantCulture) & If(bold, "b", "r")
        If Not fonts.ContainsKey(key) Then
            fonts.Add(key, New Font("Segoe UI", size, If(bold, FontStyle.Bold, FontStyle.Regular)))
        End If
        Return fonts(key)
    End Function

    Private Sub DrawTopic(ByVal sender As Object, ByVal e As DrawItemEventArgs)
        ' An empty list can still raise a draw event, with index -1.
        If e.Index < 0 Then
            Return
        End If
        Dim topic As LegacyHelpTopic = DirectCast(topicList.Items(e.Index), LegacyHelpTopic)
        Dim selected As Boolean = (e.State And DrawItemState.Selected) <> 0
        Using back As New SolidBrush(If(selected, StudioTheme.SoftAccent, Color.White))
            e.Graphics.FillRectangle(back, e.Bounds)
        End Using
        ' The title gets 8 px side insets and 42 px of height, wrapping with an ellipsis when it
        ' is too long; the width is kept at least 1 px for very narrow lists.
        Dim titleBounds As New Rectangle(e.Bounds.X + 8, e.Bounds.Y + 4, Math.Max(1, e.Bounds.Width - 16), 42)
        TextRenderer.DrawText(e.Graphics, topic.Title, GetFont(11.0F, selected), titleBounds,
                              If(selected, StudioTheme.Accent, StudioTheme.Ink),
                              TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix Or TextFormatFlags.WordBreak)
        titleBounds.Y += 42
        titleBounds.Height = 18
        TextRenderer.DrawText(e.Graphics, topic.Category, GetFont(9.5F, False), titleBounds, StudioTheme.Muted,
                              TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine)
        e.DrawFocusRectangle()
    End Sub

    ''' <summary>
    ''' The saved guide comes from HelpDocument and does not depend on the current filter; a
    ''' cancelled dialog returns quietly, and any save exception shows a generic error.
    ''' </summary>
    Private Sub ExportGuide(ByVal sender As Object, ByVal e As EventArgs)
        Using dialog As New SaveFileDialog()
            dialog.Filter = "Guía HTML sin conexión|*.html"
            dialog.FileName = "Guia-PelbeTor.html"
            dialog.Title = "Guardar una copia de toda la ayuda"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If
            Try
                HelpDocument.SaveHtml(dialog.FileName)
                MessageBox.Show(Me, "La guía completa se ha guardado. Puedes abrirla sin conexión desde tu navegador.",
                                "Ayuda de PelbeTor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(Me, "No se ha podido guardar la guía. Comprueba la carpeta de destino.",
                                "Ayuda de PelbeTor", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Handles Ctrl+F, Alt+Left/Right and F1 ahead of the focused control. Escape is claimed only
    ''' while the search box has text; otherwise it falls through to the CancelButton and closes the
    ''' form.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If keyData = (Keys.Control Or Keys.F) Then
            FocusSearch()
            Return True
        ElseIf keyData = (Keys.Alt Or Keys.Left) Then
            GoBack()
            Return True
        ElseIf keyData = (Keys.Alt Or Keys.Right) Then
            GoForward()
            Return True
        ElseIf keyData = Keys.F1 Then
            GoHome()
            Return True
        ElseIf keyData = Keys.Escape AndAlso query.TextLength > 0 Then
            SetSearchText("")
            FocusSearch()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Columns get equal percent widths; row styles are left for each caller to add.
    ''' </summary>
    Private Shared Function Table(ByVal name As String, ByVal columns As Integer, ByVal rows As Integer) As TableLayoutPanel
        Dim created As New TableLayoutPanel() With {
            .Name = name,
            .Dock = DockStyle.Fill,
            .ColumnCount = columns,
            .RowCount = rows,
            .Margin = New Padding(0),
            .Padding = New Padding(0),
            .BackColor = Color.Transparent}
        For index As Integer = 0 To columns - 1
            created.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F / columns))
        Next
        Return created
    End Function

    Private Shared Function Label(ByVal text As String,
                                  Optional ByVal alignment As ContentAlignment = ContentAlignment.MiddleLeft) As Label
        Return New Label() With {
            .Text = text,
            .Dock = DockStyle.Fill,
            .TextAlign = alignment,
            .ForeColor = StudioTheme.Muted,
            .Font = New Font("Segoe UI", 10.5F),
            .Margin = New Padding(0, 0, 6, 0)}
    End Function

    ''' <summary>
    ''' Styles the button and fills the given cell, with a 6 px gap on its right.
    ''' </summary>
    Private Shared Sub PlaceButton(ByVal parent As TableLayoutPanel, ByVal button As Button,
                                   ByVal column As Integer, ByVal row As Integer)
        StudioTheme.StyleButton(button, False)
        button.Dock = DockStyle.Fill
        button.Margin = New Padding(0, 3, 6, 3)
        button.Padding = New Padding(4, 2, 4, 2)
        parent.Controls.Add(button, column, row)
    End Sub

    ''' <summary>
    ''' A drop-down list allows no typed text, so SelectedIndex always refers to a listed item;
    ''' IntegralHeight is off so the 260 px drop-down height applies.
    ''' </summary>
    Private Shared Sub ConfigureCombo(ByVal combo As ComboBox)
        combo.Font = New Font("Segoe UI", 11.0F)
        combo.DropDownStyle = ComboBoxStyle.DropDownList
        combo.Dock = DockStyle.Fill
        combo.Margin = New Padding(0, 4, 0, 4)
        combo.IntegralHeight = False
        combo.DropDownHeight = 260
    End Sub
End Class
