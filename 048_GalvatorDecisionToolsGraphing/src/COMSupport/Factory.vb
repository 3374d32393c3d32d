Option Explicit On
Option Strict On

Imports System.BitConverter
Imports System.Diagnostics.CodeAnalysis
Imports System.Runtime.InteropServices

Namespace COMSupport
    ''' <include file='XMLComments.xml' path='.//Class[@name="Factory"]/ClassSummary/*'/>
    <ClassInterface(ClassInterfaceType.AutoDual)> _
    <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Public Class Factory

        ' This is a class meant to be used from COM.  An unfortunate restriction of COM is
        ' that it only support 4 byte integral types (1 byte for byte).  All .NET integral 
        ' types have at least 32 bit values, so to faithfully represent 64bit integer values
        ' we must use the .NET Converter class to pack the 64 bits in two 32 bit values.
        ' The protocol is to pass all 64 bit integers as doubles and have the bit pattern
        ' be correctly interpreted as a 64 bit int.
        'To create an instance of this class from VB Classic use
        'Set dim = CreateObject("Galvator.DecisionTools.Graphing.COMSupport.Factory") 


        ' Assorted COM top-level object Creation functions
#Region "Graph Creation DataSource Creation"
        ''' <include file='XMLComments.xml' path='.//Member[@name="CreateGraphHostInterface"]/COM/*'/>
        <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public Function CreateGraphHostInterface( _
                                    ByVal p_Graph As Graph, _
                                    ByVal p_Hwnd As Integer, _
                                    ByVal p_UseSeparateDialogThread As Boolean, _
                                    ByVal p_WrapperCallbackObject As Object) _
                                    As COMHostInterface
            ' The host constructor registers itself on the graph. A graph that is Nothing or
            ' already hosted makes it throw.
            Return New COMHostInterface( _
                                p_Graph, _
                                p_Hwnd, _
                                p_UseSeparateDialogThread, _
                                p_WrapperCallbackObject)
        End Function

        '----------------------------------
        ' These three methods are exposed as methods so that we learn which
        ' language we should be using at run time.
        ' We only raise an error in the event that the language does not map
        ' to any of those of the boxes that we have built here.  This way we can
        ' expose all possible versions of the boxes (even ones for some later version
        ' of the application) and allow anyone to create whichever box
        ' they want as long as the library version can 'see' it.  This layout
        ' will also allow for a user dialog asking graphing to come up asking which
        ' box to create as there is now no database that tracks which language
        ' is needed for a specific application version.
        '-----------------------------------


        ''' <include file='XMLComments.xml' path='.//Member[@name="CreateGraph"]/COM/*'/>
        <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public Function CreateGraph( _
                                    ByVal p_GraphType As GraphType, _
                                    ByVal p_GraphUsage As GraphUsage, _
                                    ByVal p_Language As LanguageID, _
                                    ByVal p_DeserializationString As String) _
                                    As Graph

            ' Every graph type gets the same usage, language and deserialization string. A
            ' GraphType value with no case here, including one added to the enum later, throws
            ' ArgumentOutOfRangeException.
            Select Case p_GraphType
                Case GraphType.DistributionGraph
                    Return New DistributionGraph( _
                                    p_GraphUsage, _
                                    p_Language, _
                                    p_DeserializationString)
                Case GraphType.TornadoGraph
                    Return New TornadoGraph( _
                                    p_GraphUsage, _
                                    p_Language, _
                                    p_DeserializationString)
                Case GraphType.ScatterGraph
                    Return New ScatterGraph( _
                                    p_GraphUsage, _
                                    p_Language, _
                                    p_DeserializationString)
                Case GraphType.SummaryTrendGraph
                    Return New SummaryTrendGraph( _
                                    p_GraphUsage, _
                                    p_Language, _
                                    p_DeserializationString)
                Case GraphType.SummaryBoxWhiskerGraph
                    Return New SummaryBoxWhiskerGraph( _
                                    p_GraphUsage, _
                                    p_Language, _
                                    p_DeserializationString)
                Case GraphType.LineGraph
                    Return New LineGraph( _
                                    p_GraphUsage, _
                                    p_Language, _
                                    p_DeserializationString)
                Case GraphType.TornadoMultiGraph
                    Return New TornadoMultiGraph( _
                                    p_GraphUsage, _
                                    p_Language, _
                                    p_DeserializationString)
                Case Else
                    Throw New ArgumentOutOfRangeException("GraphType")
            End Select
        End Function

        ''' <include file='XMLComments.xml' path='.//Member[@name="CreateDistributionDataSource_FromDistPtr"]/COM/*'/>
        <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public Function CreateDistributionDataSource_FromDistPtr( _
                                    ByVal p_DistPtr As Integer) _
                                    As DistributionDataSource
            ' The native distribution pointer arrives as a 32-bit COM Integer and is wrapped in an
            ' IntPtr for the data source.
            Return New DistributionDataSource( _
                New IntPtr(p_DistPtr))
        End Function

        ''' <include file='XMLComments.xml' path='.//Member[@name="CreateDistributionDataSource_FromString"]/COM/*'/>
        <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public Function CreateDistributionDataSource_FromString( _
                                    ByVal p_DistDefinition As String) _
                                    As DistributionDataSource
            Return New DistributionDataSource( _
                p_DistDefinition)
        End Function

        ''' <include file='XMLComments.xml' path='.//Member[@name="CreateSimResultDataSource"]/COM/*'/>
        <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public Function CreateSimResultDataSource( _
                                    ByVal p_DataSnapshotHandle As Double) _
                                    As SimResultDataSource
            ' The 64-bit snapshot handle travels as a Double whose bit pattern is the handle.
            ' DoubleToInt64Bits reinterprets those bits and does not convert the number. A Double
            ' of 1.0, for example, yields the handle 4607182418800017408. Callers must pack the
            ' handle the same way, with Int64BitsToDouble or an equivalent bit copy.
            Return New SimResultDataSource( _
                DoubleToInt64Bits(p_DataSnapshotHandle))
        End Function

        ''' <include file='XMLComments.xml' path='.//Member[@name="CreateFitInputDataSource_FromTempFile"]/COM/*'/>
        <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
         Public Function CreateFitInputDataSource_FromTempFile( _
                                    ByVal p_TempStorageFile As String, _
                                    ByVal p_DeleteTempFile As Boolean) _
                                    As FitInputDataSource
            Return New FitInputDataSource( _
                p_TempStorageFile, p_DeleteTempFile)
        End Function

        ''' <include file='XMLComments.xml' path='.//Member[@name="CreateTornadoDataSource"]/COM/*'/>
        <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public Function CreateTornadoDataSource( _
                                    ByRef p_Bars() As TornadoBarDefinition, _
                                    ByVal p_ValuesAreCoefficients As Boolean, _
                                    ByVal p_OneSidedTornado As Boolean) _
                                    As TornadoDataSource
            ' The bar array is ByRef because VB6 clients can pass arrays only by reference.
            Return New TornadoDataSource( _
                                p_Bars, _
                                p_ValuesAreCoefficients, _
                                p_OneSidedTornado)
        End Function

        ''' <include file='XMLComments.xml' path='.//Member[@name="CreateTornadoBarDefinition"]/COM/*'/>
        <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public Function CreateTornadoBarDefinition( _
                                    ByVal p_Name As String, _
                                    ByVal p_LowerLimit As Double, _
                                    ByVal p_UpperLimit As Double, _
                                    ByVal p_LowerAdditionalLabel As String, _
                                    ByVal p_UpperAdditionalLabel As String, _
                                    ByVal p_ShadingStyle As TornadoBarShadingStyle) _
                                    As TornadoBarDefinition
            Return New TornadoBarDefinition( _
                                p_Name, _
                                p_LowerLimit, _
                                p_UpperLimit, _
                                p_LowerAdditionalLabel, _
                                p_UpperAdditionalLabel, _
                                p_ShadingStyle)
        End Function

        ''' <include file='XMLComments.xml' path='.//Member[@name="CreateScatterDataSource"]/COM/*'/>
        <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public Function CreateScatterDataSource(ByRef p_DataArray As Object) As ScatterDataSource
            ' VB6 hands the array over as a Variant, hence the Object parameter. It must really be
            ' a two-dimensional Double array, or DirectCast throws InvalidCastException.
            Return New ScatterDataSource(DirectCast(p_DataArray, Double(,)), Double.NaN, Double.NaN)
        End Function

        ''' <include file='XMLComments.xml' path='.//Member[@name="CreateSummaryDataSource"]/COM/*'/>
        <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public Function CreateSummaryDataSource( _
                                    ByVal p_NumSimulations As Integer, _
                                    ByVal p_NumOutputs As Integer) _
                                    As SummaryDataSource
            Return New SummaryDataSource(p_NumSimulations, p_NumOutputs)
        End Function

        ''' <include file='XMLComments.xml' path='.//Member[@name="CreateLineDataSource"]/COM/*'/>
        <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public Function CreateLineDataSource(ByVal p_DataArray As Object) As LineDataSource
            ' This follows the same rule as CreateScatterDataSource: anything other than a
            ' two-dimensional Double array throws InvalidCastException.
            Return New LineDataSource(DirectCast(p_DataArray, Double(,)))
        End Function
#End Region

    End Class
End Namespace
