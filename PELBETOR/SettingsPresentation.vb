' Rebuilds an already-built settings window into a themed layout of nested table panels, reusing
' the window's own labels, inputs, grids and buttons rather than creating new ones. Apply is the
' entry point: it pins data bindings, sets captions for the chosen language, has each tab page
' rebuilt by its own Configure routine, then replaces the window's controls with one frame holding
' a header, the wrapped tabs and a footer. Layout, Field, StyleCaption, StyleInput, PlaceButton
' and Note are the shared builders behind every page. RefreshDeviceCaptions, RefreshNavigation and
' the two column routines can run again later and find the controls Apply created by their Name.
' The logo preview paints a generated wordmark whenever the picture still shows the built-in logo
' image.
Imports System.Drawing.Drawing2D
Imports System.Globalization

Module SettingsPresentation
    ''' <summary>
    ''' A control named SettingsFrame is only added further down in this method, so finding one
    ''' means the window was already rebuilt and a second call returns without changes. Language 1
    ''' gets the full Spanish caption set below, and DeviceCaption maps 2 to English, 3 to German
    ''' and any other value to Spanish.
    ''' </summary>
    Friend Sub Apply(window As ConfiguracionAplicacion, language As Integer)
        If window.Controls.Find("SettingsFrame", True).Length > 0 Then
            Return
        End If
        ' Binding contexts are fixed on the controls before any of them is moved to a new parent;
        ' see PinBindings.
        PinBindings(window)

        ' Layout stays suspended on the window and every tab page for the whole rebuild. The
        ' Finally block resumes them even if a step throws, so no layout pass runs on controls
        ' that have only been partly moved.
        window.SuspendLayout()
        For Each page As TabPage In window.tcca.TabPages
            page.SuspendLayout()
        Next
        Try

        window.Tag = "studio:self-layout"
        ' Automatic scaling and scrolling are turned off because the sizes below are fixed pixel
        ' values and the frame fills the client area.
        window.AutoScaleMode = AutoScaleMode.None
        window.AutoScroll = False
        window.AutoScrollMinSize = Size.Empty
        window.BackColor = StudioTheme.Background
        window.Font = New Font("Segoe UI", 11)
        window.StartPosition = FormStartPosition.CenterParent
        ' Client size is capped at 1100 by 800 and shrunk to fit the working area of the screen
        ' showing the window, leaving 48 and 72 pixels of margin. A 1366 by 728 working area gives
        ' min(1100, 1318) by min(800, 656), that is 1100 by 656.
        Dim visibleArea = Screen.FromControl(window).WorkingArea
        window.ClientSize = New Size(Math.Min(1100, visibleArea.Width - 48),
                                     Math.Min(800, visibleArea.Height - 72))
        ' The minimum is set for the outer window, so the border and title-bar size (Width minus
        ' ClientSize.Width, and the same for height) is added to a client minimum of 1000 by 740.
        ' When the client size is already smaller, that size is used instead, so with the 656-high
        ' client above the minimum client height becomes 656.
        window.MinimumSize = New Size(Math.Min(1000, window.ClientSize.Width) + window.Width - window.ClientSize.Width,
                                      Math.Min(740, window.ClientSize.Height) + window.Height - window.ClientSize.Height)
        ' Enter triggers the save button and Escape the back button. The back button skips
        ' validation, so the window can be left while a field holds input that fails validation.
        window.AcceptButton = window.btncaAceptar
        window.CancelButton = window.btncaVolver
        window.btncaVolver.CausesValidation = False
        ' Only Spanish gets these tab, button and label captions here. For other languages the
        ' texts already on the controls are kept, apart from the ones RefreshDeviceCaptions sets
        ' next.
        If language = 1 Then
            window.Text = "PelbeTor · Configuración"
            window.tpcaGeneral.Text = "Perfil e informes"
            window.tpcaPath.Text = "Carpetas de trabajo"
            window.tpIdioma.Text = "Idioma"
            window.btncaAceptar.Text = "Guardar cambios"
            window.btncaVolver.Text = "Volver"
            window.btncaCargar.Text = "Elegir imagen…"
            window.btnProbarBBDDLocal.Text = "Comprobar archivo"
            window.Button1.Text = "Añadir carpeta…"
            window.btnCargarIdioma.Text = "Importar idiomas…"
            window.lbcaNombre.Text = "Nombre del autor"
            window.lbcaDireccion.Text = "Dirección"
            window.lbcacppoblacion.Text = "Código postal y población"
            window.lbcaProvincia.Text = "Provincia"
            window.Label1.Text = "CIF / NIF"
            window.lbcaTelefono.Text = "Teléfono"
            window.lbcaWeb.Text = "Web"
            window.Label4.Text = "Archivo de datos local"
            window.lbcaImagen.Text = "Logotipo de los informes"
        End If
        ' This call comes after the Spanish block, so its language-specific texts for the folder
        ' tab, the folder-list caption and the window title replace the ones set just above.
        RefreshDeviceCaptions(window, language)

        ' Pages are reset so the table built for each tab fills it edge to edge, with no
        ' scrollbars, on the theme background. UseVisualStyleBackColor has to be off for BackColor
        ' to show.
        For Each page As TabPage In window.tcca.TabPages
            page.AutoScroll = False
            page.AutoScrollMinSize = Size.Empty
            page.Padding = New Padding(0)
            page.BackColor = StudioTheme.Background
            page.UseVisualStyleBackColor = False
        Next
        ' The three page builders do not depend on each other. Each one clears a single tab page
        ' and fills it with a single table.
        ConfigureGeneral(window)
        ConfigurePaths(window, language)
        ConfigureLanguages(window)

        ' The frame is one column with three rows: a fixed 90-pixel header, the tabs taking all
        ' remaining height, and a fixed 56-pixel footer.
        Dim frame = Layout("SettingsFrame", 1, 3)
        frame.Padding = New Padding(16, 12, 16, 12)
        frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 90))
        frame.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        frame.RowStyles.Add(New RowStyle(SizeType.Absolute, 56))
        frame.Controls.Add(StudioTheme.Header("Tu espacio de trabajo",
                                              "Configuración",
                                              "Prepara tus informes y organiza las carpetas de este equipo."), 0, 0)
        window.tcca.Margin = New Padding(0)
        frame.Controls.Add(StudioTheme.WrapTabs(window.tcca), 0, 1)

        ' The hint label takes the leftover width, then 138 pixels go to the back button and 174
        ' to the save button. Layout's default equal-percent columns are cleared first so that
        ' these styles replace them.
        Dim footer = Layout("SettingsFooter", 3, 1)
        footer.ColumnStyles.Clear()
        footer.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        footer.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 138))
        footer.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 174))
        footer.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        footer.Padding = New Padding(4, 10, 4, 0)
        ' The hint is named so that RefreshDeviceCaptions can find it and change its text when the
        ' language changes.
        Dim localFolderHint = New Label() With {.Name = "SettingsSessionHint",
            .Text = DeviceCaption(language, "Carpetas locales · Sin usuario ni contraseña", "Local folders · No user name or password", "Lokale Ordner · Ohne Benutzername oder Kennwort"),
            .Dock = DockStyle.Fill, .Font = New Font("Segoe UI", 10.5!),
            .ForeColor = StudioTheme.Muted, .TextAlign = ContentAlignment.MiddleLeft,
            .Margin = New Padding(0)}
        footer.Controls.Add(localFolderHint, 0, 0)
        PlaceButton(footer, window.btncaVolver, 1, 0)
        PlaceButton(footer, window.btncaAceptar, 2, 0, True)
        frame.Controls.Add(footer, 0, 2)

        ' btnBuscar is not placed in the new layout. It stays a child of the window, but hidden,
        ' disabled and sent behind the frame.
        window.btnBuscar.Visible = False
        window.btnBuscar.Enabled = False

        ' Controls already moved into the new tables have new parents, so clearing removes only
        ' the top-level controls that were not reused.
        window.Controls.Clear()
        window.Controls.Add(frame)
        window.Controls.Add(window.btnBuscar)
        window.btnBuscar.SendToBack()
        ' Spans are reset to 1 throughout the new tree, because reused controls may still carry
        ' column or row spans from the layout they came from.
        ResetSpans(frame)
        Finally
            ' Both resumes pass True, so the rebuilt tree gets its layout pass here, pages first
            ' and then the window.
            For Each page As TabPage In window.tcca.TabPages
                page.ResumeLayout(True)
            Next
            window.ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a 2 by 2 grid of cards: profile top-left, logo top-right, contact bottom-left and
    ''' local data file bottom-right. Columns split 61/39 and rows 60/40, so on a 1000-pixel-wide
    ''' page the left column gets about 610 pixels.
    ''' </summary>
    Private Sub ConfigureGeneral(window As ConfiguracionAplicacion)
        Dim page = Layout("SettingsGeneral", 2, 2)
        page.ColumnStyles.Clear()
        page.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 61))
        page.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 39))
        page.RowStyles.Add(New RowStyle(SizeType.Percent, 60))
        page.RowStyles.Add(New RowStyle(SizeType.Percent, 40))

        ' Four rows at 25 percent each hold the name, the address, postal code with town, and a
        ' row with province and tax number side by side.
        Dim profileFields = Layout("SettingsProfileFields", 1, 4)
        For i = 0 To 3
            profileFields.RowStyles.Add(New RowStyle(SizeType.Percent, 25))
        Next
        profileFields.Controls.Add(Field(window.lbcaNombre, window.txtcaNombre), 0, 0)
        profileFields.Controls.Add(Field(window.lbcaDireccion, window.txtcaDireccion), 0, 1)

        ' The postal-code box is fixed at 124 pixels and the town box takes the rest. Field skips
        ' StyleInput for tables, so both combo boxes are styled here before the inner table is
        ' passed in.
        Dim town = Layout("SettingsTown", 2, 1)
        town.ColumnStyles.Clear()
        town.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 124))
        town.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        town.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        StyleInput(window.cbxcaCP)
        StyleInput(window.cbxPoblacion)
        town.Controls.Add(window.cbxcaCP, 0, 0)
        town.Controls.Add(window.cbxPoblacion, 1, 0)
        profileFields.Controls.Add(Field(window.lbcacppoblacion, town), 0, 2)

        ' This table keeps Layout's default two 50-percent columns.
        Dim locality = Layout("SettingsLocality", 2, 1)
        locality.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        locality.Controls.Add(Field(window.lbcaProvincia, window.txtcaProvincia), 0, 0)
        locality.Controls.Add(Field(window.Label1, window.txtcaCIF), 1, 0)
        profileFields.Controls.Add(locality, 0, 3)
        page.Controls.Add(StudioTheme.Card("Perfil del informe", "", profileFields), 0, 0)

        ' The logo card has a 26-pixel caption row, the picture filling the rest, and then two
        ' 42-pixel rows for the button and the note.
        Dim logo = Layout("SettingsLogo", 1, 4)
        logo.RowStyles.Add(New RowStyle(SizeType.Absolute, 26))
        logo.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        logo.RowStyles.Add(New RowStyle(SizeType.Absolute, 42))
        logo.RowStyles.Add(New RowStyle(SizeType.Absolute, 42))
        StyleCaption(window.lbcaImagen)
        window.lbcaImagen.Font = New Font("Segoe UI Semibold", 12)
        window.lbcaImagen.ForeColor = StudioTheme.Ink
        logo.Controls.Add(window.lbcaImagen, 0, 0)
        window.pbImagen.Dock = DockStyle.Fill
        window.pbImagen.Margin = New Padding(0, 6, 0, 8)
        window.pbImagen.BorderStyle = BorderStyle.None
        window.pbImagen.BackColor = Color.White
        window.pbImagen.SizeMode = PictureBoxSizeMode.Zoom
        ' The Paint handler installed here decides on every paint whether to cover the picture's
        ' image.
        InstallCrispDefaultPreview(window.pbImagen)
        logo.Controls.Add(window.pbImagen, 0, 1)
        ' The 176-pixel right column pins the button to the right edge, and the empty left column
        ' absorbs the remaining width.
        Dim logoActions = Layout("SettingsLogoActions", 2, 1)
        logoActions.ColumnStyles.Clear()
        logoActions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        logoActions.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 176))
        logoActions.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        PlaceButton(logoActions, window.btncaCargar, 1, 0)
        logo.Controls.Add(logoActions, 0, 2)
        logo.Controls.Add(Note("La imagen elegida se conservará en tus informes."), 0, 3)
        page.Controls.Add(StudioTheme.Card("", "", logo), 1, 0)

        Dim contacts = Layout("SettingsContactFields", 1, 2)
        contacts.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        contacts.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        contacts.Controls.Add(Field(window.lbcaTelefono, window.txtcaTelefono), 0, 0)
        contacts.Controls.Add(Field(window.lbcaWeb, window.txtcaWeb), 0, 1)
        page.Controls.Add(StudioTheme.Card("Contacto", "", contacts), 0, 1)

        ' The data-file card has a 25-pixel caption row, a path box filling the middle and a
        ' 42-pixel button row.
        Dim database = Layout("SettingsDatabase", 1, 3)
        database.RowStyles.Add(New RowStyle(SizeType.Absolute, 25))
        database.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        database.RowStyles.Add(New RowStyle(SizeType.Absolute, 42))
        StyleCaption(window.Label4)
        window.Label4.Font = New Font("Segoe UI Semibold", 12)
        window.Label4.ForeColor = StudioTheme.Ink
        database.Controls.Add(window.Label4, 0, 0)
        ' StyleInput sets a fixed 32-pixel height with no dock. Docking to Fill and switching to
        ' multiline right after overrides that, so a long path wraps over the whole middle row.
        StyleInput(window.txtBBDDLocal)
        window.txtBBDDLocal.Dock = DockStyle.Fill
        window.txtBBDDLocal.Multiline = True
        window.txtBBDDLocal.WordWrap = True
        window.txtBBDDLocal.ScrollBars = ScrollBars.Vertical
        window.txtBBDDLocal.Margin = New Padding(0, 7, 0, 8)
        window.txtBBDDLocal.TextAlign = HorizontalAlignment.Left
        database.Controls.Add(window.txtBBDDLocal, 0, 1)
        PlaceButton(database, window.btnProbarBBDDLocal, 0, 2)
        page.Controls.Add(StudioTheme.Card("", "", database), 1, 1)

        ' Clearing first leaves the tab holding only the new table.
        window.tpcaGeneral.Controls.Clear()
        window.tpcaGeneral.Controls.Add(page)
    End Sub

    ''' <summary>
    ''' One column holds a 236-pixel device card, a 34-pixel caption, the folder grid filling the
    ''' rest, and a 52-pixel row with a note and the add-folder button.
    ''' </summary>
    Private Sub ConfigurePaths(window As ConfiguracionAplicacion, language As Integer)
        Dim page = Layout("SettingsPaths", 1, 4)
        page.Padding = New Padding(4, 12, 4, 0)
        page.RowStyles.Add(New RowStyle(SizeType.Absolute, 236))
        page.RowStyles.Add(New RowStyle(SizeType.Absolute, 34))
        page.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        page.RowStyles.Add(New RowStyle(SizeType.Absolute, 52))
        StyleCaption(window.Label2)
        window.Label2.Font = New Font("Segoe UI Semibold", 13)
        window.Label2.ForeColor = StudioTheme.Ink
        page.Controls.Add(DeviceDetails(window, language), 0, 0)
        page.Controls.Add(window.Label2, 0, 1)
        StyleGrid(window.dgvPath)
        ' Column setup only takes effect if the grid already has enough columns; see
        ' ConfigurePathColumns.
        ConfigurePathColumns(window)
        page.Controls.Add(StudioTheme.Card("", "", window.dgvPath), 0, 2)
        Dim action = Layout("SettingsPathActions", 2, 1)
        action.ColumnStyles.Clear()
        action.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        action.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 176))
        action.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        action.Controls.Add(Note(DeviceCaption(language, "La carpeta se recupera en este PC, sin iniciar sesión.",
                                                     "The folder is restored on this PC without signing in.",
                                                     "Der Ordner wird auf diesem PC ohne Anmeldung wiederhergestellt.")), 0, 0)
        PlaceButton(action, window.Button1, 1, 0)
        page.Controls.Add(action, 0, 3)

        window.tpcaPath.Controls.Clear()
        window.tpcaPath.Controls.Add(page)
    End Sub

    ''' <summary>
    ''' Reads LocalDeviceIdentity.Current once and shows four read-only values in a 2 by 2 grid:
    ''' computer name, maker and model, identifier, and MAC addresses.
    ''' </summary>
    Private Function DeviceDetails(window As ConfiguracionAplicacion,
                                   language As Integer) As Control
        Dim device = LocalDeviceIdentity.Current
        Dim grid = Layout("SettingsDeviceDetails", 2, 2)
        grid.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        grid.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        ' Blank parts are dropped and exact duplicates removed. A maker equal to the model shows
        ' once, a blank maker shows only the model, and if both are blank the unavailable caption
        ' is used.
        Dim modelAndManufacturer = String.Join(" · ",
            New String() {device.Manufacturer, device.Model}.
            Where(Function(value) Not String.IsNullOrWhiteSpace(value)).
            Distinct().ToArray())
        If String.IsNullOrWhiteSpace(modelAndManufacturer) Then
            modelAndManufacturer = DeviceCaption(language, "No disponible", "Unavailable", "Nicht verfügbar")
        End If
        ' A null or empty array gives the unavailable caption; otherwise the addresses are joined
        ' with " · ".
        Dim macAddresses = If(device.MacAddresses Is Nothing OrElse
                              device.MacAddresses.Length = 0,
                              DeviceCaption(language, "No disponible", "Unavailable", "Nicht verfügbar"),
                              String.Join(" · ", device.MacAddresses))
        ' One tooltip serves all four fields, with a 15-second display time so long values stay
        ' readable. It is disposed along with the window rather than when this method returns.
        Dim tips = New ToolTip() With {.AutoPopDelay = 15000}
        AddHandler window.Disposed, Sub() tips.Dispose()
        grid.Controls.Add(DeviceField("SettingsDeviceName",
                                      DeviceCaption(language, "Equipo", "Computer", "Computer"),
                                      device.ComputerName, tips), 0, 0)
        grid.Controls.Add(DeviceField("SettingsDeviceModel",
                                      DeviceCaption(language, "Fabricante y modelo",
                                                    "Manufacturer and model",
                                                    "Hersteller und Modell"),
                                      modelAndManufacturer, tips), 1, 0)
        grid.Controls.Add(DeviceField("SettingsDeviceId",
                                      DeviceCaption(language, "Identificador del equipo",
                                                    "Computer identifier",
                                                    "Computerkennung"),
                                      device.Id, tips), 0, 1)
        grid.Controls.Add(DeviceField("SettingsDeviceMac",
                                      DeviceCaption(language, "Direcciones MAC",
                                                    "MAC addresses",
                                                    "MAC-Adressen"),
                                      macAddresses, tips), 1, 1)
        Return StudioTheme.Card("", "", grid)
    End Function

    ''' <summary>
    ''' Names the label as name plus "Caption" and the text box as name itself;
    ''' RefreshDeviceCaptions relies on these exact names to relabel both later. The read-only,
    ''' multiline box wraps long values and is left out of the tab order, and its tooltip repeats
    ''' the full value.
    ''' </summary>
    Private Function DeviceField(name As String, caption As String, value As String,
                                 tips As ToolTip) As Control
        Dim field = Layout(name & "Field", 1, 2)
        field.RowStyles.Add(New RowStyle(SizeType.Absolute, 21))
        field.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        field.Margin = New Padding(0, 0, 8, 5)
        Dim label = New Label() With {.Name = name & "Caption", .Text = caption}
        StyleCaption(label)
        Dim textBox = New TextBox() With {.Name = name, .Text = value, .ReadOnly = True,
            .Multiline = True, .WordWrap = True, .ScrollBars = ScrollBars.Vertical,
            .Dock = DockStyle.Fill, .TabStop = False, .AccessibleName = caption,
            .Margin = New Padding(0)}
        StudioTheme.StyleInput(textBox, True)
        tips.SetToolTip(textBox, value)
        field.Controls.Add(label, 0, 0)
        field.Controls.Add(textBox, 0, 1)
        Return field
    End Function

    ''' <summary>
    ''' Can be called after Apply to switch language in place. Controls.Find searches all
    ''' descendants, so if the device fields do not exist yet the loops find nothing. The names and
    ''' captions arrays are matched by index and must stay in the same order.
    ''' </summary>
    Friend Sub RefreshDeviceCaptions(window As ConfiguracionAplicacion,
                                     language As Integer)
        window.tpcaPath.Text = DeviceCaption(language, "Carpetas de este equipo",
            "Folders on this computer", "Ordner dieses Computers")
        window.Label2.Text = DeviceCaption(language, "Carpetas guardadas en este equipo",
            "Folders saved on this computer", "Auf diesem Computer gespeicherte Ordner")
        window.Text = DeviceCaption(language, "PelbeTor · Configuración del equipo",
                                    "PelbeTor · Computer settings",
                                    "PelbeTor · Computereinstellungen")
        Dim names = New String() {"SettingsDeviceName", "SettingsDeviceModel",
                                  "SettingsDeviceId", "SettingsDeviceMac"}
        Dim captions = New String() {
            DeviceCaption(language, "Equipo", "Computer", "Computer"),
            DeviceCaption(language, "Fabricante y modelo", "Manufacturer and model",
                          "Hersteller und Modell"),
            DeviceCaption(language, "Identificador del equipo", "Computer identifier",
                          "Computerkennung"),
            DeviceCaption(language, "Direcciones MAC", "MAC addresses",
                          "MAC-Adressen")}
        For index = 0 To names.Length - 1
            ' Labels get the visible caption, and the text boxes with the same base name get it as
            ' AccessibleName, so assistive tools read the new language.
            For Each caption In window.Controls.Find(names(index) & "Caption", True)
                caption.Text = captions(index)
            Next
            For Each field As Control In window.Controls.Find(names(index), True)
                field.AccessibleName = captions(index)
            Next
        Next
        For Each hint In window.Controls.Find("SettingsSessionHint", True)
            hint.Text = DeviceCaption(language,
                "Carpetas locales · Sin usuario ni contraseña",
                "Local folders · No user name or password",
                "Lokale Ordner · Ohne Benutzername oder Kennwort")
        Next
    End Sub

    ''' <summary>
    ''' 3 gives German and 2 gives English; any other value, including 0 and 1, gives Spanish.
    ''' </summary>
    Private Function DeviceCaption(language As Integer, spanish As String,
                                   english As String, german As String) As String
        Select Case language
            Case 3 : Return german
            Case 2 : Return english
            Case Else : Return spanish
        End Select
    End Function

    ''' <summary>
    ''' Also called again by the window when a grid has been bound anew and its columns rebuilt.
    ''' </summary>
    Friend Sub ConfigurePathColumns(window As ConfiguracionAplicacion)
        ' Columns 2 and 3 are addressed by index, so this needs at least four columns and leaves
        ' the grid unchanged with fewer. Column 2 fills the remaining width but never drops below
        ' 300 pixels, while column 3 is fixed at 212.
        If window.dgvPath.Columns.Count >= 4 Then
            window.dgvPath.Columns(2).HeaderText = "Carpeta de trabajo"
            window.dgvPath.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            window.dgvPath.Columns(2).MinimumWidth = 300
            window.dgvPath.Columns(3).HeaderText = "Fecha"
            window.dgvPath.Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            window.dgvPath.Columns(3).MinimumWidth = 212
            window.dgvPath.Columns(3).Width = 212
        End If
    End Sub

    ''' <summary>
    ''' Hidden columns are skipped. Every visible column shares the remaining width with a 160-pixel
    ''' minimum, so three visible columns need at least 480 pixels.
    ''' </summary>
    Friend Sub ConfigureLanguageColumns(window As ConfiguracionAplicacion)
        For Each column As DataGridViewColumn In window.dgvIdiomas.Columns
            If column.Visible Then
                column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                column.MinimumWidth = 160
            End If
        Next
    End Sub

    ''' <summary>
    ''' Uses a 52-pixel note row, the language grid filling the middle, and a 52-pixel action row
    ''' whose 196-pixel right column holds the import button.
    ''' </summary>
    Private Sub ConfigureLanguages(window As ConfiguracionAplicacion)
        Dim page = Layout("SettingsLanguages", 1, 3)
        page.Padding = New Padding(4, 12, 4, 0)
        page.RowStyles.Add(New RowStyle(SizeType.Absolute, 52))
        page.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        page.RowStyles.Add(New RowStyle(SizeType.Absolute, 52))
        page.Controls.Add(Note("Selecciona el idioma de la aplicación. Guarda los cambios para conservar tu elección."), 0, 0)
        StyleGrid(window.dgvIdiomas)
        ConfigureLanguageColumns(window)
        page.Controls.Add(StudioTheme.Card("Idiomas disponibles", "", window.dgvIdiomas), 0, 1)
        Dim action = Layout("SettingsLanguageActions", 2, 1)
        action.ColumnStyles.Clear()
        action.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        action.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 196))
        action.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        action.Controls.Add(Note("Puedes incorporar un catálogo de traducciones propio."), 0, 0)
        PlaceButton(action, window.btnCargarIdioma, 1, 0)
        page.Controls.Add(action, 0, 2)

        window.tpIdioma.Controls.Clear()
        window.tpIdioma.Controls.Add(page)
    End Sub

    ''' <summary>
    ''' Copies each tab page's current Text onto the control named StudioTabButton plus its index,
    ''' and also uses that text as the control's AccessibleName. The index is formatted with the
    ''' invariant culture so the digits stay plain. An index with no match, or with more than one,
    ''' is skipped.
    ''' </summary>
    Friend Sub RefreshNavigation(window As ConfiguracionAplicacion)
        For index = 0 To window.tcca.TabCount - 1
            Dim buttons = window.Controls.Find("StudioTabButton" & index.ToString(CultureInfo.InvariantCulture), True)
            If buttons.Length = 1 Then
                buttons(0).Text = window.tcca.TabPages(index).Text
                buttons(0).AccessibleName = buttons(0).Text
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each table starts with equal-percentage columns, so three columns get 33.33 percent each.
    ''' Rows get no styles: callers add them, and callers wanting other column widths clear
    ''' ColumnStyles first. The transparent background lets the card or page colour show through.
    ''' </summary>
    Private Function Layout(name As String, columns As Integer, rows As Integer) As TableLayoutPanel
        Dim table = New TableLayoutPanel() With {.Name = name, .Dock = DockStyle.Fill,
                                                 .ColumnCount = columns, .RowCount = rows,
                                                 .Margin = New Padding(0),
                                                 .Padding = New Padding(0),
                                                 .BackColor = Color.Transparent}
        For index = 0 To columns - 1
            table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F / columns))
        Next
        Return table
    End Function

    ''' <summary>
    ''' Stacks a caption over a value in a white panel with a fixed 21-pixel caption row, and names
    ''' the panel after value.Name so each field's panel is distinct. A table passed as the value is
    ''' left unstyled because the caller styles its inner inputs.
    ''' </summary>
    Private Function Field(caption As Label, value As Control) As Control
        Dim panel = Layout("SettingsField_" & value.Name, 1, 2)
        panel.RowStyles.Add(New RowStyle(SizeType.Absolute, 21))
        panel.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        panel.Margin = New Padding(0, 0, 6, 6)
        panel.BackColor = Color.White
        StyleCaption(caption)
        If TypeOf value IsNot TableLayoutPanel Then StyleInput(value)
        panel.Controls.Add(caption, 0, 0)
        panel.Controls.Add(value, 0, 1)
        Return panel
    End Function

    ''' <summary>
    ''' Turning AutoSize off and docking to Fill let the label take its cell's size instead of its
    ''' text's size.
    ''' </summary>
    Private Sub StyleCaption(caption As Label)
        caption.AutoSize = False
        caption.Dock = DockStyle.Fill
        caption.Margin = New Padding(0)
        caption.TextAlign = ContentAlignment.MiddleLeft
        caption.Font = New Font("Segoe UI", 10.5!)
        caption.ForeColor = StudioTheme.Muted
    End Sub

    ''' <summary>
    ''' Applies the theme's input style with False, then replaces docking with left and right
    ''' anchors and a fixed 32-pixel height, so the control stretches sideways but keeps its height
    ''' in a taller row. Combo boxes are set back to standard flat style and normal drawing.
    ''' </summary>
    Private Sub StyleInput(control As Control)
        StudioTheme.StyleInput(control, False)
        control.Dock = DockStyle.None
        control.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        control.Height = 32
        control.Margin = New Padding(0, 0, 6, 0)
        Dim box = TryCast(control, TextBox)
        If box IsNot Nothing Then
            box.TextAlign = HorizontalAlignment.Left
        End If
        Dim combo = TryCast(control, ComboBox)
        If combo IsNot Nothing Then
            combo.FlatStyle = FlatStyle.Standard
            combo.DrawMode = DrawMode.Normal
        End If
    End Sub

    ''' <summary>
    ''' Theme styling runs first, so the settings below override it: no row headers and a 42-pixel
    ''' header row.
    ''' </summary>
    Private Sub StyleGrid(grid As DataGridView)
        StudioTheme.StyleGrid(grid)
        grid.Dock = DockStyle.Fill
        grid.Margin = New Padding(0)
        grid.RowHeadersVisible = False
        grid.ColumnHeadersHeight = 42
    End Sub

    ''' <summary>
    ''' The button fills its cell minus a 6-pixel left gap and 3 pixels top and bottom. The primary
    ''' flag is passed to the theme styling, and in this module only the save button sets it.
    ''' </summary>
    Private Sub PlaceButton(table As TableLayoutPanel, button As Button, column As Integer,
                            row As Integer, Optional primary As Boolean = False)
        StudioTheme.StyleButton(button, primary)
        button.Dock = DockStyle.Fill
        button.Margin = New Padding(6, 3, 0, 3)
        table.Controls.Add(button, column, row)
    End Sub

    ''' <summary>
    ''' Returns a muted 10.5-point label that fills its cell with the text vertically centred.
    ''' </summary>
    Private Function Note(text As String) As Label
        Return New Label() With {.Text = text, .Dock = DockStyle.Fill,
                                 .Font = New Font("Segoe UI", 10.5!),
                                 .ForeColor = StudioTheme.Muted,
                                 .TextAlign = ContentAlignment.MiddleLeft,
                                 .Margin = New Padding(0, 4, 8, 0)}
    End Function

    ''' <summary>
    ''' Reading BindingContext returns the one inherited through the parent chain, and assigning it
    ''' back stores it on the control itself. Text boxes, combo boxes and grids therefore keep the
    ''' same context, and the same currency managers for their bindings, after they are moved under
    ''' new parents. Recursion stops at grids.
    ''' </summary>
    Private Sub PinBindings(parent As Control)
        parent.BindingContext = parent.BindingContext
        For Each child As Control In parent.Controls
            If TypeOf child Is TextBoxBase OrElse
               TypeOf child Is ComboBox OrElse
               TypeOf child Is DataGridView Then
                child.BindingContext = child.BindingContext
            End If
            If child.HasChildren AndAlso
               TypeOf child IsNot DataGridView Then
                PinBindings(child)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recurses through every descendant except the insides of grids and tool strips. Spans are
    ''' only set when the parent itself is a table.
    ''' </summary>
    Private Sub ResetSpans(parent As Control)
        Dim table = TryCast(parent, TableLayoutPanel)
        For Each child As Control In parent.Controls
            If table IsNot Nothing Then
                table.SetColumnSpan(child, 1)
                table.SetRowSpan(child, 1)
            End If
            If child.HasChildren AndAlso
               TypeOf child IsNot DataGridView AndAlso
               TypeOf child IsNot ToolStrip Then
                ResetSpans(child)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A 720 by 173 wordmark bitmap is created once and drawn over the picture whenever the
    ''' picture's Image matches the built-in logo pixel for pixel. The comparison result is cached
    ''' in the closure and only recomputed when Image is a different object reference, because
    ''' SamePixels visits every pixel.
    ''' </summary>
    Private Sub InstallCrispDefaultPreview(picture As PictureBox)
        Dim defaultLogo = My.Resources.LogotipoPelbeTorPequeño
        Dim sourceImage As Image = Nothing
        Dim logoIsDefault As Boolean
        Dim wordmark = LegacyBranding.CreateWordmark(720, 173)
        AddHandler picture.Paint,
            Sub(sender, e)
                If Not ReferenceEquals(sourceImage, picture.Image) Then
                    sourceImage = picture.Image
                    logoIsDefault = SamePixels(sourceImage, defaultLogo)
                End If
                ' Any other image, or no image, is left to the picture box's normal painting.
                If Not logoIsDefault Then Return
                e.Graphics.Clear(Color.White)
                e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
                ' Width is the client width minus 12, at least 1 and at most 360, and height keeps
                ' the 720:173 ratio. For a 300-pixel client the width is 288 and the height
                ' CInt(288 * 173 / 720) = CInt(69.2) = 69, centred by integer division.
                Dim width = Math.Min(360, Math.Max(1, picture.ClientSize.Width - 12))
                Dim height = CInt(width * wordmark.Height / wordmark.Width)
                e.Graphics.DrawImage(wordmark,
                    New Rectangle((picture.Width - width) \ 2,
                                  (picture.Height - height) \ 2, width, height))
            End Sub
        ' The wordmark bitmap lives exactly as long as the picture box.
        AddHandler picture.Disposed, Sub() wordmark.Dispose()
    End Sub

    ''' <summary>
    ''' Returns False for a null image or for images of different sizes. Otherwise both images are
    ''' copied into bitmaps and compared pixel by pixel, with alpha compared exactly and colour
    ''' channels through SameRenderedChannel; with GetPixel, the cost grows with image area.
    ''' </summary>
    Private Function SamePixels(left As Image, right As Image) As Boolean
        If left Is Nothing OrElse right Is Nothing OrElse left.Size <> right.Size Then Return False
        Using leftBitmap = New Bitmap(left), rightBitmap = New Bitmap(right)
            For y = 0 To leftBitmap.Height - 1
                For x = 0 To leftBitmap.Width - 1
                    Dim firstPixel = leftBitmap.GetPixel(x, y)
                    Dim secondPixel = rightBitmap.GetPixel(x, y)
                    If firstPixel.A <> secondPixel.A OrElse
                       Not SameRenderedChannel(firstPixel.R, secondPixel.R, firstPixel.A) OrElse
                       Not SameRenderedChannel(firstPixel.G, secondPixel.G, firstPixel.A) OrElse
                       Not SameRenderedChannel(firstPixel.B, secondPixel.B, firstPixel.A) Then
                        Return False
                    End If
                Next
            Next
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Each channel is scaled by alpha and rounded, and a difference of 1 is allowed. At alpha 85,
    ''' the values 200 and 203 become 67 and 68, so they match; at alpha 0, any two colours match.
    ''' </summary>
    Private Function SameRenderedChannel(first As Byte, second As Byte,
                                         alpha As Byte) As Boolean
        Dim firstRendered = CInt(CInt(first) * alpha / 255.0)
        Dim secondRendered = CInt(CInt(second) * alpha / 255.0)
        Return Math.Abs(firstRendered - secondRendered) <= 1
    End Function
End Module
