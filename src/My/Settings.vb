Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Mono's settings provider saves a value that was never set as empty, so each setting is
        ' set to its own current value (its default, when unchanged) before it is saved.
        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each setting As Global.System.Configuration.SettingsProperty In Me.Properties
                Me(setting.Name) = Me(setting.Name)
            Next
        End Sub

        ''' <summary>
        ''' Brings the values saved under a previous application version forward once, at the first
        ''' start of a version; later calls keep the current values.
        ''' </summary>
        Public Sub UpgradeOnce()
            If Not UpgradeRequired Then Return
            Upgrade()
            UpgradeRequired = False
            Save()
        End Sub

    End Class

End Namespace
