' Handles application startup by checking command-line switches and running at most one alternate
' mode instead of the normal main window. The switches are tested in a fixed priority: help, help
' audit, visual audit, cloud import, review demo, then smoke test, so the first one present wins.
' Every mode turns off settings saving. Except for help, each mode then initialises
' LegacyEnvironment with a data folder. All modes except review demo also set an exit code and
' cancel startup, so the main form never opens. With no switch, the environment gets Nothing and
' unhandled UI-thread exceptions are reported.
Namespace My
Partial Friend Class MyApplication
    Private Sub LocalStartup(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
        Try
            Dim arguments = e.CommandLine.ToArray()
            Dim smokeIndex = Array.IndexOf(arguments, "--smoke-test")
            Dim reviewIndex = Array.IndexOf(arguments, "--review-demo")
            Dim cloudImportIndex = Array.IndexOf(arguments, "--import-cloud-configuration")
            Dim visualAuditIndex = Array.IndexOf(arguments, "--visual-audit")
            Dim helpAuditIndex = Array.IndexOf(arguments, "--help-audit")
            Dim helpIndex = Array.IndexOf(arguments, "--help")
            If helpIndex >= 0 Then
                SaveMySettingsOnExit = False
                ' The optional argument is whatever token follows the switch: "--help printing"
                ' opens topic "printing", while a bare "--help" falls back to "start".
                Dim topic = If(arguments.Length > helpIndex + 1, arguments(helpIndex + 1), "start")
                ' Application.Run blocks until the help window closes. Only then is startup
                ' cancelled.
                System.Windows.Forms.Application.Run(New LegacyHelpWindow(0, topic))
                e.Cancel = True
                Return
            End If

            If helpAuditIndex >= 0 Then
                SaveMySettingsOnExit = False
                Dim evidence = If(arguments.Length > helpAuditIndex + 1, System.IO.Path.GetFullPath(arguments(helpAuditIndex + 1)), System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "help-audit"))
                LegacyEnvironment.Initialize(System.IO.Path.Combine(evidence, "data"))
                Dim result As Object = HelpChecks.Run(evidence)
                ' The audit result is read through reflection from a boolean property named
                ' "passed". A result without that property makes GetProperty return Nothing, and
                ' the resulting exception reaches the outer Catch, giving exit code 1.
                Environment.ExitCode = If(Convert.ToBoolean(result.GetType().GetProperty("passed").GetValue(result, Nothing)), 0, 1)
                e.Cancel = True
                Return
            End If

            If visualAuditIndex >= 0 Then
                SaveMySettingsOnExit = False
                Dim evidence = If(arguments.Length > visualAuditIndex + 1, System.IO.Path.GetFullPath(arguments(visualAuditIndex + 1)), System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "visual-audit"))
                LegacyEnvironment.Initialize(System.IO.Path.Combine(evidence, "data"))
                Environment.ExitCode = FocusedVisualAudit.Run(evidence)
                e.Cancel = True
                Return
            End If


            If cloudImportIndex >= 0 Then
                SaveMySettingsOnExit = False
                ' This runs before the import so that DataDirectory is set for the result file
                ' written below.
                LegacyEnvironment.Initialize(Nothing)
                Dim imported = False
                Try
                    ' An ArgumentException is not a CloudOperationException, so a missing path
                    ' goes to the outer Catch: it is reported, the exit code is 1, and no result
                    ' file is written.
                    If arguments.Length <= cloudImportIndex + 1 Then Throw New ArgumentException("Falta el archivo de configuración original.")
                    LegacyCloud.ImportConfiguration(System.IO.Path.GetFullPath(arguments(cloudImportIndex + 1)))
                    imported = LegacyCloud.ConfigurationAvailable
                Catch ex As CloudOperationException
                    imported = False
                End Try
                ' The JSON is built by concatenation. A successful import writes
                ' {"passed":true,"networkUsed":false,"userPasswordStored":false}.
                System.IO.File.WriteAllText(System.IO.Path.Combine(LegacyEnvironment.DataDirectory, "cloud-import-result.json"), "{""passed"":" & If(imported, "true", "false") & ",""networkUsed"":false,""userPasswordStored"":false}")
                Environment.ExitCode = If(imported, 0, 1)
                e.Cancel = True
                Return
            End If

            If reviewIndex >= 0 Then
                SaveMySettingsOnExit = False
                ' Without an explicit folder, each run gets a new directory named by the UTC time
                ' to the second.
                Dim evidence = If(arguments.Length > reviewIndex + 1, System.IO.Path.GetFullPath(arguments(reviewIndex + 1)), System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "PelbeTorLegacy", "VisualReview", DateTime.UtcNow.ToString("yyyyMMdd-HHmmss")))
                LegacyEnvironment.Initialize(System.IO.Path.Combine(evidence, "data"))
                AddHandler System.Windows.Forms.Application.ThreadException, Sub(s, a) LegacyEnvironment.ReportError(a.Exception)
                Dim visualMainForm = My.Forms.Form1
                AddHandler visualMainForm.Shown, Sub(s, a)
                                                     ' BeginInvoke queues Prepare on the message loop, so
                                                     ' it runs after the Shown handler returns and the
                                                     ' form is on screen.
                                                     visualMainForm.BeginInvoke(CType(Sub()
                                                                                           Try
                                                                                               LegacyReviewSession.Prepare(visualMainForm, evidence)
                                                                                           Catch processingError As Exception
                                                                                               LegacyEnvironment.ReportError(processingError)
                                                                                           End Try
                                                                                       End Sub, MethodInvoker))
                                                 End Sub
                ' No Cancel is set here, so normal startup continues and Form1 opens.
                Return
            End If
            If smokeIndex >= 0 Then
                SaveMySettingsOnExit = False
                Dim qaOutput = If(arguments.Length > smokeIndex + 1, System.IO.Path.GetFullPath(arguments(smokeIndex + 1)), System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "qa"))
                LegacyEnvironment.Initialize(System.IO.Path.Combine(qaOutput, "data"))
                Environment.ExitCode = LegacySmoke.Run(qaOutput)
                e.Cancel = True
                Return
            End If
            LegacyEnvironment.Initialize(Nothing)
            AddHandler System.Windows.Forms.Application.ThreadException, Sub(s, a) LegacyEnvironment.ReportError(a.Exception)
        Catch ex As Exception
            ' Any exception escaping a mode, or the default initialisation, stops the application
            ' with exit code 1.
            LegacyEnvironment.ReportError(ex)
            e.Cancel = True
            Environment.ExitCode = 1
        End Try
    End Sub
End Class
End Namespace
