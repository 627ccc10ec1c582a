' Checks how the gestionProyectos report form loads archived spectra, using synthetic Int32
' spectrum bytes and text processing parameters built in memory. Each Verify call throws on the
' first failed condition or records its message, so the summary object is only built when every
' check passed. The form is loaded with a valid archive under three cultures, then given malformed
' archives through CheckUnavailable, then the notice layout is handed to SavedReportNumberChecks.
' The thread cultures are restored in Finally, and the summary is written as JSON to the output
' directory.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Threading

Friend Module ArchivedProjectSpectrumChecks

    Friend Function Run(outputDirectory As String) As Object
        Directory.CreateDirectory(outputDirectory)
        Dim checks As New List(Of String)()
        ' The TEMP fingerprint is taken before any form exists, so the later comparison covers
        ' everything that creating and loading the forms does.
        Dim tempDirectory = Path.Combine(Application.StartupPath, "TEMP")
        Dim beforeTempRecursive As String = DescribeDirectory(tempDirectory)
        ' Both cultures are captured here so the Finally block can restore them even when a Verify
        ' throws inside the culture loop.
        Dim originalCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Dim originalUiCulture As CultureInfo = Thread.CurrentThread.CurrentUICulture
        ' Eight samples match "##$SI= 8" in ProcessingBytes; the negative values exercise the
        ' absolute-value step and 1000000 checks that large intensities are kept.
        Dim rawIntensities As Integer() = {0, 1, -3, 7, -11, 1000000, 17, 99}
        Dim spectrum As Byte() = SpectrumBytes(rawIntensities)
        Dim processing As Byte() = ProcessingBytes()
        ' Copies taken before any load let the check after the loop prove that the loader never
        ' writes into the caller's arrays.
        Dim spectrumBefore As Byte() = DirectCast(spectrum.Clone(), Byte())
        Dim processingBefore As Byte() = DirectCast(processing.Clone(), Byte())
        Try
            Using report As New gestionProyectos()
                ' Single throws unless exactly one control with this name exists anywhere in the
                ' form's control tree.
                Dim plot = DirectCast(report.Controls.Find("zgcEspectro", True).Single(), ModernPlotControl)
                ' es-ES and de-DE write decimals with a comma and en-US with a point, so any
                ' culture-dependent parsing in the loader would change the results between passes.
                For Each culture In {"es-ES", "en-US", "de-DE"}
                    Thread.CurrentThread.CurrentCulture = New CultureInfo(culture)
                    Thread.CurrentThread.CurrentUICulture = New CultureInfo(culture)
                    report.LoadArchivedSpectrum(spectrum, processing)
                    Verify(report.ArchivedSpectrumStatus = "Loaded" AndAlso
                           report.ArchivedSpectrumFailure = "", "Valid archived bytes load without a path in " & culture, checks)
                    Verify(plot.GraphPane.CurveList.Count = 1 AndAlso
                           plot.GraphPane.XAxis.Scale.IsReverse, "Archived spectrum retains its reversed historical ppm axis in " & culture, checks)
                    Dim points = plot.GraphPane.CurveList(0).Points
                    ' The test expects one point fewer than stored samples: 8 samples give 7
                    ' preview points.
                    Verify(points.Count = rawIntensities.Length - 1, "Historical report preview length is preserved in " & culture, checks)
                    For index = 0 To points.Count - 1
                        ' X runs from 3 down to 0 in steps of 0.5: index 0 gives 3, index 2 gives
                        ' 2, index 6 gives 0.
                        Dim expectedX = Math.Abs(index * 0.5 - 3)
                        ' The sample is widened to Long before Abs, then doubled; index 2 gives
                        ' |-3| * 2 = 6 and index 5 gives 2000000.
                        Dim expectedY = CLng(Math.Abs(CLng(rawIntensities(index))) * 2)
                        Verify(points(index).X = expectedX AndAlso
                               points(index).Y = expectedY, "Archived coordinate and NC_proc intensity " &
                               index.ToString(CultureInfo.InvariantCulture) & " in " & culture, checks)
                    Next
                    ' Calling SynchronizePlot after the graph pane is filled lets the check
                    ' compare the rendered count with the curve's point count.
                    plot.SynchronizePlot()
                    Verify(plot.RenderedPointCount = points.Count,
                           "OxyPlot renders every retained historical preview point in " & culture, checks)
                Next
                Verify(Enumerable.SequenceEqual(spectrum, spectrumBefore) AndAlso
                       Enumerable.SequenceEqual(processing, processingBefore), "Archived input arrays remain byte-identical", checks)
                ' This variant has no space after the equals sign, unlike the default "##$BYTORDP=
                ' 0" line.
                report.LoadArchivedSpectrum(spectrum, ProcessingBytes("##$BYTORDP=0"))
                Verify(report.ArchivedSpectrumStatus = "Loaded" AndAlso
                       report.ArchivedSpectrumFailure = "",
                       "Valid BYTORDP without a separating space is read consistently", checks)
                ' DBNull for both arguments stands for a project with no stored binaries, which
                ' must give the NotArchived status rather than Unavailable.
                report.LoadArchivedSpectrum(DBNull.Value, DBNull.Value)
                Verify(report.ArchivedSpectrumStatus = "NotArchived" AndAlso
                       report.ArchivedSpectrumFailure = "" AndAlso
                       plot.GraphPane.CurveList.Count = 0,
                       "Projects without binary archives have an explicit empty preview", checks)
                Verify(report.Controls.Find("ArchivedSpectrumNotice", True).Single().Text.Contains("análisis guardado"),
                       "Missing-spectrum notice explains that saved analysis remains available", checks)
                CheckUnavailable(report, spectrum, DBNull.Value, "procs", "Missing processing archive is explicit", checks)
                ' Three bytes are not a whole 4-byte Int32, so the load must fail rather than draw
                ' part of a trace.
                CheckUnavailable(report, New Byte() {1, 2, 3}, processing, "truncado",
                                 "Truncated Int32 archive is rejected without a partial trace", checks)
                CheckUnavailable(report, spectrum, ProcessingBytes("##$BYTORDP= 1"), "BYTORDP",
                                 "Unsupported big-endian archive is explicit", checks)
                CheckUnavailable(report, spectrum, ProcessingBytes("##$DTYPP= 2"), "DTYPP",
                                 "Unsupported sample type is explicit", checks)
                ' Only the SI line is passed here, so SW_p, SF and the other calibration keys are
                ' absent.
                CheckUnavailable(report, spectrum, Encoding.ASCII.GetBytes("##$SI= 8"), "SW_p",
                                 "Missing calibration fields are explicit", checks)
                CheckUnavailable(report, spectrum, ProcessingBytes("##$SI= 0"), "positiva",
                                 "Invalid zero processing dimension is rejected", checks)
                CheckUnavailable(report, spectrum, ProcessingBytes("##$SF= NaN"), "SF",
                                 "Nonfinite processing calibration is rejected", checks)
                CheckUnavailable(report, spectrum, ProcessingBytes("##$NC_proc= 0.5"), "NC_proc",
                                 "Fractional processing exponent is not silently rounded", checks)
                CheckUnavailable(report, SpectrumBytes({1}), processing, "dos muestras",
                                 "A one-sample archive cannot masquerade as a loaded empty preview", checks)
                ' Math.Abs of Integer.MinValue has no Int32 result, so the reader must report the
                ' intensity instead of loading it.
                CheckUnavailable(report, SpectrumBytes({Integer.MinValue, 1}), processing,
                                 "intensidad", "Int32.MinValue cannot be silently truncated by Abs", checks)
                ' Reloading the valid archive after the failures checks that the warning notice
                ' from the last failed load is hidden again.
                report.LoadArchivedSpectrum(spectrum, processing)
                Verify(report.ArchivedSpectrumStatus = "Loaded" AndAlso
                       report.ArchivedSpectrumFailure = "" AndAlso
                       Not report.Controls.Find("ArchivedSpectrumNotice", True).Single().Visible,
                       "Loading a valid archive clears a previous preview warning", checks)
            End Using
            Verify(DescribeDirectory(tempDirectory) = beforeTempRecursive,
                   "No executable TEMP directory or file is created or modified", checks)
            SavedReportNumberChecks.Run(checks)
            ' A fresh form is loaded as not archived first, and the lambda lets CheckNoticeLayout
            ' switch it to a valid archive.
            Using report As New gestionProyectos()
                report.LoadArchivedSpectrum(DBNull.Value, DBNull.Value)
                SavedReportNumberChecks.CheckNoticeLayout(DirectCast(report.Controls.Find("zgcEspectro", True).Single(),
                                                                     ModernPlotControl), "ArchivedSpectrumNotice",
                                                           Sub() report.LoadArchivedSpectrum(spectrum, processing),
                                                           checks)
            End Using
        Finally
            Thread.CurrentThread.CurrentCulture = originalCulture
            Thread.CurrentThread.CurrentUICulture = originalUiCulture
        End Try
        ' The pass and scope flags are fixed literals; this point is only reached when no Verify
        ' has thrown.
        Dim result = New With {
            .name = "Archived spectra and culture-independent saved report plots",
            .passed = True,
            .synthetic = True,
            .checks = checks.Count,
            .items = checks,
            .databaseUsed = False,
            .externalSpectrumFilesUsed = False,
            .historicalPreviewCoordinatesAndLengthPreserved = True,
            .savedReportTextNumbersReadWithoutGrouping = True,
            .scope = "Production archived reader and saved-report plot modes across decimal notations/cultures; no fit recalculation, saved-analysis mutation, or experimental validation."
        }
        ' UTF8Encoding(False) writes the JSON without a byte-order mark.
        File.WriteAllText(Path.Combine(outputDirectory, "archived-spectrum-result.json"),
                          New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(result), New UTF8Encoding(False))
        Return result
    End Function

    ''' <summary>
    ''' A rejected archive must give Unavailable status, a failure text containing the expected
    ''' fragment (case ignored) and an empty plot.
    ''' </summary>
    Private Sub CheckUnavailable(report As gestionProyectos, spectrum As Object,
                                 processing As Object, expected As String,
                                 description As String, checks As List(Of String))
        report.LoadArchivedSpectrum(spectrum, processing)
        Dim plot = DirectCast(report.Controls.Find("zgcEspectro", True).Single(), ModernPlotControl)
        Verify(report.ArchivedSpectrumStatus = "Unavailable" AndAlso
               report.ArchivedSpectrumFailure.IndexOf(expected, StringComparison.OrdinalIgnoreCase) >= 0 AndAlso
               plot.GraphPane.CurveList.Count = 0, description, checks)
    End Sub

    ''' <summary>
    ''' With no replacement the parameters describe a valid little-endian Int32 archive; a
    ''' replacement such as "##$SF= NaN" swaps every line that starts with the same key up to and
    ''' including the equals sign.
    ''' </summary>
    Private Function ProcessingBytes(Optional replacement As String = Nothing) As Byte()
        Dim lines = {"##$BYTORDP= 0", "##$DTYPP= 0", "##$SI= 8",
                     "##$SW_p= 1600", "##$SF= 400",
                     "##$OFFSET= 3", "##$NC_proc= 1"}
        If replacement IsNot Nothing Then
            Dim prefix = replacement.Substring(0, replacement.IndexOf("="c) + 1)
            For index = 0 To lines.Length - 1
                If lines(index).StartsWith(prefix, StringComparison.Ordinal) Then lines(index) = replacement
            Next
        End If
        ' Lines are joined with LF and the text ends with a trailing LF.
        Return Encoding.ASCII.GetBytes(String.Join(vbLf, lines) & vbLf)
    End Function

    ''' <summary>
    ''' BinaryWriter writes each Int32 as 4 little-endian bytes, so 8 samples give 32 bytes.
    ''' </summary>
    Private Function SpectrumBytes(samples As Integer()) As Byte()
        Using stream As New MemoryStream()
            ' Disposing the writer first flushes its buffer, and leaveOpen True keeps the stream
            ' open for ToArray.
            Using writer As New BinaryWriter(stream, Encoding.UTF8, True)
                For Each sample In samples
                    writer.Write(sample)
                Next
            End Using
            Return stream.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' The fingerprint lists each file's path, size and UTC last-write ticks in ordinal path order,
    ''' or "absent" when the directory does not exist.
    ''' </summary>
    Private Function DescribeDirectory(path As String) As String
        If Not Directory.Exists(path) Then Return "absent"
        Const Separator As String = "|"
        Return String.Join(Separator,
                           Directory.GetFiles(path, "*", SearchOption.AllDirectories) _
                               .OrderBy(Function(item) item, StringComparer.Ordinal) _
                               .Select(Function(item) item & ":" &
                                                       New FileInfo(item).Length.ToString(CultureInfo.InvariantCulture) & ":" &
                                                       File.GetLastWriteTimeUtc(item).Ticks.ToString(CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' The first failed condition ends the whole run with its message; passing checks are collected
    ''' for the report.
    ''' </summary>
    Private Sub Verify(condition As Boolean, message As String, checks As List(Of String))
        If Not condition Then Throw New InvalidOperationException(message)
        checks.Add(message)
    End Sub
End Module
