Imports Galvator.Risk.Main

''' <summary>
''' SetDialogState takes the flags ByVal and only reads them. GetDialogState takes them ByRef,
''' so the user's selection comes back by assigning the caller's variable.
''' </summary>
Public Interface IClearAtRiskDataDialog
    ''' <summary>
    ''' Initializes a ClearAtRiskDataDialog instance with an instance of ClearDataItem
    ''' </summary>
    ''' <param name="p_ItemsToClear">A collection of ClearDataItem flags indicating the data that the user is requesting to be
    ''' cleared</param>
    Sub SetDialogState(p_ItemsToClear As ClearDataItem)

    ''' <summary>
    ''' Copies the state of the dialog to an instance of ClearDataItem
    ''' </summary>
    ''' <param name="p_ItemsToClear">The setting object onto which to copy the dialog state</param>
    Sub GetDialogState(ByRef p_ItemsToClear As ClearDataItem)

    ''' <summary>
    ''' True when the dialog's choices can be accepted.
    ''' </summary>
    Function ValidateDialog() As Boolean

End Interface
