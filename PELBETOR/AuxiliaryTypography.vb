Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Rutinas genéricas de tipografía y maquetación para los formularios
''' secundarios. Llevan todo el texto al corte tipográfico. Cada pantalla
''' se encaja en el área de trabajo o en el área cliente de su contenedor,
''' con barras de desplazamiento cuando hace falta. Los formularios Form1,
''' ajusteGrafica y parámetrosDifusion se excluyen para no alterar su layout.
''' </summary>
Module AuxiliaryTypography

    ''' <summary>Iguala la tipografía al corte de pantalla, amplía la geometría
    ''' respetando las proporciones de la ventana y simplifica el chrome.</summary>
    Friend Sub Prepare(ByVal window As Form)
        ' Form1, ajusteGrafica and parámetrosDifusion are returned untouched. Finish repeats the
        ' same check, so both steps skip the same forms.
        If TypeOf window Is Form1 OrElse TypeOf window Is ajusteGrafica OrElse TypeOf window Is parámetrosDifusion Then Return
        window.SuspendLayout()
        Try
            If window.TopLevel AndAlso Not window.IsMdiChild Then
                Dim mdi As Boolean = window.IsMdiContainer
                Const FactorCorteUniforme As Single = 1.28F
                ' The target size comes from the client size before scaling. For example, a 500 x
                ' 300 client gives a 640 x 384 target.
                Dim objetivo As New Size(CInt(window.ClientSize.Width * FactorCorteUniforme), CInt(window.ClientSize.Height * FactorCorteUniforme))
                ' Automatic scaling is switched off first, so the new font does not trigger a
                ' second rescale on top of Scale.
                window.AutoScaleMode = Windows.Forms.AutoScaleMode.None
                window.Scale(New SizeF(FactorCorteUniforme, FactorCorteUniforme))
                window.Font = New Font("Segoe UI", 11)
                AdaptTables(window)
                Dim area As Rectangle = Windows.Forms.Screen.FromControl(window).WorkingArea
                ' The size keeps a 64 px and 100 px margin inside the working area. It never goes
                ' below 400 x 240, even on very small screens.
                Dim client As Size = New Size(area.Width - 64, area.Height - 100)
                client = New Size(Math.Max(400, client.Width), Math.Max(240, client.Height))
                ' The window takes the smaller of the target and the screen limit. When it is
                ' clamped, scrolling exposes the full target size, except in MDI containers.
                window.ClientSize = New Size(Math.Min(objetivo.Width, client.Width), Math.Min(objetivo.Height, client.Height))
                window.AutoScroll = Not mdi
                window.AutoScrollMinSize = If(mdi, New Size(0, 0), objetivo)
            Else
                ' Child and MDI-child windows are not scaled. They lose their border and size
                ' limits and fill their container.
                window.AutoScaleMode = Windows.Forms.AutoScaleMode.None
                window.Font = New Font("Segoe UI", 11)
                window.AutoScroll = False
                window.AutoScrollMinSize = Size.Empty
                window.MinimumSize = Size.Empty
                window.MaximumSize = Size.Empty
                window.WindowState = FormWindowState.Normal
                window.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                window.Dock = DockStyle.Fill
                If window.Parent IsNot Nothing Then
                    window.Bounds = window.Parent.ClientRectangle
                End If
            End If
        Finally
            ' Layout resumes in Finally, so a failing step cannot leave the form suspended.
            window.ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>Amplía los GroupBox cuyo contenido no cabe en su área cliente.
    ''' Dentro de una tabla agranda la fila absoluta que los contiene. Fuera de
    ''' una tabla desplaza hacia abajo los controles situados bajo ellos.</summary>
    Friend Sub Finish(ByVal window As Form)
        If TypeOf window Is Form1 OrElse TypeOf window Is ajusteGrafica OrElse TypeOf window Is parámetrosDifusion Then Return
        ExpandGroups(window)
        window.PerformLayout()
    End Sub

    Private Sub ExpandGroups(ByVal parent As Control)
        For Each c As Control In parent.Controls
            ' Inner groups are expanded before this group measures its children. That way the
            ' bottoms it reads already include their growth.
            If c.HasChildren AndAlso TypeOf c IsNot DataGridView AndAlso TypeOf c IsNot ModernPlotControl Then ExpandGroups(c)
        Next

        Dim group = TryCast(parent, GroupBox)
        If group Is Nothing OrElse group.Controls.Count = 0 Then Return

        Dim bottom As Integer = 0
        Dim right As Integer = 0
        For Each child As Control In group.Controls
            bottom = Math.Max(bottom, child.Bottom)
            right = Math.Max(right, child.Right)
        Next

        ' A 12 px margin is added. A child ending at 200 needs a client height of 212.
        Dim requiredHeight = bottom + 12
        Dim requiredWidth = right + 12
        If requiredHeight <= group.ClientSize.Height AndAlso requiredWidth <= group.ClientSize.Width Then Return

        ' The old bottom is taken before resizing. Siblings are chosen by where the group ended
        ' before it grew.
        Dim oldBottom = group.Bottom
        Dim increment = Math.Max(0, requiredHeight - group.ClientSize.Height)
        Dim targetHeight = group.Height + increment
        Dim targetWidth = Math.Max(group.Width, requiredWidth)
        ' Raising MinimumSize stops later layout from shrinking the group below its new size.
        group.MinimumSize = New Size(Math.Max(group.MinimumSize.Width, targetWidth),
                                     Math.Max(group.MinimumSize.Height, targetHeight))
        group.Size = New Size(targetWidth, targetHeight)

        ' Dentro de una tabla se amplía la fila absoluta que contiene el grupo.
        ' Fuera de una tabla se desplazan los controles que quedaron bajo el grupo.
        Dim ownerTable = TryCast(group.Parent, TableLayoutPanel)
        If ownerTable IsNot Nothing Then
            Dim rowIndex = ownerTable.GetRow(group)
            ' Only absolute rows are widened. Percent and auto-size rows are left to the table.
            If rowIndex >= 0 AndAlso rowIndex < ownerTable.RowStyles.Count AndAlso ownerTable.RowStyles(rowIndex).SizeType = SizeType.Absolute Then
                ownerTable.RowStyles(rowIndex).Height = Math.Max(ownerTable.RowStyles(rowIndex).Height, group.Height + group.Margin.Vertical)
            End If
        ElseIf group.Parent IsNot Nothing Then
            For Each sibling As Control In group.Parent.Controls
                ' The 2 px slack also catches siblings that sit just above the old edge. Docked
                ' controls and controls outside the group's column are skipped.
                If sibling IsNot group AndAlso sibling.Dock = DockStyle.None AndAlso sibling.Top >= oldBottom - 2 AndAlso sibling.Right > group.Left AndAlso sibling.Left < group.Right Then
                    sibling.Top += increment
                End If
            Next
        End If
    End Sub

    ''' <summary>Eleva a 38 px la altura de cada fila absoluta más baja. No
    ''' recorre el interior de los DataGridView ni de los ModernPlotControl.</summary>
    Private Sub AdaptTables(ByVal parent As Control)
        For Each child As Control In parent.Controls
            Dim table = TryCast(child, TableLayoutPanel)
            If table IsNot Nothing Then
                For Each rowStyle As RowStyle In table.RowStyles
                    ' Rows of height zero stay hidden. Only visible absolute rows below 38 px
                    ' grow.
                    If rowStyle.SizeType = SizeType.Absolute AndAlso rowStyle.Height > 0 AndAlso rowStyle.Height < 38 Then rowStyle.Height = 38
                Next
            End If
            If child.HasChildren AndAlso Not TypeOf child Is DataGridView AndAlso Not TypeOf child Is ModernPlotControl Then
                AdaptTables(child)
            End If
        Next
    End Sub
End Module
