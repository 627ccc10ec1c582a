' Stores one folder string per profile key in an XML file under LegacyEnvironment.DataDirectory,
' using a <workspaces> root with <current profile="key"> elements. ReadCurrent and SaveCurrent
' both reload the whole file under the same lock. SaveCurrent writes a temporary file and then
' swaps it in, keeping the previous file as .bak. RunIsolatedChecks exercises both against the
' real store path and restores the prior file and backup afterwards.
Imports System.IO
Imports System.Xml

Friend Module WorkspaceHistory
    ''' <summary>
    ''' Serialises reads and writes within this process only.
    ''' </summary>
    Private ReadOnly Gate As New Object()

    Private Function StorePath() As String
        Return Path.Combine(LegacyEnvironment.DataDirectory, "workspace-current.xml")
    End Function

    Private Function ReadDocument() As XmlDocument
        ' DTDs are prohibited and resolvers are cleared, so loading never fetches external
        ' resources.
        Dim document = New XmlDocument With {.XmlResolver = Nothing}
        If File.Exists(StorePath()) Then
            Try
                Using reader = XmlReader.Create(StorePath(), New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit,
                                                                                         .XmlResolver = Nothing})
                    document.Load(reader)
                End Using
                ' A file with another root element, or one that fails to parse, is treated as
                ' empty; only XmlException is caught, so I/O errors still propagate.
                If document.DocumentElement IsNot Nothing AndAlso document.DocumentElement.Name = "workspaces" Then Return document
            Catch ex As XmlException
            End Try
        End If
        ' Partial content is discarded and a fresh root is built, which a later save writes over
        ' the unreadable file.
        document.RemoveAll()
        document.AppendChild(document.CreateElement("workspaces"))
        Return document
    End Function

    Friend Function ReadCurrent(ByVal profileKey As String) As String
        SyncLock Gate
            Dim xmlDoc = ReadDocument()
            For Each node As XmlElement In xmlDoc.DocumentElement.SelectNodes("current")
                ' The first matching element wins; Nothing is returned when no element matches.
                If node.GetAttribute("profile") = profileKey Then Return node.InnerText
            Next
        End SyncLock
        Return Nothing
    End Function

    Friend Sub SaveCurrent(ByVal profileKey As String, ByVal folder As String)
        ' Blank keys or folders are ignored without any error.
        If String.IsNullOrWhiteSpace(profileKey) OrElse String.IsNullOrWhiteSpace(folder) Then Exit Sub
        SyncLock Gate
            Dim xmlDoc = ReadDocument()
            Dim current As XmlElement = Nothing
            For Each node As XmlElement In xmlDoc.DocumentElement.SelectNodes("current")
                ' If several elements share a key, the last one found is the one updated.
                If node.GetAttribute("profile") = profileKey Then current = node
            Next
            If current Is Nothing Then
                current = xmlDoc.CreateElement("current")
                current.SetAttribute("profile", profileKey)
                xmlDoc.DocumentElement.AppendChild(current)
            End If
            current.InnerText = folder
            ' The temporary file sits beside the store; Replace keeps the prior content as .bak,
            ' overwriting the backup on every save.
            Dim temporaryPath = StorePath() & "." & Guid.NewGuid().ToString("N") & ".tmp"
            xmlDoc.Save(temporaryPath)
            If File.Exists(StorePath()) Then
                File.Replace(temporaryPath, StorePath(), StorePath() & ".bak", True)
            Else
                ' On the first save there is nothing to replace, so the temporary file is simply
                ' renamed.
                File.Move(temporaryPath, StorePath())
            End If
        End SyncLock
    End Sub

    Public Function RunIsolatedChecks(ByVal outputDirectory As String) As Object
        ' The data directory must lie under the parent of outputDirectory; for example, output
        ' C:\run\out requires data under C:\run\, and otherwise the method throws before touching
        ' any file.
        Dim workingDirectory = Path.GetDirectoryName(Path.GetFullPath(outputDirectory)).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        If Not Path.GetFullPath(LegacyEnvironment.DataDirectory).StartsWith(workingDirectory, StringComparison.OrdinalIgnoreCase) Then _
            Throw New InvalidOperationException("La prueba de rutas necesita un perfil aislado.")
        Directory.CreateDirectory(outputDirectory)
        ' Byte snapshots of the store and its backup are taken so the Finally block can restore
        ' both.
        Dim originalContent = If(File.Exists(StorePath()), File.ReadAllBytes(StorePath()), Nothing)
        Dim originalBackup = If(File.Exists(StorePath() & ".bak"), File.ReadAllBytes(StorePath() & ".bak"), Nothing)
        Dim checks = 0
        Try
            If File.Exists(StorePath()) Then File.Delete(StorePath())
            SaveCurrent("local:1", "C:\local-fixture")
            If ReadCurrent("cloud:service-a:1") IsNot Nothing Then Throw New InvalidOperationException("La cuenta de nube ha recibido la carpeta del perfil local.")
            checks += 1
            SaveCurrent("cloud:service-a:1", "C:\user-a-fixture")
            SaveCurrent("cloud:service-a:2", "C:\user-b-fixture")
            If ReadCurrent("cloud:service-a:1") <> "C:\user-a-fixture" OrElse ReadCurrent("cloud:service-a:2") <> "C:\user-b-fixture" Then _
                Throw New InvalidOperationException("Las carpetas se han mezclado entre cuentas.")
            checks += 1
            If ReadCurrent("cloud:service-b:1") IsNot Nothing Then Throw New InvalidOperationException("La carpeta se ha mezclado entre servicios distintos.")
            checks += 1
            SaveCurrent("cloud:service-a:1", "C:\user-a-next-fixture")
            If ReadCurrent("cloud:service-a:1") <> "C:\user-a-next-fixture" OrElse ReadCurrent("cloud:service-a:2") <> "C:\user-b-fixture" OrElse
                ReadCurrent("local:1") <> "C:\local-fixture" Then Throw New InvalidOperationException("Actualizar una carpeta ha modificado otra cuenta.")
            checks += 1
            ' checks is 4 on success; any failed check throws instead of returning a result.
            Return New With {.name = "Current working folder is persisted per service and user", .passed = True, .checks = checks,
                             .synthetic = True, .networkUsed = False}
        Finally
            ' A store that did not exist before is deleted again; otherwise its original bytes are
            ' written back.
            If originalContent Is Nothing Then
                If File.Exists(StorePath()) Then File.Delete(StorePath())
            Else
                File.WriteAllBytes(StorePath(), originalContent)
            End If
            If originalBackup Is Nothing Then
                If File.Exists(StorePath() & ".bak") Then File.Delete(StorePath() & ".bak")
            Else
                File.WriteAllBytes(StorePath() & ".bak", originalBackup)
            End If
        End Try
    End Function
End Module
