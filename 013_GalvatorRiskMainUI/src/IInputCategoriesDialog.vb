Imports Galvator.DT.XLUtil

''' <summary>
''' The contract covers only the range-selector request and declares no state methods.
''' </summary>
Public Interface IInputCategoriesDialog

#Region "Events"

    Event DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs)

#End Region

End Interface
