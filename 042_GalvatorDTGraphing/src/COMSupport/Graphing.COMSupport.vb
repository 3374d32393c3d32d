' Exposes creation functions to COM clients, so callers can build graphs, host interfaces and data
' sources without constructing .NET types themselves. Each function passes its arguments straight
' to the matching constructor. Only COM-friendly argument types are converted: an integer pointer
' becomes an IntPtr, a double handle becomes its 64 raw bits, and variant arrays become
' two-dimensional Double arrays.
Imports Galvator.DT.Core
Imports Galvator.DT.Native
Imports ICOMSafeArray = Galvator.DT.Core.ICOMSafeArray
Imports System.Runtime.InteropServices

Namespace COMSupport

''' <summary>
''' AutoDual generates a class interface that supports both early and late binding for the public
''' members.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class Factory

   '----------------------------------------------------------------------
   Public Sub Reserved()
   End Sub

   '----------------------------------------------------------------------
   Public Function CreateGraphHostInterface(ByVal p_Graph As Graph,
                                            ByVal p_Hwnd As Integer,
                                            ByVal p_UseSeparateDialogThread As Boolean,
                                            ByVal p_WrapperCallbackObject As Object) _
      As COMHostInterface

      ' The window handle arrives as a 32-bit Integer, and the wrapper's callback object is passed
      ' through untyped.
      Return New COMHostInterface(p_Graph,
                                  p_Hwnd,
                                  p_UseSeparateDialogThread,
                                  p_WrapperCallbackObject)

   End Function

   '----------------------------------------------------------------------
   Public Function CreateGraph(ByVal p_GraphType As GraphType,
                               ByVal p_GraphUsage As GraphUsage,
                               ByVal p_Language As LanguageID,
                               ByVal p_DeserializationString As String) As Graph

      ' Every graph type receives the same usage, language and deserialization string. A value
      ' outside the seven listed throws ArgumentOutOfRangeException.
      Select Case p_GraphType
         Case GraphType.DistributionGraph
            Return New DistributionGraph(p_GraphUsage, p_Language, p_DeserializationString)
         Case GraphType.TornadoGraph
            Return New TornadoGraph(p_GraphUsage, p_Language, p_DeserializationString)
         Case GraphType.ScatterGraph
            Return New ScatterGraph(p_GraphUsage, p_Language, p_DeserializationString)
         Case GraphType.SummaryTrendGraph
            Return New SummaryTrendGraph(p_GraphUsage, p_Language, p_DeserializationString)
         Case GraphType.SummaryBoxWhiskerGraph
            Return New SummaryBoxWhiskerGraph(p_GraphUsage, p_Language, p_DeserializationString)
         Case GraphType.LineGraph
            Return New LineGraph(p_GraphUsage, p_Language, p_DeserializationString)
         Case GraphType.TornadoMultiGraph
            Return New TornadoMultiGraph(p_GraphUsage, p_Language, p_DeserializationString)
         Case Else
            Throw New ArgumentOutOfRangeException("GraphType")
      End Select

   End Function

   '----------------------------------------------------------------------
   Public Function CreateDistributionDataSource_FromDistPtr(ByVal p_DistPtr As Integer) As DistributionDataSource
      ' The pointer arrives as a 32-bit Integer and is wrapped in an IntPtr for the data source.
      Return New DistributionDataSource(New IntPtr(p_DistPtr))
   End Function

   '----------------------------------------------------------------------
   Public Function CreateDistributionDataSource_FromString(ByVal p_DistDefinition As String) As DistributionDataSource
      Return New DistributionDataSource(p_DistDefinition)
   End Function

   '----------------------------------------------------------------------
   Public Function CreateSimResultDataSource(ByVal p_DataSnapshotHandle As Double) As SimResultDataSource
      ' The handle travels as a Double. DoubleToInt64Bits reinterprets its bit pattern rather than
      ' converting its numeric value, so the 64 bits the caller placed in the double reach the
      ' data source unchanged.
      Return New SimResultDataSource(BitConverter.DoubleToInt64Bits(p_DataSnapshotHandle))
   End Function

   '----------------------------------------------------------------------
   Public Function CreateFitInputDataSource_FromTempFile(ByVal p_TempStorageFile As String, ByVal p_DeleteTempFile As Boolean) As FitInputDataSource
      Return New FitInputDataSource(p_TempStorageFile, p_DeleteTempFile)
   End Function

   '----------------------------------------------------------------------
   Public Function CreateTornadoDataSource(ByRef p_Bars() As TornadoBarDefinition,
                                           ByVal p_ValuesAreCoefficients As Boolean,
                                           ByVal p_OneSidedTornado As Boolean) As TornadoDataSource
      Return New TornadoDataSource(p_Bars, p_ValuesAreCoefficients, p_OneSidedTornado)
   End Function

   '----------------------------------------------------------------------
   Public Function CreateTornadoBarDefinition(ByVal p_Name As String,
                                              ByVal p_LowerLimit As Double,
                                              ByVal p_UpperLimit As Double,
                                              ByVal p_LowerAdditionalLabel As String,
                                              ByVal p_UpperAdditionalLabel As String,
                                              ByVal p_ShadingStyle As TornadoBarShadingStyle) As TornadoBarDefinition
      Return New TornadoBarDefinition(p_Name, p_LowerLimit, p_UpperLimit, p_LowerAdditionalLabel, p_UpperAdditionalLabel, p_ShadingStyle)
   End Function

   '----------------------------------------------------------------------
   Public Function CreateScatterDataSource(ByRef p_DataArray As Object) As ScatterDataSource
      ' CType throws InvalidCastException unless the variant holds a two-dimensional Double array.
      ' NaN is passed for the data source's two remaining parameters.
      Return New ScatterDataSource(CType(p_DataArray, Double(,)), Double.NaN, Double.NaN)
   End Function

   '----------------------------------------------------------------------
   Public Function CreateSummaryDataSource(ByVal p_NumSimulations As Integer, ByVal p_NumOutputs As Integer) As SummaryDataSource
      Return New SummaryDataSource(p_NumSimulations, p_NumOutputs)
   End Function

   '----------------------------------------------------------------------
   Public Function CreateLineDataSource(ByVal p_DataArray As Object) As LineDataSource
      ' As with scatter data, the variant must hold a two-dimensional Double array or the cast
      ' throws.
      Return New LineDataSource(CType(p_DataArray, Double(,)))
   End Function

End Class

End Namespace
