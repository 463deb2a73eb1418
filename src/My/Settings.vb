Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Mono's settings provider saves a value that was never set as empty, so each setting is
        ' set to its own current value (its default, when unchanged) before it is saved.
        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each setting As Global.System.Configuration.SettingsProperty In Me.Properties
                Me(setting.Name) = Me(setting.Name)
            Next
        End Sub

    End Class

End Namespace
