' Hosts three navigation trees (projects, system data and operations) on the left side of
' SplitContainer1, and opens the matching child screen inside Panel2 when a node is clicked.
' _identidad_usuario stores the user id, fills odt with that user's project rows and calls
' CargarArbol, so it has to run before any click handler, because those handlers read odt and
' identidad_usuario. Each click handler first scans Panel2's controls for one whose Tag equals the
' node text and brings that control forward. Otherwise it builds the screen, hosts it through
' AgregarAlPanel, localizes it and shows it. Node captions depend on My.Settings.Idioma (1, 2 or
' 3), and the click handlers compare node text against the same caption lists, so the two must
' agree.
Imports System.Threading

Public Class _gestionDatos

    ''' <summary>
    ''' Holds the splitter distance as laid out when the form loads, read before the window is
    ''' maximized.
    ''' </summary>
    Dim splitDistancia As Integer
    ''' <summary>
    ''' User id handed in through _identidad_usuario; it is used to query projects and is passed on
    ''' to the screens that take a user.
    ''' </summary>
    Dim identidad_usuario As Integer
    ''' <summary>
    ''' Project rows of the current user. Nodes are added in row order, so row order equals node
    ''' order in tvProyectos, and the project click handler relies on that to turn a node index into
    ''' a row.
    ''' </summary>
    Dim odt As New DataTable
    ''' <summary>
    ''' Screen position worked out in the operations click handler from the clicked node's width and
    ''' the form's location.
    ''' </summary>
    Dim x, y As Integer

    Private Sub _gestionDatos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        splitDistancia = SplitContainer1.SplitterDistance
        Try
            ' A failure to maximize is shown to the user as an information box instead of stopping
            ' the load.
            Me.WindowState = FormWindowState.Maximized
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Column 1 of each row becomes a project node's text, and column 0 is read later by position
    ''' when that node is clicked. Project nodes are added whatever the language, but the other two
    ''' trees are filled only when Idioma is 1, 2 or 3; any other value leaves them empty.
    ''' </summary>
    Private Sub CargarArbol(odt As DataTable)
        For Each dr As DataRow In odt.Rows
            tvProyectos.Nodes.Add(dr(1))
        Next
        If My.Settings.Idioma = 1 Then
            tvDatosSistema.Nodes.Add("Experimentos")
            tvDatosSistema.Nodes.Add("Patrones")
            tvDatosSistema.Nodes.Add("Viscosidades")
            tvDatosSistema.Nodes.Add("Núcleos")
            tvDatosSistema.Nodes.Add("Mis secuencias")
            tvDatosSistema.Nodes.Add("Mis paths")
            ' Icons are assigned by comparing captions, so each test string has to equal the text
            ' added just above, otherwise that node keeps the TreeView's default image.
            For Each tn As TreeNode In tvDatosSistema.Nodes
                If tn.Text = "Experimententos" Then
                    tn.ImageIndex = 0
                    tn.SelectedImageIndex = 0
                ElseIf tn.Text = "Patrones" Then
                    tn.ImageIndex = 3
                ElseIf tn.Text = "Viscosidades" Then
                    tn.ImageIndex = 2
                ElseIf tn.Text = "Núcleos" Then
                    tn.ImageIndex = 4
                ElseIf tn.Text = "Mis secuencias" Then
                    tn.ImageIndex = 1
                ElseIf tn.Text = "Mis paths" Then
                    tn.ImageIndex = 5
                End If
            Next
            ' The order of these six adds matters: Nodes(1) below is the second one added, and it
            ' receives the two child nodes.
            tvOperaciones.Nodes.Add("Comparación")
            tvOperaciones.Nodes.Add("Teoría de microfricción")
            tvOperaciones.Nodes.Add("Teoría de errores")
            tvOperaciones.Nodes.Add("Predicción del peso molecular")
            tvOperaciones.Nodes.Add("Supresión del disolvente")
            tvOperaciones.Nodes.Add("Anular el término convectivo")
            ' Index 1 is the microfriction caption added second above; Wirtz and Chen become its
            ' children and reach tvOperaciones_NodeMouseClick with their own text.
            With tvOperaciones.Nodes(1)
                .Nodes.Add("Wirtz")
                .Nodes.Add("Chen")
            End With

        ElseIf My.Settings.Idioma = 2 Then
            tvDatosSistema.Nodes.Add("Experiments")
            tvDatosSistema.Nodes.Add("Standards")
            tvDatosSistema.Nodes.Add("Viscosities")
            tvDatosSistema.Nodes.Add("Nucleus")
            tvDatosSistema.Nodes.Add("Own sequences")
            tvDatosSistema.Nodes.Add("Own paths")
            ' Same icon mapping as the Spanish branch: experiments 0, sequences 1, viscosities 2,
            ' standards 3, nucleus 4, paths 5. Only the experiments node also gets a
            ' SelectedImageIndex, so the other nodes fall back to the TreeView's selected image
            ' when selected.
            For Each tn As TreeNode In tvDatosSistema.Nodes
                If tn.Text = "Experiments" Then
                    tn.ImageIndex = 0
                    tn.SelectedImageIndex = 0
                ElseIf tn.Text = "Standards" Then
                    tn.ImageIndex = 3
                ElseIf tn.Text = "Viscosities" Then
                    tn.ImageIndex = 2
                ElseIf tn.Text = "Nucleus" Then
                    tn.ImageIndex = 4
                ElseIf tn.Text = "Own sequences" Then
                    tn.ImageIndex = 1
                ElseIf tn.Text = "Own paths" Then
                    tn.ImageIndex = 5
                End If
            Next
            tvOperaciones.Nodes.Add("Comparison")
            tvOperaciones.Nodes.Add("Microfriction theory")
            tvOperaciones.Nodes.Add("Error theory")
            tvOperaciones.Nodes.Add("Molecular weight prediction")
            tvOperaciones.Nodes.Add("Solvent suppression")
            tvOperaciones.Nodes.Add("Avoid convection")
            With tvOperaciones.Nodes(1)
                .Nodes.Add("Wirtz")
                .Nodes.Add("Chen")
            End With
        ElseIf My.Settings.Idioma = 3 Then
            tvDatosSistema.Nodes.Add("Versuche")
            ' This caption is spelled the same as in the English list, so the click handler's
            ' English and German branches both match this text.
            tvDatosSistema.Nodes.Add("Standards")
            tvDatosSistema.Nodes.Add("Viskositäten")
            tvDatosSistema.Nodes.Add("Kerne")
            tvDatosSistema.Nodes.Add("Meine sequenzen")
            tvDatosSistema.Nodes.Add("Meine paths")
            For Each tn As TreeNode In tvDatosSistema.Nodes
                If tn.Text = "Versuche" Then
                    tn.ImageIndex = 0
                    tn.SelectedImageIndex = 0
                ElseIf tn.Text = "Standards" Then
                    tn.ImageIndex = 3
                ElseIf tn.Text = "Viskositäten" Then
                    tn.ImageIndex = 2
                ElseIf tn.Text = "Kerne" Then
                    tn.ImageIndex = 4
                ElseIf tn.Text = "Meine sequenzen" Then
                    tn.ImageIndex = 1
                ElseIf tn.Text = "Meine paths" Then
                    tn.ImageIndex = 5
                End If
            Next
            tvOperaciones.Nodes.Add("Vergleich")
            tvOperaciones.Nodes.Add("Mikroreibung Theorie")
            tvOperaciones.Nodes.Add("Error theory")
            tvOperaciones.Nodes.Add("Molekulargewicht Prognose")
            tvOperaciones.Nodes.Add("Lösemittel Unterdrückung")
            tvOperaciones.Nodes.Add("Vermeiden Konvektion")
            ' Wirtz and Chen keep the same text in every language, so the operations handler sees
            ' the same child captions whatever the setting.
            With tvOperaciones.Nodes(1)
                .Nodes.Add("Wirtz")
                .Nodes.Add("Chen")
            End With
        End If

    End Sub
    ''' <summary>
    ''' Re-queries with the id stored by _identidad_usuario and replaces odt, then appends one
    ''' project node per row to whatever tvProyectos already holds. The system and operations trees
    ''' are left as they are.
    ''' </summary>
    Public Sub ReCargarArbol()
        odt = solicitudesparalagestionDatos.Cargar_NombreProyecto_where_usuario(identidad_usuario)
        For Each dr As DataRow In odt.Rows
            tvProyectos.Nodes.Add(dr(1))
        Next
    End Sub
    ''' <summary>
    ''' Must run before the trees are used, because it sets the id that the click handlers pass on
    ''' and fills odt, whose row positions tvProyectos clicks index into.
    ''' </summary>
    Public Sub _identidad_usuario(id As Integer)
        identidad_usuario = id
        odt = solicitudesparalagestionDatos.Cargar_NombreProyecto_where_usuario(identidad_usuario)
        CargarArbol(odt)
    End Sub
    ''' <summary>
    ''' Starts a message loop for a centered waitForm on the calling thread and returns only when
    ''' that form closes, so it blocks whichever thread runs it; tvOperaciones_NodeMouseClick builds
    ''' a Thread around it.
    ''' </summary>
    Public Sub wForm()
        Application.Run(New waitForm With {.StartPosition = FormStartPosition.CenterScreen})
    End Sub
    ''' <summary>
    ''' Opens, or brings forward, the project screen for a clicked project node, and hands it the
    ''' row's id from odt.
    ''' </summary>
    Private Sub tvProyectos_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvProyectos.NodeMouseClick
        Try
            Dim nodoSeleccionado As TreeNode = e.Node
            Dim volver As Boolean = True 'bandera
            Dim _identificacion As Integer
            ' The node's position doubles as the row index: clicking the third project node reads
            ' column 0 of odt.Rows(2). An index beyond odt's rows throws, and the outer Catch ends
            ' the click silently.
            _identificacion = odt.Rows(e.Node.Index).Item(0)

            For Each c As Control In SplitContainer1.Panel2.Controls
                ' Shared Equals returns False for a control whose Tag is Nothing and compares two
                ' strings by value, so only a Tag set from the same caption matches.
                If Equals(c.Tag, nodoSeleccionado.Text) Then
                    volver = True
                    c.BringToFront() 'Tratalo así cuando encontraste la coincidencia
                    Exit For 'no hay necesidad que siga buscando
                End If
                volver = False 'volver pasa a False, cuando NO encontrás control con un nombre y twextbox igual al buscad
            Next

            ' If the panel is empty, the loop never runs and volver keeps its initial True, so the
            ' Count = 0 test is what opens the first screen. Otherwise volver is True only when a
            ' control's Tag (its caption when it was opened) matched the node text.
            If volver = False OrElse SplitContainer1.Panel2.Controls.Count = 0 Then 'interviene la bandera
                ' The previous wait-cursor state is kept so the Finally block restores it whether
                ' or not the screen opens.
                Dim cursorAnterior As Boolean = UseWaitCursor
                UseWaitCursor = True
                Try
                    Try
                        Dim _gestionProyectos As New gestionProyectos
                        ' AgregarAlPanel keeps this node text in Tag, where open screens are found
                        ' again, so a second click brings this one forward instead of opening
                        ' another.
                        _gestionProyectos.Text = nodoSeleccionado.Text
                        AgregarAlPanel(_gestionProyectos)
                        _gestionProyectos.renombreObjetosIdioma(My.Settings.Idioma)
                        _gestionProyectos.Show()
                        ' datosBusquedaBBDD runs on the already hosted and shown form, and
                        ' receives the user id, the project name, the whole odt and the id read
                        ' from column 0. Any exception here is swallowed by the empty Catch.
                        _gestionProyectos.datosBusquedaBBDD(identidad_usuario, nodoSeleccionado.Text, odt, _identificacion)
                    Catch ex As Exception
                    End Try
                Finally
                    UseWaitCursor = cursorAnterior
                End Try
            End If

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Opens the screen behind a system data node. The screen is chosen by its caption in the
    ''' current language, not by the node's position.
    ''' </summary>
    Private Sub tvDatosSistema_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvDatosSistema.NodeMouseClick
        Dim nodoSeleccionado As TreeNode
        Try
            nodoSeleccionado = e.Node
            Dim volver As Boolean = True 'bandera
            For Each c As Control In SplitContainer1.Panel2.Controls
                If Equals(c.Tag, nodoSeleccionado.Text) Then
                    volver = True
                    c.BringToFront() 'Tratalo así cuando encontraste la coincidencia
                    Exit For 'no hay necesidad que siga buscando
                End If
                volver = False 'volver pasa a False, cuando NO encontrás control con un nombre y twextbox igual al buscad
            Next

            If volver = False OrElse SplitContainer1.Panel2.Controls.Count = 0 Then 'interviene la bandera
                Dim cursorAnterior As Boolean = UseWaitCursor
                UseWaitCursor = True
                Try
                    Try
                        ' Captions are compared against the list for the current Idioma, so the
                        ' tree must have been built under the same setting; a caption that matches
                        ' nothing opens no screen.
                        If My.Settings.Idioma = 1 Then
                            If nodoSeleccionado.Text = "Experimentos" Then
                                nodoSeleccionado.ImageIndex = 0
                                nodoSeleccionado.SelectedImageIndex = 0
                                ' The experiments, sequences and paths screens receive the user id
                                ' through usuario; the standards, viscosities and nucleus screens
                                ' are opened without it.
                                Dim _Proyectos As New _Proyectos
                                _Proyectos.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Proyectos)
                                _Proyectos.renombreObjetosIdioma(My.Settings.Idioma)
                                _Proyectos.usuario(identidad_usuario)
                                _Proyectos.Show()
                            ElseIf nodoSeleccionado.Text = "Patrones" Then
                                ' Setting both indices here keeps the icon while the node is
                                ' selected, which CargarArbol does only for the experiments node.
                                nodoSeleccionado.ImageIndex = 3
                                nodoSeleccionado.SelectedImageIndex = 3
                                Dim _Patrones As New _Patrones
                                _Patrones.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Patrones)
                                _Patrones.renombreObjetosIdioma(My.Settings.Idioma)
                                _Patrones.Show()
                            ElseIf nodoSeleccionado.Text = "Viscosidades" Then
                                nodoSeleccionado.ImageIndex = 2
                                nodoSeleccionado.SelectedImageIndex = 2
                                Dim _Viscosidades As New _Viscosidades
                                _Viscosidades.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Viscosidades)
                                _Viscosidades.renombreObjetosIdioma(My.Settings.Idioma)
                                _Viscosidades.Show()
                            ElseIf nodoSeleccionado.Text = "Núcleos" Then
                                nodoSeleccionado.ImageIndex = 4
                                nodoSeleccionado.SelectedImageIndex = 4
                                Dim _Nucleos As New _Nucleos
                                _Nucleos.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Nucleos)
                                _Nucleos.renombreObjetosIdioma(My.Settings.Idioma)
                                _Nucleos.Show()
                            ElseIf nodoSeleccionado.Text = "Mis secuencias" Then
                                nodoSeleccionado.ImageIndex = 1
                                nodoSeleccionado.SelectedImageIndex = 1
                                Dim _Missecuencias As New _Missecuencias
                                _Missecuencias.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Missecuencias)
                                _Missecuencias.renombreObjetosIdioma(My.Settings.Idioma)
                                _Missecuencias.usuario(identidad_usuario)
                                _Missecuencias.Show()
                            ElseIf nodoSeleccionado.Text = "Mis paths" Then
                                nodoSeleccionado.ImageIndex = 5
                                nodoSeleccionado.SelectedImageIndex = 5
                                Dim _Mispaths As New _Mispaths
                                _Mispaths.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Mispaths)
                                _Mispaths.renombreObjetosIdioma(My.Settings.Idioma)
                                _Mispaths.usuario(identidad_usuario)
                                _Mispaths.Show()
                            End If
                        ElseIf My.Settings.Idioma = 2 Then
                            ' Same six screens in the same order as the Spanish branch, matched
                            ' against the English captions.
                            If nodoSeleccionado.Text = "Experiments" Then
                                nodoSeleccionado.ImageIndex = 0
                                nodoSeleccionado.SelectedImageIndex = 0
                                Dim _Proyectos As New _Proyectos
                                _Proyectos.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Proyectos)
                                _Proyectos.renombreObjetosIdioma(My.Settings.Idioma)
                                _Proyectos.usuario(identidad_usuario)
                                _Proyectos.Show()
                            ElseIf nodoSeleccionado.Text = "Standards" Then
                                nodoSeleccionado.ImageIndex = 3
                                nodoSeleccionado.SelectedImageIndex = 3
                                Dim _Patrones As New _Patrones
                                _Patrones.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Patrones)
                                _Patrones.renombreObjetosIdioma(My.Settings.Idioma)
                                _Patrones.Show()
                            ElseIf nodoSeleccionado.Text = "Viscosities" Then
                                nodoSeleccionado.ImageIndex = 2
                                nodoSeleccionado.SelectedImageIndex = 2
                                Dim _Viscosidades As New _Viscosidades
                                _Viscosidades.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Viscosidades)
                                _Viscosidades.renombreObjetosIdioma(My.Settings.Idioma)
                                _Viscosidades.Show()
                            ElseIf nodoSeleccionado.Text = "Nucleus" Then
                                nodoSeleccionado.ImageIndex = 4
                                nodoSeleccionado.SelectedImageIndex = 4
                                Dim _Nucleos As New _Nucleos
                                _Nucleos.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Nucleos)
                                _Nucleos.renombreObjetosIdioma(My.Settings.Idioma)
                                _Nucleos.Show()
                            ElseIf nodoSeleccionado.Text = "Own sequences" Then
                                nodoSeleccionado.ImageIndex = 1
                                nodoSeleccionado.SelectedImageIndex = 1
                                Dim _Missecuencias As New _Missecuencias
                                _Missecuencias.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Missecuencias)
                                _Missecuencias.renombreObjetosIdioma(My.Settings.Idioma)
                                _Missecuencias.usuario(identidad_usuario)
                                _Missecuencias.Show()
                            ElseIf nodoSeleccionado.Text = "Own paths" Then
                                nodoSeleccionado.ImageIndex = 5
                                nodoSeleccionado.SelectedImageIndex = 5
                                Dim _Mispaths As New _Mispaths
                                _Mispaths.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Mispaths)
                                _Mispaths.renombreObjetosIdioma(My.Settings.Idioma)
                                _Mispaths.usuario(identidad_usuario)
                                _Mispaths.Show()
                            End If
                        ElseIf My.Settings.Idioma = 3 Then
                            ' German captions for the same six screens; the standards caption is
                            ' the same text as in English.
                            If nodoSeleccionado.Text = "Versuche" Then
                                nodoSeleccionado.ImageIndex = 0
                                nodoSeleccionado.SelectedImageIndex = 0
                                Dim _Proyectos As New _Proyectos
                                _Proyectos.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Proyectos)
                                _Proyectos.renombreObjetosIdioma(My.Settings.Idioma)
                                _Proyectos.usuario(identidad_usuario)
                                _Proyectos.Show()
                            ElseIf nodoSeleccionado.Text = "Standards" Then
                                nodoSeleccionado.ImageIndex = 3
                                nodoSeleccionado.SelectedImageIndex = 3
                                Dim _Patrones As New _Patrones
                                _Patrones.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Patrones)
                                _Patrones.renombreObjetosIdioma(My.Settings.Idioma)
                                _Patrones.Show()
                            ElseIf nodoSeleccionado.Text = "Viskositäten" Then
                                nodoSeleccionado.ImageIndex = 2
                                nodoSeleccionado.SelectedImageIndex = 2
                                Dim _Viscosidades As New _Viscosidades
                                _Viscosidades.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Viscosidades)
                                _Viscosidades.renombreObjetosIdioma(My.Settings.Idioma)
                                _Viscosidades.Show()
                            ElseIf nodoSeleccionado.Text = "Kerne" Then
                                nodoSeleccionado.ImageIndex = 4
                                nodoSeleccionado.SelectedImageIndex = 4
                                Dim _Nucleos As New _Nucleos
                                _Nucleos.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Nucleos)
                                _Nucleos.renombreObjetosIdioma(My.Settings.Idioma)
                                _Nucleos.Show()
                            ElseIf nodoSeleccionado.Text = "Meine sequenzen" Then
                                nodoSeleccionado.ImageIndex = 1
                                nodoSeleccionado.SelectedImageIndex = 1
                                Dim _Missecuencias As New _Missecuencias
                                _Missecuencias.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Missecuencias)
                                _Missecuencias.renombreObjetosIdioma(My.Settings.Idioma)
                                _Missecuencias.usuario(identidad_usuario)
                                _Missecuencias.Show()
                            ElseIf nodoSeleccionado.Text = "Meine paths" Then
                                nodoSeleccionado.ImageIndex = 5
                                nodoSeleccionado.SelectedImageIndex = 5
                                Dim _Mispaths As New _Mispaths
                                _Mispaths.Text = nodoSeleccionado.Text
                                AgregarAlPanel(_Mispaths)
                                _Mispaths.renombreObjetosIdioma(My.Settings.Idioma)
                                _Mispaths.usuario(identidad_usuario)
                                _Mispaths.Show()
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Finally
                    ' Restored here even when the inner Catch has swallowed an exception raised
                    ' while building the screen.
                    UseWaitCursor = cursorAnterior
                End Try
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Hosts a child screen in Panel2 and keeps its caption at that moment (the node text) in Tag,
    ''' where the trees look for open screens; the screens may change their own caption later.
    ''' MdiParent makes the form non-top-level, which Controls.Add needs; Mono refuses a form with
    ''' an MDI parent in a panel, so there it is only made non-top-level.
    ''' </summary>
    Private Sub AgregarAlPanel(hijo As Form)
        hijo.Tag = hijo.Text
        If RunsOnMono Then
            hijo.TopLevel = False
        Else
            hijo.MdiParent = Me
        End If
        ' Hosted screens stay in Panel2's Controls, which each tree handler scans on every click
        ' to find a screen by its Tag.
        Me.SplitContainer1.Panel2.Controls.Add(hijo)
    End Sub
    ''' <summary>
    ''' Lets child screens ask the owning Form1 to reload its paths. The owner must be a Form1:
    ''' CType throws InvalidCastException for any other type, and a missing owner gives Nothing, so
    ''' the call then throws NullReferenceException.
    ''' </summary>
    Public Sub recargarPATHFORM1()
        CType(Owner, Form1).nuevosPATHIntroducido()
    End Sub
    ''' <summary>
    ''' Opens the screen for an operations node. Unlike the data handler, it sets no wait cursor and
    ''' does not localize the screen it opens.
    ''' </summary>
    Private Sub tvOperaciones_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvOperaciones.NodeMouseClick
        Dim nodoSeleccionado As TreeNode
        Try
            nodoSeleccionado = e.Node
            Dim volver As Boolean = True 'bandera
            ' Example: a node 120 pixels wide on a form at X 100 gives x = 220; with e.Y 40, form
            ' Y 50 and GroupBox2 at Y 100, y = 40 + 50 + 100 - 73 = 117.
            x = e.Node.Bounds.Width + Me.Location.X
            y = e.Y + Me.Location.Y + GroupBox2.Location.Y - 73
            For Each c As Control In SplitContainer1.Panel2.Controls
                ' Function screens are matched by the Tag that AgregarAlPanel keeps, like the other trees, so
                ' a function named like a data screen would bring that screen forward.
                If Equals(c.Tag, nodoSeleccionado.Text) Then
                    volver = True
                    c.BringToFront() 'Tratalo así cuando encontraste la coincidencia
                    Exit For 'no hay necesidad que siga buscando
                End If
                volver = False 'volver pasa a False, cuando NO encontrás control con un nombre y twextbox igual al buscar
            Next
            If volver = False OrElse SplitContainer1.Panel2.Controls.Count = 0 Then 'interviene la bandera
                Dim t As New Thread(New ThreadStart(AddressOf wForm))
                Try
                    ' The comparison screen is matched by the current language's caption and
                    ' hosted like the data screens, without a user id.
                    If My.Settings.Idioma = 1 Then
                        If nodoSeleccionado.Text = "Comparación" Then
                            Dim formComparacion As New _Comparación()
                            formComparacion.Text = nodoSeleccionado.Text
                            AgregarAlPanel(formComparacion)
                            formComparacion.Show()
                        End If
                    ElseIf My.Settings.Idioma = 2 Then
                        If nodoSeleccionado.Text = "Comparison" Then
                            Dim formComparacion As New _Comparación()
                            formComparacion.Text = nodoSeleccionado.Text
                            AgregarAlPanel(formComparacion)
                            formComparacion.Show()
                        ElseIf nodoSeleccionado.Text = "Microfriction theory" Then
                        ElseIf nodoSeleccionado.Text = "Wirtz" Then
                        ElseIf nodoSeleccionado.Text = "Chen" Then
                        ElseIf nodoSeleccionado.Text = "Error theory" Then
                        ElseIf nodoSeleccionado.Text = "Molecular weight prediction" Then
                        ElseIf nodoSeleccionado.Text = "Solvent suppression" Then
                        ElseIf nodoSeleccionado.Text = "Avoid convection" Then
                        End If
                    ElseIf My.Settings.Idioma = 3 Then
                        If nodoSeleccionado.Text = "Vergleich" Then
                            Dim formComparacion As New _Comparación()
                            formComparacion.Text = nodoSeleccionado.Text
                            AgregarAlPanel(formComparacion)
                            formComparacion.Show()
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Loads translation rows for this form's Name and the given language. Column 3 holds a target
    ''' name, compared after trimming, and column 5 holds the text to apply; the literal "me"
    ''' targets the form caption. Example: a row whose column 3 is "nbFunciones " trims to
    ''' nbFunciones and sets that control's text to the trimmed column 5. Rows naming anything else
    ''' are ignored, and when several rows match, the last one's text is kept.
    ''' </summary>
    Public Sub renombreObjetosIdioma(Idioma As Integer)
        Dim dt As New DataTable
        dt = moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Me.Name)
        For Each dr As DataRow In dt.Rows
            '------------------------------------------------------------------
            If "me" = Trim(dr(3)) Then
                Dim icrs As String = Trim(dr(5))
                Me.Text = icrs
            End If
            '------------------------------------------------------------------
            If nbDatosSistema.Name = Trim(dr(3)) Then
                Dim icrs As String = Trim(dr(5))
                nbDatosSistema.Text = icrs
            End If
            If nbFunciones.Name = Trim(dr(3)) Then
                Dim icrs As String = Trim(dr(5))
                nbFunciones.Text = icrs
            End If
        Next
    End Sub

    Private Sub tvDatosSistema_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvDatosSistema.AfterSelect

    End Sub
    ''' <summary>
    ''' Toggles the navigation side between 50 and 250 pixels based on the current splitter
    ''' position. Any distance above 50, such as 250 or 120, collapses to 50, while 50 or less
    ''' expands to 250. The splitter distance and NaviBar1's width are kept equal.
    ''' </summary>
    Private Sub NaviBar1_CollapsedChanged(sender As Object, e As EventArgs) Handles NaviBar1.CollapsedChanged
        If SplitContainer1.SplitterDistance > 50 Then
            SplitContainer1.SplitterDistance = 50
            NaviBar1.Width = 50
        Else
            SplitContainer1.SplitterDistance = 250
            NaviBar1.Width = 250
        End If
    End Sub

    Private Sub tvProyectos_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvProyectos.AfterSelect

    End Sub

    Private Sub tvOperaciones_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvOperaciones.AfterSelect

    End Sub

End Class
