' Shows and edits the settings of the logged-in user: the author and organization profile, the
' working folders and the interface language. idUsuario fills the user, organization and path
' tables, and Load calls it itself if no user row is loaded yet. Load then copies row 0 of each
' table into the controls and binds the grids. The accept button writes the edits back, saves the
' language to My.Settings and notifies an owning Form1. The layoutConfigured and
' deviceFoldersRequested flags coordinate Load, the grid rebinding handler and ShowWorkingFolders,
' which can be called before the form is shown.
Imports System.Collections.Generic
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Globalization
Imports MySql.Data.MySqlClient
Imports System.Data.SQLite
Imports PelbeTor.SmallMolecules
Imports MRG.Controls.UI
Imports System.Windows.Forms
Imports System.Drawing
Public Class ConfiguracionAplicacion
    ''Inicializar un datatable para cada "tabla" de nuestra BBDD
    Dim odt_Usuario As New DataTable
    ''' <summary>
    ''' Organization row 0 is read by column index: 4 address, 5 postal code, 6 town, 7 province, 9
    ''' tax id, 11 web, 12 phone and 14 the logo bytes.
    ''' </summary>
    Dim odt_Organizacion As New DataTable
    ''' <summary>
    ''' Bound to dgvPath with columns 0 and 1 hidden; the variable is replaced, not refilled, when a
    ''' folder is added, so BindPaths must run after each reassignment.
    ''' </summary>
    Dim odt_PathTrabajo As New DataTable
    ''' <summary>
    ''' Defaults to 1, the only id idUsuario accepts for an offline session.
    ''' </summary>
    Dim idUser As Integer = 1
    ''' <summary>
    ''' Set only when a new image is loaded into pbImagen; the accept button re-encodes and stores
    ''' the picture only while this is True.
    ''' </summary>
    Dim cambioImagen As Boolean = False
    Dim odt_idoma As New DataTable
    ''' <summary>
    ''' Kept between 1 and 3 by Load; changed by clicks on the language grid and written to
    ''' My.Settings only by the accept button.
    ''' </summary>
    Dim Idioma_seleccionado As Integer = 3
    ''' <summary>
    ''' Stays False until SettingsPresentation.Apply has run once; the rebinding handler, the
    ''' navigation refresh and ShowWorkingFolders' tab switch all wait for it.
    ''' </summary>
    Private layoutConfigured As Boolean
    ''' <summary>
    ''' Remembers a folder-tab request made before Load, so Load can select that tab once the layout
    ''' exists.
    ''' </summary>
    Private deviceFoldersRequested As Boolean

    ''' <summary>
    ''' Safe to call before the form loads: the tab is switched now only if the layout is built,
    ''' otherwise Load switches it at its end.
    ''' </summary>
    Friend Sub ShowWorkingFolders()
        deviceFoldersRequested = True
        If layoutConfigured Then tcca.SelectedTab = tpcaPath
    End Sub

    Private Sub btncaVolver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncaVolver.Click
        ''Cerramos la pantalla de configuraciones
        Me.Close()
    End Sub

    ''' <summary>
    ''' Must run before the tables are read; an offline session accepts only id 1 and throws before
    ''' idUser changes.
    ''' </summary>
    Public Sub idUsuario(ByVal id As Integer)
        ''Antes de realizar ningún tipo de acción, obtenemos el id del usuario logeado
        If LegacyCloud.IsAuthenticated Then
            LegacyCloud.RequireCurrentUser(id)
        ElseIf id <> 1 Then
            Throw New NotSupportedException("La sesión sin conexión utiliza el perfil local con identificador 1.")
        End If
        idUser = id
        ''Rellenamos los datatable con la información del usuario
        odt_Usuario = moduloBBDD.Cargar_Usuario_where_id(idUser.ToString(CultureInfo.InvariantCulture))
        ' Column 1 of the user row holds the organization id; the Rows(0) accesses throw if the
        ' user lookup returned no row.
        odt_Organizacion = moduloBBDD.Cargar_Organizacion_where_organizacion(Convert.ToInt32(odt_Usuario.Rows(0)(1)))
        odt_PathTrabajo = moduloBBDD.Cargar_PathTrabajo_where_id(idUser.ToString(CultureInfo.InvariantCulture))

    End Sub
    ''' <summary>
    ''' Every step shares one Try, so a failure is reported and the remaining steps are skipped,
    ''' leaving the form partly filled.
    ''' </summary>
    Private Sub ConfiguracionAplicacion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' An empty user table means idUsuario was not called by the opener, so the current
            ' cloud user id is used instead.
            If odt_Usuario.Rows.Count = 0 Then idUsuario(LegacyCloud.CurrentUserId)
            txtBBDDLocal.Text = LegacyEnvironment.DatabasePath
            txtBBDDLocal.ReadOnly = True
            btnBuscar.Enabled = False
            txtUser.Clear()
            txtHost.Clear()
            txtContraseña.Clear()
            txtBBDD.Clear()
            ' The server tab is taken out so only the local database path is offered.
            tcca.TabPages.Remove(tpServidor)

            ' A value that does not parse leaves TryParse writing 0, which the next line turns
            ' into 3; a stored "7" also becomes 3.
            Integer.TryParse(Convert.ToString(My.Settings.Idioma), Idioma_seleccionado)
            If Idioma_seleccionado < 1 OrElse Idioma_seleccionado > 3 Then Idioma_seleccionado = 3

            ' Rellenamos el tabpage GENERAL
            'Recuponer datos de la clase cargados dentro del datatable para poder mostrarlos
            txtcaNombre.Text = Convert.ToString(odt_Usuario.Rows(0)(5)) & " " & Convert.ToString(odt_Usuario.Rows(0)(6))
            txtcaDireccion.Text = Convert.ToString(odt_Organizacion.Rows(0)(4))
            txtcaCIF.Text = Convert.ToString(odt_Organizacion.Rows(0)(9))
            cbxcaCP.Text = Convert.ToString(odt_Organizacion.Rows(0)(5))
            cbxPoblacion.Text = Convert.ToString(odt_Organizacion.Rows(0)(6))
            txtcaProvincia.Text = Convert.ToString(odt_Organizacion.Rows(0)(7))
            txtcaWeb.Text = Convert.ToString(odt_Organizacion.Rows(0)(11))
            txtcaTelefono.Text = Convert.ToString(odt_Organizacion.Rows(0)(12))

            ' TryCast yields Nothing when the column holds DBNull, so no picture is shown. The
            ' Bitmap copy lets both streams be disposed, because an Image from FromStream needs
            ' its stream kept open.
            Dim imgData As Byte() = TryCast(odt_Organizacion.Rows(0)(14), Byte())
            If imgData IsNot Nothing Then
                Using memStream As New IO.MemoryStream(imgData)
                    Using originalImage As Image = Image.FromStream(memStream, True)
                        pbImagen.Image = New Bitmap(originalImage)
                    End Using
                End Using
            End If
            btncaCargar.Visible = True
            lbcaImagen.Visible = True

            'Rellenamos el idioma que tiene en la base de datos
            ''Rellenamos la tabla con los idiomas (los ponemos aunque solo haya 2 idiomas para que se puedan añadir otros idiomas más adelante y mejorar la apariencia de la app
            odt_idoma = moduloBBDD.Cargar_Idiomas()
            dgvIdiomas.DataSource = odt_idoma
            ''Desactivamos la columna con el id_idioma
            dgvIdiomas.Columns(0).Visible = False
            ' Must follow the binding, since it walks the grid's rows.
            SelectLanguageRow()

            BindPaths()

            'Rellenamos las etiquetas con el idioma correspondiente dependiendo del idioma seleccionado por el usuario
            renombreObjetosIdioma(Idioma_seleccionado)
            ConfigureLegacyLayout()

            ' The accept button writes the profile back only for offline sessions, so the fields
            ' are locked for an authenticated user.
            If LegacyCloud.IsAuthenticated Then
                For Each editor In {txtcaNombre, txtcaDireccion, txtcaCIF, txtcaProvincia, txtcaWeb, txtcaTelefono}
                    editor.ReadOnly = True
                Next
                cbxcaCP.Enabled = False
                cbxPoblacion.Enabled = False
                btncaCargar.Enabled = False
            End If

            If deviceFoldersRequested Then tcca.SelectedTab = tpcaPath
        Catch ex As Exception
            LegacyEnvironment.ReportError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Selects the row whose column 0 matches Idioma_seleccionado. The current cell goes to column
    ''' 1 because column 0 is hidden and a hidden cell cannot be current. With no match, nothing
    ''' stays selected.
    ''' </summary>
    Private Sub SelectLanguageRow()
        'Quitar la selección de celdas que hace el dgvIdiomas
        dgvIdiomas.ClearSelection()
        For Each row As DataGridViewRow In dgvIdiomas.Rows
            If Not row.IsNewRow AndAlso Convert.ToInt32(row.Cells(0).Value) = Idioma_seleccionado Then
                row.Selected = True
                dgvIdiomas.CurrentCell = row.Cells(1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mono binds a grid again when its handle is created, on the first display of its page, and
    ''' so rebuilds the columns set up by Load and the layout: the id columns are hidden, the
    ''' headers given and the chosen language selected once more.
    ''' </summary>
    Private Sub Grids_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPath.DataBindingComplete, dgvIdiomas.DataBindingComplete
        ' Before the layout exists, Load itself hides the columns and sets the headers, so early
        ' bindings are ignored.
        If Not layoutConfigured Then Return
        dgvPath.Columns(0).Visible = False
        dgvPath.Columns(1).Visible = False
        dgvIdiomas.Columns(0).Visible = False
        renombreObjetosIdioma(Idioma_seleccionado)
        SettingsPresentation.ConfigurePathColumns(Me)
        SettingsPresentation.ConfigureLanguageColumns(Me)
        SelectLanguageRow()
    End Sub

    ''' <summary>
    ''' Runs SettingsPresentation.Apply only once, however often Load fires.
    ''' </summary>
    Private Sub ConfigureLegacyLayout()
        If layoutConfigured Then Return

        SettingsPresentation.Apply(Me, Idioma_seleccionado)

        layoutConfigured = True
    End Sub

    ''' <summary>
    ''' Walks every descendant and resets column and row span to 1 for each control whose direct
    ''' parent is a TableLayoutPanel.
    ''' </summary>
    Private Sub ResetLegacyLayoutSpans(parent As Control)
        Dim tableLayout = TryCast(parent, TableLayoutPanel)
        For Each control As Control In parent.Controls
            If tableLayout IsNot Nothing Then
                tableLayout.SetColumnSpan(control, 1)
                tableLayout.SetRowSpan(control, 1)
            End If
            ResetLegacyLayoutSpans(control)
        Next
    End Sub

    ''' <summary>
    ''' Places the label in column 0 and the field in column 1 of the given row. A nested
    ''' TableLayoutPanel gets zero margin so that its own children line up with the other fields.
    ''' </summary>
    Private Sub AddGeneralLayoutRow(tableLayout As TableLayoutPanel, row As Integer, label As Label, [field] As Control)
        label.AutoSize = True
        label.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3, 3, 8, 3)
        label.TextAlign = ContentAlignment.MiddleLeft

        [field].Dock = DockStyle.Fill
        If TypeOf [field] Is TableLayoutPanel Then
            [field].Margin = New Padding(0)
        Else
            [field].Margin = New Padding(3, 6, 3, 5)
        End If

        tableLayout.Controls.Add(label, 0, row)
        tableLayout.Controls.Add([field], 1, row)
    End Sub

    ''' <summary>
    ''' Columns 0 and 1 are hidden again because each new DataSource regenerates the columns.
    ''' </summary>
    Private Sub BindPaths()
        dgvPath.DataSource = odt_PathTrabajo
        dgvPath.Columns(0).Visible = False
        dgvPath.Columns(1).Visible = False
    End Sub

    ''' <summary>
    ''' Throws so that the caller's Catch reports the problem and stops before saving. EndEdit
    ''' commits the cell being typed into its row, and EndCurrentEdit commits the pending row edit
    ''' in the bound table. Without both, the last edit would be missing from the saved table.
    ''' </summary>
    Private Sub EndPathEdit()
        If Not ValidateChildren() Then
            Throw New InvalidOperationException("Revise los datos de configuración antes de guardar.")
        End If

        dgvPath.EndEdit()
        Dim manager = TryCast(BindingContext(odt_PathTrabajo), CurrencyManager)
        If manager IsNot Nothing Then manager.EndCurrentEdit()
    End Sub

    ''' <summary>
    ''' Existing edits are saved before the insert because the table is then replaced by the one
    ''' Insert_PathTrabajo returns, which would discard unsaved changes in the old one.
    ''' </summary>
    Public Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ''Cargamos un folderBrowserDialog para que el usuario navegue por el sistema y pueda guardarse el path
        Using folderDialog As New FolderBrowserDialog
            If folderDialog.ShowDialog(Me) <> DialogResult.OK Then Return

            Try
                EndPathEdit()
                moduloBBDD.Guardar_PathsTrabajo(odt_PathTrabajo)
                odt_PathTrabajo = moduloBBDD.Insert_PathTrabajo(idUser.ToString(CultureInfo.InvariantCulture), folderDialog.SelectedPath)
                BindPaths()

                ' Only an owner that is a Form1 is told about the new folder; any other owner is
                ' left alone.
                Dim ownerForm = TryCast(Me.Owner, Form1)
                If ownerForm IsNot Nothing Then ownerForm.nuevosPATHIntroducido()

            Catch ex As Exception
                LegacyEnvironment.ReportError(ex)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The image is copied into a new Bitmap so the file is released when the loaded Image is
    ''' disposed. The old picture is disposed only after the swap, so pbImagen never shows a
    ''' disposed image.
    ''' </summary>
    Private Sub btncaCargar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btncaCargar.Click
        Using fileDialog As New OpenFileDialog
            fileDialog.Filter = "Imágenes|*.bmp;*.jpg;*.jpeg;*.gif;*.png"
            If fileDialog.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return

            Try
                Using loadedImage As Image = Image.FromFile(fileDialog.FileName)
                    Dim newImage As New Bitmap(loadedImage)
                    Dim previousImage As Image = pbImagen.Image
                    pbImagen.Image = newImage
                    If previousImage IsNot Nothing Then previousImage.Dispose()
                    cambioImagen = True
                End Using
            Catch ex As Exception
                LegacyEnvironment.ReportError(ex)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Lets other code set or clear the flag that makes the accept button store the picture.
    ''' </summary>
    Public Sub camImagen(t As Boolean)
        cambioImagen = t
    End Sub

    Private Sub btncaAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncaAceptar.Click
        Try
            EndPathEdit()

            ' Profile fields are saved only offline, matching the read-only lock that Load applies
            ' for authenticated users.
            If Not LegacyCloud.IsAuthenticated Then
                If String.IsNullOrWhiteSpace(txtcaNombre.Text) Then Throw New ArgumentException("Introduzca el nombre del autor.")
                ' Load shows column 5 & " " & column 6, so the whole name goes into 5 and 6 is
                ' emptied: "Ana" and "Ruiz" show as "Ana Ruiz" and are saved as "Ana Ruiz" and "".
                ' On the next load this shows as "Ana Ruiz " and is trimmed back when saved again.
                odt_Usuario.Rows(0)(5) = txtcaNombre.Text.Trim()
                odt_Usuario.Rows(0)(6) = ""
                odt_Organizacion.Rows(0)(4) = txtcaDireccion.Text.Trim()
                odt_Organizacion.Rows(0)(9) = txtcaCIF.Text.Trim()
                odt_Organizacion.Rows(0)(5) = cbxcaCP.Text.Trim()
                odt_Organizacion.Rows(0)(6) = cbxPoblacion.Text.Trim()
                odt_Organizacion.Rows(0)(7) = txtcaProvincia.Text.Trim()
                odt_Organizacion.Rows(0)(11) = txtcaWeb.Text.Trim()
                odt_Organizacion.Rows(0)(12) = txtcaTelefono.Text.Trim()

                ' The picture is re-encoded as PNG whatever its source format was.
                If cambioImagen AndAlso pbImagen.Image IsNot Nothing Then
                    Using ms As New IO.MemoryStream
                        pbImagen.Image.Save(ms, Imaging.ImageFormat.Png)
                        odt_Organizacion.Rows(0)(14) = ms.ToArray()
                    End Using
                End If
                moduloBBDD.Guardar_PerfilLocal(odt_Usuario, odt_Organizacion)
            End If
            ' Paths and language are saved whether or not the user is authenticated.
            moduloBBDD.Guardar_PathsTrabajo(odt_PathTrabajo)
            ' Stored as an invariant-culture string, which Load parses back with Integer.TryParse.
            My.Settings.Idioma = Idioma_seleccionado.ToString(CultureInfo.InvariantCulture)
            My.Settings.Save()
            Dim ownerForm = TryCast(Me.Owner, Form1)
            If ownerForm IsNot Nothing Then
                ownerForm.renombreObjetosIdioma(Idioma_seleccionado)
                ownerForm.nuevosPATHIntroducido()

            End If
            ' Reached only if every save succeeded; after an error the form stays open with its
            ' edits.
            Me.Close()
        Catch ex As Exception
            LegacyEnvironment.ReportError(ex)
        End Try
    End Sub

    Private Sub btnPConexion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPConexion.Click
        LegacyEnvironment.ReportError(New NotSupportedException("Esta edición funciona con una base local. La conexión a los servidores históricos no está disponible."))
    End Sub

    Private Sub dgvIdiomas_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvIdiomas.CellClick
        ''Leemos la fila que hemos marcado y cambiamos el idioma de la aplicación (el idioma seleccionado)
        If e.RowIndex >= 0 Then
            Try
                ' Only the in-memory choice changes; it is persisted by the accept button, so
                ' closing with Volver discards it.
                Idioma_seleccionado = Convert.ToInt32(dgvIdiomas.Rows(e.RowIndex).Cells(0).Value)
                dgvIdiomas.Rows(e.RowIndex).Selected = True

                'Renombre los objetos
                renombreObjetosIdioma(Idioma_seleccionado)
            Catch ex As Exception
                LegacyEnvironment.ReportError(ex)
            End Try
        End If

    End Sub

    Private Sub dgvIdiomas_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvIdiomas.CellContentClick

    End Sub

    Private Sub btnCargarIdioma_Click(sender As Object, e As EventArgs) Handles btnCargarIdioma.Click
        ''Abrimos la pantalla en la que se cargan los idiomas (en esta posterior versión)
        Dim f As New CargarIdiomas
        ' Making CargarIdiomas an owned form keeps it above this window and closes it with this
        ' window.
        AddOwnedForm(f)
        f.Show()
    End Sub
    ''Función que pasando un idioma, renombra las etiquetas que tiene la pantalla
    Public Sub renombreObjetosIdioma(Idioma As Integer)
        '' Cargar las palabras del objeto correspondiente al idioma seleccionado
        Dim odt_Etiquetas As New DataTable
        odt_Etiquetas = moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Me.Name)
        For Each row As DataRow In odt_Etiquetas.Rows
            'Debería hacerse con una punteros a función, pero no tengo tiempo
            If tpcaGeneral.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                tpcaGeneral.Text = newname
            End If
            If lbcaNombre.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                lbcaNombre.Text = newname
            End If
            If lbcaDireccion.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                lbcaDireccion.Text = newname
            End If
            If lbcacppoblacion.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                lbcacppoblacion.Text = newname
            End If
            If lbcaProvincia.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                lbcaProvincia.Text = newname
            End If
            If lbcaTelefono.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                lbcaTelefono.Text = newname
            End If
            If Label1.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                Label1.Text = newname
            End If
            If lbcaWeb.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                lbcaWeb.Text = newname
            End If
            If lbcaImagen.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                lbcaImagen.Text = newname
            End If
            If tpcaPath.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                tpcaPath.Text = newname
            End If
            If Label2.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                Label2.Text = newname
            End If
            If lbUser.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                lbUser.Text = newname
            End If
            If lbContraseña.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                lbContraseña.Text = newname
            End If
            If lbBBDD.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                lbBBDD.Text = newname
            End If
            If btnPConexion.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                btnPConexion.Text = newname
            End If
            If btncaAceptar.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                btncaAceptar.Text = newname
            End If
            If tpIdioma.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                tpIdioma.Text = newname
            End If
            If tpServidor.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                tpServidor.Text = newname
            End If
            If btncaVolver.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                btncaVolver.Text = newname
            End If
            If Button1.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                Button1.Text = newname
            End If
            If btncaCargar.Name = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                btncaCargar.Text = newname
            End If

            ' Grid headers use literal keys such as "dgvPath.columns(2)" instead of control names,
            ' and need the grid already bound so the column exists.
            If "dgvPath.columns(2)" = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                dgvPath.Columns(2).HeaderText = newname
            End If
            If "dgvPath.columns(3)" = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                dgvPath.Columns(3).HeaderText = newname
            End If
            If "dgvIdiomas.columns(1)" = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                dgvIdiomas.Columns(1).HeaderText = newname
            End If
            If "dgvIdiomas.columns(2)" = Trim(row(3)) Then
                Dim newname As String = Trim(row(5))
                dgvIdiomas.Columns(2).HeaderText = newname
            End If

        Next
        ' Device captions are refreshed on every call; navigation is refreshed only once the
        ' layout exists.
        SettingsPresentation.RefreshDeviceCaptions(Me, Idioma)
        If layoutConfigured Then SettingsPresentation.RefreshNavigation(Me)
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        LegacyEnvironment.ReportError(New NotSupportedException("La aplicación utiliza la copia de trabajo mostrada en esta ventana. El cambio de base de datos durante una sesión no está disponible."))
    End Sub

    ''' <summary>
    ''' Opens the database at LegacyEnvironment.DatabasePath and counts the Idiomas rows. An empty
    ''' catalog is treated like a failed open and reported through the same Catch, so the success
    ''' message appears only when both the open and the count succeed.
    ''' </summary>
    Private Sub btnProbarBBDDLocal_Click(sender As Object, e As EventArgs) Handles btnProbarBBDDLocal.Click
        Try
            Using localConnection As New SQLiteConnection(LegacySqlite.ConnectionString(LegacyEnvironment.DatabasePath, True, True))
                localConnection.Open()
                Using command As New SQLiteCommand("SELECT COUNT(*) FROM Idiomas", localConnection)
                    If Convert.ToInt32(command.ExecuteScalar()) <= 0 Then
                        Throw New IO.InvalidDataException("La base local no contiene el catálogo de idiomas.")
                    End If
                End Using
            End Using
            MessageBox.Show(Me, "La copia local se ha abierto y el catálogo de idiomas se ha leído correctamente.", "PelbeTor Legacy", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            LegacyEnvironment.ReportError(ex)
        End Try
    End Sub
End Class
