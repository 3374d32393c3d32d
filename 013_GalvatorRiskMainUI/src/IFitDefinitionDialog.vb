' Declares the fit definition dialog, which copies a FitDefinition in and out and raises delete,
' range-selection and defaults events.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main

Public Interface IFitDefinitionDialog

#Region "Events"

    Event DeleteFit()
    Event DisplayExcelRangeSelector(ByVal p_Args As DT.XLUtil.ExcelRangeSelectorEventArgs)
    Event SetAsDefaults()
    Event ResetToDefaults()

#End Region

#Region "Properties"
    ReadOnly Property Configuration() As FitDefinitionDialogConfiguration
    ReadOnly Property PrevalidatedFitInput As FitInput
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' The Boolean on each state method marks a call made for resetting to defaults or saving as
    ''' defaults, so the implementation can treat those calls apart from an ordinary load or save.
    ''' </summary>
    Sub SetDialogState(ByVal p_Settings As FitDefinition, ByVal p_ForResetToDefaults As Boolean)
    Sub GetDialogState(ByVal p_Settings As FitDefinition, ByVal p_ForSaveAsDefaults As Boolean)

#End Region

End Interface
