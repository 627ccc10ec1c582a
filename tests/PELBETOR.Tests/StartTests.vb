''' <summary>
''' Each test starts the built program as its own process under a new temporary home folder, waits
''' up to 90 seconds for a new window with the given title, then kills the process in Finally so
''' that a failed assertion leaves nothing running.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub HelpWindowOpensOnATopic()
        Dim home = Path.Combine(Path.GetTempPath(), "pelbetor-home-" & Guid.NewGuid().ToString("N"))
        Using program = StartProgram(home, "--help", "bruker")
            Try
                ' Only windows absent before the start count, so an already open window with this
                ' title cannot pass.
                Assert.True(WaitForWindow(program, "Centro de ayuda", 90))
            Finally
                program.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MainWindowOpensWithItsDataFolderFromTheSeed()
        Dim home = Path.Combine(Path.GetTempPath(), "pelbetor-home-" & Guid.NewGuid().ToString("N"))
        Using program = StartProgram(home)
            Try
                Assert.True(WaitForWindow(program, "PelbeTor Legacy", 90))
                ' The program creates this folder under the private home; a missing errors.log
                ' means startup logged no error.
                Dim data = Path.Combine(home, ".local", "share", "PelbeTorLegacy")
                Assert.True(File.Exists(Path.Combine(data, "PelbeTor.sqlite")))
                Assert.False(File.Exists(Path.Combine(data, "errors.log")))
            Finally
                program.Kill()
            End Try
        End Using
    End Sub
End Class
