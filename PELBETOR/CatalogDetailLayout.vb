''' <summary>
''' Rebuilds the designer layout of six catalogue forms into one themed layout while keeping their
''' bound grid, navigator, labels and text boxes. Apply picks four reference catalogues by runtime
''' type name and ApplyUser picks two user catalogues by type test, and both hand the form to
''' Configure. Configure finds the original controls by name, moves them into a new frame (header,
''' navigator, grid beside record card, footer), disposes whatever is left, and wires handlers so
''' counts, empty-state cards and grid height follow the rows. The grid's current cell, selection
''' and scroll offsets are captured before the move and restored after layout resumes, while
''' AttachPathPreview and StyleNavigator add a wrapped path preview and relabel the navigator
''' buttons.
''' </summary>
Friend Module CatalogDetailLayout
    ''' <summary>
    ''' Dispatches on the exact runtime type name, so any other form, including the two user
    ''' catalogues, passes through untouched; the False flag selects the reference-catalogue texts
    ''' and the "CatalogDetail" name prefix.
    ''' </summary>
    Friend Sub Apply(ByVal window As Form)
        If window Is Nothing OrElse window.IsDisposed Then Return
        Select Case window.GetType().Name
            Case "_Patrones", "_Nucleos", "_Viscosidades", "_Proyectos"
                Configure(window, False)
        End Select
    End Sub

    ''' <summary>
    ''' Uses TypeOf, so a subclass also passes this test, but Configure then selects its texts by
    ''' exact type name and returns at Case Else for any other name, leaving such a form unchanged.
    ''' </summary>
    Friend Sub ApplyUser(ByVal window As Form)
        If window Is Nothing OrElse window.IsDisposed Then Return
        If TypeOf window Is _Mispaths OrElse TypeOf window Is _Missecuencias Then
            Configure(window, True)
        End If
    End Sub

    ''' <summary>
    ''' userCatalogue decides the name prefix of every created control, the kicker and note texts,
    ''' the navigator's extra button label and whether the footer shows the session user.
    ''' </summary>
    Private Sub Configure(ByVal window As Form, ByVal userCatalogue As Boolean)
        Dim idPrefix = If(userCatalogue, "UserCatalog", "CatalogDetail")
        ' The recursive search for this frame name makes a second call a no-op, so running the
        ' layout twice never nests frames or disposes the moved controls.
        If window.Controls.Find(idPrefix & "Frame", True).Length > 0 Then Return

        Dim title As String = "", description As String = "", gridName As String = ""
        Dim inputNames As String() = Nothing, labelTexts As String() = Nothing
        ' Each case supplies the header texts, the designer name of the grid and the names of the
        ' two text boxes that pair with Label1 and Label2; both user forms share the grid name
        ' dgvMisecuencia.
        Select Case window.GetType().Name
            Case "_Patrones"
                title = "Patrones de referencia"
                description = "Referencias de difusión y parámetros de adquisición."
                gridName = "dgvPatrones"
                inputNames = New String() {"txtPatron", "txtDifusion"}
                labelTexts = New String() {"Patrón", "Coeficiente de difusión"}
            Case "_Nucleos"
                title = "Núcleos"
                description = "Núcleos disponibles y sus constantes giromagnéticas."
                gridName = "dgvNucleos"
                inputNames = New String() {"txtNombre", "txtCGiro"}
                labelTexts = New String() {"Nombre del núcleo", "Constante giromagnética"}
            Case "_Viscosidades"
                title = "Viscosidades"
                description = "Fluidos, intervalos de temperatura y relaciones de viscosidad."
                gridName = "dgvViscosidades"
                inputNames = New String() {"txtNombre", "txtTEcuacion"}
                labelTexts = New String() {"Nombre del fluido", "Tipo de ecuación"}
            Case "_Proyectos"
                title = "Experimentos guardados"
                description = "Proyectos registrados y ubicación de sus adquisiciones."
                gridName = "dgvProyectos"
                inputNames = New String() {"txtExperimento", "txtRuta"}
                labelTexts = New String() {"Nombre del experimento", "Carpeta del experimento"}
            Case "_Mispaths"
                title = "Mis carpetas de trabajo"
                description = "Las ubicaciones guardadas para el usuario actual."
                gridName = "dgvMisecuencia"
                inputNames = New String() {"txtPath", "txtFecha"}
                labelTexts = New String() {"Carpeta de trabajo", "Fecha"}
            Case "_Missecuencias"
                title = "Mis secuencias"
                description = "Tus secuencias y los parámetros asociados a cada registro."
                gridName = "dgvMisecuencia"
                inputNames = New String() {"txtNombre", "txtFecha"}
                labelTexts = New String() {"Nombre de la secuencia", "Fecha"}
            Case Else
                Return
        End Select

        ' Every lookup happens before SuspendLayout, so a missing or duplicated control makes Find
        ' throw while the form is still in its designer layout; a control of another type makes
        ' CType throw InvalidCastException at the same point.
        Dim labels = New Label() {CType(Find(window, "Label1"), Label), CType(Find(window, "Label2"), Label)}
        Dim inputs = New TextBox() {
            CType(Find(window, inputNames(0)), TextBox), CType(Find(window, inputNames(1)), TextBox)}
        Dim navigator = CType(Find(window, "BindingNavigator1"), BindingNavigator)
        Dim grid = CType(Find(window, gridName), DataGridView)
        ' Only the viscosity form carries Panel1 into the record card; FindOptional yields Nothing
        ' when that panel is absent or its name matches more than once, and the field table then
        ' keeps its five-row shape.
        Dim originalFields = If(TypeOf window Is _Viscosidades,
                                FindOptional(window, "Panel1"),
                                Nothing)

        ' Fix each bound control's binding context before the controls are reparented.
        grid.BindingContext = grid.BindingContext
        navigator.BindingContext = navigator.BindingContext
        For Each input As TextBox In inputs
            input.BindingContext = input.BindingContext
        Next

        ' These snapshots are taken before anything is reparented or restyled, so the end of
        ' Configure can put the user's position in the grid back as it was.
        Dim currentCell = grid.CurrentCell
        Dim firstRowIndex = grid.FirstDisplayedScrollingRowIndex
        Dim horizontalOffset = grid.HorizontalScrollingOffset
        Dim selectedCells = New List(Of DataGridViewCell)()
        ' Copied into a list so that the set can be compared later with the grid's own selection,
        ' which can change in between.
        For Each cell As DataGridViewCell In grid.SelectedCells
            selectedCells.Add(cell)
        Next

        ' Try/Finally guarantees ResumeLayout runs even if a step below throws, so the form is
        ' never left with layout suspended.
        window.SuspendLayout()
        Try
            ' Turning scaling off keeps the fixed pixel sizes used below as written, and the
            ' scroll settings are reset because the new frame fills the client area and handles
            ' its own overflow.
            window.AutoScaleMode = AutoScaleMode.None
            window.AutoScrollMinSize = Drawing.Size.Empty
            window.AutoScrollPosition = Drawing.Point.Empty
            window.AutoScroll = False
            window.Font = New Drawing.Font("Segoe UI", 11.0!)
            window.BackColor = StudioTheme.Background
            window.MaximumSize = Drawing.Size.Empty
            ' Embedded or MDI child windows only lose their minimum size; a top-level window also
            ' gets a caption and a client size fitted to its screen, e.g. a 1366×728 working area
            ' gives a client of 1080×664, since 728−64 is below 720.
            If Not window.TopLevel OrElse window.IsMdiChild Then
                window.MinimumSize = Drawing.Size.Empty
            Else
                window.Text = "PelbeTor · " & title
                Dim workingArea = Screen.FromControl(window).WorkingArea
                window.ClientSize = New Drawing.Size(
                    Math.Min(1080, workingArea.Width - 48), Math.Min(720, workingArea.Height - 64))
                ' The minimum is stated for the client area and then widened by the border, e.g. a
                ' window 16 pixels wider than its client gets a minimum width of 836.
                window.MinimumSize = New Drawing.Size(
                    820 + window.Width - window.ClientSize.Width,
                    580 + window.Height - window.ClientSize.Height)
            End If

            ' Four rows: a 94-pixel header, a 52-pixel navigator strip, the body taking all
            ' remaining height and a 48-pixel footer.
            Dim frame As New TableLayoutPanel With {
                .Name = idPrefix & "Frame",
                .Dock = DockStyle.Fill,
                .ColumnCount = 1,
                .RowCount = 4,
                .Padding = New Padding(22, 16, 22, 14),
                .Margin = New Padding(0),
                .BackColor = StudioTheme.Background}
            frame.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
            frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 94.0!))
            frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 52.0!))
            frame.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
            frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 48.0!))

            ' Texts go in a filling left column, while a 118-pixel right column holds the badge,
            ' which spans all three rows (20, 42 and the rest).
            Dim header As New TableLayoutPanel With {
                .Name = idPrefix & "Header",
                .Dock = DockStyle.Fill,
                .ColumnCount = 2,
                .RowCount = 3,
                .Margin = New Padding(0)}
            header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
            header.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 118.0!))
            header.RowStyles.Add(New RowStyle(SizeType.Absolute, 20.0!))
            header.RowStyles.Add(New RowStyle(SizeType.Absolute, 42.0!))
            header.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
            header.Controls.Add(New Label With {
                .Name = idPrefix & "Kicker",
                .Text = If(userCatalogue, "TU ESPACIO DE TRABAJO", "CATÁLOGOS DE REFERENCIA"),
                .Dock = DockStyle.Fill,
                .Font = New Drawing.Font("Segoe UI", 10.5!, FontStyle.Bold),
                .ForeColor = StudioTheme.Accent,
                .TextAlign = ContentAlignment.MiddleLeft,
                .Margin = New Padding(0)}, 0, 0)
            header.Controls.Add(New Label With {
                .Name = idPrefix & "Title",
                .Text = title,
                .Dock = DockStyle.Fill,
                .Font = New Drawing.Font("Segoe UI Semibold", 23.0!),
                .ForeColor = StudioTheme.Ink,
                .TextAlign = ContentAlignment.MiddleLeft,
                .Margin = New Padding(0)}, 0, 1)
            header.Controls.Add(New Label With {
                .Name = idPrefix & "Description",
                .Text = description,
                .Dock = DockStyle.Fill,
                .Font = New Drawing.Font("Segoe UI", 11.0!),
                .ForeColor = StudioTheme.Muted,
                .TextAlign = ContentAlignment.MiddleLeft,
                .Margin = New Padding(0)}, 0, 2)
            ' The badge starts empty; syncLayout fills in the record count.
            Dim badge As New Label With {
                .Name = idPrefix & "Badge",
                .Dock = DockStyle.Fill,
                .BackColor = StudioTheme.SoftAccent,
                .ForeColor = StudioTheme.Accent,
                .Font = New Drawing.Font("Segoe UI Semibold", 12.0!),
                .TextAlign = ContentAlignment.MiddleCenter,
                .Margin = New Padding(10, 20, 0, 24)}
            header.Controls.Add(badge, 1, 0)
            header.SetRowSpan(badge, 3)
            frame.Controls.Add(header, 0, 0)

            ' Only _Mispaths passes True for paths, which gives the extra navigator button its
            ' folder label.
            StyleNavigator(navigator, TypeOf window Is _Mispaths, userCatalogue)
            frame.Controls.Add(navigator, 0, 1)

            ' The body splits 66/34 between the list and the record detail column.
            Dim body As New TableLayoutPanel With {
                .Name = idPrefix & "Body",
                .Dock = DockStyle.Fill,
                .ColumnCount = 2,
                .RowCount = 1,
                .Margin = New Padding(0, 10, 0, 0)}
            body.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 66.0!))
            body.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 34.0!))
            body.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))

            ' listHost has no layout engine of its own; syncLayout places the grid card and hint
            ' with SetBounds, so neither of them docks.
            Dim listHost As New Panel With {
                .Name = idPrefix & "ListHost",
                .Dock = DockStyle.Fill,
                .Margin = New Padding(0, 0, 14, 0),
                .BackColor = StudioTheme.Background}
            grid.Dock = DockStyle.Fill
            grid.Margin = New Padding(0)
            grid.MinimumSize = Drawing.Size.Empty
            ' The theme's grid style is applied first, and row headers and header height are then
            ' overridden; the 42-pixel header height feeds both the height calculation in
            ' syncLayout and the empty-state drawing.
            StudioTheme.StyleGrid(grid)
            grid.RowHeadersVisible = False
            grid.ColumnHeadersHeight = 42
            Dim gridCard = StudioTheme.Card("", "", grid)
            gridCard.Name = idPrefix & "GridCard"
            ' Docking is cleared after the card is built so that only syncLayout's SetBounds
            ' decides its size inside listHost.
            gridCard.Dock = DockStyle.None
            gridCard.Margin = New Padding(0)
            gridCard.Padding = New Padding(10)
            listHost.Controls.Add(gridCard)
            Dim listHint As New Label With {
                .Name = idPrefix & "ListHint",
                .Text = "Selecciona una fila para consultar sus datos.",
                .Font = New Drawing.Font("Segoe UI", 10.5!),
                .ForeColor = StudioTheme.Muted,
                .TextAlign = ContentAlignment.MiddleLeft,
                .Margin = New Padding(0)}
            listHost.Controls.Add(listHint)
            body.Controls.Add(listHost, 0, 0)

            ' Rows are label/input, label/input, then Panel1 when present, then a note row that
            ' takes the remaining height.
            Dim fields As New TableLayoutPanel With {
                .Name = idPrefix & "RecordFields",
                .Dock = DockStyle.Fill,
                .ColumnCount = 1,
                .RowCount = If(originalFields Is Nothing, 5, 6),
                .Margin = New Padding(0)}
            fields.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
            ' Each pass adds a 27-pixel label row and a 43-pixel input row, so field i sits in
            ' rows i*2 and i*2+1 (i=1 gives rows 2 and 3); AttachPathPreview later resizes exactly
            ' the input row through the same index.
            For i = 0 To 1
                fields.RowStyles.Add(New RowStyle(SizeType.Absolute, 27.0!))
                fields.RowStyles.Add(New RowStyle(SizeType.Absolute, 43.0!))
                ' The designer labels Label1 and Label2 are reused in place, so their bindings and
                ' names survive and only their text and look change.
                labels(i).Text = labelTexts(i)
                labels(i).AutoSize = False
                labels(i).Dock = DockStyle.Fill
                labels(i).Font = New Drawing.Font("Segoe UI", 10.5!)
                labels(i).ForeColor = StudioTheme.Muted
                labels(i).TextAlign = ContentAlignment.BottomLeft
                labels(i).Margin = New Padding(0, 0, 0, 5)
                Move(fields, labels(i), 0, i * 2)

                StudioTheme.StyleInput(inputs(i), False)
                inputs(i).Dock = DockStyle.Fill
                inputs(i).Margin = New Padding(0, 2, 0, 7)
                Move(fields, inputs(i), 0, i * 2 + 1)
            Next

            ' The note normally goes in row 4; when Panel1 takes row 4 with its 90-pixel style,
            ' the note moves to row 5, matching the RowCount of 6 set above.
            Dim noteRow = 4
            If originalFields IsNot Nothing Then
                fields.RowStyles.Add(New RowStyle(SizeType.Absolute, 90.0!))
                originalFields.Dock = DockStyle.Fill
                originalFields.Margin = New Padding(0, 4, 0, 10)
                originalFields.BackColor = Drawing.Color.White
                ' Picture boxes inside the viscosity panel are made to fill and zoom, so their
                ' images scale to the new 90-pixel row.
                For Each child As Control In originalFields.Controls
                    Dim preview = TryCast(child, PictureBox)
                    If preview IsNot Nothing Then
                        preview.Dock = DockStyle.Fill
                        preview.SizeMode = PictureBoxSizeMode.Zoom
                    End If
                Next
                fields.Controls.Add(originalFields, 0, 4)
                noteRow = 5
            End If
            ' This last percent row takes up whatever height the fixed rows leave for the note.
            fields.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
            Dim note As New Label With {
                .Name = idPrefix & "RecordNote",
                .Text = If(userCatalogue,
                           "Estos registros pertenecen a tu sesión. Pulsa Guardar para conservar los cambios.",
                           "Usa los controles de la barra para añadir, eliminar o guardar registros."),
                .Dock = DockStyle.Fill,
                .Font = New Drawing.Font("Segoe UI", 10.5!),
                .ForeColor = StudioTheme.Muted,
                .TextAlign = ContentAlignment.TopLeft,
                .Margin = New Padding(0, 12, 0, 0)}
            fields.Controls.Add(note, 0, noteRow)
            Dim recordCard = StudioTheme.Card("Registro seleccionado", "", fields)
            ' The base height is 310, or 400 when the extra 90-pixel Panel1 row is present.
            Dim recordCardHeight = If(originalFields Is Nothing, 310, 400)
            ' recordContentHeight is a local captured by the lambdas below; the path preview
            ' callback raises it and syncRecordCard reads it, so the card grows when a preview
            ' appears.
            Dim recordContentHeight = recordCardHeight
            recordCard.Name = idPrefix & "RecordCard"
            recordCard.Dock = DockStyle.Top
            recordCard.Height = recordCardHeight
            recordCard.Margin = New Padding(0)
            Dim recordViewport As New Panel With {
                .Dock = DockStyle.Fill,
                .Margin = New Padding(0),
                .BackColor = StudioTheme.Background}
            ' Clamps the card to the visible viewport, e.g. a content height of 310 in a 250-pixel
            ' viewport gives 250, and a zero-height viewport gives 1 rather than 0.
            Dim syncRecordCard As Action = Sub()
                                               recordCard.Height = Math.Min(
                                                   recordContentHeight,
                                                   Math.Max(1, recordViewport.ClientSize.Height))
                                           End Sub
            AddHandler recordViewport.SizeChanged, Sub()
                                                       syncRecordCard()
                                                   End Sub
            recordViewport.Controls.Add(recordCard)
            ' Only the path text boxes get a preview; row index*2+1 is their input row, which is
            ' row 1 for txtPath on _Mispaths and row 3 for txtRuta on _Proyectos.
            For index = 0 To inputs.Length - 1
                If inputs(index).Name = "txtRuta" OrElse inputs(index).Name = "txtPath" Then
                    AttachPathPreview(
                        inputs(index),
                        fields,
                        index * 2 + 1,
                        idPrefix,
                        Sub(extraHeight)
                            ' The callback receives 80 while the preview is shown and 0 otherwise,
                            ' so a 310-pixel card asks for 390 and shrinks back when the path fits
                            ' again.
                            recordContentHeight = recordCardHeight + extraHeight
                            syncRecordCard()
                        End Sub)
                End If
            Next

            ' The empty-state text is chosen by form type, so each user catalogue points at its
            ' own navigator button.
            Dim emptyMessage = If(TypeOf window Is _Mispaths,
                               "Añade una carpeta desde la barra superior. Después podrás seleccionar su fila para consultar la ruta y la fecha.",
                               If(TypeOf window Is _Missecuencias,
                                  "Añade una secuencia desde la barra superior. Sus datos aparecerán aquí al seleccionar el registro.",
                                  "Añade el primer registro desde la barra superior. Aquí se mostrarán los datos de la fila seleccionada."))
            Dim emptyText As New Label With {
                .Name = idPrefix & "EmptyRecordText",
                .Text = emptyMessage,
                .Dock = DockStyle.Fill,
                .Font = New Drawing.Font("Segoe UI", 11.0!),
                .ForeColor = StudioTheme.Muted,
                .TextAlign = ContentAlignment.TopLeft,
                .Padding = New Padding(0, 8, 0, 0),
                .Margin = New Padding(0)}
            ' The empty card and the record card are both docked to the top of the same viewport;
            ' syncLayout makes exactly one of them visible, based on the record count.
            Dim emptyCard = StudioTheme.Card("Detalle del registro", "", emptyText)
            emptyCard.Name = idPrefix & "EmptyRecordCard"
            emptyCard.Dock = DockStyle.Top
            emptyCard.Height = 240
            emptyCard.Margin = New Padding(0)
            ' The empty card gets the same clamping as the record card, capped at its fixed
            ' 240-pixel height.
            AddHandler recordViewport.SizeChanged, Sub()
                                                       emptyCard.Height = Math.Min(
                                                           240, Math.Max(1, recordViewport.ClientSize.Height))
                                                   End Sub
            recordViewport.Controls.Add(emptyCard)

            body.Controls.Add(recordViewport, 1, 0)
            frame.Controls.Add(body, 0, 2)

            ' Footer holds the record metric in a filling column and a 140-pixel close button.
            Dim footer As New TableLayoutPanel With {
                .Name = idPrefix & "Footer",
                .Dock = DockStyle.Fill,
                .ColumnCount = 2,
                .RowCount = 1,
                .Margin = New Padding(0, 7, 0, 0)}
            footer.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
            footer.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 140.0!))
            footer.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
            Dim recordMetric As New Label With {
                .Name = idPrefix & "Count",
                .Dock = DockStyle.Fill,
                .Font = New Drawing.Font("Segoe UI", 10.5!),
                .ForeColor = StudioTheme.Muted,
                .TextAlign = ContentAlignment.MiddleLeft}
            Dim closeButton As New Button With {
                .Name = idPrefix & "Close",
                .Text = "Volver",
                .Dock = DockStyle.Fill,
                .Margin = New Padding(4, 0, 0, 0)}
            StudioTheme.StyleButton(closeButton, False)
            ' Clicking closes the form, and assigning it as CancelButton below makes Escape do the
            ' same.
            AddHandler closeButton.Click, Sub(sender As Object, e As EventArgs)
                                              window.Close()
                                          End Sub
            footer.Controls.Add(recordMetric, 0, 0)
            footer.Controls.Add(closeButton, 1, 0)
            frame.Controls.Add(footer, 0, 3)

            ' The reused controls already sit inside the new frame by this point. Clearing removes
            ' only what was left behind in the original layout, and those controls are then disposed.
            Dim leftovers = New Control(window.Controls.Count - 1) {}
            ' The leftovers are copied to an array first because Clear only detaches controls and
            ' disposing while walking the live collection would change it underneath the loop.
            window.Controls.CopyTo(leftovers, 0)
            window.Controls.Clear()
            For Each leftover In leftovers
                leftover.Dispose()
            Next
            ' The frame is added only after the clear, so it is never among the controls that get
            ' disposed.
            window.Controls.Add(frame)
            window.CancelButton = closeButton

            ' Recomputes everything that depends on the row count and listHost size; the disposal
            ' guard stops handlers that fire after the form is torn down.
            Dim syncLayout As Action =
                Sub()
                    If grid.IsDisposed OrElse listHost.IsDisposed Then Return
                    ' RecordCount excludes the new-row placeholder, so an empty editable grid
                    ' gives 0 and shows the empty card.
                    Dim count = RecordCount(grid)
                    badge.Text = count.ToString(Globalization.CultureInfo.CurrentCulture) &
                        If(count = 1, " registro", " registros")
                    ' For user catalogues the footer is prefixed with the signed-in user name or
                    ' "Sesión local", e.g. "Sesión local · 3 registros"; reference catalogues show
                    ' the badge text alone.
                    recordMetric.Text =
                        If(userCatalogue,
                           (If(LegacyCloud.IsAuthenticated,
                               LegacyCloud.CurrentUserName, "Sesión local") &
                            " · "),
                           "") & badge.Text
                    recordCard.Visible = count > 0
                    emptyCard.Visible = count = 0
                    listHint.Text =
                        If(count = 0, "Las nuevas entradas aparecerán aquí.",
                           "Selecciona una fila para consultar sus datos.")

                    ' The grid asks for its rows plus header plus 42 pixels, at least 240 (300
                    ' when empty), but no more than listHost allows minus hint and gap, and never
                    ' below 120; e.g. three 30-pixel rows give 174 → 240, and a 500-pixel host
                    ' (462 free) keeps 240.
                    Dim rowHeight = 0
                    For Each row As DataGridViewRow In grid.Rows
                        If Not row.IsNewRow Then rowHeight += row.Height
                    Next
                    Dim gridMinimum = If(count = 0, 300,
                                         Math.Max(240, rowHeight + grid.ColumnHeadersHeight + 42))
                    Dim hintHeight = 30
                    Dim gridHeight = Math.Max(
                        120, Math.Min(gridMinimum, Math.Max(120, listHost.ClientSize.Height - hintHeight - 8)))
                    gridCard.SetBounds(0, 0, Math.Max(1, listHost.ClientSize.Width), gridHeight)
                    ' The hint sits 5 pixels under the grid card, inset by 2 pixels on each side.
                    listHint.SetBounds(2, gridHeight + 5, Math.Max(1, listHost.ClientSize.Width - 4), hintHeight)
                    grid.Invalidate()
                End Sub
            ' Layout is redone whenever the host resizes or the grid reports added, removed or
            ' rebound rows.
            AddHandler listHost.SizeChanged, Sub()
                                                 syncLayout()
                                             End Sub
            AddHandler grid.RowsAdded, Sub(s As Object, e As DataGridViewRowsAddedEventArgs)
                                           syncLayout()
                                       End Sub
            AddHandler grid.RowsRemoved, Sub(s As Object, e As DataGridViewRowsRemovedEventArgs)
                                             syncLayout()
                                         End Sub
            AddHandler grid.DataBindingComplete, Sub(s As Object, e As DataGridViewBindingCompleteEventArgs)
                                                     syncLayout()
                                                 End Sub
            ' Mono's grid raises none of these when a reload refills the same table, so the
            ' navigator's list also reruns the layout, once the grid has taken the change.
            AddHandler navigator.BindingSource.ListChanged, Sub() If window.IsHandleCreated Then window.BeginInvoke(syncLayout)
            ' Draws over the grid's empty body only when there are no records, placing a title in
            ' a 54-pixel band 28 pixels below the header and the detail text 58 pixels lower with
            ' at least 36 pixels of height.
            AddHandler grid.Paint,
                Sub(s As Object, e As PaintEventArgs)
                    ' Show a guided invitation so users are not puzzled by a blank list.
                    If RecordCount(grid) > 0 Then Return
                    Dim promptBounds = New RectangleF(
                        18, grid.ColumnHeadersHeight + 28, Math.Max(1, grid.ClientSize.Width - 36),
                        Math.Max(1, grid.ClientSize.Height - grid.ColumnHeadersHeight - 40))
                    Dim emptyTitle = If(TypeOf window Is _Mispaths,
                                        "Aún no hay carpetas guardadas",
                                    If(TypeOf window Is _Missecuencias,
                                       "Aún no hay secuencias guardadas",
                                       "Este catálogo está vacío"))
                    Dim emptyDetail = If(TypeOf window Is _Mispaths,
                                         "Pulsa Añadir carpeta para seleccionar una ubicación.",
                                     If(TypeOf window Is _Missecuencias,
                                        "Pulsa Nueva secuencia para añadir tus parámetros.",
                                        "Pulsa Nuevo para añadir el primer registro."))
                    ' Fonts and brushes are created and disposed on each paint, so nothing
                    ' GDI-related outlives the handler.
                    Using titleFont = New Drawing.Font("Segoe UI Semibold", 15.0!),
                        detailFont = New Drawing.Font("Segoe UI", 11.0!),
                        titleBrush = New Drawing.SolidBrush(StudioTheme.Ink),
                        detailBrush = New Drawing.SolidBrush(StudioTheme.Muted)
                        Using format As New Drawing.StringFormat With {
                                .Alignment = Drawing.StringAlignment.Center,
                                .LineAlignment = Drawing.StringAlignment.Center}
                            e.Graphics.DrawString(emptyTitle, titleFont, titleBrush,
                                                  New RectangleF(promptBounds.X, promptBounds.Y, promptBounds.Width, 54),
                                                  format)
                            e.Graphics.DrawString(emptyDetail, detailFont, detailBrush,
                                                  New RectangleF(promptBounds.X, promptBounds.Y + 58,
                                                                 promptBounds.Width,
                                                                 Math.Max(36, promptBounds.Height - 58)), format)
                        End Using
                    End Using
                End Sub
            ' One explicit run sets the badge, cards and bounds before layout resumes, since no
            ' size or row event may fire otherwise.
            syncLayout()
        Finally
            window.ResumeLayout(True)
        End Try
        ' A full layout pass is forced here so the grid has its final size before its scroll
        ' positions are restored.
        window.PerformLayout()

        ' The saved cell is put back only if it still belongs to this grid and is not already
        ' current; because setting CurrentCell can change the selection, the selection is restored
        ' afterwards.
        If currentCell IsNot Nothing AndAlso currentCell.DataGridView Is grid AndAlso
           grid.CurrentCell IsNot currentCell Then
            grid.CurrentCell = currentCell
        End If
        ' The current selection is snapshotted before anything is deselected, then cells outside
        ' the saved set are cleared and the saved cells still in this grid are reselected.
        Dim afterSelection = New List(Of DataGridViewCell)()
        For Each cell As DataGridViewCell In grid.SelectedCells
            afterSelection.Add(cell)
        Next
        For Each cell In afterSelection
            If Not selectedCells.Contains(cell) Then cell.Selected = False
        Next
        For Each cell In selectedCells
            If cell.DataGridView Is grid AndAlso Not cell.Selected Then cell.Selected = True
        Next
        ' The first visible row is restored only when it is a valid, visible index, the grid has
        ' room below its header and at least one row is displayed, so the assignment is attempted
        ' only when the grid can actually scroll to it.
        If firstRowIndex >= 0 AndAlso firstRowIndex < grid.Rows.Count AndAlso grid.Rows(firstRowIndex).Visible AndAlso
           grid.FirstDisplayedScrollingRowIndex <> firstRowIndex AndAlso grid.ClientSize.Height > grid.ColumnHeadersHeight + 4 AndAlso
           grid.DisplayedRowCount(False) > 0 Then
            grid.FirstDisplayedScrollingRowIndex = firstRowIndex
        End If
        ' The horizontal offset is restored only when the grid has some width.
        If grid.HorizontalScrollingOffset <> horizontalOffset AndAlso
           grid.ClientSize.Width > 0 Then
            grid.HorizontalScrollingOffset = horizontalOffset
        End If
        ' Runs last, once the grid sits in its final parent with its position restored.
        CatalogPresentation.RefreshColumns(grid)
    End Sub

    ' The original forms expose a single-line path TextBox. It is moved into a
    ' host panel together with a wrapped preview of the full path.
    Private Sub AttachPathPreview(
        ByVal input As TextBox, ByVal table As TableLayoutPanel,
        ByVal row As Integer, ByVal prefix As String,
        ByVal extentChanged As Action(Of Integer))
        ' Changing the row height or viewport visibility can resize the input or viewport and
        ' raise SizeChanged again; the flag makes such nested calls return instead of recursing.
        Dim measuring As Boolean = False
        ' The RowStyle is the table's own object, so changing its Height resizes the row directly;
        ' inputHeight keeps the base height (43 from Configure) that the preview height is added
        ' to.
        Dim rowStyle As RowStyle = table.RowStyles(row)
        Dim inputHeight As Single = rowStyle.Height
        ' The host takes over the input's margin, and the input's own margin is set to zero, so
        ' the spacing in the row stays the same.
        Dim hostPanel As New Panel With {
            .Name = prefix & "PathHost",
            .Dock = DockStyle.Fill,
            .Margin = input.Margin}
        Dim viewport As New Panel With {
            .Name = prefix & "PathPreviewViewport",
            .Dock = DockStyle.Fill,
            .AutoScroll = True,
            .BorderStyle = BorderStyle.FixedSingle,
            .BackColor = Drawing.Color.FromArgb(246, 249, 252),
            .Padding = New Padding(7, 5, 7, 5),
            .Visible = False}
        Dim preview As New Label With {
            .Name = prefix & "PathPreview",
            .AutoSize = True,
            .Dock = DockStyle.Top,
            .Font = New Drawing.Font("Segoe UI", 10.5!),
            .ForeColor = StudioTheme.Ink,
            .BackColor = viewport.BackColor,
            .Margin = New Padding(0),
            .TextAlign = ContentAlignment.TopLeft,
            .UseMnemonic = False,
            .AccessibleName = "Ruta completa del registro seleccionado"}
        viewport.Controls.Add(preview)
        hostPanel.Controls.Add(viewport)
        ' The input becomes a 34-pixel strip at the top of the host, with the hidden viewport
        ' filling any height the row gains below it.
        input.Dock = DockStyle.Top
        input.Height = 34
        input.Margin = New Padding(0)
        hostPanel.Controls.Add(input)
        ' Move takes the input's row cell for the host; the input now lives inside the host rather
        ' than directly in the table.
        Move(table, hostPanel, 0, row)

        ' The full path also appears as a tooltip on both the input and the preview; the ToolTip
        ' is disposed together with the input.
        Dim toolTip As New ToolTip With {
            .AutoPopDelay = 20000,
            .InitialDelay = 500,
            .ReshowDelay = 100}
        Dim syncPreview As Action = Sub()
                                        If measuring OrElse input.IsDisposed OrElse viewport.IsDisposed Then Return

                                        measuring = True
                                        Try
                                            Dim value = input.Text
                                            toolTip.SetToolTip(input, value)
                                            toolTip.SetToolTip(preview, value)
                                            preview.Text = value

                                            ' Overflow means a non-empty text whose single-line
                                            ' width exceeds the editor's client width minus 10,
                                            ' e.g. 320 pixels of text in a 300-pixel box (limit
                                            ' 290) shows the preview; boxes 20 pixels wide or less
                                            ' never do.
                                            Dim textWidth = TextRenderer.MeasureText(
                                                value, input.Font, Drawing.Size.Empty,
                                                TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine Or
                                                TextFormatFlags.NoPadding).Width
                                            ' Show the wrapped preview only when the full
                                            ' path would be clipped in the one-line editor.
                                            Dim overflow = Not String.IsNullOrEmpty(value) AndAlso
                                                input.ClientSize.Width > 20 AndAlso
                                                textWidth > Math.Max(1, input.ClientSize.Width - 10)
                                            Dim previewHeight = If(overflow, 80, 0)

                                            ' With overflow, the row grows from 43 to 123 pixels;
                                            ' without it, the row returns to its base height.
                                            rowStyle.Height = inputHeight + previewHeight
                                            viewport.Visible = overflow
                                            ' A height of 0 leaves the height unbounded, so the
                                            ' auto-sized label wraps to the viewport width minus
                                            ' its padding and a scrollbar, and grows downward,
                                            ' scrolling when taller than the 80-pixel area.
                                            preview.MaximumSize = New Drawing.Size(
                                                Math.Max(1,
                                                         viewport.ClientSize.Width - viewport.Padding.Horizontal -
                                                         SystemInformation.VerticalScrollBarWidth), 0)
                                            ' The extent is reported on every run, including 0, so
                                            ' the record card in Configure also shrinks when the
                                            ' preview hides.
                                            extentChanged(previewHeight)
                                        Finally
                                            measuring = False
                                        End Try
                                    End Sub
        ' Text edits, binding updates and resizes of either the input or the viewport all
        ' re-measure, because any of them can change whether the path fits.
        AddHandler input.TextChanged,
            Sub(sender As Object, e As EventArgs)
                syncPreview()
            End Sub
        AddHandler input.SizeChanged,
            Sub(sender As Object, e As EventArgs)
                syncPreview()
            End Sub
        AddHandler viewport.SizeChanged,
            Sub(sender As Object, e As EventArgs)
                syncPreview()
            End Sub
        AddHandler input.Disposed,
            Sub(sender As Object, e As EventArgs)
                toolTip.Dispose()
            End Sub
        ' One initial run sizes the row for the value already bound when the layout is built.
        syncPreview()
    End Sub

    ''' <summary>
    ''' Every item gets the navigator font and spacing, but only ToolStripButtons are switched to
    ''' text display and relabeled, by their designer names; buttons with other names keep their
    ''' text.
    ''' </summary>
    Private Sub StyleNavigator(ByVal navigator As BindingNavigator,
                               ByVal paths As Boolean, ByVal userCatalogue As Boolean)
        navigator.Dock = DockStyle.Fill
        navigator.AutoSize = False
        navigator.GripStyle = ToolStripGripStyle.Hidden
        navigator.LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow
        navigator.CanOverflow = True
        navigator.Font = New Drawing.Font("Segoe UI", 11.0!)
        navigator.Padding = New Padding(8, 4, 8, 4)
        navigator.Margin = New Padding(0, 3, 0, 3)
        navigator.BackColor = Drawing.Color.White
        For Each item As ToolStripItem In navigator.Items
            item.Font = navigator.Font
            item.Margin = New Padding(3, 0, 3, 0)
            Dim button = TryCast(item, ToolStripButton)
            If button Is Nothing Then Continue For
            button.DisplayStyle = ToolStripItemDisplayStyle.Text
            button.Padding = New Padding(9, 4, 9, 4)
            Select Case button.Name
                Case "BindingNavigatorMoveFirstItem"
                    button.Text = "«"
                    button.ToolTipText = "Primer registro"
                Case "BindingNavigatorMovePreviousItem"
                    button.Text = "‹"
                    button.ToolTipText = "Registro anterior"
                Case "BindingNavigatorMoveNextItem"
                    button.Text = "›"
                    button.ToolTipText = "Registro siguiente"
                Case "BindingNavigatorMoveLastItem"
                    button.Text = "»"
                    button.ToolTipText = "Último registro"
                Case "BindingNavigatorDeleteItem"
                    button.Text = "Eliminar"
                    button.ToolTipText = "Eliminar el registro seleccionado"
                Case "BindingNavigatorAddNewItem"
                    button.Text = "+ Nuevo"
                    button.ToolTipText = "Añadir un registro"
                Case "ToolStripButton1"
                    button.Text = "Guardar"
                    button.ToolTipText = "Guardar los cambios del catálogo"
                ' The second custom button reads "+ Añadir carpeta" for paths, "+ Nueva secuencia"
                ' for other user catalogues and "+ Nuevo" otherwise, and its tooltip drops the
                ' leading plus and space, e.g. "Añadir carpeta".
                Case "ToolStripButton2"
                    button.Text = If(paths, "+ Añadir carpeta",
                                     If(userCatalogue, "+ Nueva secuencia", "+ Nuevo"))
                    button.ToolTipText = button.Text.TrimStart("+"c, " "c)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Counts data rows only, skipping the new-row placeholder, so the badge, cards and empty-state
    ''' drawing agree with each other.
    ''' </summary>
    Private Function RecordCount(ByVal grid As DataGridView) As Integer
        Dim count As Integer = 0
        For Each row As DataGridViewRow In grid.Rows
            If Not row.IsNewRow Then count += 1
        Next
        Return count
    End Function

    ''' <summary>
    ''' Turns a missing or ambiguous control into an InvalidOperationException naming the control,
    ''' instead of a null that would fail later.
    ''' </summary>
    Private Function Find(ByVal window As Form, ByVal name As String) As Control
        Dim found = FindOptional(window, name)
        If found Is Nothing Then
            Throw New InvalidOperationException("No se encuentra el control original del catálogo: " & name)
        End If
        Return found
    End Function

    ''' <summary>
    ''' Searches the whole control tree and accepts only a single match; zero or several matches
    ''' both give Nothing.
    ''' </summary>
    Private Function FindOptional(ByVal window As Form, ByVal name As String) As Control
        Dim matches = window.Controls.Find(name, True)
        Return If(matches.Length = 1, matches(0), Nothing)
    End Function

    ''' <summary>
    ''' Adding to the table takes the control out of its previous parent, and the spans are reset to
    ''' 1 so no span from its old position carries over.
    ''' </summary>
    Private Sub Move(
        ByVal table As TableLayoutPanel, ByVal control As Control, ByVal column As Integer, ByVal row As Integer)
        table.Controls.Add(control, column, row)
        table.SetColumnSpan(control, 1)
        table.SetRowSpan(control, 1)
    End Sub
End Module
