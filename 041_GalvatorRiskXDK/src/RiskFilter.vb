Imports System.Runtime.InteropServices
Imports Galvator.DT.Simulation
Imports Galvator.Risk.Main
Imports Galvator.DT.Core

''' <summary>
''' Objects of this class represent individual filters applied either to simulation
''' inputs or outputs with the application of eliminating portions of the samples 
''' that do not pass the filter.
''' </summary>
''' <remarks></remarks>
<ClassInterface(ClassInterfaceType.AutoDual), ComVisible(True)>
Public Class RiskFilter

    Private m_Disposed As Boolean

    Private m_ResultRef As SimulatedResultReference
    Private m_FilterType As RiskFilterType
    Private m_Minimum As Double
    Private m_Maximum As Double
    Private m_LimitsArePercentiles As Boolean

    Friend Sub New()
        ' Prevent this object's creation from outside the  assembly.
    End Sub

    ''' <summary>
    ''' Limits are neither ordered nor clamped here; that happens only when the native filter is
    ''' built.
    ''' </summary>
    Friend Sub New(
        ByVal p_ResultRef As SimulatedResultReference,
        ByVal p_FilterType As RiskFilterType,
        ByVal p_Minimum As Double,
        ByVal p_Maximum As Double,
        ByVal p_LimitsArePercentiles As Boolean)

        m_ResultRef = p_ResultRef

        m_FilterType = CheckEnumeration.FilterType(p_FilterType, "FilterType")

        ' Checking Min and Max to limit extreme values causing improper behavior in FitLib.
        m_Minimum = FitLib.TranslateFromFitLibDouble(p_Minimum)
        m_Maximum = FitLib.TranslateFromFitLibDouble(p_Maximum)

        m_LimitsArePercentiles = p_LimitsArePercentiles
    End Sub

    ''' <summary>
    ''' Only input and output data can be wrapped; any other data type throws.
    ''' </summary>
    Friend Sub New(ByVal p_NativeFilter As Filter)
        Dim l_RefType As SimulatedResultReferenceType

        Select Case p_NativeFilter.DataType
            Case SampleDataType.Output
                l_RefType = SimulatedResultReferenceType.SimulatedOutput
            Case SampleDataType.Input
                l_RefType = SimulatedResultReferenceType.SimulatedInput
            Case Else
                Throw New ArgumentOutOfRangeException("DataType")
        End Select

        m_ResultRef = New SimulatedResultReference(l_RefType, p_NativeFilter.DataIndex, p_NativeFilter.SimNum)
        SetFilterInfo(p_NativeFilter)
    End Sub

    ''' <summary>
    ''' Limits are copied as stored on the native filter, without the FitLib translation the other
    ''' constructor applies. Any value type other than Percent is treated as plain value limits.
    ''' </summary>
    Friend Sub SetFilterInfo(ByVal p_NativeFilter As Filter)
        Select Case p_NativeFilter.FilterType
            Case Galvator.DT.Simulation.FilterType.Standard
                m_FilterType = RiskFilterType.Standard
            Case Galvator.DT.Simulation.FilterType.Iteration
                m_FilterType = RiskFilterType.Iteration
            Case Galvator.DT.Simulation.FilterType.None
                m_FilterType = RiskFilterType.Off
            Case Else
                Throw New ArgumentOutOfRangeException("Filter Type")
        End Select

        m_Minimum = p_NativeFilter.MinX
        m_Maximum = p_NativeFilter.MaxX
        m_LimitsArePercentiles = (p_NativeFilter.ValueType = FilterValueType.Percentile)
    End Sub

    ''' <summary>
    ''' Only marks the object; public members then throw ObjectDisposedException through
    ''' CheckObject.
    ''' </summary>
    Friend Sub Dispose()
        m_Disposed = True
    End Sub

    Private Sub CheckObject()
        If m_Disposed Then Throw New ObjectDisposedException("RiskFilter")
    End Sub

    '''<exclude />
    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)>
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)>
    Public Overrides Function Equals(obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' The simulated result to which the filter applies.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property AppliesTo() As RiskSimulatedResult
        Get
            CheckObject()
            Return g_XDKRoot.Simulation.Results.GetSimulatedResult(m_ResultRef)
        End Get
    End Property

    Friend ReadOnly Property ResultRef() As SimulatedResultReference
        Get
            Return m_ResultRef
        End Get
    End Property

    ''' <summary>
    ''' Specifies whether a filter is disabled, applied in the standard way, or applied only
    ''' when a special parameter is changed
    ''' </summary>
    ''' <value>RiskFilterType.Off : the filter is disabled.
    '''<para>RiskFilterType.Standard : the filter is applied in the standard way (deleting 
    ''' records that do not pass the filter from the sample).</para>
    '''<para>RiskFilterType.Iteration : the filter is applied to eliminate data from the 
    ''' sample only when the "iteration" parameter is changed using Step-Mode or 
    ''' Jumping Windows.</para></value>
    ''' <remarks></remarks>
    Public Property FilterType() As RiskFilterType
        Get
            CheckObject()
            Return m_FilterType
        End Get
        Set(ByVal Value As RiskFilterType)
            CheckObject()
            ' The pending flag is raised before the new value is validated. A value rejected by
            ' the enumeration check still leaves changes pending.
            g_XDKRoot.Simulation.Results.Filters.SetApplyChangesPending()
            m_FilterType = CheckEnumeration.FilterType(Value, "FilterType")
        End Set
    End Property

    ''' <summary>
    ''' Minimum value used by the filter : only values larger than this will pass.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Minimum() As Double
        Get
            CheckObject()
            Return ProcessOutgoingDoubleValue(m_Minimum)
        End Get
        Set(ByVal Value As Double)
            CheckObject()
            g_XDKRoot.Simulation.Results.Filters.SetApplyChangesPending()


            m_Minimum = ProcessIncomingDoubleValue(Value)
        End Set
    End Property

    ''' <summary>
    ''' Maximum value used by the filter : only values smaller than this will pass.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Maximum() As Double
        Get
            CheckObject()
            Return ProcessOutgoingDoubleValue(m_Maximum)
        End Get
        Set(ByVal Value As Double)
            CheckObject()


            g_XDKRoot.Simulation.Results.Filters.SetApplyChangesPending()


            m_Maximum = ProcessIncomingDoubleValue(Value)
        End Set
    End Property

    ''' <summary>
    ''' If True, the Minimum and Maximum properties refer to percentage values
    ''' of the sample that will pass the filters.  If False, they refer to values of the 
    ''' quantity in question.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property LimitsArePercentiles() As Boolean
        Get
            CheckObject()
            Return m_LimitsArePercentiles
        End Get
        Set(ByVal Value As Boolean)
            CheckObject()
            g_XDKRoot.Simulation.Results.Filters.SetApplyChangesPending()
            m_LimitsArePercentiles = Value
        End Set
    End Property

    Friend ReadOnly Property Tag() As String
        Get
            ' The tag depends only on the result reference, so two filters on the same result
            ' share it.
            Return m_ResultRef.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Removes the filter from the list.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Delete()
        g_XDKRoot.Simulation.Results.Filters.Remove(Me)
    End Sub

    ''' <summary>
    ''' Limits are normalised in place, so the stored fields keep the swapped and clamped values
    ''' after the native filter is built. Example with percentiles: 1.3 and 0.4 are swapped to 0.4
    ''' and 1.3, then the maximum is clamped to 1.
    ''' </summary>
    Friend Function ConstructNativeFilter() As Filter
        ' Reading AppliesTo also runs the disposed check, so a disposed filter throws here. A
        ' result that cannot be resolved yields no native filter.
        If Me.AppliesTo Is Nothing Then Return Nothing

        ' Swapping happens before clamping so that the clamp applies to an ordered pair.
        If m_Minimum > m_Maximum Then
            Dim X As Double = m_Maximum
            m_Maximum = m_Minimum
            m_Minimum = X
        End If

        If m_LimitsArePercentiles Then
            If m_Minimum < 0 Then m_Minimum = 0
            If m_Maximum > 1 Then m_Maximum = 1
        End If

        Dim l_DataType As SampleDataType

        Select Case m_ResultRef.Type
            Case SimulatedResultReferenceType.SimulatedOutput
                l_DataType = SampleDataType.Output
            Case SimulatedResultReferenceType.SimulatedInput
                l_DataType = SampleDataType.Input
            Case Else
                Throw New ArgumentOutOfRangeException("ResultRef.Type")
        End Select


        Dim l_FilterType As Galvator.DT.Simulation.FilterType
        Select Case m_FilterType
            Case RiskFilterType.Off
                l_FilterType = Galvator.DT.Simulation.FilterType.None
            Case RiskFilterType.Iteration
                l_FilterType = Galvator.DT.Simulation.FilterType.Iteration
            Case RiskFilterType.Standard
                l_FilterType = Galvator.DT.Simulation.FilterType.Standard
            Case Else
                Throw New ArgumentOutOfRangeException("FilterType")
        End Select

        ' Percentile limits were clamped to 0..1 above; value limits are passed on unclamped.
        Return New Filter(m_ResultRef.SimIndex, l_DataType, m_ResultRef.ItemIndex, l_FilterType,
            If(m_LimitsArePercentiles, FilterValueType.Percentile, FilterValueType.ActualValue), m_Minimum, m_Maximum)

    End Function

End Class
