Namespace My
    Partial Friend NotInheritable Class MySettings
        ' Mono saves a user setting that was never assigned in the session as an empty value
        ' (so Idioma "1" would come back as ""); assigning each one to itself before the save
        ' makes it write the real value.
        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each name As String In {"Idioma", "MiPrimeraVez", "PathBBDDLocal"}
                Me(name) = Me(name)
            Next
        End Sub
    End Class
End Namespace
