''' <summary>
''' Rebuilds two viscosity windows in place: nuevaViscosidad, which must carry btnAceptar and
''' btnVolver, and verViscosidad, which gets a new close button instead. Apply finds the existing
''' controls by name, clears the form, and moves those same controls into a docked TableLayoutPanel
''' of six fixed-height rows. The private helpers handle styling and cell placement, and StudioTheme
''' supplies the colours and control styles. PinBindings must run before any control is moved. The
''' Applied set makes a second call on the same form do nothing, and a Disposed handler removes the
''' form from it.
''' </summary>
Friend Module AuxiliaryDialogLayout
    ''' <summary>
    ''' Forms that have already been rebuilt are kept here; Apply skips them, and an entry is
    ''' removed when its form is disposed.
    ''' </summary>
    Private ReadOnly Applied As New HashSet(Of Form)()

    Friend Sub Apply(ByVal window As Form)
        ' Null, disposed or already rebuilt forms return untouched, and so does any form that is
        ' neither viscosity type.
        If window Is Nothing OrElse window.IsDisposed OrElse Applied.Contains(window) Then Exit Sub
        If TypeOf window Is nuevaViscosidad OrElse TypeOf window Is verViscosidad Then
            Dim creating = TypeOf window Is nuevaViscosidad
            Dim controls As New Dictionary(Of String, Control)()
            For Each name In New String() {"ComboBox1", "txtNombre", "txtA", "txtB", "txtC", "txtD", "txtT_min", "txtT_max",
                                           "Label1", "Label2", "Label3", "Label4", "Label5", "Label6", "Label7", "Label8", "Label9", "Label10",
                                           "GroupBox1", "GroupBox2", "GroupBox3", "rbtBd", "rbtBn", "pcbE1", "pcbE2", "pcbE3"}
                ' Find searches nested containers too, so controls inside group boxes are found;
                ' requiring exactly one match makes a missing or duplicated name throw before
                ' anything has been moved.
                Dim matches = window.Controls.Find(name, True)
                If matches.Length <> 1 Then Throw New InvalidOperationException("No se encuentra el control de viscosidad: " & name)
                controls.Add(name, matches(0))
            Next
            ' Only the creating window needs these buttons; the viewing window gets a new close
            ' button further down.
            If creating Then
                For Each name In New String() {"btnAceptar", "btnVolver"}
                    Dim matches = window.Controls.Find(name, True)
                    If matches.Length <> 1 Then Throw New InvalidOperationException("No se encuentra la acción de viscosidad: " & name)
                    controls.Add(name, matches(0))
                Next
            End If
            ' A control without its own BindingContext inherits its parent's; pinning it here,
            ' before Clear and re-parenting, keeps bindings and combo box lists on the form's
            ' context once the controls sit in new panels.
            PinBindings(window)
            ' The Finally resumes layout even if a cast or lookup throws partway through the
            ' rebuild.
            window.SuspendLayout()
            Try
                ' Scaling is off so the fixed pixel sizes below (row heights, 34 px fields, 130x40
                ' buttons) are used as written.
                window.AutoScaleMode = AutoScaleMode.None
                window.Font = New Font("Segoe UI", 11.0!)
                window.BackColor = StudioTheme.Background

                ' ── Marco principal: seis filas apiladas.
                Dim frame = New TableLayoutPanel With {.Name = "AuxiliaryViscosityFrame", .Dock = DockStyle.Top, .Height = 532,
                                                       .ColumnCount = 1, .RowCount = 6, .Padding = New Padding(16), .Margin = New Padding(0),
                                                       .BackColor = StudioTheme.Background}
                frame.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
                ' The rows add up to 490 px, plus 16 px padding top and bottom gives 522, which
                ' fits inside the frame's fixed 532 px height.
                For Each rowHeight As Single In New Single() {44.0!, 44.0!, 92.0!, 180.0!, 70.0!, 60.0!}
                    frame.RowStyles.Add(New RowStyle(SizeType.Absolute, rowHeight))
                Next

                Put(frame, EntryRow(CType(controls("Label10"), Label), controls("ComboBox1")), 0, 0)
                Put(frame, EntryRow(CType(controls("Label1"), Label), controls("txtNombre")), 0, 1)

                ' ── Método de cálculo: las dos opciones una junto a otra.
                Dim methodGroup = CType(controls("GroupBox3"), GroupBox)
                ' After the clear, both radio buttons end up together inside methodRow in this
                ' group, so they share one container and checking one unchecks the other.
                ResetGroup(methodGroup)
                Dim methodRow = Grid(2, 1)
                For Each name As String In New String() {"rbtBn", "rbtBd"}
                    Dim radio = CType(controls(name), RadioButton)
                    radio.Font = New Font("Segoe UI", 11.0!)
                    radio.ForeColor = StudioTheme.Ink
                    radio.AutoSize = False
                    radio.TextAlign = ContentAlignment.MiddleLeft
                    radio.CheckAlign = ContentAlignment.MiddleLeft
                    ' rbtBn goes in column 0 and rbtBd in column 1.
                    Put(methodRow, radio, If(name = "rbtBn", 0, 1), 0)
                Next
                methodGroup.Controls.Add(methodRow)
                Put(frame, methodGroup, 0, 2)

                ' ── Parámetros y rango térmico: agrupados como un conjunto.
                Dim dataRow = Grid(2, 1)
                Dim dataGroup = CType(controls("GroupBox1"), GroupBox)
                ResetGroup(dataGroup)
                ' Caption columns are a fixed 30 px, and the two input columns split the remaining
                ' width equally.
                Dim coefficients = New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 4, .RowCount = 2, .Margin = New Padding(0)}
                coefficients.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 30.0!))
                coefficients.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
                coefficients.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 30.0!))
                coefficients.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
                coefficients.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0!))
                coefficients.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0!))
                ' Each entry holds caption name, input name, caption column and caption row, and
                ' the input goes one column to the right; for example {"Label4","txtC","2","0"}
                ' puts Label4 at column 2 row 0 and txtC at column 3 row 0, so A and C share the
                ' top row and B and D the bottom.
                For Each item As String() In New String()() {New String() {"Label2", "txtA", "0", "0"}, New String() {"Label3", "txtB", "0", "1"},
                                                             New String() {"Label4", "txtC", "2", "0"}, New String() {"Label5", "txtD", "2", "1"}}
                    Dim item_captionColumn = Integer.Parse(item(2))
                    Dim item_captionRow = Integer.Parse(item(3))
                    StyleCaption(CType(controls(item(0)), Label))
                    Put(coefficients, controls(item(0)), item_captionColumn, item_captionRow)
                    Put(coefficients, InputHost(controls(item(1)), True), item_captionColumn + 1, item_captionRow)
                Next
                dataGroup.Controls.Add(coefficients)
                Put(dataRow, dataGroup, 0, 0)

                Dim temperatureGroup = CType(controls("GroupBox2"), GroupBox)
                ResetGroup(temperatureGroup)
                Dim limits = New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 3, .RowCount = 2, .Margin = New Padding(0)}
                ' Column 0 holds the first caption, column 1 the text box, and the fixed 24 px
                ' column 2 holds the second label of each row (Label9 or Label8).
                limits.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 58.0!))
                limits.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 42.0!))
                limits.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 24.0!))
                limits.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0!))
                limits.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0!))
                ' Al crear, el máximo va en la primera fila; al consultar, el mínimo.
                Dim maximumInput = If(creating, "txtT_max", "txtT_min")
                Dim minimumInput = If(creating, "txtT_min", "txtT_max")
                For Each item As String() In New String()() {New String() {"Label6", maximumInput, "Label9", "0"}, New String() {"Label7", minimumInput, "Label8", "1"}}
                    Dim item_captionRow = Integer.Parse(item(3))
                    StyleCaption(CType(controls(item(0)), Label))
                    StyleCaption(CType(controls(item(2)), Label))
                    Put(limits, controls(item(0)), 0, item_captionRow)
                    Put(limits, InputHost(controls(item(1)), True), 1, item_captionRow)
                    Put(limits, controls(item(2)), 2, item_captionRow)
                Next
                temperatureGroup.Controls.Add(limits)
                Put(dataRow, temperatureGroup, 1, 0)
                Put(frame, dataRow, 0, 3)

                ' ── Ecuación: tres imágenes dentro de un panel blanco.
                Dim equationPanel = New Panel With {.Name = "AuxiliaryViscosityEquation", .Dock = DockStyle.Fill,
                                                    .BackColor = Color.White, .Padding = New Padding(12, 5, 12, 5),
                                                    .Margin = New Padding(4)}
                ' All three pictures are docked Fill in the same panel and use Zoom, so each one
                ' scales to the panel while keeping its aspect ratio.
                For Each name As String In New String() {"pcbE3", "pcbE2", "pcbE1"}
                    Dim glyph = CType(controls(name), PictureBox)
                    glyph.Dock = DockStyle.Fill
                    glyph.SizeMode = PictureBoxSizeMode.Zoom
                    glyph.Margin = New Padding(0)
                    equationPanel.Controls.Add(glyph)
                Next
                Put(frame, equationPanel, 0, 4)

                ' ── Acciones:
                '     • Crear aporta dos salidas (Volver y Aceptar).
                '     • Consultar tiene un único botón nuevo, sin peso primario,
                '       que cierra la ventana.
                Dim actions = New FlowLayoutPanel With {.Name = "AuxiliaryViscosityFooter", .Dock = DockStyle.Fill,
                                                        .FlowDirection = FlowDirection.RightToLeft, .WrapContents = False,
                                                        .Padding = New Padding(0, 6, 0, 0), .Margin = New Padding(0)}
                If creating Then
                    Dim cancel = CType(controls("btnVolver"), Button)
                    Dim confirm = CType(controls("btnAceptar"), Button)
                    FooterButton(cancel, False) : FooterButton(confirm, True)
                    ' The footer flows right to left, so the control added first sits at the right
                    ' edge: Volver is rightmost, and Aceptar is to its left.
                    actions.Controls.Add(cancel) : actions.Controls.Add(confirm)
                Else
                    Dim close = New Button With {.Name = "AuxiliaryViscosityCloseButton", .Text = "Volver"}
                    ' The new button is styled as non-primary, and its click closes the form
                    ' directly.
                    FooterButton(close, False) : AddHandler close.Click, Sub() window.Close()
                    actions.Controls.Add(close)
                End If
                Put(frame, actions, 0, 5)

                ' Clear detaches whatever is still directly on the form; the reused controls are
                ' not affected because they already have new parents inside frame.
                window.Controls.Clear()
                window.Controls.Add(frame)
                Dim working_area = Screen.FromControl(window).WorkingArea
                ' Width is working area minus 64, clamped to 600..820, and height is working area
                ' minus 100, clamped to 400..550; a 1366x728 area gives 820x550, and a 640x480
                ' area gives 600x400.
                window.ClientSize = New Size(Math.Min(820, Math.Max(600, working_area.Width - 64)),
                                             Math.Min(550, Math.Max(400, working_area.Height - 100)))
                ' Minimum is 700x480, reduced so that it never exceeds the working area minus 32
                ' horizontally and minus 64 vertically.
                window.MinimumSize = New Size(Math.Min(700, working_area.Width - 32), Math.Min(480, working_area.Height - 64))
                window.AutoScroll = True
                ' The minimum scroll height equals the frame's 532 px, so a shorter client area
                ' scrolls vertically; a width of 0 requires no horizontal scrolling.
                window.AutoScrollMinSize = New Size(0, frame.Height)
                ' The form is registered only after the rebuild succeeds; if anything earlier
                ' throws, the form is not recorded.
                Applied.Add(window)
                AddHandler window.Disposed, Sub(sender, e) Applied.Remove(DirectCast(sender, Form))
            Finally
                window.ResumeLayout(True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Empties the group and lifts its size limits, then restyles it through StudioTheme with its
    ''' own caption; the padding and bold font are set afterwards, so they win over anything
    ''' StyleGroup set.
    ''' </summary>
    Private Sub ResetGroup(ByVal group As GroupBox)
        group.Controls.Clear()
        group.MinimumSize = Size.Empty
        group.MaximumSize = Size.Empty
        group.AutoSize = False
        StudioTheme.StyleGroup(group, group.Text, "")
        group.Padding = New Padding(12, 12, 12, 12)
        group.Font = New Font("Segoe UI", 12.0!, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Builds a grid of equal percentage cells; for example, Grid(2, 1) gives two 50% columns and
    ''' one 100% row.
    ''' </summary>
    Private Function Grid(ByVal columns As Integer, ByVal rows As Integer) As TableLayoutPanel
        Dim panel = New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = columns,
                                               .RowCount = rows, .Margin = New Padding(0),
                                               .Font = New Font("Segoe UI", 11.0!)}
        For column = 0 To columns - 1 : panel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0! / columns)) : Next
        For row = 0 To rows - 1 : panel.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0! / rows)) : Next
        Return panel
    End Function

    ''' <summary>
    ''' A fixed 202 px caption column with the input host taking the rest; the host's margin is
    ''' narrowed to horizontal only after Put has set 4 px on all sides.
    ''' </summary>
    Private Function EntryRow(ByVal caption As Label, ByVal input As Control) As Control
        Dim row = New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 1, .Margin = New Padding(4)}
        row.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 202.0!))
        row.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        row.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        StyleCaption(caption) : Put(row, caption, 0, 0)
        Dim host = InputHost(input, False) : Put(row, host, 1, 0)
        host.Margin = New Padding(4, 0, 4, 0)
        Return row
    End Function

    ' Los campos se centran verticalmente en la celda con una altura fija
    ' de 34 píxeles; se reutiliza el control original.
    Private Function InputHost(ByVal input As Control, ByVal numeric As Boolean) As Control
        Dim host = New Panel With {.Dock = DockStyle.Fill, .Margin = New Padding(4)}
        StudioTheme.StyleInput(input, False)
        Dim field = TryCast(input, System.Windows.Forms.TextBox)
        ' AutoSize is turned off so the text box accepts the fixed 34 px height; numeric fields
        ' are centred.
        If field IsNot Nothing Then field.AutoSize = False : field.TextAlign = If(numeric, HorizontalAlignment.Center, HorizontalAlignment.Left)
        input.Dock = DockStyle.None : input.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        ' Only text boxes get the 34 px minimum height; other inputs such as the combo box keep
        ' none.
        input.MinimumSize = New Size(0, If(TypeOf input Is System.Windows.Forms.TextBox, 34, 0))
        input.MaximumSize = Size.Empty
        host.Controls.Add(input)
        ' Centres the field vertically at 34 px; a 44 px host gives a top of (44-34)\2 = 5, and a
        ' host shorter than 34 px clamps the top to 0. It runs on host resize and on font changes.
        Dim reposition = New EventHandler(Sub() input.SetBounds(0, Math.Max(0, (host.ClientSize.Height - 34) \ 2), host.ClientSize.Width, 34))
        AddHandler host.SizeChanged, reposition : AddHandler input.FontChanged, reposition
        Return host
    End Function

    ''' <summary>
    ''' Fixed 130x40 size, with an 8 px gap on the left to separate the buttons as they flow.
    ''' </summary>
    Private Sub FooterButton(ByVal button As Button, ByVal primary As Boolean)
        StudioTheme.StyleButton(button, primary)
        button.AutoSize = False : button.MinimumSize = New Size(130, 40) : button.Size = New Size(130, 40)
        button.Margin = New Padding(8, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Trimming and the text itself are drawn by DrawCaption on each Paint, over whatever the label
    ''' has already painted.
    ''' </summary>
    Private Sub StyleCaption(ByVal caption As Label)
        caption.AutoSize = False : caption.Font = New Font("Segoe UI", 10.5!, FontStyle.Regular)
        caption.ForeColor = StudioTheme.Ink : caption.TextAlign = ContentAlignment.MiddleLeft
        caption.AutoEllipsis = True : AddHandler caption.Paint, AddressOf DrawCaption
    End Sub

    ' Al pintar, los puntos suspensivos finales del texto se sustituyen
    ' por dos puntos.
    Private Sub DrawCaption(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim caption = CType(sender, Label)
        ' Removes a trailing run of two or more dots and then adds a colon; "Nombre..." becomes
        ' "Nombre:", while text ending in a single dot or no dot is drawn unchanged.
        Dim text = System.Text.RegularExpressions.Regex.Replace(caption.Text.Trim(), "\.{2,}$", "").Trim()
        If text <> caption.Text.Trim() Then text &= ":"
        ' The label is wiped with the parent's colour, or with white when there is no parent or
        ' the parent is transparent, before the text is redrawn.
        Dim background = If(caption.Parent IsNot Nothing, caption.Parent.BackColor, Color.White)
        If background = Color.Transparent Then background = Color.White
        e.Graphics.Clear(background)
        Using brush = New SolidBrush(caption.ForeColor),
            format = New StringFormat() With {.LineAlignment = StringAlignment.Center, .Alignment = StringAlignment.Near,
                                              .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap}
            ' Single line, vertically centred, with an ellipsis when the text is wider than the
            ' label.
            e.Graphics.DrawString(text, caption.Font, brush, New RectangleF(0, 0, caption.ClientSize.Width, caption.ClientSize.Height), format)
        End Using
    End Sub

    ''' <summary>
    ''' Forces Fill, a 4 px margin and a 1x1 span; callers that want another margin set it after
    ''' calling Put.
    ''' </summary>
    Private Sub Put(ByVal table As TableLayoutPanel, ByVal control As Control, ByVal column As Integer, ByVal row As Integer)
        control.Dock = DockStyle.Fill
        control.Margin = New Padding(4)
        table.Controls.Add(control, column, row)
        table.SetColumnSpan(control, 1)
        table.SetRowSpan(control, 1)
    End Sub

    ' Fija el BindingContext heredado de los controles enlazados y de las
    ' listas desplegables antes de moverlos al nuevo marco.
    Private Sub PinBindings(ByVal parent As Control)
        For Each child As Control In parent.Controls
            ' Reading the property returns the inherited context, and assigning it back stores
            ' that context on the control itself.
            If child.DataBindings.Count > 0 OrElse TypeOf child Is ComboBox Then child.BindingContext = child.BindingContext
            ' No se recorren los hijos de rejillas ni de gráficos.
            If child.HasChildren AndAlso TypeOf child IsNot DataGridView AndAlso TypeOf child IsNot ModernPlotControl Then PinBindings(child)
        Next
    End Sub
End Module
