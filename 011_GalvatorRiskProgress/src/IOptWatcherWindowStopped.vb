Imports System.Windows.Forms
''' <summary>
''' Implemented by the watcher window; both members take the same stopping options object, which
''' is passed in rather than returned.
''' </summary>
Public Interface IOptWatcherWindowStopped
    ''' <summary>
    ''' Set all form labels and controls to display the current choices in the dialog
    ''' </summary>
    ''' <param name="p_Settings">Root settings object</param>
    Sub SetDialogState(p_Settings As Galvator.Risk.Main.OptStoppingOptions)
    ''' <summary>
    ''' Takes the same stopping options object as SetDialogState and returns nothing, so results
    ''' go into that object.
    ''' </summary>
    Sub GetDialogState(p_Settings As Galvator.Risk.Main.OptStoppingOptions)
End Interface
