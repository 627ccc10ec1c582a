''' <summary>
''' The spreadsheet application registered under "Excel.Application". Mono has no COM activation
''' and throws for every ProgId; there the class of the referenced Excel assembly that carries that
''' ProgId answers.
''' </summary>
Friend Module ExcelProbe
    Friend Function ExcelApplicationType() As Type
        Try
            Return Type.GetTypeFromProgID("Excel.Application")
        Catch ex As NotImplementedException
            Return GetType(Microsoft.Office.Interop.Excel.Application)
        End Try
    End Function
End Module
