' Wraps inner simulation objects as COM-visible automation classes. RiskSensitivitySettings holds
' sensitivity and graph options by forwarding every property to an inner settings object.
' RiskSimulatedResult exposes one simulated input or output with its statistics, samples and
' sensitivity calculations. RiskSimulatedResult records a simulation GUID when it is built, and
' most of its members compare that GUID with the current context before reading data, so an
' instance stops working once the simulation changes. Doubles crossing the boundary pass through
' ProcessIncomingDoubleValue or ProcessOutgoingDoubleValue, and indices handed to callers are
' shifted by g_BaseIndex. Most calculations come in pairs: a typed-array method hidden from COM,
' and an Array or _GetArray method that rebases the same result and marshals it as a SAFEARRAY.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

' ****************************************************************************************************************  '
' *************************************************   CLASS CONTENTS   ******************************************** '
' ****************************************************************************************************************  '
'
'
'
'
'
'
'   Class RiskSensitivitySettings
'   
'   Class RiskSimulatedResult
'
'

'   ****************************************************************************************************************   '
'   *******************************************   CLASS RiskSensitivitySettings   ************************************ '
'   ****************************************************************************************************************   '

''' <summary>	
''' Represents sensitivity analysis settings.	
''' </summary>	
''' 
''' <remarks>	
''' Please note that this is an <b>XDK Automation Object</b>.	
''' 
''' The {RISKSENSITIVITYSETTINGS} keyword returns a RiskSensitivitySettings object.	
''' 
''' <p>In VBA any property with type RiskSensitivitySettings extends this object.	
''' In VB.NET, use the New operator to create an instance of a new RiskSensitivitySettings object.	
''' Once the RiskSensitivitySettings object is created, you can apply any of the included properties or methods using a 'dot'.</p>	
''' 	
''' </remarks>
<ComVisible(True)>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class RiskSensitivitySettings

    ''' <summary>
    ''' Runs CheckXDKLicense before the inner settings object is created. The inner object's second
    ''' argument is the negation of g_XDKRoot.ApplyUserPreferencesToXDK, which is the same argument
    ''' pair ToSensitivitySettings uses.
    ''' </summary>
    Public Sub New()
        CheckXDKLicense()
        m_InnerObject = New Galvator.Risk.Main.SensitivitySettings(g_Context, Not g_XDKRoot.ApplyUserPreferencesToXDK)
    End Sub

#Region "Utility Methods & Properties"


    ''' <summary>
    ''' Empty body: calling it has no effect and param8 is ignored.
    ''' </summary>
    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    ''' <summary>
    ''' Hidden from COM and delegates to Object, so the hash is that of this wrapper instance.
    ''' </summary>
    <ComVisible(False)>
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode
    End Function
    ''' <summary>
    ''' Hidden from COM and uses Object's equality, so two wrappers holding identical settings do
    ''' not compare equal.
    ''' </summary>
    <ComVisible(False)>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Gives code in the same assembly access to m_InnerObject. ToSensitivitySettings is the way to
    ''' get a freshly built inner settings object instead.
    ''' </summary>
    Friend ReadOnly Property InnerObject() As Galvator.Risk.Main.SensitivitySettings
        Get
            Return m_InnerObject
        End Get
    End Property
    ''' <summary>
    ''' Assigned only in the constructor and never replaced. Every property below reads and writes
    ''' it directly, so the wrapper keeps no setting values of its own.
    ''' </summary>
    Private m_InnerObject As Galvator.Risk.Main.SensitivitySettings

#End Region

#Region "Implementation"

    ''' <summary>	
    ''' The type of tornado to generate.	
    ''' </summary>
    Public Property CalculationMethod() As RiskSensitivityTornadoFormat
        Get
            ' The enum value passes straight to and from the inner object with no conversion.
            Return m_InnerObject.CalculationMethod
        End Get
        Set(value As RiskSensitivityTornadoFormat)
            m_InnerObject.CalculationMethod = value
        End Set
    End Property
    ''' <summary>	
    ''' The number of X values to use when calculating the sensitivities.	
    ''' </summary>
    Public Property NumDivisions() As Integer
        Get
            Return m_InnerObject.NumDivisions
        End Get
        Set(value As Integer)
            ' Stored directly on the inner object. It is also one of the values
            ' ToSensitivitySettings copies into a new settings object.
            m_InnerObject.NumDivisions = value
        End Set
    End Property
    ''' <summary>	
    ''' The type of statistic to use when generating a tornado graph based on the summary statistic.	
    ''' </summary>
    Public Property Statistic() As RiskStatisticType
        Get
            Return m_InnerObject.Statistic
        End Get
        Set(ByVal Value As RiskStatisticType)
            m_InnerObject.Statistic = Value
        End Set
    End Property
    ''' <summary>	
    ''' Specifies the percentile to use and applies only when Statistic contains RiskStatisticType.Percentile. 	
    ''' </summary>	
    ''' 
    ''' <remarks>	
    ''' Possible values are in the range zero to 1, exclusive.	
    ''' For example, 0.8	
    ''' </remarks>	
    Public Property Percentile() As Double
        Get
            ' Unlike the Integer, Boolean and enum properties, this Double is converted on the way
            ' in and on the way out. A read therefore returns the outgoing form of whatever the
            ' setter stored.
            Return ProcessOutgoingDoubleValue(m_InnerObject.Percentile)
        End Get
        Set(value As Double)
            m_InnerObject.Percentile = ProcessIncomingDoubleValue(value)
        End Set
    End Property

    ' Graph options
    Public Property GraphMaxSpiderLines() As Integer
        Get
            Return m_InnerObject.GraphMaxSpiderLines
        End Get
        Set(value As Integer)
            m_InnerObject.GraphMaxSpiderLines = value
        End Set
    End Property
    Public Property GraphMaxTornadoBars() As Integer
        Get
            Return m_InnerObject.GraphMaxTornadoBars
        End Get
        Set(value As Integer)
            m_InnerObject.GraphMaxTornadoBars = value
        End Set
    End Property
    Public Property GraphStatChangeThresholdEnabled() As Boolean
        Get
            Return m_InnerObject.GraphStatChangeThresholdEnabled
        End Get
        Set(value As Boolean)
            m_InnerObject.GraphStatChangeThresholdEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same pair of double conversions as Percentile. The Enabled and IsPercentage flags
    ''' are separate Boolean properties stored beside it.
    ''' </summary>
    Public Property GraphStatChangeThreshold() As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.GraphStatChangeThreshold)
        End Get
        Set(ByVal Value As Double)
            m_InnerObject.GraphStatChangeThreshold = ProcessIncomingDoubleValue(Value)
        End Set
    End Property
    Public Property GraphStatChangeThresholdIsPercentage() As Boolean
        Get
            Return m_InnerObject.GraphStatChangeThresholdIsPercentage
        End Get
        Set(value As Boolean)
            m_InnerObject.GraphStatChangeThresholdIsPercentage = value
        End Set
    End Property

    ''' <summary>
    ''' The public name differs from the inner member: this reads and writes the inner
    ''' GraphStatChangeSplitBars, and ToSensitivitySettings maps it the same way.
    ''' </summary>
    Public Property GraphStatChangeShadeBars() As Boolean
        Get
            Return m_InnerObject.GraphStatChangeSplitBars
        End Get
        Set(value As Boolean)
            m_InnerObject.GraphStatChangeSplitBars = value
        End Set
    End Property
    Public Property GraphContToVarianceUseDirection() As Boolean
        Get
            Return m_InnerObject.GraphContToVarianceUseDirection
        End Get
        Set(value As Boolean)
            m_InnerObject.GraphContToVarianceUseDirection = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new inner settings object and copies all eleven properties into it through this
    ''' wrapper's public getters, so Percentile and GraphStatChangeThreshold arrive in their
    ''' outgoing converted form. Every copied value is an enum, Integer, Double or Boolean, so later
    ''' changes to this wrapper do not alter the values already copied.
    ''' </summary>
    Friend Function ToSensitivitySettings() As Galvator.Risk.Main.SensitivitySettings
        ' Uses the same constructor arguments as New, so the copy starts from the same context and
        ' preference flag before its properties are assigned.
        Dim xResult As New Galvator.Risk.Main.SensitivitySettings(g_Context, Not g_XDKRoot.ApplyUserPreferencesToXDK)

        xResult.CalculationMethod = CalculationMethod
        xResult.GraphContToVarianceUseDirection = GraphContToVarianceUseDirection
        xResult.GraphMaxSpiderLines = GraphMaxSpiderLines
        xResult.GraphMaxTornadoBars = GraphMaxTornadoBars
        xResult.GraphStatChangeSplitBars = GraphStatChangeShadeBars
        xResult.GraphStatChangeThreshold = GraphStatChangeThreshold
        xResult.GraphStatChangeThresholdEnabled = GraphStatChangeThresholdEnabled
        xResult.GraphStatChangeThresholdIsPercentage = GraphStatChangeThresholdIsPercentage
        xResult.NumDivisions = NumDivisions
        xResult.Percentile = Percentile
        xResult.Statistic = Statistic
        Return xResult
    End Function


#End Region


End Class

' ****************************************************************************************************************  '
' ************************************************ RiskSimulatedResult ******************************************* '
' ****************************************************************************************************************  '

''' <summary>	
''' Represents an input or output in the Excel workbook that is being simulated, including all of the raw data and resulting distribution.	
''' </summary>	
''' 
''' <remarks>	
''' Please note that this is an <b>XDK Automation Object</b>.	
''' 
''' There is no public constructor for this object; instances are created primarily using the <see cref="RiskSimulationManager.GetItemFromAddress">RiskSimulationManager.GetItemFromAddress</see> and <see cref="RiskSimulationManager.GetItemFromCell">RiskSimulationManager.GetItemFromCell</see> methods.	
''' 	
''' </remarks>
<ComVisible(True)>
<ClassInterface(ClassInterfaceType.AutoDual)>
Partial Public Class RiskSimulatedResult


    ' Initializes a new instance of the RiskSimulatedResult class, specifying the internal object.
    Friend Sub New(ByVal p_SimulationGuid As String, ByVal p_InternalObject As Galvator.Risk.Main.SimulatedResult)
        ' Records the simulation GUID given by the caller. CheckObject compares this GUID with
        ' g_Context on later calls.
        m_SimulationGUID = p_SimulationGuid
        Me.m_InternalObject = p_InternalObject
    End Sub


    ''' <summary>
    ''' Guards the data reads below. If the context's current SimulationGUID no longer matches the
    ''' recorded one, the inner object is dropped, and because it is never reassigned the wrapper
    ''' stays invalid. Example: a wrapper built under GUID A is read after a run that sets GUID B;
    ''' that call clears m_InternalObject and throws, and all later calls throw too.
    ''' </summary>
    Private Sub CheckObject()
        If m_InternalObject IsNot Nothing AndAlso g_Context.SimulationResults.SimulationGUID <> m_SimulationGUID Then
            m_InternalObject = Nothing
        End If
        If m_InternalObject Is Nothing Then
            Throw New InvalidOperationException("The simulation has changed since this object was created.")
        End If
    End Sub

    Private m_SimulationGUID As String
    ''' <summary>
    ''' Builds a new reference around the current inner object on each read, without calling
    ''' CheckObject first.
    ''' </summary>
    Friend ReadOnly Property SimResultReference() As Galvator.Risk.Main.SimulatedResultReference
        Get
            Return New Galvator.Risk.Main.SimulatedResultReference(m_InternalObject)
        End Get
    End Property


#Region "Utility Methods & Properties"

    ''' <summary>
    ''' Empty body: calling it has no effect and param8 is ignored.
    ''' </summary>
    Public Sub Reserved(ByVal param8 As Integer)
    End Sub
    ''' <summary>
    ''' Hidden from COM; returns Object's hash for this wrapper instance.
    ''' </summary>
    <ComVisible(False)>
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode
    End Function
    <ComVisible(False)>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Equality is decided by SimulatedResultReference.Equals on references built from both
        ' wrappers' inner objects, not by wrapper identity. obj is cast with DirectCast, so it
        ' must be a RiskSimulatedResult. No CheckObject call is made here.
        Dim xRef1 As New Galvator.Risk.Main.SimulatedResultReference(m_InternalObject)
        Dim xRef2 As New Galvator.Risk.Main.SimulatedResultReference(DirectCast(obj, RiskSimulatedResult).m_InternalObject)
        Return xRef1.Equals(xRef2)
    End Function

#End Region

#Region "Implementation"

    ''' <summary>	
    ''' Returns True if the item is an output; False if the item is an input.	
    ''' </summary>
    Public ReadOnly Property IsOutput() As Boolean
        Get
            ' Each data property starts with CheckObject, so a read on a wrapper from a changed
            ' simulation throws InvalidOperationException before it reaches the inner object.
            CheckObject()
            Return m_InternalObject.IsOutput
        End Get
    End Property
    ''' <summary>	
    ''' Returns the item index of the Excel item (often but not always corresponds to the entity defined with Risk AddIn).	
    ''' </summary>
    Public ReadOnly Property ItemIndex() As Integer
        Get
            CheckObject()
            ' Shifted by g_BaseIndex: with a base of 1, an inner index of 0 is reported as 1, and
            ' with a base of 0 it is unchanged. SimIndex and every InputIndex returned by the
            ' sensitivity methods are shifted the same way.
            Return m_InternalObject.ItemIndex + g_BaseIndex
        End Get
    End Property
    ''' <summary>	
    ''' Returns the Simulation Data Index for the item specified. The Simulation Data Index will correspond to the data stored in the SimulationData object for the item.	
    ''' </summary>
    Public ReadOnly Property SimIndex() As Integer
        Get
            CheckObject()
            Return m_InternalObject.SimulationIndex + g_BaseIndex
        End Get
    End Property
    ''' <summary>	
    ''' Returns a reference to the Excel cell corresponding to the Risk Simulated Result.	
    ''' </summary>
    Public ReadOnly Property ExcelCell() As Microsoft.Office.Interop.Excel.Range
        Get
            CheckObject()
            ' Returns the interop Range held by the inner object, after the staleness check.
            Return m_InternalObject.ExcelCell
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            CheckObject()
            ' False is passed to the inner Name call, and the returned string is passed on
            ' unchanged.
            Return m_InternalObject.Name(False)
        End Get
    End Property

    ''' <summary>
    ''' All seven statistic properties route through GetStatistic, so each one gets the same
    ''' staleness check and outgoing conversion.
    ''' </summary>
    Public ReadOnly Property Minimum() As Double
        Get
            Return GetStatistic(DT.Core.DistributionStatistic.Minimum)
        End Get
    End Property
    Public ReadOnly Property Maximum() As Double
        Get
            Return GetStatistic(DT.Core.DistributionStatistic.Maximum)
        End Get
    End Property
    Public ReadOnly Property Mean() As Double
        Get
            Return GetStatistic(DT.Core.DistributionStatistic.Mean)
        End Get
    End Property
    Public ReadOnly Property Mode() As Double
        Get
            Return GetStatistic(DT.Core.DistributionStatistic.Mode)
        End Get
    End Property
    Public ReadOnly Property StdDeviation() As Double
        Get
            Return GetStatistic(DT.Core.DistributionStatistic.StdDeviation)
        End Get
    End Property
    Public ReadOnly Property Skewness() As Double
        Get
            Return GetStatistic(DT.Core.DistributionStatistic.Skewness)
        End Get
    End Property
    Public ReadOnly Property Kurtosis() As Double
        Get
            Return GetStatistic(DT.Core.DistributionStatistic.Kurtosis)
        End Get
    End Property

    ''' <summary>
    ''' Asks the inner object for the requested statistic, passing Double.NaN as the second
    ''' argument, then applies ProcessOutgoingDoubleValue to the result.
    ''' </summary>
    Private Function GetStatistic(ByVal p_Statistic As DT.Core.DistributionStatistic) As Double
        CheckObject()
        Return ProcessOutgoingDoubleValue(m_InternalObject.Statistic(p_Statistic, Double.NaN))
    End Function

    ''' <summary>
    ''' Default property, so a caller can write result(x) to get XtoP. The x value is converted on
    ''' the way in and the result on the way out; PtoX below does the same in the other direction.
    ''' </summary>
    Default Public ReadOnly Property XtoP(ByVal p_XValue As Double) As Double
        Get
            CheckObject()
            Return ProcessOutgoingDoubleValue(m_InternalObject.XtoP(ProcessIncomingDoubleValue(p_XValue)))
        End Get
    End Property
    Public ReadOnly Property PtoX(ByVal p_PValue As Double) As Double
        Get
            CheckObject()
            Return ProcessOutgoingDoubleValue(m_InternalObject.PtoX(ProcessIncomingDoubleValue(p_PValue)))
        End Get
    End Property
    ''' <summary>
    ''' The four sample counts are read straight from the inner object as Integers, with no
    ''' base-index shift or double conversion.
    ''' </summary>
    Public ReadOnly Property NumSamplesTotal() As Integer
        Get
            CheckObject()
            Return m_InternalObject.NumSamplesTotal
        End Get
    End Property
    Public ReadOnly Property NumSamplesUsed() As Integer
        Get
            CheckObject()
            Return m_InternalObject.NumSamplesUsed
        End Get
    End Property
    Public ReadOnly Property NumSamplesError() As Integer
        Get
            CheckObject()
            Return m_InternalObject.NumSamplesError
        End Get
    End Property
    Public ReadOnly Property NumSamplesFiltered() As Integer
        Get
            CheckObject()
            Return m_InternalObject.NumSamplesFiltered
        End Get
    End Property

    ' Sample Data
    <ComVisible(False)>
    Public Function GetSampleData(ByVal p_ValidSamplesOnly As Boolean) As Double()
        ' Hidden from COM. Returns Nothing rather than an empty array when the inner object has no
        ' samples at all. Otherwise each element of the array from GetSamples is run through
        ' ProcessOutgoingDoubleValue before the array is returned.
        CheckObject()
        If m_InternalObject.NumSamplesTotal = 0 Then
            Return Nothing
        End If

        ' Got to be very careful here: Returning the internal array could result in someone altering the contents of the array.
        ' For this reason for native callers we return a new copy.

        Dim xData() As Double = m_InternalObject.GetSamples(True, p_ValidSamplesOnly, False)

        For xi As Integer = 0 To xData.Length - 1
            xData(xi) = ProcessOutgoingDoubleValue(xData(xi))
        Next

        Return xData
    End Function
    ' This variant must be used by .Net callers.
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Function GetSampleDataArray(ByVal p_ValidSamplesOnly As Boolean) As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> Array
        ' COM-facing variant. It repeats the staleness and empty checks, then rebases the typed
        ' array from GetSampleData to g_BaseIndex and marshals it as a SAFEARRAY of VT_R8 doubles.
        CheckObject()
        If m_InternalObject.NumSamplesTotal = 0 Then
            Return Nothing
        End If
        Return DT.Core.ArrayUtil.ArrayChangeBaseIndex(GetSampleData(p_ValidSamplesOnly), GetType(Double), g_BaseIndex)
    End Function


    ' Regression sensitivities
    <ComVisible(False)>
    Public Function CalculateRegressionSensitivities(ByVal p_CoefficientFormat As RiskRegressionCoefficientFormat, Optional ByRef p_RSquared As Double = 0) As RiskSensitivityData()
        ' CheckObject and CheckEnumeration run before p_RSquared is touched. IsOutput is checked
        ' after the reset, so calling this on an input leaves the caller's variable at 0.
        CheckObject()
        CheckEnumeration.RegressionCoefficientFormat(p_CoefficientFormat, "CoefficientFormat")

        p_RSquared = 0
        If Not IsOutput Then
            Throw New InvalidOperationException("Regression sensitivities can not be calculated for an input.")
        End If

        ' The stdBCoeff order method is requested whatever p_CoefficientFormat is. The row order
        ' is therefore the same for all three formats, and only the source of Coefficient changes.
        Dim xReg As DT.Simulation.OutputSimResults.StepwiseRegressionResults = m_InternalObject.GetStepwiseRegressionResults(DT.Simulation.OutputSimResults.StepwiseRegressionResults.OrderMethod.stdBCoeff)
        Dim xCount As Integer = xReg.Coeffs.Count

        ' With zero coefficients this declares a zero-length array (upper bound -1). Unlike the
        ' other calculations, this method then returns an empty array rather than Nothing.
        Dim xResults(xCount - 1) As RiskSensitivityData
        For xx As Integer = 0 To xCount - 1
            xResults(xx).InputIndex = xReg.Coeffs(xx).InputIndex + g_BaseIndex
        Next xx

        ' Only the three listed formats fill Coefficient. Each takes a different field of the same
        ' coefficient row and passes it through ProcessOutgoingDoubleValue.
        Select Case p_CoefficientFormat
            Case RiskRegressionCoefficientFormat.EquationCoefficients
                For xx As Integer = 0 To xCount - 1
                    xResults(xx).Coefficient = ProcessOutgoingDoubleValue(xReg.Coeffs(xx).Equation)
                Next

            Case RiskRegressionCoefficientFormat.StdBCoefficients
                For xx As Integer = 0 To xCount - 1
                    xResults(xx).Coefficient = ProcessOutgoingDoubleValue(xReg.Coeffs(xx).StandardizedB)
                Next

            Case RiskRegressionCoefficientFormat.MappedValues
                For xx As Integer = 0 To xCount - 1
                    xResults(xx).Coefficient = ProcessOutgoingDoubleValue(xReg.Coeffs(xx).Mapped)
                Next
        End Select


        ' RSquared is written only after every coefficient is filled, and it is assigned without
        ' the outgoing double conversion.
        p_RSquared = xReg.RSquared

        Return xResults
    End Function
    ' This variant must be used by .Net callers.
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Function CalculateRegressionSensitivities_GetArray(ByVal p_CoefficientFormat As RiskRegressionCoefficientFormat, Optional ByRef p_RSquared As Double = 0) As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType:=GetType(RiskSensitivityData))> Array
        ' Rebases the typed result to g_BaseIndex and marshals it as a SAFEARRAY of
        ' RiskSensitivityData records. p_RSquared is passed ByRef through to the typed method, so
        ' the COM caller receives the same R-squared.
        Return DT.Core.ArrayUtil.ArrayChangeBaseIndex(CalculateRegressionSensitivities(p_CoefficientFormat, p_RSquared), GetType(RiskSensitivityData), g_BaseIndex)
    End Function

    ' CorrelationSensitivities
    <ComVisible(False)>
    Public Function CalculateCorrelationSensitivities() As RiskSensitivityData()
        CheckObject()
        If Not IsOutput Then
            Throw New InvalidOperationException("Correlation sensitivities can not be calculated for an input.")
        End If

        Dim xCorrelationArray() As DT.Simulation.OutputSimResults.CorrelationResult = m_InternalObject.GetCorrelationResults()
        Dim xCount As Integer = xCorrelationArray.Count

        ' With no correlation rows, Nothing is returned rather than an empty array. Otherwise
        ' CorrCoeff is copied unchanged and only InputIndex is shifted.
        If xCount = 0 Then
            Return Nothing
        End If

        Dim xReturnArray(xCount - 1) As RiskSensitivityData
        For xx As Integer = 0 To xCount - 1
            xReturnArray(xx).InputIndex = xCorrelationArray(xx).InputIndex + g_BaseIndex
            xReturnArray(xx).Coefficient = xCorrelationArray(xx).CorrCoeff
        Next xx
        Return xReturnArray
    End Function
    ' This variant must be used by .Net callers.
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Function CalculateCorrelationSensitivities_GetArray() As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType:=GetType(RiskSensitivityData))> Array
        ' Same rebasing and SAFEARRAY record marshalling as the other _GetArray variants, applied
        ' to whatever the typed method returned.
        Return DT.Core.ArrayUtil.ArrayChangeBaseIndex(CalculateCorrelationSensitivities(), GetType(RiskSensitivityData), g_BaseIndex)
    End Function

    ' Contribution to variance
    <ComVisible(False)>
    Public Function CalculateContributionToVariance() As RiskSensitivityData()
        CheckObject()
        If Not IsOutput Then
            Throw New InvalidOperationException("Contribution to variance can not be calculated for an input.")
        End If

        ' Runs the same stepwise regression as the regression sensitivities, but requests the
        ' sssrFraction order method. Each row's SssrFraction becomes the Coefficient.
        Dim xReg As DT.Simulation.OutputSimResults.StepwiseRegressionResults = m_InternalObject.GetStepwiseRegressionResults(DT.Simulation.OutputSimResults.StepwiseRegressionResults.OrderMethod.sssrFraction)
        Dim xCount As Integer = xReg.Coeffs.Count

        ' No regression rows means Nothing is returned here, unlike
        ' CalculateRegressionSensitivities, which returns an empty array.
        If xCount = 0 Then
            Return Nothing
        End If

        Dim xReturnArray(xCount - 1) As RiskSensitivityData
        For xx As Integer = 0 To xCount - 1
            xReturnArray(xx).InputIndex = xReg.Coeffs(xx).InputIndex + g_BaseIndex
            xReturnArray(xx).Coefficient = xReg.Coeffs(xx).SssrFraction
        Next xx
        Return xReturnArray
    End Function
    ' This variant must be used by .Net callers.
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Function CalculateContributionToVariance_GetArray() As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType:=GetType(RiskSensitivityData))> Array
        Return DT.Core.ArrayUtil.ArrayChangeBaseIndex(CalculateContributionToVariance(), GetType(RiskSensitivityData), g_BaseIndex)
    End Function


    ' StatisticChangeSensitivities
    <ComVisible(False)>
    Public Function CalculateStatisticChangeSensitivities(ByVal p_NumBins As Integer, ByVal p_Statistic As RiskStatisticType, ByVal p_Percentile As Double) As RiskStatisticSensitivityData()
        CheckObject()
        ' Arguments are checked before any inner work. NumBins must be 5 to 100 inclusive (4 and
        ' 101 throw), Statistic must be Mean or Percentile, and Percentile must lie between 0 and
        ' 1 inclusive. The percentile range is checked even when Statistic is Mean.
        If p_NumBins < 5 Or p_NumBins > 100L Then
            Throw New ArgumentOutOfRangeException("NumBins")
        End If

        If (p_Statistic <> RiskStatisticType.Mean) And (p_Statistic <> RiskStatisticType.Percentile) Then
            Throw New ArgumentOutOfRangeException("Statistic must be mean or percentile.")
        End If

        If (p_Percentile < 0) Or (p_Percentile > 1) Then
            Throw New ArgumentOutOfRangeException("Percentile")
        End If

        ' The fixed 100 is passed as the fourth argument on every call; NumBins, Statistic and
        ' Percentile go through as validated.
        Dim xResultsArray() As DT.Simulation.OutputSimResults.ConditionalSensitivityResults = m_InternalObject.GetConditionalSensitivityResults(p_NumBins, p_Statistic, p_Percentile, 100)
        Dim xCount As Integer = xResultsArray.Count

        If xCount = 0 Then
            Return Nothing
        End If

        Dim xReturnArray(xCount - 1) As RiskStatisticSensitivityData
        For xx As Integer = 0 To xCount - 1
            ' MinStat and MaxStat are copied unchanged; only InputIndex is shifted by g_BaseIndex.
            xReturnArray(xx).InputIndex = xResultsArray(xx).InputIndex + g_BaseIndex
            xReturnArray(xx).MinimumValue = xResultsArray(xx).MinStat
            xReturnArray(xx).MaximumValue = xResultsArray(xx).MaxStat
        Next xx
        Return xReturnArray
    End Function
    ' This variant must be used by .Net callers.
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Function CalculateStatisticChangeSensitivities_GetArray(ByVal p_NumBins As Integer, ByVal p_Statistic As RiskStatisticType, ByVal p_Percentile As Double) As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType:=GetType(RiskStatisticSensitivityData))> Array
        Return DT.Core.ArrayUtil.ArrayChangeBaseIndex(CalculateStatisticChangeSensitivities(p_NumBins, p_Statistic, p_Percentile), GetType(RiskStatisticSensitivityData), g_BaseIndex)
    End Function


    ' Scenarios
    <ComVisible(False)>
    Public Function CalculateScenarios(ByVal p_TargetMinimum As Double, ByVal p_TargetMaximum As Double, ByVal p_TargetsArePercentiles As Boolean) As RiskScenarioData()
        CheckObject()
        ' The targets are checked against the range 0 to 1 only when they are percentiles, and in
        ' every case the minimum must be strictly below the maximum. Example: percentiles 0.1 and
        ' 0.9 pass, and 0.9 and 0.9 throw; non-percentile targets of 50 and 200 pass.
        If p_TargetsArePercentiles Then
            If p_TargetMinimum < 0 Or p_TargetMinimum > 1 Then
                Throw New ArgumentOutOfRangeException("TargetMinimum")
            End If

            If p_TargetMaximum < 0 Or p_TargetMaximum > 1 Then
                Throw New ArgumentOutOfRangeException("TargetMaximum")
            End If
        End If
        If p_TargetMinimum >= p_TargetMaximum Then
            Throw New ArgumentOutOfRangeException("TargetMin/TargerMaximum")
        End If

        ' The inner scenario results arrive as coefficient rows. Each row is converted by the
        ' RiskScenarioData constructor, and if there are no rows Nothing is returned.
        Dim xResultsArray As DT.Simulation.OutputSimResults.ScenarioResults = m_InternalObject.GetScenarioResults(p_TargetsArePercentiles, p_TargetMinimum, p_TargetMaximum)
        Dim xCount As Integer = xResultsArray.Coeffs.Count

        If xCount = 0 Then
            Return Nothing
        End If

        Dim xResults(xCount - 1) As RiskScenarioData
        For xx As Integer = 0 To xCount - 1
            xResults(xx) = New RiskScenarioData(xResultsArray.Coeffs(xx))
        Next xx
        Return xResults
    End Function
    ' This variant must be used by .Net callers.
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Function CalculateScenarios_GetArray(ByVal p_TargetMinimum As Double, ByVal p_TargetMaximum As Double, ByVal p_TargetsArePercentiles As Boolean) As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType:=GetType(RiskScenarioData))> Array
        ' Rebases the scenario array to g_BaseIndex and marshals it as a SAFEARRAY of
        ' RiskScenarioData records, after the same argument checks as the typed method.
        Return DT.Core.ArrayUtil.ArrayChangeBaseIndex(CalculateScenarios(p_TargetMinimum, p_TargetMaximum, p_TargetsArePercentiles), GetType(RiskScenarioData), g_BaseIndex)
    End Function

#End Region

End Class
