' Runs a scripted audit of the in-app help system against an isolated profile, and writes a
' progress log, screenshots, an exported HTML manual and a JSON result into the output folder. Run
' drives every stage in order: it checks the topic model, opens a real help window, and exercises
' rendering, search, category filters, history, related buttons, text sizes, shortcuts, viewports,
' context routes and HTML export. Every assertion goes through Check, which increments a shared
' counter and collects failure messages. Pump must follow each state change so that layout and
' queued messages settle before control state is read. The database hash is taken before the
' stages and compared after them, and Run throws after saving the JSON whenever any check failed.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

Public Module HelpChecks
    ''' <summary>
    ''' Binding flags for the reflective lookups on ScreenAuditChecks, so that static and non-public
    ''' helpers are found as well as public ones.
    ''' </summary>
    Private ReadOnly Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' Returns the anonymous result object when every check passed. Otherwise it throws after the
    ''' JSON file has been written, so a failing run still leaves its full report on disk.
    ''' </summary>
    Public Function Run(outputDirectory As String) As Object
        outputDirectory = Path.GetFullPath(outputDirectory)
        Directory.CreateDirectory(outputDirectory)
        Progress(outputDirectory, "Inicio de la auditoría de ayuda")

        ' The data directory must lie under the parent of the output folder. For an output folder
        ' of C:\qa\run1\help, dataFolder is C:\qa\run1\, so C:\qa\run1\data passes and a real user
        ' profile throws. The appended separator keeps C:\qa\run10 from matching C:\qa\run1.
        Dim dataFolder = Path.GetDirectoryName(outputDirectory).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        If Not Path.GetFullPath(LegacyEnvironment.DataDirectory).StartsWith(dataFolder, StringComparison.OrdinalIgnoreCase) Then Throw New InvalidOperationException("Help checks require an isolated QA profile.")
        Progress(outputDirectory, "Antes de calcular la huella de la base de datos")
        ' The hash is taken before the help window exists, so the comparison at the end covers
        ' every stage, including export and context-form construction.
        Dim databaseHash = FileHash(LegacyEnvironment.DatabasePath)
        Progress(outputDirectory, "Huella inicial de la base de datos calculada")
        Dim count = 0
        Dim failures As New List(Of String)()
        Dim warnings As New List(Of String)()
        Dim screenshots As New List(Of Object)()
        Dim searches As New List(Of Object)()
        Dim topicsRecord As New List(Of Object)()
        Dim contexts As New List(Of Object)()

        Progress(outputDirectory, "Antes de construir el contenido")
        Dim topics = LegacyHelpContent.BuildTopics()
        Progress(outputDirectory, "Contenido construido: " & topics.Length.ToString(CultureInfo.InvariantCulture) & " temas")
        ' The dictionary uses ordinal keys and keeps the first topic for a repeated key. Later
        ' stages look topics up here rather than searching the array.
        Dim topicsByKey As New Dictionary(Of String, LegacyHelpTopic)(StringComparer.Ordinal)
        Dim window As LegacyHelpWindow = Nothing
        ' Updated at the start of each phase. The catch block prefixes its failure with it, so one
        ' exception identifies the phase that stopped the remaining stages.
        Dim stage = "content model"

        Try
            Progress(outputDirectory, "Etapa: modelo del contenido")
            Check(topics IsNot Nothing AndAlso topics.Length >= 24, "The expanded local manual contains at least 24 topics", failures, count)
            For Each topic In topics
                ' The uniqueness test runs before the Add below, so every repeat of a key fails
                ' once while the first definition stays in the dictionary.
                Check(Not String.IsNullOrWhiteSpace(topic.Key) AndAlso Not topicsByKey.ContainsKey(topic.Key), "Topic keys are nonempty and unique: " & topic.Key, failures, count)
                If Not topicsByKey.ContainsKey(topic.Key) Then topicsByKey.Add(topic.Key, topic)
                Check(Not String.IsNullOrWhiteSpace(topic.Title) AndAlso Not String.IsNullOrWhiteSpace(topic.Category) AndAlso Not String.IsNullOrWhiteSpace(topic.Summary), topic.Key & ": title, category and summary are present", failures, count)
                Check(topic.Sections IsNot Nothing AndAlso topic.Sections.Length >= 2, topic.Key & ": the article has structured sections", failures, count)
                If topic.Sections IsNot Nothing Then
                    For Each section In topic.Sections
                        Check(Not String.IsNullOrWhiteSpace(section.Heading) AndAlso section.Paragraphs IsNot Nothing AndAlso section.Paragraphs.Length > 0, topic.Key & ": section heading and paragraphs are present", failures, count)
                        If section.Paragraphs IsNot Nothing Then
                            For Each paragraph In section.Paragraphs
                                Check(Not String.IsNullOrWhiteSpace(paragraph), topic.Key & ": article paragraph is nonempty", failures, count)
                            Next paragraph
                        End If
                    Next section
                End If
            Next topic
            ' These keys must exist whatever else the content adds, because other code and the
            ' context routes navigate to them by name.
            For Each requiredKey In {"start", "workspace", "bruker", "select", "fit", "diffusion", "shape", "correction", "formula", "catalog", "export", "troubleshoot"}
                Check(topicsByKey.ContainsKey(requiredKey), "The established help route remains available: " & requiredKey, failures, count)
            Next requiredKey
            For Each topic In topics
                ' A missing RelatedKeys array is treated as a zero-length array, so topics without
                ' links pass both checks below.
                Dim related = If(topic.RelatedKeys, New String(-1) {})
                Check(related.Distinct(StringComparer.Ordinal).Count() = related.Length, topic.Key & ": related links are not duplicated", failures, count)
                For Each relatedKey In related
                    ' A link fails if it points back to its own topic or names a key that is not
                    ' in the model.
                    Check(relatedKey <> topic.Key AndAlso topicsByKey.ContainsKey(relatedKey), topic.Key & ": related topic resolves to another real article: " & relatedKey, failures, count)
                Next relatedKey
            Next topic

            stage = "opening and article rendering"
            Progress(outputDirectory, "Etapa: apertura y representación de artículos")
            Progress(outputDirectory, "Antes del constructor LegacyHelpWindow")
            window = New LegacyHelpWindow(0, Nothing) With {.ShowInTaskbar = False}
            Progress(outputDirectory, "Después del constructor LegacyHelpWindow")
            Progress(outputDirectory, "Antes de Show")
            window.Show()
            Progress(outputDirectory, "Después de Show; antes del primer Pump")
            Pump(window)
            Progress(outputDirectory, "Después del primer Pump")
            Check(window.TopicCount = topics.Length, "The actual help window exposes the complete content model", failures, count)
            ' GetValueOrDefault turns an unrecorded nullable flag into False, so a window that
            ' never recorded its first show counts as a failure.
            Check(window.PresentationPrepared AndAlso window.FirstVisibleWasPrepared.GetValueOrDefault() AndAlso window.FirstShowWindowWasPrepared.GetValueOrDefault(), "Help presentation is ready before the first visible and native show", failures, count)
            Check(window.UnpreparedVisiblePaints = 0, "No visible help paint occurred before presentation was ready", failures, count)
            ' Find throws unless exactly one control carries the name. Such an exception lands in
            ' the catch block and skips every later stage.
            Dim article = CType(Find(window, "HelpArticle"), RichTextBox)
            Dim searchBox = CType(Find(window, "HelpSearch"), TextBox)
            Dim topicList = CType(Find(window, "HelpTopics"), ListBox)
            Check(article.ReadOnly, "The rendered manual is read-only", failures, count)

            For Each topic In topics
                Progress(outputDirectory, "Artículo " & topic.Key & ": antes de seleccionar")
                window.SelectTopicByKey(topic.Key)
                Progress(outputDirectory, "Artículo " & topic.Key & ": seleccionado; antes de Pump")
                Pump(window)
                Progress(outputDirectory, "Artículo " & topic.Key & ": después de Pump")
                Check(window.SelectedTopicKey = topic.Key, "The selected article key is retained: " & topic.Key, failures, count)
                ' String.Contains is ordinal and case-sensitive here, so the article must
                ' reproduce titles, summaries, headings and paragraphs exactly.
                Check(article.Text.Contains(topic.Title) AndAlso article.Text.Contains(topic.Summary), topic.Key & ": title and summary render in the actual article", failures, count)
                For Each section In topic.Sections
                    Check(article.Text.Contains(section.Heading), topic.Key & ": section heading renders: " & section.Heading, failures, count)
                    For Each paragraph In section.Paragraphs
                        Check(article.Text.Contains(paragraph), topic.Key & ": complete paragraph is available in the scrollable article", failures, count)
                    Next paragraph
                Next section
                ' Records the rendered text length of each article for the JSON report.
                topicsRecord.Add(New With {.key = topic.Key, .title = topic.Title, .category = topic.Category, .characters = article.TextLength})
                Progress(outputDirectory, "Artículo " & topic.Key & ": comprobaciones completas")
            Next topic

            stage = "search and category filtering"
            Progress(outputDirectory, "Etapa: búsqueda y filtros por sección")
            ' The category filter is cleared first so that the search results are not narrowed by
            ' a filter left over from an earlier step.
            window.SetCategory("")
            window.SetSearchText("difusion")
            Pump(window)
            Dim diffusionKeys = VisibleKeys(window)
            ' The search must narrow the list without emptying it: at least one hit, and fewer
            ' hits than there are topics.
            Check(diffusionKeys.Length > 0 AndAlso diffusionKeys.Length < topics.Length, "Unaccented diffusion search filters the real topic list", failures, count)
            window.SetSearchText("difusión")
            Pump(window)
            ' SameKeys ignores order, so the two searches only need to return the same set of
            ' topic keys.
            Check(SameKeys(diffusionKeys, VisibleKeys(window)), "Accented and unaccented searches return the same topic identities", failures, count)
            Capture(window, outputDirectory, "help-search-diffusion.png", "Accent-insensitive search", screenshots, failures, count)
            window.SetSearchText("radio disolvente")
            Pump(window)
            Dim solventKeys = VisibleKeys(window)
            Check(solventKeys.Length > 0, "A two-word solvent-radius query finds relevant articles", failures, count)
            ' Each hit is checked against the model, not the window. The accent-stripped,
            ' lower-cased corpus must contain both words as substrings. A visible key that is
            ' missing from topicsByKey raises KeyNotFoundException and ends the stages through the
            ' catch block.
            For Each searchKey In solventKeys
                Dim searchCorpus = Normalize(Corpus(topicsByKey(searchKey)))
                Check(searchCorpus.Contains("radio") AndAlso searchCorpus.Contains("disolvente"), "Every two-word search result contains both terms: " & searchKey, failures, count)
            Next searchKey
            window.SetSearchText("disolvente radio")
            Pump(window)
            Check(SameKeys(solventKeys, VisibleKeys(window)), "Reversing the words preserves the AND-search result identities", failures, count)
            window.SetSearchText("  RADIO   DISOLVENTE  ")
            Pump(window)
            Check(SameKeys(solventKeys, VisibleKeys(window)), "Case and repeated whitespace do not change multiword search results", failures, count)
            searches.Add(New With {.query = "radio disolvente / disolvente radio", .keys = solventKeys})
            window.SetSearchText("zzzz_sin_resultados_qa")
            Pump(window)
            ' An unmatched query must empty the list and also show the no-results text, matched
            ' case-insensitively, in the article.
            Check(VisibleKeys(window).Length = 0 AndAlso article.Text.IndexOf("No hay resultados", StringComparison.OrdinalIgnoreCase) >= 0, "An unmatched query shows an explicit empty-result article", failures, count)
            Capture(window, outputDirectory, "help-search-empty.png", "Empty search state", screenshots, failures, count)
            ' The button is clicked rather than calling a method, so the check also covers its
            ' Click wiring.
            CType(Find(window, "HelpClearSearch"), Button).PerformClick()
            Pump(window)
            Check(searchBox.Text.Length = 0 AndAlso VisibleKeys(window).Length = topics.Length, "The clear-search command restores the complete topic list", failures, count)

            ' For each distinct category, the visible keys must equal exactly the keys of the
            ' topics that carry that category, with no extras and none missing.
            For Each category In topics.Select(Function(topic) topic.Category).Distinct(StringComparer.Ordinal)
                Progress(outputDirectory, "Filtro de sección: " & category)
                window.SetCategory(category)
                Pump(window)
                Check(SameKeys(topics.Where(Function(topic) topic.Category = category).Select(Function(topic) topic.Key).ToArray(), VisibleKeys(window)), "The category filter shows exactly its own articles: " & category, failures, count)
            Next category
            ' Both filters are reset so that the history and home checks start from the full list.
            window.SetCategory("")
            window.SetSearchText("")

            stage = "history, home, related topics and text sizes"
            Progress(outputDirectory, "Etapa: historial, inicio, relacionados y tamaño del texto")
            ' Three selections with no Pump between them build the history start, fit, correction.
            ' Back should then land on fit, and Forward on correction.
            window.SelectTopicByKey("start")
            window.SelectTopicByKey("fit")
            window.SelectTopicByKey("correction")
            window.GoBack()
            Pump(window)
            Check(window.SelectedTopicKey = "fit", "Back returns to the previous article", failures, count)
            window.GoForward()
            Pump(window)
            Check(window.SelectedTopicKey = "correction", "Forward restores the next article", failures, count)
            window.GoHome()
            Pump(window)
            Check(window.SelectedTopicKey = "start" AndAlso searchBox.Text.Length = 0 AndAlso VisibleKeys(window).Length = topics.Length, "Home returns to the guide start and clears filters", failures, count)

            ' Takes the first visible button whose name starts with HelpRelated and whose Tag is a
            ' string. The Tag is read as the target topic key.
            Dim relatedButton = Descendants(window).OfType(Of Button)().FirstOrDefault(Function(button) button.Visible AndAlso button.Name.StartsWith("HelpRelated", StringComparison.Ordinal) AndAlso TypeOf button.Tag Is String)
            Check(relatedButton IsNot Nothing, "The first guide article exposes a related-topic button", failures, count)
            If relatedButton IsNot Nothing Then
                Dim relatedKey = CStr(relatedButton.Tag)
                relatedButton.PerformClick()
                Pump(window)
                Check(topicsByKey.ContainsKey(relatedKey) AndAlso window.SelectedTopicKey = relatedKey, "A related-topic button navigates to its real article", failures, count)
            End If

            ' The start article is reselected because the related-button click above moved away
            ' from it.
            window.SelectTopicByKey("start")
            For Each size In {12.0!, 14.0!, 16.0!}
                Progress(outputDirectory, "Tamaño del texto: " & size.ToString(CultureInfo.InvariantCulture) & " pt")
                window.SetReaderFontSize(size)
                Pump(window)
                ' Finds the first paragraph of the first section of start, selects one character
                ' of it, and reads SelectionFont to get the size actually applied to body text. A
                ' 14 pt request that reports 13.95 pt passes the 0.1 pt tolerance.
                Dim bodyStart = article.Text.IndexOf(topics.First(Function(topic) topic.Key = "start").Sections(0).Paragraphs(0), StringComparison.Ordinal)
                Check(bodyStart >= 0, "The first article body remains available at " & size.ToString(CultureInfo.InvariantCulture) & " pt", failures, count)
                If bodyStart >= 0 Then
                    article.Select(bodyStart, 1)
                    Dim bodyFont = article.SelectionFont
                    Check(bodyFont IsNot Nothing AndAlso Math.Abs(bodyFont.SizeInPoints - size) < 0.1!, "The actual article body uses the requested text size: " & size.ToString(CultureInfo.InvariantCulture), failures, count)
                End If
                Check(window.SelectedTopicKey = "start", "Text-size changes retain the selected article", failures, count)
            Next size
            ' Restores the 12 pt size so that later captures and layout checks use the base size.
            window.SetReaderFontSize(12.0!)

            window.SetSearchText("difusion")
            Pump(window)
            ' InvokeKey goes through ProcessCmdKey, so this tests the form's own key handling
            ' rather than a control's, and it relies on the handled flag the form returns.
            Check(InvokeKey(window, Keys.Escape), "Escape is handled while search text is present", failures, count)
            Pump(window)
            Check(searchBox.Text.Length = 0 AndAlso window.Visible, "Escape clears an active search without closing the guide", failures, count)
            Check(InvokeKey(window, Keys.Control Or Keys.F), "Ctrl+F is handled by the help window", failures, count)
            Pump(window)
            Check(searchBox.Focused, "Ctrl+F moves focus into the actual search field", failures, count)

            stage = "responsive viewports"
            Progress(outputDirectory, "Etapa: tamaños de ventana")
            window.GoHome()
            ' Two client sizes are tried in turn. Each must be honoured exactly, show no outer
            ' scrollbars, and keep controls and topic rows readable.
            For Each viewport In {New Size(1024, 720), New Size(900, 640)}
                Progress(outputDirectory, "Antes de preparar ventana " & viewport.ToString())
                window.ClientSize = viewport
                Pump(window)
                Progress(outputDirectory, "Ventana preparada: " & viewport.ToString())
                Check(window.ClientSize = viewport, "Help honours the requested client viewport: " & viewport.ToString(), failures, count)
                Check(Not window.AutoScroll AndAlso Not window.VerticalScroll.Visible AndAlso Not window.HorizontalScroll.Visible, "Help has no outer form scrollbars: " & viewport.ToString(), failures, count)
                CheckVisibleControls(window, viewport.ToString(), failures, warnings, count)
                CheckTopicRows(topicList, failures, count)
                Capture(window, outputDirectory, "help-home-" & viewport.Width.ToString() & "x" & viewport.Height.ToString() & ".png", "Guide at " & viewport.ToString(), screenshots, failures, count)
                Progress(outputDirectory, "Captura y comprobaciones de ventana completas: " & viewport.ToString())
            Next viewport

            stage = "context routes and offline export"
            Progress(outputDirectory, "Etapa: rutas contextuales y exportación local")
            Progress(outputDirectory, "Antes de comprobar las rutas contextuales")
            ' Context routes run before export. A missing form type therefore throws here and
            ' skips the HTML checks through the catch block.
            CheckContextRoutes(contexts, failures, count)
            Progress(outputDirectory, "Rutas contextuales comprobadas; antes de exportar HTML")
            Dim localHtml = Path.Combine(outputDirectory, "manual-local.html")
            HelpDocument.SaveHtml(localHtml)
            Progress(outputDirectory, "HTML exportado; antes de comprobar anclas y enlaces")
            Dim html = File.ReadAllText(localHtml, Encoding.UTF8)
            ' A document longer than 5000 characters that contains an html tag is taken as
            ' complete.
            Check(html.Length > 5000 AndAlso html.IndexOf("<html", StringComparison.OrdinalIgnoreCase) >= 0, "The local HTML manual is a complete document", failures, count)
            For Each topic In topics
                ' A title may appear either HTML-encoded or raw, and either form satisfies the
                ' check.
                Check(html.Contains(WebUtility.HtmlEncode(topic.Title)) OrElse html.Contains(topic.Title), "The local manual includes the article: " & topic.Key, failures, count)
            Next topic
            ' Collects the id attribute of every element, whatever its tag, and HTML-decodes it.
            ' For example, <h2 id="topic-fit"> yields topic-fit.
            Dim anchors = Regex.Matches(html, "(?is)<[a-z][^>]*\s+id\s*=\s*[""']([^""']+)[""']").Cast(Of Match)().Select(Function(item) WebUtility.HtmlDecode(item.Groups(1).Value)).ToArray()
            Dim anchorSet As New HashSet(Of String)(anchors, StringComparer.Ordinal)
            ' A duplicate id makes the set smaller than the array, which fails this check.
            Check(anchorSet.Count = anchors.Length, "Las anclas del manual HTML son únicas", failures, count)
            For Each topic In topics
                Check(anchorSet.Contains("topic-" & topic.Key), "El artículo exportado conserva su ancla: " & topic.Key, failures, count)
            Next topic
            ' Only fragment links that start with # are resolved. The value is HTML-decoded and
            ' then percent-unescaped, so #topic%2Dfit resolves to topic-fit.
            For Each linkMatch As Match In Regex.Matches(html, "(?is)<a\b[^>]*\bhref\s*=\s*[""']#([^""']+)[""']")
                Dim targetId = Uri.UnescapeDataString(WebUtility.HtmlDecode(linkMatch.Groups(1).Value))
                Check(anchorSet.Contains(targetId), "El enlace interno del manual tiene un destino existente: " & targetId, failures, count)
            Next linkMatch
            ' Looks for absolute http or https URLs in the src, href or data attributes of link,
            ' img, script, iframe and object tags.
            Check(Not Regex.IsMatch(html, "(?is)<(?:link|img|script|iframe|object)[^>]+(?:src|href|data)\s*=\s*[""']https?://"), "El manual exportado no necesita recursos remotos para mostrarse", failures, count)
        Catch ex As Exception
            ' RootException strips reflection wrappers so the log shows the exception that
            ' actually occurred.
            Progress(outputDirectory, "Excepción en " & stage & ": " & RootException(ex).ToString())
            failures.Add(stage & ": " & RootException(ex).ToString())
        Finally
            Progress(outputDirectory, "Antes de liberar la ventana de ayuda")
            ' The window is disposed in Finally, so it closes even when a stage throws.
            If window IsNot Nothing Then window.Dispose()
            Progress(outputDirectory, "Ventana de ayuda liberada")
        End Try

        Progress(outputDirectory, "Antes de verificar la base de datos y guardar el resultado")
        ' A byte-for-byte comparison with the hash taken before the stages, which covers every
        ' action above.
        Check(databaseHash = FileHash(LegacyEnvironment.DatabasePath), "Help reading, search, navigation and export preserve the isolated SQLite database byte for byte", failures, count)

        ' networkUsed and catalogueWrites are fixed literals, not measurements. databaseUnchanged
        ' hashes the database again independently of the check above.
        Dim result = New With {
            .name = "Expanded local help: content, search, navigation, context and readable layouts",
            .passed = failures.Count = 0,
            .status = "complete",
            .executableSha256 = FileHash(GetType(Form1).Assembly.Location),
            .checks = count,
            .topicCount = topics.Length,
            .categories = topics.Select(Function(topic) topic.Category).Distinct().ToArray(),
            .articles = topicsRecord,
            .searches = searches,
            .contextRoutes = contexts,
            .captures = screenshots,
            .failures = failures,
            .textOverflowWarnings = warnings,
            .databaseUnchanged = databaseHash = FileHash(LegacyEnvironment.DatabasePath),
            .networkUsed = False,
            .catalogueWrites = False,
            .scope = "Actual local help controls with an isolated profile. No authentication, browser launch, catalogue mutation or scientific calculation."
        }
        ' MaxJsonLength is raised so that large article and failure lists serialize, and the file
        ' is written as UTF-8 without a byte-order mark.
        File.WriteAllText(Path.Combine(outputDirectory, "help-checks-result.json"), (New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}).Serialize(result), New UTF8Encoding(False))
        Progress(outputDirectory, "Resultado guardado: " & count.ToString(CultureInfo.InvariantCulture) & " comprobaciones, " & failures.Count.ToString(CultureInfo.InvariantCulture) & " fallos")
        ' The message includes only the first eight failures. The complete list is in the JSON
        ' file already written.
        If failures.Count > 0 Then Throw New InvalidOperationException("Help QA: " & String.Join(" | ", failures.Take(8).ToArray()))
        Return result
    End Function

    ''' <summary>
    ''' Each entry pairs a form type name with its expected topic key. The form is created through
    ''' its parameterless constructor, never shown or loaded, passed to LegacyHelp.TopicKeyFor, and
    ''' disposed in Finally. GetType is called with throwOnError True, so an unknown form name
    ''' throws out to Run instead of being counted as a failed check.
    ''' </summary>
    Private Sub CheckContextRoutes(records As List(Of Object), failures As List(Of String), ByRef count As Integer)
        Const contexts = "Form1|start;ajusteGrafica|fit;ConfiguracionAplicacion|settings;_gestionDatos|catalog;_Mispaths|workspace;" &
            "_Missecuencias|sequence;_Patrones|calibration;_Nucleos|nuclei;_Viscosidades|viscosity;_Proyectos|projects;" &
            "nuevoPatron|calibration;nuevoNucleo|nuclei;nuevaViscosidad|viscosity;secuenciasPropias|sequence;" &
            "seleccionarCarpetas|bruker;opcionesInformaGrafica|export;opcionesInformeGraficapdf|export"

        ' The list has no trailing semicolon, so Split yields no empty entry and each item has
        ' exactly two parts.
        For Each item In contexts.Split(";"c)
            Dim parts = item.Split("|"c)
            Dim owner As Form = Nothing
            Try
                owner = CType(Activator.CreateInstance(GetType(Form1).Assembly.GetType("PELBETOR." & parts(0), True)), Form)
                Dim actual = LegacyHelp.TopicKeyFor(owner)
                Check(actual = parts(1), "Context F1 resolves " & parts(0) & " to " & parts(1), failures, count)
                records.Add(New With {.form = parts(0), .topic = actual, .mode = "Constructor and pure context resolver only; no Load"})
            Finally
                If owner IsNot Nothing Then owner.Dispose()
            End Try
        Next item
    End Sub

    ''' <summary>
    ''' Only controls for which ScreenAuditChecks.IsPresented returns true are examined, and of
    ''' those only labels, buttons, text boxes, combo boxes and list boxes. Each must have a nonzero
    ''' size and satisfy ControlReachable and CheckText.
    ''' </summary>
    Private Sub CheckVisibleControls(window As Form, label As String, failures As List(Of String), warnings As List(Of String), ByRef count As Integer)
        Dim screenAudit = GetType(Form1).Assembly.GetType("PELBETOR.ScreenAuditChecks", True)
        For Each control In Descendants(window)
            If Not CBool(screenAudit.GetMethod("IsPresented", Flags).Invoke(Nothing, {control})) Then Continue For
            If TypeOf control IsNot System.Windows.Forms.Label AndAlso TypeOf control IsNot ButtonBase AndAlso TypeOf control IsNot TextBoxBase AndAlso TypeOf control IsNot ComboBox AndAlso TypeOf control IsNot ListBox Then Continue For
            Check(control.Width > 0 AndAlso control.Height > 0, label & "/" & control.Name & ": visible control has a viewport", failures, count)
            Check(CBool(screenAudit.GetMethod("ControlReachable", Flags).Invoke(Nothing, {control, window})), label & "/" & control.Name & ": control remains reachable", failures, count)
            ' The counter travels in an argument array because a ByRef parameter called through
            ' MethodInfo.Invoke is written back into that array. It is copied back into count
            ' right after the call.
            Dim arguments As Object() = {control, label, failures, warnings, count}
            screenAudit.GetMethod("CheckText", Flags).Invoke(Nothing, arguments)
            count = CInt(arguments(4))
        Next control
    End Sub

    ''' <summary>
    ''' Estimates the rows that fit as client height divided by item height, with at least one row.
    ''' A 200-pixel list with 36-pixel items gives 5 rows, so TopIndex through TopIndex+4 are
    ''' checked. The word-wrapped text height, measured 20 pixels narrower than the row, must not
    ''' exceed the row height by more than 1 pixel.
    ''' </summary>
    Private Sub CheckTopicRows(list As ListBox, failures As List(Of String), ByRef count As Integer)
        Dim visibleCount = Math.Min(list.Items.Count, Math.Max(1, list.ClientSize.Height \ Math.Max(1, list.ItemHeight)))
        For index = list.TopIndex To Math.Min(list.Items.Count - 1, list.TopIndex + visibleCount - 1)
            Dim bounds = list.GetItemRectangle(index)
            Dim actual = list.GetItemText(list.Items(index))
            Dim required = TextRenderer.MeasureText(actual, list.Font, New Size(Math.Max(1, bounds.Width - 20), Integer.MaxValue), TextFormatFlags.NoPrefix Or TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding).Height
            Check(required <= bounds.Height + 1, "Visible topic title fits its row: " & actual, failures, count)
        Next index
    End Sub

    ''' <summary>
    ''' Calls the form's non-public ProcessCmdKey with an empty Message and returns its handled
    ''' flag. It returns False when the method cannot be found on the runtime type.
    ''' </summary>
    Private Function InvokeKey(window As Form, keys As Keys) As Boolean
        Dim method = window.GetType().GetMethod("ProcessCmdKey", BindingFlags.Instance Or BindingFlags.NonPublic)
        If method Is Nothing Then Return False
        Dim parameters = {CType(New Message(), Object), CType(keys, Object)}
        Return CBool(method.Invoke(window, parameters))
    End Function

    ''' <summary>
    ''' Builds the searchable text of a topic from its title, category, summary, keywords, headings
    ''' and paragraphs, joined by spaces, for the AND-search check.
    ''' </summary>
    Private Function Corpus(topic As LegacyHelpTopic) As String
        Dim values As New List(Of String)(New String() {topic.Title, topic.Category, topic.Summary})
        AddText(topic.Keywords, values)
        For Each section In topic.Sections
            values.Add(section.Heading)
            values.AddRange(section.Paragraphs)
        Next section
        Return String.Join(" ", values.ToArray())
    End Function

    ''' <summary>
    ''' Flattens a value of any shape into strings. Strings are tested before IEnumerable because a
    ''' String is itself enumerable and would otherwise be split into single characters. Non-string,
    ''' non-enumerable items are ignored.
    ''' </summary>
    Private Sub AddText(value As Object, values As List(Of String))
        If value Is Nothing Then Return
        If TypeOf value Is String Then
            values.Add(CStr(value))
            Return
        End If
        If TypeOf value Is IEnumerable Then
            For Each item In CType(value, IEnumerable)
                AddText(item, values)
            Next item
        End If
    End Sub

    ''' <summary>
    ''' FormD splits an accented letter into its base letter and a combining mark, the mark is
    ''' dropped, and the rest is lower-cased, so Difusión becomes difusion.
    ''' </summary>
    Private Function Normalize(value As String) As String
        Dim plain As New StringBuilder()
        For Each character In value.Normalize(NormalizationForm.FormD)
            If CharUnicodeInfo.GetUnicodeCategory(character) <> UnicodeCategory.NonSpacingMark Then plain.Append(Char.ToLowerInvariant(character))
        Next character
        Return plain.ToString().Normalize(NormalizationForm.FormC)
    End Function

    Private Function VisibleKeys(window As LegacyHelpWindow) As String()
        Return window.VisibleTopicKeys
    End Function

    ''' <summary>
    ''' Both arrays are sorted ordinally and compared element by element. Duplicates count, so
    ''' arrays of different lengths never match.
    ''' </summary>
    Private Function SameKeys(first As String(), second As String()) As Boolean
        Return first.OrderBy(Function(value) value, StringComparer.Ordinal).SequenceEqual(second.OrderBy(Function(value) value, StringComparer.Ordinal), StringComparer.Ordinal)
    End Function

    ''' <summary>
    ''' Searches all nested controls by name and requires exactly one match, so a missing or
    ''' duplicated control name stops the audit.
    ''' </summary>
    Private Function Find(window As Control, name As String) As Control
        Dim matches = window.Controls.Find(name, True)
        If matches.Length <> 1 Then Throw New InvalidOperationException("Expected exactly one help control: " & name)
        Return matches(0)
    End Function

    ''' <summary>
    ''' Depth-first, with each parent listed before its children. It does not descend into ToolStrip
    ''' or RichTextBox children.
    ''' </summary>
    Private Function Descendants(parent As Control) As List(Of Control)
        Dim controls As New List(Of Control)()
        For Each child As Control In parent.Controls
            controls.Add(child)
            If child.HasChildren AndAlso TypeOf child IsNot ToolStrip AndAlso TypeOf child IsNot RichTextBox Then controls.AddRange(Descendants(child))
        Next child
        Return controls
    End Function

    ''' <summary>
    ''' Forces a layout pass and drains the message queue, so that selection, filtering and resizing
    ''' have taken visible effect before the next check reads state.
    ''' </summary>
    Private Sub Pump(window As Form)
        window.PerformLayout()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Appends one UTC round-trip timestamp and message per call, opening and closing the file each
    ''' time, so the log survives a crash mid-run.
    ''' </summary>
    Private Sub Progress(folder As String, message As String)
        File.AppendAllText(Path.Combine(folder, "help-progress.txt"), DateTime.UtcNow.ToString("o", CultureInfo.InvariantCulture) & " " & message & Environment.NewLine, New UTF8Encoding(False))
    End Sub

    ''' <summary>
    ''' ScreenAuditChecks.Capture saves the image and returns an integer. The capture passes only if
    ''' that number exceeds 80, and the value is recorded as renderedInkSamples.
    ''' </summary>
    Private Sub Capture(window As Form, folder As String, filename As String, label As String, records As List(Of Object), failures As List(Of String), ByRef count As Integer)
        Dim nonblank = CInt(GetType(Form1).Assembly.GetType("PELBETOR.ScreenAuditChecks", True).GetMethod("Capture", Flags).Invoke(Nothing, {window, Path.Combine(folder, filename)}))
        Check(nonblank > 80, label & ": actual help controls render a nonblank capture", failures, count)
        records.Add(New With {.label = label, .screenshot = filename, .clientSize = window.ClientSize.ToString(), .renderedInkSamples = nonblank})
    End Sub

    ''' <summary>
    ''' The file is opened with ReadWrite and Delete sharing so that a file another handle holds
    ''' open can still be read. The SHA-256 digest is returned as 64 lowercase hex characters with
    ''' no dashes.
    ''' </summary>
    Private Function FileHash(filename As String) As String
        Using stream As New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
            Using sha = SHA256.Create()
                Return BitConverter.ToString(sha.ComputeHash(stream)).Replace("-", "").ToLowerInvariant()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Unwraps only TargetInvocationException layers that have an inner exception. Any other
    ''' exception type is returned unchanged.
    ''' </summary>
    Private Function RootException(ex As Exception) As Exception
        Do While TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing
            ex = ex.InnerException
        Loop
        Return ex
    End Function

    ''' <summary>
    ''' Every call counts toward the total whether it passes or not. Only failures add their message
    ''' to the list.
    ''' </summary>
    Private Sub Check(condition As Boolean, message As String, failures As List(Of String), ByRef count As Integer)
        count += 1
        If Not condition Then failures.Add(message)
    End Sub

End Module
