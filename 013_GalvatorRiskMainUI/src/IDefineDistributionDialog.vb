' Declares the define-distribution dialog's contract. Events carry formula editing, distribution
' selection, overlay and display-format choices outward. The handler writes back through
' FormulaText and FormulaHighlightedSegment and through the exposed graph, distribution panel and
' selector controls. UpdateDialogState is then called to bring the dialog in line with those
' changes.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main

Public Interface IDefineDistributionDialog

#Region "Events"

    ''' <summary>
    ''' StartFreeEditing, CancelFreeEditing and CommitFreeEditing form one edit cycle, and only the
    ''' commit carries the edited function text.
    ''' </summary>
    Event StartFreeEditing()
    Event CancelFreeEditing()
    Event CommitFreeEditing(ByVal p_FunctionText As String)
    Event ReplaceFormulaSelection()
    Event AppendDistribution()
    Event RemoveSelectedDistribution()
    Event FormulaSelectionChanged(ByVal p_SelectedText As DT.XLUtil.TextSegment)
    Event DistributionSelected(ByVal p_DistFunctionName As String)
    Event DisplayGraphFormattingOptions()
    Event ResetSettingsToDefaults()
    Event AddOverlay()
    Event ClearOverlays()
    Event DistributionDisplayFormatSelected(ByVal p_DistributionDisplayFormat As DistDisplayFormat)
    Event DistributionCumulativeOverlaySelected(ByVal p_Option As DistSecondaryAxisOverlay)
    Event AddInputToLibrary()
    ''' <summary>
    ''' A handler can set p_ActuallyCloseWindow to False to keep the dialog open. Because the flag
    ''' is ByRef, the raiser sees that assignment after RaiseEvent.
    ''' </summary>
    Event HandleDialogOK(ByRef p_ActuallyCloseWindow As Boolean)
    Event WrapWithMakeInput()

#End Region

#Region "Properties"

    ReadOnly Property Configuration() As DefineDistributionDialogConfiguration

#End Region

#Region "Accessors"

    Property FormulaText() As String
    ''' <summary>
    ''' This is the same TextSegment type that FormulaSelectionChanged reports, so a reported
    ''' selection can be written straight back as the highlight.
    ''' </summary>
    Property FormulaHighlightedSegment() As DT.XLUtil.TextSegment

#End Region

#Region "Controls"

    ReadOnly Property GraphControl() As DT.Graphing.GraphControl
    ReadOnly Property DistributionPanel() As IDistributionPanel
    ReadOnly Property DistributionSelector() As IPalDistributionSelector


#End Region

#Region "Methods"

    Sub UpdateDialogState()
    Sub SetFocusToDistSelector()

#End Region

End Interface
