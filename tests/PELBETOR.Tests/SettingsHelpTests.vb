Imports System.Reflection

''' <summary>
''' Settings, language, help, About and the Access migration, driven in-process through the
''' program's own forms and routines.
''' </summary>
Public Class SettingsHelpTests
    ''' <summary>
    ''' The program's assembly, used to reach its settings type by name.
    ''' </summary>
    Private Shared ReadOnly Program As Assembly = GetType(PELBETOR.Form1).Assembly

    Private Shared Property Idioma As String
        Get
            ' The settings object is resolved through reflection on each access, and tests that
            ' change Idioma set it back to "1" afterwards.
            Dim settings = Program.GetType("PELBETOR.My.MySettings").GetProperty("Default").GetValue(Nothing)
            Return CStr(settings.GetType().GetProperty("Idioma").GetValue(settings))
        End Get
        Set(value As String)
            Dim settings = Program.GetType("PELBETOR.My.MySettings").GetProperty("Default").GetValue(Nothing)
            settings.GetType().GetProperty("Idioma").SetValue(settings, value)
        End Set
    End Property

    ''' <summary>Opens the main window and its settings window the way the menu does.</summary>
    Private Shared Function OpenSettings(ByRef mainForm As PELBETOR.Form1) As PELBETOR.ConfiguracionAplicacion
        ' mainForm is assigned before Show, so the caller's Finally can dispose it even if opening
        ' the settings window fails.
        mainForm = New PELBETOR.Form1 With {.ShowInTaskbar = False}
        mainForm.Show()
        Pump()
        Invoke(mainForm, "ConfiguraciónToolStripMenuItem_Click", mainForm, EventArgs.Empty)
        Pump()
        ' Single fails the test if the menu opened no settings window or more than one.
        Return Application.OpenForms.OfType(Of PELBETOR.ConfiguracionAplicacion)().Single()
    End Function

    Private Shared Sub ChooseLanguage(settings As PELBETOR.ConfiguracionAplicacion, id As Integer)
        Dim languages = Member(Of DataGridView)(settings, "dgvIdiomas")
        ' First throws if no row's first cell equals id. The click handler is then called for
        ' column 1 of that row, as a user click would.
        Dim row = languages.Rows.Cast(Of DataGridViewRow)().First(Function(item) Convert.ToInt32(item.Cells(0).Value) = id)
        Invoke(settings, "dgvIdiomas_CellClick", languages, New DataGridViewCellEventArgs(1, row.Index))
    End Sub

    <Fact>
    Public Sub SettingsSaveWritesTheProfileAndLanguageAndRelabelsTheMainWindow()
        Dim folder = NewDataFolder()
        Dim mainForm As PELBETOR.Form1 = Nothing
        Try
            Dim settings = OpenSettings(mainForm)
            Member(Of TextBox)(settings, "txtcaNombre").Text = "Dra. Ana Ruiz"
            ChooseLanguage(settings, 2)
            ' OK saves and closes the window. The checks cover the disposed window, the profile
            ' file, the stored language 2, the main window's status label in English, and the
            ' absence of errors.log.
            Member(Of Button)(settings, "btncaAceptar").PerformClick()
            Pump()

            Assert.True(settings.IsDisposed)
            Assert.Contains("Dra. Ana Ruiz", File.ReadAllText(Path.Combine(folder, "local-profile.xml")))
            Assert.Equal("2", Idioma)
            Assert.Equal("Computer:", Member(Of ToolStripStatusLabel)(mainForm, "ToolStripStatusLabelUsuario").Text)
            Assert.False(File.Exists(Path.Combine(folder, "errors.log")))
        Finally
            ' The language is reset and the main window disposed even when an assertion has
            ' failed.
            Idioma = "1"
            mainForm?.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ChoosingGermanRelabelsTheSettingsAndKeepsTheIdColumnsHidden()
        NewDataFolder()
        Dim settings As New PELBETOR.ConfiguracionAplicacion
        Try
            ' The user id is given before Show.
            settings.idUsuario(1)
            settings.Show()
            Pump()
            ChooseLanguage(settings, 3)
            ' Showing the folders page creates the grid's handle, which Mono answers by binding again.
            Member(Of TabControl)(settings, "tcca").SelectedIndex = 1
            Pump()

            Assert.Equal("PelbeTor · Computereinstellungen", settings.Text)
            Assert.Equal("Ordner dieses Computers", Member(Of TabPage)(settings, "tpcaPath").Text)
            Dim paths = Member(Of DataGridView)(settings, "dgvPath")
            ' Column 0 of the path grid must stay hidden after the grid binds again, while column
            ' 2's header keeps its Spanish text.
            Assert.False(paths.Columns(0).Visible)
            Assert.Equal("Carpeta de trabajo", paths.Columns(2).HeaderText)
            ' The lengua table ships empty, so the label it alone would translate stays Spanish.
            Assert.Equal("Nombre del autor", Member(Of Label)(settings, "lbcaNombre").Text)
        Finally
            settings.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub HelpSearchIgnoresAccentsAndAnUnknownTopicIsRefused()
        Using help As New PELBETOR.LegacyHelpWindow(2, Nothing)
            ' A lower-case search without the accent and an upper-case one with it must both find
            ' the diffusion topic.
            help.SetSearchText("difusion")
            Assert.Contains("diffusion", help.VisibleTopicKeys)
            help.SetSearchText("DIFUSIÓN")
            Assert.Contains("diffusion", help.VisibleTopicKeys)
        End Using
        ' The message that --help shows for a topic the catalogue lacks.
        Dim refused = Assert.Throws(Of ArgumentException)(Sub() Call New PELBETOR.LegacyHelpWindow(0, "no-such-topic").Dispose())
        Assert.Equal("Tema de ayuda desconocido: no-such-topic", refused.Message)
    End Sub

    <Fact>
    Public Sub HelpExportWritesEveryTopicWithItsRelatedLinks()
        ' A GUID in the name keeps runs from sharing the file, and Finally deletes it.
        Dim target = Path.Combine(Path.GetTempPath(), "pelbetor-guide-" & Guid.NewGuid().ToString("N") & ".html")
        Try
            PELBETOR.HelpDocument.SaveHtml(target)
            Dim html = File.ReadAllText(target)
            Dim topicCount As Integer
            Using help As New PELBETOR.LegacyHelpWindow()
                topicCount = help.TopicCount
            End Using
            ' Occurrences are counted from how much the text shrinks when the marker is removed,
            ' divided by the marker's length; for example, three articles remove three markers'
            ' worth of characters and give 3. The count must equal the window's topic count.
            Assert.Equal(topicCount, (html.Length - html.Replace("<article id=""topic-", "").Length) \ "<article id=""topic-".Length)
            Assert.Contains("<article id=""topic-settings""", html)
            ' The start topic's first related link.
            Assert.Contains("<a href=""#topic-bruker"">", html)
        Finally
            File.Delete(target)
        End Try
    End Sub

    <Fact>
    Public Sub AccessMigrationWithoutTheDriverFailsAndLeavesNoDatabase()
        Dim folder = Path.Combine(Path.GetTempPath(), "pelbetor-access-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' The folder holds only a 4096-byte PelbeTor.accdb filled with zeros.
        File.WriteAllBytes(Path.Combine(folder, "PelbeTor.accdb"), New Byte(4095) {})
        ' Record.Exception captures whatever Initialize throws. The test requires that a failure
        ' occurred and that the folder still holds only the original file, so no new database is
        ' left behind.
        Dim failure = Record.Exception(Sub() PELBETOR.LegacyEnvironment.Initialize(folder))
        Assert.NotNull(failure)
        Assert.Equal({"PelbeTor.accdb"}, Directory.GetFiles(folder).Select(Function(item) Path.GetFileName(item)).ToArray())
    End Sub
End Class
