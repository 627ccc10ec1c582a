' Runs layout and reproduction checks against a live diffusion window: it sets a fixed 1280×780
' client area, checks the three workspace tabs and grid sorting, feeds fixed model inputs and
' compares the form's radii with an independent bisection, then visits each workspace and six
' correction pages, scrolling controls into view and saving PNG captures. Every check goes through
' Check, which throws on the first failure; Run then saves a failure capture and rethrows. Form
' size and the Enabled state of Timer1 and Timer2 are saved first and restored in Finally on every
' outcome.
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports ZedGraph

''' <summary>
''' Comprobaciones de geometr&#237;a y alcanzabilidad de los espacios cient&#237;ficos.
''' </summary>
Public Module ScientificLayoutChecks

    Private ReadOnly Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' Verifica geometr&#237;a, alcanzabilidad y reproducci&#243;n original de las correcciones.
    ''' </summary>
    Public Function Run(form As parámetrosDifusion, outputDir As String) As Object
        Directory.CreateDirectory(outputDir)
        Dim original As Size = form.Size
        ' Timers are stopped for the whole run; their prior Enabled flags are kept so Finally can
        ' restore them exactly.
        Dim timerState As New Dictionary(Of Timer, Boolean)()
        For Each name As String In {"Timer1", "Timer2"}
            Dim timer As Timer = DirectCast(Member(form, name), Timer)
            timerState(timer) = timer.Enabled
            timer.Stop()
        Next

        Try
            ' A fixed client size makes reachability results and captures comparable between runs;
            ' Finally restores the outer Size saved above.
            form.ClientSize = New Size(1280, 780)
            form.PerformLayout()
            Application.DoEvents()

            Check(form.ScientificWorkspaceTabs.TabCount = 3, "Three scientific workspaces")
            Check(form.ScientificWorkspaceTabs.TabPages(0).Text = "Difusión", "Named diffusion tab")
            Check(form.ScientificWorkspaceTabs.TabPages(1).Text = "Forma y tamaño", "Named shape tab")
            Check(form.ScientificWorkspaceTabs.TabPages(2).Text = "Wirtz y Chen", "Named correction tab")

            ' Model inputs are set and checked before any tab is visited, so the later passes see
            ' plots and fields already populated.
            Dim historicalModels = CheckLiteralHistoricalModels(form)

            ' Every bound column must be NotSortable so rows cannot be reordered away from
            ' signal/acquisition order; a grid with no columns fails.
            For Each gridName As String In {"dgvPendiente", "dgvD"}
                Dim grid As DataGridView = DirectCast(Member(form, gridName), DataGridView)
                Check(grid.Columns.Count > 0, "Scientific signal grid has its bound columns: " & gridName)
                For Each column As DataGridViewColumn In grid.Columns
                    Check(column.SortMode = DataGridViewColumnSortMode.NotSortable,
                          "Scientific signal/acquisition order is retained: " & gridName & "/" & column.Name)
                Next
            Next

            Dim tabs As New List(Of String)()
            ' Workspace 0 checks group boxes and grids only for partial visibility; workspaces 1
            ' and 2 require each listed text field to be fully reachable.
            For index As Integer = 0 To 2
                form.SelectScientificWorkspace(index)
                Application.DoEvents()
                Select Case index
                    Case 0
                        For Each name As String In {"GroupBox1", "GroupBox5", "GroupBox3", "GroupBox2", "GroupBox6", "dgvPendiente", "dgvD"}
                            CheckReachable(form, DirectCast(Member(form, name), Control), False)
                        Next
                    Case 1
                        For Each name As String In {"txtP", "txtQ", "txtResfera", "txtCilindro", "txtCilindroa", "txtCilindrob", "txtElipsoide", "txtElipsoidea", "txtElipsoideb"}
                            CheckReachable(form, DirectCast(Member(form, name), Control), True)
                        Next
                    Case 2
                        CheckReachable(form, DirectCast(Member(form, "txtrd"), Control), True)
                End Select
                ' Scroll offsets left by CheckReachable are reset to the top before the capture.
                ResetScrolls(form.ScientificWorkspaceTabs.SelectedTab)
                Capture(form, Path.Combine(outputDir, "workspace-" & index.ToString(CultureInfo.InvariantCulture) & ".png"))
                tabs.Add(form.ScientificWorkspaceTabs.TabPages(index).Text)
            Next

            form.SelectScientificWorkspace(2)
            Dim correctionTabs As TabControl = DirectCast(Member(form, "TabControl1"), TabControl)
            Dim shapeTabs As TabControl() = {DirectCast(Member(form, "TabControl2"), TabControl), DirectCast(Member(form, "TabControl3"), TabControl), DirectCast(Member(form, "TabControl4"), TabControl)}
            Dim plotNames As String() = {"zgcIterEsferaWirtz", "zgcIterEsferaChen", "zgcIterCilindroWirtz", "zgcIterCilindroChen", "zgcIterElipsoideWirtz", "zgcIterElipsoideChen"}
            Dim objectiveNames As String() = {"zgcEsferaWirtz", "zgcEsferaChen", "zgcCilindroWirtz", "zgcCilindroChen", "zgcElipsoideWirtz", "zgcElipsoideChen"}
            ' Entries 0 and 1 are Nothing, so no factor field is checked on the first pair of
            ' correction pages.
            Dim factorNames As String() = {Nothing, Nothing, "txtPWirtz", "txtPChen", "txtQWirtz", "txtQChen"}
            For environmentIndex As Integer = 0 To 2
                correctionTabs.SelectedIndex = environmentIndex
                For shapeIndex As Integer = 0 To 1
                    shapeTabs(environmentIndex).SelectedIndex = shapeIndex
                    Application.DoEvents()
                    ' Example: environmentIndex 2 with shapeIndex 1 gives 5, selecting
                    ' zgcIterElipsoideChen, zgcElipsoideChen and txtQChen.
                    Dim plotIndex As Integer = environmentIndex * 2 + shapeIndex
                    CheckReachable(form, DirectCast(Member(form, plotNames(plotIndex)), Control), False)
                    CheckReachable(form, DirectCast(Member(form, objectiveNames(plotIndex)), Control), False)
                    ' Each page yields three PNGs: plots, equations after scrolling to that group,
                    ' and a final one after scrolls are reset.
                    Capture(form, Path.Combine(outputDir, "correction-" & plotIndex.ToString(CultureInfo.InvariantCulture) & "-plots.png"))

                    ' Searched recursively by control name on the selected page; exactly one match
                    ' is required.
                    Dim factorEquations() As Control = shapeTabs(environmentIndex).SelectedTab.Controls.Find("CorrectionEquations", True)
                    Check(factorEquations.Length = 1, "Original equations group retained")
                    CheckReachable(form, factorEquations(0), True)
                    Dim workspace As TabPage = shapeTabs(environmentIndex).SelectedTab
                    ' Passes when the page shows a vertical scrollbar or its AutoScrollMinSize
                    ' height fits the client height.
                    Check(workspace.VerticalScroll.Visible OrElse workspace.AutoScrollMinSize.Height <= workspace.ClientSize.Height,
                          "Correction workspace has usable scrolling or fits: " & workspace.Name)
                    Capture(form, Path.Combine(outputDir, "correction-" & plotIndex.ToString(CultureInfo.InvariantCulture) & "-equations.png"))
                    If factorNames(plotIndex) IsNot Nothing Then
                        CheckReachable(form, DirectCast(Member(form, factorNames(plotIndex)), Control), True)
                    End If
                    ResetScrolls(shapeTabs(environmentIndex).SelectedTab)
                    Dim label As String = correctionTabs.TabPages(environmentIndex).Text & " / " & shapeTabs(environmentIndex).TabPages(shapeIndex).Text
                    tabs.Add(label)
                    Capture(form, Path.Combine(outputDir, "correction-" & plotIndex.ToString(CultureInfo.InvariantCulture) & ".png"))
                Next
            Next

            ' passed and the other flags are fixed True because any failed Check throws before
            ' this point.
            Return New With {
                .name = "Scientific workspaces and literal historical model reproduction",
                .passed = True,
                .workspaces = 3,
                .correctionPages = 6,
                .clientSize = form.ClientSize.ToString(),
                .visited = tabs,
                .solventRadiusAccessible = True,
                .shapeParametersAccessible = True,
                .indexedSignalOrderPreserved = True,
                .reproduction = historicalModels,
                .synthetic = True,
                .experimentalValidation = False
            }
        Catch
            ' The failure capture is taken before rethrowing; Finally still restores size and
            ' timers afterwards.
            Capture(form, Path.Combine(outputDir, "layout-failure.png"))
            Throw
        Finally
            form.Size = original
            For Each entry In timerState
                entry.Key.Enabled = entry.Value
            Next
        End Try
    End Function

    ''' <summary>
    ''' Sets the same fixed inputs as the review session (viscosity 0.001, 298.15 K, 10 Å reference,
    ''' solvent radius 1.4, P = Q = 2), runs the form's routines and checks the text they write
    ''' back. Friction ≈ 1.885e-11 is the Stokes value for the 10 Å sphere, so txtResfera must come
    ''' back within 0.001 of 10.
    ''' </summary>
    Private Function CheckLiteralHistoricalModels(form As parámetrosDifusion) As Object
        Dim viscosity As Double = 0.001
        Dim sphereRadius As Double = 10.0
        Dim solventRadius As Double = 1.4
        Dim friction As Double = 6.0 * Math.PI * viscosity * sphereRadius * 1.0E-10

        SetPrivate(form, "bl_txtViscosidadManual", True)
        SetPrivate(form, "bl_factorP", True)
        SetPrivate(form, "bl_factorQ", True)
        TextField(form, "txtViscosidad").Text = viscosity.ToString("R", CultureInfo.CurrentCulture)
        TextField(form, "txtfriccion").Text = friction.ToString("R", CultureInfo.CurrentCulture)
        TextField(form, "txtTemperatura").Text = (298.15).ToString("R", CultureInfo.CurrentCulture)
        TextField(form, "txtP").Text = "2"
        TextField(form, "txtQ").Text = "2"
        TextField(form, "txtrd").Text = solventRadius.ToString("R", CultureInfo.CurrentCulture)
        Invoke(form, "calcularradioatomico")

        Dim stokesRadius As Double = Value(form, "txtResfera")
        Check(Math.Abs(stokesRadius - sphereRadius) <= 0.001, "Original Stokes sphere radius reproduced")
        ' With P and Q at 2, the cylinder's a must be twice its b and the ellipsoid's b twice its
        ' a, within 0.01.
        Check(Math.Abs(Value(form, "txtCilindroa") - 2.0 * Value(form, "txtCilindrob")) <= 0.01, "Original cylinder aspect ratio reproduced")
        Check(Math.Abs(Value(form, "txtElipsoideb") - 2.0 * Value(form, "txtElipsoidea")) <= 0.01, "Original ellipsoid aspect ratio reproduced")
        Invoke(form, "CalculofactorWirtzEsfera")
        Invoke(form, "CalculofactorChenEsfera")
        Dim wirtzRadius As Double = Value(form, "txtRwirtz")
        Dim chenRadius As Double = Value(form, "txtRChen")
        ' Reference radii come from RadiusRoot, not from the form, so the 0.005 Å comparison tests
        ' the form's own iteration while allowing for its rounded text.
        Dim expectedWirtz As Double = RadiusRoot(sphereRadius, solventRadius, False)
        Dim expectedChen As Double = RadiusRoot(sphereRadius, solventRadius, True)
        Check(Math.Abs(wirtzRadius - expectedWirtz) <= 0.005, "Original Wirtz iteration agrees with independent root solve within legacy rounding")
        Check(Math.Abs(chenRadius - expectedChen) <= 0.005, "Original Chen iteration agrees with independent root solve within legacy rounding")
        ' Both factors must lie in (0, 6] for this synthetic case.
        Check(Value(form, "txtFactorWirtzEsfera") > 0 AndAlso Value(form, "txtFactorWirtzEsfera") <= 6, "Wirtz factor in bounded synthetic case")
        Check(Value(form, "txtFactorChenEsfera") > 0 AndAlso Value(form, "txtFactorChenEsfera") <= 6, "Chen factor in bounded synthetic case")

        ' Each sphere plot must hold at least one curve, and its first curve must have points.
        For Each name As String In {"zgcIterEsferaWirtz", "zgcIterEsferaChen", "zgcEsferaWirtz", "zgcEsferaChen"}
            Dim graph As ZedGraphControl = DirectCast(Member(form, name), ZedGraphControl)
            Check(graph.GraphPane.CurveList.Count > 0 AndAlso graph.GraphPane.CurveList(0).NPts > 0, "Original correction curve populated: " & name)
        Next

        Return New With {
            .referenceSphereAngstrom = sphereRadius,
            .viscosityPaS = viscosity,
            .temperatureK = 298.15,
            .solventRadiusAngstrom = solventRadius,
            .sphereAngstrom = stokesRadius,
            .wirtzAngstrom = wirtzRadius,
            .chenAngstrom = chenRadius,
            .wirtzRootReference = expectedWirtz,
            .chenRootReference = expectedChen,
            .radiusToleranceAngstrom = 0.005,
            .scope = "Bounded reproduction of original literal equations and formatting; no experimental validation."
        }
    End Function

    ''' <summary>
    ''' Bisects for the radius r where r = sphere·g(solvent/r), with g(x) = 1 + 0.695·x^2.234 for
    ''' Chen and g(x) = 1.5x + 1/(1+x) otherwise. For the checked inputs the bracket is [10, 24]: at
    ''' 10 the right side exceeds r, at 24 it is below, so the root lies inside. 100 halvings of 14
    ''' Å reach double precision; Wirtz converges near 10.80 and Chen near 10.08.
    ''' </summary>
    Private Function RadiusRoot(sphere As Double, solvent As Double, chen As Boolean) As Double
        Dim low As Double = sphere
        Dim high As Double = sphere + 10.0 * solvent
        For i As Integer = 0 To 99
            Dim middle As Double = (low + high) / 2.0
            Dim ratio As Double = solvent / middle
            Dim residual As Double = If(chen, sphere * (1.0 + 0.695 * ratio ^ 2.234), sphere * (1.5 * ratio + 1.0 / (1.0 + ratio)))
            ' A midpoint above the right-hand side means the root is lower, so the upper bound
            ' moves down.
            If middle > residual Then high = middle Else low = middle
        Next
        Return (low + high) / 2.0
    End Function

    ''' <summary>
    ''' Proves a control can be brought on screen: it must be visible and sized, each auto-scrolling
    ''' ancestor below the form is scrolled to it, and its screen rectangle clipped by every
    ''' ancestor's client area must exceed 12 px each way. With requireWholeField, or for names
    ''' starting with zgc, nearly the whole client height must be visible.
    ''' </summary>
    Private Sub CheckReachable(form As Form, control As Control, requireWholeField As Boolean)
        Check(control.Visible AndAlso control.Width > 0 AndAlso control.Height > 0, "Control visible and laid out: " & control.Name)
        Dim parent As Control = control.Parent
        While parent IsNot Nothing AndAlso parent IsNot form
            Dim container As ScrollableControl = TryCast(parent, ScrollableControl)
            If container IsNot Nothing AndAlso container.AutoScroll Then
                container.ScrollControlIntoView(control)
                Dim location As Point = container.PointToClient(control.PointToScreen(Point.Empty))
                ' AutoScrollPosition reads back negative offsets but is set with positive ones,
                ' hence the negation. Example: a control top at −30 lowers y by 30; a bottom 40 px
                ' past the client edge raises it by 40; Math.Max keeps y at 0 or more, and the
                ' horizontal offset is kept.
                Dim y As Integer = -container.AutoScrollPosition.Y
                If location.Y < 0 Then
                    y += location.Y
                ElseIf location.Y + control.Height > container.ClientSize.Height Then
                    y += location.Y + control.Height - container.ClientSize.Height
                End If
                container.AutoScrollPosition = New Point(-container.AutoScrollPosition.X, Math.Max(0, y))
            End If
            parent = parent.Parent
        End While
        Application.DoEvents()
        Dim actual As Rectangle = control.RectangleToScreen(control.ClientRectangle)
        Dim visible As Rectangle = actual
        parent = control.Parent
        ' This loop runs to the top of the chain, so the form's own client area also clips the
        ' result.
        While parent IsNot Nothing
            visible.Intersect(parent.RectangleToScreen(parent.ClientRectangle))
            parent = parent.Parent
        End While
        Check(visible.Width > 12 AndAlso visible.Height > 12, "Control reachable in viewport: " & control.Name)
        If requireWholeField OrElse control.Name.StartsWith("zgc", StringComparison.OrdinalIgnoreCase) Then
            ' Records bounds, client size and scroll offset for every level from the control
            ' upward, used only in the failure message.
            Dim diagnostics As New List(Of String)()
            parent = control
            While parent IsNot Nothing
                Dim scrollParent As ScrollableControl = TryCast(parent, ScrollableControl)
                diagnostics.Add(parent.Name & " bounds=" & parent.Bounds.ToString() & " client=" & parent.ClientSize.ToString() & If(scrollParent Is Nothing, "", " scroll=" & scrollParent.AutoScrollPosition.ToString()))
                parent = parent.Parent
            End While
            ' Allows the visible part to fall up to 2 px short of the full client height.
            Check(visible.Height >= control.ClientSize.Height - 2,
                  "Control completely reachable by scrolling: " & control.Name & "; actual=" & actual.ToString() & "; visible=" & visible.ToString() & "; " & String.Join(" | ", diagnostics))
        End If
    End Sub

    ''' <summary>
    ''' Walks the whole subtree, moving every auto-scrolling container, the starting control
    ''' included, back to its top-left offset.
    ''' </summary>
    Private Sub ResetScrolls(parent As Control)
        Dim scrollParent As ScrollableControl = TryCast(parent, ScrollableControl)
        If scrollParent IsNot Nothing AndAlso scrollParent.AutoScroll Then
            scrollParent.AutoScrollPosition = Point.Empty
        End If
        For Each child As Control In parent.Controls
            ResetScrolls(child)
        Next
    End Sub

    ''' <summary>
    ''' Repaints and processes messages before drawing so the PNG reflects the latest layout; the
    ''' bitmap is sized to the form's outer Width and Height.
    ''' </summary>
    Private Sub Capture(form As Form, path As String)
        form.Refresh()
        Application.DoEvents()
        Using bitmap As New Bitmap(form.Width, form.Height)
            form.DrawToBitmap(bitmap, New Rectangle(Point.Empty, form.Size))
            bitmap.Save(path, ImageFormat.Png)
        End Using
    End Sub

    Private Function TextField(form As Object, name As String) As TextBox
        Return DirectCast(Member(form, name), TextBox)
    End Function

    ''' <summary>
    ''' Parses in the current culture, as the inputs were written, allowing thousands separators;
    ''' text that does not parse throws FormatException, and a NaN or infinite result fails Check.
    ''' </summary>
    Private Function Value(form As Object, name As String) As Double
        Dim result As Double = Double.Parse(TextField(form, name).Text, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture)
        Check(Not Double.IsNaN(result) AndAlso Not Double.IsInfinity(result), "Finite original result: " & name)
        Return result
    End Function

    ''' <summary>
    ''' Same lookup order as in LegacyReviewSession: instance field, then property, else
    ''' MissingMemberException.
    ''' </summary>
    Private Function Member(form As Object, name As String) As Object
        Dim field As FieldInfo = form.GetType().GetField(name, Flags)
        If field IsNot Nothing Then Return field.GetValue(form)

        Dim [property] As PropertyInfo = form.GetType().GetProperty(name, Flags)
        If [property] IsNot Nothing Then Return [property].GetValue(form, Nothing)

        Throw New MissingMemberException(form.GetType().Name, name)
    End Function

    Private Sub SetPrivate(form As Object, name As String, value As Object)
        Dim field As FieldInfo = form.GetType().GetField(name, Flags)
        If field Is Nothing Then Throw New MissingFieldException(form.GetType().Name, name)
        field.SetValue(form, value)
    End Sub

    ''' <summary>
    ''' Passes Nothing as arguments, so only parameterless methods can be called this way.
    ''' </summary>
    Private Sub Invoke(form As Object, name As String)
        Dim method As MethodInfo = form.GetType().GetMethod(name, Flags)
        If method Is Nothing Then Throw New MissingMethodException(form.GetType().Name, name)
        method.Invoke(form, Nothing)
    End Sub

    ''' <summary>
    ''' Every check funnels through here; the prefixed message identifies which layout or
    ''' reproduction rule failed.
    ''' </summary>
    Private Sub Check(condition As Boolean, text As String)
        If Not condition Then Throw New InvalidOperationException("Scientific layout QA: " & text)
    End Sub

End Module
