' Turns values from saved reports into finite Doubles, taking boxed Doubles as they are and text
' with either a decimal point or a decimal comma. ReadValue wraps TryReadValue and raises its
' Spanish reason as an InvalidDataException.
Imports System.Globalization
Imports System.IO

Friend Module SavedReportNumbers

    Private ReadOnly DecimalComma As CultureInfo = CultureInfo.GetCultureInfo("es-ES")

    Friend Function ReadValue(value As Object, Optional field As String = "valor") As Double
        Dim result As Double
        Dim reason As String = Nothing
        If Not TryReadValue(value, result, reason, field) Then Throw New InvalidDataException(reason)
        Return result
    End Function

    Friend Function TryReadValue(value As Object, ByRef result As Double,
                                 ByRef reason As String,
                                 Optional field As String = "valor") As Boolean
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            reason = "Falta " & field & " en el informe guardado."
            Return False
        End If
        If value.GetType() Is GetType(Double) Then
            result = DirectCast(value, Double)
        Else
            ' NumberStyles.Float allows no group separators, so "1.5" parses invariantly, "1,5"
            ' fails there and parses as 1.5 with es-ES, and "1.234,5" is rejected.
            Dim text = Convert.ToString(value, CultureInfo.InvariantCulture)
            If Not Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, result) AndAlso
               Not Double.TryParse(text, NumberStyles.Float, DecimalComma, result) Then
                reason = "El valor de " & field & " del informe guardado no es numérico."
                Return False
            End If
        End If
        ' Boxed Doubles skip parsing but are still checked here.
        If Not LegacyAnalysisSafety.IsFinite(result) Then
            reason = "El valor de " & field & " del informe guardado no es finito."
            Return False
        End If
        reason = ""
        Return True
    End Function
End Module
