Option Explicit On
Option Strict On

''' <summary>
''' The estimated size is a Long, so values above Integer.MaxValue fit. GetDialogState takes the
''' settings ByVal, so the caller's variable cannot be replaced.
''' </summary>
Public Interface ISaveSimulationDataDialog

#Region "Methods"

    ''' <summary>
    ''' Set the dialog's current state
    ''' </summary>
    ''' <param name="p_Settings">The state object</param>
    Sub SetDialogState(p_Settings As Galvator.Risk.Main.SimulationDataStorageSettings, p_EstimatedFileSize As Long)

    ''' <summary>
    ''' Retrieve the dialog's current state.
    ''' </summary>
    ''' <param name="p_Settings">The state object.</param>
    Sub GetDialogState(p_Settings As Galvator.Risk.Main.SimulationDataStorageSettings)

#End Region

End Interface
