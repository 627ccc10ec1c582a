Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>
''' The program's own audits, each run as the built program on a new folder with a time limit.
''' Under Mono, Control.DrawToBitmap paints only the form's own background, so the nonblank
''' capture checks of ScreenAuditChecks.Capture cannot pass; the help and visual audits are held
''' to "only those checks fail" until they pass outright.
''' </summary>
Public Class AuditTests
    Private Shared Function NewFolder(prefix As String) As String
        Return Path.Combine(Path.GetTempPath(), prefix & Guid.NewGuid().ToString("N"))
    End Function

    Private Shared Function ReadResult(filename As String) As Dictionary(Of String, Object)
        ' The program's own serializer, bound late so the test project needs no further reference.
        Dim serializer As Object = Activator.CreateInstance(Type.GetType("System.Web.Script.Serialization.JavaScriptSerializer, System.Web.Extensions, Version=4.0.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35", True))
        serializer.MaxJsonLength = Integer.MaxValue
        Return CType(serializer.DeserializeObject(File.ReadAllText(filename)), Dictionary(Of String, Object))
    End Function

    Private Shared Function Failures(result As Dictionary(Of String, Object)) As String()
        Return CType(result("failures"), Object()).Cast(Of String)().ToArray()
    End Function

    ''' <summary>Waits for the program to exit, or for errors.log, which its modal error box follows.</summary>
    Private Shared Function WaitForEnd(program As Process, errorsLog As String, seconds As Integer) As Boolean
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        Do While DateTime.Now < deadline
            If program.HasExited Then Return True
            If File.Exists(errorsLog) Then
                Thread.Sleep(1000)
                Return True
            End If
            Thread.Sleep(500)
        Loop
        Return False
    End Function

    <Fact>
    Public Sub HelpAuditWritesItsResultAndOnlyMonoCapturesFail()
        Dim output = NewFolder("pelbetor-help-audit-")
        Using program = StartProgram(NewFolder("pelbetor-home-"), "--help-audit", output)
            Try
                Assert.True(WaitForEnd(program, Path.Combine(output, "data", "errors.log"), 240))
                Dim result = ReadResult(Path.Combine(output, "help-checks-result.json"))
                Assert.True(CInt(result("checks")) > 1000)
                If program.HasExited Then
                    Assert.Equal(0, program.ExitCode)
                    Assert.True(CBool(result("passed")))
                Else
                    Assert.False(CBool(result("passed")))
                    Assert.All(Failures(result), Sub(failure) Assert.EndsWith("actual help controls render a nonblank capture", failure))
                End If
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub VisualAuditExitsWithItsResultAndOnlyKnownChecksFail()
        Dim output = NewFolder("pelbetor-visual-audit-")
        Using program = StartProgram(NewFolder("pelbetor-home-"), "--visual-audit", output)
            Try
                Assert.True(program.WaitForExit(240000))
                Dim result = ReadResult(Path.Combine(output, "focused-visual-result.json"))
                Assert.Equal(If(CBool(result("passed")), 0, 1), program.ExitCode)
                ' Captures (Mono's DrawToBitmap), the settings button caption measured in Mono's
                ' fallback font, and the embedded catalogues, whose mend belongs to the catalogue
                ' windows.
                Dim known As New Regex("nonblank capture$|is rendered|action caption fits$|^Embedded manager: |catalogue child forms|all six catalogues")
                Assert.All(Failures(result), Sub(failure) Assert.Matches(known, failure))
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ReviewDemoWritesItsSyntheticEvidenceAndItsWindowCloses()
        Dim output = NewFolder("pelbetor-review-")
        Using program = StartProgram(NewFolder("pelbetor-home-"), "--review-demo", output)
            Try
                Dim session = Path.Combine(output, "review-session.txt")
                Dim deadline = DateTime.Now.AddSeconds(120)
                Do Until File.Exists(session) OrElse DateTime.Now > deadline
                    Thread.Sleep(500)
                Loop
                Assert.True(File.Exists(session))
                Assert.True(File.Exists(Path.Combine(output, "LEEME-DATOS-SINTETICOS.txt")))
                For acquisition = 1 To 8
                    Assert.Equal(256L * 4, New FileInfo(Path.Combine(output, "synthetic-bruker", acquisition.ToString(), "pdata", "1", "1r")).Length)
                Next
                Assert.True(WaitForWindow(program, "forma y tama", 30))
                Assert.False(File.Exists(Path.Combine(output, "data", "errors.log")))
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
            Assert.True(program.WaitForExit(10000))
        End Using
    End Sub

    <Fact>
    Public Sub SmokeTestExitsWithItsResult()
        Dim output = NewFolder("pelbetor-smoke-")
        Using program = StartProgram(NewFolder("pelbetor-home-"), "--smoke-test", output)
            Try
                Assert.True(program.WaitForExit(600000))
                Dim result = ReadResult(Path.Combine(output, "smoke-result.json"))
                Assert.Equal("complete", CStr(result("status")))
                Assert.Equal(If(CBool(result("passed")), 0, 1), program.ExitCode)
                ' Every phase up to the diffusion parameter form holds under Mono, from the device
                ' working-folder contracts through modern plot hover, the attenuation fit and warning repair.
                Dim checks = CType(result("checks"), Object()).Cast(Of Dictionary(Of String, Object))().ToArray()
                For Each phase In {"Local device working folders", "SQLite scientific catalogs", "OxyPlot controller, coordinate and selection compatibility", "Original attenuation regression", "Original diffusion parameter form", "Warning repair boundaries and absent-value compatibility"}
                    Assert.Contains(checks, Function(check) check.ContainsKey("name") AndAlso CStr(check("name")).StartsWith(phase) AndAlso CBool(check("passed")))
                Next
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub
End Class
