' Handles the main form's toolbar, menu and tray events: starting and resetting the choice of
' points for a diffusion coefficient calculation, opening the data, configuration and help
' windows, and relabelling the form's controls in the chosen language. The add-points handler and
' the two reset routines share the flags bl_YahepasadoAgregarExperimento, bl_AcabadeArrancar,
' bl_yaheseleccionadocarpeta and bl_CalcularCDifusion, together with carpExp, listapSeleccionado
' and the point and legend counters, and they switch the same buttons and menu items on and off.
' Each child window is created, made an owned form, given the language from My.Settings.Idioma and
' shown without blocking, so the handler returns while that window stays open.
Imports System.Reflection.Assembly
Imports System.Reflection.Emit
Imports System.Threading
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic
Imports MRG.Controls
Imports PelbeTor.SmallMolecules.DataContracts
Imports PelbeTor.SmallMolecules.Data

Partial Public Class Form1
    Inherits StudioForm

#Region "variables globales"
#End Region

#Region "Calcular coeficientes de Difusión"
#Region "seleccionar puntos que añadir"
    ''' <summary>
    ''' Two paths depending on the flags. On the first pass (no experiment added yet, or the form
    ''' has just started), it gathers the child node names of the current experiment and opens the
    ''' seleccionarCarpetas window. On later passes it either resets a finished selection or says
    ''' that nothing has been chosen yet.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbAñadirPuntos.Click

        Dim i As Integer
        Dim j As Integer
        Dim formularecuperar_puntosadd As seleccionarCarpetas

        If bl_YahepasadoAgregarExperimento = False OrElse bl_AcabadeArrancar Then

            ' Entries are set to Nothing rather than removed, so keyItemexperimento keeps its
            ' size. The assignment below needs index j to exist already, so the collection must
            ' hold at least as many slots as the matching node has children.
            For i = 0 To keyItemexperimento.Count - 1
                keyItemexperimento(i) = Nothing
            Next
            For Each arbol As TreeNode In TreeView1.Nodes

                ' Nodes are matched by their visible Text against the current experiment's nombre.
                ' If no node matches, every entry stays Nothing. If several match, the later node
                ' overwrites the same indices.
                If experimento(experimentoactual).nombre = arbol.Text Then

                    For j = 0 To arbol.Nodes.Count - 1
                        keyItemexperimento(j) = arbol.Nodes(j).Text

                    Next
                End If
            Next
            formularecuperar_puntosadd = New seleccionarCarpetas

            ' The window is shown only when procesadoexperimento returns True for this experiment
            ' and its node names. Otherwise the user gets the message below and the flags stay
            ' unchanged.
            If formularecuperar_puntosadd.procesadoexperimento(experimento(experimentoactual), keyItemexperimento) Then

                AddOwnedForm(formularecuperar_puntosadd)
                formularecuperar_puntosadd.StartPosition = FormStartPosition.CenterParent
                formularecuperar_puntosadd.renombreObjetosIdioma(My.Settings.Idioma)
                ' Show is non-modal, so the flags and menu states below are set while the
                ' selection window is still open.
                formularecuperar_puntosadd.Show()
                CalcularCoeficienteDeDifusiónToolStripMenuItem.Enabled = False
                NuevaSelecciónDePuntosToolStripMenuItem.Enabled = True
                tsbSeleccionarNuevosPuntos.Enabled = True
                ' With this flag True, the next click skips the first path and goes to the reset
                ' or message path.
                bl_YahepasadoAgregarExperimento = True
                bl_CalcularCDifusion = True

            Else

                ' Re-enables the button so the user can retry. bl_YahepasadoAgregarExperimento
                ' stays False, so the next click takes the first path again.
                tsbAñadirPuntos.Enabled = True
                MessageBox.Show("You must select a project", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If
            ' Cleared on both outcomes, so the "just started" shortcut into the first path applies
            ' only to the first click.
            bl_AcabadeArrancar = False
        Else
            If bl_AcabadeArrancar = False Then

                If bl_yaheseleccionadocarpeta = True Then
                    ' A completed folder selection is discarded, which also clears
                    ' bl_YahepasadoAgregarExperimento so that the following click opens the
                    ' selection window again.
                    reiniciarparaCalcular()
                Else

                    ' Idioma values 3 and 2 both show the same English text; any other value shows
                    ' the Spanish text.
                    If My.Settings.Idioma = 3 Then
                        MessageBox.Show("Not yet select any experiment", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ElseIf My.Settings.Idioma = 2 Then
                        MessageBox.Show("Not yet select any experiment", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show("Todavía no ha seleccionado ningún experimento a tratar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns the calculation to its state before any points were added. It empties the folder
    ''' list and the selected points, zeroes the point counter and the legend colour index, disables
    ''' Calcular and restores the add-points controls. Redrawing through Mostrar_Grafica is skipped
    ''' while the form is still marked as just started.
    ''' </summary>
    Private Sub reiniciarparaCalcular()
        bl_yaheseleccionadocarpeta = False
        carpExp.Clear()
        bl_CalcularCDifusion = False
        listapSeleccionado.Clear()
        tsbCalcular.Enabled = False
        If Not bl_AcabadeArrancar Then
            Call Mostrar_Grafica()
        End If
        contador_pseleccionado = 0
        num_color_leyenda = 0
        tsbAñadirPuntos.Enabled = True
        CalcularCoeficienteDeDifusiónToolStripMenuItem.Enabled = True
        NuevaSelecciónDePuntosToolStripMenuItem.Enabled = False
        tsbSeleccionarNuevosPuntos.Enabled = False
        ' Clearing this flag is what lets the next add-points click rebuild the node list and open
        ' the selection window.
        bl_YahepasadoAgregarExperimento = False
    End Sub
#End Region

#Region "seleccionar nuevos puntos"
    ''' <summary>
    ''' Repeats the resets of reiniciarparaCalcular, but it always redraws the graph and leaves
    ''' bl_YahepasadoAgregarExperimento unchanged. An add-points click right after this one
    ''' therefore still takes the second path of the add-points handler, not the selection window.
    ''' </summary>
    Private Sub tsbSeleccionarNuevosPuntos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSeleccionarNuevosPuntos.Click

        If bl_yaheseleccionadocarpeta Then
            bl_yaheseleccionadocarpeta = False
            carpExp.Clear()
            bl_CalcularCDifusion = False
            listapSeleccionado.Clear()
            tsbCalcular.Enabled = False
            Call Mostrar_Grafica()
            contador_pseleccionado = 0
            num_color_leyenda = 0
            tsbAñadirPuntos.Enabled = True
            CalcularCoeficienteDeDifusiónToolStripMenuItem.Enabled = True
            NuevaSelecciónDePuntosToolStripMenuItem.Enabled = False
            tsbSeleccionarNuevosPuntos.Enabled = False

        Else

            ' Same language rule as the add-points message: 3 and 2 give English, anything else
            ' gives Spanish.
            If My.Settings.Idioma = 3 Then
                MessageBox.Show("Not yet select any experiment", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf My.Settings.Idioma = 2 Then
                MessageBox.Show("Not yet select any experiment", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Todavía no ha seleccionado ningún experimento a tratar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

    End Sub
#End Region
#End Region

#Region "Gestión de BBDD"

    ''' <summary>
    ''' Unlike the sibling handlers, no StartPosition is set, so this window opens at the default
    ''' position for a form.
    ''' </summary>
    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonPatron.Click
        Dim formulario_nuevopatron As nuevoPatron
        formulario_nuevopatron = New nuevoPatron
        AddOwnedForm(formulario_nuevopatron)
        formulario_nuevopatron.renombreObjetosIdioma(My.Settings.Idioma)
        formulario_nuevopatron.Show()
    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonNucleo.Click
        Dim formulario_nuevonucleo As nuevoNucleo
        formulario_nuevonucleo = New nuevoNucleo
        AddOwnedForm(formulario_nuevonucleo)
        formulario_nuevonucleo.StartPosition = FormStartPosition.CenterParent
        formulario_nuevonucleo.renombreObjetosIdioma(My.Settings.Idioma)
        formulario_nuevonucleo.Show()
    End Sub

    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonViscosidad.Click
        Dim formulario_viscosidad As nuevaViscosidad
        formulario_viscosidad = New nuevaViscosidad
        AddOwnedForm(formulario_viscosidad)
        formulario_viscosidad.StartPosition = FormStartPosition.CenterParent
        formulario_viscosidad.renombreObjetosIdioma(My.Settings.Idioma)
        formulario_viscosidad.Show()
    End Sub

    Private Sub ToolStripButton6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonSecueciaPropia.Click
        Dim formularioNuevaSecuencia As New secuenciasPropias
        ' The user identity is passed before the window is shown, so it is available once the
        ' window is visible.
        formularioNuevaSecuencia.identidadusuario(identidad_usuario)
        formularioNuevaSecuencia.StartPosition = FormStartPosition.CenterParent
        AddOwnedForm(formularioNuevaSecuencia)
        formularioNuevaSecuencia.renombreObjetosIdioma(My.Settings.Idioma)
        formularioNuevaSecuencia.Show()
    End Sub

    Private Sub GestiónDeDatosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GestiónDeDatosToolStripMenuItem.Click
        ' The busy scope is disposed at End Using, right after the non-modal Show returns. It
        ' therefore covers only the construction, localisation and first display of the window,
        ' not the time the user spends in it.
        Using New LegacyBusyScope(Me)

            Dim formularioGestionDatos As New _gestionDatos
            ' Kept hidden while the user identity and the language are applied, then made visible
            ' after Show.
            formularioGestionDatos.Visible = False
            formularioGestionDatos._identidad_usuario(identidad_usuario)
            AddOwnedForm(formularioGestionDatos)
            formularioGestionDatos.StartPosition = FormStartPosition.CenterParent
            formularioGestionDatos.renombreObjetosIdioma(My.Settings.Idioma)
            formularioGestionDatos.Show()
            formularioGestionDatos.Visible = True
        End Using
    End Sub


#End Region

#Region "Barra de Herramientas/Menú Principal"

    Private Sub ConfiguraciónToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfiguraciónToolStripMenuItem.Click

        Dim formConfApp As ConfiguracionAplicacion
        formConfApp = New ConfiguracionAplicacion
        AddOwnedForm(formConfApp)
        formConfApp.StartPosition = FormStartPosition.CenterParent
        formConfApp.idUsuario(identidad_usuario)
        formConfApp.Show()
    End Sub

    Private Sub DeshacerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub RehacerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub tsCDirectorioProyectos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsCDirectorioProyectos.Click


    End Sub

    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonGestBBDD.Click
        ' Same sequence as the data management menu item. Here any exception from building or
        ' showing the window is reported in an error box instead of propagating, and the busy
        ' scope is still disposed on the way out.
        Using New LegacyBusyScope(Me)
            Try

                Dim formularioGestionDatos As New _gestionDatos
                formularioGestionDatos.Visible = False
                formularioGestionDatos._identidad_usuario(identidad_usuario)

                AddOwnedForm(formularioGestionDatos)
                formularioGestionDatos.StartPosition = FormStartPosition.CenterParent
                formularioGestionDatos.renombreObjetosIdioma(My.Settings.Idioma)
                formularioGestionDatos.Show()
                formularioGestionDatos.Visible = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub
#Region "renombreObjetos"
    ''' <summary>
    ''' Loads the text rows for the given language and this form's Name, then gives each listed
    ''' control the text from its matching row. Column 3 holds the control name and column 5 the
    ''' text, and both are trimmed before use. Controls with no matching row keep their current
    ''' text. CStr throws on a DBNull, so both columns must be filled in every row.
    ''' </summary>
    Public Sub renombreObjetosIdioma(ByVal Idioma As Integer)
        Dim dt As New DataTable
        dt = Cargar_Lengua_seleccionado(Idioma, Name)
        ' Each row is compared with every control below, so a row whose name matches no control is
        ' ignored. If two rows name the same control, the later row wins.
        For Each fila As DataRow In dt.Rows
            If ArchivoToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                ' The three top-level menu captions (Archivo, Herramientas, Ayuda) are shown in
                ' upper case; every other control uses the text as stored.
                ArchivoToolStripMenuItem.Text = opcion.ToUpper
            End If
            If InicioSesiónToolStripMenuItem1.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                InicioSesiónToolStripMenuItem1.Text = opcion
            End If
            If gpbExperimentos.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                gpbExperimentos.Text = opcion
            End If
            If SalirToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                SalirToolStripMenuItem.Text = opcion
            End If
            If HerramientasToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                HerramientasToolStripMenuItem.Text = opcion.ToUpper
            End If
            If ConfiguraciónToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                ConfiguraciónToolStripMenuItem.Text = opcion
            End If

            If CalcularCoeficienteDeDifusiónToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                CalcularCoeficienteDeDifusiónToolStripMenuItem.Text = opcion
            End If
            If NuevoPatrónToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                NuevoPatrónToolStripMenuItem.Text = opcion
            End If
            If NuevoNúcleoToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                NuevoNúcleoToolStripMenuItem.Text = opcion
            End If
            If ViscosidadToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                ViscosidadToolStripMenuItem.Text = opcion
            End If
            If SecuenciasPropiasToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                SecuenciasPropiasToolStripMenuItem.Text = opcion
            End If
            If GestiónDeDatosToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                GestiónDeDatosToolStripMenuItem.Text = opcion
            End If

            If AyudaToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                AyudaToolStripMenuItem.Text = opcion.ToUpper
            End If
            If ContenidoToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                ContenidoToolStripMenuItem.Text = opcion
            End If
            If ÍndiceToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                ÍndiceToolStripMenuItem.Text = opcion
            End If
            If BuscarToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                BuscarToolStripMenuItem.Text = opcion
            End If
            If AcercadeToolStripMenuItem.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                AcercadeToolStripMenuItem.Text = opcion
            End If
            If NuevoToolStripMenuItem1.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                NuevoToolStripMenuItem1.Text = opcion
            End If
            If NuevoToolStripButton2.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                NuevoToolStripButton2.Text = opcion
            End If
            If tsbAñadirPuntos.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                tsbAñadirPuntos.Text = opcion
            End If
            If tsbCalcular.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                tsbCalcular.Text = opcion
            End If
            If ToolStripButtonPatron.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                ToolStripButtonPatron.Text = opcion
            End If
            If ToolStripButtonNucleo.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                ToolStripButtonNucleo.Text = opcion
            End If
            If ToolStripButtonViscosidad.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                ToolStripButtonViscosidad.Text = opcion
            End If
            If ToolStripButtonSecueciaPropia.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                ToolStripButtonSecueciaPropia.Text = opcion
            End If
            If ToolStripButtonGestBBDD.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                ToolStripButtonGestBBDD.Text = opcion
            End If
            If ToolStripLabelDirectorio.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                ToolStripLabelDirectorio.Text = opcion
            End If
            If ToolStripStatusLabelUsuario.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                ToolStripStatusLabelUsuario.Text = opcion
            End If
            If tsL_Usuario.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                tsL_Usuario.Text = opcion
            End If
            If ToolStripStatusLabelPerfil.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                ToolStripStatusLabelPerfil.Text = opcion
            End If
            If tssl_Perfil.Name = Trim(CStr(fila(3))) Then
                Dim opcion As String = Trim(CStr(fila(5)))
                tssl_Perfil.Text = opcion
            End If
        Next
    End Sub
#End Region

#End Region

#Region "menú ayuda"
    Private Sub AcercadeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AcercadeToolStripMenuItem.Click
        LegacyHelp.ShowAbout(Me)
    End Sub

    ''' <summary>
    ''' Opens the same About window as the Acerca de item.
    ''' </summary>
    Private Sub UpdatePELBETORToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdatePELBETORToolStripMenuItem.Click

        LegacyHelp.ShowAbout(Me)

    End Sub

#End Region

    ''' <summary>
    ''' Double-clicking the tray icon restores a minimised window and brings the form to the front.
    ''' A window that is not minimised keeps its current state and is only activated.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        End If
        Me.Activate()
    End Sub

    ''' <summary>
    ''' Same steps as the Configuración menu item: the window receives the user identity before it
    ''' is shown.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem1.Click
        Dim formConfApp As ConfiguracionAplicacion
        formConfApp = New ConfiguracionAplicacion
        AddOwnedForm(formConfApp)
        formConfApp.StartPosition = FormStartPosition.CenterParent
        formConfApp.idUsuario(identidad_usuario)
        formConfApp.Show()
    End Sub

    Private Sub ToolStripMenuItem2_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem2.Click

        LegacyHelp.ShowAbout(Me)
    End Sub

    Private Sub ToolStripMenuItem3_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem3.Click

        LegacyHelp.ShowAbout(Me)
    End Sub

    ''' <summary>
    ''' Flips the checked state by hand on each click, so the button acts as an on/off toggle.
    ''' </summary>
    Private Sub tsbMaxpoint_Click(sender As System.Object, e As System.EventArgs) Handles tsbMaxpoint.Click
        If tsbMaxpoint.Checked = True Then
            tsbMaxpoint.Checked = False
        Else
            tsbMaxpoint.Checked = True
        End If
    End Sub

    Private Sub ZedGraphControl1_Load(sender As System.Object, e As System.EventArgs) Handles ZedGraphControl1.Load

    End Sub

    Private Sub ContenidoToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ContenidoToolStripMenuItem.Click
        LegacyHelp.ShowContents(Me)
    End Sub

    Private Sub fbd_ne_HelpRequest(sender As System.Object, e As System.EventArgs) Handles fbd_ne.HelpRequest

    End Sub

    Private Sub Form1_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Stopping the timer first means it raises no further ticks while the form's controls are
        ' being torn down.
        Timer1.Stop()
    End Sub

    Private Sub ÍndiceToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ÍndiceToolStripMenuItem.Click
        LegacyHelp.ShowIndex(Me)
    End Sub

    Private Sub BuscarToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles BuscarToolStripMenuItem.Click
        LegacyHelp.ShowSearch(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
