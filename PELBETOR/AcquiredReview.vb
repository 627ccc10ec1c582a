Namespace Focus
    ''' <summary>
    ''' Read-only review of acquired spectra: a fixed signed window around a resonance, its noise
    ''' from equal windows elsewhere in the same spectrum, the S/N ≥ 5 fit of ln(I/I₀) against G²,
    ''' and the Y scale of the spectrum plots.
    ''' </summary>
    Public NotInheritable Class AcquiredReview
        Private Const MinimumSnr As Double = 5
        Private Const MinimumNoiseWindows As Integer = 16
        Private Const MinimumLevels As Integer = 5
        Private Const AutoHalfWidth As Double = 0.1

        Private Sub New()
        End Sub

        ''' <summary>One acquisition's signed-window measurement.</summary>
        Public Class Row
            Public Property Intensity As Double
            Public Property Sigma As Double
            Public Property Snr As Double
            Public Property Windows As Integer
        End Class

        ''' <summary>An ordinary least-squares fit of ln(I/I₀) against G².</summary>
        Public Class Regression
            Public Property LogRatio As Double()
            Public Property Included As Boolean()
            Public Property Slope As Double = Double.NaN
            Public Property Intercept As Double = Double.NaN
            Public Property Rate As Double = Double.NaN
            Public Property RSquared As Double = Double.NaN

            Public Function Predict(x As Double) As Double
                Return Intercept + Slope * x
            End Function
        End Class

        ''' <summary>The Y range of a spectrum plot and the x of the points drawn outside it.</summary>
        Public Class View
            Public Property Detail As Boolean
            Public Property Low As Double
            Public Property High As Double
            Public Property Above As New List(Of Double)()
            Public Property Below As New List(Of Double)()
        End Class

        ''' <summary>
        ''' The signed mean of y within ±halfWidth of centre is the intensity. The noise σ is
        ''' 1.4826 × MAD of the signed means of the other windows of the same width that tile the
        ''' spectrum without touching the signal window; with fewer than 16 of them there is no σ.
        ''' </summary>
        Public Shared Function Measure(x As Double(), y As Double(), centre As Double, halfWidth As Double) As Row
            Dim result As New Row() With {.Intensity = Double.NaN, .Sigma = Double.NaN, .Snr = Double.NaN}
            If x Is Nothing OrElse y Is Nothing OrElse x.Length = 0 OrElse halfWidth <= 0 Then Return result
            Dim count = Math.Min(x.Length, y.Length)
            Dim signal = Enumerable.Range(0, count).Where(Function(i) Math.Abs(x(i) - centre) <= halfWidth).Select(Function(i) y(i)).ToArray()
            If signal.Length > 0 Then result.Intensity = signal.Average()
            ' The points are sorted by x once, so each window's points are found by binary search
            ' rather than by a scan of the whole spectrum.
            Dim order = Enumerable.Range(0, count).Where(Function(i) Not Double.IsNaN(x(i))).OrderBy(Function(i) x(i)).ToArray()
            Dim sorted = order.Select(Function(i) x(i)).ToArray()
            ' Windows are laid from the signal window outwards on both sides, so none overlaps it.
            Dim width = 2 * halfWidth
            Dim means As New List(Of Double)()
            Dim lowest = x.Min(), highest = x.Max()
            For Each direction In {-1, 1}
                Dim start = centre + direction * halfWidth
                Do While If(direction < 0, start - width >= lowest, start + width <= highest)
                    Dim a = Math.Min(start, start + direction * width), b = Math.Max(start, start + direction * width)
                    ' The open interval a < x < b.
                    Dim first = CountBelow(sorted, a, True), last = CountBelow(sorted, b, False)
                    If last > first Then means.Add(Enumerable.Range(first, last - first).Average(Function(k) y(order(k))))
                    start += direction * width
                Loop
            Next
            result.Windows = means.Count
            If means.Count >= MinimumNoiseWindows Then
                Dim centreValue = Median(means)
                result.Sigma = 1.4826 * Median(means.Select(Function(m) Math.Abs(m - centreValue)))
                If result.Sigma > 0 Then result.Snr = result.Intensity / result.Sigma
            End If
            Return result
        End Function

        ''' <summary>
        ''' Points with S/N ≥ 5 that the user did not exclude enter the fit. I₀ is the intensity at
        ''' the lowest G² (the anchor); a rate is given only when the anchor itself is in the fit,
        ''' the fit has five G² levels and the slope decreases.
        ''' </summary>
        Public Shared Function Fit(g2 As Double(), rows As Row(), included As Boolean()) As Regression
            Return Regress(g2, rows, Enumerable.Range(0, g2.Length).Select(Function(i) included(i) AndAlso rows(i) IsNot Nothing AndAlso rows(i).Snr >= MinimumSnr).ToArray(), True)
        End Function

        ''' <summary>The same fit over every point with I > 0, whatever its S/N or exclusion.</summary>
        Public Shared Function AllPositiveControl(g2 As Double(), rows As Row(), included As Boolean()) As Regression
            Return Regress(g2, rows, Enumerable.Range(0, g2.Length).Select(Function(i) rows(i) IsNot Nothing AndAlso rows(i).Intensity > 0).ToArray(), False)
        End Function

        Public Shared Function Status(g2 As Double, row As Row, included As Boolean) As String
            If Not included Then Return "excluida / excluded"
            If row Is Nothing OrElse Double.IsNaN(row.Snr) Then Return "sin ruido / no noise estimate"
            If row.Snr < MinimumSnr Then Return "S/N < 5"
            Return "en el ajuste / fitted"
        End Function

        Private Shared Function Regress(g2 As Double(), rows As Row(), candidates As Boolean(), requireRate As Boolean) As Regression
            Dim count = g2.Length
            Dim anchor = Enumerable.Range(0, count).OrderBy(Function(i) g2(i)).First()
            Dim reference = If(rows(anchor) Is Nothing, Double.NaN, rows(anchor).Intensity)
            Dim result As New Regression() With {.LogRatio = New Double(count - 1) {}, .Included = New Boolean(count - 1) {}}
            For i = 0 To count - 1
                Dim intensity = If(rows(i) Is Nothing, Double.NaN, rows(i).Intensity)
                result.LogRatio(i) = If(intensity > 0 AndAlso reference > 0, Math.Log(intensity / reference), Double.NaN)
                result.Included(i) = candidates(i) AndAlso Not Double.IsNaN(result.LogRatio(i))
            Next
            Dim used = Enumerable.Range(0, count).Where(Function(i) result.Included(i)).ToArray()
            If used.Select(Function(i) g2(i)).Distinct().Count() < 2 Then Return result
            Dim meanX = used.Average(Function(i) g2(i)), meanY = used.Average(Function(i) result.LogRatio(i))
            Dim sxx = used.Sum(Function(i) (g2(i) - meanX) ^ 2)
            Dim sxy = used.Sum(Function(i) (g2(i) - meanX) * (result.LogRatio(i) - meanY))
            Dim syy = used.Sum(Function(i) (result.LogRatio(i) - meanY) ^ 2)
            result.Slope = sxy / sxx
            result.Intercept = meanY - result.Slope * meanX
            result.RSquared = If(syy > 0, sxy * sxy / (sxx * syy), Double.NaN)
            Dim levels = used.Select(Function(i) g2(i)).Distinct().Count()
            If (Not requireRate OrElse result.Included(anchor)) AndAlso levels >= MinimumLevels AndAlso result.Slope < 0 Then result.Rate = -result.Slope
            Return result
        End Function

        ''' <summary>
        ''' mode 0 (Auto) sets the range from the points more than ±0.10 ppm away from the tallest
        ''' signal, so the smaller resonances fill the plot and the tallest is marked; 1 (Full)
        ''' from every point; 2 (Manual) from the user's bounds. Only points with low ≤ x ≤ high
        ''' count.
        ''' </summary>
        Public Shared Function Scale(xs As Double()(), ys As Double()(), low As Double, high As Double, mode As Integer, manualLow As Double, manualHigh As Double) As View
            Dim points As New List(Of KeyValuePair(Of Double, Double))()
            For s = 0 To xs.Length - 1
                For i = 0 To Math.Min(xs(s).Length, ys(s).Length) - 1
                    If xs(s)(i) >= low AndAlso xs(s)(i) <= high AndAlso Not Double.IsNaN(ys(s)(i)) AndAlso Not Double.IsInfinity(ys(s)(i)) Then points.Add(New KeyValuePair(Of Double, Double)(xs(s)(i), ys(s)(i)))
                Next
            Next
            Dim result As New View()
            If mode = 2 Then
                result.Low = manualLow : result.High = manualHigh
            ElseIf points.Count = 0 Then
                result.Low = -1 : result.High = 1
                Return result
            Else
                Dim basis = points
                If mode = 0 Then
                    Dim tallest = points.OrderByDescending(Function(p) Math.Abs(p.Value)).First().Key
                    Dim rest = points.Where(Function(p) Math.Abs(p.Key - tallest) > AutoHalfWidth).ToList()
                    If rest.Count > 0 Then basis = rest
                End If
                Dim minimum = basis.Min(Function(p) p.Value), maximum = basis.Max(Function(p) p.Value)
                Dim margin = If(maximum > minimum, 0.05 * (maximum - minimum), 1)
                result.Low = minimum - margin : result.High = maximum + margin
            End If
            Dim above = points.Where(Function(p) p.Value > result.High).ToList()
            Dim below = points.Where(Function(p) p.Value < result.Low).ToList()
            If above.Count > 0 Then result.Above.Add(above.OrderByDescending(Function(p) p.Value).First().Key)
            If below.Count > 0 Then result.Below.Add(below.OrderBy(Function(p) p.Value).First().Key)
            result.Detail = mode = 0 AndAlso (above.Count > 0 OrElse below.Count > 0)
            Return result
        End Function

        ''' <summary>The number of sorted values below the limit, or up to it when inclusive.</summary>
        Private Shared Function CountBelow(sorted As Double(), limit As Double, inclusive As Boolean) As Integer
            Dim low = 0, high = sorted.Length
            Do While low < high
                Dim middle = (low + high) \ 2
                If sorted(middle) < limit OrElse (inclusive AndAlso sorted(middle) = limit) Then low = middle + 1 Else high = middle
            Loop
            Return low
        End Function

        Private Shared Function Median(values As IEnumerable(Of Double)) As Double
            Dim sorted = values.OrderBy(Function(v) v).ToArray()
            Dim middle = sorted.Length \ 2
            Return If(sorted.Length Mod 2 = 1, sorted(middle), (sorted(middle - 1) + sorted(middle)) / 2)
        End Function
    End Class
End Namespace
