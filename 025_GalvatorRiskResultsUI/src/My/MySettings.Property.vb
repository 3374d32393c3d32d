Namespace My

    ''' <summary>My.Settings, the settings instance the designer file's auto-save reads.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.Galvator.Risk.ResultsUI.My.MySettings
            Get
                Return Global.Galvator.Risk.ResultsUI.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
