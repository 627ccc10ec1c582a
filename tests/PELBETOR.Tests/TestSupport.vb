Imports System.Threading

''' <summary>
''' Shared by the tests: the built program's folder, a new data folder made from the shipped seed,
''' and the program run as its own process with a private home folder.
''' </summary>
Public Module TestSupport
    Public ReadOnly ProgramFolder As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(TestSupport).Assembly.Location), "..", "..", "..", "..", "..", "001_PELBETOR", "src", "bin", "Debug", "net48"))

    ''' <summary>Makes a new data folder holding the shipped seed and points the program at it.</summary>
    Public Function NewDataFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "pelbetor-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.Copy(Path.Combine(ProgramFolder, "Data", "PelbeTor.seed.sqlite"), Path.Combine(folder, "PelbeTor.sqlite"))
        PELBETOR.LegacyEnvironment.Initialize(folder)
        Return folder
    End Function

    Public Function StartProgram(home As String, ParamArray arguments As String()) As Process
        Dim command = "HOME=""" & home & """ MONO_IOMAP=all mono """ & Path.Combine(ProgramFolder, "PELBETOR.exe") & """ " & String.Join(" ", arguments.Select(Function(a) """" & a & """"))
        Return Process.Start(New ProcessStartInfo("env", command) With {.UseShellExecute = False, .WorkingDirectory = ProgramFolder})
    End Function

    Public Function WaitForWindow(title As String, seconds As Integer) As Boolean
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        Do While DateTime.Now < deadline
            Using search = Process.Start(New ProcessStartInfo("xdotool", "search --name """ & title & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                Dim found = search.StandardOutput.ReadToEnd()
                search.WaitForExit()
                If found.Trim().Length > 0 Then Return True
            End Using
            Thread.Sleep(500)
        Loop
        Return False
    End Function

    ''' <summary>Lets queued window messages run, so shown forms lay out and paint.</summary>
    Public Sub Pump(Optional milliseconds As Integer = 200)
        Dim deadline = DateTime.Now.AddMilliseconds(milliseconds)
        Do
            Application.DoEvents()
            Thread.Sleep(10)
        Loop While DateTime.Now < deadline
    End Sub
End Module
