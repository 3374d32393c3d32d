''' <summary>How a DebugLog decides whether it writes.</summary>
Public Enum LogEnabledState
    Disabled = 0
    Enabled = 1
    EnabledBasedOnTriggerFile = 2
    EnabledAlwaysBeforeUpgrade
    LogReset
    SetPerLocalUserProfile
    UseRegistrySetting
End Enum
