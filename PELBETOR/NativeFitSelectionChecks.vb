' Runs end-to-end checks of the native analysis command by calling the main form's calculate
' button handler through reflection. The command is run on a synthetic ramp written to disk and on
' a real ramp read in place. Each run first saves the main form's mutable fields and status label,
' then swaps in test inputs. It calls the handler and inspects any new fit window through its
' private tables. Finally it disposes new windows and restores the saved state. Each check that
' passes is recorded, and the first failure throws, so a written result file always means every
' check passed.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Reflection
Imports System.Web.Script.Serialization

''' <summary>
''' Production-adjacent regression and QA checks that exercise the old native
''' analysis path through its user entry point rather than only through the
''' underlying helper classes.
''' </summary>
Friend Module NativeFitSelectionChecks
    ''' <summary>
    ''' Used by every reflective lookup, so private members of the forms are reachable as well as
    ''' public ones.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' Creates a synthetic legacy native ramp and verifies the complete
    ''' sequence: entry-point rejections, sparse-key protection, compacted
    ''' acquisition identities, native Load initialization and fit continuation.
    ''' </summary>
    Friend Function Run(owner As Form1, outputDirectory As String) As Dictionary(Of String, Object)
        ' CreateDirectory does nothing if the folder exists, so reruns can write into the same
        ' output directory.
        Directory.CreateDirectory(outputDirectory)
        Dim checks As New List(Of String)
        Dim root = Path.Combine(outputDirectory, "synthetic-native-ramp")
        Dim experiments = New carpetasExperimento()
        ' The native command must select the first remaining acquisition rather
        ' than the excluded key 0, while preserving the original acquisition
        ' identity in the 23-row compacted x-axis.
        experiments.añadir("0", New carpetasYAseleccionadas() With {.Carpeta = "Experiment 1", .Seleccionada = False})
        ' Writes 23 acquisition folders numbered 10 to 32, each holding a procs file and a
        ' 256-point Int32 spectrum at pdata/1. Each folder is registered under keys "1" to "23",
        ' after the excluded key "0".
        For index = 0 To 22
            Dim experimentNumber = 10 + index
            Dim folderName = experimentNumber.ToString(CultureInfo.InvariantCulture)
            Dim processingDirectory = Path.Combine(root, folderName, "pdata", "1")
            Directory.CreateDirectory(processingDirectory)
            ' With these parameters one point spans 4000/(256·400) = 0.0390625 ppm. Point 64
            ' therefore sits at 10 − 2.5 = 7.5 ppm and point 180 at 2.96875 ppm, which match the
            ' selected X values below apart from sign.
            File.WriteAllText(Path.Combine(processingDirectory, "procs"), "##$SI= 256" & vbLf & "##$SW_p= 4000" & vbLf & "##$SF= 400" & vbLf & "##$OFFSET= 10" & vbLf & "##$NC_proc= 0" & vbLf & "##$BYTORDP= 0" & vbLf & "##$DTYPP= 0" & vbLf, Encoding.ASCII)
            ' Gradient goes from 0.08 at index 0 to 0.08 + 0.04·22 = 0.96 at index 22. That gives
            ' the expected G² range of 0.0064 to 0.9216.
            Dim gradient = 0.08 + 0.04 * index
            Using writer As New BinaryWriter(File.Create(Path.Combine(processingDirectory, "1r")))
                For point = 0 To 255
                    Dim value = 1
                    ' The peak decays as exp(−2.5·G²), so ln(height) falls linearly with slope
                    ' −2.5 against G². The second peak uses −3.5, and the slope checks below
                    ' expect exactly these values.
                    If point = 64 Then value = CInt(1000000 * Math.Exp(-2.5 * gradient * gradient))
                    If point = 180 Then value = CInt(400000 * Math.Exp(-3.5 * gradient * gradient))
                    ' Every other point holds 1, so the only signal is at the two selected
                    ' resonance indices.
                    writer.Write(value)
                Next
            End Using
            experiments.añadir((index + 1).ToString(CultureInfo.InvariantCulture), New carpetasYAseleccionadas() With {.Carpeta = "Experiment " & folderName, .Seleccionada = True})
        Next

        ' Preserve all mutable GUI state touched by the check.
        Dim initialState As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        ' These are the main form fields the command may change. They are captured before any
        ' mutation so the Finally block can put them back even when a check throws.
        For Each name In {"experimento", "experimentoactual", "numeroExperimento", "listapSeleccionado", "carpExp", "numero_ajustegrafica", "yaCalculado", "identidad_usuario", "si", "sf", "sweep", "off_set", "cal", "NCPROC", "byteorder"}
            initialState.Add(name, Field(owner, name))
        Next
        ' Any owned window not in this snapshot was opened by the command under test. This drives
        ' both the fit detection and the cleanup.
        Dim existingForms = New HashSet(Of Form)(owner.OwnedForms)
        Dim status = DirectCast(Field(owner, "tsslNotificacion"), ToolStripStatusLabel)
        Dim originalStatus = status.Text
        Dim originalStatusTooltip = status.ToolTipText
        Try
            ' A single experiment pointing at the synthetic root is installed as the current
            ' experiment.
            SetField(owner, "experimento", New experimento() {New experimento("QA SINTÉTICA · entrada nativa", root)})
            SetField(owner, "experimentoactual", 0)
            SetField(owner, "identidad_usuario", 1)
            Dim points = New listapuntosSeleccionados()
            ' Keys start at "0" and run without gaps, which is the layout the sparse-key cases
            ' below break on purpose.
            points.añadir("0", New puntoSeleccioando() With {.iPt = 64, .X = -7.5, .Y = 1000000})
            points.añadir("1", New puntoSeleccioando() With {.iPt = 180, .X = -2.96875, .Y = 400000})
            SetField(owner, "listapSeleccionado", points)
            ' The first case gives an empty acquisition collection, which must be rejected with a
            ' status message and no fit window.
            SetField(owner, "carpExp", New carpetasExperimento())
            InvokeNative(owner)
            Check(NoNewFit(owner, existingForms), "Native Calculate with no acquisitions does not create a broken fit window", checks)
            Check(status.Text.Contains("dos adquisiciones"), "Native Calculate reports how to complete an empty ramp in Spanish", checks)
            ' A rejection must leave the resonance selection and the calculated flag as they were,
            ' so the user can retry.
            Check(CType(Field(owner, "listapSeleccionado"), listapuntosSeleccionados).Count = 2, "Rejected native command preserves the selected resonances", checks)
            Check(Equals(Field(owner, "yaCalculado"), initialState("yaCalculado")), "Rejected native command does not mark the analysis as calculated", checks)

            ' A single selected acquisition cannot form a ramp, so it must also be rejected before
            ' fitting.
            Dim sparseSingle = New carpetasExperimento()
            sparseSingle.añadir("0", New carpetasYAseleccionadas() With {.Carpeta = "Experiment 10", .Seleccionada = True})
            SetField(owner, "carpExp", sparseSingle)
            InvokeNative(owner)
            Check(NoNewFit(owner, existingForms), "Native Calculate rejects a one-acquisition ramp before fitting", checks)

            SetField(owner, "carpExp", experiments)
            ' Valid acquisitions with an empty resonance list isolate the missing-selection path.
            SetField(owner, "listapSeleccionado", New listapuntosSeleccionados())
            InvokeNative(owner)
            Check(NoNewFit(owner, existingForms) AndAlso status.Text.Contains("resonancia"), "Native Calculate rejects a missing resonance selection without a database error", checks)

            SetField(owner, "listapSeleccionado", points)
            ' Keys "1" and "2" without "0" model a sparse resonance collection. Code that indexes
            ' from "0" would hit a missing point.
            Dim sparseResonances = New listapuntosSeleccionados()
            sparseResonances.añadir("1", New puntoSeleccioando() With {.iPt = 64})
            sparseResonances.añadir("2", New puntoSeleccioando() With {.iPt = 180})
            SetField(owner, "listapSeleccionado", sparseResonances)
            InvokeNative(owner)
            Check(NoNewFit(owner, existingForms) AndAlso status.Text.Contains("incompleta"), "Sparse resonance keys are rejected before dereferencing a missing point", checks)

            SetField(owner, "listapSeleccionado", points)
            ' Acquisition keys "1" and "2" without "0" check the same rule on the acquisition
            ' side.
            Dim sparseExperiments = New carpetasExperimento()
            sparseExperiments.añadir("1", New carpetasYAseleccionadas() With {.Carpeta = "Experiment 10", .Seleccionada = True})
            sparseExperiments.añadir("2", New carpetasYAseleccionadas() With {.Carpeta = "Experiment 11", .Seleccionada = True})
            SetField(owner, "carpExp", sparseExperiments)
            InvokeNative(owner)
            Check(NoNewFit(owner, existingForms) AndAlso status.Text.Contains("incompleta"), "Sparse acquisition keys are rejected before opening an incomplete fit", checks)

            SetField(owner, "carpExp", experiments)
            Dim translated As carpetasExperimento = Nothing
            Dim translateError As String = Nothing
            ' The translation step is called directly to check compaction. It should keep keys "1"
            ' to "23" as compacted keys "0" to "22" and drop the unselected key "0".
            Check(owner.TryGetNativeFitFolders(translated, translateError) AndAlso translated.Count = 23, "Native ramp compacts only the 23 selected acquisitions", checks)
            Check(translated("0").Carpeta = "Experiment 10" AndAlso translated("22").Carpeta = "Experiment 32", "Native selected acquisitions retain their original order and identities", checks)
            ' The source collection must still hold all 24 entries with "0" unselected, so
            ' compaction works on a copy-like result.
            Check(experiments.Count = 24 AndAlso Not experiments("0").Seleccionada, "Compaction does not mutate or select the excluded acquisition", checks)

            ' With valid inputs in place, this call is expected to open exactly one fit window.
            InvokeNative(owner)
            Dim fits = owner.OwnedForms.Where(Function(window) Not existingForms.Contains(window) AndAlso TypeOf window Is ajusteGrafica).Cast(Of ajusteGrafica)().ToArray()
            Check(fits.Length = 1 AndAlso Not fits(0).IsDisposed, "The real native command opens its fit through the actual Load event", checks)
            Dim fit = fits(0)
            ' Timers are stopped before pumping messages, so periodic handlers do not change the
            ' tables while they are read.
            StopTimers(fit)
            ' Processes pending window messages so work queued by the Load event finishes before
            ' the tables are inspected.
            Application.DoEvents()
            Dim signals = CType(Field(fit, "odtDatos"), DataTable)
            Dim fitPoints = CType(Field(fit, "odtPuntos"), DataTable)
            ' 46 rows are 23 acquisitions times 2 resonances, and one regression row is expected
            ' per resonance.
            Check(signals.Rows.Count = 46 AndAlso fitPoints.Rows.Count = 2, "Native Load produces all 23 points for both selected resonances", checks)
            Check(Field(fit, "myPane") IsNot Nothing, "Native Load initializes its own graph pane without test pre-initialization", checks)
            For resonance = 0 To 1
                ' Column 0 holds the resonance index, and column 7 is treated as the include flag.
                Dim rows = signals.Rows.Cast(Of DataRow).Where(Function(row) Convert.ToInt32(row(0), CultureInfo.InvariantCulture) = resonance).ToArray()
                Check(rows.Length = 23 AndAlso rows.All(Function(row) Convert.ToBoolean(row(7), CultureInfo.InvariantCulture)), "Native signal " & resonance.ToString(CultureInfo.InvariantCulture) & " contains 23 included points", checks)
                ' Require the native column order too: otherwise a change in
                ' graphed values or acquisition identities could go unnoticed.
                Check(Convert.ToString(rows(0)(10), CultureInfo.InvariantCulture) = "Experiment 10" AndAlso
                        Convert.ToString(rows(22)(10), CultureInfo.InvariantCulture) = "Experiment 32",
                    "Native point metadata maps to the selected acquisitions rather than the excluded first folder", checks)
                ' Column 1 is read as G²; the first row should be 0.08² and the last 0.96².
                Dim firstG2 = Convert.ToDouble(rows(0)(1), CultureInfo.InvariantCulture)
                Dim lastG2 = Convert.ToDouble(rows(22)(1), CultureInfo.InvariantCulture)
                Check(Math.Abs(firstG2 - 0.0064R) < 1.0E-15R, "Native default begins at G²=0.0064, actual=" & firstG2.ToString("R", CultureInfo.InvariantCulture), checks)
                Check(Math.Abs(lastG2 - 0.9216R) < 0.000000000001R, "Native 23-point ramp ends at G²=0.9216, actual=" & lastG2.ToString("R", CultureInfo.InvariantCulture), checks)
                Dim slope = Convert.ToDouble(fitPoints.Rows(resonance)(1), CultureInfo.InvariantCulture)
                ' For resonance 0 the expected slope is −2.5 and for resonance 1 it is −3.5, so
                ' slope + 2.5 + resonance is near zero. The tolerance absorbs the CInt rounding of
                ' the peak heights.
                Check(Math.Abs(slope + 2.5R + resonance) < 0.00002R, "Native synthetic attenuation retains the historical linear regression for signal " & resonance.ToString(CultureInfo.InvariantCulture) & ", actual m=" & slope.ToString("R", CultureInfo.InvariantCulture), checks)
            Next
            Check(fit.CanContinueToDiffusion(translateError), "The valid native fit can continue to diffusion", checks)
            ' The command must work from the compacted copy and leave the form's 24-entry
            ' collection in place.
            Check(CType(Field(owner, "carpExp"), carpetasExperimento).Count = 24, "Native command preserves the original acquisition selection collection", checks)

            ' A subsequent invocation of the native calculation must reject
            ' malformed fit inputs before recalculating the previously
            ' rendered analysis.
            Dim originalPointCount = signals.Rows.Count
            ' An empty rectasaajustar is the malformed input. Recalculating must then fail with
            ' InvalidDataException rather than a null dereference.
            fit.rectas_ajustas(New rectasaajustar())
            ExpectRejected(Sub() InvokeFitCalculation(fit), "Malformed initial fit input raises an input error instead of NullReferenceException", checks)
            ' The row count from the successful fit must survive the rejected recalculation.
            Check(signals.Rows.Count = originalPointCount, "Rejected malformed input does not clear already fitted points", checks)

            ' Default numerical-culture display must not alter a custom user
            ' gradient. A decimal comma is meaningful in Spanish and invalid in
            ' invariant parsing, so it is the exact production regression.
            Using validationFit As New ajusteGrafica()
                Dim startField = CType(Field(validationFit, "tstbStartG2"), ToolStripTextBox)
                ' "0,12" uses a decimal comma, which invariant parsing rejects, and "0.12" uses a
                ' decimal point. Each label must come back unchanged.
                For Each userValue In {"Sigmoid", "0,12", "0.12"}
                    startField.Text = userValue
                    validationFit.NormalizeInitialFitGradient()
                    Check(startField.Text = userValue, "Default-culture correction preserves the custom gradient label: " & userValue, checks)
                Next
            End Using
        Finally
            ' Runs even when a check throws. Every window opened during the test gets its timers
            ' stopped and is disposed before the form's fields are restored.
            For Each form In owner.OwnedForms.Where(Function(candidate) Not existingForms.Contains(candidate)).ToArray()
                StopTimers(form)
                form.Dispose()
            Next
            ' Restore each public/private mutable field touched by the test.
            For Each item In initialState
                SetField(owner, item.Key, item.Value)
            Next
            ' The status label is restored apart from the field list, because its Text and
            ' ToolTipText were changed in place rather than by field assignment.
            status.Text = originalStatus
            status.ToolTipText = originalStatusTooltip
        End Try

        ' "passed" is a constant True because this line is reached only after every Check has
        ' succeeded.
        Dim result = New Dictionary(Of String, Object) From {
            {"passed", True},
            {"checks", checks},
            {"count", checks.Count},
            {"source", "Synthetic native command with 23 selected Int32 acquisitions and two resonances"},
            {"myPanePreinitializedByTest", False},
            {"databaseSaveInvoked", False}}
        ' JSON is written as UTF-8 without a byte order mark.
        File.WriteAllText(Path.Combine(outputDirectory, "native-fit-selection-result.json"), New JavaScriptSerializer().Serialize(result), New UTF8Encoding(False))
        Return result
    End Function

    ''' <summary>
    ''' Executes the old native command on a real legacy Bruker ramp and
    ''' verifies that its complete window initializes itself and that all 23
    ''' selected acquisitions feed a successful fit. A byte hash confirms that
    ''' the source files are not mutated.
    ''' </summary>
    Friend Function RunReal(owner As Form1, outputDirectory As String, sourceRoot As String) As Dictionary(Of String, Object)
        ' The source root is made absolute so the recorded paths and the experiment name do not
        ' depend on the working directory.
        Directory.CreateDirectory(outputDirectory)
        sourceRoot = Path.GetFullPath(sourceRoot)
        Dim checks As New List(Of String)
        Dim inputs As New List(Of Dictionary(Of String, Object))
        Dim experiments = New carpetasExperimento()
        experiments.añadir("0", New carpetasYAseleccionadas() With {.Carpeta = "Experiment 1", .Seleccionada = False})
        ' For each acquisition 10 to 32 three files are required: the processed spectrum, its
        ' procs file and acqus. That makes 69 hashes taken before the command runs.
        For experimentNumber = 10 To 32
            For relativePath = 0 To 2
                Dim item As String =
                    If(relativePath = 0,
                        Path.Combine("pdata", "1", "1r"),
                        If(relativePath = 1, Path.Combine("pdata", "1", "procs"), "acqus"))
                Dim fullPath = Path.Combine(sourceRoot, experimentNumber.ToString(CultureInfo.InvariantCulture), item)
                ' Existence is checked first, so a missing file fails with a clear message instead
                ' of an exception from the hash.
                Check(File.Exists(fullPath), "Real native input exists: " & experimentNumber.ToString(CultureInfo.InvariantCulture) & "/" & item, checks)
                inputs.Add(New Dictionary(Of String, Object) From {{"file", fullPath}, {"sha256", FileHash(fullPath)}})
            Next
            ' experimentNumber − 9 gives keys "1" to "23", following the excluded key "0", like
            ' the synthetic run.
            experiments.añadir((experimentNumber - 9).ToString(CultureInfo.InvariantCulture), New carpetasYAseleccionadas() With {.Carpeta = "Experiment " & experimentNumber.ToString(CultureInfo.InvariantCulture), .Seleccionada = True})
        Next

        ' Only acquisition 10's procs is parsed. Its parameters place the resonance anchors for
        ' the whole ramp.
        Dim processingFile = Path.Combine(sourceRoot, "10", "pdata", "1", "procs")
        LegacyAnalysisSafety.RequireSupportedBrukerFormat(processingFile)
        Dim parameters As New Dictionary(Of String, Double)(StringComparer.Ordinal)
        ' A later line with the same name overwrites an earlier one. A name that never appears
        ' causes a KeyNotFoundException when it is read below.
        For Each line In File.ReadLines(processingFile)
            For Each name In {"SI", "SW_p", "SF", "OFFSET"}
                Dim prefix = "##$" & name & "="
                If line.StartsWith(prefix, StringComparison.Ordinal) Then parameters(name) = Double.Parse(line.Substring(prefix.Length).Trim(), CultureInfo.InvariantCulture)
            Next
        Next
        Dim size = CInt(parameters("SI"))
        ' Despite the variable name, this is ppm per point: spectral width divided by points and
        ' by spectrometer frequency.
        Dim hertzPerPoint = parameters("SW_p") / (parameters("SI") * parameters("SF"))
        Dim selectedPoints = New listapuntosSeleccionados()
        Dim selectedSampleIndices As New List(Of Integer)
        For Each resonancePpm In {3.54R, 0.96R}
            ' The anchor index is counted from OFFSET at point 0. With the synthetic parameters,
            ' 3.54 ppm gives (10 − 3.54)/0.0390625 = 165.376, which CInt rounds to 165.
            Dim sampleIndex = CInt((parameters("OFFSET") - resonancePpm) / hertzPerPoint)
            Check(sampleIndex >= 0 AndAlso sampleIndex < size, "Real resonance anchor is inside the first processed spectrum", checks)
            ' Keys follow the running count, so the two anchors get "0" and "1" with no gaps.
            selectedPoints.añadir(selectedPoints.Count.ToString(CultureInfo.InvariantCulture), New puntoSeleccioando() With {.iPt = sampleIndex, .X = resonancePpm})
            selectedSampleIndices.Add(sampleIndex)
        Next

        Dim initialState As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        For Each name In {"experimento", "experimentoactual", "numeroExperimento", "listapSeleccionado", "carpExp", "numero_ajustegrafica", "yaCalculado", "identidad_usuario", "si", "sf", "sweep", "off_set", "cal", "NCPROC", "byteorder"}
            initialState.Add(name, Field(owner, name))
        Next
        Dim existingForms = New HashSet(Of Form)(owner.OwnedForms)
        Dim status = DirectCast(Field(owner, "tsslNotificacion"), ToolStripStatusLabel)
        Dim originalStatus = status.Text
        Dim originalStatusTooltip = status.ToolTipText
        ' Declared outside Try so the regression rows copied before cleanup can still reach the
        ' result.
        Dim fitValues As Object = Nothing
        Try
            SetField(owner, "experimento", New experimento() {New experimento(New DirectoryInfo(sourceRoot).Name, sourceRoot)})
            SetField(owner, "experimentoactual", 0)
            SetField(owner, "identidad_usuario", 1)
            SetField(owner, "listapSeleccionado", selectedPoints)
            SetField(owner, "carpExp", experiments)
            InvokeNative(owner)

            ' New ajusteGrafica windows are found the same way as in the synthetic run.
            Dim fits = owner.OwnedForms.Where(Function(window) Not existingForms.Contains(window) AndAlso TypeOf window Is ajusteGrafica).Cast(Of ajusteGrafica)().ToArray()
            Check(fits.Length = 1 AndAlso Not fits(0).IsDisposed, "Real native command opens DRAVAVO adjustment through its actual Load event", checks)
            Dim fit = fits(0)
            StopTimers(fit)
            Application.DoEvents()
            Dim signals = CType(Field(fit, "odtDatos"), DataTable)
            Dim fitPoints = CType(Field(fit, "odtPuntos"), DataTable)
            Check(signals.Rows.Count = 46 AndAlso fitPoints.Rows.Count = 2, "Real native DRAVAVO ramp transfers 23 points for each of two selected resonances", checks)
            For resonance = 0 To 1
                Dim rows = signals.Rows.Cast(Of DataRow).Where(Function(row) Convert.ToInt32(row(0), CultureInfo.InvariantCulture) = resonance).ToArray()
                Check(rows.Length = 23 AndAlso Convert.ToString(rows(0)(10), CultureInfo.InvariantCulture) = "Experiment 10" AndAlso Convert.ToString(rows(22)(10), CultureInfo.InvariantCulture) = "Experiment 32", "Real DRAVAVO acquisition metadata retains the complete selected ramp", checks)
                Dim firstG2 = Convert.ToDouble(rows(0)(1), CultureInfo.InvariantCulture)
                Dim lastG2 = Convert.ToDouble(rows(22)(1), CultureInfo.InvariantCulture)
                Check(Math.Abs(firstG2 - 0.0064R) < 1.0E-15R AndAlso Math.Abs(lastG2 - 0.9216R) < 0.000000000001R, "Real native DRAVAVO ramp uses G²=0.0064..0.9216; actual first=" & firstG2.ToString("R", CultureInfo.InvariantCulture) & ", last=" & lastG2.ToString("R", CultureInfo.InvariantCulture), checks)
                ' Columns 1 to 3 of each regression row must be finite. Real data has no known
                ' slope to compare against.
                Check(LegacyAnalysisSafety.IsFinite(CDbl(fitPoints.Rows(resonance)(1))) AndAlso LegacyAnalysisSafety.IsFinite(CDbl(fitPoints.Rows(resonance)(2))) AndAlso LegacyAnalysisSafety.IsFinite(CDbl(fitPoints.Rows(resonance)(3))), "Real DRAVAVO regression produces finite coefficients", checks)
            Next
            Dim diffusionError As String = Nothing
            Check(fit.CanContinueToDiffusion(diffusionError), "Real native DRAVAVO fit can continue to diffusion", checks)
            ' Copies the row values before the window and its tables are disposed in Finally.
            fitValues = fitPoints.Rows.Cast(Of DataRow).Select(Function(row) row.ItemArray).ToArray()
            ' The bitmap is sized to the whole window, and DrawToBitmap renders the window into it
            ' for the saved image.
            Using bitmap As New Bitmap(fit.Width, fit.Height)
                fit.DrawToBitmap(bitmap, New Rectangle(0, 0, bitmap.Width, bitmap.Height))
                bitmap.Save(Path.Combine(outputDirectory, "real-native-fit.png"), Imaging.ImageFormat.Png)
            End Using
        Finally
            For Each form In owner.OwnedForms.Where(Function(candidate) Not existingForms.Contains(candidate)).ToArray()
                StopTimers(form)
                form.Dispose()
            Next
            For Each item In initialState
                SetField(owner, item.Key, item.Value)
            Next
            status.Text = originalStatus
            status.ToolTipText = originalStatusTooltip
        End Try
        ' Hashes are compared after cleanup, so any write by the command or its windows is caught.
        For Each hash As Dictionary(Of String, Object) In inputs
            Check(FileHash(CStr(hash("file"))) = CStr(hash("sha256")), "Real native input remains byte-identical after the native command", checks)
        Next

        Dim result As New Dictionary(Of String, Object) From {
            {"passed", True},
            {"checks", checks},
            {"count", checks.Count},
            {"source", sourceRoot},
            {"acquisitions", Enumerable.Range(10, 23).ToArray()},
            {"resonanceAnchorsPpm", {3.54R, 0.96R}},
            {"selectedSampleIndices", selectedSampleIndices},
            {"fits", fitValues},
            {"inputHashes", inputs},
            {"myPanePreinitializedByTest", False},
            {"databaseSaveInvoked", False}}
        File.WriteAllText(Path.Combine(outputDirectory, "real-native-fit-result.json"), New JavaScriptSerializer().Serialize(result), New UTF8Encoding(False))
        Return result
    End Function

    ''' <summary>
    ''' Returns the SHA-256 of the file as lowercase hex without separators, so equal contents give
    ''' equal strings.
    ''' </summary>
    Private Function FileHash(filename As String) As String
        Using sha As SHA256 = SHA256.Create(), stream = File.OpenRead(filename)
            Return BitConverter.ToString(sha.ComputeHash(stream)).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' True only when the owner has no new ajusteGrafica window compared with the snapshot.
    ''' </summary>
    Private Function NoNewFit(owner As Form1, original As HashSet(Of Form)) As Boolean
        Return Not owner.OwnedForms.Any(Function(window) Not original.Contains(window) AndAlso TypeOf window Is ajusteGrafica)
    End Function

    ''' <summary>
    ''' Invokes Form1's legacy native button handler.
    ''' </summary>
    Private Sub InvokeNative(owner As Form1)
        ' The handler is called with a null sender and empty event args, as a click with no source
        ' control.
        Dim method = GetType(Form1).GetMethod("tsbCalcular_Click", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        method.Invoke(owner, {Nothing, EventArgs.Empty})
    End Sub

    Private Sub InvokeFitCalculation(fit As ajusteGrafica)
        Dim method = GetType(ajusteGrafica).GetMethod("calcular_pendiente", Flags)
        ' Exceptions thrown inside come back wrapped in TargetInvocationException, which
        ' ExpectRejected unwraps.
        method.Invoke(fit, New Object() {})
    End Sub

    ''' <summary>
    ''' Reads an object field or readable property.
    ''' </summary>
    Private Function Field(instance As Object, name As String) As Object
        ' Fields are looked up before properties. A name that matches neither throws
        ' MissingMemberException, so a typo fails loudly instead of reading null.
        If instance Is Nothing Then Throw New ArgumentNullException(NameOf(instance))
        Dim type = instance.GetType()
        Dim fieldInfo = type.GetField(name, Flags)
        If fieldInfo IsNot Nothing Then Return fieldInfo.GetValue(instance)
        Dim [property] = type.GetProperty(name, Flags)
        If [property] IsNot Nothing AndAlso [property].CanRead Then Return [property].GetValue(instance, Nothing)
        Throw New MissingMemberException(type.FullName, name)
    End Function

    ''' <summary>
    ''' Restores an object field or writable property.
    ''' </summary>
    Private Sub SetField(instance As Object, name As String, value As Object)
        ' Uses the same lookup order as Field. A property without a setter is skipped and ends in
        ' MissingMemberException.
        If instance Is Nothing Then Throw New ArgumentNullException(NameOf(instance))
        Dim type = instance.GetType()
        Dim fieldInfo = type.GetField(name, Flags)
        If fieldInfo IsNot Nothing Then fieldInfo.SetValue(instance, value) : Return
        Dim [property] = type.GetProperty(name, Flags)
        If [property] IsNot Nothing AndAlso [property].CanWrite Then [property].SetValue(instance, value, Nothing) : Return
        Throw New MissingMemberException(type.FullName, name)
    End Sub

    ''' <summary>
    ''' Stops analysis-window timers after GUI QA so the disposal of temporary
    ''' windows cannot leave background work behind.
    ''' </summary>
    Private Sub StopTimers(form As Form)
        ' Only instance fields visible on the form's runtime type are scanned. A field holding no
        ' timer is skipped.
        For Each fieldInfo In form.GetType().GetFields(Flags)
            If GetType(Timer).IsAssignableFrom(fieldInfo.FieldType) Then
                Dim timer = TryCast(fieldInfo.GetValue(form), Timer)
                If timer IsNot Nothing Then timer.Stop()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unwraps the reflection boundary and asserts that validation rejects the
    ''' operation with an explicit InvalidDataException.
    ''' </summary>
    Private Sub ExpectRejected(action As Action, message As String, checks As List(Of String))
        ' Both the wrapped and direct forms of InvalidDataException count as a rejection. Any
        ' other exception propagates unchanged.
        Try
            action()
        Catch ex As Reflection.TargetInvocationException When TypeOf ex.InnerException Is IO.InvalidDataException
            Check(True, message, checks)
            Return
        Catch ex As IO.InvalidDataException
            Check(True, message, checks)
            Return
        End Try
        ' Reached only when the action completes without throwing, which means the malformed input
        ' was accepted.
        Throw New InvalidOperationException("QA failed: " & message)
    End Sub

    Private Sub Check(condition As Boolean, message As String, checks As List(Of String))
        ' The first failing condition ends the run. Only conditions that pass are added to the
        ' list.
        If Not condition Then Throw New InvalidOperationException("QA failed: " & message)
        checks.Add(message)
    End Sub
End Module
