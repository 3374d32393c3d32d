' Declares the delegate signatures and the tab enumeration used by the optimization progress
' watcher form, as one partial piece of that class. Each delegate takes no arguments except the
' stop command, which receives a form, and the progress-window update, which receives two Boolean
' flags.
Imports Galvator.DT.CoreUI
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.Native
Imports Galvator.DT.Graphing.Data
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports Galvator.DT.Graphing
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing.Charting
Imports DevExpress.Spreadsheet
Imports Galvator.DT.Graphing.Serialization
Imports System.Data.SqlTypes
Imports Galvator.Risk.Statistics
Imports DevExpress.Utils

''' <summary>
'''     Optimization Progress Watcher Window
''' </summary>
Partial Friend Class OptWatcherWindow
    Inherits GalvatorForm
    Implements IOptWatcherWindowStopped

#Region "Optimizer Log"
#End Region

#Region "Constraints"
#End Region

#Region "Event Delegates"
    Friend Delegate Sub CheckForXLRequestToAskUserAboutSolverAndProcessTheRequestEventHandler()
    Friend Delegate Sub CheckForXLRequestToAskUserWhetherToRunWithPotentiallyInconsistentConstraintsAndProcessTheRequestEventHandler()
    Friend Delegate Sub CommandPause_ProcessEventHandler()
    Friend Delegate Sub CommandResume_ProcessEventHandler()
    ''' <summary>
    ''' Unlike the pause and resume signatures, the stop signature passes a form to its handler.
    ''' </summary>
    Friend Delegate Sub CommandStop_ProcessEventHandler(p_Form As System.Windows.Forms.Form)
    Friend Delegate Sub InitializeAfterFirstTrialIfReadyEventHandler()
    Friend Delegate Sub ProgressWindowsUpdateRequiredEventHandler(p_ForceAupdateOfEverything As Boolean, p_UpdateLastResult As Boolean)
    Friend Delegate Sub ShowSimpleProgressEventHandler()
#End Region

#Region "Dialog Tabs"
    ''' <summary>
    ''' Every member is given its number explicitly, as consecutive integers from 0 to 6. Moving a
    ''' member therefore does not renumber it, but inserting a new one means renumbering the members
    ''' after it.
    ''' </summary>
    Private Enum DialogTabs As Integer
        ProgressTab = 0
        SummaryTab = 1
        LogTab = 2
        PopulationTableTab = 3
        ColorGraphTab = 4
        ConstraintSolverTab = 5
        StoppingOptionsTab = 6
    End Enum
#End Region

End Class
