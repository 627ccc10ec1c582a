' Builds and restores the diffusion-parameter analysis form. ChenFluidViscosity evaluates a
' viscosity correlation from the entered temperature, writes the result back into the viscosity
' box and returns it. PauseForFit and ResumeFromFit hide and reshow the form around a fit, storing
' the two timers' enabled states in shared fields in between. RestorePendingAnalysisSnapshot
' consumes a snapshot staged by PrepareSavedAnalysis exactly once. The Scientific* helpers create
' the styled grids, groups and labels for the layout, and DrawScientificResonance renders each
' line entry as a signal caption.
Imports System.Data.SQLite
Imports System.Globalization
Imports ZedGraph

Partial Public Class parámetrosDifusion
    Inherits StudioForm

    Friend ReadOnly Property ChenCylinderDiagnostics() As ChenIterationResult
        Get
            Return _chenCylinderDiagnostics
        End Get
    End Property

    Friend ReadOnly Property ChenEllipsoidDiagnostics() As ChenIterationResult
        Get
            Return _chenEllipsoidDiagnostics
        End Get
    End Property

    Private Function ChenFluidViscosity() As Double
        ' A manual value short-circuits the correlation, and the box text is parsed as-is. An
        ' unknown equation type or base leaves the box untouched, so the existing text is
        ' returned.
        If bl_txtViscosidadManual Then Return CDbl(txtViscosidad.Text)
        Dim ok = True
        Dim log As Double
        Select Case tipoEcuacionViscosidad
            Case 2 : log = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text) + coeficienteC * CDbl(txtTemperatura.Text) + coeficienteD * CDbl(txtTemperatura.Text) ^ 2
            Case 1 : log = coeficienteA + coeficienteB / CDbl(txtTemperatura.Text)
            Case 0 : log = coeficienteA * (CDbl(txtTemperatura.Text) ^ coeficienteB)
            Case Else : ok = False
        End Select
        If ok Then
            ' Example: with the decimal base and a correlation value of 0.5, the box gets 10^0.5 ×
            ' 10^-3 ≈ 0.003162.
            If tipoBaseViscosidad = "Base decimal" OrElse tipoBaseViscosidad = "Decimal base" Then
                txtViscosidad.Text = (10 ^ log) * 10 ^ -3
            ElseIf tipoBaseViscosidad = "Base neperiana" Then
                txtViscosidad.Text = (Math.E ^ log) * 10 ^ -3
            End If
        End If
        Return CDbl(txtViscosidad.Text)
    End Function

    ''' <summary>
    ''' Runs when the form is first shown so that an owning ajusteGrafica can track this analysis.
    ''' Without such an owner, nothing is registered.
    ''' </summary>
    Private Sub LinkScientificNavigation(sender As Object, e As EventArgs) Handles Me.Shown
        Dim parent = TryCast(Owner, ajusteGrafica)
        If parent IsNot Nothing Then parent.RegisterScientificAnalysis(Me)
    End Sub

    Friend Sub PauseForFit()
        ' Timer states are captured only on the first pause. A repeated pause therefore cannot
        ' overwrite the saved states with the stopped ones.
        If Not scientificNavigationPaused Then
            scientificNavigationTimer1 = Timer1.Enabled
            scientificNavigationTimer2 = Timer2.Enabled
            scientificNavigationPaused = True
            Timer1.Stop()
            Timer2.Stop()
        End If
        Hide()
    End Sub

    Friend Sub ResumeFromFit()
        Show()
        ' Restores the timers exactly as they were before the pause, rather than forcing them on.
        ' The flag is cleared so the next pause captures fresh states.
        If scientificNavigationPaused Then
            Timer1.Enabled = scientificNavigationTimer1
            Timer2.Enabled = scientificNavigationTimer2
            scientificNavigationPaused = False
        End If
        BringToFront()
        Activate()
    End Sub

    Friend Sub ExplainChangedFit(startNewProject As Boolean)
        ' The notice field doubles as a once-only guard, so repeated fit changes add only one
        ' banner.
        If scientificNavigationNotice IsNot Nothing Then Return
        ' SingleOrDefault yields Nothing when no control has this name and throws when more than
        ' one does.
        Dim workspace = TryCast(Controls.Find("ScientificWorkspaceFrame", True).SingleOrDefault(), TableLayoutPanel)
        If workspace Is Nothing Then Throw New InvalidOperationException("Falta el contenedor de análisis molecular.")

        Dim message = "El ajuste ha cambiado. Este es un análisis nuevo: revisa las condiciones y vuelve a calcular."
        If startNewProject Then message &= " Al guardarlo se creará un proyecto nuevo."
        scientificNavigationNotice = New System.Windows.Forms.Label() With {
            .Name = "ScientificNavigationNotice",
            .Text = message,
            .Dock = DockStyle.Fill,
            .AutoSize = False,
            .Padding = New Padding(10, 4, 10, 4),
            .BackColor = Color.FromArgb(255, 247, 219),
            .ForeColor = Color.FromArgb(105, 69, 0),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        workspace.SuspendLayout()
        Try
            workspace.RowCount += 1
            ' Every existing child moves down one row, which frees row 0 for the banner. The new
            ' fixed 52-pixel style is then inserted at index 0 to match.
            For Each control As Control In workspace.Controls : workspace.SetRow(control, workspace.GetRow(control) + 1) : Next
            workspace.RowStyles.Insert(0, New RowStyle(SizeType.Absolute, 52))
            workspace.Controls.Add(scientificNavigationNotice, 0, 0)
        Finally
            workspace.ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>
    ''' Only stages the data. The form changes later, when RestorePendingAnalysisSnapshot runs.
    ''' </summary>
    Friend Sub PrepareSavedAnalysis(stored As XElement, projectId As Integer)
        pendingSavedAnalysis = stored
        pendingSavedProjectId = projectId
    End Sub

    Private Function RestorePendingAnalysisSnapshot() As Boolean
        ' Returns False when nothing is staged. Because the staged element is cleared after use, a
        ' second call also returns False.
        If pendingSavedAnalysis Is Nothing Then Return False

        SavedAnalysisSnapshot.RestoreForm(Me, pendingSavedAnalysis)
        ' ConfigureScientificLayout is passed as a callback, so the snapshot code decides when the
        ' layout is rebuilt.
        SavedAnalysisSnapshot.PrepareRestoredPresentation(Me, pendingSavedAnalysis, Sub() ConfigureScientificLayout())
        pendingSavedAnalysis = Nothing

        idproyecto = pendingSavedProjectId
        idProyecto_guardado = idproyecto
        id_usuario = LegacyCloud.CurrentUserId
        bl_AjusteGrafica_guardado = True
        bl_guardadoAjustegrafica = True
        Dim tablaP = LegacyProjectStore.ReadProjectTable("Puntos", idproyecto)
        ' Both arrays come from the same row enumeration. Index i in the id array therefore
        ' matches index i in the name array.
        cantidadPuntos = tablaP.Rows.Cast(Of DataRow)().Select(Function(row) Convert.ToInt32(row("Id_puntos"), CultureInfo.InvariantCulture)).ToArray()
        cantidadPuntosIdentificacion = tablaP.Rows.Cast(Of DataRow)().Select(Function(row) Convert.ToString(row("Nombrerecta"), CultureInfo.CurrentCulture)).ToArray()

        Pane1 = zgcIterEsferaWirtz.GraphPane
        Pane2 = zgcIterEsferaChen.GraphPane
        Pane3 = zgcIterCilindroWirtz.GraphPane
        Pane4 = zgcIterCilindroChen.GraphPane
        Pane5 = zgcIterElipsoideWirtz.GraphPane
        Pane6 = zgcIterElipsoideChen.GraphPane
        Pane7 = zgcEsferaWirtz.GraphPane
        Pane8 = zgcEsferaChen.GraphPane
        Pane9 = zgcCilindroWirtz.GraphPane
        Pane10 = zgcCilindroChen.GraphPane
        Pane11 = zgcElipsoideWirtz.GraphPane
        Pane12 = zgcElipsoideChen.GraphPane

        pathaplicacion = LegacyEnvironment.DatabasePath
        miConexion = LegacySqlite.ConnectionString(pathaplicacion, False, True)
        oConexion.ConnectionString = miConexion

        ' Removing the handler before adding it keeps exactly one subscription, even if this
        ' method runs on a form that is already wired.
        RemoveHandler cbxD.SelectedIndexChanged, AddressOf cbxD_SelectedIndexChanged
        AddHandler cbxD.SelectedIndexChanged, AddressOf cbxD_SelectedIndexChanged

        bl_Calcular_D = False
        bl_cbxD_formatamaño = False

        Timer1.Enabled = True
        Timer2.Enabled = True
        GuardarToolStripButton.Enabled = True
        Return True
    End Function

    Private Function ScientificFieldGrid(columns As Integer, rows As Integer) As TableLayoutPanel
        Dim g As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = columns, .RowCount = rows, .Margin = New Padding(0), .Padding = New Padding(0)}
        ' Each column and row gets an equal share. For example, 3 columns give 33.33% each.
        For i = 0 To columns - 1 : g.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0! / columns)) : Next
        For i = 0 To rows - 1 : g.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0! / rows)) : Next
        Return g
    End Function

    Private Function ScientificGroup(title As String) As GroupBox
        Dim g As New GroupBox() With {.Dock = DockStyle.Fill, .Margin = New Padding(4)}
        StudioTheme.StyleGroup(g, title, "")
        Return g
    End Function

    Private Function ScientificLabel(caption As String, Optional muted As Boolean = False) As System.Windows.Forms.Label
        Return New System.Windows.Forms.Label() With {
            .Text = caption.Replace("\n", Environment.NewLine),
            .AutoSize = False,
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleLeft,
            .AutoEllipsis = True,
            .Margin = New Padding(1),
            .Font = New Font("Segoe UI", 11.0!),
            .ForeColor = If(muted, StudioTheme.Muted, StudioTheme.Ink),
            .BackColor = Color.Transparent
        }
    End Function

    Private Sub PinScientificBindingContexts(parent As Control)
        For Each child As Control In parent.Controls
            ' The getter returns the inherited context, and assigning it back stores it on the
            ' child. The child then keeps that context if its parent changes.
            If child.DataBindings.Count > 0 OrElse TypeOf child Is DataGridView OrElse TypeOf child Is ComboBox Then child.BindingContext = child.BindingContext
            ' Recursion stops at grids and plot controls, so their internal children are left
            ' alone.
            If child.HasChildren AndAlso Not TypeOf child Is DataGridView AndAlso Not TypeOf child Is ModernPlotControl Then PinScientificBindingContexts(child)
        Next
    End Sub

    Private Sub DrawScientificResonance(sender As Object, e As DrawItemEventArgs)
        Dim combo = DirectCast(sender, ComboBox)
        ' An index of -1 occurs when the edit area is drawn, so the combo's own text is used in
        ' that case.
        Dim raw = If(e.Index >= 0 AndAlso e.Index < combo.Items.Count, combo.GetItemText(combo.Items(e.Index)), combo.Text)
        Dim caption = raw.Split("#"c)(0).Trim()
        Dim at = caption.LastIndexOf("@"c)
        ' Example: "Recta 3 @ 7.26 # x" is cut at '#' to "Recta 3 @ 7.26", with '@' at index 8.
        ' That gives the label "3" and the shift "7.26", producing "Señal 3 · 7.26 ppm". Text
        ' without a label or without a shift after '@' is drawn unchanged.
        If caption.StartsWith("Recta ", StringComparison.OrdinalIgnoreCase) AndAlso at > 6 AndAlso at < caption.Length - 1 Then
            caption = "Señal " & caption.Substring(6, at - 6).Trim() & " · " & caption.Substring(at + 1).Trim() & " ppm"
        End If
        Dim selected = (e.State And DrawItemState.Selected) <> 0
        Using b = New SolidBrush(If(selected, StudioTheme.SoftAccent, Color.White)) : e.Graphics.FillRectangle(b, e.Bounds) : End Using
        Using ink = New SolidBrush(StudioTheme.Ink), f = New StringFormat() With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap}
            ' The text is inset by 8 pixels on each side, and its width is clamped to at least 1
            ' for very narrow items.
            e.Graphics.DrawString(caption, combo.Font, ink, New RectangleF(e.Bounds.X + 8, e.Bounds.Y, Math.Max(1, e.Bounds.Width - 16), e.Bounds.Height), f)
        End Using
        e.DrawFocusRectangle()
    End Sub

    Private Sub PlaceScientificControl(table As TableLayoutPanel, control As Control, column As Integer, row As Integer, Optional span As Integer = 1)
        control.Dock = DockStyle.Fill
        control.Margin = New Padding(4)
        table.Controls.Add(control, column, row)
        table.SetColumnSpan(control, span)
        ' Resets any row span left over from an earlier placement. Only the column span comes from
        ' the caller.
        table.SetRowSpan(control, 1)
    End Sub

End Class
