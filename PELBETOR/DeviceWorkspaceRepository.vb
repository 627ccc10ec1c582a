' Keeps, for each device, a list of absolute folder paths and one current folder, all in a single
' XML file under the data directory, with one device element per device id. Each public operation
' holds a DeviceWorkspaceFileLock on that file while it reads and validates the whole document,
' finds or creates this device's profile and, when it writes, saves through a byte-hash check and
' a temp-file replace. Tables handed out carry the device id and a hash of the paths element, and
' SavePaths requires both to match before it rewrites the list. The first profile ever created
' also imports the older local list files.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

''' <summary>
''' Almacén por equipo de las carpetas de trabajo que piden y abren los usuarios.
''' </summary>
Public NotInheritable Class DeviceWorkspaceRepository
    ''' <summary>
    ''' Resolved to an absolute path once, in the constructor, so the store file and legacy file
    ''' locations stay the same even if the process working directory changes later.
    ''' </summary>
    Private ReadOnly dataDirectoryRoot As String
    ''' <summary>
    ''' Its Id selects this device's profile in the shared file; its other values are only written
    ''' as descriptive attributes and mac elements.
    ''' </summary>
    Private ReadOnly device As LocalDeviceInfo

    Public Sub New(dataDirectory As String, currentDevice As LocalDeviceInfo)
        If String.IsNullOrWhiteSpace(dataDirectory) Then Throw New ArgumentException("Falta la carpeta local de preferencias.", "dataDirectory")
        If currentDevice Is Nothing Then Throw New ArgumentNullException("currentDevice")
        dataDirectoryRoot = Path.GetFullPath(dataDirectory)
        device = currentDevice
    End Sub

    ''' <summary>
    ''' One file is shared by every device that uses this data directory; each device only reads and
    ''' writes the device element whose id matches its own.
    ''' </summary>
    Public ReadOnly Property StoreFilename As String
        Get
            Return Path.Combine(dataDirectoryRoot, "device-workspaces.xml")
        End Get
    End Property

    ''' <summary>
    ''' Read-only: a profile created here by FindOrCreateProfile, including any imported legacy
    ''' paths, lives only in this in-memory document and is not written to disk.
    ''' </summary>
    Public Function LoadPaths() As DataTable
        Using FileLock As New DeviceWorkspaceFileLock(StoreFilename)
            Dim ExpectedHash As String = Nothing
            Dim Document As XmlDocument = ReadDocument(ExpectedHash)
            Return ToTable(FindOrCreateProfile(Document))
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing both when the current element is missing and when it holds only whitespace,
    ''' so callers never get an empty string.
    ''' </summary>
    Public Function ReadCurrent() As String
        Using FileLock As New DeviceWorkspaceFileLock(StoreFilename)
            Dim ExpectedHash As String = Nothing
            Dim Document As XmlDocument = ReadDocument(ExpectedHash)
            Dim Current As XmlElement = DirectCast(FindOrCreateProfile(Document).SelectSingleNode("current"), XmlElement)
            Return If(Current Is Nothing OrElse String.IsNullOrWhiteSpace(Current.InnerText), Nothing, Current.InnerText)
        End Using
    End Function

    Public Function AddPath(folder As String) As DataTable
        ' Normalizing before taking the lock means a blank or relative folder throws
        ' ArgumentException without touching the store.
        Dim NormalizedFolder As String = NormalizePath(folder)
        Using FileLock As New DeviceWorkspaceFileLock(StoreFilename)
            Dim ExpectedHash As String = Nothing
            Dim Document As XmlDocument = ReadDocument(ExpectedHash)
            Dim Profile As XmlElement = FindOrCreateProfile(Document)
            ' Adding a folder that is already listed, ignoring case, writes nothing and returns
            ' the list as it is; only a new folder must exist (a case-sensitive file system would
            ' not find the listed folder under another case).
            If FindPath(Profile, NormalizedFolder) Is Nothing Then
                If Not Directory.Exists(NormalizedFolder) Then Throw New DirectoryNotFoundException("No existe la carpeta de trabajo: " & NormalizedFolder)
                AppendPath(Profile, NormalizedFolder, DateTime.Now)
                ' The first folder added to a profile with no current folder also becomes current,
                ' so an empty list gains a current folder as soon as it gets its first entry.
                If String.IsNullOrWhiteSpace(CurrentText(Profile)) Then SetCurrent(Profile, NormalizedFolder)
                UpdateDeviceMetadata(Profile)
                ' ExpectedHash is Nothing when the file did not exist at read time, which lets
                ' SaveDocument create the file for the first time.
                SaveDocument(Document, ExpectedHash)
            End If
            Return ToTable(Profile)
        End Using
    End Function

    Public Sub SaveCurrent(folder As String)
        ' Unlike AddPath, this does not check that the folder exists; an unlisted folder is
        ' appended with the next free id and made current.
        Dim NormalizedFolder As String = NormalizePath(folder)
        Using FileLock As New DeviceWorkspaceFileLock(StoreFilename)
            Dim ExpectedHash As String = Nothing
            Dim Document As XmlDocument = ReadDocument(ExpectedHash)
            Dim Profile As XmlElement = FindOrCreateProfile(Document)
            Dim Path As XmlElement = FindPath(Profile, NormalizedFolder)
            If Path Is Nothing Then Path = AppendPath(Profile, NormalizedFolder, DateTime.Now)
            ' Uses the stored text of the matched element rather than the argument, so the current
            ' folder keeps the listed casing. Example: with "C:\Work" listed, passing "c:\work"
            ' stores "C:\Work" as current.
            SetCurrent(Profile, Path.InnerText)
            UpdateDeviceMetadata(Profile)
            SaveDocument(Document, ExpectedHash)
        End Using
    End Sub

    Public Sub SavePaths(table As DataTable)
        If table Is Nothing Then Throw New ArgumentNullException("table")
        ' The table must come from ToTable for this same device; a table built elsewhere has no
        ' deviceId property and fails this ordinal comparison.
        If Not String.Equals(Convert.ToString(table.ExtendedProperties("deviceId"), CultureInfo.InvariantCulture), device.Id, StringComparison.Ordinal) Then
            Throw New InvalidOperationException("Esta lista de carpetas pertenece a otro equipo o no procede del gestor local.")
        End If
        Dim ListPathsVersion As String = Convert.ToString(table.ExtendedProperties("devicePathsVersion"), CultureInfo.InvariantCulture)
        If String.IsNullOrWhiteSpace(ListPathsVersion) Then Throw New InvalidOperationException("Vuelve a cargar las carpetas antes de guardar los cambios.")

        ' Validation runs before the lock, so a repeated folder, a bad path or a non-positive id
        ' throws without reading or writing the store.
        Dim CleanTable As DataTable = NormalizeTable(table)
        Using FileLock As New DeviceWorkspaceFileLock(StoreFilename)
            Dim ExpectedHash As String = Nothing
            Dim Document As XmlDocument = ReadDocument(ExpectedHash)
            Dim Profile As XmlElement = FindOrCreateProfile(Document)
            ' Optimistic check: the hash taken when the table was loaded must equal the hash of
            ' the paths element now. Any save by another instance in between changes it and
            ' rejects this save.
            If Not String.Equals(ListPathsVersion, PathsVersion(Profile), StringComparison.Ordinal) Then
                Throw New InvalidOperationException("Otra instancia ha cambiado las carpetas de este equipo. Vuelve a cargarlas antes de guardar; tus cambios no se han confirmado.")
            End If

            Dim PreviouslyCurrentPath As XmlElement = FindPath(Profile, CurrentText(Profile))
            ' The current folder is followed by row id, not by text, so it survives a row whose
            ' folder was edited; if that row was removed, the first remaining path becomes
            ' current.
            Dim PreviouslyCurrentPathId As String = If(PreviouslyCurrentPath Is Nothing, Nothing, PreviouslyCurrentPath.GetAttribute("id"))
            ' RemoveAll drops every child path (and any attributes) of the paths element; the
            ' table is then the whole new list, in table order.
            DirectCast(Profile.SelectSingleNode("paths"), XmlElement).RemoveAll()
            For Each Row As DataRow In CleanTable.Rows
                ' Rows keep the ids they carry, so ids already stored stay stable across saves;
                ' ids are unique because CleanTable has a primary key on id_pathtrabajo.
                AppendPath(Profile, Convert.ToString(Row("camino"), CultureInfo.InvariantCulture), DirectCast(Row("fecha"), DateTime), Convert.ToInt32(Row("id_pathtrabajo"), CultureInfo.InvariantCulture))
            Next
            Dim CurrentPath As XmlElement = Nothing
            For Each Path As XmlElement In Profile.SelectNodes("paths/path")
                If Path.GetAttribute("id") = PreviouslyCurrentPathId Then
                    CurrentPath = Path
                End If
            Next
            If CurrentPath Is Nothing Then CurrentPath = TryCast(Profile.SelectSingleNode("paths/path"), XmlElement)
            ' An empty table leaves no path, and SetCurrent turns Nothing into an empty current
            ' element.
            SetCurrent(Profile, If(CurrentPath Is Nothing, Nothing, CurrentPath.InnerText))
            UpdateDeviceMetadata(Profile)
            SaveDocument(Document, ExpectedHash)
            ' Marking the caller's table unchanged and giving it the new version lets the same
            ' table be edited and saved again without reloading.
            table.AcceptChanges()
            table.ExtendedProperties("devicePathsVersion") = PathsVersion(Profile)
        End Using
    End Sub

    ''' <summary>
    ''' On return, expectedHash holds the SHA-256 of the exact bytes parsed, or Nothing when the
    ''' file does not exist; SaveDocument relies on that distinction.
    ''' </summary>
    Private Function ReadDocument(ByRef expectedHash As String) As XmlDocument
        expectedHash = Nothing
        Dim Document As New XmlDocument() With {.XmlResolver = Nothing}
        ' A missing file yields an empty version "1" root that passes the same checks a read file
        ' must pass; nothing is written until a save.
        If Not File.Exists(StoreFilename) Then
            Dim Root As XmlElement = Document.CreateElement("deviceWorkspaces")
            Root.SetAttribute("version", "1")
            Document.AppendChild(Root)
            Return Document
        End If

        Try
            Dim Bytes As Byte() = File.ReadAllBytes(StoreFilename)
            ' The file is read once into memory and parsed from those bytes, so the hash and the
            ' parsed content describe the same snapshot.
            expectedHash = HashBytes(Bytes)
            Using Stream As New MemoryStream(Bytes)
                Using Reader As XmlReader = XmlReader.Create(Stream, SafeXmlSettings())
                    Document.Load(Reader)
                End Using
            End Using
            If Document.DocumentElement Is Nothing OrElse
               Document.DocumentElement.Name <> "deviceWorkspaces" OrElse
               Document.DocumentElement.NamespaceURI <> "" OrElse
               Document.DocumentElement.GetAttribute("version") <> "1" Then
                Throw New InvalidDataException("El formato de preferencias del equipo no es compatible.")
            End If
            ' Only element children are checked; comments and whitespace between device elements
            ' are allowed.
            For Each Child As XmlNode In Document.DocumentElement.ChildNodes
                If Child.NodeType = XmlNodeType.Element AndAlso (Child.Name <> "device" OrElse Child.NamespaceURI <> "") Then Throw New InvalidDataException("La estructura de equipos no es válida.")
            Next
            Dim DeviceIds As New HashSet(Of String)(StringComparer.Ordinal)
            For Each Profile As XmlElement In Document.DocumentElement.SelectNodes("device")
                If String.IsNullOrWhiteSpace(Profile.GetAttribute("id")) OrElse Not DeviceIds.Add(Profile.GetAttribute("id")) Then Throw New InvalidDataException("Hay identificadores de equipo repetidos o vacíos.")
                ' Validation here is what makes the later Integer.Parse and XmlConvert calls in
                ' ToTable and AppendPath succeed on any loaded profile.
                ValidateProfile(Profile)
            Next
            Return Document
        Catch ex As Exception When TypeOf ex Is XmlException OrElse TypeOf ex Is InvalidDataException OrElse
            TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is OverflowException
            Throw New InvalidDataException("No se pueden leer las carpetas de este equipo. El archivo y su copia se han conservado: " & StoreFilename, ex)
        End Try
    End Function

    Private Function FindOrCreateProfile(document As XmlDocument) As XmlElement
        For Each Profile As XmlElement In document.DocumentElement.SelectNodes("device")
            ' Device ids are matched ordinally, so ids differing only in case are different
            ' profiles.
            If String.Equals(Profile.GetAttribute("id"), device.Id, StringComparison.Ordinal) Then Return Profile
        Next
        ' Counted before the new profile is appended: legacy files are imported only when the
        ' document had no device element at all.
        Dim FirstProfile As Boolean = document.DocumentElement.SelectNodes("device").Count = 0
        Dim NewProfile As XmlElement = document.CreateElement("device")
        NewProfile.SetAttribute("id", device.Id)
        NewProfile.AppendChild(document.CreateElement("paths"))
        NewProfile.AppendChild(document.CreateElement("current"))
        document.DocumentElement.AppendChild(NewProfile)
        UpdateDeviceMetadata(NewProfile)
        If FirstProfile Then ImportLegacyLocalPaths(NewProfile)
        Return NewProfile
    End Function

    ''' <summary>
    ''' Imports the older workspace-paths.xml rows (user 1 only) and the workspace-current.xml entry
    ''' for profile "local:1" into a fresh profile. Any read or format failure aborts the whole
    ''' operation instead of yielding a partial list.
    ''' </summary>
    Private Sub ImportLegacyLocalPaths(profile As XmlElement)
        Dim PathsFile As String = Path.Combine(dataDirectoryRoot, "workspace-paths.xml")
        Try
            If File.Exists(PathsFile) Then
                Using DataSet As New DataSet("PelbeTorLegacy")
                    Dim TempTable As DataTable = CreateTable()
                    DataSet.Tables.Add(TempTable)
                    Using Reader As XmlReader = XmlReader.Create(PathsFile, SafeXmlSettings())
                        ' IgnoreSchema reads only into the columns CreateTable defined; other
                        ' elements in the old file are skipped.
                        DataSet.ReadXml(Reader, XmlReadMode.IgnoreSchema)
                    End Using
                    For Each Row As DataRow In TempTable.Rows
                        ' A missing id_usuario is DBNull, which Convert.ToInt32 rejects with
                        ' InvalidCastException, caught below.
                        If Convert.ToInt32(Row("id_usuario"), CultureInfo.InvariantCulture) <> 1 Then Continue For
                        Dim FolderPath As String = NormalizePath(Convert.ToString(Row("camino"), CultureInfo.InvariantCulture))
                        ' Duplicates, ignoring case, are skipped, and old rows without a date take
                        ' the file's last write time in UTC.
                        If FindPath(profile, FolderPath) Is Nothing Then AppendPath(profile, FolderPath, If(Row.IsNull("fecha"), File.GetLastWriteTimeUtc(PathsFile), DirectCast(Row("fecha"), DateTime)))
                    Next
                End Using
            End If

            Dim CurrentFile As String = Path.Combine(dataDirectoryRoot, "workspace-current.xml")
            If File.Exists(CurrentFile) Then
                Dim OldDocument As New XmlDocument() With {.XmlResolver = Nothing}
                Using Reader As XmlReader = XmlReader.Create(CurrentFile, SafeXmlSettings())
                    OldDocument.Load(Reader)
                End Using
                If OldDocument.DocumentElement Is Nothing OrElse OldDocument.DocumentElement.Name <> "workspaces" Then Throw New InvalidDataException("La lista anterior de carpetas actuales no es válida.")
                For Each OldCurrent As XmlElement In OldDocument.DocumentElement.SelectNodes("current")
                    ' Only the first entry for "local:1" with text is used; if its folder was not
                    ' in the old list it is appended first so the current folder is always listed.
                    If OldCurrent.GetAttribute("profile") = "local:1" AndAlso Not String.IsNullOrWhiteSpace(OldCurrent.InnerText) Then
                        Dim OldPath As String = NormalizePath(OldCurrent.InnerText)
                        If FindPath(profile, OldPath) Is Nothing Then AppendPath(profile, OldPath, File.GetLastWriteTimeUtc(CurrentFile))
                        SetCurrent(profile, OldPath)
                        Exit For
                    End If
                Next
            End If

            ' When no old current folder was found, the first imported path becomes current,
            ' keeping the same rule AddPath follows.
            If String.IsNullOrWhiteSpace(CurrentText(profile)) Then
                Dim FirstPath As XmlElement = TryCast(profile.SelectSingleNode("paths/path"), XmlElement)
                If FirstPath IsNot Nothing Then SetCurrent(profile, FirstPath.InnerText)
            End If
        Catch ex As Exception When TypeOf ex Is XmlException OrElse TypeOf ex Is DataException OrElse
             TypeOf ex Is InvalidDataException OrElse TypeOf ex Is ArgumentException OrElse
             TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException
            Throw New InvalidDataException("No se ha podido recuperar la lista local anterior. Los archivos originales se han conservado.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Every row gets user id 1. AcceptChanges makes all rows Unchanged, so later edits by the
    ''' caller show up as Added, Modified or Deleted.
    ''' </summary>
    Private Function ToTable(profile As XmlElement) As DataTable
        Dim Table As DataTable = CreateTable()
        For Each Path As XmlElement In profile.SelectNodes("paths/path")
            Table.Rows.Add(Integer.Parse(Path.GetAttribute("id"), CultureInfo.InvariantCulture), 1, Path.InnerText, XmlConvert.ToDateTime(Path.GetAttribute("date"), XmlDateTimeSerializationMode.RoundtripKind))
        Next
        Table.AcceptChanges()
        Table.ExtendedProperties("deviceId") = device.Id
        ' This hash is what SavePaths later compares against the stored paths to detect a
        ' concurrent change.
        Table.ExtendedProperties("devicePathsVersion") = PathsVersion(profile)
        Return Table
    End Function

    ''' <summary>
    ''' Shared by ToTable, NormalizeTable and the legacy import so all three have the same column
    ''' names and types.
    ''' </summary>
    Private Shared Function CreateTable() As DataTable
        Dim Table As New DataTable("df_pathtrabajo")
        Dim IdColumn = Table.Columns.Add("id_pathtrabajo", GetType(Integer))
        IdColumn.AutoIncrement = True
        IdColumn.AutoIncrementSeed = 1
        IdColumn.AutoIncrementStep = 1
        Table.Columns.Add("id_usuario", GetType(Integer)).DefaultValue = 1
        Table.Columns.Add("camino", GetType(String))
        Table.Columns.Add("fecha", GetType(DateTime))
        ' The primary key makes Rows.Add throw ConstraintException on a repeated id, which is how
        ' duplicate ids in a saved table are rejected.
        Table.PrimaryKey = New DataColumn() {IdColumn}
        Return Table
    End Function

    ''' <summary>
    ''' Builds a fresh table from the caller's rows, skipping deleted ones, whose values cannot be
    ''' read. Folders are normalized and compared ignoring case. Example: "C:\Work\" and "c:\work"
    ''' both normalize to the same folder ignoring case, so the second one throws.
    ''' </summary>
    Private Shared Function NormalizeTable(table As DataTable) As DataTable
        Dim CleanTable As DataTable = CreateTable()
        Dim Paths As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each Row As DataRow In table.Rows
            If Row.RowState = DataRowState.Deleted Then Continue For
            Dim FolderPath As String = NormalizePath(Convert.ToString(Row("camino"), CultureInfo.InvariantCulture))
            If Not Paths.Add(FolderPath) Then Throw New ArgumentException("La lista contiene una carpeta repetida: " & FolderPath)
            Dim PathId As Integer = Convert.ToInt32(Row("id_pathtrabajo"), CultureInfo.InvariantCulture)
            If PathId <= 0 Then Throw New ArgumentException("El identificador de una carpeta no es válido.")
            ' A row with no date is stamped with the local time of this save.
            CleanTable.Rows.Add(PathId, 1, FolderPath, If(Row.IsNull("fecha"), DateTime.Now, DirectCast(Row("fecha"), DateTime)))
        Next
        Return CleanTable
    End Function

    ''' <summary>
    ''' Example on Windows: " C:\Work\Sub\..\ " trims, resolves to "C:\Work\" and loses its trailing
    ''' separator, giving "C:\Work". A drive root "C:\" keeps its separator because it is no longer
    ''' than its root.
    ''' </summary>
    Private Shared Function NormalizePath(folder As String) As String
        If String.IsNullOrWhiteSpace(folder) Then Throw New ArgumentException("Selecciona una carpeta de trabajo.", "folder")
        Dim Value As String = folder.Trim()
        ' Only "X:\" or "X:/" drive roots, UNC paths and, on Linux, "/" roots are accepted. "C:folder" and relative
        ' paths are rejected before GetFullPath could resolve them against the working directory.
        Dim HasDriveRoot As Boolean = Value.Length >= 3 AndAlso Char.IsLetter(Value(0)) AndAlso Value(1) = ":"c AndAlso
            (Value(2) = Path.DirectorySeparatorChar OrElse Value(2) = Path.AltDirectorySeparatorChar)
        Dim HasUncRoot As Boolean = Value.StartsWith("\\", StringComparison.Ordinal) OrElse Value.StartsWith("//", StringComparison.Ordinal)
        Dim HasUnixRoot As Boolean = Path.DirectorySeparatorChar = "/"c AndAlso Value.StartsWith("/", StringComparison.Ordinal)
        If Not HasDriveRoot AndAlso Not HasUncRoot AndAlso Not HasUnixRoot Then Throw New ArgumentException("La carpeta de trabajo debe ser una ruta absoluta.", "folder")
        Dim NormalizedPath As String = Path.GetFullPath(Value)
        Dim RootPath As String = Path.GetPathRoot(NormalizedPath)
        If NormalizedPath.Length <= RootPath.Length Then Return NormalizedPath
        Return NormalizedPath.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Matching ignores case, and a blank folder never matches, so a profile with an empty current
    ''' element has no current path.
    ''' </summary>
    Private Shared Function FindPath(profile As XmlElement, folder As String) As XmlElement
        If String.IsNullOrWhiteSpace(folder) Then Return Nothing
        For Each Path As XmlElement In profile.SelectNodes("paths/path")
            If String.Equals(Path.InnerText, folder, StringComparison.OrdinalIgnoreCase) Then Return Path
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' An id of 0 asks for the next free id: one more than the largest stored. Example: ids 1 and 4
    ''' give 5; an empty list gives 1.
    ''' </summary>
    Private Shared Function AppendPath(profile As XmlElement, folder As String, dateValue As DateTime, Optional id As Integer = 0) As XmlElement
        If id = 0 Then
            For Each Path As XmlElement In profile.SelectNodes("paths/path")
                id = Math.Max(id, Integer.Parse(Path.GetAttribute("id"), CultureInfo.InvariantCulture))
            Next
            id += 1
        End If
        Dim NewPath As XmlElement = profile.OwnerDocument.CreateElement("path")
        NewPath.SetAttribute("id", id.ToString(CultureInfo.InvariantCulture))
        ' RoundtripKind keeps the DateTime kind, so UTC dates are written with "Z" and local dates
        ' with their offset.
        NewPath.SetAttribute("date", XmlConvert.ToString(dateValue, XmlDateTimeSerializationMode.RoundtripKind))
        NewPath.InnerText = folder
        profile.SelectSingleNode("paths").AppendChild(NewPath)
        Return NewPath
    End Function

    Private Shared Function CurrentText(profile As XmlElement) As String
        Dim CurrentElement As XmlElement = TryCast(profile.SelectSingleNode("current"), XmlElement)
        Return If(CurrentElement Is Nothing, Nothing, CurrentElement.InnerText)
    End Function

    ''' <summary>
    ''' Nothing is stored as an empty element, and a missing current element is recreated so the
    ''' profile keeps exactly one.
    ''' </summary>
    Private Shared Sub SetCurrent(profile As XmlElement, folder As String)
        Dim CurrentElement As XmlElement = TryCast(profile.SelectSingleNode("current"), XmlElement)
        If CurrentElement Is Nothing Then
            CurrentElement = profile.OwnerDocument.CreateElement("current")
            profile.AppendChild(CurrentElement)
        End If
        CurrentElement.InnerText = If(folder, "")
    End Sub

    ''' <summary>
    ''' Rewrites the descriptive attributes and replaces the whole mac list on every save, so the
    ''' file reflects the device as it was at the last save.
    ''' </summary>
    Private Sub UpdateDeviceMetadata(profile As XmlElement)
        profile.SetAttribute("computerName", device.ComputerName)
        profile.SetAttribute("manufacturer", device.Manufacturer)
        profile.SetAttribute("model", device.Model)
        Dim MacContainer As XmlElement = TryCast(profile.SelectSingleNode("macAddresses"), XmlElement)
        If MacContainer Is Nothing Then
            MacContainer = profile.OwnerDocument.CreateElement("macAddresses")
            profile.AppendChild(MacContainer)
        End If
        MacContainer.RemoveAll()
        For Each MacAddress As String In device.MacAddresses
            Dim MacElement As XmlElement = profile.OwnerDocument.CreateElement("mac")
            MacElement.InnerText = MacAddress
            MacContainer.AppendChild(MacElement)
        Next
    End Sub

    ''' <summary>
    ''' The version is the hash of the whole serialized paths element, so it covers ids, dates,
    ''' folder text and order together.
    ''' </summary>
    Private Shared Function PathsVersion(profile As XmlElement) As String
        Return LocalDeviceIdentity.Hash(profile.SelectSingleNode("paths").OuterXml)
    End Function

    ''' <summary>
    ''' Requires exactly one paths and one current element, positive unique ids, folders already in
    ''' normalized form and unique ignoring case, dates that parse, and a current folder that is
    ''' either empty or listed. Example: a stored "C:\Work\" fails, because it normalizes to
    ''' "C:\Work".
    ''' </summary>
    Private Shared Sub ValidateProfile(profile As XmlElement)
        If profile.SelectNodes("paths").Count <> 1 OrElse profile.SelectNodes("current").Count <> 1 Then
            Throw New InvalidDataException("La estructura de carpetas del equipo no es válida.")
        End If
        Dim PathIds As New HashSet(Of Integer)()
        Dim Paths As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each Path As XmlElement In profile.SelectNodes("paths/path")
            Dim PathId As Integer = Integer.Parse(Path.GetAttribute("id"), CultureInfo.InvariantCulture)
            If PathId <= 0 OrElse Not PathIds.Add(PathId) Then Throw New InvalidDataException("La lista contiene identificadores de carpeta repetidos o inválidos.")
            Dim CleanPath As String = NormalizePath(Path.InnerText)
            If CleanPath <> Path.InnerText OrElse Not Paths.Add(CleanPath) Then
                Throw New InvalidDataException("La lista contiene rutas repetidas o inválidas.")
            End If
            XmlConvert.ToDateTime(Path.GetAttribute("date"), XmlDateTimeSerializationMode.RoundtripKind)
        Next
        Dim CurrentFolder As String = CurrentText(profile)
        If Not String.IsNullOrWhiteSpace(CurrentFolder) AndAlso FindPath(profile, CurrentFolder) Is Nothing Then
            Throw New InvalidDataException("La carpeta actual no está registrada para ese equipo.")
        End If
    End Sub

    ''' <summary>
    ''' Compares the file now on disk with the hash from ReadDocument: a changed file, a file that
    ''' vanished, or one that appeared since the read all cancel the save.
    ''' </summary>
    Private Sub SaveDocument(document As XmlDocument, expectedHash As String)
        If File.Exists(StoreFilename) Then
            If expectedHash Is Nothing OrElse Not String.Equals(HashBytes(File.ReadAllBytes(StoreFilename)), expectedHash, StringComparison.Ordinal) Then
                Throw New IOException("El archivo de carpetas ha cambiado. Vuelve a cargarlo antes de guardar.")
            End If
        ElseIf expectedHash IsNot Nothing Then
            Throw New IOException("El archivo de carpetas ya no está disponible. Los cambios no se han guardado.")
        End If

        Directory.CreateDirectory(dataDirectoryRoot)
        ' A GUID in the name keeps concurrent temp files apart, and FileMode.CreateNew refuses to
        ' overwrite an existing file.
        Dim TempFile As String = StoreFilename & "." & Guid.NewGuid().ToString("N") & ".tmp"
        Try
            Using Stream As New FileStream(TempFile, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                Dim Settings As New XmlWriterSettings() With {
                    .Encoding = New UTF8Encoding(False),
                    .Indent = True,
                    .CloseOutput = False
                }
                Using Writer As XmlWriter = XmlWriter.Create(Stream, Settings)
                    document.Save(Writer)
                    Writer.Flush()
                End Using
                ' Flushes to disk before the swap, so the replace never installs a partly written
                ' file.
                Stream.Flush(True)
            End Using
            If File.Exists(StoreFilename) Then
                ' The previous store is kept as a .bak copy, which the read error message refers
                ' to.
                File.Replace(TempFile, StoreFilename, StoreFilename & ".bak", True)
            Else
                File.Move(TempFile, StoreFilename)
            End If
        Finally
            ' Removes the temp file if writing, Replace or Move failed; after a successful swap it
            ' no longer exists.
            If File.Exists(TempFile) Then File.Delete(TempFile)
        End Try
    End Sub

    ''' <summary>
    ''' DTDs are refused, no external resources are resolved and documents are capped at 4,194,304
    ''' characters; every XML read in this class uses these settings.
    ''' </summary>
    Private Shared Function SafeXmlSettings() As XmlReaderSettings
        Return New XmlReaderSettings() With {
            .DtdProcessing = System.Xml.DtdProcessing.Prohibit,
            .XmlResolver = Nothing,
            .MaxCharactersInDocument = 4194304
        }
    End Function

    ''' <summary>
    ''' Returns the SHA-256 as 64 lowercase hex characters, compared ordinally in SaveDocument.
    ''' </summary>
    Private Shared Function HashBytes(bytes As Byte()) As String
        Using Sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(Sha.ComputeHash(bytes)).Replace("-", "").ToLowerInvariant()
        End Using
    End Function
End Class
