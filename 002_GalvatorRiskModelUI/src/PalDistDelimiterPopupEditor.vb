Imports Galvator.Risk.Main
Imports System.ComponentModel

''' <summary>
''' Drop-down editor whose popup (PalDistDelimiterPopupControl) sets the delimiter percentiles and the number
''' of delimited curves.
''' </summary>
<ToolboxItem(True)>
Public Class PalDistDelimiterPopupEditor
    Inherits PalDistPopupEditor(Of PalDistDelimiterPopupInfo, PalDistDelimiterPopupControl)

    ''' <summary>
    ''' The context is not used here; a new info object starts with its own defaults.
    ''' </summary>
    Protected Overrides Function NewInfo(p_Context As RiskContext) As PalDistDelimiterPopupInfo
        Return New PalDistDelimiterPopupInfo()
    End Function

    Protected Overrides Function NewPopupControl(p_Context As RiskContext) As PalDistDelimiterPopupControl
        Return New PalDistDelimiterPopupControl(p_Context)
    End Function

    Protected Overrides Sub SetState(p_Control As PalDistDelimiterPopupControl, p_Info As PalDistDelimiterPopupInfo)
        p_Control.SetState(p_Info)
    End Sub

    ''' <summary>
    ''' Validation runs before anything is copied, so a popup that fails leaves p_Info as it was and
    ''' returns False to the caller.
    ''' </summary>
    Protected Overrides Function GetState(p_Control As PalDistDelimiterPopupControl, p_Info As PalDistDelimiterPopupInfo) As Boolean
        If Not p_Control.ValidatePopup() Then Return False
        p_Control.GetState(p_Info)
        Return True
    End Function

    ' Shows the two percentiles, as "5% - 95%".
    Protected Overrides Function DisplayText(p_Info As PalDistDelimiterPopupInfo) As String
        ' The percent sign in the format multiplies by 100 and "0.##" keeps at most two decimals,
        ' so 0.125 shows as "12.5%" and 0.05 as "5%".
        Return Format(p_Info.LeftPercentile, "0.##%") & " - " & Format(p_Info.RightPercentile, "0.##%")
    End Function
End Class
