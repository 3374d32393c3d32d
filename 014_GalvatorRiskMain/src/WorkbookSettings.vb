Public Class WorkbookSettings
#Region "Constants"
    Public Const SIM_SETTINGS_STANDARD_PREFIX As String = "_AtRisk_SimSetting_"
    Public Const WHATIF_SETTINGS_STANDARD_PREFIX As String = "_AtRisk_WhatIfSetting_"
    Public Const REPORT_SETTINGS_STANDARD_PREFIX As String = "_AtRisk_ReportsSetting_"
#End Region
End Class
