Namespace My
Partial Friend NotInheritable Class MySettings
    ''' <summary>
    ''' Saves every setting with the value it holds. Under Mono a setting that was read but never set
    ''' is written as an empty value, so each one is set to its own value first.
    ''' </summary>
    Public Overrides Sub Save()
        For Each setting As Global.System.Configuration.SettingsProperty In Properties
            Me(setting.Name) = Me(setting.Name)
        Next
        MyBase.Save()
    End Sub
End Class
End Namespace
