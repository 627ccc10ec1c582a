''' <summary>
''' Opens help and about windows for an owner form, keeping at most one live help window per owner
''' by reusing it instead of opening another. The public entry points pass a navigation mode (0, 1
''' or 2) and an optional topic key to OpenHelp, which either creates and shows a window or
''' retargets the existing one. TopicKeyFor picks the topic from the owner's runtime type name and,
''' for two forms, from which tab is selected. The Create functions build windows that are not shown
''' and have no owner.
''' </summary>
Public Module LegacyHelp

    Public Sub ShowContents(owner As IWin32Window)
        ' A non-Form owner becomes Nothing here, so it shares the single ownerless help window.
        OpenHelp(TryCast(owner, Form), "start", 0)
    End Sub

    Public Sub ShowIndex(owner As IWin32Window)
        OpenHelp(TryCast(owner, Form), Nothing, 1)
    End Sub

    Public Sub ShowSearch(owner As IWin32Window)
        OpenHelp(TryCast(owner, Form), Nothing, 2)
    End Sub

    Public Sub ShowContext(owner As Form)
        OpenHelp(owner, TopicKeyFor(owner), 0)
    End Sub

    Public Sub ShowTopic(owner As IWin32Window, topicKey As String)
        OpenHelp(TryCast(owner, Form), topicKey, 0)
    End Sub

    Private Sub OpenHelp(owner As Form, topicKey As String, mode As Integer)
        ' Windows are matched by owner identity, so a Nothing owner finds only ownerless windows;
        ' disposed windows are skipped so a new one is created.
        Dim helpWindow = Application.OpenForms.Cast(Of Form)().OfType(Of LegacyHelpWindow)().
            FirstOrDefault(Function(item) Not item.IsDisposed AndAlso item.Owner Is owner)

        If helpWindow Is Nothing Then
            helpWindow = New LegacyHelpWindow(mode, topicKey)
            helpWindow.Show(owner)
        Else
            helpWindow.SetNavigationMode(mode)
            ' A null or empty key leaves the reused window on its current topic.
            If Not String.IsNullOrEmpty(topicKey) Then
                helpWindow.SelectTopicByKey(topicKey)
            End If
            helpWindow.BringToFront()
            helpWindow.Activate()
        End If

        ' Runs for both new and reused windows, so search mode always ends with search focused.
        If mode = 2 Then
            helpWindow.FocusSearch()
        End If
    End Sub

    Public Function TopicKeyFor(owner As Form) As String
        ' A missing owner falls back to the start topic.
        If owner Is Nothing Then Return "start"

        Select Case owner.GetType().Name
            Case "ajusteGrafica"
                Return "fit"
            Case "parámetrosDifusion"
                Dim tabs = owner.Controls.Find("tcParametros", True).OfType(Of TabControl)().FirstOrDefault()
                If tabs Is Nothing Then Return "diffusion"
                ' For example, tab 1 gives "shape" and tab 2 gives "correction"; tab 0 or any
                ' other index gives "diffusion".
                Return If(tabs.SelectedIndex = 1, "shape", If(tabs.SelectedIndex = 2, "correction", "diffusion"))
            Case "ConfiguracionAplicacion"
                Dim tabs = owner.Controls.Find("tcca", True).OfType(Of TabControl)().FirstOrDefault()
                Return If(tabs IsNot Nothing AndAlso tabs.SelectedIndex = 1, "workspace", "settings")
            Case "_Mispaths", "seleccionarCarpetas"
                ' The two type names share this case and are told apart here.
                Return If(owner.GetType().Name = "seleccionarCarpetas", "bruker", "workspace")
            Case "_Missecuencias", "secuenciasPropias"
                Return "sequence"
            Case "_Patrones", "verPatron", "nuevoPatron"
                Return "calibration"
            Case "_Nucleos", "nuevoNucleo"
                Return "nuclei"
            Case "_Viscosidades", "verViscosidad", "nuevaViscosidad"
                Return "viscosity"
            Case "_Proyectos", "gestionProyectos"
                Return "projects"
            Case "_gestionDatos", "gestionDatos"
                Return "catalog"
            Case "opcionesInformaGrafica", "opcionesInformeDifusion", "opcionesInformeGraficapdf", "visorPDF"
                Return "export"
            Case "FormulaViewerWindow"
                Return "formula"
            Case "CloudLoginWindow"
                Return "session"
            Case Else
                Return "start"
        End Select
    End Function

    Public Sub ShowAbout(owner As IWin32Window)
        CreateAboutWindow().Show(TryCast(owner, Form))
    End Sub

    Public Function CreateContentsWindow() As Form
        Return New LegacyHelpWindow(0, Nothing)
    End Function

    Public Function CreateIndexWindow() As Form
        Return New LegacyHelpWindow(1, Nothing)
    End Function

    Public Function CreateSearchWindow() As Form
        Return New LegacyHelpWindow(2, Nothing)
    End Function

    Public Function CreateAboutWindow() As Form
        Return New LegacyAboutWindow()
    End Function

End Module
