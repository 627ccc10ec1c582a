' Runs a self-checking regression suite against the real analysis form and fitting form, reaching
' their private members through reflection. It first copies a fixture spectrum to the output
' directory, verifies read-only shared opening and the form's load of it, and feeds malformed
' spectrum and parameter files to the guards. It then probes the peak window at both edges and
' inside. Finally it builds two synthetic signals in the fitting form and toggles point inclusion
' to test degenerate fits. Each check either throws or appends its message to a list, so reaching
' the end means all passed, and the result is returned and written as JSON.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text

Friend Module RegressionSafetyChecks

    ''' <summary>
    ''' Covers instance members of any visibility, so Field and Invoke reach the forms' private
    ''' controls and methods. Private members declared on base types are not found.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' Ejercita el formulario histórico real y los guardas numéricos de sólo lectura.
    ''' </summary>
    Friend Function Run(ByVal owner As Form1, ByVal originalFixture As String, ByVal outputDirectory As String) As Dictionary(Of String, Object)
        Directory.CreateDirectory(outputDirectory)
        Dim checks As New List(Of String)

        ' Working on a copy means that marking the file read-only and loading it never touch
        ' originalFixture.
        Dim cleanFixture As String = Path.Combine(outputDirectory, "read-only-spectrum")
        Dim cleanPdata As String = Path.Combine(cleanFixture, "pdata", "1")
        Directory.CreateDirectory(cleanPdata)
        Dim cleanSpectrum As String = Path.Combine(cleanPdata, "1r")
        Dim cleanProcs As String = Path.Combine(cleanPdata, "procs")
        File.Copy(Path.Combine(originalFixture, "pdata", "1", "1r"), cleanSpectrum, True)
        File.Copy(Path.Combine(originalFixture, "pdata", "1", "procs"), cleanProcs, True)
        Dim originalAttributes As FileAttributes = File.GetAttributes(cleanSpectrum)
        Try
            ' ReadOnly is added while the blocker below holds a shared read handle, which proves
            ' that opening needs neither write access nor exclusive sharing.
            File.SetAttributes(cleanSpectrum, originalAttributes Or FileAttributes.ReadOnly)
            Using blocker As New FileStream(cleanSpectrum, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using reader As BinaryReader = LegacyAnalysisSafety.OpenInt32ReadOnly(cleanSpectrum)
                    ' The fixture's first Int32 is expected to be 20.
                    Check(reader.ReadInt32() = 20, "Processed spectrum opens read-only while another reader is active", checks)
                End Using

                ' Both private loaders run on the form with the copy's folder while the blocker
                ' still holds the spectrum open.
                Invoke(owner, "leer_procs", cleanFixture)
                Invoke(owner, "leer_1r", cleanFixture)
                Dim graph As ModernPlotControl = DirectCast(Field(owner, "ZedGraphControl1"), ModernPlotControl)
                Check(graph.GraphPane.CurveList.Count = 1 AndAlso graph.GraphPane.CurveList(0).NPts = 256, "The actual Bruker form loads every sample from a read-only shared file", checks)
            End Using
        Finally
            ' Restoring the attributes in Finally lets a later run overwrite the copy, since
            ' File.Copy fails on a read-only target.
            File.SetAttributes(cleanSpectrum, originalAttributes)
        End Try

        Dim truncated As String = Path.Combine(outputDirectory, "truncated-1r")
        ' Three bytes is not a multiple of four, so OpenInt32ReadOnly must throw.
        File.WriteAllBytes(truncated, New Byte() {1, 2, 3})
        ExpectRejected(Sub()
                           Using reader As BinaryReader = LegacyAnalysisSafety.OpenInt32ReadOnly(truncated)
                           End Using
                       End Sub, "Truncated Int32 input is rejected before reading", checks)
        ' FileShare.None fails if any handle is still open, so this open succeeding proves the
        ' rejected stream was disposed.
        Using inspector As New FileStream(truncated, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Check(inspector.Length = 3, "Rejected input releases its file handle", checks)
        End Using

        Dim empty As String = Path.Combine(outputDirectory, "empty-1r")
        File.WriteAllBytes(empty, New Byte() {})
        ExpectRejected(Sub()
                           Using reader As BinaryReader = LegacyAnalysisSafety.OpenInt32ReadOnly(empty)
                           End Using
                       End Sub, "Empty processed input is rejected", checks)

        ' The cases cover a nonzero byte order, a nonzero data type and a value that does not
        ' parse, and each one overwrites the same file.
        For Each unsupportedMetadata As String In {"##$BYTORDP= 1", "##$DTYPP= 2", "##$DTYPP= invalid"}
            Dim unsupportedProcs As String = Path.Combine(outputDirectory, "unsupported-procs")
            File.WriteAllText(unsupportedProcs, unsupportedMetadata & Environment.NewLine, Encoding.ASCII)
            ExpectRejected(Sub()
                               LegacyAnalysisSafety.RequireSupportedBrukerFormat(unsupportedProcs)
                           End Sub, "Unsupported processed format rejected: " & unsupportedMetadata, checks)
        Next
        ' The copied parameters count as accepted simply because this call does not throw, and the
        ' Check only records the message.
        LegacyAnalysisSafety.RequireSupportedBrukerFormat(cleanProcs)
        Check(True, "The historical little-endian Int32 fixture remains accepted", checks)

        ' The array has 65 slots, but only 0 to 63 are filled and 64 is passed as the count, so
        ' the edge test shows that slot 64 is never read. Because Y equals the index, each
        ' window's maximum is its last index.
        Dim samples(64) As coordenadasGrafica
        For index As Integer = 0 To 63
            samples(index) = New coordenadasGrafica With {.X = index, .Y = index}
        Next
        Check(LegacyAnalysisSafety.PeakMaximum(samples, 64, 0) = 26, "Peak window clips the left edge to the available samples", checks)
        Check(LegacyAnalysisSafety.PeakMaximum(samples, 64, 63) = 63, "Peak window clips the right edge before the unused array slot", checks)
        ' This loop rebuilds the window 6 to 58 for index 32 (6 + 0 to 6 + 52) as an independent
        ' reference. It is compared by bit pattern, so PeakMaximum must return exactly 58.
        Dim historicalMaximum As Double = samples(6).Y
        For index As Integer = 0 To 52
            If historicalMaximum < samples(6 + index).Y Then
                historicalMaximum = samples(6 + index).Y
            End If
        Next
        Check(BitConverter.DoubleToInt64Bits(LegacyAnalysisSafety.PeakMaximum(samples, 64, 32)) = BitConverter.DoubleToInt64Bits(historicalMaximum), "Interior peak window preserves the literal historical maximum bit for bit", checks)
        ' Index 64 equals the count, so it lies outside the acquisition and must be rejected.
        ExpectRejected(Sub()
                           LegacyAnalysisSafety.PeakMaximum(samples, 64, 64)
                       End Sub, "A selected point outside the current acquisition is rejected", checks)

        Using fit As New ajusteGrafica()
            Dim rectas As New rectasaajustar()
            Dim carpetas As New carpetasExperimento()
            ' Builds two signals of eight points each, with gradients from 0.08 to 0.64 and
            ' intensities 1000000·exp(−k·g²), where k is 2.5 or 3.5. Both x and y are therefore
            ' distinct and finite within each signal.
            For signalIdentity As Integer = 0 To 1
                Dim puntos As New puntosaajustar()
                For pointIdentity As Integer = 0 To 7
                    Dim gradient = 0.08 * (pointIdentity + 1)
                    Dim signalIntensity = 1000000 * Math.Exp(-(2.5 + signalIdentity) * gradient * gradient)
                    puntos.añadir(pointIdentity.ToString(CultureInfo.InvariantCulture), New puntoajuste() With {.X = 4.2 + signalIdentity, .Y = signalIntensity})
                    ' Both signals share the folders, so the folders are added only once, all
                    ' selected.
                    If signalIdentity = 0 Then
                        carpetas.añadir(pointIdentity.ToString(CultureInfo.InvariantCulture), New carpetasYAseleccionadas() With {.Carpeta = "Experiment " & (pointIdentity + 1).ToString(CultureInfo.InvariantCulture), .Seleccionada = True})
                    End If
                Next
                rectas.añadir(signalIdentity.ToString(CultureInfo.InvariantCulture), puntos)
            Next

            fit.directoriodp(Path.GetDirectoryName(originalFixture), "QA sintética - casos de ajuste inválido", "1")
            fit.rectas_ajustas(rectas)
            fit.copiar_carpetasexperimentos(carpetas, 0, 7)
            DirectCast(Field(fit, "tstbStartG2"), ToolStripTextBox).Text = 0.08.ToString(CultureInfo.CurrentCulture)
            fit.Show(owner)
            Application.DoEvents()
            ' Every Timer field is stopped once the form is shown, so no tick changes the tables
            ' or labels between the steps below.
            For Each timerField As FieldInfo In GetType(ajusteGrafica).GetFields(Flags)
                If GetType(Timer).IsAssignableFrom(timerField.FieldType) Then
                    Dim control As Timer = TryCast(timerField.GetValue(fit), Timer)
                    If control IsNot Nothing Then control.Stop()
                End If
            Next

            Dim fitDataTable As Data.DataTable = DirectCast(Field(fit, "odtDatos"), Data.DataTable)
            Dim pointsTable As Data.DataTable = DirectCast(Field(fit, "odtPuntos"), Data.DataTable)
            Dim pointsGrid As DataGridView = DirectCast(Field(fit, "dgvPuntos"), DataGridView)
            ' A sortable column would let a click reorder rows and break the mapping from row
            ' index to signal that the snapshots rely on.
            For Each grid As DataGridView In New DataGridView() {pointsGrid, DirectCast(Field(fit, "dgvDatos"), DataGridView)}
                Dim orderedWithoutSorting As Boolean = True
                For Each column As DataGridViewColumn In grid.Columns
                    If column.SortMode <> DataGridViewColumnSortMode.NotSortable Then
                        orderedWithoutSorting = False
                    End If
                Next
                Check(orderedWithoutSorting, "Indexed fit grid preserves acquisition/signal order: " & grid.Name, checks)
            Next

            ' The bit patterns of points-table rows 0 and 1, one per signal, are the baseline for
            ' every later comparison.
            Dim firstSignalSnapshot As String = NumericSnapshot(pointsTable.Rows(0))
            Dim secondSignalSnapshot As String = NumericSnapshot(pointsTable.Rows(1))

            ' Selecting row 1 and loading signal 1 fills the data table with that signal's points,
            ' and only rows with identity 1 are collected for toggling.
            pointsGrid.CurrentCell = pointsGrid.Rows(1).Cells(3)
            Invoke(fit, "mostrar_datos_actual", 1)
            Application.DoEvents()
            Dim signalRows As New List(Of Data.DataRow)
            For Each row As Data.DataRow In fitDataTable.Rows
                If Convert.ToInt32(row(0), CultureInfo.InvariantCulture) = 1 Then signalRows.Add(row)
            Next
            Check(signalRows.Count = 8, "Two independent synthetic signals are available", checks)
            ' Column 7 is the inclusion flag that CanFitSignal reads, so clearing all eight leaves
            ' signal two with no points.
            For Each row As Data.DataRow In signalRows
                row(7) = False
            Next
            Invoke(fit, "recalcular_pendiente")

            Dim validationReason As String = ""
            ' Both snapshots must survive the empty fit: it may neither spill into signal one nor
            ' write NaN coefficients into signal two.
            Check(NumericSnapshot(pointsTable.Rows(0)) = firstSignalSnapshot, "Excluding all points from signal two does not overwrite signal one", checks)
            Check(NumericSnapshot(pointsTable.Rows(1)) = secondSignalSnapshot, "An empty fit does not replace previous coefficients with NaN", checks)
            Check(Not fit.CanContinueToDiffusion(validationReason), "Diffusion refuses a selected signal with no included points", checks)
            Invoke(fit, "muestra_grafica")
            Dim visibleGraph As ModernPlotControl = DirectCast(Field(fit, "zgcGrafica"), ModernPlotControl)
            Check(visibleGraph.GraphPane.CurveList.Count = 9, "The invalid signal does not display its previous fitted curve", checks)
            Application.DoEvents()
            Check(DirectCast(Field(fit, "fitStudioSlope"), Label).Text = "—", "Invalid fit metrics are shown as unavailable", checks)

            ' Re-including one point still fails the two-point minimum. Adding a second point with
            ' a distinct gradient then makes the fit valid.
            signalRows(0)(7) = True
            Invoke(fit, "recalcular_pendiente")
            Check(Not fit.CanContinueToDiffusion(validationReason) AndAlso NumericSnapshot(pointsTable.Rows(0)) = firstSignalSnapshot, "One included point neither corrupts another signal nor enables diffusion", checks)
            signalRows(1)(7) = True
            Invoke(fit, "recalcular_pendiente")
            Check(fit.CanContinueToDiffusion(validationReason), "Two valid distinct points retain historical linear-regression support", checks)
            Check(LegacyAnalysisSafety.IsFinite(Convert.ToDouble(pointsTable.Rows(1)(1), CultureInfo.InvariantCulture)), "A valid two-point slope is finite", checks)

            ' Copying point one's gradient onto point two makes both x values equal, so the x
            ' denominator is zero and diffusion must be refused. The original value is put back
            ' right after.
            Dim originalGradient As Object = signalRows(1)(1)
            signalRows(1)(1) = signalRows(0)(1)
            Invoke(fit, "recalcular_pendiente")
            Check(Not fit.CanContinueToDiffusion(validationReason), "Coincident gradients block a degenerate regression", checks)
            signalRows(1)(1) = originalGradient

            ' Re-including all eight points must reproduce the baseline exactly, which shows that
            ' the earlier invalid states left nothing behind.
            For Each row As Data.DataRow In signalRows
                row(7) = True
            Next
            Invoke(fit, "recalcular_pendiente")
            Check(fit.CanContinueToDiffusion(validationReason) AndAlso NumericSnapshot(pointsTable.Rows(0)) = firstSignalSnapshot AndAlso NumericSnapshot(pointsTable.Rows(1)) = secondSignalSnapshot, "Restoring valid inclusions restores both historical regressions bit for bit", checks)
            fit.Close()
        End Using

        ' "passed" can be fixed at True because any failed check has already thrown before this
        ' point.
        Dim result As New Dictionary(Of String, Object) From {
            {"name", "Reader access, bounded peak search and degenerate-fit safety"},
            {"passed", True},
            {"checks", checks.Count},
            {"items", checks},
            {"synthetic", True},
            {"catalogueWrites", False},
            {"realExperimentsModified", False},
            {"excelLaunched", False},
            {"scope", "Actual isolated reader and fitting form plus malformed synthetic fixtures; valid regression equations remain literal. No experimental qualification."}}
        ' UTF8Encoding(False) writes the JSON without a byte-order mark.
        File.WriteAllText(Path.Combine(outputDirectory, "regression-safety-result.json"), New Web.Script.Serialization.JavaScriptSerializer().Serialize(result), New UTF8Encoding(False))
        Return result
    End Function

    ''' <summary>
    ''' The list therefore holds only passed checks, in run order, and its size becomes the reported
    ''' count.
    ''' </summary>
    Private Sub Check(ByVal condition As Boolean, ByVal message As String, ByVal checks As List(Of String))
        If Not condition Then
            Throw New InvalidOperationException("Regression safety check failed: " & message)
        End If
        checks.Add(message)
    End Sub

    ''' <summary>
    ''' Only InvalidDataException counts as a rejection, and any other exception escapes and aborts
    ''' Run. If the action throws nothing, the check fails.
    ''' </summary>
    Private Sub ExpectRejected(ByVal action As Action, ByVal message As String, ByVal checks As List(Of String))
        Dim rejected As Boolean
        Try
            action.Invoke()
        Catch ex As InvalidDataException
            rejected = True
        End Try
        Check(rejected, message, checks)
    End Sub

    ''' <summary>
    ''' Fields are tried before properties, so a name that matches both returns the field, and a
    ''' name that matches neither throws MissingFieldException.
    ''' </summary>
    Private Function Field(ByVal instance As Object, ByVal name As String) As Object
        Dim member = instance.GetType().GetField(name, Flags)
        If member IsNot Nothing Then
            Return member.GetValue(instance)
        End If
        Dim [property] = instance.GetType().GetProperty(name, Flags)
        If [property] IsNot Nothing Then
            Return [property].GetValue(instance, Nothing)
        End If
        Throw New MissingFieldException(instance.GetType().FullName, name)
    End Function

    ''' <summary>
    ''' The lookup is by name only, so an overloaded name raises AmbiguousMatchException. Exceptions
    ''' thrown by the method arrive wrapped in TargetInvocationException.
    ''' </summary>
    Private Sub Invoke(ByVal instance As Object, ByVal name As String, ByVal ParamArray arguments() As Object)
        Dim method = instance.GetType().GetMethod(name, Flags)
        If method Is Nothing Then
            Throw New MissingMethodException(instance.GetType().FullName, name)
        End If
        method.Invoke(instance, arguments)
    End Sub

    ''' <summary>
    ''' Column 0, the signal identity, is skipped. Every other column must convert to Double and is
    ''' recorded as its 64-bit pattern, so equal snapshots mean bit-identical values, including the
    ''' sign of zero.
    ''' </summary>
    Private Function NumericSnapshot(ByVal row As Data.DataRow) As String
        Dim snapshot As New StringBuilder()
        For column As Integer = 1 To row.Table.Columns.Count - 1
            snapshot.Append(BitConverter.DoubleToInt64Bits(Convert.ToDouble(row(column), CultureInfo.InvariantCulture))).Append(";"c)
        Next
        Return snapshot.ToString()
    End Function

End Module
