' Handles the Excel export menu choice on the diffusion parameters form: if an Excel application
' type can be found, it opens the diffusion report options window as an owned, non-modal form;
' otherwise it warns the user.
Imports System
Imports PdfSharp
Imports System.Security
Imports PdfSharp.Pdf
Imports System.Drawing
Imports OxyPlot.Series
Imports OxyPlot.Axes
Imports PdfSharp.Drawing
Imports OxyPlot.WindowsForms
Imports System.Windows.Forms
Imports System.Globalization.CultureInfo
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Partial Public Class parámetrosDifusion
    Inherits StudioForm

#Region "Export options"

    Private Sub AExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AExcelToolStripMenuItem.Click
        ' Any exception from probing for Excel or building the options window is caught below and
        ' shown as a message instead of propagating.
        Try
            'If the user has no Excel installed, we invite him to do it
            If ExcelApplicationType() Is Nothing Then
                MessageBox.Show("No se puede mostrar el informe. Por favor, instale Microsoft Excel.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                Dim webinterface As New opcionesInformeDifusion
                webinterface.StartPosition = FormStartPosition.CenterScreen
                ' An owned form stays in front of this form and is closed together with it.
                Me.AddOwnedForm(webinterface) 'And we show the window
                webinterface.Show()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub ComenzarCaja(gfx As XGraphics, numero As Integer, titulo As String)

    End Sub

#End Region

End Class
