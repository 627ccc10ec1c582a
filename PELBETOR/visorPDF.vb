''' <summary>
''' Shows a PDF report kept at a fixed path and lets the user open it in the default viewer, save a
''' copy elsewhere, or open the folder that holds it. On load it sets captions from the Idioma
''' setting and enables buttons by whether the file and its folder exist. Open and save check for
''' the file again, because it can disappear while the form is open. Errors from each action are
''' shown in message boxes instead of being thrown.
''' </summary>
Public Class visorPDF
    ''' <summary>
    ''' The form only reads this file under the TEMP subfolder of the startup directory and never
    ''' writes it, so the report must already be there.
    ''' </summary>
    Private ReadOnly ReportPath As String = System.IO.Path.Combine(Application.StartupPath, "TEMP", "doctemp.pdf")

    Private Sub visorPDF_Load(sender As Object, e As EventArgs) Handles Me.Load
        ReportPathTextBox.Text = ReportPath

        ' Values "2" and "3" get English and German captions. Any other value keeps the captions
        ' set in the designer.
        If My.Settings.Idioma = "2" Then
            Me.Text = "PelbeTor: PDF report"
            HeadingLabel.Text = "PDF report"
            DescriptionLabel.Text = "Open the generated report with your default PDF reader, or save a copy."
            OpenPdfButton.Text = "Open PDF"
            SaveCopyButton.Text = "Save a copy…"
            OpenFolderButton.Text = "Open folder"
            CloseButton.Text = "Close"
        ElseIf My.Settings.Idioma = "3" Then
            Me.Text = "PelbeTor: PDF-Bericht"
            HeadingLabel.Text = "PDF-Bericht"
            DescriptionLabel.Text = "Öffnen Sie den erstellten Bericht im Standard-PDF-Programm oder speichern Sie eine Kopie."
            OpenPdfButton.Text = "PDF öffnen"
            SaveCopyButton.Text = "Kopie speichern…"
            OpenFolderButton.Text = "Ordner öffnen"
            CloseButton.Text = "Schließen"
        End If

        ' The folder button is enabled on its own, since TEMP can exist without the report. Then
        ' only the folder can be browsed.
        Dim reportExists = System.IO.File.Exists(ReportPath)
        OpenPdfButton.Enabled = reportExists
        SaveCopyButton.Enabled = reportExists
        OpenFolderButton.Enabled = System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(ReportPath))
        If Not reportExists Then
            ' When the report is missing, this replaces the description set just above, so the
            ' user sees why the buttons are disabled.
            DescriptionLabel.Text = MissingReportMessage()
        End If
    End Sub

    Private Function MissingReportMessage() As String
        ' Any Idioma other than "2" or "3" falls through to the Spanish text.
        If My.Settings.Idioma = "2" Then
            Return "The report file was not found. Generate the report again from the analysis window."
        ElseIf My.Settings.Idioma = "3" Then
            Return "Die Berichtsdatei wurde nicht gefunden. Erstellen Sie den Bericht erneut im Analysefenster."
        End If
        Return "No se encuentra el archivo del informe. Vuelve a generarlo desde la ventana de análisis."
    End Function

    Private Sub OpenPdfButton_Click(sender As Object, e As EventArgs) Handles OpenPdfButton.Click
        If Not System.IO.File.Exists(ReportPath) Then
            MessageBox.Show(Me, MissingReportMessage(), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Try
            ' UseShellExecute lets the operating system open the document with its associated
            ' reader instead of trying to run the PDF as a program.
            Process.Start(New ProcessStartInfo(ReportPath) With {.UseShellExecute = True})
        Catch ex As Exception
            ' Spanish is the default message, and the two checks below overwrite it for Idioma "2"
            ' or "3".
            Dim message = "No se ha podido abrir el lector PDF. Puedes guardar una copia del informe."
            If My.Settings.Idioma = "2" Then message = "The PDF reader could not be opened. You can save a copy of the report."
            If My.Settings.Idioma = "3" Then message = "Das PDF-Programm konnte nicht geöffnet werden. Sie können eine Kopie des Berichts speichern."
            MessageBox.Show(Me, message & Environment.NewLine & ex.Message, Me.Text,
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub SaveCopyButton_Click(sender As Object, e As EventArgs) Handles SaveCopyButton.Click
        If Not System.IO.File.Exists(ReportPath) Then
            MessageBox.Show(Me, MissingReportMessage(), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Using dialog As New SaveFileDialog()
            ' Reuses the localized button caption as the dialog title.
            dialog.Title = SaveCopyButton.Text
            dialog.Filter = "PDF (*.pdf)|*.pdf"
            dialog.DefaultExt = "pdf"
            dialog.AddExtension = True
            dialog.OverwritePrompt = True
            dialog.FileName = "PelbeTor-report.pdf"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                ' Full paths are compared without regard to case. If the user picks the report
                ' file itself, no copy is made onto itself.
                If Not String.Equals(System.IO.Path.GetFullPath(dialog.FileName), System.IO.Path.GetFullPath(ReportPath), StringComparison.OrdinalIgnoreCase) Then
                    System.IO.File.Copy(ReportPath, dialog.FileName, True)
                End If
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End Using
    End Sub

    Private Sub OpenFolderButton_Click(sender As Object, e As EventArgs) Handles OpenFolderButton.Click
        Try
            ' Opens the TEMP folder in the shell's file browser. If that fails, the error is shown
            ' in a message box.
            Process.Start(New ProcessStartInfo(System.IO.Path.GetDirectoryName(ReportPath)) With {.UseShellExecute = True})
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub
End Class
