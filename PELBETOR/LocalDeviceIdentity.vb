' Builds and caches a description of the local computer, used to keep per-device workspace data
' apart, and exposes the workspace operations that rely on it. The identity module reads the
' Windows machine GUID from the registry. If that fails, it uses a GUID stored in the data
' directory under a cross-process named-mutex lock. Either GUID is hashed into a "pc-" identifier.
' Manufacturer, model and network addresses are gathered on a best-effort basis, sanitized by
' LocalDeviceInfo and cached per data directory. The workspace module pairs the current data
' directory with that cached identity to create a fresh repository on each call.
Imports System.Globalization
Imports System.IO
Imports System.Management
Imports System.Net.NetworkInformation
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32

''' <summary>
''' Datos del equipo usados para identificar el área de trabajo sin mostrarlos al usuario.
''' </summary>
Public NotInheritable Class LocalDeviceInfo
    ''' <summary>
    ''' Holds the sanitized, de-duplicated and sorted addresses; it is private so that the copying
    ''' MacAddresses property is the only way out.
    ''' </summary>
    Private ReadOnly addresses As String()

    Public Sub New(
            id As String,
            computerName As String,
            manufacturer As String,
            model As String,
            macAddresses As IEnumerable(Of String))

        ' The length check runs before trimming, so the 256-character limit applies to the raw
        ' input. A control character anywhere rejects the id, whereas the other fields have such
        ' characters stripped.
        If String.IsNullOrWhiteSpace(id) OrElse
           id.Length > 256 OrElse id.Any(AddressOf Char.IsControl) Then
            Throw New ArgumentException("El identificador del equipo no es válido.", NameOf(id))
        End If

        Me.Id = id.Trim()
        Me.ComputerName = Clean(computerName)
        Me.Manufacturer = Clean(manufacturer)
        Me.Model = Clean(model)
        ' Null input means no addresses. Each entry is cleaned, blanks are dropped, duplicates are
        ' removed ignoring case with the first spelling kept, and the rest are sorted; for example
        ' {"aa:bb", "AA:BB", " "} becomes {"aa:bb"}.
        addresses =
            If(macAddresses, Enumerable.Empty(Of String)()).
            Select(AddressOf Clean).
            Where(Function(value) value.Length > 0).
            Distinct(StringComparer.OrdinalIgnoreCase).
            OrderBy(Function(value) value,
                    StringComparer.OrdinalIgnoreCase).
            ToArray()
    End Sub

    ''' <summary>
    ''' Identificador técnico derivado del identificador de Windows o de la instalación.
    ''' </summary>
    Public ReadOnly Property Id As String
    ''' <summary>
    ''' Nombre que Windows ha asignado al equipo.
    ''' </summary>
    Public ReadOnly Property ComputerName As String
    ''' <summary>
    ''' Fabricante del sistema, usado solo como información adicional.
    ''' </summary>
    Public ReadOnly Property Manufacturer As String
    ''' <summary>
    ''' Modelo del equipo, usado solo como información adicional.
    ''' </summary>
    Public ReadOnly Property Model As String

    ''' <summary>
    ''' Direcciones físicas consideradas ya sanitizadas y ordenadas.
    ''' </summary>
    Public ReadOnly Property MacAddresses As String()
        Get
            ' Returns a copy so callers cannot reorder or overwrite the stored array.
            Return CType(addresses.Clone(), String())
        End Get
    End Property

    ''' <summary>
    ''' Descripción corta para la confirmación al usuario.
    ''' </summary>
    Public ReadOnly Property Summary As String
        Get
            Dim name = If(String.IsNullOrWhiteSpace(ComputerName),
                          "Este equipo",
                          ComputerName)
            ' Blank parts are skipped, and a model equal to the manufacturer ignoring case appears
            ' once; for example "PC1", "Lenovo", "" gives "PC1 · Lenovo".
            Dim details = String.Join(
                " ",
                {Manufacturer, Model}.Where(
                    Function(value) Not String.IsNullOrWhiteSpace(value)).Distinct(StringComparer.OrdinalIgnoreCase)
            )
            Return If(details.Length = 0,
                      name,
                      $"{name} · {details}")
        End Get
    End Property

    ''' <summary>
    ''' Null becomes empty, surrounding whitespace is trimmed first, and then every control
    ''' character is removed.
    ''' </summary>
    Private Shared Function Clean(value As String) As String
        Return (If(value, "")).Trim().
            Where(Function(ch) Not Char.IsControl(ch)).
            Aggregate(New StringBuilder(),
                      Function(builder, ch) builder.Append(ch)).ToString()
    End Function
End Class

''' <summary>
''' Obtiene una identidad estable para el equipo aunque Windows cambie o repita recursos locales.
''' El identificador de máquina se usa primero; las direcciones físicas no se usan para separar
''' proyectos, porque entre equipos idénticos con imagen duplicada pueden coincidir.
''' </summary>
Public Module LocalDeviceIdentity
    Private ReadOnly Gate As New Object()
    ''' <summary>
    ''' Keeps one snapshot per full data directory path, compared ignoring case. Entries are only
    ''' ever added, so each directory is probed at most once per process.
    ''' </summary>
    Private ReadOnly Snapshots As New Dictionary(Of String, LocalDeviceInfo)(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Property Current As LocalDeviceInfo
        Get
            ' Resolving to a full path lets relative and absolute spellings of the same directory
            ' share one cache entry.
            Dim key = Path.GetFullPath(LegacyEnvironment.DataDirectory)
            ' The whole read happens inside the lock, so concurrent first callers wait, possibly
            ' through the WMI timeout and the file-lock wait, instead of probing twice. If
            ' ReadSnapshot throws, nothing is cached and the next access retries.
            SyncLock Gate
                Dim snapshot As LocalDeviceInfo = Nothing
                If Snapshots.TryGetValue(key, snapshot) Then Return snapshot
                snapshot = ReadSnapshot(key)
                Snapshots.Add(key, snapshot)
                Return snapshot
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Genera la identidad técnica desde el identificador del sistema.
    ''' No depende de la dirección de disco, por lo que sobrevive a rutas y letras cambiantes.
    ''' </summary>
    Public Function IdFromMachineGuid(machineGuid As String) As String
        Dim value As Guid
        If Not Guid.TryParse(machineGuid, value) OrElse value = Guid.Empty Then
            Throw New ArgumentException("No se encuentra un identificador válido de Windows.", NameOf(machineGuid))
        End If
        ' Normalizing to lowercase hyphenated form makes braced, upper-case and bare spellings of
        ' one GUID hash alike. The result is "pc-" plus 64 hex digits, 67 characters, well within
        ' LocalDeviceInfo's 256 limit.
        Return "pc-" & Hash("PelbeTor.Legacy.Device.v1|windows|" & value.ToString("D").ToLowerInvariant())
    End Function

    Private Function ReadSnapshot(dataDirectory As String) As LocalDeviceInfo
        Dim id As String = Nothing

        ' Only access, I/O and argument failures are swallowed here; any other exception escapes
        ' ReadSnapshot.
        Try
            ' The 64-bit view is requested so a 32-bit process reads this key rather than its
            ' redirected counterpart.
            Using root = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64),
                  cryptography = root.OpenSubKey("SOFTWARE\Microsoft\Cryptography", writable:=False)
                If cryptography IsNot Nothing Then
                    Dim machineGuid = Convert.ToString(cryptography.GetValue("MachineGuid", Nothing), CultureInfo.InvariantCulture)
                    Dim value As Guid
                    ' The value is validated here so IdFromMachineGuid does not throw; a missing,
                    ' malformed or empty GUID leaves id unset and triggers the file fallback.
                    If Guid.TryParse(machineGuid, value) AndAlso value <> Guid.Empty Then
                        id = IdFromMachineGuid(machineGuid)
                    End If
                End If
            End Using
        Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse
                                   TypeOf ex Is SecurityException OrElse
                                   TypeOf ex Is IOException OrElse
                                   TypeOf ex Is ArgumentException
        End Try

        ' Solo se usa cuando el registro de Windows no está disponible: mantiene una identidad
        ' privada y reutilizable, sin revelarla ni tomarla del nombre de equipo o de las MAC.
        If id Is Nothing Then id = ReadInstallationIdentity(dataDirectory)

        Dim manufacturer = ""
        Dim model = ""
        Try
            ' The two-second timeout bounds the wait on WMI. On any of the caught failures,
            ' manufacturer and model stay empty.
            Dim options As New EnumerationOptions() With {
                .Timeout = TimeSpan.FromSeconds(2),
                .ReturnImmediately = False
            }
            Using searcher As New ManagementObjectSearcher("SELECT Manufacturer, Model FROM Win32_ComputerSystem")
                searcher.Options = options
                Using objects = searcher.Get()
                    ' Only the first row is read; its object is disposed and Exit For stops the
                    ' loop.
                    For Each obj As ManagementObject In objects
                        Using row = obj
                            manufacturer = Convert.ToString(row("Manufacturer"), CultureInfo.InvariantCulture)
                            model = Convert.ToString(row("Model"), CultureInfo.InvariantCulture)
                        End Using
                        Exit For
                    Next
                End Using
            End Using
        Catch ex As Exception When TypeOf ex Is ManagementException OrElse
                                   TypeOf ex Is UnauthorizedAccessException OrElse
                                   TypeOf ex Is COMException OrElse
                                   TypeOf ex Is SecurityException OrElse
                                   TypeOf ex Is InvalidOperationException OrElse
                                   TypeOf ex Is NotImplementedException
        End Try

        Dim addresses As New List(Of String)()
        Try
            For Each network In NetworkInterface.GetAllNetworkInterfaces()
                ' Only wired and Wi-Fi adapters are considered; every other interface type is
                ' skipped.
                If network.NetworkInterfaceType <> NetworkInterfaceType.Ethernet AndAlso
                   network.NetworkInterfaceType <> NetworkInterfaceType.Wireless80211 Then Continue For
                Try
                    Dim bytes = network.GetPhysicalAddress().GetAddressBytes()
                    ' Adapters with no address bytes or an all-zero address are ignored.
                    If bytes.Length = 0 OrElse bytes.All(Function(value) value = 0) Then Continue For
                    ' Bytes become upper-case, colon-separated hex, so bytes 00, 1A, 2B give
                    ' "00:1A:2B".
                    addresses.Add(String.Join(":", bytes.Select(Function(value) value.ToString("X2", CultureInfo.InvariantCulture))))
                Catch ex As NetworkInformationException
                End Try
            Next
        Catch ex As NetworkInformationException
        End Try

        ' The machine name is passed unchanged; the constructor cleans it with the other text
        ' fields.
        Return New LocalDeviceInfo(
            id,
            Environment.MachineName,
            manufacturer,
            model,
            addresses)
    End Function

    Private Function ReadInstallationIdentity(dataDirectory As String) As String
        ' The directory must exist before the identity file can be written.
        Directory.CreateDirectory(dataDirectory)
        Dim filename = Path.Combine(dataDirectory, "device-installation-id.txt")

        ' The named mutex serializes this check-then-create across processes, so two instances
        ' starting together end up sharing one GUID.
        Using locked_cfg As New DeviceWorkspaceFileLock(filename)
            Dim value As Guid
            If File.Exists(filename) Then
                ' An existing but unparsable or empty file is an error and is left in place,
                ' because regenerating it would change the device id.
                If Not Guid.TryParse(File.ReadAllText(filename, Encoding.UTF8).Trim(), value) OrElse
                   value = Guid.Empty Then
                    Throw New InvalidDataException(
                        "No se puede leer el identificador local del equipo. " &
                        "El archivo se ha conservado: " & filename)
                End If
            Else
                value = Guid.NewGuid()
                ' Writing to a uniquely named temporary file and then moving it means the final
                ' file only ever appears complete. File.Move fails if the target already exists.
                Dim temporaryFilename = filename & "." & Guid.NewGuid().ToString("N") & ".tmp"
                Try
                    File.WriteAllText(temporaryFilename,
                                      value.ToString("D"),
                                      New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False))
                    File.Move(temporaryFilename, filename)
                Finally
                    ' Removes the temporary file when the write or the move failed; after a
                    ' successful move the file no longer exists.
                    If File.Exists(temporaryFilename) Then File.Delete(temporaryFilename)
                End Try
            End If

            ' The "installation" tag keeps these ids distinct from machine-GUID ids even for an
            ' identical GUID.
            Return "pc-" & Hash("PelbeTor.Legacy.Device.v1|installation|" & value.ToString("D"))
        End Using
    End Function

    ''' <summary>
    ''' Returns the SHA-256 of the UTF-8 bytes as 64 lowercase hex digits, without dashes.
    ''' </summary>
    Friend Function Hash(value As String) As String
        Using sha = SHA256.Create()
            Return BitConverter.ToString(
                sha.ComputeHash(Encoding.UTF8.GetBytes(value))
            ).Replace("-", "").ToLowerInvariant()
        End Using
    End Function
End Module

''' <summary>
''' Cerrojo local para evitar que varias instancias de esta versión escriban a la vez
''' la misma carpeta técnica del equipo.
''' </summary>
Friend NotInheritable Class DeviceWorkspaceFileLock
    Implements IDisposable

    Private ReadOnly gate As Threading.Mutex
    Private acquired As Boolean

    Public Sub New(filename As String)
        ' The Local\ prefix scopes the mutex to the current session. Hashing the upper-cased full
        ' path yields one mutex per file, whatever the casing or relative spelling.
        gate = New Threading.Mutex(False, "Local\PelbeTorLegacyWorkspace-" &
                                   LocalDeviceIdentity.Hash(Path.GetFullPath(filename).ToUpperInvariant()))
        Try
            Try
                ' Waits up to ten seconds. An abandoned mutex still passes ownership to this
                ' thread, so it counts as acquired.
                acquired = gate.WaitOne(TimeSpan.FromSeconds(10))
            Catch ex As Threading.AbandonedMutexException
                acquired = True
            End Try
            If Not acquired Then
                Throw New IOException("Otra instancia está guardando la carpeta de este equipo. Vuelve a intentarlo.")
            End If
        Catch
            ' On any failure the handle is closed before rethrowing, since the caller's Using
            ' block never receives this object.
            gate.Dispose()
            Throw
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The flag is cleared before release so a second Dispose does not release again.
        ' ReleaseMutex must run on the thread that acquired the mutex.
        If acquired Then
            acquired = False
            gate.ReleaseMutex()
        End If
        gate.Dispose()
    End Sub
End Class

''' <summary>
''' Punto de entrada utilizado por los formularios de la aplicación antigua.
''' </summary>
Public Module DeviceWorkspaces
    ''' <summary>
    ''' A new repository is built on every call, so it uses the current data directory and the
    ''' identity cached for that directory.
    ''' </summary>
    Private Function Repository() As DeviceWorkspaceRepository
        Return New DeviceWorkspaceRepository(LegacyEnvironment.DataDirectory,
                                             LocalDeviceIdentity.Current)
    End Function
    Public ReadOnly Property StoreFilename As String
        Get
            Return Repository().StoreFilename
        End Get
    End Property

    Public Function LoadPaths() As DataTable
        Return Repository().LoadPaths()
    End Function
    Public Function AddPath(folder As String) As DataTable
        Return Repository().AddPath(folder)
    End Function

    Public Sub SavePaths(table As DataTable)
        Repository().SavePaths(table)
    End Sub

    Public Function ReadCurrent() As String
        Return Repository().ReadCurrent()
    End Function

    Public Sub SaveCurrent(folder As String)
        Repository().SaveCurrent(folder)
    End Sub
End Module
