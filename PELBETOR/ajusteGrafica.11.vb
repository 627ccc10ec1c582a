' Ties a Scientific Analysis window (parámetrosDifusion) to this fit form and decides, when the
' user returns to it, whether that window may resume or must become independent. Two fingerprints
' are stored when a window registers or a saved analysis is restored. One is a hash of the fit
' inputs: signal rows, observation rows, grid choices and the ramp text. The other is a hash of
' the project, saved-project, user, profile and point ids. ResumeScientificAnalysis recomputes
' both and compares them with the stored ones, and ReturnScientificToFit pauses the window and
' brings this form forward. Disposal handlers on both sides clear the one shared window reference,
' and CanContinueToDiffusion checks the selected signals before diffusion.
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Globalization
Imports System.Linq
Imports System.Xml.Linq
Imports System.Data.SQLite
Imports ZedGraph
Imports PELBETOR.ModuleTraduccio

Partial Public Class ajusteGrafica
    Inherits PELBETOR.StudioForm

    ''' <summary>
    ''' Only a live window owned by this form is accepted. Registering the same window again does
    ''' nothing, while a different window replaces and disposes the previous one. The fingerprints
    ''' and saved id stored at the end are the baseline that ResumeScientificAnalysis later compares
    ''' against.
    ''' </summary>
    Friend Sub RegisterScientificAnalysis(ByVal window As parámetrosDifusion)
        If window Is Nothing OrElse window.IsDisposed OrElse window.Owner IsNot Me Then
            Throw New InvalidOperationException("La ventana científica necesita su ajuste de origen.")
        End If

        If scientificNavigationWindow Is window Then Exit Sub

        Dim signature As String = ScientificFitSignature()
        If scientificNavigationWindow IsNot Nothing AndAlso scientificNavigationWindow IsNot window Then
            Dim old As parámetrosDifusion = scientificNavigationWindow
            ' The field is cleared and the handler unhooked before Dispose, so the old window's
            ' disposal never touches the reference that is about to point at the new window.
            scientificNavigationWindow = Nothing
            RemoveHandler old.Disposed, AddressOf ScientificWindowDisposed
            old.Dispose()
        End If
        If scientificNavigationWindow IsNot window Then
            AddHandler window.Disposed, AddressOf ScientificWindowDisposed
        End If
        scientificNavigationWindow = window
        scientificNavigationFitSignature = signature
        scientificNavigationOwnerSignature = ScientificProjectIdentity()
        ' Keeping the saved id from this moment lets ResumeScientificAnalysis tell a later save
        ' apart from other identity changes.
        scientificNavigationSavedProjectId = idProyecto_guardado
    End Sub

    ''' <summary>
    ''' A stored signature of Nothing counts as unchanged. The function returns True, after telling
    ''' the window to resume, only when neither fingerprint changed and the registered window is
    ''' still alive. fitChanged reports whether either fingerprint differs.
    ''' </summary>
    Friend Function ResumeScientificAnalysis(ByRef fitChanged As Boolean) As Boolean
        Dim fitEvidenceChanged As Boolean =
            scientificNavigationFitSignature IsNot Nothing AndAlso
            Not String.Equals(scientificNavigationFitSignature, ScientificFitSignature(), StringComparison.Ordinal)
        Dim ownerMoved As Boolean =
            scientificNavigationOwnerSignature IsNot Nothing AndAlso
            Not String.Equals(scientificNavigationOwnerSignature, ScientificProjectIdentity(), StringComparison.Ordinal)

        ' A save performed from Scientific Analysis advances the project
        ' identity without changing the Fit evidence. In that case, the live
        ' windows remain usable.
        If ownerMoved AndAlso idproyecto > 0 AndAlso
           idproyecto = idProyecto_guardado AndAlso
           idProyecto_guardado <> scientificNavigationSavedProjectId AndAlso
           bl_AjusteGrafica_guardado AndAlso Not GuardarToolStripButton.Enabled Then
            ' Example: a window registered while the saved id was 0, then the user saved and the
            ' project became 12 with Guardar disabled. Then 12 > 0, idproyecto =
            ' idProyecto_guardado = 12 and 12 <> 0, so the window stays attached.
            scientificNavigationDetached = False
        ElseIf fitEvidenceChanged OrElse ownerMoved Then
            ' Any other Fit edit invalidates the old evidence, so Scientific
            ' Analysis becomes independent.
            scientificNavigationDetached = True
        End If
        ' Even when the save branch keeps the window attached, ownerMoved still makes fitChanged
        ' True, so this call returns False without resuming.
        fitChanged = fitEvidenceChanged OrElse ownerMoved
        If fitChanged OrElse scientificNavigationWindow Is Nothing OrElse scientificNavigationWindow.IsDisposed Then Return False

        scientificNavigationWindow.ResumeFromFit()
        Return True
    End Function

    ''' <summary>
    ''' Only the registered window may come back, and not while this form is being disposed. The
    ''' window is paused before the form is shown and activated.
    ''' </summary>
    Friend Function ReturnScientificToFit(ByVal window As parámetrosDifusion) As Boolean
        If IsDisposed OrElse Disposing OrElse scientificNavigationWindow IsNot window Then Return False
        window.PauseForFit()
        Show()
        BringToFront()
        Activate()
        Return True
    End Function

    ''' <summary>
    ''' Runs when the registered window is disposed on its own. It unhooks itself and clears the
    ''' shared field only if the field still points at that window, so a replacement registered
    ''' meanwhile is kept.
    ''' </summary>
    Private Sub ScientificWindowDisposed(ByVal sender As Object, ByVal e As EventArgs)
        Dim disposedWindow As parámetrosDifusion = TryCast(sender, parámetrosDifusion)
        If disposedWindow IsNot Nothing Then RemoveHandler disposedWindow.Disposed, AddressOf ScientificWindowDisposed
        If scientificNavigationWindow Is disposedWindow Then scientificNavigationWindow = Nothing
    End Sub

    ''' <summary>
    ''' The ownership ids, plus each point id in cantidadPuntos order, are written as unformatted
    ''' XML and hashed. A change to any of them, or to the order of the points, gives a different
    ''' string.
    ''' </summary>
    Private Function ScientificProjectIdentity() As String
        Dim owner As New XElement("owner",
                                  New XAttribute("project", idproyecto),
                                  New XAttribute("saved", idProyecto_guardado),
                                  New XAttribute("user", id_usuario),
                                  New XAttribute("profile", LegacyCloud.CurrentProfileKey))
        If cantidadPuntos IsNot Nothing Then owner.Add(cantidadPuntos.Select(Function(point) New XElement("point", point)))
        Return AnalysisSnapshotStore.Hash(owner.ToString(SaveOptions.DisableFormatting))
    End Function

    ''' <summary>
    ''' Disposing this form also disposes the registered window. The field is cleared and the
    ''' handler unhooked first, so ScientificWindowDisposed does not run against the closing form.
    ''' </summary>
    Private Sub DisposeScientificNavigation(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        Dim analysis As parámetrosDifusion = scientificNavigationWindow
        scientificNavigationWindow = Nothing
        If analysis IsNot Nothing Then
            RemoveHandler analysis.Disposed, AddressOf ScientificWindowDisposed
            If Not analysis.IsDisposed Then analysis.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Non-deleted rows of odtPuntos and odtDatos, each grid row except the new-row placeholder,
    ''' and the ramp box are hashed in table order. Reordering rows therefore also changes the
    ''' fingerprint.
    ''' </summary>
    Private Function ScientificFitSignature() As String
        Dim evidence As New XElement("fitInputs")
        For Each row As DataRow In odtPuntos.Rows
            If row.RowState = DataRowState.Deleted Then Continue For

            ' Keeps the text before the first "@", then its last space-separated word; for example
            ' "Señal 3@file" yields "3".
            Dim signalId As String =
                Convert.ToString(row(0), CultureInfo.InvariantCulture).Split("@"c)(0).Split(" "c).Last()
            evidence.Add(New XElement("signal",
                                      New XAttribute("id", signalId),
                                      row.ItemArray.Skip(1).Take(8).Select(AddressOf ScientificInputValue)))
        Next

        For Each row As DataRow In odtDatos.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            evidence.Add(New XElement("observation",
                                      {0, 1, 2, 3, 4, 7, 8, 9, 10}.Select(Function(column) ScientificInputValue(row(column)))))
        Next

        For Each dataRowView As DataGridViewRow In dgvPuntos.Rows
            If dataRowView.IsNewRow Then Continue For
            evidence.Add(New XElement("model",
                                      ScientificInputValue(dataRowView.Cells("Mostrar").Value),
                                      ScientificInputValue(dataRowView.Cells("Tipo").Value)))
        Next

        Dim ramp As Double
        Dim messageError As String = Nothing
        ' A ramp that parses is stored by its numeric bits, so texts parsing to the same number
        ' hash alike. Text that does not parse is kept verbatim, so editing it still changes the
        ' hash.
        evidence.Add(New XElement("ramp",
                                  If(SavedReportNumbers.TryReadValue(tstbStartG2.Text, ramp, messageError, "valor"),
                                     ScientificInputValue(ramp),
                                     New XElement("v", tstbStartG2.Text))))
        Return AnalysisSnapshotStore.Hash(evidence.ToString(SaveOptions.DisableFormatting))
    End Function

    Private Shared Function ScientificInputValue(ByVal value As Object) As XElement
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return New XElement("v", New XAttribute("missing", True))
        If TypeOf value Is String Then Return New XElement("v", CStr(value))
        If TypeOf value Is Boolean Then Return New XElement("v", New XAttribute("boolean", CBool(value)))
        Dim number As Double = Convert.ToDouble(value, CultureInfo.InvariantCulture)
        Return New XElement("v", New XAttribute("bits", BitConverter.DoubleToInt64Bits(number).ToString("X16", CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' Only stores the snapshot and its project id; nothing is applied until
    ''' RestorePendingAnalysisSnapshot runs.
    ''' </summary>
    Friend Sub PrepareSavedAnalysis(ByVal stored As XElement, projectId As Integer)
        pendingSavedAnalysis = stored
        pendingSavedProjectId = projectId
    End Sub

    ''' <summary>
    ''' Returns False when nothing is pending. Otherwise it applies the snapshot once, then rebuilds
    ''' what the restore does not carry: project ids marked as saved, the point id and name arrays
    ''' from the project's Puntos table, the last curve, the database connection and the click
    ''' handler.
    ''' </summary>
    Private Function RestorePendingAnalysisSnapshot() As Boolean
        If pendingSavedAnalysis Is Nothing Then Return False

        Dim odtEvidences As DataTable

        SavedAnalysisSnapshot.RestoreForm(Me, pendingSavedAnalysis)
        ' Cleared straight after the restore so a second call returns False.
        pendingSavedAnalysis = Nothing
        idproyecto = pendingSavedProjectId
        idProyecto_guardado = idproyecto
        id_usuario = LegacyCloud.CurrentUserId
        bl_AjusteGrafica_guardado = True

        odtEvidences = LegacyProjectStore.ReadProjectTable("Puntos", idproyecto)
        cantidadPuntos = (From row As DataRow In odtEvidences.Rows
                     Select Convert.ToInt32(row.Item("Id_puntos"),
                                            CultureInfo.InvariantCulture)).ToArray
        cantidadPuntosIdentificacion = (From row As DataRow In odtEvidences.Rows
                                       Select Convert.ToString(row.Item("Nombrerecta"),
                                                               CultureInfo.CurrentCulture)).ToArray
        myPane = zgcGrafica.GraphPane
        ' myCurve is set only when the graph has curves; an empty graph leaves it as it was.
        If myPane.CurveList.Count > 0 Then
            myCurve = TryCast(myPane.CurveList.Item(myPane.CurveList.Count - 1),
                             LineItem)
        End If

        pathaplicacion = LegacyEnvironment.DatabasePath
        miConexionAccess = LegacySqlite.ConnectionString(pathaplicacion, False, True)
        oConexionAccess.ConnectionString = miConexionAccess

        AddHandler zgcGrafica.MouseClick, AddressOf zgcGrafica_MouseDownEvent

        ' Disabling Guardar, together with the saved flag above, is what the save branch in
        ' ResumeScientificAnalysis checks for.
        GuardarToolStripButton.Enabled = False
        Timer1.Enabled = True
        ' The baselines are taken after everything is restored, so a freshly restored analysis
        ' compares as unchanged.
        scientificNavigationFitSignature = ScientificFitSignature()
        scientificNavigationOwnerSignature = ScientificProjectIdentity()
        scientificNavigationSavedProjectId = idProyecto_guardado
        Return True
    End Function

    ''' <summary>
    ''' Checks each grid row marked Mostrar. Its bound row must exist, CanFitSignal must accept that
    ''' signal, and columns 1 to 3 must be non-null finite numbers. The first failure returns False
    ''' with its message in reason. With no marked rows it fails asking for a signal, and on success
    ''' reason is left empty.
    ''' </summary>
    Friend Function CanContinueToDiffusion(ByRef reason As String) As Boolean
        Dim validSelectedSignals As Integer = 0

        For Each dataRowView As DataGridViewRow In dgvPuntos.Rows
            If dataRowView.IsNewRow OrElse
               Not Convert.ToBoolean(dataRowView.Cells("Mostrar").Value,
                                     CultureInfo.InvariantCulture) Then
                Continue For
            End If

            Dim view As DataRowView = TryCast(dataRowView.DataBoundItem, DataRowView)
            If view Is Nothing Then
                reason = "No se encuentra la señal seleccionada."
                Return False
            End If

            ' The position of the bound row in odtPuntos is the signal index passed to
            ' CanFitSignal together with odtDatos.
            Dim signalIndex As Integer = odtPuntos.Rows.IndexOf(view.Row)
            If Not LegacyAnalysisSafety.CanFitSignal(odtDatos, signalIndex, reason) Then
                Return False
            End If

            For column As Integer = 1 To 3
                If view.Row.IsNull(column) OrElse
                   Not LegacyAnalysisSafety.IsFinite(
                       Convert.ToDouble(view.Row(column), CultureInfo.InvariantCulture)) Then
                    reason = "Revisa el ajuste de cada señal antes de continuar."
                    Return False
                End If
            Next

            validSelectedSignals += 1
        Next

        If validSelectedSignals = 0 Then
            reason = "Selecciona al menos una señal ajustada."
            Return False
        End If

        reason = ""
        Return True
    End Function

End Class
