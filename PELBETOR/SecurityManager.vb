Imports System.Management

Public Class SecurityManager

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Encodes st character by character, adding a slash after each: non-digits are copied, and a
    ''' digit d at position k (counting from 1) becomes d × 2k × 11. Example: "a1" gives "a/44/",
    ''' since 1 × 4 × 11 = 44.
    ''' </summary>
    Public Function Getnombre_st(ByVal st As String) As String
        Getnombre_st = Nothing
        Dim numero As Double = 0
        Dim divisor As Integer = 1

        For Each ch As Char In st
            If Char.IsDigit(ch) Then
                numero = (Integer.Parse(ch) * (divisor * 2)) * 11
                Getnombre_st &= numero & "/"
            Else
                Getnombre_st &= ch & "/"
            End If
            divisor += 1
        Next

    End Function

    ''' <summary>
    ''' Return Serial number (two unique numbers)
    ''' </summary>
    ''' <returns>serialID string //////   "234908123-6789123"</returns>
    Public Function GetSerial() As String

        'Buscar todas las mac con IP activa en red
        Dim mc As System.Management.ManagementClass = New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim resultado As String = ""
        Dim moc As System.Management.ManagementObjectCollection = mc.GetInstances()

        ' Uses the last IP-enabled adapter's MAC, as LicenciaXML does; an empty result leaves both
        ' numbers at 0.
        For Each item As System.Management.ManagementObject In moc
            If CBool(item("IPEnabled")) Then
                resultado = item("MacAddress").ToString()
            End If
        Next
        mc.Dispose()


        Dim secondMAC As Double = 0
        Dim divisor As Integer = 1

        ' Each digit d at position k sets the value to 12 × old + 22 × d × k, and each hex letter
        ' worth v sets it to 2 × old + 2 × v × k; separators are skipped but still advance k.
        ' Example "1A": 22, then 44 + 40 = 84.
        For Each ch As Char In resultado

            If Char.IsDigit(ch) Then
                secondMAC += (secondMAC + Integer.Parse(ch) * (divisor * 2)) * 11
            ElseIf Char.IsLetter(ch) Then
                Select Case ch.ToString.ToUpper
                    Case "A"
                        secondMAC += secondMAC + (10 * (divisor * 2))
                    Case "B"
                        secondMAC += secondMAC + (11 * (divisor * 2))
                    Case "C"
                        secondMAC += secondMAC + (12 * (divisor * 2))
                    Case "D"
                        secondMAC += secondMAC + (13 * (divisor * 2))
                    Case "E"
                        secondMAC += secondMAC + (14 * (divisor * 2))
                    Case "F"
                        secondMAC += secondMAC + (15 * (divisor * 2))
                End Select
            End If
            divisor += 1
        Next

        Dim firstMAC As Double = 0
        divisor = 1
        ' Same walk with factor 12 instead of 11, so a digit gives 13 × old + 24 × d × k; "1A"
        ' yields 24, then 48 + 40 = 88.
        For Each ch As Char In resultado

            If Char.IsDigit(ch) Then
                firstMAC += (firstMAC + Integer.Parse(ch) * (divisor * 2)) * 12
            ElseIf Char.IsLetter(ch) Then
                Select Case ch.ToString.ToUpper
                    Case "A"
                        firstMAC += firstMAC + (10 * (divisor * 2))
                    Case "B"
                        firstMAC += firstMAC + (11 * (divisor * 2))
                    Case "C"
                        firstMAC += firstMAC + (12 * (divisor * 2))
                    Case "D"
                        firstMAC += firstMAC + (13 * (divisor * 2))
                    Case "E"
                        firstMAC += firstMAC + (14 * (divisor * 2))
                    Case "F"
                        firstMAC += firstMAC + (15 * (divisor * 2))
                End Select
            End If
            divisor += 1
        Next

        ' For "1A" the result is "88-84"; both parts are formatted as Double text.
        Return firstMAC & "-" & secondMAC

    End Function

    Public Function CheckKey(ByVal key As Long) As Boolean
        Dim mac As Long = CLng(GetSerial())

        ' mac² + 53/mac + 113 × mac/4 uses floating-point division, and CLng rounds the sum: mac =
        ' 4 gives 16 + 13.25 + 113 = 142.25, so only key 142 matches.
        Return CLng((mac * mac) + (53 / mac) + (113 * (mac / 4))) = key
    End Function

End Class
