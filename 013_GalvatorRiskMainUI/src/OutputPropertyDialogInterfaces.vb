#Region "Imports"

Imports Galvator.Risk.Main
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.XLUtil

#End Region

''' <summary>
''' Passed with DisplayOutputPropertiesDialog so the handler can return the edited output
''' definition to the range dialog.
''' </summary>
Public Delegate Sub DisplayOutputPropertiesCallback(p_OutputDefiniion As RiskOutputDefinition)

''' <summary>
''' Simple form of the add-output dialog. DisplayAdvancedDialog switches to the advanced form,
''' whose ShowSimpleDialog switches back. Both forms share the same state method signatures, so
''' one RiskOutputDefinition can move between them.
''' </summary>
Public Interface IAddOutputSimpleDialog

#Region "Events"

    Event DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs)
    Event RemoveOutput()
    Event DisplayAdvancedDialog()

    ''' <summary>
    ''' This event fires when the automatic name is erased by the user
    ''' </summary>
    Event AutomaticNameRemoved()

#End Region

    ''' <summary>
    ''' Initializes the state of the AddOutputSimple dialog
    ''' </summary>
    ''' <param name="p_Settings">The associated output settings</param>
    ''' <remarks>WARNING: This function MODIFIES p_Settings by filling in the
    ''' CollectMean member if it is a "smart collect" output</remarks>
    Sub SetDialogState(p_Settings As RiskOutputDefinition, p_AutomaticName As String)

    ''' <summary>
    ''' Copies the state of the dialog to an instance of RiskOutputDefinition
    ''' </summary>
    ''' <param name="p_Settings">The output settings object onto which to copy the dialog state</param>
    Sub GetDialogState(p_Settings As RiskOutputDefinition)
End Interface

''' <summary>
''' Advanced form of the add-output dialog. Its state methods match the simple form, including
''' the side effect on CollectMean in SetDialogState.
''' </summary>
Public Interface IAddOutputAdvancedDialog

#Region "Events"

    Event DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs)
    Event RemoveOutput()
    Event ShowSimpleDialog()

    ''' <summary>
    ''' This event fires when the automatic name is erased by the user
    ''' </summary>
    Event AutomaticNameRemoved()

#End Region

    ''' <summary>
    ''' Initializes the state of the AddOutputAdvanced dialog
    ''' </summary>
    ''' <param name="p_Settings">The associated output settings</param>
    ''' <remarks>WARNING: This function MODIFIES p_Settings by filling in the
    ''' CollectMean member if it is a "smart collect" output</remarks>
    Sub SetDialogState(p_Settings As RiskOutputDefinition, p_AutomaticName As String)

    ''' <summary>
    ''' Copies the state of the dialog to an instance of RiskOutputDefinition
    ''' </summary>
    ''' <param name="p_Settings">The output settings object onto which to copy the dialog state</param>
    Sub GetDialogState(p_Settings As RiskOutputDefinition)
End Interface

''' <summary>
''' The range dialog has no state methods of its own. Per-output properties go through
''' DisplayOutputPropertiesDialog and its callback.
''' </summary>
Public Interface IAddOutputRangeDialog

#Region "Events"

    Event DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs)
    Event RemoveOutputRange()
    Event DisplayOutputPropertiesDialog(p_OutputDefinition As RiskOutputDefinition, p_Callback As DisplayOutputPropertiesCallback)
    ''' <summary>
    ''' p_OutputNames is ByRef, so a handler can replace the whole dictionary, not only its
    ''' entries.
    ''' </summary>
    Event UpdateOutputNamesForSRAModel(p_ExcelRange As Range, ByRef p_OutputNames As Dictionary(Of String, String))

#End Region

End Interface
