' Holds a snapshot of an optimization run's progress for display and for VBA callers: best,
' original and last values, trial counts, graph series, constraint arrays, the form position and
' which tabs were visited. The instance is either built empty and filled through its properties,
' or filled in one pass from another object whose same-named properties are read late-bound.
' Before any value can be formatted, InitializeOptimizationFormatters must run once with a
' configuration. It builds one formatter for the target, one per adjustable cell and one per
' constraint, and FormatOptimizationValue then picks among them by quantity type and index.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports Galvator
Imports Galvator.Global
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Core

''' <summary>
''' Serializable lets the snapshot be persisted or passed across boundaries; AutoDispatch exposes
''' the public members to late-bound COM callers.
''' </summary>
<Serializable>
<ComVisibleAttribute(True)>
<ClassInterface(ClassInterfaceType.AutoDispatch)>
Public Class OptWatcherStoppingInformation

    ' Keep in mind that anything you make public will be seen by VBA.

    <NonSerialized> Dim m_TargetFormatter As DT.XLUtil.OptimizationNumberFormatter
    ''' <summary>
    ''' One formatter per adjustable cell, indexed in the configuration's adjustable-cell order; the
    ''' same index is passed as p_Index to FormatOptimizationValue.
    ''' </summary>
    <NonSerialized> Dim m_AdjustableCellFormatter() As DT.XLUtil.OptimizationNumberFormatter
    ''' <summary>
    ''' One formatter per constraint, indexed in the configuration's constraint order.
    ''' </summary>
    <NonSerialized> Dim m_ConstrainedCellFormatter() As DT.XLUtil.OptimizationNumberFormatter
    ''' <summary>
    ''' Because the formatter fields are NonSerialized, a deserialized instance comes back with this
    ''' flag False and the formatters empty, so InitializeOptimizationFormatters must be called
    ''' again before formatting.
    ''' </summary>
    <NonSerialized> Dim m_FormattersInitialized As Boolean


    ''' <summary>
    ''' A public parameterless constructor is what COM clients need to create the class; every field
    ''' keeps its default until set.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Reads each read-write property except BestStdDev from p_RemoteObject by name through late
    ''' binding. Any object exposing those names works. A missing name fails at run time, as does a
    ''' value CType cannot convert. BestStdDev stays 0 here, so set it before
    ''' InitializeOptimizationFormatters if the target formatter needs it.
    ''' </summary>
    Public Sub New(p_RemoteObject As Object)
        Me.TestString = CType(CallByName(p_RemoteObject, "TestString", CallType.Get), String)
        Me.BestValue = CType(CallByName(p_RemoteObject, "BestValue", CallType.Get), Double)
        Me.StatusBarText = CType(CallByName(p_RemoteObject, "StatusBarText", CallType.Get), String)
        Me.NumTrialsDone = CType(CallByName(p_RemoteObject, "NumTrialsDone", CallType.Get), Integer)
        Me.LastProgressStep = CType(CallByName(p_RemoteObject, "LastProgressStep", CallType.Get), Integer)
        Me.OriginalValue = CType(CallByName(p_RemoteObject, "OriginalValue", CallType.Get), Double)
        Me.AllTrialsGraphData = CType(CallByName(p_RemoteObject, "AllTrialsGraphData", CallType.Get), Double(,))
        Me.LastTrialsGraphData = CType(CallByName(p_RemoteObject, "LastTrialsGraphData", CallType.Get), Double(,))
        Me.FormLocation = CType(CallByName(p_RemoteObject, "FormLocation", CallType.Get), Point)
        Me.NumValidTrials = CType(CallByName(p_RemoteObject, "NumValidTrials", CallType.Get), Integer)
        Me.BestTrialNumber = CType(CallByName(p_RemoteObject, "BestTrialNumber", CallType.Get), Double)
        Me.NumTrialsShown = CType(CallByName(p_RemoteObject, "NumTrialsShown", CallType.Get), Double)
        Me.EFAllTrialsGraphDataArrays = CType(CallByName(p_RemoteObject, "EFAllTrialsGraphDataArrays", CallType.Get), Generic.List(Of Double(,)))
        Me.EFGraphData = CType(CallByName(p_RemoteObject, "EFGraphData", CallType.Get), Double(,))
        Me.EFNumTrialsDone = CType(CallByName(p_RemoteObject, "EFNumTrialsDone", CallType.Get), Integer)
        Me.BestConstraintArray = CType(CallByName(p_RemoteObject, "BestConstraintArray", CallType.Get), Double())
        Me.LastConstraintArray = CType(CallByName(p_RemoteObject, "LastConstraintArray", CallType.Get), Double())
        Me.OriginalConstraintArray = CType(CallByName(p_RemoteObject, "OriginalConstraintArray", CallType.Get), Double())
        Me.VisitedTabs = CType(CallByName(p_RemoteObject, "VisitedTabs", CallType.Get), Generic.List(Of String))
        Me.WatcherDisplayed = CType(CallByName(p_RemoteObject, "WatcherDisplayed", CallType.Get), Boolean)
        Return
    End Sub

    ' Strings.
    Private _TestString As String

    ' Ints and Doubles.
    Private _BestValue As Double
    Private _StatusBarText As String
    Private _NumTrialsDone As Integer
    Private _LastProgressStep As Integer
    Private _OriginalValue As Double
    ''' <summary>
    ''' Passed to the target formatter when it is built, so a change after initialization does not
    ''' reach that formatter.
    ''' </summary>
    Private _BestStdDev As Double
    Private _AllTrialsGraphData As Double(,)
    Private _LastTrialsGraphData As Double(,)
    Private _FormLocation As Point
    Private _NumValidTrials As Integer
    Private _BestTrialNumber As Double
    Private _NumTrialsShown As Double
    Private _EFAllTrialsGraphDataArrays As Generic.List(Of Double(,))
    Private _EFGraphData As Double(,)
    Private _EFNumTrialsDone As Integer
    Private _BestConstraintArray As Double()
    Private _OriginalConstraintArray As Double()
    Private _LastConstraintArray As Double()

    Private _VisitedTabs As Generic.List(Of String)

    Private _WatcherDisplayed As Boolean

    Public Property TestString As String

        Get
            Return Me._TestString
        End Get
        Set(ByVal value As String)
            Me._TestString = value
        End Set
    End Property

    Public Property BestValue As Double

        Get
            Return Me._BestValue
        End Get
        Set(ByVal value As Double)
            Me._BestValue = value
        End Set
    End Property

    Public Property StatusBarText As String
        Get
            Return Me._StatusBarText
        End Get
        Set(ByVal value As String)
            Me._StatusBarText = value
        End Set
    End Property

    Public Property NumTrialsDone As Integer

        Get
            Return Me._NumTrialsDone
        End Get
        Set(ByVal value As Integer)
            Me._NumTrialsDone = value
        End Set
    End Property

    Public Property LastProgressStep As Integer

        Get
            Return Me._LastProgressStep
        End Get
        Set(ByVal value As Integer)
            Me._LastProgressStep = value
        End Set
    End Property

    Public Property OriginalValue As Double

        Get
            Return Me._OriginalValue
        End Get
        Set(ByVal value As Double)
            Me._OriginalValue = value
        End Set
    End Property

    Public Property BestStdDev As Double

        Get
            Return Me._BestStdDev
        End Get
        Set(ByVal value As Double)
            Me._BestStdDev = value
        End Set
    End Property

    Public Property AllTrialsGraphData As Double(,)

        Get
            Return Me._AllTrialsGraphData
        End Get
        Set(ByVal value As Double(,))
            Me._AllTrialsGraphData = value
        End Set
    End Property

    Public Property LastTrialsGraphData As Double(,)

        Get
            Return Me._LastTrialsGraphData
        End Get
        Set(ByVal value As Double(,))
            Me._LastTrialsGraphData = value
        End Set
    End Property

    Public Property FormLocation As Point

        Get
            Return Me._FormLocation
        End Get
        Set(ByVal value As Point)
            Me._FormLocation = value
        End Set
    End Property

    Public Property NumValidTrials As Integer

        Get
            Return Me._NumValidTrials
        End Get
        Set(ByVal value As Integer)
            Me._NumValidTrials = value
        End Set
    End Property

    Public Property BestTrialNumber As Double

        Get
            Return Me._BestTrialNumber
        End Get
        Set(ByVal value As Double)
            Me._BestTrialNumber = value
        End Set
    End Property

    Public Property NumTrialsShown As Double

        Get
            Return Me._NumTrialsShown
        End Get
        Set(ByVal value As Double)
            Me._NumTrialsShown = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing until InitializeOptimizationFormatters has run.
    ''' </summary>
    Public ReadOnly Property TargetFormatter As DT.XLUtil.OptimizationNumberFormatter
        Get
            Return Me.m_TargetFormatter
        End Get

    End Property

    Public Property EFAllTrialsGraphDataArrays As Generic.List(Of Double(,))
        Get
            Return Me._EFAllTrialsGraphDataArrays
        End Get
        Set(ByVal value As Generic.List(Of Double(,)))
            Me._EFAllTrialsGraphDataArrays = value
        End Set
    End Property

    Public Property EFGraphData As Double(,)
        Get
            Return Me._EFGraphData
        End Get
        Set(ByVal value As Double(,))
            Me._EFGraphData = value
        End Set
    End Property

    Public Property EFNumTrialsDone As Integer
        Get
            Return Me._EFNumTrialsDone
        End Get
        Set(ByVal value As Integer)
            Me._EFNumTrialsDone = value
        End Set
    End Property

    Public Property BestConstraintArray As Double()
        Get
            Return Me._BestConstraintArray
        End Get
        Set(ByVal value As Double())
            Me._BestConstraintArray = value
        End Set
    End Property

    Public Property OriginalConstraintArray As Double()
        Get
            Return Me._OriginalConstraintArray
        End Get
        Set(ByVal value As Double())
            Me._OriginalConstraintArray = value
        End Set
    End Property

    Public Property LastConstraintArray As Double()
        Get
            Return Me._LastConstraintArray
        End Get
        Set(ByVal value As Double())
            Me._LastConstraintArray = value
        End Set
    End Property

    Public Property VisitedTabs As Generic.List(Of String)

        Get
            Return Me._VisitedTabs
        End Get
        Set(ByVal value As Generic.List(Of String))
            Me._VisitedTabs = value
        End Set
    End Property

    Public Property WatcherDisplayed As Boolean

        Get
            Return Me._WatcherDisplayed
        End Get
        Set(ByVal value As Boolean)
            Me._WatcherDisplayed = value
        End Set
    End Property

    ''' <summary>
    ''' Runs its body only on the first call. Later calls return at once, even with a different
    ''' configuration, so the formatters reflect whatever context and configuration came first. The
    ''' flag is set only after every formatter is built, so if a constructor throws, the next call
    ''' starts over.
    ''' </summary>
    Friend Sub InitializeOptimizationFormatters(p_Context As Galvator.DT.Core.ProductContext, p_Configuration As OptWatcherConfiguration)
        If Not Me.m_FormattersInitialized Then
            Me.m_TargetFormatter = New Galvator.DT.XLUtil.OptimizationNumberFormatter(p_Configuration.TargetDistributionStatistic,
                                                                    p_Context, OptQuantityType.TargetCell,
                                                                    p_Configuration.TargetCellValuesTreatedAsDates,
                                                                    Me.BestStdDev, p_Configuration.TargetCellNumberFormat)
            ' ReDim to Count - 1 gives exactly Count slots; for example, 3 adjustable cells give
            ' indexes 0 to 2. A count of 0 gives an empty array, and the loop below does not run.
            ReDim Me.m_AdjustableCellFormatter(p_Configuration.AllAdjustableCellNames_Count - 1)

            For i As Integer = 0 To Me.m_AdjustableCellFormatter.Length - 1
                ' Each adjustable cell's formatter takes that cell's date flag, integer flag and
                ' number format from the configuration at the same index.
                Me.m_AdjustableCellFormatter(i) = New Galvator.DT.XLUtil.OptimizationNumberFormatter(p_Context, OptQuantityType.AdjustableCell, p_Configuration.AllAdjustableCells_IsDate_Item(i),
                                                                    p_Configuration.AllAdjustableCells_IsInteger_Item(i), p_Configuration.AllAdjustableCellNumberFormat_Item(i))
            Next

            ' Each constraint gets the formatter the watcher's constraint columns use.
            ReDim Me.m_ConstrainedCellFormatter(p_Configuration.AllConstraints_Count - 1)
            ' With zero constraints the array is empty and no formatter is built.
            For i As Integer = 0 To Me.m_ConstrainedCellFormatter.Length - 1
                ' The constraint info object is built only to take its NumberFormatter. Besides
                ' the date flag and number format, it uses the constraint's distribution settings.
                Me.m_ConstrainedCellFormatter(i) = New OptProgressConstraintInfo(p_Context, p_Configuration.AllConstraints_IsDate_Item(i), p_Configuration.AllConstraints_NumberFormat_Item(i),
                                                                    p_Configuration.AllConstraints_IsDistributed_Item(i), p_Configuration.AllConstraints_DistributionStatistic_Item(i), p_Configuration.AllConstraints_DistributedRange_Item(i)).NumberFormatter
            Next

            Me.m_FormattersInitialized = True
        End If
    End Sub


    ''' <summary>
    ''' Picks the formatter for the quantity type and formats p_Value with it. p_Index is used only
    ''' for adjustable and constrained cells. The default of -1 is meant for the target; for the
    ''' other two types it falls outside the array and raises an index error. For example,
    ''' AdjustableCell with p_Index 2 uses the third adjustable-cell formatter.
    ''' </summary>
    Public Function FormatOptimizationValue(p_Value As Double, p_QuantityType As OptQuantityType, Optional p_Index As Integer = -1) As String
        Dim strReturnStr As String = ""

        ' Formatting before InitializeOptimizationFormatters is an error rather than an empty
        ' result.
        If Not Me.m_FormattersInitialized Then
            Throw New Data.ConstraintException("Formatters are not initialized, call InitializeOptimizationFormatters first.")
        End If

        Dim v_Which As DT.XLUtil.OptimizationNumberFormatter

        Select Case (p_QuantityType)
            Case OptQuantityType.TargetCell
                v_Which = Me.m_TargetFormatter
            Case OptQuantityType.AdjustableCell
                ' If we have our individual formatters use them, otherwise return an empty string.
                If Me.m_AdjustableCellFormatter Is Nothing Then Return strReturnStr
                v_Which = Me.m_AdjustableCellFormatter(p_Index)
            Case OptQuantityType.ConstrainedCell
                If Me.m_ConstrainedCellFormatter Is Nothing Then Return strReturnStr
                v_Which = Me.m_ConstrainedCellFormatter(p_Index)
            Case Else
                ' Parameter 1 of this method is p_QuantityType, so the exception names that
                ' parameter.
                Throw New ArgumentOutOfRangeException(Reflection.MethodInfo.GetCurrentMethod.GetParameters()(1).Name)
        End Select


        ' A slot that holds no formatter yields an empty string instead of an exception.
        If v_Which Is Nothing Then Return strReturnStr

        strReturnStr = v_Which.FormatValue(p_Value, True, False)
        Return strReturnStr
    End Function


    ''' <summary>
    ''' Returns the chosen array through the ByRef parameter rather than as a function result. For
    ''' any enum value not matched below, p_ConstraintValues is left as the caller passed it.
    ''' </summary>
    Public Sub GetConstraintValues(p_optimizerWhichSolution As OptimizerWhichSolution, ByRef p_ConstraintValues() As Double)
        Select Case p_optimizerWhichSolution

            Case OptimizerWhichSolution.Best
                ' The property's array reference is handed back, so changes the caller makes to
                ' its elements are seen through this instance as well.
                p_ConstraintValues = Me.BestConstraintArray
            Case OptimizerWhichSolution.Original
                p_ConstraintValues = Me.OriginalConstraintArray
            Case OptimizerWhichSolution.Last, OptimizerWhichSolution.Last, OptimizerWhichSolution.Last
                p_ConstraintValues = Me.LastConstraintArray
        End Select

    End Sub

End Class
