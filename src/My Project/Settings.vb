Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Mono saves a setting still at its default value as empty, so each one is set before saving.
        Private Sub MySettings_SettingsSaving(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each Value As System.Configuration.SettingsPropertyValue In Me.PropertyValues
                Me(Value.Name) = Value.PropertyValue
            Next
        End Sub

    End Class

End Namespace
