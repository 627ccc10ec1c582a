Imports System.Text
Imports PELBETOR

''' <summary>
''' The cloud account against the local MariaDB of stubs/cloud-server: importing the example
''' configuration and an incomplete one, and signing in through LegacyCloud. The server is started
''' with its script when it is not running; if it cannot start, the tests fail.
''' </summary>
Public Class CloudTests
    ''' <summary>
    ''' Lazy runs the start script once per test process, on the first read of Value, and reuses its
    ''' output afterwards. A Lazy built from a factory caches a thrown exception, so after a failed
    ''' start every later test fails the same way.
    ''' </summary>
    Private Shared ReadOnly ServerConfiguration As New Lazy(Of String)(AddressOf StartServer)

    Private Shared Function StartServer() As String
        ' The script is found four folders above ProgramFolder, under stubs/cloud-server.
        Dim script = Path.GetFullPath(Path.Combine(ProgramFolder, "..", "..", "..", "..", "stubs", "cloud-server", "start.sh"))
        ' The path is quoted so that spaces in it survive as one bash argument.
        Using run = Process.Start(New ProcessStartInfo("bash", """" & script & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim output = run.StandardOutput.ReadToEnd()
            Dim errors = run.StandardError.ReadToEnd()
            run.WaitForExit()
            ' A nonzero exit becomes an exception carrying the script's error output.
            If run.ExitCode <> 0 Then Throw New InvalidOperationException("The local cloud server did not start: " & errors)
            ' The trimmed output is used as the path of a configuration file: ImportConfiguration
            ' takes it, and File.ReadAllText reads it later.
            Return output.Trim()
        End Using
    End Function

    Private Shared Sub ImportExample()
        NewDataFolder()
        LegacyCloud.ImportConfiguration(ServerConfiguration.Value)
    End Sub

    <Fact>
    Public Sub ExampleConfigurationIsImportedEncrypted()
        ImportExample()
        Assert.True(LegacyCloud.ConfigurationAvailable)
        Dim stored = File.ReadAllBytes(Path.Combine(LegacyEnvironment.DataDirectory, "cloud", "service-credentials.bin"))
        ' The service password from the example must not appear as plain text in the stored
        ' credentials file.
        Assert.DoesNotContain("pelbetor-servicio-local", Encoding.UTF8.GetString(stored))
    End Sub

    <Fact>
    Public Sub IncompleteConfigurationIsRefused()
        Dim folder = NewDataFolder()
        Dim config = Path.Combine(folder, "App.config")
        ' The connection string names only server, database and user, and this import must be
        ' refused.
        File.WriteAllText(config, "<configuration><connectionStrings><add name=""bbddServerMySQLLocalHost2"" connectionString=""Server=127.0.0.1;Database=pelbetor;User ID=pelbetor_servicio"" /></connectionStrings></configuration>")
        Dim refused = Assert.Throws(Of CloudOperationException)(Sub() LegacyCloud.ImportConfiguration(config))
        Assert.Equal("La configuración de nube está incompleta.", refused.Message)
        Assert.False(LegacyCloud.ConfigurationAvailable)
    End Sub

    <Fact>
    Public Sub LocalUserSignsInAndOut()
        ImportExample()
        Try
            Assert.True(LegacyCloud.Login("usuario.local", "pelbetor-local"))
            Assert.Equal("usuario.local", LegacyCloud.CurrentUserName)
            Assert.Equal(1, LegacyCloud.CurrentOrganizationId)
            Assert.Equal("Laboratorio local de PelbeTor", LegacyCloud.CurrentOrganizationTable.Rows(0)("nombre"))
        Finally
            LegacyCloud.Logout()
        End Try
        Assert.False(LegacyCloud.IsAuthenticated)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        ImportExample()
        ' The password differs only in the case of its first letter, so this requires a
        ' case-sensitive check.
        Assert.False(LegacyCloud.Login("usuario.local", "Pelbetor-local"))
        Assert.False(LegacyCloud.IsAuthenticated)
    End Sub

    <Fact>
    Public Sub ServerCertificateFromAnUntrustedCaIsRefused()
        Dim folder = NewDataFolder()
        Dim config = Path.Combine(folder, "App.config")
        ' The regex removes ";SslCa=" and everything after it up to the closing quote of the
        ' attribute. With that removed, Login must throw instead of returning False.
        File.WriteAllText(config, System.Text.RegularExpressions.Regex.Replace(File.ReadAllText(ServerConfiguration.Value), ";SslCa=[^""]*", ""))
        LegacyCloud.ImportConfiguration(config)
        Assert.Throws(Of CloudOperationException)(Function() LegacyCloud.Login("usuario.local", "pelbetor-local"))
        Assert.False(LegacyCloud.IsAuthenticated)
    End Sub
End Class
