' Gives the program's forms a common look, styling each open form once. ApplyTo records the form
' in a set that loses it on FormClosed, and applies branding to every window. It then lets
' excluded windows keep their own layout and hands two dialogs to StudioTheme. Every other form
' gets surface colours and a recursive pass over its controls, followed by a fixed series of
' layout helpers.
Imports ZedGraph

Friend Module LegacyTheme
    ''' <summary>
    ''' Friend, unlike the other colours, and also used by the menu colour table below.
    ''' </summary>
    Friend ReadOnly Accent As Color = Color.FromArgb(0, 128, 134)
    Private ReadOnly Ink As Color = Color.FromArgb(29, 49, 70)
    Private ReadOnly Surface As Color = Color.FromArgb(244, 247, 250)
    Private ReadOnly GridLine As Color = Color.FromArgb(223, 230, 237)
    ''' <summary>
    ''' Holds the forms already styled, so a repeat ApplyTo on an open form does nothing. ForgetForm
    ''' removes each entry on close, so closed forms are not kept in the set.
    ''' </summary>
    Private ReadOnly StyledForms As New HashSet(Of Form)
    Private Installed As Boolean

    Friend Sub Install()
        If Installed Then
            Return
        End If

        Installed = True
    End Sub

    Friend Sub ApplyTo(window As Form)
        ' Nothing, disposed forms and forms already in the set are skipped, which also keeps the
        ' FormClosed handler from being added twice.
        If window Is Nothing OrElse window.IsDisposed OrElse StyledForms.Contains(window) Then
            Return
        End If

        StyledForms.Add(window)
        AddHandler window.FormClosed, AddressOf ForgetForm
        ' Branding runs before the exclusion checks, so excluded windows still receive it.
        LegacyBranding.Apply(window)

        ' These windows keep their own styling. So does any form whose Tag is exactly the string
        ' "studio:self-layout", compared ordinally and case-sensitively. A Tag that is not a
        ' string gives Nothing here and never matches.
        If TypeOf window Is ConfiguracionAplicacion OrElse
           String.Equals(TryCast(window.Tag, String), "studio:self-layout", StringComparison.Ordinal) OrElse
           TypeOf window Is CloudLoginWindow OrElse TypeOf window Is LegacyHelpWindow OrElse TypeOf window Is LegacyAboutWindow OrElse
           TypeOf window Is FormulaViewerWindow Then
            Return
        End If

        If TypeOf window Is ajusteGrafica OrElse TypeOf window Is parámetrosDifusion Then
            StudioTheme.ApplyWindow(window)
            Return
        End If

        ' Prepare runs before StyleChildren replaces the control fonts and Finish after it. The
        ' layout helpers then work on the restyled controls in this order.
        AuxiliaryTypography.Prepare(window)

        If TypeOf window Is ConfiguracionAplicacion AndAlso My.Settings.Idioma = "1" Then
            window.Text = "PelbeTor · Configuración"
            Dim testButtons = window.Controls.Find("btnProbarBBDDLocal", True)
            If testButtons.Length = 1 Then
                testButtons(0).Text = "Comprobar"
            End If
        End If

        window.BackColor = Surface
        window.ForeColor = Ink
        StyleChildren(window)
        AuxiliaryTypography.Finish(window)
        AuxiliaryDialogLayout.Apply(window)
        CatalogPresentation.Apply(window)
        ReportDialogLayout.Apply(window)
        UserCatalogLayout.Apply(window)
        ExtraDialogLayout.Apply(window)
    End Sub

    Private Sub ForgetForm(sender As Object, e As FormClosedEventArgs)
        StyledForms.Remove(CType(sender, Form))
    End Sub

    ''' <summary>
    ''' For each control the first matching type wins. StatusStrip derives from ToolStrip, so it
    ''' must be tested first or status bars would get the white toolbar style.
    ''' </summary>
    Private Sub StyleChildren(parent As Control)
        For Each child As Control In parent.Controls
            If TypeOf child Is TabPage AndAlso
               TypeOf child.FindForm() Is ConfiguracionAplicacion AndAlso
               My.Settings.Idioma = "1" AndAlso child.Text = "Path" Then
                child.Text = "Carpetas de trabajo"
            End If

            If TypeOf child Is ZedGraphControl Then
                StyleChart(CType(child, ZedGraphControl))
            ElseIf TypeOf child Is StatusStrip Then
                Dim status = CType(child, StatusStrip)
                status.BackColor = Ink
                status.ForeColor = Color.White
                status.Font = New Font("Segoe UI", 10.5F, FontStyle.Regular)
                For Each item As ToolStripItem In status.Items
                    item.ForeColor = Color.White
                Next
            ElseIf TypeOf child Is ToolStrip Then
                Dim strip = CType(child, ToolStrip)
                strip.BackColor = Color.White
                strip.ForeColor = Ink
                strip.Font = New Font("Segoe UI", 11.5F, FontStyle.Regular)
                ' Gives the renderer the colour table below, which flattens the toolbar gradient
                ' to white.
                strip.Renderer = New ToolStripProfessionalRenderer(New LegacyColorTable)
                For Each item As ToolStripItem In strip.Items
                    item.Font = strip.Font
                    If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripDropDownButton Then
                        item.Padding = New Padding(7, 4, 7, 4)
                    End If
                Next
            ElseIf TypeOf child Is TreeView Then
                Dim tree = CType(child, TreeView)
                tree.BackColor = Color.White
                tree.ForeColor = Ink
                tree.LineColor = GridLine
                tree.HideSelection = False
                tree.BorderStyle = BorderStyle.FixedSingle
                tree.Font = New Font("Segoe UI", 11.0F)
                tree.ItemHeight = 32
            ElseIf TypeOf child Is DataGridView Then
                StudioTheme.StyleGrid(CType(child, DataGridView))
            ElseIf TypeOf child Is System.Windows.Forms.Label Then
                Dim caption = CType(child, System.Windows.Forms.Label)
                ' Labels of 16 points or more count as headings: they keep their size and turn
                ' bold in Ink. For example, an 18-point label stays 18-point bold, while a 9-point
                ' label becomes 10.5-point regular in StudioTheme.Muted.
                Dim emphasized = caption.Font.Size >= 16.0F
                caption.Font = New Font("Segoe UI", If(emphasized, caption.Font.Size, 10.5F), If(emphasized, FontStyle.Bold, FontStyle.Regular))
                caption.ForeColor = If(emphasized, Ink, StudioTheme.Muted)
                ' Only fixed-size labels are realigned, so their text sits vertically centred and
                ' to the left. Auto-sized labels keep their alignment.
                If Not CType(child, System.Windows.Forms.Label).AutoSize Then CType(child, System.Windows.Forms.Label).TextAlign = ContentAlignment.MiddleLeft
            ElseIf TypeOf child Is Button Then
                StudioTheme.StyleButton(CType(child, Button), False)
            ElseIf TypeOf child Is TextBox OrElse TypeOf child Is ComboBox Then
                StudioTheme.StyleInput(child, False)
            ElseIf TypeOf child Is GroupBox Then
                StudioTheme.StyleGroup(CType(child, GroupBox), child.Text, "")
            ElseIf TypeOf child Is TabControl Then
                StudioTheme.StyleTabs(CType(child, TabControl))
            ElseIf TypeOf child Is CheckBox OrElse TypeOf child Is RadioButton OrElse TypeOf child Is ListBox OrElse TypeOf child Is ListView Then
                child.Font = New Font("Segoe UI", 11.0F)
                child.ForeColor = Ink
            ElseIf TypeOf child Is SplitContainer Then
                child.BackColor = GridLine
            End If

            ' The walk does not descend into grids or ModernPlotControl instances, so their inner
            ' controls keep whatever styling they already have.
            If child.HasChildren AndAlso
               Not (TypeOf child Is DataGridView) AndAlso
               Not (TypeOf child Is ModernPlotControl) Then
                StyleChildren(child)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets white backgrounds, hides the outer border and draws the plot border and grid in
    ''' GridLine with Ink axes and labels. Invalidate makes the change show without waiting for the
    ''' next repaint.
    ''' </summary>
    Private Sub StyleChart(chart As ZedGraphControl)
        chart.BackColor = Color.White
        chart.IsAntiAlias = True
        With chart.GraphPane
            .Fill = New Fill(Color.White)
            .Chart.Fill = New Fill(Color.White)
            .Border.IsVisible = False
            .Chart.Border.Color = GridLine

            .XAxis.Color = Ink
            .YAxis.Color = Ink
            .XAxis.MajorGrid.Color = GridLine
            .YAxis.MajorGrid.Color = GridLine

            .XAxis.Title.FontSpec.FontColor = Ink
            .YAxis.Title.FontSpec.FontColor = Ink
            .XAxis.Scale.FontSpec.FontColor = Ink
            .YAxis.Scale.FontSpec.FontColor = Ink
        End With
        chart.Invalidate()
    End Sub

    ''' <summary>
    ''' Colour table for ToolStripProfessionalRenderer. It turns toolbar and menu gradients plain
    ''' white and shows selected menu items in a pale tint with an Accent border.
    ''' </summary>
    Private Class LegacyColorTable
        Inherits ProfessionalColorTable

        Public Overrides ReadOnly Property ToolStripGradientBegin As Color
            Get
                Return Color.White
            End Get
        End Property

        Public Overrides ReadOnly Property ToolStripGradientMiddle As Color
            Get
                Return Color.White
            End Get
        End Property

        Public Overrides ReadOnly Property ToolStripGradientEnd As Color
            Get
                Return Color.White
            End Get
        End Property

        Public Overrides ReadOnly Property MenuStripGradientBegin As Color
            Get
                Return Color.White
            End Get
        End Property

        Public Overrides ReadOnly Property MenuStripGradientEnd As Color
            Get
                Return Color.White
            End Get
        End Property

        Public Overrides ReadOnly Property MenuItemSelected As Color
            Get
                Return Color.FromArgb(215, 239, 239)
            End Get
        End Property

        Public Overrides ReadOnly Property MenuItemBorder As Color
            Get
                Return Accent
            End Get
        End Property
    End Class
End Module
