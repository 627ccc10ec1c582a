' Applies one shared look to Windows Forms windows: a fixed colour palette, builders for header
' blocks and cards, and routines that style inputs, buttons, grids, tab controls and group boxes.
' ApplyWindow walks a form's control tree and sends each control to the routine for its type, and
' those routines can also be called directly on single controls. Group boxes, grids and tab
' controls get paint, format and resize handlers that are attached only once per control;
' module-level sets and a dictionary track this, and each entry is removed when its control is
' disposed. String tags beginning "studio:" let a control opt into or out of a given treatment.
' RoundedPath supplies the rounded outlines used by every custom painter here.
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.Text.RegularExpressions

Module StudioTheme

    ''' <summary>
    ''' Palette shared by all builders and painters below; buttons are recognised as primary by
    ''' comparing their BackColor with Accent, so changing Accent also changes which existing
    ''' buttons count as primary.
    ''' </summary>
    Friend ReadOnly Ink As Color = Color.FromArgb(28, 46, 65)
    Friend ReadOnly Muted As Color = Color.FromArgb(80, 99, 119)
    Friend ReadOnly Accent As Color = Color.FromArgb(0, 124, 137)
    Friend ReadOnly Background As Color = Color.FromArgb(242, 246, 250)
    Friend ReadOnly BorderColor As Color = Color.FromArgb(220, 229, 238)
    Friend ReadOnly SoftAccent As Color = Color.FromArgb(228, 244, 245)
    Friend ReadOnly BorderStrong As Color = Color.FromArgb(150, 169, 189)
    Friend ReadOnly AccentDim As Color = Color.FromArgb(102, 172, 180)
    ''' <summary>
    ''' Controls that already carry this module's handlers, so restyling the same control never
    ''' hooks an event twice.
    ''' </summary>
    Private ReadOnly StyledGrids As New HashSet(Of DataGridView)()
    Private ReadOnly StyledTabs As New HashSet(Of TabControl)()
    ''' <summary>
    ''' Tab controls whose width fitting is currently running, used as a re-entry guard in
    ''' FitTabWidths.
    ''' </summary>
    Private ReadOnly ResizingTabs As New HashSet(Of TabControl)()
    ''' <summary>
    ''' Subtitle text per styled group box, read by PaintGroup on every repaint.
    ''' </summary>
    Private ReadOnly GroupSubtitles As New Dictionary(Of GroupBox, String)()

    ''' <summary>
    ''' Returns a panel stacking an upper-cased kicker, a large title and a one-line subtitle that
    ''' ends in an ellipsis when it runs too long.
    ''' </summary>
    Friend Function Header(kicker As String, title As String, subtitle As String) As Control
        Dim shell As New Panel With {
            .Dock = DockStyle.Fill,
            .BackColor = Background,
            .Padding = New Padding(4, 0, 4, 0),
            .Margin = New Padding(0),
            .Height = 84
        }
        Dim kickerLabel As New Label With {
            .Text = kicker.ToUpperInvariant(),
            .Dock = DockStyle.Top,
            .Height = 20,
            .Font = New Font("Segoe UI", 10.5F, FontStyle.Bold),
            .ForeColor = Accent,
            .Tag = "studio:kicker",
            .TextAlign = ContentAlignment.MiddleLeft
        }
        Dim titleLabel As New Label With {
            .Text = title,
            .Dock = DockStyle.Top,
            .Height = 42,
            .Font = New Font("Segoe UI", 23.0F, FontStyle.Bold),
            .ForeColor = Ink,
            .Tag = "studio:title",
            .TextAlign = ContentAlignment.MiddleLeft
        }
        Dim subtitleLabel As New Label With {
            .Text = subtitle,
            .Dock = DockStyle.Top,
            .Height = 28,
            .Font = New Font("Segoe UI", 11.0F),
            .ForeColor = Muted,
            .Tag = "studio:subtitle",
            .AutoEllipsis = True,
            .TextAlign = ContentAlignment.MiddleLeft
        }
        ' Top-docked controls are laid out from the last one added, so adding them in reverse puts
        ' the kicker above the title and the title above the subtitle.
        shell.Controls.Add(subtitleLabel)
        shell.Controls.Add(titleLabel)
        shell.Controls.Add(kickerLabel)
        Return shell
    End Function

    ''' <summary>
    ''' Wraps an optional body control in a white bordered panel, with an optional title and
    ''' subtitle band above it.
    ''' </summary>
    Friend Function Card(title As String, subtitle As String, bodyControl As Control) As Panel
        Dim cardPanel As New StudioCardPanel With {
            .Dock = DockStyle.Fill,
            .Margin = New Padding(5),
            .Padding = New Padding(14)
        }
        ' The fill body is added before the top band so the band is docked first and the body
        ' takes only the space left below it.
        If bodyControl IsNot Nothing Then
            bodyControl.Dock = DockStyle.Fill
            bodyControl.Margin = New Padding(0)
            cardPanel.Controls.Add(bodyControl)
        End If
        ' The band is built when either text is present; with no subtitle it is 38 pixels high,
        ' leaving 8 pixels below the 30-pixel title row, otherwise 64.
        If Not String.IsNullOrWhiteSpace(title) OrElse Not String.IsNullOrWhiteSpace(subtitle) Then
            Dim top As New TableLayoutPanel With {
                .Dock = DockStyle.Top,
                .Height = If(String.IsNullOrWhiteSpace(subtitle), 38, 64),
                .ColumnCount = 1,
                .RowCount = 2,
                .Margin = New Padding(0)
            }
            top.RowStyles.Add(New RowStyle(SizeType.Absolute, 30.0F))
            top.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
            top.Controls.Add(New Label With {
                .Text = title,
                .Dock = DockStyle.Fill,
                .Font = New Font("Segoe UI", 12.0F, FontStyle.Bold),
                .ForeColor = Ink,
                .Tag = "studio:card-title",
                .TextAlign = ContentAlignment.MiddleLeft,
                .AutoEllipsis = True
            }, 0, 0)
            top.Controls.Add(New Label With {
                .Text = subtitle,
                .Dock = DockStyle.Fill,
                .Font = New Font("Segoe UI", 10.5F),
                .ForeColor = Muted,
                .Tag = "studio:card-subtitle",
                .TextAlign = ContentAlignment.MiddleLeft,
                .AutoEllipsis = True
            }, 0, 1)
            cardPanel.Controls.Add(top)
        End If
        Return cardPanel
    End Function

    ''' <summary>
    ''' Stores the subtitle and hooks custom painting once per group; later calls only replace the
    ''' stored subtitle and repaint.
    ''' </summary>
    Friend Sub StyleGroup(group As GroupBox, title As String, Optional subtitle As String = "")
        group.Text = title
        group.BackColor = Color.White
        group.ForeColor = Ink
        group.Font = New Font("Segoe UI", 12.0F, FontStyle.Bold)
        ' The top padding grows from 12 to 32 when a subtitle will be drawn under the title.
        group.Padding = New Padding(14, If(String.IsNullOrEmpty(subtitle), 12, 32), 14, 14)
        If GroupSubtitles.ContainsKey(group) Then
            GroupSubtitles(group) = subtitle
        Else
            GroupSubtitles.Add(group, subtitle)
            AddHandler group.Paint, AddressOf PaintGroup
            ' Removing the entry on dispose keeps the dictionary from holding groups that are
            ' gone.
            AddHandler group.Disposed, Sub(s, e) GroupSubtitles.Remove(CType(s, GroupBox))
        End If
        group.Invalidate()
    End Sub

    ''' <summary>
    ''' Paints the group as a white rounded card with a border, then draws the title and, when one
    ''' is stored, the subtitle at fixed offsets.
    ''' </summary>
    Private Sub PaintGroup(sender As Object, e As PaintEventArgs)
        Dim group = CType(sender, GroupBox)
        ' The half-pixel offset keeps the one-pixel border crisp, and the minimum of 1 keeps the
        ' path valid for very small boxes.
        Dim bounds As New RectangleF(0.5F, 0.5F, Math.Max(1.0F, group.Width - 1.5F), Math.Max(1.0F, group.Height - 1.5F))

        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        Using path = RoundedPath(bounds, 10.0F)
            Using fill As New SolidBrush(Color.White), pen As New Pen(BorderColor)
                e.Graphics.FillPath(fill, path)
                e.Graphics.DrawPath(pen, path)
            End Using
        End Using

        ' Any caption starting with this phrase, in any case, is shortened to the bare phrase.
        Dim title = group.Text
        If title.StartsWith("Forma del gradiente", StringComparison.OrdinalIgnoreCase) Then
            title = "Forma del gradiente"
        End If
        ' Captions mentioning an iteration count are reordered to put the number first and are
        ' centred. For example, "Iteraciones: 250 (máx)" gives group 1 "250" and group 2 " (máx)",
        ' so "250 iteraciones (máx)" is drawn; any text before the word is dropped.
        Dim heroMatch = Regex.Match(title, "(?:iteraciones\s*(?:es)?\s*:?)\s*(\d+)(.*)$", RegexOptions.IgnoreCase)
        If heroMatch.Success Then
            title = heroMatch.Groups(1).Value & " iteraciones" & heroMatch.Groups(2).Value
        End If
        Using titleBrush As New SolidBrush(Ink)
            Using format As New StringFormat With {
                .Alignment = If(heroMatch.Success, StringAlignment.Center, StringAlignment.Near),
                .LineAlignment = StringAlignment.Center,
                .Trimming = StringTrimming.EllipsisCharacter,
                .FormatFlags = StringFormatFlags.NoWrap
            }
                e.Graphics.DrawString(title, group.Font, titleBrush, New RectangleF(15.0F, 8.0F, Math.Max(1, group.Width - 30), 28.0F), format)
            End Using
        End Using

        ' Groups with no entry or an empty subtitle show only the title.
        Dim subtitle As String = Nothing
        If GroupSubtitles.TryGetValue(group, subtitle) AndAlso Not String.IsNullOrEmpty(subtitle) Then
            Using font As New Font("Segoe UI", 10.5F), brush As New SolidBrush(Muted)
                e.Graphics.DrawString(subtitle, font, brush, New RectangleF(15.0F, 36.0F, Math.Max(1, group.Width - 30), 24.0F))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The largest size, from the base font's down to minimumSize in half points, at which the
    ''' text fits the width on one line; minimumSize when none fits.
    ''' </summary>
    Friend Function FitFont(text As String, baseFont As Font, width As Integer, minimumSize As Single) As Font
        ' Steps down from the base size in half points; each candidate font is disposed after it
        ' is measured. With base 12 and minimum 9, text first fitting at 10.5 exits after testing
        ' 12, 11.5, 11 and 10.5.
        Dim size = baseFont.Size
        ' The minimum size itself is never measured: once size reaches it, the loop ends and the
        ' minimum is returned whether or not the text fits.
        Do While size > minimumSize
            Using candidate As New Font(baseFont.FontFamily, size, baseFont.Style)
                If TextRenderer.MeasureText(text, candidate).Width <= width Then Exit Do
            End Using
            size -= 0.5F
        Loop
        ' Math.Max covers a minimum that is not a half-point step below the base, or a base
        ' already below the minimum; the caller owns and must dispose the returned font.
        Return New Font(baseFont.FontFamily, Math.Max(size, minimumSize), baseFont.Style)
    End Function

    ''' <summary>
    ''' readOnlyValue lets the caller force the read-only tint on a box that is still editable.
    ''' </summary>
    Friend Sub StyleInput(control As Control, Optional readOnlyValue As Boolean = False)
        ' Metric-tagged controls keep their own font and only take the accent colour; metric text
        ' boxes become borderless and get a height of the font plus 6 pixels.
        If String.Equals(TryCast(control.Tag, String), "studio:metric", StringComparison.Ordinal) Then
            control.ForeColor = Accent
            Dim metricBox = TryCast(control, TextBox)
            If metricBox IsNot Nothing Then
                metricBox.AutoSize = False
                metricBox.MinimumSize = New Size(0, metricBox.Font.Height + 6)
                metricBox.BorderStyle = BorderStyle.None
                metricBox.BackColor = Color.White
            End If
            Return
        End If

        control.Font = New Font("Segoe UI", 11.5F)
        control.ForeColor = Ink
        Dim box = TryCast(control, TextBox)
        If box IsNot Nothing Then
            box.AutoSize = False
            box.BorderStyle = BorderStyle.FixedSingle
            ' Single-line boxes get at least 30 pixels of height; multiline boxes have no minimum.
            box.MinimumSize = New Size(0, If(box.Multiline, 0, 30))
            box.BackColor = If(box.ReadOnly OrElse readOnlyValue, Color.FromArgb(246, 249, 252), Color.White)
            Dim numericValue As Double
            ' Centring is decided from the text present at styling time: a box holding "3,5" under
            ' a comma-decimal culture is centred, while an empty box stays left-aligned even if
            ' numbers are typed later.
            If Not box.Multiline AndAlso Double.TryParse(box.Text, NumberStyles.Float, CultureInfo.CurrentCulture, numericValue) Then
                box.TextAlign = HorizontalAlignment.Center
            End If
        ElseIf TypeOf control Is ComboBox Then
            ' Mono paints no border round a flat combo, so a white one on a white card only shows its
            ' arrow; there the standard style keeps the box visible.
            CType(control, ComboBox).FlatStyle = If(RunsOnMono, FlatStyle.Standard, FlatStyle.Flat)
            control.BackColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' Sets the window background and restyles the whole control tree; it can be called again after
    ''' new controls are added.
    ''' </summary>
    Friend Sub ApplyWindow(window As Form)
        window.BackColor = Background
        ' An owned window inherits the owner's marker text in its title, and the Contains check on
        ' its own title stops repeated calls from appending the suffix twice.
        If window.Owner IsNot Nothing AndAlso window.Owner.Text.Contains("DATOS SINTÉTICOS") AndAlso Not window.Text.Contains("DATOS SINTÉTICOS") Then
            window.Text += " · DATOS SINTÉTICOS · Revisión visual"
        End If
        ApplyChildren(window)
    End Sub

    ''' <summary>
    ''' Recursively styles children; each control gets only the first branch that matches its type.
    ''' </summary>
    Private Sub ApplyChildren(parent As Control)
        For Each control As Control In parent.Controls
            If TypeOf control Is DataGridView Then
                StyleGrid(CType(control, DataGridView))
            ElseIf TypeOf control Is TextBox OrElse TypeOf control Is ComboBox Then
                StyleInput(control)
            ElseIf TypeOf control Is Button Then
                Dim button = CType(control, Button)
                ' A button counts as primary if it is tagged that way or already has the accent
                ' background, which keeps primary buttons primary across repeated passes.
                Dim primary = button.BackColor.ToArgb() = Accent.ToArgb() OrElse String.Equals(TryCast(button.Tag, String), "studio:primary", StringComparison.Ordinal)
                ' Workspace navigation buttons are skipped because WrapTabs manages their selected
                ' colours, and restyling would reset them.
                If Not String.Equals(TryCast(button.Tag, String), "studio:workspace-nav", StringComparison.Ordinal) Then
                    StyleButton(button, primary)
                End If
            ElseIf TypeOf control Is TabControl Then
                StyleTabs(CType(control, TabControl))
            ElseIf TypeOf control Is ToolStrip Then
                With CType(control, ToolStrip)
                    .BackColor = Color.White
                    .ForeColor = Ink
                    .Font = New Font("Segoe UI", 11.5F)
                    .GripStyle = ToolStripGripStyle.Hidden
                End With
            ElseIf TypeOf control Is Label AndAlso control.Font.Size < 10.5F AndAlso Not Convert.ToString(control.Tag).StartsWith("studio:", StringComparison.Ordinal) Then
                control.Font = New Font("Segoe UI", 10.5F)
                control.ForeColor = Ink
            End If
            ' Grids and plot controls are styled as one unit; the controls inside them are not
            ' visited.
            If control.HasChildren AndAlso Not TypeOf control Is DataGridView AndAlso Not TypeOf control Is ModernPlotControl Then
                ApplyChildren(control)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Primary buttons are filled with the accent colour and have no border; others are white with
    ''' a thin border, and both get darker hover and press shades.
    ''' </summary>
    Friend Sub StyleButton(button As Button, Optional primary As Boolean = False)
        button.FlatStyle = FlatStyle.Flat
        button.FlatAppearance.BorderSize = If(primary, 0, 1)
        button.FlatAppearance.BorderColor = BorderColor
        button.UseVisualStyleBackColor = False
        button.BackColor = If(primary, Accent, Color.White)
        button.ForeColor = If(primary, Color.White, Ink)
        button.Font = New Font("Segoe UI", 11.5F, FontStyle.Bold)
        button.Padding = New Padding(10, 2, 10, 2)
        button.Cursor = Cursors.Hand
        button.MinimumSize = New Size(0, 36)
        button.FlatAppearance.MouseOverBackColor = If(primary, Color.FromArgb(0, 104, 118), SoftAccent)
        button.FlatAppearance.MouseDownBackColor = If(primary, Color.FromArgb(0, 89, 102), Color.FromArgb(211, 232, 235))
    End Sub

    ''' <summary>
    ''' Restyles the grid and its rows; existing rows are resized here, and new rows take the height
    ''' from RowTemplate.
    ''' </summary>
    Friend Sub StyleGrid(grid As DataGridView)
        grid.BackgroundColor = Color.White
        grid.BorderStyle = BorderStyle.None
        grid.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
        grid.GridColor = Color.FromArgb(235, 240, 245)
        grid.EnableHeadersVisualStyles = False
        grid.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
        grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        grid.ColumnHeadersHeight = 44
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(236, 242, 247)
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Ink
        grid.ColumnHeadersDefaultCellStyle.SelectionBackColor = Color.FromArgb(236, 242, 247)
        grid.ColumnHeadersDefaultCellStyle.SelectionForeColor = Ink
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 10.5F, FontStyle.Bold)
        grid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        grid.DefaultCellStyle.Font = New Font("Segoe UI", 11.0F)
        grid.DefaultCellStyle.BackColor = Color.White
        grid.DefaultCellStyle.ForeColor = Ink
        grid.DefaultCellStyle.SelectionBackColor = SoftAccent
        grid.DefaultCellStyle.SelectionForeColor = Ink
        grid.DefaultCellStyle.Padding = New Padding(6, 3, 6, 3)
        grid.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(249, 251, 253)
        grid.RowHeadersWidth = 28
        grid.RowTemplate.Height = 36
        For Each row As DataGridViewRow In grid.Rows
            row.Height = 36
        Next

        ' HashSet.Add returns False for a grid styled before, so handlers are attached only on the
        ' first call.
        If StyledGrids.Add(grid) Then
            AddHandler grid.CellFormatting, AddressOf FormatGridValue
            AddHandler grid.EditingControlShowing, AddressOf ShowExactEditingValue
            AddHandler grid.Disposed, Sub(s, e) StyledGrids.Remove(CType(s, DataGridView))
        End If
    End Sub

    ''' <summary>
    ''' Shows Double and Single cells centred with six significant digits in the current culture,
    ''' changing only the displayed text and not the cell value.
    ''' </summary>
    Private Sub FormatGridValue(sender As Object, e As DataGridViewCellFormattingEventArgs)
        If e.Value Is Nothing OrElse e.Value Is DBNull.Value Then Return
        If TypeOf e.Value Is Double Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' For example, 3.14159265 shows as "3.14159" and 1234567.0 as "1.23457E+06".
            e.Value = CDbl(e.Value).ToString("G6", CultureInfo.CurrentCulture)
            e.FormattingApplied = True
        ElseIf TypeOf e.Value Is Single Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            e.Value = CSng(e.Value).ToString("G6", CultureInfo.CurrentCulture)
            e.FormattingApplied = True
        End If
    End Sub

    ''' <summary>
    ''' When a numeric cell enters edit mode, the editor gets the full round-trip text instead of
    ''' the shortened display, so editing does not silently drop digits.
    ''' </summary>
    Private Sub ShowExactEditingValue(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        Dim grid = CType(sender, DataGridView)
        If grid.CurrentCell Is Nothing OrElse TypeOf e.Control IsNot TextBox Then Return
        Dim value As Object = grid.CurrentCell.Value
        If TypeOf value Is Double Then
            ' For example, 0.1234567891 displays as "0.123457" but edits as "0.1234567891".
            CType(e.Control, TextBox).Text = CDbl(value).ToString("R", CultureInfo.CurrentCulture)
        ElseIf TypeOf value Is Single Then
            CType(e.Control, TextBox).Text = CSng(value).ToString("R", CultureInfo.CurrentCulture)
        End If
    End Sub

    ''' <summary>
    ''' Tab controls tagged as externally navigated keep only a one-pixel header strip, because
    ''' WrapTabs draws buttons in its place; all others get owner-drawn fixed-size tabs.
    ''' </summary>
    Friend Sub StyleTabs(tabs As TabControl)
        If String.Equals(TryCast(tabs.Tag, String), "studio:external-nav", StringComparison.Ordinal) Then
            tabs.Font = New Font("Segoe UI", 11.5F)
            tabs.DrawMode = TabDrawMode.Normal
            tabs.Appearance = TabAppearance.FlatButtons
            tabs.SizeMode = TabSizeMode.Fixed
            ' Fixed size mode with a height of 1 collapses the native tab headers.
            tabs.ItemSize = New Size(0, 1)
            Return
        End If

        tabs.DrawMode = TabDrawMode.OwnerDrawFixed
        tabs.Appearance = TabAppearance.Normal
        tabs.SizeMode = TabSizeMode.Fixed
        ' The compact tag gives 34-pixel tabs and smaller padding instead of 40 pixels.
        Dim compact = String.Equals(TryCast(tabs.Tag, String), "studio:compact", StringComparison.Ordinal)
        tabs.ItemSize = New Size(170, If(compact, 34, 40))
        tabs.Padding = New Point(12, If(compact, 3, 6))
        tabs.Font = New Font("Segoe UI", 11.5F)
        ' Drawing and width-fitting handlers are attached once per control, as with grids.
        If StyledTabs.Add(tabs) Then
            AddHandler tabs.DrawItem, AddressOf DrawTab
            AddHandler tabs.SizeChanged, AddressOf FitTabWidths
            AddHandler tabs.Disposed, Sub(s, e) StyledTabs.Remove(CType(s, TabControl))
        End If
        ' Fits the tab widths at once so the first layout does not show the placeholder width of
        ' 170.
        FitTabWidths(tabs, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Replaces a tab control's headers with a row of equal-width buttons above it and returns the
    ''' layout that holds both.
    ''' </summary>
    Friend Function WrapTabs(tabs As TabControl) As Control
        Dim wrapper As New TableLayoutPanel With {
            .Name = "StudioWorkspaceNavigation",
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 2,
            .Margin = New Padding(0)
        }
        wrapper.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        wrapper.RowStyles.Add(New RowStyle(SizeType.Absolute, 44.0F))
        wrapper.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))

        ' One column is created per tab page present now; pages added afterwards get no button.
        Dim navigation As New TableLayoutPanel With {
            .Name = "StudioWorkspaceTabs",
            .Dock = DockStyle.Fill,
            .ColumnCount = tabs.TabCount,
            .RowCount = 1,
            .Margin = New Padding(0)
        }
        navigation.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        Dim buttons As New List(Of Button)()

        For index = 0 To tabs.TabCount - 1
            ' Copying the loop variable gives each click handler its own index instead of the
            ' shared iteration variable.
            Dim tabIndex = index
            navigation.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F / tabs.TabCount))
            Dim button As New Button With {
                .Name = "StudioTabButton" & index.ToString(CultureInfo.InvariantCulture),
                .Tag = "studio:workspace-nav",
                .Text = tabs.TabPages(index).Text,
                .AccessibleName = tabs.TabPages(index).Text,
                .Dock = DockStyle.Fill,
                .Margin = New Padding(2, 0, 2, 4),
                .TextAlign = ContentAlignment.MiddleCenter
            }
            StyleButton(button)
            ' A click only changes SelectedIndex; the colours follow through the
            ' SelectedIndexChanged handler below.
            AddHandler button.Click, Sub() tabs.SelectedIndex = tabIndex
            navigation.Controls.Add(button, index, 0)
            buttons.Add(button)
        Next

        ' Highlights the button of the selected tab and resets the others, and runs on every
        ' selection change.
        Dim updateSelection As EventHandler =
            Sub(s, e)
                For index = 0 To buttons.Count - 1
                    Dim selected = tabs.SelectedIndex = index
                    buttons(index).BackColor = If(selected, SoftAccent, Color.White)
                    buttons(index).ForeColor = If(selected, Accent, Muted)
                    buttons(index).Font = New Font("Segoe UI", 11.5F, If(selected, FontStyle.Bold, FontStyle.Regular))
                    buttons(index).FlatAppearance.BorderColor = If(selected, Accent, BorderColor)
                Next
            End Sub
        AddHandler tabs.SelectedIndexChanged, updateSelection
        ' The tag must be set before StyleTabs so that it takes the collapsed-header branch; this
        ' replaces any earlier tag such as the compact one.
        tabs.Tag = "studio:external-nav"
        StyleTabs(tabs)
        tabs.Dock = DockStyle.Fill
        tabs.Margin = New Padding(0)
        wrapper.Controls.Add(navigation, 0, 0)
        wrapper.Controls.Add(tabs, 0, 1)
        ' Invoked once by hand so the initial selection is highlighted before any change event
        ' fires.
        updateSelection.Invoke(tabs, EventArgs.Empty)
        Return wrapper
    End Function

    ''' <summary>
    ''' Shares the client width, minus 40 pixels, equally among the tabs, with a floor of 110 pixels
    ''' per tab.
    ''' </summary>
    Private Sub FitTabWidths(sender As Object, e As EventArgs)
        Dim tabs = CType(sender, TabControl)
        ' Returns at once if there are no tabs (avoiding a division by zero), if the headers are
        ' collapsed, or if a fit for this control is already running; a nested SizeChanged raised
        ' while ItemSize is set is ignored this way.
        If tabs.TabCount = 0 OrElse String.Equals(TryCast(tabs.Tag, String), "studio:external-nav", StringComparison.Ordinal) OrElse Not ResizingTabs.Add(tabs) Then Return
        Try
            ' For example, a client width of 900 with 4 tabs gives (900 - 40) \ 4 = 215; with 10
            ' tabs it gives 86, which is raised to 110.
            Dim targetWidth = Math.Max(110, (Math.Max(1, tabs.ClientSize.Width) - 40) \ tabs.TabCount)
            If tabs.ItemSize.Width <> targetWidth Then
                tabs.ItemSize = New Size(targetWidth, tabs.ItemSize.Height)
            End If
        Finally
            ResizingTabs.Remove(tabs)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the tab cell to the page background, fills an inset rounded shape in the soft accent
    ''' when selected, and centres the caption on one line with an ellipsis.
    ''' </summary>
    Private Sub DrawTab(sender As Object, e As DrawItemEventArgs)
        Dim tabs = CType(sender, TabControl)
        Dim selected = e.Index = tabs.SelectedIndex
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        Using bg As New SolidBrush(Background)
            e.Graphics.FillRectangle(bg, e.Bounds)
        End Using
        ' The shape is inset 3 pixels at the top and sides and 2 at the bottom.
        Using path = RoundedPath(New RectangleF(e.Bounds.X + 3, e.Bounds.Y + 3, e.Bounds.Width - 6, e.Bounds.Height - 5), 7.0F)
            Using fill As New SolidBrush(If(selected, SoftAccent, Background))
                e.Graphics.FillPath(fill, path)
            End Using
        End Using
        Using font As New Font("Segoe UI", 11.5F, If(selected, FontStyle.Bold, FontStyle.Regular))
            Using brush As New SolidBrush(If(selected, Accent, Muted))
                Using format As New StringFormat With {
                    .Alignment = StringAlignment.Center,
                    .LineAlignment = StringAlignment.Center,
                    .Trimming = StringTrimming.EllipsisCharacter,
                    .FormatFlags = StringFormatFlags.NoWrap
                }
                    e.Graphics.DrawString(tabs.TabPages(e.Index).Text, font, brush, New RectangleF(e.Bounds.X + 6, e.Bounds.Y, e.Bounds.Width - 12, e.Bounds.Height), format)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Builds a closed rounded rectangle clockwise from the top-left corner; the caller must
    ''' dispose the path.
    ''' </summary>
    Friend Function RoundedPath(bounds As RectangleF, radius As Single) As GraphicsPath
        Dim path As New GraphicsPath()
        ' The diameter is limited to the shorter side so the corners never overlap; radius 10 on a
        ' 15 by 40 rectangle gives a diameter of 15.
        Dim diameter = Math.Min(radius * 2.0F, Math.Min(bounds.Width, bounds.Height))
        ' A zero or negative size returns an empty path, which fills and draws as nothing.
        If diameter <= 0 Then Return path
        path.AddArc(bounds.X, bounds.Y, diameter, diameter, 180, 90)
        path.AddArc(bounds.Right - diameter, bounds.Y, diameter, diameter, 270, 90)
        path.AddArc(bounds.Right - diameter, bounds.Bottom - diameter, diameter, diameter, 0, 90)
        path.AddArc(bounds.X, bounds.Bottom - diameter, diameter, diameter, 90, 90)
        path.CloseFigure()
        Return path
    End Function

    ''' <summary>
    ''' Card panel that draws a rounded border over its white background; Card uses it for every
    ''' card.
    ''' </summary>
    Private Class StudioCardPanel
        Inherits Panel

        Public Sub New()
            DoubleBuffered = True
            BackColor = Color.White
            ' ResizeRedraw repaints the whole panel on resize, so the border is not left drawn at
            ' its old size.
            SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            ' Uses the same half-pixel inset as the group boxes, with a larger corner radius.
            Using path = RoundedPath(New RectangleF(0.5F, 0.5F, Math.Max(1.0F, Width - 1.5F), Math.Max(1.0F, Height - 1.5F)), 12.0F), pen As New Pen(BorderColor)
                e.Graphics.DrawPath(pen, path)
            End Using
        End Sub
    End Class
End Module
