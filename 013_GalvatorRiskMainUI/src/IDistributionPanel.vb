' Declares a panel of indexed distribution slots, together with read-only flags that govern which
' edits it allows. The index used by the Distribution and DistributionImage properties is the same
' kind of index reported by the DistributionChanged, OverlayRemoved and MainDistributionReplaced
' events.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports Galvator.Risk.Main

Public Interface IDistributionPanel

#Region "Events"
    ''' <summary>
    ''' The two flags tell the handler whether a MakeInput function was involved and whether the
    ''' whole expression is to be replaced.
    ''' </summary>
    Event DistributionChanged(ByVal p_DistIndex As Integer,
                              ByVal p_WasMakeInputFunction As Boolean,
                              ByVal p_ReplaceWholeExpression As Boolean)
    Event DisplayExcelRangeSelector(ByVal p_Args As DT.XLUtil.ExcelRangeSelectorEventArgs)
    Event OverlayRemoved(ByVal p_DistIndex As Integer)
    Event DistributionHelpRequest(ByVal p_FunctionName As String)
    Event MainDistributionReplaced(ByVal p_DistIndex As Integer, ByVal p_LocalFunction As String)
#End Region

#Region "Properties"
    Property DistributionImage(ByVal p_INdex As Integer) As Bitmap
    Property Redraw As Boolean
    Property IsReadOnly As Boolean
    Property AllowLockIfReadOnly As Boolean
    Property AllowCollectIfReadOnly As Boolean
    Property AllowMultiWay As Boolean
    Property IsRiskMakeInput As Boolean
    ''' <summary>The distribution shown in slot p_Index (0 the main one, then overlays); Nothing for an empty slot.</summary>
    Property Distribution(ByVal p_Index As Integer) As Galvator.Risk.Main.RiskDistributionDefinition
#End Region

#Region "Public Methods"
    Sub ClearDistributions()
    Sub SelectDistribution(ByVal p_Index As Integer)
#End Region

End Interface
