Imports System.Runtime.InteropServices
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.Risk.Manager


''' <summary>
''' 
''' Represents an @RISK GoalSeek Analysis object.
'''
''' </summary>
'''
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskGoalSeekAnalysis

#Region "Internal state"

    ''' <summary>The output cell whose statistic is the GoalSeek objective.</summary>
    Private m_OutputCell As Excel.Range

    ' The statistic to use as a GoalSeek objective; defaults to the RiskStatisticType.Mean.    
    Private m_OutputStatistic As RiskStatisticType

    ' The percentile used for the statistic; defaults to 0.95.
    Private m_OutputPercentile As Double

    ' The target value that is the goal for the statistic; defaults to 0.0.
    Private m_OutputTarget As Double

    ' A value that represents the cell that is varied in order to find the target value.
    Private m_VariationCell As Excel.Range

    ' The value that represents the minimum values for the variation cell.
    Private m_VariationMinimum As Double

    ' The value that represents the maximum value for the variation cell.
    Private m_VariationMaximum As Double

    '
    '  The method used to compare output cell result with target value.  Defaults 
    ' to ComparisonPercentOfTargetValue.  If m_ComparisonMethod == ComparisonPercentOfTargetValue, 
    '  then m_ComparisonTolerance represents a percentage value.  If 
    ' m_ComparisonMethod == ComparisonDifferenceFromTargetValue, then 
    ' m_ComparisonTolerance represents an absolute number value.
    '
    Private m_ComparisonMethod As RiskGoalSeekComparisonMethod

    ' A value quanitifying the tolerance to use when comparing the output cell value 
    ' to the target value. Defaults to 0.01.
    Private m_ComparisonTolerance As Double

    ' A value that represents the maximum number of simulations to run in single iteration calculation to determine the solution. Defaults to 100 simulations.
    Private m_MaximumNumSimulations As Integer

    ' A value that indicates that a completed simulation with results should be run to show the solution of the GoalSeek calculation. Defaults to true.
    Private m_GenerateCompletedSimulationResults As Boolean

#End Region

#Region "Constructors" 
    ''' <summary>
    ''' Creates a new GoalSeek Analysis with the specified settings.
    '''
    ''' </summary>
    '''
    ''' <param name="p_SourceWorkbook">Source Excel workbook from which to import settings</param>
    ''' <exception cref="Galvator.DT.Core.PalException">Thrown if a non-recoverable exception occurs</exception> 
    ''' <remarks>This constructor is marked as Friend so that it is not exposed to calling processes. Callers should use the CreateGoalSeekAnalysis method in the RiskApplication class to create a GoalSeekAnalysis object.</remarks>
    Friend Sub New(ByVal p_SourceWorkbook As Excel.Workbook)
        'Initialize settings from source workbook
        If (p_SourceWorkbook Is Nothing) Then
            'No workbook--create GoalSeek Analysis with default settings
            SetSettingsToDefaults()
            ' Returning here means a Nothing workbook never reaches GoalSeekAnalysisSetup.
            Exit Sub
        End If

        Dim _foundSettings As Boolean

        ' _foundSettings is read right after this call, so the setup constructor must set it to
        ' report whether the workbook already holds GoalSeek settings.
        Dim _setup As New GoalSeekAnalysisSetup(Globals.g_Context, p_SourceWorkbook, _foundSettings)

        'Import settings from the source workbook now
        If (_foundSettings) Then
            'Recreate existing GoalSeekAnalysis
            ImportSettings(_setup)
        Else
            'Create GoalSeekAnalysis with default settings
            SetSettingsToDefaults()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Sets all settings to their defaults.
    ''' </summary>
    Private Sub SetSettingsToDefaults()
        ' Both cells start as Nothing, so RunAnalysis throws from ValidateSettings until
        ' OutputCell and VariationCell have been set or imported.
        m_OutputCell = Nothing
        m_OutputStatistic = RiskStatisticType.Mean
        m_OutputPercentile = 0.95R
        m_OutputTarget = 0.0R
        m_VariationCell = Nothing
        ' Infinite bounds leave the variation cell unbounded by default and still pass the Maximum
        ' > Minimum check in ValidateSettings.
        m_VariationMinimum = Double.NegativeInfinity
        m_VariationMaximum = Double.PositiveInfinity
        m_ComparisonMethod = RiskGoalSeekComparisonMethod.PercentOfTargetValue
        m_ComparisonTolerance = 0.01R
        m_MaximumNumSimulations = 100
        m_GenerateCompletedSimulationResults = True
    End Sub

#Region "[Methods]"
    ''' <summary>
    ''' WriteSettingsToWorkbook saves the settings from this object to the specified workbook.
    ''' </summary>
    ''' <param name="p_Workbook">Excel Workbook object to which to write the settings</param>
    Public Sub WriteSettingsToWorkbook(ByVal p_Workbook As Excel.Workbook)
        ' This setup is built from the context only. ExportSettings fills it from this object
        ' before anything is checked or saved.
        Dim _setup As New GoalSeekAnalysisSetup(Globals.g_Context)

        'Validate settings against existing GoalSeek Analysis (if any)
        ExportSettings(_setup)
        ' Keep Validate ahead of SaveSettings so the settings are checked before they reach the
        ' workbook.
        _setup.Validate()

        'Write settings to workbook
        _setup.SaveSettings(p_Workbook)
    End Sub

    ''' <summary>
    ''' Validates the current settings of this GoalSeek Analysis object.
    ''' </summary>
    ''' <exception cref="System.NullReferenceException">Thrown if either the OutputCell or VariationCell settings are null</exception>
    ''' <exception cref="ArgumentOutOfRangeException">Thrown if VariationMaximum is not greater than VariationMinimum</exception>
    Private Sub ValidateSettings()

        ' The setters reject Nothing, so these checks fire only for cells that were never set or
        ' that were imported as Nothing.
        If (m_OutputCell Is Nothing) Then
            Throw New NullReferenceException("OutputCell")
        End If

        If (m_VariationCell Is Nothing) Then
            Throw New NullReferenceException("VariationCell")
        End If

        ' Equal bounds are rejected too: minimum 5 and maximum 5 throws.
        If (m_VariationMaximum <= m_VariationMinimum) Then
            Throw New ArgumentOutOfRangeException("VariationMaximum must be greater than VariationMinimum.")
        End If

    End Sub
#End Region

#Region "[Properties]"
    ''' <summary>
    ''' Gets/sets the range to be analyzed; must be a valid single cell range.
    ''' </summary>
    ''' <exception cref="System.ArgumentNullException">Thrown if this range is null</exception>
    ''' <exception cref="System.ArgumentException">Thrown if this range is a multi-cell range</exception> 
    Public Property OutputCell() As Excel.Range
        Get
            Return m_OutputCell
        End Get
        Set(ByVal value As Excel.Range)
            If (value Is Nothing) Then
                Throw New ArgumentNullException("OutputCell")
            End If
            ' A multi-cell range such as A1:B2 is rejected, so only single cells are ever stored
            ' through this setter.
            If (XLRange.ContainsMultipleCells(value)) Then
                Throw New ArgumentException("OutputCell must be a single cell.")
            End If
            m_OutputCell = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the statistic to use as a GoalSeek objective; defaults to the RiskStatisticType.Mean.
    ''' </summary>
    ''' <exception cref="RiskCoreException">Thrown if this parameter is not a valid statistic type</exception> 
    ''' <remarks>The RiskStatisticType.Percentile value is not allowed. When this value is specified, the 
    ''' RiskGoalSeekAnalysis.OutputPercentile property specifies the desired percentile value.</remarks>
    Public Property OutputStatistic() As RiskStatisticType
        Get
            Return m_OutputStatistic
        End Get
        Set(ByVal value As RiskStatisticType)
            ' The value is stored as passed. This call matters only for the exception it raises on
            ' an invalid statistic.
            CheckEnumeration.StatisticType(value, Nothing, "OutputStatistic")
            m_OutputStatistic = value
        End Set
    End Property
    ''' <summary>
    ''' Gets/sets the percentile used for the statistic; defaults to 0.95.
    ''' </summary>
    ''' <exception cref="System.ArgumentOutOfRangeException">Thrown if this value is outside the range 0..1</exception> 
    Public Property OutputPercentile() As Double
        Get
            ' Doubles crossing the COM boundary go through ProcessIncoming on set and
            ' ProcessOutgoing on get. Keep the two paired so the stored values stay in one form.
            Return Globals.ProcessOutgoingDoubleValue(m_OutputPercentile)
        End Get
        Set(ByVal value As Double)
            ' Both ends are excluded: 0.0 and 1.0 throw, while 0.5 and 0.95 are accepted.
            If (value <= 0.0R Or value >= 1.0R) Then
                Throw New ArgumentOutOfRangeException("OutputPercentile")
            End If
            m_OutputPercentile = Globals.ProcessIncomingDoubleValue(value)
        End Set
    End Property
    ''' <summary>
    ''' Gets/sets the target value that is the goal for the statistic; defaults to 0.0.
    ''' </summary>  
    Public Property OutputTarget() As Double
        Get
            Return Globals.ProcessOutgoingDoubleValue(m_OutputTarget)
        End Get
        Set(ByVal value As Double)
            m_OutputTarget = Globals.ProcessIncomingDoubleValue(value)
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the range to be changed in order to find the target value.
    ''' </summary>
    ''' <exception cref="System.ArgumentNullException">Thrown if this range is null</exception>
    ''' <exception cref="System.ArgumentException">Thrown if this range is a multi-cell range</exception> 
    Public Property VariationCell() As Excel.Range
        Get
            Return m_VariationCell
        End Get
        Set(ByVal value As Excel.Range)
            If (value Is Nothing) Then
                Throw New ArgumentNullException("VariationCell")
            End If
            If (XLRange.ContainsMultipleCells(value)) Then
                Throw New ArgumentException("VariationCell must be a single cell.")
            End If
            m_VariationCell = value
        End Set
    End Property
    ''' <summary>
    ''' Gets/sets the value that represents the minimum values for the Variation cell.
    ''' </summary>
    Public Property VariationMinimum() As Double
        Get
            Return Globals.ProcessOutgoingDoubleValue(m_VariationMinimum)
        End Get
        Set(ByVal value As Double)
            m_VariationMinimum = Globals.ProcessIncomingDoubleValue(value)
        End Set
    End Property
    ''' <summary>
    ''' Gets/sets the value that represents the maximum value for the Variation cell.
    ''' </summary>
    Public Property VariationMaximum() As Double
        Get
            Return Globals.ProcessOutgoingDoubleValue(m_VariationMaximum)
        End Get
        Set(ByVal value As Double)
            m_VariationMaximum = Globals.ProcessIncomingDoubleValue(value)
        End Set
    End Property
    ''' <summary>
    ''' Gets/sets the comparison method to use when comparing the output 
    ''' cell result with the target value.  If the returned value is 
    ''' ComparisonPercentOfTargetValue, then ComparisonTolerance represents 
    ''' a percentage value; if the result is ComparisonDifferenceFromTargetValue, 
    ''' then ComparisonTolerance represents an absolute number value.
    ''' </summary>
    ''' <exception cref="RiskCoreException">Thrown if this method is INVALID</exception> 
    Public Property ComparisonMethod() As RiskGoalSeekComparisonMethod
        Get
            Return m_ComparisonMethod
        End Get
        Set(ByVal value As RiskGoalSeekComparisonMethod)
            ' The setter stores what CheckEnumeration returns, not the raw value.
            m_ComparisonMethod = CheckEnumeration.GoalSeekComparisonMethod(value, "GoalSeekComparisonMethod")
        End Set
    End Property
    ''' <summary>
    ''' Gets/sets the tolerance to use when comparing the output cell value to the target value.
    ''' </summary>
    ''' <exception cref="System.ArgumentOutOfRangeException">Thrown if this value is less than zero</exception> 
    Public Property ComparisonTolerance() As Double
        Get
            Return Globals.ProcessOutgoingDoubleValue(m_ComparisonTolerance)
        End Get
        Set(ByVal value As Double)
            If (value < 0.0R) Then
                Throw New ArgumentOutOfRangeException("ComparisonTolerance")
            End If
            m_ComparisonTolerance = Globals.ProcessIncomingDoubleValue(value)
        End Set
    End Property
    ''' <summary>
    ''' Gets/sets the maximum number of simulations to run in single iteration calculation to determine the solution; defaults to 100 simulations.
    ''' </summary>
    ''' <exception cref="System.ArgumentOutOfRangeException">Thrown if this value is less than or equal to zero</exception> 
    Public Property MaximumNumSimulations() As Integer
        Get
            Return m_MaximumNumSimulations
        End Get
        Set(ByVal value As Integer)
            ' Zero is rejected as well as negatives, so 1 is the smallest accepted count.
            If (value <= 0) Then
                Throw New ArgumentOutOfRangeException("MaximumNumSimulations")
            End If
            m_MaximumNumSimulations = value
        End Set
    End Property
    ''' <summary>
    ''' Gets/sets a flag indicating that a completed simulation with results should be run to show the solution of the GoalSeek calculation.
    ''' </summary>
    Public Property GenerateCompletedSimulationResults() As Boolean
        Get
            Return m_GenerateCompletedSimulationResults
        End Get
        Set(ByVal value As Boolean)
            m_GenerateCompletedSimulationResults = value
        End Set
    End Property


#End Region

#Region "Public Object Methods (runs The GoalSeek)"

    ''' <summary>
    ''' Runs a GoalSeek analysis
    ''' </summary>
    ''' <returns>True if Analysis succeeded</returns>
    Public Function RunAnalysis() As Boolean
        Dim _result As Boolean

        ' A missing cell, or bounds that are not increasing, throws here, before any setup object
        ' is built or the analysis command is reached.
        ValidateSettings()

        Dim _settings As New GoalSeekAnalysisSetup(Globals.g_Context)
        ExportSettings(_settings)
        ' _result starts as False, so the function returns False unless this call sets it.
        AdvancedToolsCommands.RunGoalSeekAnalysis(_settings, True, False, _result)

        Return _result
    End Function

#End Region

#Region "GoalSeek Analysis Setup Private Methods (not exposed to COM clients)"


    ''' <summary>
    ''' Writes internal settings in this object to the GoalSeek Analysis Setup.
    '''
    ''' </summary>
    '''
    ''' <param name="p_Settings">GoalSeek Setup object which will receive all of this object's properties as settings</param>
    Private Sub ExportSettings(ByVal p_Settings As GoalSeekAnalysisSetup)
        With (p_Settings)
            'Set value for each property/object in this GoalSeek Analysis into
            '  its counterpart in the GoalSeek Analysis Setup object, converting
            '  from .NET to Excel conventions wherever necessary.
            .GoalCell = m_OutputCell
            .GoalStatistic = m_OutputStatistic
            .GoalStatisticPercentile = m_OutputPercentile
            .GoalValue = m_OutputTarget
            .ChangingCell = m_VariationCell
            .VariationMinimum = m_VariationMinimum
            .VariationMaximum = m_VariationMaximum
            .ComparisonMethod = m_ComparisonMethod
            ' Only one of the two accuracy fields is written, chosen by the method. The same
            ' tolerance, such as 0.01, is read as a percentage under PercentOfTargetValue and as
            ' an absolute difference otherwise.
            If (m_ComparisonMethod = RiskGoalSeekComparisonMethod.PercentOfTargetValue) Then
                .ComparisonAccuracyPercent = m_ComparisonTolerance
            Else
                .ComparisonAccuracyValue = m_ComparisonTolerance
            End If
            .MaxNumSimulations = m_MaximumNumSimulations
            .GenerateSimulationForSolution = m_GenerateCompletedSimulationResults
        End With
    End Sub

    ''' <summary>
    ''' Populates this object's properties with the settings found in the GoalSeek Analysis Setup.
    '''
    ''' </summary>
    '''
    ''' <param name="p_Settings">GoalSeek Setup object which will furnish settings to this object</param>
    Private Sub ImportSettings(ByVal p_Settings As GoalSeekAnalysisSetup)
        With (p_Settings)
            'Get value for each property/object from the GoalSeek Analysis Setup
            '  object, converting from the Excel convention to .NET wherever 
            '  necessary.
            m_OutputCell = .GoalCell
            m_OutputStatistic = .GoalStatistic
            m_OutputPercentile = .GoalStatisticPercentile
            m_OutputTarget = .GoalValue
            m_VariationCell = .ChangingCell
            m_VariationMinimum = .VariationMinimum
            m_VariationMaximum = .VariationMaximum
            m_ComparisonMethod = .ComparisonMethod
            ' This mirrors ExportSettings. Changing ComparisonMethod after an import keeps the
            ' number and changes what it means, because the tolerance is not converted.
            If (m_ComparisonMethod = RiskGoalSeekComparisonMethod.PercentOfTargetValue) Then
                m_ComparisonTolerance = .ComparisonAccuracyPercent
            Else
                m_ComparisonTolerance = .ComparisonAccuracyValue
            End If
            m_MaximumNumSimulations = .MaxNumSimulations
            m_GenerateCompletedSimulationResults = .GenerateSimulationForSolution
        End With
    End Sub

#End Region
End Class
