Imports Galvator.DT.XLUtil

''' <summary>
''' Contract for a category-input dialog that raises an event to request an Excel range selector and
''' lets callers set and read back its category choice.
''' </summary>
Public Interface IInputCategoriesDialog

#Region "Events"

    Event DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs)

#End Region

#Region "Method Interface"

    ReadOnly Property Context As Galvator.Risk.Main.RiskContext

    Sub SetDialogState(ByVal p_UseAutomaticCategory As Boolean, ByVal p_SelectedCategory As FlexibleValue, ByVal p_HeadingType As Galvator.Risk.Main.HeadingType)

    ''' <summary>
    ''' Heading type can be set but is not read back.
    ''' </summary>
    Sub GetDialogState(ByRef p_UseAutomaticCategory As Boolean, ByRef p_SelectedCategory As FlexibleValue)

#End Region

End Interface
