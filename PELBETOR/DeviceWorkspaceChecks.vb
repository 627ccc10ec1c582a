' Runs an end-to-end check of the per-device working-folder store against a throwaway profile
' folder, using two synthetic device identities. The checks cover first use, deduplication,
' recreation, metadata changes, isolation between devices, edits, offline folders, rejected
' writes, stale tables, legacy XML migration and corruption. Each step goes through the production
' DeviceWorkspaceRepository, then confirms the outcome through a fresh instance or a SHA-256
' digest of the store file. Verify throws on the first failed expectation, so the steps must run
' in order. Later steps depend on the store contents left by earlier ones. A JSON summary is
' written only after every check passes.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Xml

Public Module DeviceWorkspaceChecks
	Public Function Run(outputDirectory As String) As Object
		outputDirectory = Path.GetFullPath(outputDirectory)
		Dim isolatedRootPath = Path.GetFullPath(LegacyEnvironment.DataDirectory)
		' The parent of the data directory gets one trailing separator, so a sibling such as
		' "…\profileX" does not pass the prefix test for "…\profile\".
		Dim isolatedRoot = Path.GetDirectoryName(isolatedRootPath).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
		If Not outputDirectory.StartsWith(isolatedRoot, StringComparison.OrdinalIgnoreCase) Then Throw New InvalidOperationException("La prueba de carpetas de equipo necesita un perfil aislado.")
		Directory.CreateDirectory(outputDirectory)

		Dim checks As New List(Of String)()
		' Both identities share manufacturer and naming, so only Id, name, model and MAC tell them
		' apart.
		Dim deviceA = Device("a"c, "PC-A", "Modelo A", "001122334455")
		Dim deviceB = Device("b"c, "PC-B", "Modelo B", "AABBCCDDEEFF")
		Dim profileDirectory = Path.Combine(outputDirectory, "shared-profile")
		Dim path1 = Path.Combine(outputDirectory, "Rampas Tainhe 23 puntos · ensayo á")
		Dim path2 = Path.Combine(outputDirectory, "Carpeta editada")
		Dim path3 = Path.Combine(outputDirectory, "Otra instancia")
		Dim path4 = Path.Combine(outputDirectory, "Datos PC B")
		For Each folder In {path1, path2, path3, path4}
			Directory.CreateDirectory(folder)
		Next

		Dim repository As New DeviceWorkspaceRepository(profileDirectory, deviceA)
		Verify(repository.LoadPaths().Rows.Count = 0 AndAlso String.IsNullOrEmpty(repository.ReadCurrent()), "A new device starts without an inherited folder", checks)
		Verify(Not File.Exists(repository.StoreFilename), "Reading a new profile does not create a preferences file", checks)

		Dim saved = repository.AddPath(path1)
		Verify(saved.Rows.Count = 1 AndAlso ContainsPath(saved, path1), "A folder with spaces and Unicode is registered", checks)
		' Adding the upper-cased form of an existing path must return the same single row, because
		' the comparison ignores case.
		Verify(repository.AddPath(path1.ToUpperInvariant()).Rows.Count = 1, "Case variants do not create duplicate Windows paths", checks)
		repository.SaveCurrent(path1)

		Dim recreated As New DeviceWorkspaceRepository(profileDirectory, deviceA)
		Verify(SamePath(recreated.ReadCurrent(), path1) AndAlso ContainsPath(recreated.LoadPaths(), path1), "A recreated repository restores the selected folder and list", checks)

		' The Id is kept while model and MAC change, so the saved folder must follow the Id and
		' not the hardware metadata.
		Dim refreshedDevice = New LocalDeviceInfo(deviceA.Id, "PC-A", "Fixture manufacturer", "Modelo A actualizado", {"665544332211"})
		Dim refreshed As New DeviceWorkspaceRepository(profileDirectory, refreshedDevice)
		Verify(SamePath(refreshed.ReadCurrent(), path1), "Changing MAC or model does not change a stable device's selected folder", checks)
		refreshed.SaveCurrent(path1)
		Dim storeTextAfterMetadataChange = File.ReadAllText(refreshed.StoreFilename, Encoding.UTF8)
		Verify(storeTextAfterMetadataChange.Contains(refreshedDevice.Model), "The current device model is stored with its preference", checks)
		' The MAC is accepted bare or with colon or dash separators, because the check does not
		' fix the stored format.
		Verify(storeTextAfterMetadataChange.IndexOf("665544332211", StringComparison.OrdinalIgnoreCase) >= 0 OrElse storeTextAfterMetadataChange.IndexOf("66:55:44:33:22:11", StringComparison.OrdinalIgnoreCase) >= 0 OrElse storeTextAfterMetadataChange.IndexOf("66-55-44-33-22-11", StringComparison.OrdinalIgnoreCase) >= 0, "The current MAC metadata is stored locally", checks)

		Dim secondPc As New DeviceWorkspaceRepository(profileDirectory, deviceB)
		Verify(secondPc.LoadPaths().Rows.Count = 0 AndAlso String.IsNullOrEmpty(secondPc.ReadCurrent()), "A different PC cannot inherit the first PC's path", checks)
		secondPc.AddPath(path4)
		secondPc.SaveCurrent(path4)
		' Uses `recreated` rather than `refreshed`, so A's data written under the new metadata is
		' still read by an instance built with the old identity.
		Verify(SamePath(recreated.ReadCurrent(), path1) AndAlso SamePath(secondPc.ReadCurrent(), path4), "Both PCs retain independent selected folders in one store", checks)

		Dim paths = recreated.LoadPaths()
		' Row 0 is the only row for device A here, because the upper-case add did not create a
		' second row, so this renames the selected folder itself.
		paths.Rows(0)("camino") = path2
		recreated.SavePaths(paths)
		Verify(SamePath(New DeviceWorkspaceRepository(profileDirectory, deviceA).ReadCurrent(), path2), "Editing the selected path is recovered by a new repository", checks)
		Verify(SamePath(secondPc.ReadCurrent(), path4), "Editing one device does not replace another device's preference", checks)

		Dim missing = Path.Combine(outputDirectory, "Unidad desconectada")
		Verify(Not Directory.Exists(missing), "The offline-path fixture really is absent", checks)
		' SaveCurrent accepts a missing folder, unlike AddPath at the end of this method, so a
		' saved drive that is offline is not rejected on reload.
		recreated.SaveCurrent(missing)
		Dim unavailable As New DeviceWorkspaceRepository(profileDirectory, deviceA)
		Verify(SamePath(unavailable.ReadCurrent(), missing) AndAlso ContainsPath(unavailable.LoadPaths(), missing), "An unavailable saved folder is retained without probing or replacing it", checks)
		Dim offlinePaths = unavailable.LoadPaths()
		' The rows are now path2 and the missing folder, so deleting the selected one must leave
		' path2 as the fallback current folder.
		FindPath(offlinePaths, missing).Delete()
		unavailable.SavePaths(offlinePaths)
		Verify(Not ContainsPath(unavailable.LoadPaths(), missing) AndAlso SamePath(unavailable.ReadCurrent(), path2), "Deleting the selected path falls back to this device's remaining folder", checks)
		Verify(SamePath(secondPc.ReadCurrent(), path4), "Deleting a path does not affect another PC", checks)

		Dim invalid = recreated.LoadPaths()
		invalid.Rows(0)("camino") = " "
		' The digest is taken before the failing save, so an equal digest afterwards shows the
		' file is byte-for-byte untouched.
		Dim invalidDigest = Digest(recreated.StoreFilename)
		ExpectRejected(Sub() recreated.SavePaths(invalid), "An invalid edited path is rejected", checks)
		Verify(Digest(recreated.StoreFilename) = invalidDigest, "Rejected edits do not partially write the store", checks)

		Dim crossProfile = recreated.LoadPaths()
		ExpectRejected(Sub() secondPc.SavePaths(crossProfile), "A bound table from another PC cannot replace the device profile", checks)
		' Compared with the same digest as above, because nothing valid was written between the
		' two rejected saves.
		Verify(Digest(recreated.StoreFilename) = invalidDigest, "A foreign-device save leaves the complete preferences file intact", checks)

		' `staleForAdd` is loaded before another instance registers path3. Saving it afterwards
		' must be refused instead of dropping path3.
		Dim staleForAdd = recreated.LoadPaths()
		Dim otherInstance As New DeviceWorkspaceRepository(profileDirectory, deviceA)
		otherInstance.AddPath(path3)
		staleForAdd.Rows(0)("camino") = path1
		ExpectRejected(Sub() recreated.SavePaths(staleForAdd), "An obsolete table cannot overwrite another instance's newly registered path", checks)
		Verify(ContainsPath(recreated.LoadPaths(), path3), "The concurrent addition survives a rejected stale edit", checks)
		Verify(SamePath(secondPc.ReadCurrent(), path4), "Concurrent edits of PC A preserve PC B", checks)
		ExpectRejected(Sub() recreated.AddPath(Path.Combine(outputDirectory, "Missing add folder")), "Adding a new nonexistent directory is rejected", checks)

		VerifyLegacyMigration(outputDirectory, deviceA, deviceB, path1, path4, checks)
		VerifyCorruption(outputDirectory, deviceA, path1, path2, checks)
		' `passed` can be a constant True, because Verify throws on any failure before this line
		' is reached.
		Dim summary = New With {.name = "Local device working folders: persistence, isolation and recovery", .passed = True, .checks = checks.Count, .items = checks, .syntheticDeviceIdentities = True, .networkUsed = False, .credentialsUsed = False, .normalProfileUsed = False, .scope = "Production repository with recreated instances and isolated file fixtures. Physical-machine restart is checked separately by the two-process probe."}
		' UTF8Encoding(False) writes the JSON without a byte-order mark.
		File.WriteAllText(Path.Combine(outputDirectory, "device-workspace-checks.json"), New JavaScriptSerializer().Serialize(summary), New UTF8Encoding(False))
		Return summary
	End Function

	''' <summary>
	''' Seeds the two historical XML files in their own profile folder. It then checks that only the
	''' local-profile entry is offered to device A, that discovery writes nothing, and that device B
	''' gets nothing once A has registered.
	''' </summary>
	Private Sub VerifyLegacyMigration(output As String, deviceA As LocalDeviceInfo, deviceB As LocalDeviceInfo, localPath As String, cloudPath As String, checks As List(Of String))
		Dim seedDirectory = Path.Combine(output, "legacy-profile")
		Directory.CreateDirectory(seedDirectory)
		Dim legacyPaths = Path.Combine(seedDirectory, "workspace-paths.xml")
		Dim legacyCurrent = Path.Combine(seedDirectory, "workspace-current.xml")

		Using seed As New DataSet("PelbeTorLegacy")
			Dim table As New DataTable("df_pathtrabajo")
			table.Columns.Add("id_pathtrabajo", GetType(Integer))
			table.Columns.Add("id_usuario", GetType(Integer))
			table.Columns.Add("camino", GetType(String))
			table.Columns.Add("fecha", GetType(Date))
			' Row user ids 1 and 2 pair with the "local:1" and "cloud:fixture:1" profiles written
			' below. Only the first pair should migrate.
			table.Rows.Add(7, 1, localPath, New Date(2026, 11, 11))
			table.Rows.Add(8, 2, cloudPath, New Date(2026, 11, 11))
			seed.Tables.Add(table)
			seed.WriteXml(legacyPaths, XmlWriteMode.WriteSchema)
		End Using

		' A null XmlResolver keeps the document from resolving any external resources while it is
		' built and saved.
		Dim currentDocument As New XmlDocument() With {.XmlResolver = Nothing}
		Dim workspaces = currentDocument.CreateElement("workspaces")
		currentDocument.AppendChild(workspaces)
		For Each fixture In {
							New String() {"local:1", localPath},
							New String() {"cloud:fixture:1", cloudPath}
							}
			Dim current = currentDocument.CreateElement("current")
			current.SetAttribute("profile", fixture(0))
			current.InnerText = fixture(1)
			workspaces.AppendChild(current)
		Next
		currentDocument.Save(legacyCurrent)
		' Digests of both legacy files are compared after discovery and after the first save, to
		' show that migration only reads them.
		Dim legacyPathsDigest = Digest(legacyPaths)
		Dim legacyCurrentDigest = Digest(legacyCurrent)

		Dim repository As New DeviceWorkspaceRepository(seedDirectory, deviceA)
		Dim migrationCandidate = repository.LoadPaths()
		Verify(migrationCandidate.Rows.Count = 1 AndAlso ContainsPath(migrationCandidate, localPath) AndAlso SamePath(repository.ReadCurrent(), localPath), "Only the old local profile is proposed for first-device migration", checks)
		' The new store must not exist yet, so migration stays a proposal until an explicit save.
		Verify(Not File.Exists(repository.StoreFilename) AndAlso Digest(legacyPaths) = legacyPathsDigest AndAlso Digest(legacyCurrent) = legacyCurrentDigest, "Migration discovery reads old XML without modifying or replacing it", checks)

		repository.SaveCurrent(localPath)
		Verify(File.Exists(repository.StoreFilename) AndAlso Digest(legacyPaths) = legacyPathsDigest AndAlso Digest(legacyCurrent) = legacyCurrentDigest, "The first explicit save persists migration and preserves both historical files", checks)

		Dim secondRepository As New DeviceWorkspaceRepository(seedDirectory, deviceB)
		Verify(secondRepository.LoadPaths().Rows.Count = 0 AndAlso String.IsNullOrEmpty(secondRepository.ReadCurrent()), "A second PC does not adopt the old local or cloud path after device registration", checks)
	End Sub

	''' <summary>
	''' Two saves are made so the second moves the first into the .bak file. The store is then
	''' overwritten with truncated XML, and the check confirms that reads and writes fail without
	''' touching the corrupt file, the backup or any temp file.
	''' </summary>
	Private Sub VerifyCorruption(output As String, device As LocalDeviceInfo, firstPath As String, secondPath As String, checks As List(Of String))
		Dim repository As New DeviceWorkspaceRepository(Path.Combine(output, "corrupt-profile"), device)
		repository.SaveCurrent(firstPath)
		repository.SaveCurrent(secondPath)
		Dim backup = repository.StoreFilename & ".bak"
		Verify(File.Exists(backup), "A later atomic save retains the preceding preferences as backup", checks)
		Dim backupDigest = Digest(backup)
		' Unterminated XML, so any parser of the store must fail on it.
		Dim corrupt = Encoding.UTF8.GetBytes("<device-workspaces><unfinished")
		File.WriteAllBytes(repository.StoreFilename, corrupt)

		ExpectRejected(Sub() repository.LoadPaths(), "Malformed preferences are reported explicitly", checks)
		ExpectRejected(Sub() repository.SaveCurrent(firstPath), "Saving refuses to overwrite corrupt preferences", checks)
		Verify(File.ReadAllBytes(repository.StoreFilename).SequenceEqual(corrupt) AndAlso Digest(backup) = backupDigest, "A corrupt file and its last valid backup remain unchanged", checks)
		' Only *.tmp files beside the store are searched, which is where an interrupted atomic
		' save would leave its partial file.
		Verify(Not Directory.EnumerateFiles(Path.GetDirectoryName(repository.StoreFilename), "*.tmp").Any(), "A rejected save leaves no partial temporary preference file", checks)
	End Sub

	Private Function Device(character As Char, name As String, model As String, mac As String) As LocalDeviceInfo
		' The Id is "pc-" followed by 64 copies of the character, so 'a' and 'b' give two distinct
		' Ids of the same length.
		Return New LocalDeviceInfo("pc-" & New String(character, 64), name, "Fixture manufacturer", model, {mac})
	End Function

	Private Function FindPath(table As DataTable, value As String) As DataRow
		' Single throws unless exactly one live row matches. Deleted rows are skipped first
		' because reading a column of a deleted DataRow throws.
		Return table.Rows.Cast(Of DataRow)().Single(Function(row) row.RowState <> DataRowState.Deleted AndAlso SamePath(Convert.ToString(row("camino"), CultureInfo.InvariantCulture), value))
	End Function

	Private Function ContainsPath(table As DataTable, value As String) As Boolean
		' Same matching as FindPath, but returns False on no match and tolerates several matches.
		Return table.Rows.Cast(Of DataRow)().Any(Function(row) row.RowState <> DataRowState.Deleted AndAlso SamePath(Convert.ToString(row("camino"), CultureInfo.InvariantCulture), value))
	End Function

	Private Function SamePath(first As String, second As String) As Boolean
		' Ordinal and case-insensitive, matching the repository's treatment of Windows paths. Two
		' null or empty values compare equal.
		Return String.Equals(first, second, StringComparison.OrdinalIgnoreCase)
	End Function

	Private Function Digest(filename As String) As String
		Using hasher = SHA256.Create()
			' Hashes the whole file and returns uppercase hex with the dashes removed. A missing
			' file throws instead of returning a value.
			Return BitConverter.ToString(hasher.ComputeHash(File.ReadAllBytes(filename))).Replace("-", "")
		End Using
	End Function

	''' <summary>
	''' Only the listed rejection types count as success. Any other exception propagates and aborts
	''' the run. An action that completes normally fails through Verify.
	''' </summary>
	Private Sub ExpectRejected(action As Action, message As String, checks As List(Of String))
		Dim rejected = False
		Try
			action()
		Catch expected As Exception When TypeOf expected Is ArgumentException OrElse TypeOf expected Is InvalidOperationException OrElse TypeOf expected Is InvalidDataException OrElse TypeOf expected Is DirectoryNotFoundException OrElse TypeOf expected Is XmlException
			rejected = True
		End Try
		Verify(rejected, message, checks)
	End Sub

	Private Sub Verify(condition As Boolean, message As String, checks As List(Of String))
		If Not condition Then Throw New InvalidOperationException("Device workspace check failed: " & message)
		' The message is recorded only after the condition holds, so `checks` lists passed
		' expectations in execution order.
		checks.Add(message)
	End Sub
End Module
