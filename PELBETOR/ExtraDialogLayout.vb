''' <summary>
''' Reorganiza algunas ventanas auxiliares en una cuadrícula ordenada. El formulario se
''' reordena conservando sus controles, enlaces y eventos.
''' </summary>
Friend Module ExtraDialogLayout
    ''' <summary>
    ''' Holds every form that Apply has already rearranged, so a second call on the same form does
    ''' nothing. Only forms whose type matched a handled case are added, and each one is removed
    ''' again when it is disposed.
    ''' </summary>
    Private ReadOnly Applied As New HashSet(Of Form)
    ''' <summary>
    ''' Makes reflection find both public and non-public instance members, so Member can reach
    ''' controls that the form does not expose publicly.
    ''' </summary>
    Private ReadOnly Flags As Reflection.BindingFlags =
        Reflection.BindingFlags.Instance Or
        Reflection.BindingFlags.Public Or
        Reflection.BindingFlags.NonPublic

    ''' <summary>
    ''' Picks the layout by the form's runtime type name. A null, disposed or already processed
    ''' window is ignored. An unknown type exits before it is recorded, so every later call checks
    ''' it again.
    ''' </summary>
    Friend Sub Apply(window As Form)
        If window Is Nothing OrElse window.IsDisposed OrElse Applied.Contains(window) Then Exit Sub
        Select Case window.GetType().Name
            Case "nuevoLogotipo" : ConfigureLogo(window)
            Case "verPatron" : ConfigureReference(window)
            Case "verViscosidad"
                Dim caption = window.Controls.Find("Label5", True)
                ' Only relabels, and only when exactly one unbound "Label5" exists and its trimmed
                ' text is "D..". In every other case the form is left untouched but is still
                ' recorded as applied below.
                If caption.Length = 1 AndAlso caption(0).DataBindings.Count = 0 AndAlso caption(0).Text.Trim() = "D.." Then caption(0).Text = "D:"
            Case "_gestionDatos" : ConfigureManager(window)
            Case Else : Exit Sub
        End Select

        Applied.Add(window)
        ' Removing the form on disposal keeps the set from holding closed windows and lets a new
        ' instance be processed.
        AddHandler window.Disposed, Sub(sender, e) Applied.Remove(DirectCast(sender, Form))
    End Sub

    Private Sub ConfigureManager(window As Form)
        ' El gestor completo aplica su propia presentación.
        ManagerPresentation.Apply(window)
    End Sub

    Private Sub ConfigureLogo(window As Form)
        ' Must run before any control is moved. Controls.Clear further down detaches the original
        ' tree, and pinned contexts keep the bound controls on their current data.
        PinBindings(window)
        ' The lookups run before SuspendLayout, so a missing name (MissingMemberException) or a
        ' wrong type (InvalidCastException) fails with the form still unchanged.
        Dim pathBox = DirectCast(Member(window, "TextBox1"), TextBox)
        Dim choose = DirectCast(Member(window, "Button1"), Button)
        Dim accept = DirectCast(Member(window, "Button2"), Button)
        Dim cancel = DirectCast(Member(window, "Button3"), Button)
        Dim preview = DirectCast(Member(window, "PictureBox1"), PictureBox)

        ' The Finally block resumes layout even if building the frame throws part way.
        window.SuspendLayout()
        Try
            Prepare(window, "PelbeTor · Logotipo de los informes", New Size(900, 620), New Size(820, 580))
            Dim frame = CreateFrame()
            frame.RowCount = 4
            ' The rows are header, selector, preview and buttons. With the 620-px client height
            ' and 14-px top and bottom padding, the preview row gets about 592 − 94 − 86 − 54 =
            ' 358 px.
            frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 94))
            frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 86))
            frame.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
            frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 54))
            frame.Controls.Add(StudioTheme.Header("Configuración / Identidad", "Logotipo de los informes", "Selecciona una imagen y revisa su proporción antes de aplicarla."), 0, 0)

            Dim selector = Grid(2, 1)
            selector.ColumnStyles.Clear()
            selector.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            selector.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150))
            selector.Controls.Add(Field("Archivo seleccionado", pathBox), 0, 0)
            choose.Text = "Elegir…"
            StyleButton(choose)
            selector.Controls.Add(choose, 1, 0)
            ' Set after StyleButton, which would otherwise reset the margin to (4, 8, 4, 0). The
            ' 26-px top margin drops the button below the field's 25-px caption row so it lines up
            ' with the text box.
            choose.Margin = New Padding(8, 26, 0, 8)
            frame.Controls.Add(selector, 0, 1)

            preview.Dock = DockStyle.Fill
            preview.SizeMode = PictureBoxSizeMode.Zoom
            preview.BackColor = Color.White
            preview.Margin = New Padding(12)
            ' A 600×140 wordmark that the paint handler draws only while no image is loaded.
            Dim wordmark = LegacyBranding.CreateWordmark(600, 140)
            AddHandler preview.Paint,
                Sub(sender, e)
                    If preview.Image Is Nothing Then
                        ' The wordmark is centred, with a top offset of at least 12. For an
                        ' 800×300 preview: x = (800−600)\2 = 100, y = max(12, 80) = 80, size
                        ' 600×140. When the preview is narrower than 600, x is 0 and the width
                        ' shrinks to fit, which squeezes the image horizontally.
                        Dim imageBounds = New Rectangle(Math.Max(0, (preview.Width - 600) \ 2), Math.Max(12, (preview.Height - 140) \ 2), Math.Min(600, preview.Width), Math.Min(140, preview.Height))
                        e.Graphics.DrawImage(wordmark, imageBounds)
                    End If
                End Sub
            ' The bitmap lives as long as the paint handler that uses it, so it is released
            ' together with the window.
            AddHandler window.Disposed, Sub(sender, e) wordmark.Dispose()
            Dim previewCard = StudioTheme.Card("Vista previa", "La imagen conserva su relación de aspecto. Se aplica al aceptar.", preview)
            frame.Controls.Add(previewCard, 0, 2)

            Dim buttons = Grid(3, 1)
            buttons.ColumnStyles.Clear()
            buttons.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            buttons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150))
            buttons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150))
            accept.Text = "Aceptar"
            cancel.Text = "Volver"
            StyleButton(accept, True)
            StyleButton(cancel)
            ' Column 0 takes the whole percentage width, pushing the two 150-px buttons to the
            ' right edge with "Volver" before "Aceptar".
            buttons.Controls.Add(cancel, 1, 0)
            buttons.Controls.Add(accept, 2, 0)
            frame.Controls.Add(buttons, 0, 3)

            ' Controls already placed in the frame have moved to it. Whatever is left on the form
            ' is detached here and no longer shown.
            window.Controls.Clear()
            window.Controls.Add(frame)
        Finally
            window.ResumeLayout(True)
        End Try
    End Sub

    Private Sub ConfigureReference(window As Form)
        PinBindings(window)
        Dim pulseGroup = DirectCast(Member(window, "GroupBox1"), GroupBox)
        Dim gradientGroup = DirectCast(Member(window, "GroupBox2"), GroupBox)
        Dim cancel = DirectCast(Member(window, "Button1"), Button)

        window.SuspendLayout()
        Try
            Prepare(window, "PelbeTor · Patrón de referencia", New Size(1000, 730), New Size(950, 730))
            Dim frame = CreateFrame()
            frame.RowCount = 5
            frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 94))
            frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 72))
            frame.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
            frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 140))
            frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 54))
            frame.Controls.Add(StudioTheme.Header("Catálogo / Referencia", "Patrón de difusión", "Consulta los parámetros originales de la referencia seleccionada."), 0, 0)
            ' Field restyles the control and moves it into its own panel, so it leaves its
            ' original container.
            frame.Controls.Add(Field("Nombre del patrón", MemberControl(window, "txtNombre")), 0, 1)

            Dim parameters = Grid(3, 4)
            ' The names and labels are paired by position, so both arrays must keep the same
            ' length and order.
            Dim names = {"txtD", "txtm", "txtr", "txtDe", "txtDem", "txtD1", "txtTemp_patron", "cbxNucleos", "txtGiro", "txtDminBPP"}
            Dim labels = {"D · 10⁻⁹ m²/s", "Pendiente m", "Correlación |r|", "Δ · ms", "δ · ms", "D1 · s", "Temperatura · K", "Núcleo", "Constante γ", "τ BPP · ms"}
            For index = 0 To names.Length - 1
                ' The ten fields fill the 3×4 grid row by row. Index 7 goes to column 1, row 2,
                ' and index 9 sits alone in row 3.
                parameters.Controls.Add(Field(labels(index), MemberControl(window, names(index))), index Mod 3, index \ 3)
            Next
            frame.Controls.Add(StudioTheme.Card("Parámetros del patrón", "", parameters), 0, 2)

            Dim choices = Grid(2, 1)
            ConfigureChoices(pulseGroup, "Secuencia de pulsos", {
                DirectCast(Member(window, "rbPGSE"), RadioButton),
                DirectCast(Member(window, "rbSTEBPP"), RadioButton),
                DirectCast(Member(window, "rbDTSE"), RadioButton),
                DirectCast(Member(window, "rbDTSEBPP"), RadioButton)})
            ConfigureChoices(gradientGroup, "Forma del gradiente", {
                DirectCast(Member(window, "rbRectangular"), RadioButton),
                DirectCast(Member(window, "rbSeno"), RadioButton)})
            choices.Controls.Add(pulseGroup, 0, 0)
            choices.Controls.Add(gradientGroup, 1, 0)
            frame.Controls.Add(choices, 0, 3)

            Dim buttons = Grid(2, 1)
            buttons.ColumnStyles.Clear()
            buttons.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            buttons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150))
            cancel.Text = "Volver"
            ' Made visible explicitly, since it is the dialog's only way back.
            cancel.Visible = True
            StyleButton(cancel)
            cancel.TextImageRelation = TextImageRelation.ImageBeforeText
            buttons.Controls.Add(cancel, 1, 0)
            frame.Controls.Add(buttons, 0, 4)

            window.Controls.Clear()
            window.Controls.Add(frame)
        Finally
            window.ResumeLayout(True)
        End Try
    End Sub

    Private Sub ConfigureChoices(group As GroupBox, title As String, choices As RadioButton())
        ' This also removes the radio buttons from the group. They are re-added inside one table,
        ' so each set still shares a single container and stays mutually exclusive.
        group.Controls.Clear()
        group.MinimumSize = Size.Empty
        group.MaximumSize = Size.Empty
        group.AutoSize = False
        group.Dock = DockStyle.Fill
        group.Margin = New Padding(4)
        StudioTheme.StyleGroup(group, title, "")
        group.Padding = New Padding(12, 10, 12, 8)
        ' Two buttons per row, with ceiling(n/2) rows. Four choices give 2 rows, and two choices
        ' give 1 row.
        Dim table = Grid(2, CInt(Math.Ceiling(choices.Length / 2.0)))
        For index = 0 To choices.Length - 1
            With choices(index)
                .AutoSize = False
                .Dock = DockStyle.Fill
                .Font = New Font("Segoe UI", 11)
                .Margin = New Padding(4, 0, 4, 0)
                table.Controls.Add(choices(index), index Mod 2, index \ 2)
            End With
        Next
        group.Controls.Add(table)
    End Sub

    Private Sub Prepare(window As Form, title As String, client As Size, minimum As Size)
        window.Text = title
        ' Disables automatic scaling so the fixed pixel sizes used throughout stay as written.
        window.AutoScaleMode = AutoScaleMode.None
        window.Font = New Font("Segoe UI", 11)
        window.BackColor = StudioTheme.Background
        window.AutoScroll = False
        window.AutoScrollMinSize = Size.Empty
        ' The minimum applies to the whole window including borders, while the client size below
        ' excludes them.
        window.MinimumSize = minimum
        window.ClientSize = client
    End Sub

    Private Function CreateFrame() As TableLayoutPanel
        Dim frame = Grid(1, 1)
        frame.Name = "ExtraDialogFrame"
        ' Removes the single percentage row that Grid created, so each caller defines its own rows
        ' after setting RowCount.
        frame.RowStyles.Clear()
        frame.Padding = New Padding(20, 14, 20, 14)
        Return frame
    End Function

    Private Function Grid(columns As Integer, rows As Integer) As TableLayoutPanel
        Dim table As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = columns, .RowCount = rows, .Margin = New Padding(0)}
        For column = 0 To columns - 1
            ' Equal shares, for example 33.33% each for three columns.
            table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F / columns))
        Next
        For row = 0 To rows - 1
            table.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F / rows))
        Next
        Return table
    End Function

    Private Function Field(caption As String, control As Control) As Control
        Dim table As TableLayoutPanel = Grid(1, 2)
        table.Margin = New Padding(4, 1, 4, 1)
        table.RowStyles.Clear()
        ' A fixed 25-px caption row, with the rest of the height going to the input.
        table.RowStyles.Add(New RowStyle(SizeType.Absolute, 25))
        table.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        table.Controls.Add(New Label With {.Text = caption, .Dock = DockStyle.Fill, .Font = New Font("Segoe UI", 10.5F), .ForeColor = StudioTheme.Muted, .Margin = New Padding(0), .TextAlign = ContentAlignment.MiddleLeft}, 0, 0)
        StudioTheme.StyleInput(control, False)
        ' Docking is turned off so the SizeChanged handler can place the control itself.
        control.Dock = DockStyle.None
        control.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        Dim box As New Panel With {.Dock = DockStyle.Fill, .Margin = New Padding(0)}
        box.Controls.Add(control)
        AddHandler box.SizeChanged,
            Sub(sender, e)
                ' Keeps the input 32 px high and centred vertically. A 60-px box gives y = 14, and
                ' a box shorter than 32 gives y = 0.
                control.SetBounds(0, Math.Max(0, (box.Height - 32) \ 2), box.Width, 32)
            End Sub
        table.Controls.Add(box, 0, 1)
        Return table
    End Function

    Private Sub StyleButton(button As Button, Optional primary As Boolean = False)
        StudioTheme.StyleButton(button, primary)
        button.Dock = DockStyle.Fill
        ' A minimum height of 36 px keeps buttons readable when their row is tight.
        button.MinimumSize = New Size(0, 36)
        button.Margin = New Padding(4, 8, 4, 0)
    End Sub

    ''' <summary>
    ''' Walks the control tree depth first and pins binding contexts on the way. It descends into
    ''' every container except grids.
    ''' </summary>
    Private Sub PinBindings(parent As Control)
        For Each control As Control In parent.Controls
            If control.DataBindings.Count > 0 OrElse TypeOf control Is ComboBox OrElse TypeOf control Is DataGridView Then
                ' Se fija el contexto de enlace actual en el propio control antes de
                ' reparentarlo, para que conserve sus ligaduras en el diálogo rediseñado.
                control.BindingContext = control.BindingContext
            End If
            ' Las columnas y relaciones de una tabla no son un control secundario acoplable;
            ' la tabla debe moverse entera para mantener vínculos, ordenación y eventos intactos.
            If control.HasChildren AndAlso Not TypeOf control Is DataGridView Then PinBindings(control)
        Next
    End Sub

    Private Function MemberControl(window As Form, name As String) As Control
        Return DirectCast(Member(window, name), Control)
    End Function

    Private Function Member(window As Form, name As String) As Object
        ' Fields are checked before properties, so a field wins when both share the name. If
        ' neither exists, the lookup throws instead of returning Nothing.
        Dim field = window.GetType().GetField(name, Flags)
        If field IsNot Nothing Then Return field.GetValue(window)
        Dim [property] = window.GetType().GetProperty(name, Flags)
        If [property] IsNot Nothing Then Return [property].GetValue(window, Nothing)
        Throw New MissingMemberException(window.GetType().FullName, name)
    End Function
End Module
