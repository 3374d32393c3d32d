Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

''' <summary>
''' GetDialogState takes the settings ByVal, so it cannot return a different instance. The
''' caller must supply the object to fill.
''' </summary>
Public Interface IDataViewerOptionsDialog

#Region "Events"

    Event DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs)

#End Region

    ''' <summary>
    ''' Initializes the state of the Data Viewer Options dialog
    ''' </summary>
    ''' <param name="p_Settings">The associated settings</param>
    Sub SetDialogState(p_Settings As DataViewerOptions)

    ''' <summary>
    ''' Copies the state of the dialog to an instance of DataViewerOptions
    ''' </summary>
    ''' <param name="p_Settings">The settings object onto which to copy the dialog state</param>
    Sub GetDialogState(p_Settings As DataViewerOptions)


End Interface
