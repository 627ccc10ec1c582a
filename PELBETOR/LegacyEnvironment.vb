' Works out where the program keeps its data and makes sure a checked SQLite database exists
' there. Initialize should run first, since it may move the shared data folder that DataDirectory,
' DatabasePath and ReportError all read. It creates the working folders. When no database exists,
' it either migrates an Access file found in the same folder or installs the shipped seed.
Imports System.IO

Public Module LegacyEnvironment
    ''' <summary>
    ''' This is the default location. Initialize may replace it with a full path, so calls made
    ''' before Initialize see the default.
    ''' </summary>
    Private _dataDirectory As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "PelbeTorLegacy")

    ''' <summary>True under Mono, where a few Windows Forms paths of the program differ.</summary>
    Friend ReadOnly RunsOnMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing

    Public ReadOnly Property DataDirectory As String
        Get
            Return _dataDirectory
        End Get
    End Property

    Public ReadOnly Property DatabasePath As String
        Get
            Return Path.Combine(_dataDirectory, "PelbeTor.sqlite")
        End Get
    End Property

    Public Sub Initialize(Optional isolatedDirectory As String = Nothing)
        If Not String.IsNullOrWhiteSpace(isolatedDirectory) Then
            _dataDirectory = Path.GetFullPath(isolatedDirectory)
        End If

        Directory.CreateDirectory(_dataDirectory)
        Directory.CreateDirectory(Path.Combine(_dataDirectory, "TEMP"))
        ' The reports and their viewer use TEMP\doctemp.pdf in the program folder.
        Directory.CreateDirectory(Path.Combine(Application.StartupPath, "TEMP"))

        If Not File.Exists(DatabasePath) Then
            Dim accessPath = Path.Combine(_dataDirectory, "PelbeTor.accdb")
            If File.Exists(accessPath) Then
                AccessToSqliteMigrator.Migrate(accessPath, DatabasePath)
            Else
                Dim seedPath = Path.Combine(Application.StartupPath, "Data", "PelbeTor.seed.sqlite")
                If Not File.Exists(seedPath) Then
                    Throw New FileNotFoundException("No se encuentra la base SQLite inicial de PelbeTor.", seedPath)
                End If

                ' The seed is copied under a unique temporary name and moved to the real name only
                ' after the integrity check passes. A partial or damaged copy therefore never sits
                ' at DatabasePath.
                Dim temporaryPath = DatabasePath & "." & Guid.NewGuid().ToString("N") & ".tmp"
                File.Copy(seedPath, temporaryPath, False)
                Try
                    If LegacySqlite.IntegrityCheck(temporaryPath) <> "ok" Then
                        Throw New InvalidDataException("La copia de la base SQLite no supera la comprobación de integridad.")
                    End If

                    File.Move(temporaryPath, DatabasePath)
                Catch
                    If File.Exists(temporaryPath) Then File.Delete(temporaryPath)
                    ' File.Move fails when the target already exists. If a database is present
                    ' despite the failure, the error is dropped and that file is kept. Otherwise
                    ' the exception is rethrown.
                    If Not File.Exists(DatabasePath) Then Throw
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends a timestamped entry with the full exception text to errors.log, then shows the
    ''' message together with the log path.
    ''' </summary>
    Public Sub ReportError(ex As Exception)
        Directory.CreateDirectory(_dataDirectory)
        File.AppendAllText(Path.Combine(_dataDirectory, "errors.log"), DateTime.Now.ToString("s") & Environment.NewLine & ex.ToString() & Environment.NewLine)
        MessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & "Detalle: " & Path.Combine(_dataDirectory, "errors.log"),
                        "PelbeTor Legacy", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
End Module
