Imports System.Threading
Imports System.Drawing
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraEditors.ViewInfo
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Native
Imports DevExpress.Utils
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class OptWatcherWindow
    Inherits Galvator.DT.CoreUI.GalvatorForm
    Implements IOptWatcherWindowStopped

#Region "Declarations"

#Region "Events"
    ' *** ProgressWinodw calls this event in its ProgressWindows_ShowSimpleProgress event handler ***
    Friend Event ShowSimpleProgress As ShowSimpleProgressEventHandler

    ' *** ProgressWinodw calls this event in its SimpleProgress_InitializeAfterFirstTrialIfReady event handler ***
    Friend Event InitializeAfterFirstTrialIfReady As InitializeAfterFirstTrialIfReadyEventHandler

    ' *** ProgressWinodw calls this event in its SimpleProgress_ProgressWindowsUpdateRequired event handler ***
    Friend Event ProgressWindowsUpdateRequired As ProgressWindowsUpdateRequiredEventHandler

    ' *** ProgressWinodw calls this event in its SimpleProgress_CheckForXLRequestToAskUserAboutSolverAndProcessTheRequest event handler ***
    Friend Event CheckForXLRequestToAskUserAboutSolverAndProcessTheRequest As CheckForXLRequestToAskUserAboutSolverAndProcessTheRequestEventHandler

    ' *** ProgressWinodw calls this event in its SimpleProgress_CheckForXLRequestToAskUserWhetherToRunWithPotentiallyInconsistentConstraintsAndProcessTheRequest event handler ***
    Friend Event CheckForXLRequestToAskUserWhetherToRunWithPotentiallyInconsistentConstraintsAndProcessTheRequest As CheckForXLRequestToAskUserWhetherToRunWithPotentiallyInconsistentConstraintsAndProcessTheRequestEventHandler

    ''' <summary>
    ''' Typed as Object, so members used on this log are bound only at run time and are not checked
    ''' when compiling.
    ''' </summary>
    Private m_DebugLog As Object

    ''' <summary>
    ''' EFC.MatrixColumnARange column key 
    ''' </summary>
    ''' <remarks></remarks>
    Private Const ACGColumnKeyRowHeader As String = "ACGColumnKeyRowHeader"
    Private Const ACGColumnKeyTrial As String = "ACGColumnKeyTrial"
    Private Const ACGColumnKeyResult As String = "ACGColumnKeyResult"
    ''' <summary>
    ''' Unlike the LOG and POP prefixes, this prefix has no trailing underscore. Code that builds or
    ''' splits these keys must not assume one.
    ''' </summary>
    Private Const ACGColumnKeyAdjustableCellPrefix As String = "ACGColumnKeyAdjustableCellPrefix"
  
    ''' <summary>
    ''' EFC.ObjectiveSummaryTableMatrixColumnARange column keys (each column key includes +1 (0 index array) based column index)
    ''' </summary>
    ''' <remarks></remarks>
    Private Const LOGColumnKeyTrial As String = "LOGColumnKeyTrial"
    Private Const LOGColumnKeyElapsedTime As String = "LOGColumnKeyElapsedTime"
    Private Const LOGColumnKeyIterations As String = "LOGColumnKeyIterations"
    Private Const LOGColumnKeyResult As String = "LOGColumnKeyResult"
    Private Const LOGColumnKeyOutputMean As String = "LOGColumnKeyOutputMean"
    Private Const LOGColumnKeyOutputStdDev As String = "LOGColumnKeyOutputStdDev"
    Private Const LOGColumnKeyOutputMin As String = "LOGColumnKeyOutputMin"
    Private Const LOGColumnKeyOutputMax As String = "LOGColumnKeyOutputMax"
    ''' <summary>
    ''' The prefix and the 1-based column index together make the key. For example, the gene at
    ''' array index 2 gets the key "LOGColumnKeyGenesPrefix_3".
    ''' </summary>
    Private Const LOGColumnKeyGenesPrefix As String = "LOGColumnKeyGenesPrefix_"
    Private Const LOGColumnKeyEFFormula As String = "LOGColumnKeyEFFormula"
   
    ''' <summary>
    ''' Hard and soft constraints have separate prefixes, so the same constraint index can appear in
    ''' both without their column keys colliding.
    ''' </summary>
    Private Const LOGColumnKeyHardConstraintPrefix As String = "LOGColumnKeyHardConstraintPrefix_"
    Private Const LOGColumnKeySoftConstraintPrefix As String = "LOGColumnKeySoftConstraintPrefix_"
    ''' <summary>
    ''' POPMatrixColumnARange column keys (each column key includes +1 (0 index array) based column index)
    ''' </summary>
    ''' <remarks></remarks>
    Private Const POPColumnKeyIndex As String = "POPColumnKeyIndex"
    Private Const POPColumnKeyResult As String = "POPColumnKeyResult"
    ''' <summary>
    ''' A population column key is the prefix plus the 1-based index. For example, adjustable cell 0
    ''' gets the key "POPColumnKeyAdjustableCellPrefix_1".
    ''' </summary>
    Private Const POPColumnKeyAdjustableCellPrefix As String = "POPColumnKeyAdjustableCellPrefix_"
    ''' <summary>
    ''' 256 currently perfectly prime number of genes given color coverage of the graph
    ''' </summary>
    ''' <remarks></remarks>
    Private Const MAXGENESINCOLORTABLE As Integer = 256
    ''' <summary>
    ''' 256 currently perfectly prime number of organisms given color coverage of the graph
    ''' </summary>
    ''' <remarks></remarks>
    Private Const MAXORGSINCOLORTABLE As Integer = 256
    ''' <summary>
    ''' 1024 genes currently kept in the genomes value array.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const MAXGENESINVALUETABLE As Integer = 1024
    ''' <summary>
    ''' 1024 organisms currently kept in the genomes data array.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const MAXORGSINVALUETABLE As Integer = 1024
    Private Const MAX_PROGRESS_STEPS_TO_SHOW As Integer = 100000
    ''' <summary>
    ''' This limit is declared Long, so comparing it with an Integer count widens the count to Long.
    ''' </summary>
    Private Const MAX_CURVES_TO_SHOW As Long = 10
    ''' <summary>
    ''' These are the column keys of the COS grid: three value columns (best, original and last) and
    ''' two describing columns.
    ''' </summary>
    Private Const COSColumnsKeyBest As String = "COSColumnsKeyBest"
    Private Const COSColumnsKeyOriginal As String = "COSColumnsKeyOriginal"
    Private Const COSColumnsKeyLast As String = "COSColumnsKeyLast"
    Private Const COSColumnsKeyDescription As String = "COSColumnsKeyDescription"
    Private Const COSColumnsKeyFormula As String = "COSColumnsKeyFormula"
    Private m_GraphLastTrials As Graph
    Private m_GraphAllTrials As Graph
    Private m_GraphLastTrialsNumTrialsShown As Integer
    ''' <summary>
    ''' This count is a Double while the last-trials count is an Integer. It can pass the Integer
    ''' range, but above 2^53 whole trial numbers are no longer exact.
    ''' </summary>
    Private m_GraphAllTrialsNumTrialsShown As Double
    ''' <summary>
    ''' Both arrays are rectangular. ReDim Preserve can grow only their last dimension, so row and
    ''' column order decides which one can be extended.
    ''' </summary>
    Private m_AllTrialsGraphData As Double(,)
    Private m_AllTrialsData As Double(,)

    Private m_AllTrialsGraphNumPoints As Integer
    ''' <summary>
    ''' These two lists are parallel, with entry i of each describing the same progress step. Add to
    ''' them and clear them together.
    ''' </summary>
    Private m_ProgressStepsTrialNumbers As List(Of Double)
    Private m_ProgressStepsValues As List(Of Double)

    ''' <summary>
    ''' object oversees what number formatting will be slightly different then the output values number formatting 
    ''' but be displayed in formats that support greatest accuracy for current input values range
    ''' </summary>
    ''' <remarks></remarks>
    Private m_OutputMeanFormatter As DT.XLUtil.OptimizationNumberFormatter
    ''' <summary>
    ''' Each output statistic has its own formatter, so the mean, standard deviation, minimum and
    ''' maximum columns each pick a format for their own value range.
    ''' </summary>
    Private m_OutputStddevFormatter As DT.XLUtil.OptimizationNumberFormatter
    Private m_OutputMinFormatter As DT.XLUtil.OptimizationNumberFormatter
    Private m_OutputMaxFormatter As DT.XLUtil.OptimizationNumberFormatter

    ' *** Keep track when to update color graph
    Private m_LastSeenBestValue As Double
    ''' <summary>
    ''' number of organisms in a single generation in the population to be displayed in color (up to last 256 organisms).
    ''' </summary>
    ''' <remarks>
    ''' for example, diversity graph will keep track of genome values of 256 most recent organisms in the population
    ''' if population contains 1024 organisms
    ''' </remarks>
    Private m_NumOrgsInColorGraph As Integer
    ''' <summary>
    ''' number of genes in every organism to be kept in memory
    ''' </summary>
    ''' <remarks>
    ''' All of the genes are kept in Watcher window but only chosen number of genes will be displayed in the color graph
    ''' </remarks>
    Private m_NumGenesInColorGraph As Integer
    ''' <summary>
    ''' Keeps track of the genomes in graph bitmap
    ''' </summary>
    ''' <remarks></remarks>

    Private m_ColorArray As Integer(,)

    ''' <summary>
    ''' keeps track of the total time spent updated Watcher window based on the events passed from Progress window
    ''' </summary>
    ''' <remarks></remarks>
    Private m_TimeSpentUpdatingPopulationInfo As Long

    ''' <summary>
    ''' Watcher window location settings for next open
    ''' </summary>
    ''' <remarks></remarks>
    Private m_LastSeenTop As Long
    ''' <summary>
    ''' The stored position is a Long, but the form's Top and Left are Integers. Putting it back
    ''' needs a narrowing conversion, which overflows outside the Integer range.
    ''' </summary>
    Private m_LastSeenLeft As Long

    ''' <summary>
    ''' Disable copy to clipboard from excel events during run
    ''' </summary>
    ''' <remarks>
    ''' deprectae
    ''' </remarks>
    Private m_DisableEvents As Boolean
    ''' <summary>
    ''' in run "pause" - Real Time Excel Update check box is disabled
    ''' </summary>
    ''' <remarks>
    ''' check box first should Pause simulation run and than should not let user change the start setting, allowing user to figure on necessary interruption
    ''' without taking a full chance on updating appearnce of the active worksheet(will result in error)
    ''' </remarks>
    Private m_DisableCheckExcelUpdate As Boolean
    ''' <summary>
    ''' in run "pause" - Run and Stop buttons cannot be disabled
    ''' </summary>
    ''' <remarks>
    ''' when suspended by user, can be started or stopped at any time
    ''' </remarks>
    Private m_DisableRunPauseStop As Boolean
    ''' <summary>
    ''' in run "pause" - minimize Watcher button disabled during pause
    ''' </summary>
    ''' <remarks></remarks>
    Private m_DisableCommandMinimizeWatcher As Boolean

    ''' <summary>
    ''' Defines to some extent, general look of the Watcher window ('start new run', 'continue unfinished run', 'stopped' and 'completed').
    ''' </summary>
    ''' <remarks>
    ''' General look of the Watcher window 'continue unfinished run' can also be easly changed with the graphing colors introduced by a user in the past runs.
    ''' </remarks>
    Private m_DialogConfiguration As OptimizationProgressMode

    ''' <summary>
    ''' Define watcher layout, enable/disable events administration, number formatting for output mean, std.dev, etc.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Configuration As OptWatcherConfiguration

    Private m_ProgressInfo As OptProgressInformation

    ''' <summary>
    ''' keeps track of number of times to update screen when progress metric is selected as percent of trials
    ''' </summary>
    ''' <remarks>
    ''' if number of trials > 10 * number of times progress window triggered to update watcher, no need to update the screen
    ''' </remarks>
    Private m_NumberOfTimesToUpdateScreen As Long

    ''' <summary>
    ''' Already initialized optimization solver run!
    ''' </summary>
    ''' <remarks></remarks>
    Private m_GotInitializedAfterFirstTrial As Boolean
    ''' <summary>
    ''' Enable stopping options in run Qronfiguration window and always display to the user!
    ''' </summary>
    ''' <remarks></remarks>
    Private m_AlwaysShowStoppingOptionsModally As Boolean
    ''' <summary>
    ''' Holds the location of target adjustable cell information
    ''' </summary>
    ''' <remarks>
    ''' Location of target adjustable cells is required to automatically populate copy to clipboard from Run Configuration and Resume run
    ''' </remarks>
    Private m_AdjustableCellsInfo As String()

    ''' <summary>
    ''' Keeps track of when new trial is added and flag can be raised to pause Right graph move and give user ability to review the graph lay out
    ''' </summary>
    ''' <remarks></remarks>
    Private m_StopTimer As Boolean

    ''' <summary>
    ''' Keeps track if optimization run is currently contunoue or has already been stopped (either by user or other internal optimization criteria)
    ''' </summary>
    ''' <remarks></remarks>
    Private m_OptimizationStopMode As Boolean

    Private m_StoppingInformation As OptWatcherStoppingInformation

    ''' <summary>
    ''' Holds the current list of constraints information. Includes constraining information along with the constraing values (Constraint and Constaining) + Constraint solver information.
    ''' </summary>
    ''' <remarks>This variable is passed along with LogData from Progress window</remarks>
    Private m_ConstraintsInfo As Generic.List(Of OptProgressConstraintInfo)
    ''' <summary>
    ''' Stores efficient frontier chart data
    ''' </summary>
    ''' <remarks></remarks>
    Private m_AllTrialsGraphDataArrays As Generic.List(Of Double(,))

    ''' <summary>
    ''' These arrays are indexed by curve, like the entries of m_AllTrialsGraphDataArrays.
    ''' m_ConstrainingValueIndexToCurveIndex gives that curve index for a constraining value.
    ''' </summary>
    Private m_LastSeenBestValue_EF As Double()
    Private m_AllTrialsGraphNumPoints_EF As Integer()
    Private m_GraphEfficientFrontier As Graph
    ''' <summary>
    ''' Dictionary of distinct constraining Values (if more than one constraint uses same constraining value, pulled out one)
    ''' </summary>
    ''' <remarks>
    ''' Dictionary key is the constraining value unique id, value is the constraining value name (with new line char) displayed in the grid
    ''' </remarks>
    Private m_ConstrainingValuesWithCurves As Generic.Dictionary(Of Integer, String)
    ''' <summary>
    ''' Dictionary of distinct constraining Values (if more than one constraint uses same constraining value, pulled out one) and respective index of the record in the progress window log data
    ''' </summary>
    ''' <remarks>
    ''' Dictionary key is the constraining value unique id, value is the constraining value index in the log data collection
    ''' </remarks>
    Private m_ConstrainingValueIndexToCurveIndex As Generic.Dictionary(Of Integer, Integer)
    ' End constraint solve declarations

    Private m_HelpContextID As HelpContext

#End Region

#End Region

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' With WithEvents fields, handlers declared with Handles are attached when a control is
    ''' assigned. Assigning a new control detaches them from the old one.
    ''' </summary>
    Friend WithEvents TableLayoutPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXTabControlWatcher As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents DXTabPageProgress As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXTabPageSummary As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXTabPageLog As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXTabPageStoppingOptions As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    ''' <summary>
    ''' Start, pause and stop are check buttons, so each keeps a checked state as well as raising a
    ''' click.
    ''' </summary>
    Friend WithEvents DXCheckButtonStart As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DXCheckButtonPause As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DXCheckButtonStop As DevExpress.XtraEditors.CheckButton
    Friend WithEvents PalTLPLabelOptimizationStatus As Galvator.DT.CoreUI.PalTLPLabel
    ''' <summary>
    ''' UpdateTimer is a System.Windows.Forms.Timer, so its Tick runs on the UI thread. Handlers may
    ''' touch controls directly, but a slow handler freezes the window and delays the next tick.
    ''' </summary>
    Friend WithEvents UpdateTimer As System.Windows.Forms.Timer
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelAdjustableCellValues As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents DXGridSummary As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewSummary As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PalGraphLastTrials_ProgressConstrainingValues As Galvator.DT.Graphing.GraphControl
    Friend WithEvents PalGraphAllTrials_EfficientFrontier As Galvator.DT.Graphing.GraphControl
    Friend WithEvents DXTabPageConstraintSolver As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXTabPagePopulation As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXTabPageDiversity As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGridLog As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewLog As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PalTLPLabelLogTrials As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalEnumComboLogTrials As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents DXGridPopulation As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewPopulation As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelDiversityLegend As Galvator.DT.CoreUI.PalTLPLabel
    ''' <summary>
    ''' The diversity color graph is drawn into this PictureBox. Its lowercase name is referenced as
    ''' it stands.
    ''' </summary>
    Friend WithEvents populationcolorgraph As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Like UpdateTimer, this is a Windows Forms timer whose Tick runs on the UI thread. Redrawing
    ''' the color graph there competes with the other UI work.
    ''' </summary>
    Friend WithEvents TimerForColorGraph As System.Windows.Forms.Timer
    Friend WithEvents PalGroupStoppingOptions As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanelStoppingOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelOptimizationCompletedLegend As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPCheckEditRestoreOriginalAdjustableCellValues As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPLabelRestorOriginalValuesLegend As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelReportsToGenerate As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalEnumReportsGenerateIn As Galvator.DT.CoreUI.PalEnumCombo
    Friend WithEvents PalTLPCheckEditOptimizationSummary As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckEditLogAllTrials As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckEditLogProgressSteps As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents TableLayoutPanelConstraintSolver As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelHardConstraints As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents DXGridControlConstraintSolver As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewConstraintSolver As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PalTLPCheckEditConstraintSolverSeed As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPLabelRandomNumberConstraintSolver As Galvator.DT.CoreUI.PalTLPLabel

End Class
