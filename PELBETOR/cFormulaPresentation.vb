' Builds the Windows Forms views that show model formulas, either as an inline gallery of picture
' boxes or as a separate viewer window. The gallery takes over the picture boxes it is given, lays
' them out side by side, and opens a viewer on double-click or from its button. The viewer works
' on cloned images plus a parallel array of formula kinds. For each image it can draw either the
' typeset formula for its kind or the original picture, at a fitted or fixed zoom. The viewer owns
' its clones and disposes them when it closes, so the source picture boxes keep their own images.
Imports System.Drawing.Drawing2D

Public Module FormulaPresentation
    Public Function CreatePanel(pictures() As PictureBox, title As String) As Control
        Return New FormulaGalleryPanel(pictures, title)
    End Function
    Public Sub ShowViewer(owner As Form, pictures() As PictureBox, title As String)
        CreateViewerWindow(pictures, title).Show(owner)
    End Sub
    ''' <summary>
    ''' Only picture boxes that hold an image are included, so viewer index N can differ from
    ''' gallery position N when a box is empty. Images are cloned because the viewer disposes its
    ''' images on close. The kinds list stays index-aligned with the images list.
    ''' </summary>
    Public Function CreateViewerWindow(pictures() As PictureBox, title As String) As Form
        Dim images As New List(Of Image)(), kinds As New List(Of String)()
        For Each picture In pictures
            If picture.Image IsNot Nothing Then
                images.Add(CType(picture.Image.Clone(), Image)) : kinds.Add(AppliedFormula.KindForPicture(picture.Name))
            End If
        Next

        Return New FormulaViewerWindow(images.ToArray(), title, kinds.ToArray())
    End Function
    Public Function CreatePreviewWindow() As Form
        ' Reads the two formula images embedded in the resources of parámetrosDifusion, so a
        ' viewer can be built without that form's picture boxes.
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(parámetrosDifusion)) : Dim images As New List(Of Image)(), kinds As New List(Of String)()
        For Each member In {"PictureBox1.Image", "PictureBox2.Image"}
            Dim image = TryCast(resources.GetObject(member, System.Globalization.CultureInfo.CurrentUICulture), Image)
            ' The resource image is cloned and then disposed, leaving the window as sole owner of
            ' the copy. The kind is looked up from the control name with the ".Image" suffix
            ' removed, matching what KindForPicture receives elsewhere.
            If image IsNot Nothing Then images.Add(CType(image.Clone(), Image)) : kinds.Add(AppliedFormula.KindForPicture(member.Replace(".Image", ""))) : image.Dispose()
        Next
        Return New FormulaViewerWindow(images.ToArray(), "Relaciones del modelo", kinds.ToArray())
    End Function
End Module

''' <summary>
''' Reparents the supplied picture boxes into a one-row table with one column each, optionally
''' covering each with a typeset overlay, plus a footer with a hint and an open button.
''' </summary>
Friend Class FormulaGalleryPanel : Inherits Panel
    Private ReadOnly pictures() As PictureBox, contextTitle As String, equations As New TableLayoutPanel(), openButton As New Button
    ''' <summary>
    ''' Re-entrancy flag for ArrangeEquations.
    ''' </summary>
    Private arranging As Boolean

    Public Sub New(originalPictures() As PictureBox, title As String)
        pictures = originalPictures : contextTitle = title : Name = "FormulaGallery" : BackColor = Color.White : Dock = DockStyle.Fill : Padding = New Padding(2, 2, 2, 2)
        equations.Name = "OriginalFormulaImages" : equations.Dock = DockStyle.Fill : equations.Margin = New Padding() : equations.RowCount = 1
        equations.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        ' At least one column, so an empty array still yields a valid table. In that case
        ' ArrangeEquations returns at once.
        equations.ColumnCount = Math.Max(1, pictures.Length)
        For i = 0 To equations.ColumnCount - 1
            equations.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100 / equations.ColumnCount))
        Next
        For index = 0 To pictures.Length - 1
            Dim picture = pictures(index) : picture.Visible = True : picture.SizeMode = PictureBoxSizeMode.Zoom : picture.Dock = DockStyle.Fill
            picture.Margin = New Padding(8, 2, 8, 2) : picture.Cursor = Cursors.Hand : picture.AccessibleName = title & " · fórmula " & (index + 1).ToString(Globalization.CultureInfo.InvariantCulture)
            ' Each handler passes the full original array, so the viewer always shows every
            ' formula, whichever one was clicked.
            AddHandler picture.DoubleClick, Sub(sender, e) FormulaPresentation.ShowViewer(FindForm(), pictures, contextTitle)
            Dim kind = AppliedFormula.KindForPicture(picture.Name)
            ' When the picture has a known kind, a FormulaCanvas fills it and draws the typeset
            ' formula over the bitmap. The overlay covers the picture, so it needs its own
            ' double-click handler.
            If kind IsNot Nothing Then
                Dim applied As New FormulaCanvas With {.Name = "Applied_" & picture.Name, .SourceFormula = kind, .Dock = DockStyle.Fill, .Cursor = Cursors.Hand, .AccessibleName = AppliedFormula.Description(kind)}
                AddHandler applied.DoubleClick, Sub(sender, e) FormulaPresentation.ShowViewer(FindForm(), pictures, contextTitle)
                picture.Controls.Add(applied) : applied.BringToFront()
            End If
            ' Adding the picture to the table moves it out of its previous parent.
            equations.Controls.Add(picture, index, 0) : equations.SetColumnSpan(picture, 1) : equations.SetRowSpan(picture, 1)
        Next
        openButton.Name = "OpenFormulaViewer" : openButton.Text = "Ampliar fórmulas" : openButton.Dock = DockStyle.Right : openButton.Width = 190 : openButton.Margin = New Padding() : StudioTheme.StyleButton(openButton, False)
        AddHandler openButton.Click, Sub(sender, e) FormulaPresentation.ShowViewer(FindForm(), pictures, contextTitle)
        Dim hint As New Label With {.Name = "FormulaZoomHint", .Text = "Ecuación aplicada · doble clic para ampliar", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .Font = New Font("Segoe UI", 10.5F), .ForeColor = StudioTheme.Muted, .Margin = New Padding()}
        Dim footer As New Panel With {.Name = "FormulaGalleryFooter", .Dock = DockStyle.Bottom, .Height = 38, .Padding = New Padding(8, 0, 4, 0)}
        ' The layout runs once here and again on every resize.
        footer.Controls.Add(hint) : footer.Controls.Add(openButton) : Controls.Add(equations) : Controls.Add(footer) : AddHandler SizeChanged, AddressOf ArrangeEquations : ArrangeEquations(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Gives each column a percentage width proportional to its image's aspect ratio. A missing
    ''' image counts as ratio 1. Example: a 300×100 image (ratio 3) and a 100×100 image (ratio 1)
    ''' give a total of 4, so the widths are 75 % and 25 %. Heights are clamped to at least 1 so a
    ''' zero-height image cannot divide by zero.
    ''' </summary>
    Private Sub ArrangeEquations(sender As Object, e As EventArgs)
        ' Stops a nested call while the column widths are being changed. Column styles exist only
        ' when there are pictures, so this check also protects the indexing below.
        If arranging OrElse pictures.Length = 0 Then Return
        arranging = True
        Try
            Dim total As Single
            For Each picture In pictures
                total += If(picture.Image Is Nothing, 1.0F, CSng(picture.Image.Width / CDbl(Math.Max(1, picture.Image.Height))))
            Next
            For index = 0 To pictures.Length - 1
                Dim ratio = If(pictures(index).Image Is Nothing, 1.0F, CSng(pictures(index).Image.Width / CDbl(Math.Max(1, pictures(index).Image.Height))))
                ' Total is clamped to at least 1 in the divisor. When the summed ratios are below
                ' 1, the columns therefore add up to less than 100 %.
                equations.ColumnStyles(index).Width = 100 * ratio / Math.Max(1.0F, total)
            Next
        Finally
            arranging = False
        End Try
    End Sub
End Class

''' <summary>
''' Modal-style window that shows one formula at a time, chosen from a selector, with a view mode
''' (applied equation or original image), a zoom level and a status line.
''' </summary>
Public Class FormulaViewerWindow : Inherits StudioForm
    Private ReadOnly images() As Image, kinds() As String, selector As New ComboBox(), zoom As New ComboBox(), sourceMode As New ComboBox(), formulaScroll As New Panel(), canvas As New FormulaCanvas(), details As New Label()
    Private resizing As Boolean

    Public Sub New(originalImages() As Image, title As String, Optional appliedKinds() As String = Nothing)
        ' When no kinds are supplied, an array of Nothing with the same length as the images is
        ' used. Every image then falls back to showing the original picture.
        images = originalImages : kinds = If(appliedKinds, New String(originalImages.Length - 1) {}) : Name = "FormulaViewerWindow" : Tag = "studio:self-layout" : Text = "PelbeTor · Fórmulas · " & title : AutoScaleMode = Windows.Forms.AutoScaleMode.None : Font = New Font("Segoe UI", 11.0F) : BackColor = StudioTheme.Background : Icon = LegacyBranding.AppIcon() : MinimumSize = New Size(820, 560) : ClientSize = New Size(1120, 730) : StartPosition = FormStartPosition.CenterParent
        Dim frame As New TableLayoutPanel() With {.Name = "FormulaViewerFrame", .Dock = DockStyle.Fill, .Padding = New Padding(20, 16, 20, 14), .ColumnCount = 1, .RowCount = 4}
        frame.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100)) : frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 94)) : frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 48)) : frame.RowStyles.Add(New RowStyle(SizeType.Percent, 100)) : frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 48)) : frame.Controls.Add(StudioTheme.Header("Ecuaciones / " & title, "Fórmulas del modelo", "Consulta la ecuación aplicada y conserva el acceso a la imagen original."), 0, 0)

        Dim tools As New TableLayoutPanel() With {.Name = "FormulaToolbar", .Dock = DockStyle.Fill, .ColumnCount = 6, .RowCount = 1, .Margin = New Padding(0, 2, 0, 6)}
        tools.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 84)) : tools.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100)) : tools.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 50)) : tools.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 210)) : tools.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 68)) : tools.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 128)) : tools.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        tools.Controls.Add(New Label With {.Text = "Fórmula", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .ForeColor = StudioTheme.Ink}, 0, 0)
        selector.Name = "FormulaSelector" : selector.Dock = DockStyle.Fill : selector.DropDownStyle = ComboBoxStyle.DropDownList : selector.Font = New Font("Segoe UI", 11.5F) : selector.Margin = New Padding(0, 2, 18, 0)
        For index = 0 To images.Length - 1
            selector.Items.Add(If(kinds(index) Is Nothing, "Fórmula " & (index + 1).ToString(Globalization.CultureInfo.CurrentCulture), AppliedFormula.Title(kinds(index))))
        Next
        tools.Controls.Add(selector, 1, 0) : tools.Controls.Add(New Label With {.Text = "Vista", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .ForeColor = StudioTheme.Ink}, 2, 0)
        sourceMode.Name = "FormulaSourceMode" : sourceMode.Dock = DockStyle.Fill : sourceMode.DropDownStyle = ComboBoxStyle.DropDownList : sourceMode.Font = New Font("Segoe UI", 11.5F) : sourceMode.Margin = New Padding(0, 2, 12, 0) : sourceMode.Items.AddRange(New Object() {"Ecuación aplicada", "Imagen original"}) : tools.Controls.Add(sourceMode, 3, 0)
        tools.Controls.Add(New Label With {.Text = "Zoom", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .ForeColor = StudioTheme.Ink}, 4, 0)
        zoom.Name = "FormulaZoom" : zoom.Dock = DockStyle.Fill : zoom.DropDownStyle = ComboBoxStyle.DropDownList : zoom.Font = New Font("Segoe UI", 11.5F) : zoom.Margin = New Padding(0, 2, 0, 0) : zoom.Items.AddRange(New Object() {"Ajustar", "100 %", "150 %", "200 %"}) : tools.Controls.Add(zoom, 5, 0) : frame.Controls.Add(tools, 0, 1)
        formulaScroll.Name = "FormulaScrollArea" : formulaScroll.Dock = DockStyle.Fill : formulaScroll.AutoScroll = True : formulaScroll.BackColor = Color.White : formulaScroll.Padding = New Padding(12) : formulaScroll.Controls.Add(canvas) : frame.Controls.Add(formulaScroll, 0, 2)

        Dim lower As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 1, .Margin = New Padding(0, 8, 0, 0)}
        lower.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100)) : lower.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130)) : lower.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        details.Name = "FormulaSourceDetails" : details.Dock = DockStyle.Fill : details.TextAlign = ContentAlignment.MiddleLeft : details.ForeColor = StudioTheme.Muted : details.Font = New Font("Segoe UI", 10.5F) : lower.Controls.Add(details, 0, 0)
        Dim closeButton As New Button() With {.Name = "CloseFormulaViewer", .Text = "Cerrar", .Dock = DockStyle.Fill, .DialogResult = DialogResult.Cancel, .Margin = New Padding()} : StudioTheme.StyleButton(closeButton, False)
        AddHandler closeButton.Click, Sub(sender, e) Close()
        ' The close button is also the CancelButton, so Esc closes the window.
        lower.Controls.Add(closeButton, 1, 0) : frame.Controls.Add(lower, 0, 3) : CancelButton = closeButton : Controls.Add(frame)

        ' Any change to formula, zoom, view mode or scroll-area size recomputes the canvas through
        ' one handler.
        AddHandler selector.SelectedIndexChanged, AddressOf UpdateFormula : AddHandler zoom.SelectedIndexChanged, AddressOf UpdateFormula : AddHandler sourceMode.SelectedIndexChanged, AddressOf UpdateFormula : AddHandler formulaScroll.SizeChanged, AddressOf UpdateFormula
        ' The window owns the image array and releases it here. Callers pass clones for this
        ' reason.
        AddHandler FormClosed, Sub(sender, e)
                                   For Each image In images
                                       image.Dispose()
                                   Next
                               End Sub
        ' Zoom and view mode are set first while the selector is still at -1, so UpdateFormula
        ' returns early for them. Setting the selector last then runs a single full update with
        ' every option already set.
        zoom.SelectedIndex = 0 : sourceMode.SelectedIndex = 0 : If images.Length > 0 Then selector.SelectedIndex = 0
        If images.Length = 0 Then details.Text = "No hay una imagen de fórmula disponible para esta vista."
    End Sub

    Public ReadOnly Property FormulaCount As Integer
        Get
            Return images.Length
        End Get
    End Property

    ''' <summary>
    ''' Empty when nothing is selected, which happens only when there are no images.
    ''' </summary>
    Public ReadOnly Property CurrentImageSize As Size
        Get
            Return If(selector.SelectedIndex < 0, Size.Empty, images(selector.SelectedIndex).Size)
        End Get
    End Property

    Public ReadOnly Property CurrentAppliedFormula As String
        Get
            Return If(selector.SelectedIndex < 0, "", AppliedFormula.Description(kinds(selector.SelectedIndex)))
        End Get
    End Property

    ''' <summary>
    ''' Resolves what to draw and its natural size, scales it, then sizes, centres and scroll-bounds
    ''' the canvas and updates the status text.
    ''' </summary>
    Private Sub UpdateFormula(sender As Object, e As EventArgs)
        ' The flag stops a nested run while sizes are being changed.
        If resizing OrElse selector.SelectedIndex < 0 Then Return
        resizing = True
        Try
            ' Applied mode is used only when the first view option is selected and the formula has
            ' a kind. Otherwise the canvas draws the bitmap at the image's own size.
            Dim image = images(selector.SelectedIndex) : canvas.SourceImage = image : Dim applied = sourceMode.SelectedIndex = 0 AndAlso kinds(selector.SelectedIndex) IsNot Nothing : canvas.SourceFormula = If(applied, kinds(selector.SelectedIndex), Nothing) : Dim natural = If(applied, AppliedFormula.NaturalSize(kinds(selector.SelectedIndex)), image.Size)
            ' Subtracts 28 px for the 12 px padding plus a small margin, with a minimum of 60 px
            ' per side.
            Dim available As New Size(Math.Max(60, formulaScroll.ClientSize.Width - 28), Math.Max(60, formulaScroll.ClientSize.Height - 28))
            Dim scale As Double
            Select Case zoom.SelectedIndex
                Case 1 : scale = 1.0
                Case 2 : scale = 1.5
                Case 3 : scale = 2.0
                ' Fit mode uses the smaller axis ratio so the whole formula is visible. Example:
                ' natural 600×200 in an available area of 1000×300 gives min(1.667, 1.5) = 1.5, so
                ' the canvas becomes 900×300.
                Case Else : scale = Math.Min(available.Width / CDbl(natural.Width), available.Height / CDbl(natural.Height))
            End Select
            Dim width = Math.Max(1, CInt(natural.Width * scale)),
                height = Math.Max(1, CInt(natural.Height * scale))
            ' The scroll position is reset before the canvas is placed, so Location is in
            ' unscrolled coordinates. The canvas is centred, but never closer than 12 px to the
            ' top-left. AutoScrollMinSize adds 24 px so scrollbars appear once the canvas plus
            ' margins overflows.
            formulaScroll.AutoScrollPosition = Point.Empty : canvas.Size = New Size(width, height) : canvas.Location = New Point(Math.Max(12, (formulaScroll.ClientSize.Width - width) \ 2), Math.Max(12, (formulaScroll.ClientSize.Height - height) \ 2)) : formulaScroll.AutoScrollMinSize = New Size(width + 24, height + 24)
            ' An image counts as vector when its raw format is EMF or WMF. The units note depends
            ' on the formula kind: only "friction" and "diffusion" get physical units.
            Dim vector = image.RawFormat.Guid = Imaging.ImageFormat.Emf.Guid OrElse image.RawFormat.Guid = Imaging.ImageFormat.Wmf.Guid, units = If(kinds(selector.SelectedIndex) = "friction" OrElse kinds(selector.SelectedIndex) = "diffusion", " · η en Pa·s; R₀ en m; D en m²/s", " · r y r_d en la misma unidad")
            details.Text = If(applied, "Ecuación aplicada · trazado vectorial" & units, (If(vector, "Fórmula vectorial original", "Imagen original · " & image.Width & " × " & image.Height & " px")) & " · puede contener erratas históricas")
            canvas.Invalidate()
        Finally
            resizing = False
        End Try
    End Sub
End Class

''' <summary>
''' Paints either a typeset formula or a bitmap stretched to its client area. A set formula takes
''' precedence over the image. In the viewer the canvas has the content's aspect ratio, so the
''' stretch keeps the proportions.
''' </summary>
Friend Class FormulaCanvas : Inherits Control
    Public Property SourceImage As Image
    Public Property SourceFormula As String
    Public Sub New()
        ' ResizeRedraw repaints the whole control on every resize, which the size-dependent layout
        ' needs.
        Name = "OriginalFormulaCanvas" : DoubleBuffered = True : BackColor = Color.White : SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e) : e.Graphics.Clear(Color.White)
        If SourceFormula IsNot Nothing Then AppliedFormula.Draw(SourceFormula, e.Graphics, ClientRectangle, StudioTheme.Ink) : Return
        If SourceImage Is Nothing Then Return
        e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic : e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality : e.Graphics.SmoothingMode = SmoothingMode.AntiAlias : e.Graphics.DrawImage(SourceImage, ClientRectangle)
    End Sub
End Class
