''' <summary>
''' Cloud configuration or connection failure carrying a message for the user.
''' </summary>
Public NotInheritable Class CloudOperationException
    Inherits InvalidOperationException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
''' <summary>
''' Branded step that asks for cloud credentials without storing them.
''' </summary>
Public NotInheritable Class CloudLoginWindow
    Inherits StudioForm

    ''' <summary>
    ''' Length caps on the credentials that are typed in: 150 characters for the user name and 512
    ''' for the password.
    ''' </summary>
    Private ReadOnly userField As New TextBox() With {.Name = "CloudUserName", .Dock = DockStyle.Fill, .MaxLength = 150}
    Private ReadOnly passwordField As New TextBox() With {.Name = "CloudPassword", .Dock = DockStyle.Fill, .UseSystemPasswordChar = True, .MaxLength = 512}
    Private ReadOnly status As New Label() With {.Name = "CloudStatus", .Dock = DockStyle.Fill, .AutoSize = False, .ForeColor = StudioTheme.Muted, .Font = New Font("Segoe UI", 11.0F), .TextAlign = ContentAlignment.MiddleLeft}
    Private ReadOnly connect As New Button() With {.Name = "CloudConnect", .Text = "Iniciar sesión", .Dock = DockStyle.Fill}
    Private ReadOnly local As New Button() With {.Name = "CloudContinueOffline", .Text = "Continuar sin conexión", .Dock = DockStyle.Fill}
    Private ReadOnly import As New Button() With {.Name = "CloudImportConfiguration", .Text = "Importar configuración…", .Dock = DockStyle.Fill}
    ''' <summary>
    ''' True while a login runs in the background. It blocks a second connect, the offline button
    ''' and closing the window until the attempt ends.
    ''' </summary>
    Private busy As Boolean

    Public Sub New()
        Text = "PelbeTor · Cuenta en la nube"
        Me.Name = "CloudLoginWindow"
        Me.Tag = "studio:self-layout"
        Icon = LegacyBranding.AppIcon()
        ' Scaling is turned off because the layout below relies on fixed pixel row heights.
        AutoScaleMode = AutoScaleMode.None
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(760, 540)
        ' SizeFromClientSize adds the border and caption, so the minimum client area is 700x540.
        MinimumSize = SizeFromClientSize(New Size(700, 540))
        BackColor = StudioTheme.Background
        Font = New Font("Segoe UI", 11.0F)
        MaximizeBox = False
        MinimizeBox = False

        ' The five rows hold the header (100 px), the credentials (156 px), the status text (fills
        ' the remaining space), the import button (48 px) and the action buttons (58 px).
        Dim root As New TableLayoutPanel() With {
            .Name = "CloudLoginFrame",
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 5,
            .Padding = New Padding(20, 16, 20, 16)
        }
        root.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        root.RowStyles.Add(New RowStyle(SizeType.Absolute, 100.0F))
        root.RowStyles.Add(New RowStyle(SizeType.Absolute, 156.0F))
        root.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        root.RowStyles.Add(New RowStyle(SizeType.Absolute, 48.0F))
        root.RowStyles.Add(New RowStyle(SizeType.Absolute, 58.0F))
        root.Controls.Add(StudioTheme.Header("Tu espacio de trabajo", "Cuenta PelbeTor", "Inicia sesión para cargar tus carpetas personales de la nube."), 0, 0)

        ' The four rows add up to 28+36+28+36 = 128 px, plus 16 px of vertical padding, which fits
        ' inside the 156 px row of the root layout.
        Dim form As New TableLayoutPanel() With {.Name = "CloudCredentials", .Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 4, .Padding = New Padding(14, 8, 14, 8), .BackColor = Color.White}
        form.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        form.RowStyles.Add(New RowStyle(SizeType.Absolute, 28.0F))
        form.RowStyles.Add(New RowStyle(SizeType.Absolute, 36.0F))
        form.RowStyles.Add(New RowStyle(SizeType.Absolute, 28.0F))
        form.RowStyles.Add(New RowStyle(SizeType.Absolute, 36.0F))
        form.Controls.Add(FieldCaption("Nombre de usuario"), 0, 0)
        form.Controls.Add(userField, 0, 1)
        form.Controls.Add(FieldCaption("Contraseña"), 0, 2)
        form.Controls.Add(passwordField, 0, 3)
        StudioTheme.StyleInput(userField, False)
        StudioTheme.StyleInput(passwordField, False)
        userField.AccessibleName = "Nombre de usuario de la nube"
        passwordField.AccessibleName = "Contraseña de la nube"
        userField.TabIndex = 0
        passwordField.TabIndex = 1
        root.Controls.Add(form, 0, 1)

        root.Controls.Add(status, 0, 2)
        StudioTheme.StyleButton(import, False)
        import.Margin = New Padding(0, 4, 0, 4)
        root.Controls.Add(import, 0, 3)

        Dim actions As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 1}
        actions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 52.0F))
        actions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 48.0F))
        actions.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        StudioTheme.StyleButton(local, False)
        StudioTheme.StyleButton(connect, True)
        local.Margin = New Padding(0, 8, 8, 0)
        connect.Margin = New Padding(8, 8, 0, 0)
        actions.Controls.Add(local, 0, 0)
        actions.Controls.Add(connect, 1, 0)
        root.Controls.Add(actions, 0, 4)
        Controls.Add(root)

        ' Pressing Enter runs the same guarded connect path as a click.
        AcceptButton = connect
        AddHandler connect.Click, AddressOf ConnectClicked
        AddHandler import.Click, AddressOf ImportClicked
        AddHandler local.Click,
            Sub()
                ' Ignored during a login, so the window cannot leave while a login is in flight.
                If busy Then
                    Return
                End If
                ' Going offline ends any cloud session and closes with Cancel, which tells the
                ' caller to continue without the cloud.
                LegacyCloud.Logout()
                DialogResult = DialogResult.Cancel
                Close()
            End Sub
        AddHandler Shown,
            Sub()
                ' Status is refreshed each time the window is shown, so it reflects whether a
                ' configuration is currently available.
                ShowConfigurationStatus()
                userField.Focus()
            End Sub
        AddHandler FormClosing,
            Sub(sender, e)
                ' Closing is refused while a login is in flight. The password is cleared either
                ' way; the in-flight login already holds its own copy.
                If busy Then
                    e.Cancel = True
                End If
                passwordField.Clear()
            End Sub
    End Sub

    Private Function FieldCaption(text As String) As Label
        Return New Label() With {
            .Text = text,
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 10.5F),
            .ForeColor = StudioTheme.Muted,
            .TextAlign = ContentAlignment.MiddleLeft
        }
    End Function

    ''' <summary>
    ''' Picks between a ready prompt and an import prompt depending on whether a cloud configuration
    ''' is available.
    ''' </summary>
    Private Sub ShowConfigurationStatus()
        status.Text = If(LegacyCloud.ConfigurationAvailable,
            "Conexión preparada. Introduce los datos de tu cuenta. La contraseña no se guarda en este equipo.",
            "Importa el App.config del proyecto original para preparar la conexión. Se guardará cifrada para tu usuario de Windows; no se mostrarán las credenciales del servicio.")
    End Sub

    ''' <summary>
    ''' Lets the user pick a .config file and hands its path to LegacyCloud.ImportConfiguration,
    ''' then refreshes the status.
    ''' </summary>
    Private Sub ImportClicked(sender As Object, e As EventArgs)
        Using dialog As New OpenFileDialog()
            dialog.Title = "Seleccionar configuración original de PelbeTor"
            dialog.Filter = "Configuración de aplicación (*.config)|*.config"
            dialog.CheckFileExists = True
            dialog.Multiselect = False
            dialog.FileName = "App.config"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If
            ' Only CloudOperationException is caught and shown as the status message. Any other
            ' exception leaves this handler.
            Try
                LegacyCloud.ImportConfiguration(dialog.FileName)
                ShowConfigurationStatus()
            Catch ex As CloudOperationException
                status.Text = ex.Message
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Async Sub event handler. It validates input, locks the form, runs the blocking login on a
    ''' worker thread and restores the form afterwards, whatever the outcome.
    ''' </summary>
    Private Async Sub ConnectClicked(sender As Object, e As EventArgs)
        ' A blank or whitespace-only field stops the login. The message is shown only when not
        ' busy, so repeated clicks during a login do not overwrite "Conectando…".
        If busy OrElse String.IsNullOrWhiteSpace(userField.Text) OrElse String.IsNullOrWhiteSpace(passwordField.Text) Then
            If Not busy Then
                status.Text = "Introduce tu nombre de usuario y contraseña."
            End If
            Return
        End If
        ' Without a configuration there is nothing to log in against, so the import prompt is
        ' shown instead.
        If Not LegacyCloud.ConfigurationAvailable Then
            ShowConfigurationStatus()
            Return
        End If
        ' Every input is disabled before the await, so nothing can change while the login runs.
        busy = True
        connect.Enabled = False
        local.Enabled = False
        import.Enabled = False
        userField.Enabled = False
        passwordField.Enabled = False
        status.Text = "Conectando de forma segura…"
        ' The text is copied on the UI thread because the worker passed to Task.Run must not touch
        ' the controls.
        Dim userName = userField.Text
        Dim password = passwordField.Text
        Try
            ' Await resumes on the UI thread, so the lines that follow can update controls
            ' directly.
            Dim connectedToCloud = Await Task.Run(Function() LegacyCloud.Login(userName, password))
            If connectedToCloud Then
                ' busy must be cleared before Close. Otherwise the FormClosing handler would
                ' cancel the close.
                busy = False
                DialogResult = DialogResult.OK
                Close()
            Else
                status.Text = "Usuario, contraseña o estado de la cuenta no válidos."
            End If
        Catch ex As CloudOperationException
            status.Text = ex.Message
        Catch
            status.Text = "No se ha podido completar la conexión. Revisa los datos y vuelve a intentarlo."
        Finally
            ' Runs on success too, so the typed password is cleared whichever way the attempt
            ' ends.
            password = Nothing
            passwordField.Clear()
            busy = False
            ' Close may have disposed the form on success, so the controls are re-enabled only if
            ' it still exists.
            If Not IsDisposed Then
                connect.Enabled = True
                local.Enabled = True
                import.Enabled = True
                userField.Enabled = True
                passwordField.Enabled = True
            End If
        End Try
    End Sub
End Class
''' <summary>
''' Public application information.
''' </summary>
Public Class LegacyAboutWindow
    Inherits StudioForm

    ''' <summary>
    ''' Static about box. Its only state is the wordmark image, which it releases when it closes.
    ''' </summary>
    Public Sub New()
        Me.Name = "LegacyAboutWindow"
        Me.Tag = "studio:self-layout"
        Text = "Acerca de PelbeTor"
        AutoScaleMode = AutoScaleMode.None
        Font = New Font("Segoe UI", 11.0F)
        BackColor = StudioTheme.Background
        Icon = LegacyBranding.AppIcon()
        ' The minimum height equals the initial height, so the window can only grow wider than
        ' 760.
        ClientSize = New Size(800, 650)
        MinimumSize = New Size(760, 650)
        StartPosition = FormStartPosition.CenterParent

        Dim frame As New TableLayoutPanel()
        frame.Name = "AboutFrame"
        frame.Dock = DockStyle.Fill
        frame.Padding = New Padding(28, 22, 28, 20)
        frame.ColumnCount = 1
        frame.RowCount = 5
        With frame
            .ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
            .RowStyles.Add(New RowStyle(SizeType.Absolute, 126.0F))
            .RowStyles.Add(New RowStyle(SizeType.Absolute, 72.0F))
            .RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
            .RowStyles.Add(New RowStyle(SizeType.Absolute, 82.0F))
            .RowStyles.Add(New RowStyle(SizeType.Absolute, 42.0F))
        End With
        ' A 560x120 wordmark bitmap is created for this window. Zoom mode scales it to the cell
        ' while keeping its aspect ratio.
        Dim logo As New PictureBox With {.Name = "AboutWordmark", .Dock = DockStyle.Fill, .Image = LegacyBranding.CreateWordmark(560, 120), .SizeMode = PictureBoxSizeMode.Zoom, .Margin = New Padding(32, 0, 32, 12)}
        ' The bitmap was created by this window, so it is disposed when the window closes.
        AddHandler FormClosed, Sub(sender, e) logo.Image.Dispose()
        frame.Controls.Add(logo, 0, 0)

        frame.Controls.Add(New Label With {.Name = "AboutTitle", .Text = "Difusión, forma y tamaño molecular", .Dock = DockStyle.Fill, .Font = New Font("Segoe UI Semibold", 20.0F), .TextAlign = ContentAlignment.MiddleCenter, .ForeColor = StudioTheme.Ink}, 0, 1)

        Dim description As New Label With {
            .Name = "AboutDescription",
            .Text = "Del espectro al ajuste de atenuación y al análisis molecular." & Environment.NewLine & Environment.NewLine &
                "PelbeTor Legacy conserva el recorrido y los modelos del proyecto original Visual Basic, con una presentación renovada, gráficas OxyPlot y almacenamiento local SQLite." & Environment.NewLine & Environment.NewLine &
                "Proyecto original · Copyright © 2013" & Environment.NewLine &
                "Marta Olivares y Andrés Quintana" & Environment.NewLine & Environment.NewLine &
                "Los resultados dependen de la adquisición, la calibración y los parámetros del modelo.",
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Font = New Font("Segoe UI", 11.5F),
            .ForeColor = StudioTheme.Ink,
            .Padding = New Padding(20, 10, 20, 10)
        }
        frame.Controls.Add(description, 0, 2)

        ' The version shown comes from the assembly metadata of this class.
        Dim version = GetType(LegacyAboutWindow).Assembly.GetName()
        frame.Controls.Add(New Label With {
            .Name = "AboutVersion",
            .Text = "PelbeTor Legacy · " & version.Version.ToString() & Environment.NewLine & "Visual Basic .NET · Windows Forms · Windows x64" & Environment.NewLine & "OxyPlot · SQLite · Recursos heredados de ZedGraph y Guifreak",
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Font = New Font("Segoe UI", 10.5F),
            .ForeColor = StudioTheme.Muted
        }, 0, 3)

        ' Anchor None centers the fixed-size button in its cell, and its Cancel result is what the
        ' dialog returns.
        Dim closeButton As New Button() With {.Name = "CloseAbout", .Text = "Cerrar", .Width = 160, .Height = 40, .Anchor = AnchorStyles.None, .DialogResult = DialogResult.Cancel}
        StudioTheme.StyleButton(closeButton, False)
        AddHandler closeButton.Click, Sub() Close()
        frame.Controls.Add(closeButton, 0, 4)
        ' Makes Escape close the window, the same as clicking the button.
        CancelButton = closeButton
        Controls.Add(frame)
    End Sub
End Class
