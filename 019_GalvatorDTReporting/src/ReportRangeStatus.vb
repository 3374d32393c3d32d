''' -----------------------------------------------------------------------------
''' <summary>
'''  An enumerations indicating the state of the current range selection
''' </summary>
''' -----------------------------------------------------------------------------
Public Enum ReportRangeStatus
    ''' <summary>
    ''' None is 0, so an unset status is not NoRange.
    ''' </summary>
    None
	NoRange
    TooManyCells
    NoOutputs
    NoInputs
    NoCells
    TooManyCellsInputs
    TooManyCellsOutputs
End Enum
