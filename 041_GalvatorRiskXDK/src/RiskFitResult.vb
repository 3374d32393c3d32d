Imports Ptl = Galvator.Risk.Main
Imports Galvator.DT.Core.PropertyStore
Imports Galvator.DT.CoreUI.UITypes
Imports System.Linq
Imports Galvator.Risk.Manager
Imports Galvator.Risk.Main
Imports Galvator.Risk.Reporting
Imports Galvator.DT.Reporting.OOMath
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.Simulation
Imports Galvator.DT.Graphing

''' <summary>
''' Contains the results of the fit including minimum,maximum,mean, and mode
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskFitResult
    ''' <summary>
    ''' Wraps one inner FitResult for COM callers. Every double that crosses the boundary in
    ''' either direction goes through ProcessOutgoingDoubleValue or ProcessIncomingDoubleValue,
    ''' so new statistics should do the same.
    ''' </summary>
    Private m_InnerObject As FitResult
    Private m_Parameters As RiskFitParameters

    Friend Sub New(ByVal p_InnerObject As FitResult)
        m_InnerObject = p_InnerObject
        ' The parameters wrapper is built once here, so Parameters returns the same instance
        ' on every read.
        m_Parameters = New RiskFitParameters(p_InnerObject)
    End Sub

    Friend ReadOnly Property InnerObject() As FitResult
        Get
            Return m_InnerObject
        End Get
    End Property

#Region "Not visible to API clients"

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub
    ''' <summary>
    ''' Hidden from the AutoDual COM interface. Both defer to the base class, so equality stays
    ''' reference identity.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function
#End Region

    ''' <summary>
    ''' Returns the parsed name of the config used to fit this result
    ''' </summary>
    Public ReadOnly Property FitName() As String
        Get
            Return m_InnerObject.FitName
        End Get
    End Property

#Region "FIT INPUT"

    ''' <summary>
    ''' Is the distribution being fit a date distribution - i.e. distributional values are serial dates.
    ''' </summary>
    Public ReadOnly Property ValuesAreDates() As Boolean
        Get
            Return m_InnerObject.FitInput.ValuesAreDates
        End Get
    End Property

#End Region

#Region "Not Valid Fit"

    ''' <summary>
    ''' Returns TRUE if this is a valid Fit
    ''' </summary>
    Public ReadOnly Property ValidFit() As Boolean
        Get
            Return m_InnerObject.ValidFit
        End Get
    End Property

    ''' <summary>
    ''' No valid fit description
    ''' When the RiskFitResult has an invalid fit, this will return the reason.
    ''' </summary>
    Public ReadOnly Property InvalidFitDescription() As String
        Get
            Return m_InnerObject.InvalidFitDescription
        End Get
    End Property


#End Region

    ''' <summary>
    ''' Gets a string that identifies the distribution function for this result in English, 
    ''' e.g. "=RiskNormal(10, 5)".
    ''' </summary>
    Public ReadOnly Property DistributionFunction() As String
        Get
            ' False asks the inner object for the English form of the function.
            Return m_InnerObject.DistributionFunction(False)
        End Get
    End Property

    ''' <summary>
    ''' Gets a string that identifies the distribution function for this result in the user's
    ''' local language, e.g. "=RiskNormal(10, 5)".
    ''' </summary>
    Public ReadOnly Property DistributionFunctionLocal() As String
        Get
            ' True asks for the local-language form, which is the only difference from
            ' DistributionFunction.
            Return m_InnerObject.DistributionFunction(True)
        End Get
    End Property

    ''' <summary>
    ''' Used to access the Fit Parameters.
    ''' </summary>
    Public ReadOnly Property Parameters() As RiskFitParameters
        Get
            Return m_Parameters
        End Get
    End Property

    Public ReadOnly Property Minimum As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.Minimum)
        End Get
    End Property

    Public ReadOnly Property Maximum As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.Maximum)
        End Get
    End Property

    Public ReadOnly Property Mean As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.Mean)
        End Get
    End Property

    Public ReadOnly Property Mode As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.Mode)
        End Get
    End Property

    Public ReadOnly Property StdDeviation As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.StdDeviation)
        End Get
    End Property

    Public ReadOnly Property Skewness As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.Skewness)
        End Get
    End Property

    Public ReadOnly Property Kurtosis As Double
        Get
            Return ProcessOutgoingDoubleValue(m_InnerObject.Kurtosis)
        End Get
    End Property

    ''' <summary>
    ''' Given a value (X) returns the cumulative probability (P) 
    ''' of obtaining lower values, P(x &lt;= X)
    ''' </summary>
    Default Public ReadOnly Property XToP(ByVal p_XValue As Double) As Double
        Get
            ' This is the default member, so callers can write result(x). The argument is
            ' processed on the way in and the probability on the way out.
            Return ProcessOutgoingDoubleValue(m_InnerObject.XToP(ProcessIncomingDoubleValue(p_XValue)))
        End Get
    End Property

    ''' <summary>
    ''' Given a cumulative probabilty, returns the value of X for 
    ''' which P(x&lt; = X)
    ''' </summary>
    Public ReadOnly Property PToX(ByVal p_PValue As Double) As Double
        Get
            ' Same round trip as XToP, but here the incoming value is the probability.
            Return ProcessOutgoingDoubleValue(m_InnerObject.PToX(ProcessIncomingDoubleValue(p_PValue)))
        End Get
    End Property

    ''' <summary>
    ''' Returns the value for this statistic. If this statistic is invalid
    ''' (e.g. if it's not applicable to this distribution type) then it returns error -N/A-
    ''' </summary>
    Public ReadOnly Property TestStatistic(ByVal p_TestStatistic As RiskFitStatistic) As RiskFitTestStatistic
        Get
            ' A new wrapper is created on each call, so two reads of the same statistic give
            ' distinct objects.
            Return New RiskFitTestStatistic(m_InnerObject.TestStatistic(p_TestStatistic))
        End Get
    End Property

    Public ReadOnly Property ChiSqNumBins() As Integer
        Get
            Return m_InnerObject.ChiSqNumBins
        End Get
    End Property

    Public Function ChiSqBinInformation(ByVal p_BinIndex As Integer) As RiskChiSqBinInformation
        ' Shifts the caller's index to the inner index. With g_BaseIndex = 1, bin 1 maps to
        ' inner bin 0.
        p_BinIndex -= g_BaseIndex
        ' A fresh object filled with copied Double values, so it does not follow later changes
        ' to the inner result.
        Dim BinInfo As New RiskChiSqBinInformation
        Dim InnerInfo As Ptl.ChiSqBinInformation
        InnerInfo = m_InnerObject.ChiSqBinInformation(p_BinIndex)
        BinInfo.BinMinimum = ProcessOutgoingDoubleValue(InnerInfo.BinMinimum)
        BinInfo.BinMaximum = ProcessOutgoingDoubleValue(InnerInfo.BinMaximum)
        BinInfo.FitOccupation = ProcessOutgoingDoubleValue(InnerInfo.FitOccupation)
        BinInfo.InputOccupation = ProcessOutgoingDoubleValue(InnerInfo.InputOccupation)
        Return BinInfo
    End Function

    ''' <summary>
    ''' A comparison graph of the input data distribution and a fitted 
    ''' distribution resulting from this RiskFitResult.
    ''' </summary>
    Public Function GraphFitComparison(Optional p_Overlays As Object = Nothing) As RiskGraph
        ' This result is always the first series, and any overlays follow in the order given.
        Dim ResultsToGraph As IEnumerable(Of FitResult) = ConstructFitsToGraph(p_Overlays)

        ' All three graph methods pass the same context and preference flag, so they style
        ' their graphs alike.
        Dim Graph As Galvator.DT.Graphing.DistributionGraph = Galvator.Risk.Main.Graphs.FitComparisonGraph(g_Context, m_InnerObject.FitInput, ResultsToGraph, g_ApplyUserPreferencesToXDK)

        Return New RiskGraph(Graph)
    End Function

    ''' <summary>
    ''' A comparison PP graph resulting from this RiskFitResult and the
    ''' input distribution.
    ''' </summary>
    Public Function GraphPP(Optional p_Overlays As Object = Nothing) As RiskGraph
        Dim ResultsToGraph As IEnumerable(Of FitResult) = ConstructFitsToGraph(p_Overlays)

        Dim Graph As Galvator.DT.Graphing.LineGraph = Galvator.Risk.Main.Graphs.FitPPGraph(g_Context, m_InnerObject.FitInput, ResultsToGraph, g_ApplyUserPreferencesToXDK)

        Return New RiskGraph(Graph)
    End Function

    ''' <summary>
    ''' A comparison QQ graph resulting from this RiskFitResult and the
    ''' input distribution.
    ''' </summary>
    Public Function GraphQQ(Optional p_Overlays As Object = Nothing) As RiskGraph
        Dim ResultsToGraph As IEnumerable(Of FitResult) = ConstructFitsToGraph(p_Overlays)

        Dim Graph As Galvator.DT.Graphing.LineGraph = Galvator.Risk.Main.Graphs.FitQQGraph(g_Context, m_InnerObject.FitInput, ResultsToGraph, g_ApplyUserPreferencesToXDK)

        Return New RiskGraph(Graph)
    End Function

    ''' <summary>
    ''' Accepts Nothing, an Object() array, an object whose TypeName is "Collection", or a
    ''' single item. The list may hold duplicates; none are removed.
    ''' </summary>
    Private Function ConstructFitsToGraph(ByVal p_Overlays As Object) As IEnumerable(Of FitResult)
        Dim ResultsToGraph As New List(Of FitResult)
        ResultsToGraph.Add(m_InnerObject)

        If p_Overlays Is Nothing Then
            Return ResultsToGraph
        End If

        Dim Item As Object
        ' Each array element is resolved on its own. One bad element makes the whole call
        ' throw, and no partial list is returned.
        If TypeOf (p_Overlays) Is Object() Then
            For Each Item In DirectCast(p_Overlays, Object())
                ResultsToGraph.Add(ResolveOneFitToGraph(Item))
            Next Item
            Return ResultsToGraph
        ElseIf TypeName(p_Overlays) = "Collection" Then
            Dim itemCount As Object = CallByName(p_Overlays, "Count", CallType.Get)
            Dim i As Object
            ' When Count is 0 the loop adds nothing, and only this result is graphed.
            For i = 1 To itemCount Step 1
                Item = CallByName(p_Overlays, "Item", CallType.Get, i)
                ResultsToGraph.Add(ResolveOneFitToGraph(Item))
            Next
            Return ResultsToGraph
        Else
            ' Any other value is treated as one overlay, either a RiskFitResult or a fit name.
            ResultsToGraph.Add(ResolveOneFitToGraph(p_Overlays))
            Return ResultsToGraph
        End If
    End Function

    ''' <summary>
    ''' A RiskFitResult is unwrapped directly. Anything else is converted with CStr and looked
    ''' up by fit name.
    ''' </summary>
    Private Function ResolveOneFitToGraph(ByVal p_Item As Object) As FitResult
        If (TypeOf (p_Item) Is RiskFitResult) Then
            Return DirectCast(p_Item, RiskFitResult).InnerObject
        End If

        ' Names resolve only within this result's own parent collection. A result from another
        ' collection must be passed as an object.
        Dim result As FitResult = m_InnerObject.ParentCollection.ItemByFitName(CStr(p_Item))

        If result IsNot Nothing Then
            Return result
        End If

        ' An unknown name aborts the whole graph call; it is not skipped.
        Throw New ArgumentException("Invalid result to fit.")
    End Function

End Class
