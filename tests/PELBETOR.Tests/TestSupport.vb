Imports System.Reflection
Imports System.Threading

''' <summary>
''' Shared by the tests: the built program's folder, a new data folder made from the shipped seed,
''' and the program run as its own process with a private home folder.
''' </summary>
Public Module TestSupport
    Private Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic
    Public ReadOnly ProgramFolder As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(TestSupport).Assembly.Location), "..", "..", "..", "..", "..", "PELBETOR", "bin", "Debug", "net48"))
    ''' <summary>The windows that existed when each program was started, by process id.</summary>
    Private ReadOnly WindowsBefore As New Dictionary(Of Integer, String())()

    ''' <summary>Makes a new data folder holding the shipped seed and points the program at it.</summary>
    Public Function NewDataFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "pelbetor-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.Copy(Path.Combine(ProgramFolder, "Data", "PelbeTor.seed.sqlite"), Path.Combine(folder, "PelbeTor.sqlite"))
        PELBETOR.LegacyEnvironment.Initialize(folder)
        Return folder
    End Function

    Public Function StartProgram(home As String, ParamArray arguments As String()) As Process
        Dim before = WindowIds(".")
        Dim command = "HOME=""" & home & """ MONO_IOMAP=all mono """ & Path.Combine(ProgramFolder, "PELBETOR.exe") & """ " & String.Join(" ", arguments.Select(Function(a) """" & a & """"))
        Dim program = Process.Start(New ProcessStartInfo("env", command) With {.UseShellExecute = False, .WorkingDirectory = ProgramFolder})
        WindowsBefore(program.Id) = before
        Return program
    End Function

    ''' <summary>
    ''' Waits for a new window whose title holds the text. Mono marks no window with its process,
    ''' so a window counts as the program's when it did not exist before the program started.
    ''' </summary>
    Public Function WaitForWindow(program As Process, title As String, seconds As Integer) As Boolean
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        Do While DateTime.Now < deadline
            If WindowIds(title).Except(WindowsBefore(program.Id)).Any() Then Return True
            Thread.Sleep(500)
        Loop
        Return False
    End Function

    Private Function WindowIds(title As String) As String()
        Using search = Process.Start(New ProcessStartInfo("xdotool", "search --name """ & title & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim found = search.StandardOutput.ReadToEnd()
            search.WaitForExit()
            Return found.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    ''' <summary>
    ''' A field of the program's object, public or not (a WithEvents control's is kept as "_" and
    ''' its name), or else its property.
    ''' </summary>
    Public Function Member(instance As Object, name As String) As Object
        Dim type = instance.GetType()
        Dim field = If(type.GetField(name, Hidden), type.GetField("_" & name, Hidden))
        If field IsNot Nothing Then Return field.GetValue(instance)
        Return type.GetProperty(name, Hidden).GetValue(instance, Nothing)
    End Function

    Public Function Member(Of T)(instance As Object, name As String) As T
        Return CType(Member(instance, name), T)
    End Function

    Public Sub SetField(instance As Object, name As String, value As Object)
        instance.GetType().GetField(name, Hidden).SetValue(instance, value)
    End Sub

    ''' <summary>Calls a method of the program's object, public or not; its own exception is rethrown.</summary>
    Public Function Invoke(instance As Object, name As String, ParamArray arguments As Object()) As Object
        Try
            Return instance.GetType().GetMethod(name, Hidden).Invoke(instance, arguments)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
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
