Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Mono saves a setting that still holds its default as an empty value, so before a save each
        ' setting is given its own value again and is written as it is.
        Private Sub MySettings_SettingsSaving(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each _objNastavitev As System.Configuration.SettingsProperty In Me.Properties
                Me(_objNastavitev.Name) = Me(_objNastavitev.Name)
            Next
        End Sub

    End Class

End Namespace
