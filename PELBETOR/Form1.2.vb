' This partial Form1 is the main window. It loads experiment folders into TreeView1, reads
' acquisition and processing parameters, switches between local and cloud sessions, and sets up
' the ZedGraph pane. A chosen folder goes through folderDir, which returns its subfolders in
' numeric order. Its entry is then built in experimento(numeroExperimento), and LoadTree fills
' that slot, adds the tree nodes and advances the counter. Tree events later set experimentoactual
' and keyItemexperimento, which are shared by every handler. The slot must be constructed before
' LoadTree runs, because LoadTree calls añadir on it.
Imports MySql.Data.MySqlClient
Imports System.IO
Imports ZedGraph
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Mail


Partial Public Class Form1
    Inherits StudioForm

    Public Sub New()
        InitializeComponent()
    End Sub

    Dim yaCalculado As Boolean = False

    ''' <summary>
    ''' Filled by usuario_encontrado from moduloBBDD.Cargar_PathTrabajo_where_id; column 2 of each
    ''' row is read as a working-directory path.
    ''' </summary>
    Dim odt_PathBBDD As New DataTable

    Dim bl_ctrlpulsado As Boolean = False
    Dim iPuntoUltimoPulsado As Integer = -1

    Dim bl_AcabadeArrancar As Boolean = True

    Friend bl_YahepasadoAgregarExperimento As Boolean = False

    Dim numero_ajustegrafica As Integer = 0

    ''' <summary>
    ''' Works only on the first call per form instance, because bl_yaheseleccionadocarpeta is never
    ''' reset here. The chosen folders go into carpExp, and the subfolder named by the first one is
    ''' read and then selected in the tree.
    ''' </summary>
    Public Sub carpetasSeleccionadas(ByVal ce As carpetasExperimento)
        If bl_yaheseleccionadocarpeta = False Then


            Dim i As Integer = 0

            For i = 0 To ce.Count - 1
                carpExp.añadir(i, ce(i))
            Next i

            Dim st_Directorio = experimento(experimentoactual).directorio

            ' The flag is set before any reading, so a later call shows the message even if this
            ' one throws.
            bl_yaheseleccionadocarpeta = True


            Dim carpetaspr As carpetasYAseleccionadas = New carpetasYAseleccionadas

            Dim st_nf() As String

            ' Carpeta must contain a space, and the second token is the subfolder name: "Exp 10"
            ' gives st_nf(1) = "10" and the path directorio & "\10". Without a space, st_nf(1)
            ' throws.
            st_nf = carpExp(0).Carpeta.Split(" ")

            Dim st_d1 As String = st_Directorio & "\" & st_nf(1)
            Dim st_d2 As String = st_Directorio & "\" & st_nf(1)

            ' Processed parameters are read before the 1r data, the same order the leaf-click
            ' handler uses.
            leer_procs(st_d2)
            leer_1r(st_d1)

            ' Exit For leaves only the inner child loop; the outer loop still checks the remaining
            ' roots.
            For Each tnl In TreeView1.Nodes


                If experimento(experimentoactual).nombre = tnl.Text Then

                    For i = 0 To tnl.Nodes.Count - 1

                        If st_nf(1) = tnl.Nodes(i).Text Then
                            Me.TreeView1.SelectedNode = tnl.Nodes(i)
                            Exit For
                        End If
                    Next
                End If
            Next

        Else
            ' The message language follows My.Settings.Idioma: 3 and 2 have their own text, and
            ' any other value gets the Spanish message.
            If My.Settings.Idioma = 3 Then
                MessageBox.Show("Das System ist nicht internet Verbunden", "Auskunft", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf My.Settings.Idioma = 2 Then
                MessageBox.Show("Experiment selected", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Ya ha seleccionado experimentos a tratar, imposible realizar la acción", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Every line of the selected parameter file is buffered, then scanned for "##$" keys. Each
    ''' value is cut at an offset equal to the key length. For example, "##$SI=" is 6 characters, so
    ''' Substring(6) of "##$SI=32768" gives "32768".
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ofd_ne.FileOk
        Dim sr As New StreamReader(ofd_ne.FileName)

        Dim txt As String = ""
        Dim found As String = ""
        Dim array_Texto As New ArrayList

        ' ReadLine returns Nothing at end of file, which ends the loop; Nothing is never added to
        ' the list.
        Do
            txt = sr.ReadLine()

            If (Not txt Is Nothing) Then

                array_Texto.Add(txt)
            End If

        Loop While Not txt Is Nothing

        sr.Close()


        ' Contains matches anywhere in the line, and ElseIf means each line sets at most one
        ' parameter. A key that appears twice keeps its last value.
        For Each txt In array_Texto

            'Se obtienen parámetros directorios de 1r y 2d del espectro.

            If txt.Contains(bytordp) Then
                ' The key "##$BYTORDP=" has 11 characters, so Substring(12) starts one character
                ' past the "=".
                byteorder = txt.Substring(12)
            ElseIf txt.Contains(si_st) Then
                si = txt.Substring(6)
            ElseIf txt.Contains(sw_st) Then
                ' Val reads the leading number with "." as the decimal point whatever the thread
                ' culture is, and returns 0 for non-numeric text.
                sweep = Val(txt.Substring(8))
            ElseIf txt.Contains(sf_st) Then
                sf = Val(txt.Substring(6))
            ElseIf txt.Contains(off_set_st) Then
                off_set = Val(txt.Substring(10))
            ElseIf txt.Contains(NC_proc) Then
                NCPROC = Val(txt.Substring(11))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Each key's length is the Substring offset used for it in OpenFileDialog1_FileOk, except
    ''' BYTORDP, which is read from one character later.
    ''' </summary>
    Dim bytordp As String = "##$BYTORDP="
    Dim si_st As String = "##$SI="
    Dim sw_st As String = "##$SW_p="
    Dim sf_st As String = "##$SF="
    Dim off_set_st As String = "##$OFFSET="
    Dim NC_proc As String = "##$NC_proc="



    ''' <summary>
    ''' Se carga el DataTable con los datos de la o las bases elegidas.
    ''' O todos los usuarios que comparten carpeta de trabajo con mi usuario.
    ''' </summary>
    ''' <param name="odt">DataTable de los usuarios con acceso al directorio</param>
    ''' <remarks></remarks>
    Sub dt_Usuarios(ByVal odt As DataTable)
        ' Copy gives odt_usuarios its own table. If odt is Nothing the exception is swallowed and
        ' the previous table stays.
        Try
            odt_usuarios = odt.Copy
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' The timer is stopped and the tray icon hidden so neither outlives the closed form.
    ''' </summary>
    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Stop()
        Me.NotifyIcon1.Visible = False

    End Sub

    ''' <summary>
    ''' Sets the language and culture, starts a local session, configures the graph pane, and then
    ''' builds the theme, layout and workspace session. Timer1 starts last, after everything it
    ''' might touch exists.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim comboBoxIndexLeido As String = "es-ES"


        ' Idioma is compared as text. "2" gives en-US, "3" gives de-DE, and any other value is
        ' reset to 1 and keeps es-ES.
        If (My.Settings.Idioma = "2") Then
            comboBoxIndexLeido = "en-US"
        ElseIf (My.Settings.Idioma = "3") Then
            comboBoxIndexLeido = "de-DE"
        Else
            My.Settings.Idioma = 1
        End If

        ' select the culture
        System.Threading.Thread.CurrentThread.CurrentCulture = _
        New System.Globalization.CultureInfo(comboBoxIndexLeido)
        System.Threading.Thread.CurrentThread.CurrentUICulture = _
        New System.Globalization.CultureInfo(comboBoxIndexLeido)

        ' The culture is set on both CurrentCulture and CurrentUICulture before controls are
        ' renamed, so the renaming sees the chosen language.
        renombreObjetosIdioma(My.Settings.Idioma)
        identidad_usuario = LegacyCloud.CurrentUserId
        ' habilitar_usuario disables InicioSesiónToolStripMenuItem1, so the item is re-enabled
        ' just below. That lets the local session still open the login.
        habilitar_usuario()
        Me.tsL_Usuario.Text = LegacyCloud.CurrentUserName
        Me.tssl_Perfil.Text = "Local"
        Me.InicioSesiónToolStripMenuItem1.Enabled = True
        Me.InicioSesiónToolStripMenuItem1.Text = "Sesión local"
        Me.tsslNotificacion.Spring = True
        Me.tsslNotificacion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsslNotificacion.Text = "Doble clic: resonancia · Ctrl + arrastrar: zoom · Alt + arrastrar: desplazar"
        If My.Settings.Idioma = "2" Then
            Me.InicioSesiónToolStripMenuItem1.Text = "Local session"
            Me.tsslNotificacion.Text = "Double-click: resonance · Ctrl + drag: zoom · Alt + drag: pan"
        ElseIf My.Settings.Idioma = "3" Then
            Me.InicioSesiónToolStripMenuItem1.Text = "Lokale Sitzung"
            Me.tsslNotificacion.Text = "Doppelklick: Resonanz · Strg + ziehen: Zoom · Alt + ziehen: verschieben"
        End If
        Me.Text = "PelbeTor Legacy · Visual Basic"
        Me.NotifyIcon1.Visible = True

        ' Zoom and pan both use the left button and are told apart by the modifier key: Ctrl zooms
        ' and Alt pans, as the status text says.
        ZedGraphControl1.PanButtons = MouseButtons.Left
        ZedGraphControl1.PanModifierKeys = Keys.Alt
        ZedGraphControl1.ZoomButtons = MouseButtons.Left
        ZedGraphControl1.ZoomModifierKeys = Keys.Control
        ' myPane keeps the control's GraphPane for later drawing.
        myPane = ZedGraphControl1.GraphPane
        PictureBox1.Visible = False
        myPane.Title.Text = ""
        myPane.XAxis.Title.Text = "ppm"
        myPane.YAxis.Title.Text = "Intensidad"
        If My.Settings.Idioma = "2" Then
            myPane.YAxis.Title.Text = "Intensity"
        ElseIf My.Settings.Idioma = "3" Then
            myPane.YAxis.Title.Text = "Stärke"
        End If


        myPane.XAxis.MajorGrid.IsVisible = True
        myPane.YAxis.MajorGrid.IsVisible = True
        LegacyTheme.Install()
        LegacyTheme.ApplyTo(Me)
        ConfigureWorkspaceLayout()
        InitializeWorkspaceSession()
        Timer1.Start()
    End Sub


    ''' <summary>
    ''' The dialog's FileOk handler, OpenFileDialog1_FileOk, does the parameter parsing.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ofd_ne.ShowDialog()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OpenFileDialog2.ShowDialog()
    End Sub

    ''' <summary>
    ''' Writes every 32-bit integer of the chosen binary file, one per line, to
    ''' spectrum-diagnostic.txt in the data directory, replacing its earlier content. BinaryReader
    ''' reads each value little-endian.
    ''' </summary>
    Private Sub OpenFileDialog2_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog2.FileOk
        Dim diagnosticPath As String = System.IO.Path.Combine(LegacyEnvironment.DataDirectory, "spectrum-diagnostic.txt")
        Using sw As System.IO.StreamWriter = New System.IO.StreamWriter(diagnosticPath)
            Using br As System.IO.BinaryReader = LegacyAnalysisSafety.OpenInt32ReadOnly(OpenFileDialog2.FileName)

                ' The reader comes from LegacyAnalysisSafety.OpenInt32ReadOnly, so it is rewound
                ' explicitly before counting bytes.
                br.BaseStream.Seek(0, SeekOrigin.Begin)

                Dim valor As Int32

                Dim i As Int32 = 0
                Dim bandera As Int32 = 0
                ' A file length above Int32.MaxValue fails this conversion with an
                ' OverflowException.
                bandera = br.BaseStream.Length()
                ' i advances four bytes per value. If the length is not a multiple of 4, the last
                ' ReadInt32 throws: with 10 bytes, reads happen at 0 and 4, and the read at 8
                ' finds only 2 bytes.
                Do Until i >= bandera

                    valor = br.ReadInt32
                    sw.WriteLine(valor)

                    i = i + 4
                Loop

            End Using
        End Using

    End Sub

    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Does nothing unless CanChangeWorkspaceSession allows it. An authenticated user is only
    ''' offered logout, and the handler returns whatever they answer. Otherwise the login window
    ''' opens modally and is disposed by Using.
    ''' </summary>
    Private Sub InicioSesiónToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InicioSesiónToolStripMenuItem1.Click
        If CanChangeWorkspaceSession() Then
            If LegacyCloud.IsAuthenticated Then
                If MessageBox.Show(Me, "¿Quieres cerrar esta sesión y volver al perfil local?", "Cuenta PelbeTor", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    LegacyCloud.Logout()
                End If
                Return
            End If
            Using dialog As New CloudLoginWindow()
                dialog.ShowDialog(Me)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Skips programmatic repopulation, marked by updatingWorkspaceFolders, and a cleared
    ''' selection, where the index is -1.
    ''' </summary>
    Private Sub tsCDirectorioProyectos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsCDirectorioProyectos.SelectedIndexChanged
        If updatingWorkspaceFolders Then
            Return
        End If

        If tsCDirectorioProyectos.SelectedIndex < 0 Then
            Return
        End If

        LoadSelectedWorkspaceFolder(Convert.ToString(tsCDirectorioProyectos.SelectedItem))
    End Sub

    Sub nuevosPATHIntroducido()
        RefreshWorkspaceFolders(Nothing)
    End Sub

    ''' <summary>
    ''' Acts only when bl is True and the profile is "User". Paths are appended to whatever the
    ''' combo already holds, and the first one is loaded directly.
    ''' </summary>
    Sub usuario_encontrado(ByVal bl As Boolean, ByVal nu As String, ByVal p As String, ByVal id_usuario As Integer)


        If bl = True Then

            If p = "User" Then

                ' The handler is detached so that setting SelectedIndex = 0 does not also run
                ' LoadSelectedWorkspaceFolder. cargarDirecctoriosBBDD loads the folder instead.
                RemoveHandler tsCDirectorioProyectos.SelectedIndexChanged, AddressOf tsCDirectorioProyectos_SelectedIndexChanged


                Me.tsL_Usuario.Text = nu
                Me.tssl_Perfil.Text = p
                habilitar_usuario()
                identidad_usuario = id_usuario
                odt_PathBBDD = moduloBBDD.Cargar_PathTrabajo_where_id(id_usuario)
                Dim existe_Path As Boolean = False

                If Me.odt_PathBBDD.Rows.Count <> 0 Then

                    For Each rw As DataRow In Me.odt_PathBBDD.Rows
                        existe_Path = True
                        Dim directorioBBDD As String = rw.Item(2)


                        Me.tsCDirectorioProyectos.Items.Add(directorioBBDD)

                    Next

                End If
                If existe_Path Then
                    Me.tsCDirectorioProyectos.SelectedIndex = 0
                    Dim st_Seleccionado As String = tsCDirectorioProyectos.Text

                    cargarDirecctoriosBBDD(st_Seleccionado)

                End If

                AddHandler tsCDirectorioProyectos.SelectedIndexChanged, AddressOf tsCDirectorioProyectos_SelectedIndexChanged

            End If

        End If

    End Sub

    ''' <summary>
    ''' Turns on the editing, tool, tree and graph controls and turns off the login menu item.
    ''' </summary>
    Private Sub habilitar_usuario()
        EditarToolStripMenuItem.Enabled = True
        HerramientasToolStripMenuItem.Enabled = True
        InicioSesiónToolStripMenuItem1.Enabled = False

        NuevoToolStripMenuItem1.Enabled = True
        AbrirToolStripMenuItem1.Enabled = True

        ImprimirToolStripMenuItem1.Enabled = True
        VistapreviadeimpresiónToolStripMenuItem1.Enabled = True
        ZedGraphControl1.Enabled = True

        TreeView1.Enabled = True
        NuevoToolStripButton2.Enabled = True
        tsbAñadirPuntos.Enabled = True
        ToolStripButtonPatron.Enabled = True
        ToolStripButtonNucleo.Enabled = True
        ToolStripButtonViscosidad.Enabled = True
        ToolStripButtonSecueciaPropia.Enabled = True
        ToolStripButtonGestBBDD.Enabled = True
        tsCDirectorioProyectos.Enabled = True
        ToolStripLabelDirectorio.Enabled = True
        ToolStripMenuItem1.Enabled = True
        tsbMaxpoint.Enabled = True

    End Sub

    ''' <summary>
    ''' Lets the user pick a folder, starting from the startup path. The experiment slot is built
    ''' before the acqus check. If the check fails, numeroExperimento is not advanced, because only
    ''' LoadTree advances it, so the next load overwrites that slot. An empty folder makes st(0)
    ''' throw, and the message box reports it.
    ''' </summary>
    Private Sub NuevoToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NuevoToolStripMenuItem1.Click
        fbd_ne.SelectedPath = Convert.ToString(Application.StartupPath)
        If fbd_ne.ShowDialog <> Windows.Forms.DialogResult.Cancel Then

            Dim st() As String
            Try
                st = folderDir(fbd_ne.SelectedPath)

                ' directorio_dp is the first subfolder in numeric order.
                directorio_dp = st(0)
                Dim path_trimmeds() As String = fbd_ne.SelectedPath.Split("\"c, "/"c)
                Me.experimento(numeroExperimento) = New experimento(Trim(path_trimmeds(path_trimmeds.Count - 1)), fbd_ne.SelectedPath)

                ' An acqus file in the first subfolder is taken as the mark of a valid experiment
                ' folder.
                If st.Count <> 0 AndAlso File.Exists(st(0) & "\acqus") = True Then
                    LoadTree(fbd_ne.SelectedPath, st)

                    Dim Tn As TreeNode
                    ' The last root in the tree is the experiment just loaded, so
                    ' experimentoactual and keyItemexperimento describe this one.
                    Tn = Me.TreeView1.Nodes(Me.TreeView1.Nodes.Count - 1)
                    ReDim keyItemexperimento(Tn.Nodes.Count - 1)
                    Me.experimentoactual = Tn.Index

                    For i = 0 To Tn.Nodes.Count - 1
                        keyItemexperimento(i) = Tn.Nodes(i).Text
                    Next
                Else
                    MessageBox.Show("Can not find new experiment", "information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Catch ex As Exception

                MessageBox.Show(ex.Message, "information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try

        End If

        ' Runs on cancel as well as on success.
        nuevoProyecto()
    End Sub

    Private Sub ArchivoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ArchivoToolStripMenuItem.Click


    End Sub

    ''' <summary>
    ''' Treats each subfolder of directorio as one experiment. Errors for one folder are swallowed,
    ''' so the loop goes on. A folder without subfolders gets an empty array from folderDir,
    ''' st_Exp(0) throws and is caught, and the Count check then skips it.
    ''' </summary>
    Private Sub folderDirPrincipal(ByVal directorio As String)
        Dim carpetas() As String
        Try
            carpetas = Directory.GetDirectories(directorio)
            If carpetas.Count <> 0 Then

                For Each folder In carpetas

                    Dim st() As String = folder.Split("\"c, "/"c)
                    Dim st_Exp() As String = New String() {}

                    Try
                        st_Exp = folderDir(folder)

                        directorio_dp = st_Exp(0)

                        Dim path_trimmeds() As String = folder.Split("\"c, "/"c)
                        Me.experimento(numeroExperimento) = New experimento(Trim(path_trimmeds(path_trimmeds.Count - 1)), folder)
                    Catch ex As Exception

                    End Try

                    If st_Exp.Count <> 0 Then
                        If File.Exists(st_Exp(0) & "\acqus") = True Then
                            ' This passes only the folder's last segment as d_principal, while the
                            ' dialog handlers pass the full path to LoadTree and
                            ' SelectCurrentWorkingPath.
                            LoadTree(Trim(st(st.Count - 1)), st_Exp)

                            Dim Tn_princ As TreeNode
                            ' After each loaded folder, the current experiment is reset to the
                            ' first root, so the first root stays current when the loop ends.
                            Tn_princ = Me.TreeView1.Nodes(0)
                            ReDim keyItemexperimento(Tn_princ.Nodes.Count - 1)
                            Me.experimentoactual = 0

                            For i = 0 To Tn_princ.Nodes.Count - 1

                                keyItemexperimento(i) = Tn_princ.Nodes(i).Text

                            Next

                        End If
                    End If

                Next

            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Returns the subdirectories of Directorios rebuilt in ascending numeric order: "1", "10", "2"
    ''' become ...\1, ...\2, ...\10, whereas text order would put 10 before 2. If any name is not an
    ''' integer, the cast throws and is caught before the rewrite, and the listing comes back in
    ''' GetDirectories order. A missing folder throws to the caller, because GetDirectories sits
    ''' outside the Try.
    ''' </summary>
    Private Function folderDir(ByVal Directorios As String)
        Dim Directories() As String = Nothing
        Directories = Directory.GetDirectories(Directorios)
        Try

            Dim DirInt(Directories.Count - 1) As Integer
            Dim DirNumber As String = String.Empty
            Dim st() As String = Directories(0).Split("\"c, "/"c)

            ' The parent prefix comes from the first entry's segments joined with
            ' DirectorySeparatorChar and has a trailing separator.
            For i = 0 To st.Count - 2
                DirNumber = Trim(DirNumber & st(i) & Path.DirectorySeparatorChar)

            Next
            For i = 0 To Directories.Count - 1
                st = Directories(i).Split("\"c, "/"c)
                DirInt(i) = CType(st(st.Count - 1), Integer)
            Next
            Array.Sort(DirInt)
            For i = 0 To DirInt.Count - 1
                Directories(i) = DirNumber & DirInt(i)
            Next

        Catch ex As Exception

        End Try

        Return Directories
    End Function
    Private Sub cargarDirecctoriosBBDD(ByVal SelectedPath As String)
        folderDirPrincipal(SelectedPath)
    End Sub
    Sub nuevoProyecto()

    End Sub
    ''' <summary>
    ''' Adds a root named after the last segment of d_principal and one child per subfolder. Each
    ''' child name and path is registered in the slot numeroExperimento, which the caller must
    ''' already have constructed.
    ''' </summary>
    Private Sub LoadTree(ByVal d_principal As String, ByVal d_resto() As String)
        Dim st() As String = d_principal.Split("\"c, "/"c)
        Dim Tn As TreeNode
        Tn = Me.TreeView1.Nodes.Add(Trim(st(st.Count - 1)))

        ReDim keyItemexperimento(d_resto.Count - 1)
        For i = 0 To d_resto.Count - 1

            st = d_resto(i).Split("\"c, "/"c)

            Tn.Nodes.Add(Trim(st(st.Count - 1)))

            Me.experimento(numeroExperimento).añadir(Trim(st(st.Count - 1)), Trim(d_resto(i)))
            keyItemexperimento(i) = Trim(st(st.Count - 1))
        Next


        ' Advancing the counter after filling the slot makes the next experiment use the following
        ' index. The array has slots 0 to 500.
        numeroExperimento += 1
        SelectCurrentWorkingPath(d_principal)

    End Sub

    ''' <summary>
    ''' Does the same as NuevoToolStripMenuItem1_Click, but with its own dialog, which is disposed
    ''' afterwards.
    ''' </summary>
    Sub NuevoToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NuevoToolStripButton2.Click
        Dim fbd As New FolderBrowserDialog
        fbd.SelectedPath = Convert.ToString(Application.StartupPath)
        If fbd.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            Dim st() As String
            Try
                st = folderDir(fbd.SelectedPath)

                directorio_dp = st(0)

                Dim path_trimmeds() As String = fbd.SelectedPath.Split("\"c, "/"c)
                Me.experimento(numeroExperimento) = New experimento(Trim(path_trimmeds(path_trimmeds.Count - 1)), fbd.SelectedPath)

                If st.Count <> 0 AndAlso File.Exists(st(0) & "\acqus") = True Then
                    LoadTree(fbd.SelectedPath, st)

                    Dim Tn As TreeNode
                    Tn = Me.TreeView1.Nodes(Me.TreeView1.Nodes.Count - 1)
                    ReDim keyItemexperimento(Tn.Nodes.Count - 1)
                    Me.experimentoactual = Tn.Index

                    For i = 0 To Tn.Nodes.Count - 1
                        keyItemexperimento(i) = Tn.Nodes(i).Text
                    Next
                Else
                    MessageBox.Show("Can not find new experiment", "information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If


            Catch ex As Exception
                MessageBox.Show(ex.Message, "information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End If
        fbd.Dispose()
        nuevoProyecto()

    End Sub

    ''' <summary>
    ''' Roots are matched by Text, so a child whose text equals a root name also selects that root.
    ''' With duplicate root names the last match wins, and any other child leaves the state
    ''' unchanged.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect

        Dim selectedNode As TreeNode = e.Node

        Dim contador As Integer = 0
        For Each Tn As TreeNode In TreeView1.Nodes
            If selectedNode.Text = Tn.Text Then
                ReDim keyItemexperimento(Tn.Nodes.Count - 1)
                Me.experimentoactual = contador
                For i = 0 To Tn.Nodes.Count - 1
                    keyItemexperimento(i) = Tn.Nodes(i).Text
                Next
            End If
            contador = contador + 1
        Next

    End Sub

    ''' <summary>
    ''' Only leaf nodes, the subfolders, act. The parent text finds the experiment, and the
    ''' subfolder path comes from item. Parameters are loaded, and the key list is rebuilt from the
    ''' matching root.
    ''' </summary>
    Private Sub TreeView1_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseClick
        Dim nodo As TreeNode = e.Node

        If nodo.Nodes.Count = 0 Then
            For i = 0 To Me.numeroExperimento - 1
                If experimento(i).nombre = nodo.Parent.Text Then
                    Dim path As String = experimento(i).item(Trim(nodo.Text))

                    leer_procs(path)
                    leer_1r(path)

                    experimentoactual = i
                    For j = 0 To keyItemexperimento.Count - 1
                        keyItemexperimento(j) = Nothing
                    Next

                    For Each Tn As TreeNode In TreeView1.Nodes
                        If experimento(i).nombre = Tn.Text Then
                            ReDim keyItemexperimento(Tn.Nodes.Count - 1)
                            For c = 0 To Tn.Nodes.Count - 1
                                keyItemexperimento(c) = Tn.Nodes(c).Text
                            Next
                        End If
                    Next
                End If
            Next
        End If

    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

    End Sub

    ''' <summary>
    ''' The source and destination rectangles are the same size, so the top-left of the buffer is
    ''' drawn 1:1 with rtAtributosImagen applied.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint

        If Not rtBufferImagen Is Nothing Then
            e.Graphics.DrawImage(rtBufferImagen, _
                                  New Rectangle(0, 0, PictureBox1.Width, PictureBox1.Height), _
                                  0, 0, PictureBox1.Width, PictureBox1.Height, GraphicsUnit.Pixel, rtAtributosImagen)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the off-screen buffer at the PictureBox size. The old Graphics is disposed before
    ''' the bitmap it draws on, and only after the new pair exists.
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim imagenAnterior As IDisposable = rtBufferImagen
        Dim graficoAnterior As IDisposable = rtBufferGrafico
        Using g As Graphics = PictureBox1.CreateGraphics
            rtBufferImagen = New Bitmap(PictureBox1.Width, PictureBox1.Height, g)
        End Using
        ' Creamos el buffer grafico
        rtBufferGrafico = Graphics.FromImage(rtBufferImagen)
        If Not graficoAnterior Is Nothing Then graficoAnterior.Dispose()
        If Not imagenAnterior Is Nothing Then imagenAnterior.Dispose()
        ' Borramos el picturebox.
        PictureBox1.Invalidate()
    End Sub

    Private rtAtributosImagen As New Imaging.ImageAttributes

    '-----------------------------------------------------------------------
    ' SECCION: Declaracion de Objetos
    '-----------------------------------------------------------------------


    Dim bl_yahepasadoexpetorPICoPREDICCION As Boolean

    ''' <summary>
    ''' Slots 0 to 500. numeroExperimento counts the filled slots and is the next free index.
    ''' </summary>
    Private experimento(500) As experimento
    Dim numeroExperimento As Integer = 0
    ''' <summary>
    ''' Holds the child names of the current root. Each tree handler resizes it with ReDim.
    ''' </summary>
    Dim keyItemexperimento(500) As String
    Dim odt_usuarios As New DataTable

    Dim numero_puntos As Integer = 0
    Dim c_XY(100) As coordenadasGrafica
    Dim g_XY As New grafica

    Dim listapSeleccionado As New listapuntosSeleccionados
    Dim num_color_leyenda As Integer = 0
    Dim contador_pseleccionado As Integer = 0
    Dim bl_puntoEncontrado As Boolean = False

    Friend bl_CalcularCDifusion As Boolean = False

    Dim experimentoactual As Integer = 0

    ''' <summary>
    ''' Filled once by carpetasSeleccionadas.
    ''' </summary>
    Dim carpExp As New carpetasExperimento
    Dim subcarpetas(100) As Integer

    Dim bl_yaheseleccionadocarpeta As Boolean = False
End Class
