Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows.Forms

''' <summary>
''' Presentación ligera para las ventanas de catálogo: traduce los textos de
''' cara al usuario cuando el idioma es español y ajusta las columnas de cada
''' rejilla al contenido y al ancho disponible. Tras la primera llamada a
''' <see cref="Apply"/>, el módulo reacciona solo a los enlaces de datos y al
''' redimensionado de cada rejilla.
''' </summary>
Friend Module CatalogPresentation

    ' Ventanas de catálogo a las que se aplica esta presentación.
    Private ReadOnly KnownForms As HashSet(Of String) = New HashSet(Of String)(
        {"gestionDatos", "_gestionDatos", "gestionProyectos", "verPatron", "verViscosidad", "_Missecuencias", "_Mispaths", "_Patrones", "_Nucleos", "_Viscosidades", "_Proyectos"},
        StringComparer.Ordinal)

    ' Rejillas ya conectadas, para conectarlas una sola vez.
    Private ReadOnly Attached As New HashSet(Of DataGridView)()

    ' Rejillas que se encuentran recalculando el ancho en este instante. El flag
    ' rompe el bucle que generaría el ajuste de columnas al provocar el propio
    ' ajuste un evento de tamaño.
    Private ReadOnly Measuring As New HashSet(Of DataGridView)()

    ' Traducciones al español de encabezados y etiquetas.
    Private ReadOnly Captions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"Name", "Nombre"}, {"Experiment", "Experimento"}, {"Experiment path", "Carpeta del experimento"},
        {"Experiment viewer", "Experimentos guardados"}, {"Functions", "Funciones"}, {"Date", "Fecha"},
        {"Path", "Carpeta de trabajo"}, {"Diffusion", "Difusión"}, {"Nucleus", "Núcleo"},
        {"Giromagnetic constant", "Constante γ"}, {"Giromagntic Constant", "Constante γ"},
        {"Gyromagnetic constant", "Constante γ"}, {"Sequence", "Secuencia"}, {"Pulse Shape", "Forma del gradiente"},
        {"Temperature", "Temperatura · K"}, {"Temperature max", "Temperatura máxima · K"},
        {"Temperature min", "Temperatura mínima · K"}, {"Equation Type", "Tipo de ecuación"},
        {"Base", "Base"}, {"Delete", "Eliminar"}, {"Save", "Guardar"}, {"Edit", "Editar"}, {"Add", "Añadir"},
        {"New", "Nuevo"}, {"Close", "Cerrar"}, {"Back", "Volver"},
        {"Nombredelaruta", "Carpeta del experimento"}, {"Nombredelexperimento", "Experimento"},
        {"Nombredelasecuencia", "Secuencia"}, {"Ctegiromagnetica", "Constante γ"},
        {"Fecha de creación", "Fecha"}, {"Coeficiente Difusión", "Difusión"},
        {"Cte Giromagnética", "Constante γ"}, {"Forma Gradiente", "Forma del gradiente"}
    }

    ''' <summary>Punto único de activación para una ventana de catálogo.</summary>
    Friend Sub Apply(ByVal window As Form)
        ' Only forms whose simple type name is in KnownForms, compared case-sensitively, are
        ' touched; any other window returns without changes.
        If window Is Nothing OrElse window.IsDisposed OrElse Not KnownForms.Contains(window.GetType().Name) Then Return
        TranslateChildren(window)
        ' Las rejillas: conectamos el redimensionado automático la primera vez y
        ' recalculamos una vez, que seguirá solo al enlazarse datos o al
        ' redimensionar.
        For Each child In Descendants(window)
            Dim grid = TryCast(child, DataGridView)
            If grid Is Nothing Then Continue For
            ' HashSet.Add returns False for a grid already present, so repeated Apply calls never
            ' attach the handlers twice.
            If Attached.Add(grid) Then
                AddHandler grid.DataBindingComplete, AddressOf BindingFinished
                AddHandler grid.SizeChanged, AddressOf GridViewportChanged
                ' Removing the disposed grid from both sets releases the module's references, and
                ' a stale Measuring entry cannot block a later grid.
                AddHandler grid.Disposed, Sub(s, e)
                                              Attached.Remove(CType(s, DataGridView))
                                              Measuring.Remove(CType(s, DataGridView))
                                          End Sub
            End If
            SizeColumns(grid)
        Next
        ' La distribución de las ventanas de detalle corre a cargo de CatalogDetailLayout.
        CatalogDetailLayout.Apply(window)
    End Sub

    ''' <summary>Traduce la etiqueta de todos los controles del árbol visual.</summary>
    Private Sub TranslateChildren(ByVal parent As Control)
        ' Only the setting value "1" switches to Spanish; any other value leaves every caption as
        ' designed.
        Dim spanish As Boolean = String.Equals(My.Settings.Idioma, "1", StringComparison.Ordinal)
        For Each child As Control In parent.Controls
            ' Data-bound controls are skipped so the translation never overwrites text that comes
            ' from the binding.
            If spanish AndAlso child.DataBindings.Count = 0 AndAlso
               (TypeOf child Is Label OrElse TypeOf child Is ButtonBase OrElse TypeOf child Is GroupBox OrElse
                TypeOf child Is TabPage) Then child.Text = Caption(child.Text)
            Dim strip = TryCast(child, ToolStrip)
            If spanish AndAlso strip IsNot Nothing Then TranslateItems(strip.Items)
            ' Grids and plot controls are not walked; their content is handled elsewhere or not by
            ' this module.
            If child.HasChildren AndAlso
               Not (TypeOf child Is DataGridView) AndAlso
               Not (TypeOf child Is ModernPlotControl) Then TranslateChildren(child)
        Next
    End Sub

    ''' <summary>Traduce la etiqueta de los elementos de la barra de comandos.</summary>
    Private Sub TranslateItems(ByVal items As ToolStripItemCollection)
        For Each item As ToolStripItem In items
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripMenuItem OrElse
               TypeOf item Is ToolStripDropDownButton OrElse TypeOf item Is ToolStripLabel Then item.Text = Caption(item.Text)
            Dim dropdown = TryCast(item, ToolStripDropDownItem)
            If dropdown IsNot Nothing AndAlso dropdown.HasDropDownItems Then TranslateItems(dropdown.DropDownItems)
        Next
    End Sub

    ''' <summary>Devuelve el texto que debe verse al usuario para una etiqueta dada.</summary>
    Private Function Caption(ByVal text As String) As String
        ' These exact, case-sensitive matches run before the dictionary, which ignores case and
        ' could not tell "Delta" from "delta".
        If text = "Delta" Then Return "Δ"
        If text = "delta" Then Return "δ"
        If text = "Delta BPP" OrElse text = "δ BPP" Then Return "τ BPP"
        Dim spanish As String = Nothing
        ' The lookup uses trimmed text, but an unmatched caption comes back untrimmed.
        Return If(Captions.TryGetValue(text.Trim(), spanish), spanish, text)
    End Function

    ' ─── Ajuste dinámico de columnas a la ventana ──────────────────────────────

    ''' <summary>Tras cargar los datos se recalculan los anchos.</summary>
    Private Sub BindingFinished(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs)
        SizeColumns(CType(sender, DataGridView))
    End Sub

    ''' <summary>
    ''' Al redimensionarse la rejilla se reajustan las columnas; <see cref="SizeColumns"/>
    ''' descarta la pasada si la rejilla ya se está midiendo.
    ''' </summary>
    Private Sub GridViewportChanged(ByVal sender As Object, ByVal e As EventArgs)
        SizeColumns(CType(sender, DataGridView))
    End Sub

    ''' <summary>Reajusta las columnas visibles al área de trabajo de la rejilla.</summary>
    Friend Sub RefreshColumns(ByVal grid As DataGridView)
        SizeColumns(grid)
    End Sub

    ''' <summary>
    ''' Hace que cada columna de las visibles quepa en el área de la rejilla, sin
    ''' provocar desplazamiento horizontal cuando se cabe y donde pueda se usa el ancho
    ''' de los datos reales: nombres largos, carpetas y la columna identificadora
    ''' reciben más que el índice o las fechas.
    ''' </summary>
    Private Sub SizeColumns(ByVal grid As DataGridView)
        ' A re-entrant call for the same grid returns at once; the Finally block always clears the
        ' flag, even if measuring throws.
        If grid.IsDisposed OrElse Measuring.Contains(grid) Then Return
        Measuring.Add(grid)
        Try
            grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            grid.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False
            grid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            grid.DefaultCellStyle.WrapMode = DataGridViewTriState.False
            grid.ScrollBars = ScrollBars.Both

            ' Medimos con el formato de la propia rejilla para incluir sangrados de
            ' texto, tamaño de fuente y márgenes antes de fijar el ancho final.
            Dim measure As TextFormatFlags = TextFormatFlags.HidePrefix Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding
            Dim columns As New List(Of DataGridViewColumn)()
            Dim minimum As New List(Of Integer)()
            Dim visibleMinimum As Integer = 0
            For Each column As DataGridViewColumn In grid.Columns
                If Not column.Visible Then Continue For
                ' Translating again on every pass is stable, because no translated value is itself
                ' a key, apart from "Base", which maps to itself.
                If String.Equals(My.Settings.Idioma, "1", StringComparison.Ordinal) Then column.HeaderText = Caption(column.HeaderText)
                Dim headerStyle = column.HeaderCell.InheritedStyle
                Dim headerFont As Font = If(headerStyle.Font, grid.Font)
                ' Sortable columns reserve 18 px for the sort glyph in the header.
                Dim sortWidth As Integer = If(column.SortMode = DataGridViewColumnSortMode.NotSortable, 0, 18)
                ' Worked example: a header measuring 70 px with 4 px padding on a sortable column
                ' gives 70 + 4 + 18 + 10 = 102. Anything under 56 becomes 56.
                Dim minimumWidth As Integer = Math.Max(56, TextRenderer.MeasureText(column.HeaderText, headerFont, Nothing, measure).Width +
                                                           headerStyle.Padding.Horizontal + sortWidth + 10)
                For Each row As DataGridViewRow In grid.Rows
                    If row.IsNewRow Then Continue For
                    Dim cell As DataGridViewCell = row.Cells(column.Index)
                    ' Checkbox and image cells have no text to measure, so they never widen the
                    ' column.
                    If TypeOf cell Is DataGridViewCheckBoxCell OrElse TypeOf cell Is DataGridViewImageCell Then Continue For
                    Dim cellStyle = cell.InheritedStyle
                    Dim cellFont As Font = If(cellStyle.Font, grid.Font)
                    Dim value As String = Convert.ToString(cell.FormattedValue, Globalization.CultureInfo.CurrentCulture)
                    ' Combo cells reserve 22 px for the drop-down button.
                    Dim comboWidth As Integer = If(TypeOf cell Is DataGridViewComboBoxCell, 22, 0)
                    minimumWidth = Math.Max(minimumWidth, TextRenderer.MeasureText(value, cellFont, Nothing, measure).Width +
                                                        cellStyle.Padding.Horizontal + comboWidth + 10)
                Next

                ' Very long content is capped at 6000 px. The width then overflows into the
                ' horizontal scroll bar enabled above.
                Dim defined As Integer = Math.Min(6000, minimumWidth)
                column.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                ' El mínimo se limita a 6000, igual que el ancho definido.
                column.MinimumWidth = Math.Min(6000, minimumWidth)
                column.Width = defined
                column.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                columns.Add(column)
                minimum.Add(defined)
                visibleMinimum += defined
            Next

            ' The row header and a 2 px allowance are taken from the client width, and the result
            ' never drops below 0.
            Dim viewport As Integer = Math.Max(0, grid.ClientSize.Width - If(grid.RowHeadersVisible, grid.RowHeadersWidth, 0) - 2)
            For Each overlay As Control In grid.Controls
                ' A visible vertical scroll bar covers part of the client area, so its width is
                ' not available to columns.
                If TypeOf overlay Is VScrollBar AndAlso overlay.Visible Then viewport -= overlay.Width
            Next

            ' When the content is already wider than the viewport, extra is 0. Columns keep their
            ' measured widths and scroll horizontally.
            Dim extra As Integer = Math.Max(0, viewport - visibleMinimum)
            Dim weight As Double = 0
            ' Every column weighs at least 1, so weight is 0 only when there are no visible
            ' columns, and then the division below never runs.
            For Each column As DataGridViewColumn In columns
                weight += ColumnWeight(column, columns.Count)
            Next

            Dim distributed As Integer = 0
            For i As Integer = 0 To columns.Count - 1
                ' The last column takes the remainder so that flooring loses no pixels. Example:
                ' extra 10 over three weight-1 columns gives 3, 3 and 4.
                Dim add As Integer = If(i = columns.Count - 1, extra - distributed,
                                           CInt(Math.Floor(extra * ColumnWeight(columns(i), columns.Count) / weight)))
                columns(i).Width = minimum(i) + Math.Max(0, add)
                distributed += add
            Next
        Finally
            Measuring.Remove(grid)
        End Try
    End Sub

    ''' <summary>Peso relativo del contenido de cada columna para repartir el sobrante.</summary>
    Private Function ColumnWeight(ByVal column As DataGridViewColumn, ByVal count As Integer) As Double
        Dim header As String = column.HeaderText.ToLowerInvariant()
        ' Headers are matched in lowercase and in either language, so "Path" and "Carpeta…" both
        ' get weight 3.
        If header.Contains("carpeta") OrElse header.Contains("path") Then Return 3.0R
        If header.Contains("nombre") OrElse header.Contains("experimento") OrElse header.Contains("secuencia") Then
            ' With two or fewer visible columns a name column gets 1.25 instead of 2, so it does
            ' not swamp the other column.
            Return If(count <= 2, 1.25R, 2.0R)
        End If
        Return 1.0R
    End Function

    ''' <summary>Controles del árbol visual bajo el padre, sin entrar en rejillas ni trazas.</summary>
    Private Function Descendants(ByVal parent As Control) As IEnumerable(Of Control)
        Dim children As New List(Of Control)()
        For Each child As Control In parent.Controls
            children.Add(child)
            ' This uses the same exclusion as TranslateChildren, so grids nested inside grids or
            ' plot controls are never sized.
            If child.HasChildren AndAlso Not (TypeOf child Is DataGridView) AndAlso Not (TypeOf child Is ModernPlotControl) Then
                children.AddRange(Descendants(child))
            End If
        Next
        Return children
    End Function

End Module
