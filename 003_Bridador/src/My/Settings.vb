Namespace My

    ''' <summary>
    ''' Mono writes every setting into user.config on Save, but leaves a value empty unless it was
    ''' assigned since loading; an empty value then reads back as the type's empty value instead
    ''' of the stored or default one. Assigning each value to itself before saving makes Mono write
    ''' them all.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings

        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each prop As System.Configuration.SettingsProperty In Me.Properties
                Me(prop.Name) = Me(prop.Name)
            Next
        End Sub
    End Class
End Namespace
