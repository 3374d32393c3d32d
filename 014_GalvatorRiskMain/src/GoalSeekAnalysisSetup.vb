Option Strict On
Option Explicit On
Option Infer Off

Imports System.Reflection
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

Partial Public Class GoalSeekAnalysisSetup
    Private m_Context As RiskContext
    '// Properties of GoalSeekAnalysisSetup
    Public Property GoalCell() As Microsoft.Office.Interop.Excel.Range             '' Goal Cell
    Public Property GoalStatistic() As DistributionStatistic                       '' Goal Statistic
    ''' <summary>
    ''' A fraction from 0 to 1, so 0.5 is the 50th percentile.
    ''' </summary>
    Public Property GoalStatisticPercentile() As Double                            '' Percentile value if the Goal Statistic is set to Percentile
    Public Property GoalValue() As Double                                          '' Goal Value
    Public Property ChangingCell() As Microsoft.Office.Interop.Excel.Range         '' Changing Cell
    ''' <summary>
    ''' Double.NegativeInfinity means no lower bound.
    ''' </summary>
    Public Property VariationMinimum() As Double                                   '' Lower bound on values that Changing Cell can take
    ''' <summary>
    ''' Double.PositiveInfinity means no upper bound.
    ''' </summary>
    Public Property VariationMaximum() As Double                                   '' Upper bound on values that Changing Cell can take
    Public Property ComparisonMethod() As ComparisonMethodEnum                     '' Comparison Method - percent or value
    ''' <summary>
    ''' A fraction of the goal value, so 0.01 means 1%.
    ''' </summary>
    Public Property ComparisonAccuracyPercent() As Double                          '' Comparison Accuracy when ComparisonMethod set to Percent mode
    ''' <summary>
    ''' NaN marks "not set" and is not written on save.
    ''' </summary>
    Public Property ComparisonAccuracyValue() As Double                            '' Comparison Accuracy when ComparisonMethod set to Value mode
    Public Property MaxNumSimulations() As Integer                                 '' Maximum Number of Simulations
    Public Property GenerateSimulationForSolution() As Boolean                     '' Generate Simlation for Solution


    ''' <summary>
    ''' Loading, saving and clearing all locate the sheet by this exact name, so renaming it orphans
    ''' the settings in existing workbooks.
    ''' </summary>
    Private Const PERSISTENCE_WORKSHEETNAME As String = "goalSeekInfo"
    '// Column headers in the persistent worksheet
    Private Const PERSISTENCE_HEADER_RECOMMENDEDVERSION As String = "RecommendedVersion"
    Private Const PERSISTENCE_HEADER_REQUIREDVERSION As String = "RequiredVersion"
    Private Const PERSISTENCE_HEADER_GOALCELL As String = "GoalCell"
    Private Const PERSISTENCE_HEADER_GOALSTATISTIC_OLDFORMAT As String = "GoalStatisticOldFormat"
    Private Const PERSISTENCE_HEADER_GOALSTATISTIC As String = "GoalStatistic"
    Private Const PERSISTENCE_HEADER_GOALSTATISTICPERCENTILE As String = "GoalStatisticPercentile"
    Private Const PERSISTENCE_HEADER_GOALVALUE As String = "GoalValue"
    Private Const PERSISTENCE_HEADER_CHANGINGCELL As String = "ChangingCell"
    Private Const PERSISTENCE_HEADER_VARIATIONMINIMUM As String = "VariationMinimum"
    Private Const PERSISTENCE_HEADER_VARIATIONMAXIMUM As String = "VariationMaximum"
    Private Const PERSISTENCE_HEADER_VARIATIONMINIMUMINF As String = "VariationMinimumInf"
    Private Const PERSISTENCE_HEADER_VARIATIONMAXIMUMINF As String = "VariationMaximumInf"
    ''' <summary>
    ''' True in this column means Percent and False means ActualValue.
    ''' </summary>
    Private Const PERSISTENCE_HEADER_COMPARISONMETHOD As String = "AccuracyIsPercent"
    Private Const PERSISTENCE_HEADER_COMPARISONACCURACYPERCENT As String = "ComparisonAccuracyPercent"
    Private Const PERSISTENCE_HEADER_COMPARISONACCURACYVALUE As String = "ComparisonAccuracyValue"
    Private Const PERSISTENCE_HEADER_MAXNUMSIMULATIONS As String = "MaxNumSimulations"
    Private Const PERSISTENCE_HEADER_GENERATESIMULATIONFORSOLUTION As String = "GenerateSimulationForSolution"

    ''' <summary>
    ''' Versions are matched by exact string in the loader's Select Case.
    ''' </summary>
    Private Const PERSISTENCE_VERSION_000 As String = "0.0.0"   '' version used to encode settings before Risk 8.1.0
    Private Const PERSISTENCE_VERSION_810 As String = "8.1.0"   '' version introduced with Risk 8.1.0

    ''' <summary>
    ''' 32767, which is also the exclusive upper bound 32768 used when loading.
    ''' </summary>
    Public Const MAXNUMSIMULATIONS_MAXIMUMVALUE As Integer = Short.MaxValue
    ''' <summary>
    ''' Comparison Method - 'percent of the Target Value comparison' or
    '''                     'absolute value comparison'
    ''' </summary>
    Public Enum ComparisonMethodEnum
        Percent                                                   '' Compare percent
        ActualValue                                               '' Compare values
    End Enum

    Public Sub New(ByVal p_Context As RiskContext)
        If p_Context Is Nothing Then Throw New ArgumentException("p_Context should not be null.")
        m_Context = p_Context
        InitializeWithDefaults()
    End Sub

    ''' <summary>
    ''' Initialize the goal seek analysis setup with default values
    ''' </summary>
    Private Sub InitializeWithDefaults()
        GoalCell = Nothing
        GoalStatistic = DistributionStatistic.Mean
        GoalStatisticPercentile = 0.5
        GoalValue = 0
        ChangingCell = Nothing
        VariationMinimum = Double.NegativeInfinity
        VariationMaximum = Double.PositiveInfinity
        ComparisonMethod = ComparisonMethodEnum.Percent
        ' 1.0D / 100 is 0.01, that is 1%.
        ComparisonAccuracyPercent = 1.0D / 100            '' Default 1% for Percent mode
        ComparisonAccuracyValue = Double.NaN              '' Not set: the default is used for Value mode
        MaxNumSimulations = 100                           '' Default maxNumSim is set to 100
        GenerateSimulationForSolution = True              '' Default sim is to be generated
    End Sub

    ''' <summary>
    ''' Validate that current settings are internally consistent and good for optimization
    ''' </summary>
    Public Sub Validate()
        '' The Goal Cell should be specified (nonempty, and within XL row/column limits)
        If Me.GoalCell Is Nothing Then Throw New Exception("The Goal Cell should be specified.")
        ' Cells.Count counts every cell of a multi-area range, so any selection wider than one
        ' cell fails.
        If Me.GoalCell.Cells.Count > 1 Then Throw New Exception("The Goal Cell should not be greater than one cell.")
        '   Note that the GoalCell existence will be checked later, in GoalSeekAnalysis.Run().

        '' The Goal Statistic should be one of the valid statistics types
        Select Case Me.GoalStatistic
            ' Only the statistics listed in these three cases are accepted; any other
            ' DistributionStatistic value falls to Case Else.
            Case DistributionStatistic.Mean, DistributionStatistic.Median, DistributionStatistic.StdDeviation, DistributionStatistic.Variance
            Case DistributionStatistic.Mode, DistributionStatistic.Skewness, DistributionStatistic.Kurtosis
            Case DistributionStatistic.Minimum, DistributionStatistic.Maximum, DistributionStatistic.Percentile
            Case Else
                Throw New Exception("Invalid Goal Statistic.")
        End Select

        '' The Goal Statistic Percentile should not be NaN
        '' and should fall into valid range (if Goal Statistic is set to percentile)
        If Me.GoalStatistic = DistributionStatistic.Percentile Then
            If Double.IsNaN(Me.GoalStatisticPercentile) OrElse
               Me.GoalStatisticPercentile > 1.0 OrElse
               Me.GoalStatisticPercentile < 0.0 Then
                Throw New Exception("The Percentile should be a number between 0 and 1.")
            End If
        End If

        '' The Goal Value should exist and be finite
        If Double.IsNaN(Me.GoalValue) OrElse Double.IsInfinity(Me.GoalValue) Then Throw New Exception("The Goal Value should be a finite number.")

        '' The Changing Cell should be specified (nonempty, and within XL row/column limits)
        If Me.ChangingCell Is Nothing Then Throw New Exception("The Changing Cell should be specified.")
        If Me.ChangingCell.Cells.Count > 1 Then Throw New Exception("The Changing Cell should not be greater than one cell.")
        '   Note that the ChangingCell existence will be checked later, in GoalSeekAnalysis.Run().

        '' The Changing Cell should be distinct from Goal Cell.
        If XLRange.Equivalent(Me.ChangingCell, Me.GoalCell) Then Throw New Exception("The Changing Cell should be different then the Goal Cell.")

        '' The Variation Minimum should be not greater than maximum and should not be too close to it
        If Double.IsNaN(Me.VariationMinimum) OrElse Double.IsPositiveInfinity(Me.VariationMinimum) Then Throw New Exception("The Variation Minimum should be a number or -Infinity.")
        If Double.IsNaN(Me.VariationMaximum) OrElse Double.IsNegativeInfinity(Me.VariationMaximum) Then Throw New Exception("The Variation Maximum should be a number or +Infinity.")
        ' Equal bounds are rejected as well as reversed ones.
        If Me.VariationMinimum >= Me.VariationMaximum Then Throw New Exception("The Variation Maximum should be greater than the Minimum.")
        If GoalSeekAnalysisSetup.LimitsTooClose(Me.VariationMinimum, Me.VariationMaximum) Then Throw New Exception("The Variation Minimum and Maximum are too close to each other.")

        '' Comparison Accuracy (if percent mode) should be a finite positive number and should not be too small
        Select Case Me.ComparisonMethod
            Case GoalSeekAnalysisSetup.ComparisonMethodEnum.Percent
                ' A percent of a zero goal value would give a zero tolerance.
                If Me.GoalValue = 0 Then Throw New Exception("Comparison Accuracy cannot be set to Percent of Target Value if Target Value is 0.")
                If Double.IsNaN(Me.ComparisonAccuracyPercent) OrElse Double.IsInfinity(Me.ComparisonAccuracyPercent) OrElse Me.ComparisonAccuracyPercent <= 0 Then
                    Throw New Exception("The Comparison Accuracy (Percent) should be a finite, positive number.")
                End If
                If GoalSeekAnalysisSetup.PercentAccurracyTooSmall(Me.ComparisonAccuracyPercent, Me.GoalValue) Then Throw New Exception("The Commparison Accuracy (Percent) is too small")
            Case GoalSeekAnalysisSetup.ComparisonMethodEnum.ActualValue
                ' Zero passes this check, but the lower-limit check below then rejects it, so the
                ' effective minimum is ValueAccuracyLowerLimit. A NaN "not set" value fails here.
                If Double.IsNaN(Me.ComparisonAccuracyValue) OrElse Double.IsInfinity(Me.ComparisonAccuracyValue) OrElse Me.ComparisonAccuracyValue < 0 Then
                    Throw New Exception("The Comparison Accuracy (Value) should be a finite, non-negative number.")
                End If
                ' 1.0E-13 is the floor, so a value of 1.0E-14 is rejected.
                If Me.ComparisonAccuracyValue < GoalSeekAnalysisSetup.ValueAccuracyLowerLimit Then Throw New Exception(String.Format("The Commparison Accuracy should not be lower than {0}.", GoalSeekAnalysisSetup.ValueAccuracyLowerLimit))
            Case Else
                Throw New Exception("Invalid Comparison Method.")
        End Select

        '' Max # simulations should be positive and within bound
        If Me.MaxNumSimulations < 1 OrElse
           Me.MaxNumSimulations > GoalSeekAnalysisSetup.MAXNUMSIMULATIONS_MAXIMUMVALUE Then
            Throw New Exception(String.Format("Maximum Number of Simulations should not be lower than {0} or greater than {1}.",
                                              1, GoalSeekAnalysisSetup.MAXNUMSIMULATIONS_MAXIMUMVALUE))
        End If
    End Sub

    ''' <summary>
    ''' True if the difference between Min and Max is too small compared to the typical values,
    ''' as represented by the average of the two limits.
    ''' </summary>
    Public Shared Function LimitsTooClose(ByVal p_Minimum As Double, ByVal p_Maximum As Double) As Boolean
        Return Galvator.DT.Core.GoalSeek.LimitsTooClose(p_Minimum, p_Maximum)
    End Function

    ''' <summary>
    ''' True if Percent Accuracy is too small compared to the Target Value.
    ''' </summary>
    ''' <param name="p_AccuracyPercent">Percent accuracy value</param>
    ''' <param name="p_GoalValue">Target Goal value</param>
    Public Shared Function PercentAccurracyTooSmall(ByVal p_AccuracyPercent As Double, ByVal p_GoalValue As Double) As Boolean
        Return Galvator.DT.Core.GoalSeek.PercentAccurracyTooSmall(p_AccuracyPercent, p_GoalValue)
    End Function

    ''' <summary>
    ''' Get the Minimum value of Comparison Accuracy when ComparisonMethod is set to Value mode
    ''' </summary>
    ''' <value>Minimum value of Comparison Accuracy(Value)</value>
    Public Shared ReadOnly Property ValueAccuracyLowerLimit() As Double
        Get
            Return 1.0E-13
        End Get
    End Property

    ''' <summary>
    ''' Construct a Goal Seek Setup on a given context and workbook.
    ''' Set up the information contained on the given workbook.
    ''' </summary>
    ''' <param name="p_Context">the current Risk context</param>
    ''' <param name="p_Workbook">the workbook to load info from</param>
    ''' <param name="p_LoadedFromWorkbook">TRUE if data were successfully retrieved from the persistence area of the workbook; FALSE otherwise</param>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook, Optional ByRef p_LoadedFromWorkbook As Boolean = False)
        '' Validate parameters
        If p_Context Is Nothing Then Throw New ArgumentException("p_Context should not be null.")
        If p_Workbook Is Nothing Then Throw New ArgumentException("p_Workbook should not be null.")

        ' The ByRef flag is reset first so that every early exit reports False.
        p_LoadedFromWorkbook = False
        m_Context = p_Context
        InitializeWithDefaults()

        ' If this sheet is absent, the defaults stay in place and p_LoadedFromWorkbook stays
        ' False.
        Dim l_Persistence As Microsoft.Office.Interop.Excel.Worksheet = XLWorkbook.Worksheet(p_Workbook, PERSISTENCE_WORKSHEETNAME)
        If l_Persistence IsNot Nothing Then
            '' Get the columns that are present
            Dim l_HeadersMap As New Dictionary(Of String, Integer)
            ' Only the first 100 columns (A to CV) are searched for headers. A header placed
            ' further right is never found.
            Dim l_HeadersArray As Object(,) = CType(l_Persistence.Range("A1:CV1").Value2, Object(,))
            For l_HeaderId As Integer = 1 To 100
                Dim l_Label As String = CType(l_HeadersArray(1, l_HeaderId), String)
                ' Blank labels are skipped. If a label repeats, the rightmost column wins.
                If Not String.IsNullOrWhiteSpace(l_Label) Then l_HeadersMap.Item(l_Label) = l_HeaderId
            Next l_HeaderId

            Try
                ' Row 1 holds the headers and row 2 holds the single record.
                Dim l_PersistenceRow As Microsoft.Office.Interop.Excel.Range = CType(l_Persistence.Rows(2), Microsoft.Office.Interop.Excel.Range)
                ' A missing header means the 0.0.0 layout. If the header exists but its cell is
                ' empty, Value is Nothing, ToString throws, and the catch below keeps the
                ' defaults.
                Dim l_RecommendedVersion As String = If(l_HeadersMap.ContainsKey(PERSISTENCE_HEADER_RECOMMENDEDVERSION), XLRange.Cell(l_PersistenceRow, l_HeadersMap.Item(PERSISTENCE_HEADER_RECOMMENDEDVERSION)).Value.ToString, PERSISTENCE_VERSION_000)
                Dim l_RequiredVersion As String = If(l_HeadersMap.ContainsKey(PERSISTENCE_HEADER_REQUIREDVERSION), XLRange.Cell(l_PersistenceRow, l_HeadersMap.Item(PERSISTENCE_HEADER_REQUIREDVERSION)).Value.ToString, PERSISTENCE_VERSION_000)

                ' A version tag without the GoalCell header means the headers cannot be used, so
                ' the row is read by the fixed 0.0.0 cell positions instead.
                If l_RecommendedVersion = PERSISTENCE_VERSION_810 AndAlso Not l_HeadersMap.ContainsKey(PERSISTENCE_HEADER_GOALCELL) Then
                    l_RecommendedVersion = PERSISTENCE_VERSION_000
                    l_RequiredVersion = PERSISTENCE_VERSION_000
                End If

                Select Case l_RecommendedVersion
                    Case PERSISTENCE_VERSION_000
                        ' The 0.0.0 layout uses fixed cells in row 2 and ignores the headers.
                        ScanDefinitionFromWorksheet000(l_Persistence)
                    Case PERSISTENCE_VERSION_810
                        ScanDefinitionFromWorksheet810(l_PersistenceRow, l_HeadersMap)
                    Case Else
                        ' For an unknown recommended version, loading only proceeds if the
                        ' required version is not newer than this context's version. Otherwise the
                        ' sub exits with defaults kept and p_LoadedFromWorkbook left False.
                        If New ProductVersion(l_RequiredVersion, 0) > m_Context.Version Then Exit Sub
                        ScanDefinitionFromWorksheet810(l_PersistenceRow, l_HeadersMap)
                End Select
            Catch ex As Exception
                '' corrupted content
                Exit Sub
            End Try

            ' This is reached whenever the sheet exists and reading it did not throw.
            p_LoadedFromWorkbook = True
        End If
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet of version 000 to retrieve the Goal Seek Setup
    ''' </summary>
    ''' <param name="p_Worksheet">persistence worksheet</param>
    Private Sub ScanDefinitionFromWorksheet000(ByVal p_Worksheet As Microsoft.Office.Interop.Excel.Worksheet)
        '' retrieve all variables from a specific cell or range
        ScanGoalCell(p_Worksheet.Range("B2"))
        ScanGoalStatistic(p_Worksheet.Range("D2"))
        ScanGoalStatisticPercentile(p_Worksheet.Range("M2"))
        ScanGoalValue(p_Worksheet.Range("C2"))
        ScanChangingCell(p_Worksheet.Range("A2"))
        ScanVariationMinimum(p_Worksheet.Range("G2"), p_Worksheet.Range("I2"))
        ScanVariationMaximum(p_Worksheet.Range("H2"), p_Worksheet.Range("J2"))
        ScanComparisonMethod(p_Worksheet.Range("K2"))
        ' ScanComparisonMethod must run before this branch, because E2 holds the accuracy of
        ' whichever mode K2 names.
        If ComparisonMethod = ComparisonMethodEnum.Percent Then
            ScanComparisonAccuracyPercent(p_Worksheet.Range("E2"))
        Else
            ScanComparisonAccuracyValue(p_Worksheet.Range("E2"))
        End If
        ScanMaxNumSimulations(p_Worksheet.Range("F2"))
        ScanGenerateSimulationForSolution(p_Worksheet.Range("L2"))
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet of version 810 to retrieve the Goal Seek Setup
    ''' </summary>
    ''' <param name="p_PersistenceRow">current math program persistence row that we are scanning</param>
    ''' <param name="p_Indices">column indices for the attributes of the G.S setup</param>
    Private Sub ScanDefinitionFromWorksheet810(ByVal p_PersistenceRow As Microsoft.Office.Interop.Excel.Range, ByVal p_Indices As Dictionary(Of String, Integer))
        '' retrieve all variables from a specific cell or range
        Dim l_Value As Integer
        If p_Indices.TryGetValue(PERSISTENCE_HEADER_GOALCELL, l_Value) Then ScanGoalCell(XLRange.Cell(p_PersistenceRow, l_Value))
        ' This reads the integer code written by GoalStatisticEncode, not the enum value stored in
        ' column O.
        If p_Indices.TryGetValue(PERSISTENCE_HEADER_GOALSTATISTIC_OLDFORMAT, l_Value) Then ScanGoalStatistic(XLRange.Cell(p_PersistenceRow, l_Value))
        If p_Indices.TryGetValue(PERSISTENCE_HEADER_GOALSTATISTICPERCENTILE, l_Value) Then ScanGoalStatisticPercentile(XLRange.Cell(p_PersistenceRow, l_Value))
        If p_Indices.TryGetValue(PERSISTENCE_HEADER_GOALVALUE, l_Value) Then ScanGoalValue(XLRange.Cell(p_PersistenceRow, l_Value))
        If p_Indices.TryGetValue(PERSISTENCE_HEADER_CHANGINGCELL, l_Value) Then ScanChangingCell(XLRange.Cell(p_PersistenceRow, l_Value))
        Dim l_InfValue As Integer
        ' Both the value column and its infinity flag column must be present; otherwise the bound
        ' keeps its infinite default.
        If p_Indices.TryGetValue(PERSISTENCE_HEADER_VARIATIONMINIMUM, l_Value) _
            AndAlso p_Indices.TryGetValue(PERSISTENCE_HEADER_VARIATIONMINIMUMINF, l_InfValue) Then
            ScanVariationMinimum(XLRange.Cell(p_PersistenceRow, l_Value), XLRange.Cell(p_PersistenceRow, l_InfValue))
        End If
        If p_Indices.TryGetValue(PERSISTENCE_HEADER_VARIATIONMAXIMUM, l_Value) _
            AndAlso p_Indices.TryGetValue(PERSISTENCE_HEADER_VARIATIONMAXIMUMINF, l_InfValue) Then
            ScanVariationMaximum(XLRange.Cell(p_PersistenceRow, l_Value), XLRange.Cell(p_PersistenceRow, l_InfValue))
        End If
        If p_Indices.TryGetValue(PERSISTENCE_HEADER_COMPARISONMETHOD, l_Value) Then ScanComparisonMethod(XLRange.Cell(p_PersistenceRow, l_Value))
        If p_Indices.TryGetValue(PERSISTENCE_HEADER_COMPARISONACCURACYPERCENT, l_Value) Then ScanComparisonAccuracyPercent(XLRange.Cell(p_PersistenceRow, l_Value))
        If p_Indices.TryGetValue(PERSISTENCE_HEADER_COMPARISONACCURACYVALUE, l_Value) Then ScanComparisonAccuracyValue(XLRange.Cell(p_PersistenceRow, l_Value))
        If p_Indices.TryGetValue(PERSISTENCE_HEADER_MAXNUMSIMULATIONS, l_Value) Then ScanMaxNumSimulations(XLRange.Cell(p_PersistenceRow, l_Value))
        If p_Indices.TryGetValue(PERSISTENCE_HEADER_GENERATESIMULATIONFORSOLUTION, l_Value) Then ScanGenerateSimulationForSolution(XLRange.Cell(p_PersistenceRow, l_Value))
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet and get the Goal Cell.
    ''' </summary>
    ''' <param name="p_SourceCell">source cell containing the information for the G.S</param>
    Private Sub ScanGoalCell(ByVal p_SourceCell As Microsoft.Office.Interop.Excel.Range)
        Try
            ' The reference is read back from the formula written by SaveSettings and resolved
            ' against the persistence sheet's parent.
            Dim l_TempGoalRange As Microsoft.Office.Interop.Excel.Range = XLRange.FromUSEnglishString(XLRange.GetFormulaX(m_Context, p_SourceCell, False), XLRange.ParentWorksheet(p_SourceCell))
            ' Only a single-cell reference is accepted; anything else keeps Nothing.
            If l_TempGoalRange.Count = 1 Then Me.GoalCell = l_TempGoalRange
        Catch ex As Exception
            ' When there is an error we retain the default value from the constructor
        End Try
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet and get the Goal Statistic
    ''' </summary>
    ''' <param name="p_SourceCell">range containing the goal statistic</param>
    Private Sub ScanGoalStatistic(ByVal p_SourceCell As Microsoft.Office.Interop.Excel.Range)
        Try
            '' 'cascading branching' on Integer is most likely optimized to non-linear time (use binary search optimization).
            Select Case CType(p_SourceCell.Value2, Integer)
                Case 0
                    Me.GoalStatistic = DistributionStatistic.Minimum
                Case 1
                    Me.GoalStatistic = DistributionStatistic.Maximum
                Case 2
                    Me.GoalStatistic = DistributionStatistic.Median
                Case 3
                    Me.GoalStatistic = DistributionStatistic.Mean
                Case 4
                    Me.GoalStatistic = DistributionStatistic.Mode
                Case 5
                    Me.GoalStatistic = DistributionStatistic.StdDeviation
                Case 6
                    Me.GoalStatistic = DistributionStatistic.Percentile
                Case 7
                    Me.GoalStatistic = DistributionStatistic.Skewness
                Case 8
                    Me.GoalStatistic = DistributionStatistic.Kurtosis
                Case 9
                    Me.GoalStatistic = DistributionStatistic.Variance
            End Select
        Catch ex As Exception
            '' When there is an error we retain the default value from the constructor
        End Try
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet and get the Goal Statistic Percentile
    ''' </summary>
    ''' <param name="p_SourceCell">range containing the goal statistic perc.</param>
    Private Sub ScanGoalStatisticPercentile(ByVal p_SourceCell As Microsoft.Office.Interop.Excel.Range)
        Try
            Dim l_GoalStatisticPercentile As Double = CType(p_SourceCell.Value2, Double)
            ' NaN fails both comparisons, so it is rejected like any out-of-range value.
            If l_GoalStatisticPercentile >= 0.0 And l_GoalStatisticPercentile <= 1.0 Then
                Me.GoalStatisticPercentile = l_GoalStatisticPercentile
            End If
        Catch ex As Exception
            '' When there is an error we retain the default value from the constructor
        End Try
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet and get the Goal Value
    ''' </summary>
    ''' <param name="p_SourceCell">range containing the goal value</param>
    Private Sub ScanGoalValue(ByVal p_SourceCell As Microsoft.Office.Interop.Excel.Range)
        Try
            Dim l_GoalValue As Double = CType(p_SourceCell.Value2, Double)
            If Not Double.IsNaN(l_GoalValue) And Not Double.IsInfinity(l_GoalValue) Then Me.GoalValue = l_GoalValue
        Catch ex As Exception
            '' When there is an error we retain the default value from the constructor
        End Try
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet and get the Changing Cell
    ''' </summary>
    ''' <param name="p_SourceCell">range containing the address of the changing cell</param>
    Private Sub ScanChangingCell(ByVal p_SourceCell As Microsoft.Office.Interop.Excel.Range)
        Try
            Dim l_TempGoalRange As Microsoft.Office.Interop.Excel.Range = XLRange.FromUSEnglishString(XLRange.GetFormulaX(m_Context, p_SourceCell, False), XLRange.ParentWorksheet(p_SourceCell))
            ' The goal cell must already be scanned for this check to work; both loaders read the
            ' goal cell first. A changing cell equal to the goal cell is dropped and stays
            ' Nothing.
            If l_TempGoalRange.Count = 1 AndAlso (Me.GoalCell Is Nothing OrElse Not XLRange.Equivalent(l_TempGoalRange, Me.GoalCell)) Then
                Me.ChangingCell = l_TempGoalRange
            End If
        Catch ex As Exception
            '' When there is an error we retain the default value from the constructor
        End Try
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet and get the Variation Minimum
    ''' </summary>
    ''' <param name="p_SourceCell">range containing the variation minimum value</param>
    ''' <param name="p_InfinityFlagCell">range containing the corresponding infinity flag for the minimum value</param>
    Private Sub ScanVariationMinimum(ByVal p_SourceCell As Microsoft.Office.Interop.Excel.Range, ByVal p_InfinityFlagCell As Microsoft.Office.Interop.Excel.Range)
        Try
            ' An empty flag cell converts to False, so the value cell is then used, and an empty
            ' value cell converts to 0.
            If CType(p_InfinityFlagCell.Value2, Boolean) Then
                Me.VariationMinimum = Double.NegativeInfinity
                Exit Sub
            End If
            Dim l_VariationMinimum As Double = CType(p_SourceCell.Value2, Double)
            If Not Double.IsNaN(l_VariationMinimum) And Not Double.IsInfinity(l_VariationMinimum) Then Me.VariationMinimum = l_VariationMinimum
        Catch ex As Exception
            '' When there is an error we retain the default value from the constructor
        End Try
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet and get the Variation Maximum
    ''' </summary>
    ''' <param name="p_SourceCell">range containing the variation maximum value</param>
    ''' <param name="p_InfinityFlagCell">range containing the corresponding infinity flag for the maximum value</param>
    Private Sub ScanVariationMaximum(ByVal p_SourceCell As Microsoft.Office.Interop.Excel.Range, ByVal p_InfinityFlagCell As Microsoft.Office.Interop.Excel.Range)
        Try
            If CType(p_InfinityFlagCell.Value2, Boolean) Then
                Me.VariationMaximum = Double.PositiveInfinity
                Exit Sub
            End If
            Dim l_VariationMaximum As Double = CType(p_SourceCell.Value2, Double)
            If Not Double.IsNaN(l_VariationMaximum) And Not Double.IsInfinity(l_VariationMaximum) Then Me.VariationMaximum = l_VariationMaximum
        Catch ex As Exception
            '' When there is an error we retain the default value from the constructor
        End Try
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet and get the Comparison Method boolean flag
    ''' </summary>
    ''' <param name="p_SourceCell">range containing the boolean value for Comaprison mode</param>
    Private Sub ScanComparisonMethod(ByVal p_SourceCell As Microsoft.Office.Interop.Excel.Range)
        Try
            ' An empty cell converts to False, which selects ActualValue.
            Dim l_ComparisonMethod As Boolean = CType(p_SourceCell.Value2, Boolean)
            Me.ComparisonMethod = If(l_ComparisonMethod, ComparisonMethodEnum.Percent, ComparisonMethodEnum.ActualValue)
        Catch ex As Exception
            '' When there is an error we retain the default value from the constructor
        End Try
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet and get the Comparison Accuracy (Percent)
    ''' </summary>
    ''' <param name="p_SourceCell">source cell containing the accuracy value</param>
    Private Sub ScanComparisonAccuracyPercent(ByVal p_SourceCell As Microsoft.Office.Interop.Excel.Range)
        Try
            Dim l_AccuracyPercent As Double = CType(p_SourceCell.Value2, Double)
            ' Zero is accepted here, but Validate later rejects a zero percent accuracy. NaN fails
            ' the >= test and is skipped.
            If l_AccuracyPercent >= 0 And Not Double.IsInfinity(l_AccuracyPercent) Then Me.ComparisonAccuracyPercent = l_AccuracyPercent
        Catch ex As Exception
            '' When there is an error we retain the default value from the constructor
        End Try
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet and get the Comparison Accuracy (Value)
    ''' </summary>
    ''' <param name="p_SourceCell">source cell containing the accuracy value</param>
    Private Sub ScanComparisonAccuracyValue(ByVal p_SourceCell As Microsoft.Office.Interop.Excel.Range)
        Try
            ' An empty cell would otherwise convert to 0 through CType and replace the NaN "not
            ' set" marker with a real zero accuracy.
            If p_SourceCell.Value2 Is Nothing Then Exit Sub '' E2 is empty. 7.x behavior: use default or stored value.
            Dim l_AccuracyValue As Double = CType(p_SourceCell.Value2, Double)
            If l_AccuracyValue >= 0 And Not Double.IsInfinity(l_AccuracyValue) Then Me.ComparisonAccuracyValue = l_AccuracyValue
        Catch ex As Exception
            '' When there is an error we retain the default value from the constructor
        End Try
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet and get the Maximum number of simulations
    ''' </summary>
    ''' <param name="p_SourceCell">source cell containing the maxNumSimulations Value</param>
    Private Sub ScanMaxNumSimulations(ByVal p_SourceCell As Microsoft.Office.Interop.Excel.Range)
        Try
            Dim l_MaxNumSimulations As Integer = CType(p_SourceCell.Value2, Integer)
            ' The accepted range is 1 to 32767, which matches MAXNUMSIMULATIONS_MAXIMUMVALUE.
            ' CType rounds to the nearest integer, so a stored 100.6 loads as 101.
            If l_MaxNumSimulations > 0 And l_MaxNumSimulations < 32768 Then Me.MaxNumSimulations = l_MaxNumSimulations
        Catch ex As Exception
            '' When there is an error we retain the default value from the constructor
        End Try
    End Sub

    ''' <summary>
    ''' Scan the persistence worksheet and get the boolean flag to decide whether to generate sim for solution
    ''' </summary>
    ''' <param name="p_SourceCell">source cell containing the boolean value</param>
    Private Sub ScanGenerateSimulationForSolution(ByVal p_SourceCell As Microsoft.Office.Interop.Excel.Range)
        Try
            Me.GenerateSimulationForSolution = CType(p_SourceCell.Value2, Boolean)
        Catch ex As Exception
            '' When there is an error we retain the default value from the constructor
        End Try
    End Sub

    ''' <summary>
    ''' Save Goal Seek analysis setup as a table on a worksheet of a workbook
    ''' </summary>
    ''' <param name="p_Workbook">workbook to save the settings to</param>
    Public Sub SaveSettings(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        '' Validate parameters
        If p_Workbook Is Nothing Then Throw New ArgumentNullException("Workbook")

        ' Manual calculation stops each cell and formula write below from triggering a
        ' recalculation. Finally restores the mode only if this sub changed it.
        Dim l_PreviousCalcMode As Microsoft.Office.Interop.Excel.XlCalculation = p_Workbook.Application.Calculation
        If l_PreviousCalcMode <> Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual Then p_Workbook.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual

        Try
            Dim l_Persistence As Microsoft.Office.Interop.Excel.Worksheet = XLWorkbook.Worksheet(p_Workbook, PERSISTENCE_WORKSHEETNAME)
            If l_Persistence Is Nothing Then
                ' A workbook with protected structure cannot take a new sheet, so this is reported
                ' before Add is attempted.
                If p_Workbook.ProtectStructure Then Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.GoalSeek, "GoalSeekAnalysis_Message_CantSaveSettingsProtectedWorkbook", Nothing, Nothing, Nothing, Nothing))
                ' The worksheet Count argument is 1, so one sheet is added.
                l_Persistence = CType(p_Workbook.Worksheets.Add(Type.Missing, Type.Missing, 1, Type.Missing), Microsoft.Office.Interop.Excel.Worksheet)
                l_Persistence.Name = PERSISTENCE_WORKSHEETNAME
                ' xlSheetHidden still lets a user unhide the sheet from Excel.
                l_Persistence.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetHidden
            ElseIf l_Persistence.ProtectContents AndAlso Not l_Persistence.ProtectionMode Then
                Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.GoalSeek, "GoalSeekAnalysis_Message_CantSaveSettingsProtectedWorksheet", Nothing, Nothing, Nothing, Nothing))
            End If

            '' declare the ranges that will receive the information to be saved
            Dim l_PersistenceRowHeaders As Microsoft.Office.Interop.Excel.Range = CType(l_Persistence.Rows(1), Microsoft.Office.Interop.Excel.Range)
            Dim l_PersistenceRow As Microsoft.Office.Interop.Excel.Range = CType(l_Persistence.Rows(2), Microsoft.Office.Interop.Excel.Range)

            '' initialize the worksheet (clear previously saved content and existing formatting)
            l_PersistenceRowHeaders.Clear()
            l_PersistenceRow.Clear()

            '' set the headers in row 1 of the worksheet
            '' Note: We always save the widest version of this persistence (PERSISTENCE_VERSION_000
            '' as the least-recommended version)
            Dim l_AccuracyColumn As Integer = If(ComparisonMethod = ComparisonMethodEnum.Percent, 5, 14)
            ' This is always the column not taken by l_AccuracyColumn, so the two accuracy headers
            ' swap between E and N and never collide.
            Dim l_AccuracyValueColumn As Integer = 19 - l_AccuracyColumn

            XLRange.Cell(l_PersistenceRowHeaders, 1).Value2 = PERSISTENCE_HEADER_CHANGINGCELL        '// A
            XLRange.Cell(l_PersistenceRowHeaders, 2).Value2 = PERSISTENCE_HEADER_GOALCELL           '// B
            XLRange.Cell(l_PersistenceRowHeaders, 3).Value2 = PERSISTENCE_HEADER_GOALVALUE          '// C
            XLRange.Cell(l_PersistenceRowHeaders, 4).Value2 = PERSISTENCE_HEADER_GOALSTATISTIC_OLDFORMAT      '// D
            XLRange.Cell(l_PersistenceRowHeaders, l_AccuracyColumn).Value2 = PERSISTENCE_HEADER_COMPARISONACCURACYPERCENT '// E
            XLRange.Cell(l_PersistenceRowHeaders, 6).Value2 = PERSISTENCE_HEADER_MAXNUMSIMULATIONS  '// F
            XLRange.Cell(l_PersistenceRowHeaders, 7).Value2 = PERSISTENCE_HEADER_VARIATIONMINIMUM   '// G
            XLRange.Cell(l_PersistenceRowHeaders, 8).Value2 = PERSISTENCE_HEADER_VARIATIONMAXIMUM   '// H
            XLRange.Cell(l_PersistenceRowHeaders, 9).Value2 = PERSISTENCE_HEADER_VARIATIONMINIMUMINF    '// I
            XLRange.Cell(l_PersistenceRowHeaders, 10).Value2 = PERSISTENCE_HEADER_VARIATIONMAXIMUMINF    '// J
            XLRange.Cell(l_PersistenceRowHeaders, 11).Value2 = PERSISTENCE_HEADER_COMPARISONMETHOD '// K
            XLRange.Cell(l_PersistenceRowHeaders, 12).Value2 = PERSISTENCE_HEADER_GENERATESIMULATIONFORSOLUTION '// L
            XLRange.Cell(l_PersistenceRowHeaders, 13).Value2 = PERSISTENCE_HEADER_GOALSTATISTICPERCENTILE '// M
            XLRange.Cell(l_PersistenceRowHeaders, l_AccuracyValueColumn).Value2 = PERSISTENCE_HEADER_COMPARISONACCURACYVALUE '// N
            XLRange.Cell(l_PersistenceRowHeaders, 15).Value2 = PERSISTENCE_HEADER_GOALSTATISTIC     '// O
            XLRange.Cell(l_PersistenceRowHeaders, 16).Value2 = PERSISTENCE_HEADER_RECOMMENDEDVERSION '// P
            XLRange.Cell(l_PersistenceRowHeaders, 17).Value2 = PERSISTENCE_HEADER_REQUIREDVERSION   '// Q

            '' set the row contents
            Dim l_GoalStatisticOld As Nullable(Of Integer) = GoalStatisticEncode(Me.GoalStatistic)
            ' The reference is stored as a formula with an external A1 address, so it names its
            ' workbook and sheet, and Excel keeps it pointing at the same cell when rows or
            ' columns move.
            If Me.ChangingCell IsNot Nothing Then XLRange.SetFormulaX(m_Context, XLRange.Cell(l_PersistenceRow, 1), "=" & Me.ChangingCell.Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)) '// Changing Cell
            If Me.GoalCell IsNot Nothing Then XLRange.SetFormulaX(m_Context, XLRange.Cell(l_PersistenceRow, 2), "=" & Me.GoalCell.Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True)) '// Goal Cell
            XLRange.Cell(l_PersistenceRow, 3).Value2 = Me.GoalValue   '// Goal Value
            ' Statistics without an integer code leave column D empty.
            If l_GoalStatisticOld.HasValue Then XLRange.Cell(l_PersistenceRow, 4).Value2 = l_GoalStatisticOld.Value   '// Goal Statistic (old format) for backward compatibility
            XLRange.Cell(l_PersistenceRow, l_AccuracyColumn).Value2 = Me.ComparisonAccuracyPercent   '// Comparison Accuracy (Percent)
            XLRange.Cell(l_PersistenceRow, 6).Value2 = Me.MaxNumSimulations   '// Maximum # of Simulations
            ' Excel cells hold only finite numbers, so an infinite bound leaves the value cell
            ' empty and is carried by the flag column instead.
            If Not Double.IsInfinity(Me.VariationMinimum) Then XLRange.Cell(l_PersistenceRow, 7).Value2 = Me.VariationMinimum   '// Variation Minimum
            If Not Double.IsInfinity(Me.VariationMaximum) Then XLRange.Cell(l_PersistenceRow, 8).Value2 = Me.VariationMaximum   '// Variation Maximum
            ' The loader checks this flag first and ignores the value cell when it is True.
            XLRange.Cell(l_PersistenceRow, 9).Value2 = Double.IsNegativeInfinity(Me.VariationMinimum)   '// Infinite Variation Minimum
            XLRange.Cell(l_PersistenceRow, 10).Value2 = Double.IsPositiveInfinity(Me.VariationMaximum)   '// Infinite Variation Maximum
            XLRange.Cell(l_PersistenceRow, 11).Value2 = (Me.ComparisonMethod = GoalSeekAnalysisSetup.ComparisonMethodEnum.Percent)   '// Comparison Method
            XLRange.Cell(l_PersistenceRow, 12).Value2 = Me.GenerateSimulationForSolution   '// Generate Simulation for Solution
            XLRange.Cell(l_PersistenceRow, 13).Value2 = Me.GoalStatisticPercentile   '// Goal Statistic Percentile
            '' If True then Comparison Accuracy (Value) is set (not Default) else set to Default value
            If Not Double.IsNaN(Me.ComparisonAccuracyValue) Then XLRange.Cell(l_PersistenceRow, l_AccuracyValueColumn).Value2 = Me.ComparisonAccuracyValue  '// Comparison Accuracy (Value)
            ' This is the DistributionStatistic numeric value, kept alongside the integer code in
            ' column D.
            XLRange.Cell(l_PersistenceRow, 15).Value2 = Me.GoalStatistic   '// Goal Statistic

            ' The recommended version selects header-based loading. The required version 0.0.0
            ' says the row still keeps the fixed 0.0.0 positions in columns A to M, so any reader
            ' can load it.
            XLRange.Cell(l_PersistenceRow, 16).Value2 = PERSISTENCE_VERSION_810   '// Recommended version
            XLRange.Cell(l_PersistenceRow, 17).Value2 = PERSISTENCE_VERSION_000   '// Required version
        Finally
            If l_PreviousCalcMode <> Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual Then p_Workbook.Application.Calculation = l_PreviousCalcMode
        End Try
    End Sub

    ''' <summary>
    ''' Get the old goal statistic for storage in persistence
    ''' </summary>
    ''' <param name="p_Statistic">goal statistic</param>
    ''' <returns>old goal statistic for storage in persistence</returns>
    Private Function GoalStatisticEncode(ByVal p_Statistic As DistributionStatistic) As Nullable(Of Integer)
        Select Case p_Statistic
            Case DistributionStatistic.Minimum
                Return 0
            Case DistributionStatistic.Maximum
                Return 1
            Case DistributionStatistic.Median
                Return 2
            Case DistributionStatistic.Mean
                Return 3
            Case DistributionStatistic.Mode
                Return 4
            Case DistributionStatistic.StdDeviation
                Return 5
            Case DistributionStatistic.Percentile
                Return 6
            Case DistributionStatistic.Skewness
                Return 7
            Case DistributionStatistic.Kurtosis
                Return 8
            Case DistributionStatistic.Variance
                Return 9
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Clear the G.S object that may have been saved on the workbook
    ''' </summary>
    ''' <param name="p_Workbook">the workbook to clean up</param>
    Public Shared Sub ClearWorkbookInformation(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        ' After this, constructing from the workbook gives defaults and reports False.
        XLWorkbook.DeleteWorksheetIfExists(p_Workbook, PERSISTENCE_WORKSHEETNAME)
    End Sub

End Class
