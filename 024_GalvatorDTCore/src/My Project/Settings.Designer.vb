Option Strict On
Option Explicit On

Namespace My

    ''' <summary>User settings of Settings.settings: the telemetry user and licence key.</summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property UserId() As String
            Get
                Return CType(Me("UserId"), String)
            End Get
            Set(value As String)
                Me("UserId") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LicenseKey() As String
            Get
                Return CType(Me("LicenseKey"), String)
            End Get
            Set(value As String)
                Me("LicenseKey") = value
            End Set
        End Property
    End Class

    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.Galvator.DT.Core.My.MySettings
            Get
                Return Global.Galvator.DT.Core.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
