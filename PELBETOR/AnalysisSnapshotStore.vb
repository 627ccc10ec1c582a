' Turns a pair of linked analysis windows, a fit window that owns a scientific window, into one
' XML string, and rebuilds such a pair from the copy stored for a project. Capture writes both
' forms under a versioned root element. Read checks that the project is visible, fetches the
' stored row, and verifies its format version and SHA-256 digest before returning the payload.
' Open rebuilds both windows from that payload and returns them together. Hash produces the digest
' that Read compares.
Imports System.Data
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml.Linq

Public Module AnalysisSnapshotStore
    Public Const FormatVersion As Integer = 1

    Public Function Capture(scientific As parámetrosDifusion) As String
        If scientific Is Nothing OrElse scientific.IsDisposed Then Throw New ArgumentNullException(NameOf(scientific))
        ' The fit points live in the owning ajusteGrafica, so a scientific form without a live
        ' owner of that type cannot be captured.
        Dim fit = TryCast(scientific.Owner, ajusteGrafica)
        If fit Is Nothing OrElse fit.IsDisposed Then Throw New InvalidOperationException(
            "El análisis debe conservar su ventana de ajuste para guardar todos sus puntos.")
        Dim root = New XElement("PelbeTorAnalysis", New XAttribute("version", FormatVersion), SavedAnalysisSnapshot.CaptureForm(fit, "fit"), SavedAnalysisSnapshot.CaptureForm(scientific, "scientific"))
        Return root.ToString(SaveOptions.DisableFormatting)
    End Function

    Public Function Read(projectId As Integer) As String
        Dim projects = LegacyProjectStore.ReadProjectTable("Proyectos", projectId)
        ' Exactly one matching project row is required; zero or several rows are rejected before
        ' the snapshot is read.
        If projects.Rows.Count <> 1 Then Throw New InvalidOperationException(
            "El proyecto no pertenece a la sesión local o cuenta actual.")
        Dim table = LegacyProjectStore.ReadAnalysisSnapshot(projectId)
        ' A project with no snapshot row yields Nothing, and Open turns that into an error.
        If table.Rows.Count = 0 Then Return Nothing
        Dim row = table.Rows(0)
        Dim payload = Convert.ToString(row("Payload"), CultureInfo.InvariantCulture)
        ' Both the stored version and the recomputed digest must match, and the digest comparison
        ' is ordinal and case-sensitive.
        If Convert.ToInt32(row("FormatVersion"), CultureInfo.InvariantCulture) <> FormatVersion OrElse
           Not String.Equals(Hash(payload), Convert.ToString(row("Sha256"), CultureInfo.InvariantCulture), StringComparison.Ordinal) Then
            Throw New IO.InvalidDataException("La copia completa del análisis tiene una versión o integridad no válida. El original se conserva.")
        End If
        ' The parse result is discarded, so malformed XML fails here rather than in callers.
        SavedAnalysisSnapshot.Parse(payload)
        Return payload
    End Function

    Public Function Open(projectId As Integer, Optional owner As Form = Nothing) As SavedAnalysisWindows
        Dim payload = Read(projectId)
        If payload Is Nothing Then Throw New InvalidOperationException("Este proyecto histórico conserva sus tablas, pero todavía no tiene una copia completa del análisis.")
        Dim root = SavedAnalysisSnapshot.Parse(payload)
        Dim fit = New ajusteGrafica()
        Dim scientific = New parámetrosDifusion()
        Try
            fit.PrepareSavedAnalysis(root.Element("fit"), projectId)
            scientific.PrepareSavedAnalysis(root.Element("scientific"), projectId)
            ' The fit window is shown first so that the scientific window can be shown with it as
            ' owner, which is the link Capture later follows.
            If owner Is Nothing Then fit.Show() Else fit.Show(owner)
            scientific.Show(fit)
            SavedAnalysisSnapshot.RestoreGridPresentation(fit, root.Element("fit"))
            fit.RegisterScientificAnalysis(scientific)
            scientific.BringToFront()
            scientific.Activate()
            Return New SavedAnalysisWindows(fit, scientific)
        Catch
            scientific.Dispose()
            fit.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only the scientific element is applied, to an already open form.
    ''' </summary>
    Friend Sub RestoreCurrent(scientific As parámetrosDifusion, payload As String)
        Dim root = SavedAnalysisSnapshot.Parse(payload)
        SavedAnalysisSnapshot.RestoreForm(scientific, root.Element("scientific"))
    End Sub

    Friend Function Hash(payload As String) As String
        Using sha = SHA256.Create()
            ' BitConverter gives dash-separated uppercase pairs; stripping the dashes and
            ' lowercasing leaves 64 lowercase hex characters.
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(payload))).Replace("-", "").ToLowerInvariant()
        End Using
    End Function
End Module

Public NotInheritable Class SavedAnalysisWindows
    Public ReadOnly Property Fit As ajusteGrafica
    Public ReadOnly Property Scientific As parámetrosDifusion

    Friend Sub New(fitWindow As ajusteGrafica, scientificWindow As parámetrosDifusion)
        Fit = fitWindow
        Scientific = scientificWindow
    End Sub
End Class
