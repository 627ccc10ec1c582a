' Builds and maintains the working-folder strip on the main window, keeps the per-computer working
' folder and its combo box in step, reacts to cloud session changes, and checks that a resonance
' and acquisition selection is complete before a fit. ConfigureWorkspaceLocationStrip moves the
' existing label and combo into a new strip and wires the choose and manage buttons.
' RefreshWorkspaceFolders fills the combo from database rows plus the saved current path.
' ChooseWorkingFolder inserts a row, saves and selects the path, refreshes the list, then loads it
' through LoadSelectedWorkspaceFolder. While that load runs, its loadingWorkspaceFolders flag
' turns SelectCurrentWorkingPath into a no-op.
Imports PelbeTor.SmallMolecules
Imports System.IO
Imports MySql.Data.MySqlClient
Imports ZedGraph
Partial Public Class Form1
    Inherits StudioForm


    Private Sub ConfigureWorkspaceLocationStrip()
        ' Builds the strip only once, so repeated calls add no second strip and no duplicate Click
        ' or SizeChanged handlers.
        If workspaceLocationStrip IsNot Nothing Then Exit Sub

        ' Keep using the original project-directory ComboBox.
        tsCDirectorioProyectos.ComboBox.BindingContext = tsCDirectorioProyectos.ComboBox.BindingContext
        ' Takes the label and combo off the main toolbar so they show only in the new strip, next
        ' to the two folder buttons.
        ToolStrip1.Items.Remove(ToolStripLabelDirectorio)
        ToolStrip1.Items.Remove(tsCDirectorioProyectos)

        ' The strip borrows the main toolbar's renderer so both look alike. Overflow is off so
        ' every item stays on the strip; ResizeWorkspaceLocationField stretches the combo instead.
        workspaceLocationStrip = New ToolStrip With {
            .Name = "WorkspaceLocationStrip",
            .GripStyle = ToolStripGripStyle.Hidden,
            .Stretch = True,
            .CanOverflow = False,
            .AutoSize = True,
            .Font = New Drawing.Font("Segoe UI", 11.5F),
            .Padding = New Padding(12, 4, 12, 6),
            .BackColor = Drawing.Color.White,
            .ForeColor = StudioTheme.Ink,
            .Renderer = ToolStrip1.Renderer
        }

        ' The label uses the strip's larger font so it matches the combo and buttons.
        ToolStripLabelDirectorio.Font = workspaceLocationStrip.Font
        ToolStripLabelDirectorio.Margin = New Padding(0, 0, 14, 0)
        ToolStripLabelDirectorio.TextAlign = Drawing.ContentAlignment.MiddleLeft
        ' An Idioma value of "2" selects English and "3" selects German; any other value,
        ' including empty, falls back to Spanish. The WorkspaceCaption calls below pass their
        ' texts in the same Spanish, English, German order.
        If My.Settings.Idioma = "2" Then
            ToolStripLabelDirectorio.Text = "Working folder"
        ElseIf My.Settings.Idioma = "3" Then
            ToolStripLabelDirectorio.Text = "Arbeitsordner"
        Else
            ToolStripLabelDirectorio.Text = "Carpeta de trabajo"
        End If
        tsCDirectorioProyectos.Margin = New Padding(0, 1, 0, 1)
        workspaceLocationStrip.Items.Add(ToolStripLabelDirectorio)
        workspaceLocationStrip.Items.Add(tsCDirectorioProyectos)

        ' The buttons have fixed widths with AutoSize off, so ResizeWorkspaceLocationField can
        ' subtract a known width for them.
        workspaceChooseButton = New ToolStripButton(WorkspaceCaption("Elegir carpeta…", "Choose folder…", "Ordner wählen…")) With {
            .Name = "WorkspaceChooseFolder",
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .AutoSize = False,
            .Width = 158
        }
        workspaceManageButton = New ToolStripButton(WorkspaceCaption("Gestionar", "Manage", "Verwalten")) With {
            .Name = "WorkspaceManageFolders",
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .AutoSize = False,
            .Width = 100
        }
        AddHandler workspaceChooseButton.Click, AddressOf ChooseWorkingFolder
        AddHandler workspaceManageButton.Click, AddressOf ManageWorkingFolders
        workspaceLocationStrip.Items.Add(workspaceChooseButton)
        workspaceLocationStrip.Items.Add(workspaceManageButton)

        ' The vertical offset puts the strip under the menu and the main toolbar in the top panel,
        ' plus a 4-pixel gap.
        ' Mono ignores the offset and keeps the new strip at 25 pixels, which clips its items; while
        ' its row lays the strip out, a nested layout of the panel leaves it at the panel's top,
        ' behind the menu. So under Mono the strip takes its preferred height first and its row's
        ' place after.
        If RunsOnMono Then workspaceLocationStrip.Height = workspaceLocationStrip.PreferredSize.Height
        ' For example, a 24-pixel menu and a 25-pixel toolbar put the strip at y = 24 + 25 + 4 =
        ' 53.
        ToolStripContainer1.TopToolStripPanel.Join(workspaceLocationStrip, 0, MenuStrip1.Height + ToolStrip1.Height + 4)
        If RunsOnMono Then
            Dim topRows = ToolStripContainer1.TopToolStripPanel.Rows
            workspaceLocationStrip.Location = topRows(topRows.Length - 1).Bounds.Location
        End If
        AddHandler workspaceLocationStrip.SizeChanged, AddressOf ResizeWorkspaceLocationField
        ' Sizes the combo once right away, because SizeChanged may not fire until the strip is
        ' next resized.
        ResizeWorkspaceLocationField(workspaceLocationStrip, EventArgs.Empty)
    End Sub

    Private Sub ResizeWorkspaceLocationField(sender As Object, e As EventArgs)
        If workspaceLocationStrip Is Nothing Then Exit Sub

        ' Adds each button's width and horizontal margins; a button that does not exist counts as
        ' 0.
        Dim actionWidth As Integer = (If(workspaceChooseButton Is Nothing, 0, workspaceChooseButton.Width + workspaceChooseButton.Margin.Horizontal)) +
            (If(workspaceManageButton Is Nothing, 0, workspaceManageButton.Width + workspaceManageButton.Margin.Horizontal))
        ' For example, with client width 1200, padding 12 + 12, a 150-pixel label and buttons of
        ' 158 + 100 with no margins, the combo gets 1200 − 24 − 150 − 258 − 30 = 738. On a narrow
        ' strip the result is clamped to 260.
        tsCDirectorioProyectos.Width = Math.Max(260, workspaceLocationStrip.ClientSize.Width - workspaceLocationStrip.Padding.Horizontal - ToolStripLabelDirectorio.Width - actionWidth - 30)
    End Sub

    ''' <summary>
    ''' Posts the cursor refresh with BeginInvoke, so it runs after the current click or selection
    ''' event has been handled, including any change to bl_CalcularCDifusion. The handle check is
    ''' there because BeginInvoke cannot post to a form without a window handle.
    ''' </summary>
    Private Sub RefreshSelectionCursorAfterCommand(sender As Object, e As EventArgs) _
    Handles Me.Shown,
            CalcularCoeficienteDeDifusiónToolStripMenuItem.Click,
            NuevaSelecciónDePuntosToolStripMenuItem.Click,
            tsbAñadirPuntos.Click,
            tsbSeleccionarNuevosPuntos.Click,
            tsCDirectorioProyectos.SelectedIndexChanged

        If IsHandleCreated AndAlso Not IsDisposed AndAlso Not Disposing Then
            BeginInvoke(New MethodInvoker(AddressOf RefreshResonanceSelectionCursor))
        End If
    End Sub

    ''' <summary>
    ''' A tree node click uses the same deferred refresh as the menu and toolbar commands.
    ''' </summary>
    Private Sub RefreshSelectionCursorAfterExperiment(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseClick
        RefreshSelectionCursorAfterCommand(sender, e)
    End Sub

    Friend Sub RefreshResonanceSelectionCursor()
        ' The queued call can run after the form has started disposing, so it checks again here.
        If IsDisposed OrElse Disposing Then Exit Sub
        Dim plot As ModernPlotControl = ZedGraphControl1
        ' The plot's resonance-selection mode follows bl_CalcularCDifusion.
        If plot IsNot Nothing Then plot.IsResonanceSelectionMode = bl_CalcularCDifusion
    End Sub

    ''' <summary>
    ''' On success, returns True with selected holding only the chosen acquisitions, keyed from "0"
    ''' upward, and reason set to empty. Otherwise it returns False with a Spanish message in
    ''' reason. selected is always replaced with a new collection, even when validation fails.
    ''' </summary>
    Friend Function TryGetNativeFitFolders(ByRef selected As carpetasExperimento, ByRef reason As String) As Boolean
        selected = New carpetasExperimento
        If listapSeleccionado Is Nothing OrElse listapSeleccionado.Count = 0 Then
            reason = "Selecciona al menos una resonancia en la gráfica antes de calcular el ajuste."
            Return False
        End If

        ' Entries are read by the keys "0" to Count−1, so a gap or an empty entry at any of those
        ' keys fails the check.
        For i As Integer = 0 To listapSeleccionado.Count - 1
            If listapSeleccionado(i.ToString(Globalization.CultureInfo.InvariantCulture)) Is Nothing Then
                reason = "La selección de resonancias está incompleta. Vuelve a seleccionar las frecuencias en la gráfica."
                Return False
            End If
        Next

        ' experimentoactual must be a valid index into experimento, and the element at that index
        ' must exist.
        If experimento Is Nothing OrElse experimentoactual < 0 OrElse experimentoactual >= experimento.Length OrElse experimento(experimentoactual) Is Nothing Then
            reason = "Abre un experimento antes de calcular el ajuste."
            Return False
        End If

        ' If carpExp is Nothing, no acquisitions are added, so the check at the count below fails.
        If carpExp IsNot Nothing Then
            For i As Integer = 0 To carpExp.Count - 1
                Dim adquisicion = carpExp(i.ToString(Globalization.CultureInfo.InvariantCulture))
                If adquisicion Is Nothing Then
                    reason = "La selección de adquisiciones está incompleta. Vuelve a elegir la rampa del experimento."
                    Return False
                End If

                If adquisicion.Seleccionada Then
                    ' Carpeta must split into exactly two tokens separated by spaces: "a 3"
                    ' passes, while "a" or "a b c" fails. A Nothing value is treated as empty,
                    ' which gives zero tokens.
                    Dim parts = If(adquisicion.Carpeta, "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                    If parts.Length <> 2 Then
                        reason = "No se reconoce la adquisición seleccionada. Vuelve a elegir la rampa del experimento."
                        Return False
                    End If
                    ' Keys are renumbered by the current count. Selected acquisitions found under
                    ' carpExp keys "1" and "4" become "0" and "1".
                    selected.añadir(selected.Count.ToString(Globalization.CultureInfo.InvariantCulture), adquisicion)
                End If
            Next
        End If

        ' The fit needs at least two selected acquisitions; a ramp with one acquisition is
        ' rejected.
        If selected.Count < 2 Then
            reason = "Selecciona una rampa con al menos dos adquisiciones antes de calcular el ajuste."
            Return False
        End If

        reason = ""
        Return True
    End Function

    ''' <summary>
    ''' The flag ensures the shared SessionChanged event is subscribed only once. The FormClosed
    ''' handler unsubscribes it, so the event stops calling into a closed form.
    ''' </summary>
    Private Sub InitializeWorkspaceSession()
        If Not workspaceSessionInstalled Then
            workspaceSessionInstalled = True
            AddHandler LegacyCloud.SessionChanged, AddressOf CloudSessionChanged
            AddHandler FormClosed, Sub(sender As Object, e As FormClosedEventArgs)
                                       RemoveHandler LegacyCloud.SessionChanged, AddressOf CloudSessionChanged
                                   End Sub
        End If
        ' Applies the current session on every call, even when the subscription already exists.
        ApplyWorkspaceSession()
    End Sub

    Private Sub CloudSessionChanged(sender As Object, e As EventArgs)
        If IsDisposed OrElse Disposing Then Exit Sub
        ' SessionChanged can be raised on another thread, so the update is marshalled to the UI
        ' thread.
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf ApplyWorkspaceSession))
        Else
            ApplyWorkspaceSession()
        End If
    End Sub

    Private Sub ApplyWorkspaceSession()
        Dim sessionKey = LegacyCloud.CurrentProfileKey
        ' On the first call displayedSessionKey is Nothing and nothing is cleared. Only a later
        ' change of profile key resets the experiment count, calculation state, tree and plotted
        ' curves.
        If displayedSessionKey IsNot Nothing AndAlso displayedSessionKey <> sessionKey Then
            numeroExperimento = 0
            reiniciarparaCalcular()
            TreeView1.Nodes.Clear()
            ZedGraphControl1.GraphPane.CurveList.Clear()
            ZedGraphControl1.Refresh()
        End If
        displayedSessionKey = sessionKey

        identidad_usuario = LegacyCloud.CurrentUserId
        UpdateDeviceWorkspaceStatus()
        InicioSesiónToolStripMenuItem1.Enabled = True
        ' The menu item offers sign-out under the user's name when authenticated; otherwise it
        ' offers the optional cloud sign-in.
        InicioSesiónToolStripMenuItem1.Text = If(LegacyCloud.IsAuthenticated, "Cerrar sesión de " & LegacyCloud.CurrentUserName, "Cuenta de nube opcional…")
        RefreshWorkspaceFolders()
    End Sub

    ''' <summary>
    ''' Returns False and shows a message if any open, undisposed window has one of these type
    ''' names. Names are compared by type Name with ordinal comparison, so the check is
    ''' case-sensitive and ignores namespaces.
    ''' </summary>
    Private Function CanChangeWorkspaceSession() As Boolean
        Dim sessionWindowNames As New HashSet(Of String)(StringComparer.Ordinal) From {
            "ajusteGrafica",
            "parámetrosDifusion",
            "ConfiguracionAplicacion",
            "_gestionDatos",
            "gestionDatos",
            "gestionProyectos",
            "_Proyectos",
            "_Mispaths",
            "_Missecuencias",
            "_Patrones",
            "_Nucleos",
            "_Viscosidades",
            "nuevoPatron",
            "nuevoNucleo",
            "nuevaViscosidad",
            "secuenciasPropias",
            "nuevoLogotipo",
            "opcionesInformaGrafica",
            "opcionesInformeDifusion",
            "opcionesInformeGraficapdf"
        }
        If Application.OpenForms.Cast(Of Form).Any(Function(window) Not window.IsDisposed AndAlso sessionWindowNames.Contains(window.GetType().Name)) Then
            MessageBox.Show(Me, "Cierra los análisis, la configuración y los gestores de datos abiertos antes de cambiar de cuenta. La carpeta de este equipo se conserva; los proyectos siguen perteneciendo a su cuenta.", "Cuenta PelbeTor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' A non-blank requestedPath overrides the path saved for this computer.
    ''' </summary>
    Private Sub RefreshWorkspaceFolders(Optional requestedPath As String = Nothing)
        UpdateDeviceWorkspaceStatus()

        Dim folders As DataTable
        Dim currentPath As String
        ' If the database query or reading the saved path throws, the combo is left unchanged and
        ' only the status notification reports it.
        Try
            folders = moduloBBDD.Cargar_PathTrabajo_where_id(identidad_usuario.ToString(Globalization.CultureInfo.InvariantCulture))
            currentPath = If(String.IsNullOrWhiteSpace(requestedPath), DeviceWorkspaces.ReadCurrent(), requestedPath)
        Catch ex As Exception
            Trace.TraceError(ex.ToString())
            tsslNotificacion.Text = WorkspaceCaption(
                "No se ha podido recuperar la carpeta de este equipo. El archivo guardado se conserva.",
                "The saved folder could not be restored. Its file has been retained.",
                "Der gespeicherte Ordner konnte nicht geladen werden. Die Datei bleibt erhalten.")
            tsslNotificacion.ToolTipText = ex.Message
            Exit Sub
        End Try

        ' updatingWorkspaceFolders is True while the items are rebuilt and selected in code; the
        ' Finally block clears it even if a step throws.
        updatingWorkspaceFolders = True
        Try
            tsCDirectorioProyectos.Items.Clear()
            ' Takes the "camino" column of each row and skips blank paths and duplicates.
            For Each workingFolder As DataRow In folders.Rows
                Dim folder = Convert.ToString(workingFolder("camino"), Globalization.CultureInfo.InvariantCulture)
                If Not String.IsNullOrWhiteSpace(folder) AndAlso Not tsCDirectorioProyectos.Items.Contains(folder) Then
                    tsCDirectorioProyectos.Items.Add(folder)
                End If
            Next

            ' The selected path falls back in this order: requested path, saved path, first
            ' database folder, then the process's current directory.
            If String.IsNullOrWhiteSpace(currentPath) AndAlso tsCDirectorioProyectos.Items.Count > 0 Then
                currentPath = Convert.ToString(tsCDirectorioProyectos.Items(0), Globalization.CultureInfo.InvariantCulture)
            End If
            If String.IsNullOrWhiteSpace(currentPath) Then currentPath = Environment.CurrentDirectory
            ' The chosen path is added if the database list lacks it, so that setting SelectedItem
            ' can always find it.
            If Not tsCDirectorioProyectos.Items.Contains(currentPath) Then
                tsCDirectorioProyectos.Items.Add(currentPath)
            End If

            tsCDirectorioProyectos.SelectedItem = currentPath
            tsCDirectorioProyectos.ToolTipText = currentPath
            Dim selectorScreen = Screen.FromControl(Me)
            tsCDirectorioProyectos.ComboBox.AccessibleName = WorkspaceCaption(
                "Carpeta de trabajo actual de este equipo",
                "Current working folder for this computer",
                "Aktueller Arbeitsordner dieses Computers")
            ' The dropdown fits the path text plus 48 pixels, with a minimum of 640 and a maximum
            ' of the screen's working width minus 64. For example, a 700-pixel path gives 748, and
            ' a 1366-pixel working area caps the width at 1302.
            tsCDirectorioProyectos.ComboBox.DropDownWidth = Math.Min(selectorScreen.WorkingArea.Width - 64,
                Math.Max(640, TextRenderer.MeasureText(currentPath, tsCDirectorioProyectos.Font).Width + 48))
        Finally
            updatingWorkspaceFolders = False
        End Try

        ' The label text and items may have changed, so the combo width is fitted again.
        If workspaceLocationStrip IsNot Nothing Then
            ResizeWorkspaceLocationField(Nothing, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' The status bar shows this computer and local folder storage rather than a signed-in user.
    ''' </summary>
    Private Sub UpdateDeviceWorkspaceStatus()
        Dim device = LocalDeviceIdentity.Current
        ToolStripStatusLabelUsuario.Text = WorkspaceCaption("Equipo:", "Computer:", "Computer:")
        ToolStripStatusLabelPerfil.Text = WorkspaceCaption("Carpetas:", "Folders:", "Ordner:")

        ' Builds "name · model" and uses a generic caption when both parts are blank.
        Dim source = If(device.ComputerName, String.Empty)
        If Not String.IsNullOrWhiteSpace(device.Model) Then source &= " · " & device.Model
        If String.IsNullOrWhiteSpace(source) Then source = WorkspaceCaption("Este equipo", "This computer", "Dieser Computer")
        ' Text longer than 34 characters is cut to its first 31 characters plus an ellipsis,
        ' giving 32 characters in total.
        tsL_Usuario.Text = If(source.Length > 34, source.Substring(0, 31) & "…", source)
        tsL_Usuario.ToolTipText = device.Summary & Environment.NewLine & "ID: " & device.Id

        tssl_Perfil.Text = WorkspaceCaption("Este PC", "This PC", "Dieser PC")
        tssl_Perfil.ToolTipText = WorkspaceCaption(
            "Las carpetas se guardan localmente sin usuario ni contraseña.",
            "Folders are saved locally without a user name or password.",
            "Ordner werden lokal ohne Benutzername oder Kennwort gespeichert.")
        StatusStrip1.ShowItemToolTips = True
    End Sub

    ''' <summary>
    ''' Does nothing while LoadSelectedWorkspaceFolder is running, or when the folder is blank.
    ''' Path.GetFullPath makes relative and absolute spellings of the same folder map to one combo
    ''' item, and the path is saved before the combo is touched.
    ''' </summary>
    Friend Sub SelectCurrentWorkingPath(folder As String)
        If loadingWorkspaceFolders OrElse String.IsNullOrWhiteSpace(folder) Then Exit Sub
        Dim canonical = Path.GetFullPath(folder)
        DeviceWorkspaces.SaveCurrent(canonical)
        updatingWorkspaceFolders = True
        Try
            If Not tsCDirectorioProyectos.Items.Contains(canonical) Then
                tsCDirectorioProyectos.Items.Add(canonical)
            End If
            tsCDirectorioProyectos.SelectedItem = canonical
            tsCDirectorioProyectos.ToolTipText = canonical
        Finally
            updatingWorkspaceFolders = False
        End Try
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order: store the row, save and select the path, rebuild the list
    ''' around it, then load its experiments. Any failure shows a dialog; a CloudOperationException
    ''' shows its own message.
    ''' </summary>
    Private Sub ChooseWorkingFolder(sender As Object, e As EventArgs)
        Using explorador As New FolderBrowserDialog
            explorador.Description = WorkspaceCaption("Selecciona una carpeta de trabajo para este equipo", "Choose a working folder for this computer", "Arbeitsordner für diesen Computer auswählen")
            explorador.ShowNewFolderButton = True
            ' The dialog starts in the combo's folder only when that folder exists.
            If Directory.Exists(tsCDirectorioProyectos.Text) Then explorador.SelectedPath = tsCDirectorioProyectos.Text
            If explorador.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

            Try
                moduloBBDD.Insert_PathTrabajo(identidad_usuario.ToString(Globalization.CultureInfo.InvariantCulture), explorador.SelectedPath)
                SelectCurrentWorkingPath(explorador.SelectedPath)
                RefreshWorkspaceFolders(explorador.SelectedPath)
                LoadSelectedWorkspaceFolder(explorador.SelectedPath)
                tsslNotificacion.Text = WorkspaceCaption("Carpeta guardada para este equipo.", "Folder saved for this computer.", "Ordner für diesen Computer gespeichert.")
                tsslNotificacion.ToolTipText = explorador.SelectedPath
            Catch ex As Exception
                MessageBox.Show(Me, If(TypeOf ex Is CloudOperationException, ex.Message, "No se ha podido guardar la carpeta de trabajo."),
                                "Carpeta de trabajo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Opens the configuration window on its working-folder view, modeless and owned by this form.
    ''' </summary>
    Private Sub ManageWorkingFolders(sender As Object, e As EventArgs)
        Dim configuracion As New ConfiguracionAplicacion
        configuracion.idUsuario(identidad_usuario)
        configuracion.ShowWorkingFolders()
        configuracion.Show(Me)
    End Sub

    ''' <summary>
    ''' The folder is saved as current even when it is unavailable, so it is kept for later. Only an
    ''' existing folder clears the experiment count, calculation state and tree, and is then
    ''' reloaded through cargarDirecctoriosBBDD.
    ''' </summary>
    Private Sub LoadSelectedWorkspaceFolder(folder As String)
        Try
            DeviceWorkspaces.SaveCurrent(Path.GetFullPath(folder))
        Catch ex As Exception
            Trace.TraceError(ex.ToString())
            tsslNotificacion.Text = WorkspaceCaption("No se ha podido guardar la carpeta de este equipo.", "The folder could not be saved for this computer.", "Der Ordner konnte für diesen Computer nicht gespeichert werden.")
            tsslNotificacion.ToolTipText = ex.Message
            Exit Sub
        End Try

        If Not Directory.Exists(folder) Then
            tsslNotificacion.Text = WorkspaceCaption(
                "La carpeta se conserva, pero ahora no está disponible. Conecta la unidad o elige otra carpeta.",
                "The folder is retained but is currently unavailable. Connect the drive or choose another folder.",
                "Der Ordner bleibt gespeichert, ist aber nicht verfügbar. Laufwerk verbinden oder anderen Ordner wählen.")
            tsslNotificacion.ToolTipText = folder
            Exit Sub
        End If

        ' loadingWorkspaceFolders stays True during the reload so that SelectCurrentWorkingPath
        ' ignores calls made meanwhile; the Finally block resets it.
        loadingWorkspaceFolders = True
        Try
            numeroExperimento = 0
            reiniciarparaCalcular()
            TreeView1.Nodes.Clear()
            cargarDirecctoriosBBDD(folder)
            tsCDirectorioProyectos.ToolTipText = folder
        Finally
            loadingWorkspaceFolders = False
        End Try
    End Sub

    Public Delegate Sub dograficaDelegado(ByVal na As Integer, ByVal dp As String, ByVal n As String, ByVal iu As Integer, ByVal ra As rectasaajustar, ByVal ce As carpetasExperimento, ByVal ea As Integer, ByVal ne As Integer)

End Class

''' <summary>
''' String-keyed collection of coordenadasGrafica built on DictionaryBase's Hashtable. añadir throws
''' for a duplicate or Nothing key, and the indexer returns Nothing for a key that is not present.
''' </summary>
Public Class grafica
    Inherits System.Collections.DictionaryBase

    Public Sub añadir(ByVal key As String, ByVal item As coordenadasGrafica)
        Dictionary.Add(key, item)
    End Sub

    Default Public ReadOnly Property item(ByVal key As String) As coordenadasGrafica
        Get
            Return CType(Dictionary(key), coordenadasGrafica)
        End Get
    End Property

    ''' <summary>
    ''' Removes every entry; keys can then be reused with añadir.
    ''' </summary>
    Public Sub borrar()
        Dictionary.Clear()
    End Sub

End Class
