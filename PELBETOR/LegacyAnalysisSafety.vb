' Guards the legacy spectrum analysis against malformed input. It opens a processed spectrum only
' when its length holds whole 4-byte Int32 samples, and it rejects parameter files that declare a
' byte order or data type other than 0. It also clips the peak search window to the valid samples
' and tests whether one signal's included points can support a finite least-squares line. The
' guards report failure by throwing InvalidDataException, except CanFitSignal, which returns False
' with a reason, and none of them changes its input.
Imports System.Globalization
Imports System.IO

Friend Module LegacyAnalysisSafety

    Friend Function OpenInt32ReadOnly(ByVal filename As String) As BinaryReader
        ' FileShare.Read lets this open succeed while another reader holds the file, and
        ' FileAccess.Read lets it open a file marked read-only.
        Dim stream As New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read)

        Try
            ' A 1024-byte file passes as 256 samples, while a 3-byte or empty file is rejected
            ' before any sample is read.
            If stream.Length = 0 OrElse stream.Length Mod 4 <> 0 Then
                Throw New InvalidDataException("El espectro debe contener muestras Int32 completas; el archivo está vacío o truncado.")
            End If
            ' On success the returned reader owns the stream, so the caller releases the file by
            ' disposing the reader.
            Return New BinaryReader(stream)
        Catch
            ' The stream is disposed before rethrowing, so a rejected file's handle is released
            ' and the caller can reopen it at once.
            stream.Dispose()
            Throw
        End Try
    End Function

    Friend Sub RequireSupportedBrukerFormat(ByVal procsFilename As String)
        ' Lines are read lazily and each is tested against both markers. A file lacking a marker
        ' passes, and the first bad value stops the scan.
        For Each line As String In File.ReadLines(procsFilename)
            For Each marker As String In {"##$BYTORDP=", "##$DTYPP="}
                If line.StartsWith(marker, StringComparison.Ordinal) Then
                    Dim value As Integer
                    ' Only an integer equal to 0 is accepted, so "1", "2" and non-numeric text all
                    ' fail. The name in the message is the marker without "##$" and "=", e.g.
                    ' "BYTORDP".
                    If Not Integer.TryParse(line.Substring(marker.Length).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, value) OrElse value <> 0 Then
                        Throw New InvalidDataException("El formato " & marker.Substring(3).TrimEnd("="c) & " del espectro no está soportado. Esta versión lee Int32 little-endian (BYTORDP=0, DTYPP=0).")
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Calcula el máximo del pico alrededor del punto seleccionado validando su intervalo antes de acceder al array.
    ''' </summary>
    Friend Function PeakMaximum(ByVal samples() As coordenadasGrafica, ByVal sampleCount As Integer, ByVal selectedIndex As Integer) As Double
        ' sampleCount may be smaller than the array, so slots at or past it are never read.
        If samples Is Nothing OrElse sampleCount <= 0 OrElse sampleCount > samples.Length OrElse selectedIndex < 0 OrElse selectedIndex >= sampleCount Then
            Throw New InvalidDataException("El punto seleccionado no está dentro del espectro de esta adquisición.")
        End If

        ' The window spans 26 samples on each side, clipped at both ends. With 64 samples, index 0
        ' gives 0 to 26, index 63 gives 37 to 63 and index 32 gives 6 to 58.
        Dim firstIndex As Integer = Math.Max(0, selectedIndex - 26)
        Dim lastIndex As Integer = If((selectedIndex + 26) < (sampleCount - 1), selectedIndex + 26, sampleCount - 1)
        ' Starting from the first window sample rather than a sentinel keeps the result equal to
        ' one of the window's Y values.
        Dim maximum As Double = samples(firstIndex).Y

        For index As Integer = firstIndex To lastIndex
            If maximum < samples(index).Y Then
                maximum = samples(index).Y
            End If
        Next

        Return maximum
    End Function

    Friend Function IsFinite(ByVal value As Double) As Boolean
        Return Not Double.IsNaN(value) AndAlso Not Double.IsInfinity(value)
    End Function

    ''' <summary>
    ''' Verifica la precondición de regresión sin modificar los puntos incluidos.
    ''' </summary>
    Friend Function CanFitSignal(ByVal table As Data.DataTable, ByVal identity As Integer, ByRef reason As String) As Boolean
        ' Only rows of the given identity whose column 7 is True contribute, with column 1 as x
        ' and column 4 as y.
        Dim points As Integer
        Dim sumX, sumY, sumXX, sumYY, sumXY As Double

        For Each row As Data.DataRow In table.Rows
            ' Deleted rows are skipped before their values are read, because a deleted DataRow's
            ' current values cannot be accessed.
            If row.RowState <> Data.DataRowState.Deleted AndAlso Convert.ToInt32(row(0), CultureInfo.InvariantCulture) = identity AndAlso Convert.ToBoolean(row(7), CultureInfo.InvariantCulture) Then
                Dim gradient As Double = Convert.ToDouble(row(1), CultureInfo.InvariantCulture)
                Dim signalIntensity As Double = Convert.ToDouble(row(4), CultureInfo.InvariantCulture)
                If Not IsFinite(gradient) OrElse Not IsFinite(signalIntensity) Then
                    reason = "Hay valores no finitos en los puntos incluidos."
                    Return False
                End If

                sumX += gradient
                sumY += signalIntensity
                sumXX += gradient * gradient
                sumYY += signalIntensity * signalIntensity
                sumXY += gradient * signalIntensity
                points += 1
            End If
        Next

        If points < 2 Then
            reason = "Incluye al menos dos puntos válidos de cada señal."
            Return False
        End If

        ' Each denominator is n times the sum of squares minus the squared sum, which is zero when
        ' all values match. For example, two points at x = 0.08 give 2·0.0128 − 0.16² = 0, so the
        ' fit is refused.
        Dim denominatorX As Double = points * sumXX - sumX * sumX
        Dim denominatorY As Double = points * sumYY - sumY * sumY
        If Not IsFinite(denominatorX) OrElse Not IsFinite(denominatorY) OrElse denominatorX <= 0 OrElse denominatorY <= 0 Then
            reason = "El ajuste necesita gradientes e intensidades distintos y finitos."
            Return False
        End If

        ' Slope, intercept and Pearson r are computed only to confirm that they are finite, and
        ' they are not returned.
        Dim slope As Double = (points * sumXY - sumX * sumY) / denominatorX
        Dim intercept As Double = (sumXX * sumY - sumX * sumXY) / denominatorX
        Dim pearsonR As Double = (points * sumXY - sumX * sumY) / (Math.Sqrt(denominatorX) * Math.Sqrt(denominatorY))
        If Not IsFinite(slope) OrElse Not IsFinite(intercept) OrElse Not IsFinite(pearsonR) Then
            reason = "Los puntos incluidos exceden el intervalo numérico del ajuste."
            Return False
        End If

        ' The reason is cleared on success, so a caller never keeps a message from an earlier
        ' failure.
        reason = ""
        Return True
    End Function

End Module
