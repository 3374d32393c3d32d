Imports System.Runtime.InteropServices
Imports Galvator.Risk.Main

''' <summary>
''' One fit definition of a workbook: the data it fits, how (filter, method, chi-square bins,
''' bootstrap) and the fit itself.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskFitDefinition

    ''' <summary>
    ''' The engine's fit definition this wrapper forwards to; Dispose sets it to Nothing, after
    ''' which every member that reads it through Inner throws InvalidOperationException.
    ''' </summary>
    Private m_InnerObject As FitDefinition

    ''' <summary>
    ''' Friend, so COM clients cannot create the wrapper themselves and only get one handed out by
    ''' this library around an existing definition.
    ''' </summary>
    Friend Sub New(ByVal p_InnerObject As FitDefinition)
        m_InnerObject = p_InnerObject
    End Sub

    ''' <summary>The definition wrapped; Nothing once disposed or deleted.</summary>
    Friend ReadOnly Property InnerObject() As FitDefinition
        Get
            ' Returns the raw field without the check Inner makes, so callers inside the library
            ' get Nothing after Dispose or Delete instead of an exception.
            Return m_InnerObject
        End Get
    End Property

    ''' <summary>Drops the wrapped definition, so a wrapper held by a caller no longer works.</summary>
    Friend Sub Dispose()
        m_InnerObject = Nothing
    End Sub

    Private ReadOnly Property Inner() As FitDefinition
        Get
            ' Central guard: each public member below reads the definition through Inner, so a
            ' deleted wrapper fails here with a clear message rather than a null reference deeper
            ' in.
            If m_InnerObject Is Nothing Then Throw New InvalidOperationException("The fit definition no longer exists.")
            Return m_InnerObject
        End Get
    End Property

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    ''' <summary>
    ''' Hidden from COM; both overrides defer to Object, so two wrappers are equal only when they
    ''' are the same instance, even if they wrap the same definition.
    ''' </summary>
    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public ReadOnly Property ExcelWorkbook() As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return Inner.ExcelWorkbook
        End Get
    End Property

    ''' <summary>The name; another fit of the same workbook may not have it.</summary>
    Public Property Name() As String
        Get
            Return Inner.Name
        End Get
        Set(ByVal value As String)
            ' Blank and all-whitespace names are rejected before trimming, so the stored name is
            ' never empty.
            If String.IsNullOrWhiteSpace(value) Then Throw New ArgumentException("Name")
            value = value.Trim
            ' Looks up the trimmed name in the same workbook. Renaming a fit "Fit1" to " Fit1 "
            ' trims to "Fit1", finds this very definition and is allowed; only a different
            ' definition holding the name blocks the change.
            Dim l_Other As FitDefinition = g_Context.KnownWorkbook(Inner.ExcelWorkbook).FitDefinitionByName(value)
            If l_Other IsNot Nothing AndAlso l_Other IsNot Inner Then
                Throw New InvalidOperationException("A fit named '" & value & "' already exists in workbook '" & Inner.ExcelWorkbook.Name & "'.")
            End If
            ' Assigned only after the duplicate check, so a rejected name leaves the old one in
            ' place.
            Inner.Name = value
        End Set
    End Property

    Public Property DataRange() As Microsoft.Office.Interop.Excel.Range
        Get
            Return Inner.DataRange
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Range)
            ' Only Nothing is refused here; the shape and sheet of the range are not checked by
            ' this setter.
            If value Is Nothing Then Throw New ArgumentNullException("DataRange")
            Inner.DataRange = value
        End Set
    End Property

    Public Property DataType() As RiskFitDataType
        Get
            ' A direct cast between the engine's enumeration and the public one, so the two must
            ' keep matching numeric values.
            Return CType(Inner.DataType, RiskFitDataType)
        End Get
        Set(ByVal value As RiskFitDataType)
            ' The incoming value goes through CheckEnumeration, with the property name, before it
            ' is cast to the engine's type; the other enumeration setters follow the same pattern.
            Inner.DataType = CType(CheckEnumeration.FitDataType(value, "DataType"), FitDataType)
        End Set
    End Property

    Public Property FilterType() As RiskFitFilterType
        Get
            Return CType(Inner.FilterType, RiskFitFilterType)
        End Get
        Set(ByVal value As RiskFitFilterType)
            Inner.FilterType = CType(CheckEnumeration.FitFilterType(value, "FilterType"), FitFilterType)
        End Set
    End Property

    Public Property FilterMinimum() As Double
        Get
            ' The filter bounds pass through ProcessOutgoingDoubleValue on the way out and
            ' ProcessIncomingDoubleValue on the way in, the same pair used for the other doubles
            ' in this file.
            Return ProcessOutgoingDoubleValue(Inner.FilterMinimum)
        End Get
        Set(ByVal value As Double)
            Inner.FilterMinimum = ProcessIncomingDoubleValue(value)
        End Set
    End Property

    Public Property FilterMaximum() As Double
        Get
            Return ProcessOutgoingDoubleValue(Inner.FilterMaximum)
        End Get
        Set(ByVal value As Double)
            Inner.FilterMaximum = ProcessIncomingDoubleValue(value)
        End Set
    End Property

    Public Property FilterNumStdDeviations() As Double
        Get
            ' Unlike the filter bounds, the number of standard deviations is passed through
            ' without either conversion.
            Return Inner.FilterNumStdDeviations
        End Get
        Set(ByVal value As Double)
            Inner.FilterNumStdDeviations = value
        End Set
    End Property

    Public Property FitMethod() As RiskFitMethod
        Get
            Return CType(Inner.FitMethod, RiskFitMethod)
        End Get
        Set(ByVal value As RiskFitMethod)
            Inner.FitMethod = CType(CheckEnumeration.FitMethod(value, "FitMethod"), Galvator.Risk.Main.FitMethod)
        End Set
    End Property

    ''' <summary>The distributions an estimated-parameters fit tries, by name.</summary>
    Public Property EstimatedFitsList() As String()
        Get
            ' ToArray gives the caller a new array, so editing the returned array does not change
            ' the definition.
            Return Inner.EstimatedFits.ToArray()
        End Get
        Set(ByVal value As String())
            ' Nothing is refused; an empty array is passed on as it is.
            If value Is Nothing Then Throw New ArgumentNullException("EstimatedFitsList")
            Inner.EstimatedFits = value
        End Set
    End Property

    ''' <summary>The distributions a predefined fit compares; setting them makes the fit a predefined one.</summary>
    Public Property PredefinedFitsList() As RiskPredefinedFit()
        Get
            ' Each read builds fresh RiskPredefinedFit wrappers, so two reads return distinct
            ' objects.
            Return Inner.PredefinedFits.Select(Function(p) New RiskPredefinedFit(p)).ToArray()
        End Get
        Set(ByVal value As RiskPredefinedFit())
            ' Nothing is allowed and is passed to the engine as Nothing rather than as an empty
            ' list.
            Inner.PredefinedFits = If(value Is Nothing, Nothing, value.Select(Function(p) p.MakeInnerStructure()).ToList())
            ' Set after the list, and even when the list is Nothing, so assigning this property
            ' always switches the method to predefined distributions.
            Inner.FitMethod = Galvator.Risk.Main.FitMethod.PredefinedDistributions
        End Set
    End Property

    Public Property BootstrapEnabled() As Boolean
        Get
            Return Inner.BootstrapEnabled
        End Get
        Set(ByVal value As Boolean)
            Inner.BootstrapEnabled = value
        End Set
    End Property

    Public Property ChiSqBinArrangement() As RiskChiSqBinArrangement
        Get
            Return CType(Inner.ChiSqBinArrangement, RiskChiSqBinArrangement)
        End Get
        Set(ByVal value As RiskChiSqBinArrangement)
            Inner.ChiSqBinArrangement = CType(CheckEnumeration.ChiSqBinArrangement(value, "ChiSqBinArrangement"), Galvator.Risk.Main.ChiSqBinArrangement)
        End Set
    End Property

    Public Property ChiSqBinCount() As Integer
        Get
            ' No range check on the bin count happens in this wrapper.
            Return Inner.ChiSqBinCount
        End Get
        Set(ByVal value As Integer)
            Inner.ChiSqBinCount = value
        End Set
    End Property

    ''' <summary>The bin boundaries; setting them makes the arrangement custom.</summary>
    Public Property ChiSqBinCustomBoundaries() As Double()
        Get
            ' A missing boundary array is returned as an empty one, so COM callers never receive a
            ' null array.
            If Inner.ChiSqCustomBoundaries Is Nothing Then Return New Double() {}
            Return Inner.ChiSqCustomBoundaries.Select(Function(d) ProcessOutgoingDoubleValue(d)).ToArray()
        End Get
        Set(ByVal value As Double())
            ' Nothing clears the boundaries; each given value passes through
            ' ProcessIncomingDoubleValue.
            Inner.ChiSqCustomBoundaries = If(value Is Nothing, Nothing, value.Select(Function(d) ProcessIncomingDoubleValue(d)).ToArray())
            ' Set after the boundaries, and even when they were cleared, so any assignment here
            ' makes the arrangement CustomBins.
            Inner.ChiSqBinArrangement = Galvator.Risk.Main.ChiSqBinArrangement.CustomBins
        End Set
    End Property

    ''' <summary>Fits the data as the definition sets out and returns the results.</summary>
    Public Function PerformFit() As RiskFitResults
        ' Every call runs a new fit in the engine and wraps the results in a new RiskFitResults.
        Return New RiskFitResults(Inner.PerformFit())
    End Function

    ''' <summary>Removes the definition from its workbook; the object is of no use afterwards.</summary>
    Public Sub Delete()
        ' The definition is removed from its workbook first, while Inner is still valid; calling
        ' Dispose before this line would make Inner throw and leave the definition in the
        ' workbook.
        g_Context.KnownWorkbook(Inner.ExcelWorkbook).FitDefinitionDelete(Inner)
        Dispose()
    End Sub

End Class

''' <summary>
''' The data a fit worked on: its statistics and the empirical distribution of the values.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskFitInput

    ''' <summary>
    ''' Set once by the constructor and never cleared; this class has no Dispose or Inner guard.
    ''' </summary>
    Private m_InnerObject As FitInput

    Friend Sub New(ByVal p_InnerObject As FitInput)
        m_InnerObject = p_InnerObject
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public ReadOnly Property Name() As String
        Get
            Return m_InnerObject.Name
        End Get
    End Property

    ''' <summary>True when cells of the data held text, errors or nothing and were left out.</summary>
    Public ReadOnly Property ValuesWereIgnored() As Boolean
        Get
            ' Reports only whether cells were dropped, not how many or which.
            Return m_InnerObject.ValuesWereIgnored
        End Get
    End Property

    Public ReadOnly Property ValuesAreDates() As Boolean
        Get
            Return m_InnerObject.ValuesAreDates
        End Get
    End Property

    Public ReadOnly Property Minimum() As Double
        Get
            ' The statistics below all go through ProcessOutgoingDoubleValue before reaching the
            ' caller.
            Return ProcessOutgoingDoubleValue(m_InnerObject.Minimum)
        End Get
    End Property

    Public ReadOnly Property Maximum() As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.Maximum)
        End Get
    End Property

    Public ReadOnly Property Mean() As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.Mean)
        End Get
    End Property

    Public ReadOnly Property Mode() As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.Mode)
        End Get
    End Property

    Public ReadOnly Property StdDeviation() As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.StdDeviation)
        End Get
    End Property

    Public ReadOnly Property Skewness() As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.Skewness)
        End Get
    End Property

    Public ReadOnly Property Kurtosis() As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.Kurtosis)
        End Get
    End Property

    ''' <summary>The value below which the fraction p_PValue of the data lies.</summary>
    Default Public ReadOnly Property PToX(ByVal p_PValue As Double) As Double
        Get
            ' As the Default property it can be called as input(0.5) from VB; the argument is
            ' converted on the way in and the result on the way out.
            Return ProcessOutgoingDoubleValue(m_InnerObject.PToX(ProcessIncomingDoubleValue(p_PValue)))
        End Get
    End Property

    ''' <summary>The fraction of the data at or below p_XValue.</summary>
    Public ReadOnly Property XToP(ByVal p_XValue As Double) As Double
        Get
            ' The inverse of PToX, with the same conversions on both sides.
            Return ProcessOutgoingDoubleValue(m_InnerObject.XToP(ProcessIncomingDoubleValue(p_XValue)))
        End Get
    End Property

End Class

''' <summary>
''' The parameters of a fitted distribution, by index (BaseIndex).
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskFitParameters

    ''' <summary>
    ''' A snapshot of the result's parameters.
    ''' </summary>
    Private m_Parameters As List(Of FitParameter)

    Friend Sub New(ByVal p_InnerObject As FitResult)
        ' New List(Of T) copies the sequence at construction, so later changes to the result's
        ' Parameters collection do not show in Count or the indexers.
        m_Parameters = New List(Of FitParameter)(p_InnerObject.Parameters)
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Parameters.Count
        End Get
    End Property

    Public ReadOnly Property Name(ByVal p_Index As Integer) As String
        Get
            ' The caller's index is shifted by g_BaseIndex. With g_BaseIndex 1 and two parameters,
            ' Name(1) reads element 0 and Name(2) element 1; Name(0) or Name(3) fall outside the
            ' list and throw.
            Return m_Parameters(p_Index - g_BaseIndex).Name
        End Get
    End Property

    Default Public ReadOnly Property Value(ByVal p_Index As Integer) As Double
        Get
            ' The Default indexer, with the same base-index shift as Name, returns the fitted
            ' value through ProcessOutgoingDoubleValue.
            Return ProcessOutgoingDoubleValue(m_Parameters(p_Index - g_BaseIndex).FitValue)
        End Get
    End Property

End Class

''' <summary>
''' One goodness-of-fit statistic of a fit result: its value and, with bootstrap, its p-value and
''' critical values.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskFitTestStatistic

    ''' <summary>
    ''' The engine statistic wrapped; set once by the constructor.
    ''' </summary>
    Private m_InnerObject As FitTestStatistic

    Friend Sub New(ByVal p_InnerObject As FitTestStatistic)
        m_InnerObject = p_InnerObject
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public ReadOnly Property TestValue() As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.TestValue)
        End Get
    End Property

    Public ReadOnly Property PValue() As Double
        Get
            ' The value comes from the engine as it is; this wrapper does not itself check whether
            ' bootstrap was enabled.
            Return ProcessOutgoingDoubleValue(m_InnerObject.PValue)
        End Get
    End Property

    Default Public ReadOnly Property CriticalValue(ByVal p_SignificanceLevel As Double) As Double
        Get
            ' The Default indexer takes a significance level, converts it on the way in and
            ' converts the critical value on the way out.
            Return ProcessOutgoingDoubleValue(m_InnerObject.CriticalValue(ProcessIncomingDoubleValue(p_SignificanceLevel)))
        End Get
    End Property

End Class
