' Exposes model-scan results and optimizer adjustable-cell groups to API clients as COM-visible
' wrappers. RiskModelDefinition makes sure the shared g_Context holds a model scan, running one if
' none exists or a rescan is requested. It then builds RiskModelInputs and RiskModelOutputs from
' that scan, and each of those copies every entry's cell address, function text and name into its
' own objects when it is constructed. Both collections translate caller indexes through
' g_BaseIndex. RiskOptimizerAdjustableCellGroup forwards its properties to an inner workbook group
' and blocks all property access once it is disposed.
Option Strict On

Imports Ptl = Galvator.Risk.Main
Imports Paw = Galvator.Risk.Main
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil

#Region "Model scan"

''' <summary>
''' Scan the model and get the definitions
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskModelDefinition

    ''' <summary>
    ''' Each rescan replaces both collections rather than updating them, so a collection a client
    ''' fetched earlier keeps the older snapshot.
    ''' </summary>
    Private m_ModelInputs As RiskModelInputs
    Private m_ModelOutputs As RiskModelOutputs
    Private m_Disposed As Boolean


    Public ReadOnly Property ModelInputs() As RiskModelInputs
        Get
            Return m_ModelInputs
        End Get
    End Property

    Public ReadOnly Property ModelOutputs() As RiskModelOutputs
        Get
            Return m_ModelOutputs
        End Get
    End Property

    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return m_Disposed
        End Get
    End Property

    ''' <summary>
    ''' With p_RescanModel True a fresh scan is always run; with False an existing
    ''' g_Context.ModelScan is reused.
    ''' </summary>
    Friend Sub New(ByVal p_RescanModel As Boolean)
        m_Disposed = False

        InitializeModelDefinition(p_RescanModel)

        m_Disposed = False
    End Sub


#Region "Not visible to API clients"

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function
    Public Sub Reserved(ByVal param8 As Integer)
    End Sub
#End Region

    ''' <summary>
    ''' Runs PerformModelScan only on request or when the context has no scan yet, then reads the
    ''' scan back from g_Context.ModelScan instead of from a return value, so both branches end up
    ''' using whatever scan the shared context holds.
    ''' </summary>
    Private Sub InitializeModelDefinition(ByVal p_RescanModel As Boolean)
        If p_RescanModel Or (g_Context.ModelScan Is Nothing) Then
            g_Context.PerformModelScan(False, True, False, False)
        End If
        Dim Scanner As ModelScan = g_Context.ModelScan
        m_ModelInputs = New RiskModelInputs(Scanner)
        m_ModelOutputs = New RiskModelOutputs(Scanner)
    End Sub

    Public Sub RescanModel()
        InitializeModelDefinition(True)
    End Sub

    ''' <summary>
    ''' Drops both collections, then calls GCUtil.CollectAndRunFinalizers so objects no longer
    ''' referenced can be collected and finalized. Afterwards ModelInputs and ModelOutputs return
    ''' Nothing and IsDisposed returns True; RescanModel does not consult m_Disposed.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
    Public Sub Dispose()
        m_ModelInputs = Nothing
        m_ModelOutputs = Nothing
        Galvator.DT.Core.GCUtil.CollectAndRunFinalizers()
        m_Disposed = True
    End Sub

End Class
#End Region

#Region "Model Inputs"

<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskModelInputs
    Implements IEnumerable(Of RiskModelDefinitionInput)

    Private m_ModelInputs As ObjectModel.Collection(Of RiskModelDefinitionInput)
    ''' <summary>
    ''' Adds one entry per scanned input, in scan order from 0 to NumInputs - 1. The address comes
    ''' from NativeScan.Inputs, while the function text and name come from GetModelInput with the
    ''' same Index, so the two sources are paired purely by position. When NumInputs is 0 the loop
    ''' body never runs and the collection is empty.
    ''' </summary>
    Friend Sub New(ByVal p_ModelScan As Ptl.ModelScan)
        m_ModelInputs = New ObjectModel.Collection(Of RiskModelDefinitionInput)
        For Index As Integer = 0 To p_ModelScan.NumInputs - 1
            Dim SingleInput As New RiskModelDefinitionInput
            m_ModelInputs.Add(SingleInput)
            SingleInput.CellAddress = CStr(p_ModelScan.NativeScan.Inputs.Item(Index).Cell.FullyQualifiedAddress)
            SingleInput.FunctionSet(p_ModelScan.GetModelInput(Index).LocalFunction)
            SingleInput.NameSet(p_ModelScan.GetModelInput(Index).Name())
        Next
    End Sub
#Region "Not visible to API clients"

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

#End Region

#Region "Implementation of interface IEnumerable"

    Private Function IEnumerable_GetEnumerator() As System.Collections.Generic.IEnumerator(Of RiskModelDefinitionInput) Implements System.Collections.Generic.IEnumerable(Of RiskModelDefinitionInput).GetEnumerator
        Return m_ModelInputs.GetEnumerator
    End Function

    Private Function IEnumerable_GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_ModelInputs.GetEnumerator
    End Function

    ''' <summary>
    ''' A public GetEnumerator, hidden from the editor, returning the same enumerator as the
    ''' interface implementations above.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
    Public Function GetEnumerator() As System.Collections.IEnumerator
        Return m_ModelInputs.GetEnumerator
    End Function

#End Region

    Public ReadOnly Property Count() As Integer
        Get
            Return m_ModelInputs.Count
        End Get
    End Property

    ''' <summary>
    ''' Callers index from g_BaseIndex; with g_BaseIndex 1, Item(1) returns internal element 0 and
    ''' Item(Count) the last. An index outside the range raises the collection's
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal p_Index As Integer) As RiskModelDefinitionInput
        Get
            Return m_ModelInputs.Item(p_Index - g_BaseIndex)
        End Get
    End Property
End Class
#End Region

#Region "Model Outputs"

''' <summary>
''' Holds a name, a function string and a fully qualified cell address. The setters are Protected
''' Friend, so only this assembly or subclasses can fill them, while the public members are
''' read-only.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public MustInherit Class RiskModelDefinitionItem

    ''' <summary>
    ''' Kept as text rather than as a Range; Location turns it back into a Range against the current
    ''' Excel application.
    ''' </summary>
    Friend CellAddress As String

    Private m_Name As String
    Private m_Function As String


    Protected Friend Sub NameSet(ByVal p_Name As String)
        m_Name = p_Name
    End Sub
    Protected Friend Sub FunctionSet(ByVal p_Function As String)
        m_Function = p_Function
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property RiskFunction() As String
        Get
            Return m_Function
        End Get
    End Property


    ''' <summary>
    ''' Every read calls XLRange.FromFullyQualifiedString afresh, so each access resolves the stored
    ''' address again instead of returning a cached Range.
    ''' </summary>
    Public ReadOnly Property Location() As Microsoft.Office.Interop.Excel.Range
        Get
            Return XLRange.FromFullyQualifiedString(Me.CellAddress, g_Context.ExcelApplication)
        End Get
    End Property

End Class

<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskModelOutputs
    Implements IEnumerable(Of RiskModelDefinitionOutput)

    Private m_ModelOutputs As ObjectModel.Collection(Of RiskModelDefinitionOutput)

    ''' <summary>
    ''' Same construction as the inputs collection, but it pairs NativeScan.Outputs addresses with
    ''' GetModelOutput function text and names by the same position.
    ''' </summary>
    Friend Sub New(ByVal p_ModelScan As Ptl.ModelScan)
        m_ModelOutputs = New ObjectModel.Collection(Of RiskModelDefinitionOutput)
        For Index As Integer = 0 To p_ModelScan.NumOutputs - 1
            Dim SingleOutput As New RiskModelDefinitionOutput
            m_ModelOutputs.Add(SingleOutput)
            SingleOutput.CellAddress = CStr(p_ModelScan.NativeScan.Outputs.Item(Index).Cell.FullyQualifiedAddress)
            SingleOutput.FunctionSet(p_ModelScan.GetModelOutput(Index).LocalFunction)
            SingleOutput.NameSet(p_ModelScan.GetModelOutput(Index).Name())
        Next
    End Sub

#Region "Not visible to API clients"

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

#End Region

#Region "Implementation of interface IEnumerable"

    Private Function IEnumerable_GetEnumerator() As System.Collections.Generic.IEnumerator(Of RiskModelDefinitionOutput) Implements System.Collections.Generic.IEnumerable(Of RiskModelDefinitionOutput).GetEnumerator
        Return m_ModelOutputs.GetEnumerator
    End Function

    Private Function IEnumerable_GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_ModelOutputs.GetEnumerator
    End Function

    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
    Public Function GetEnumerator() As System.Collections.IEnumerator
        Return m_ModelOutputs.GetEnumerator
    End Function

#End Region

    Public ReadOnly Property Count() As Integer
        Get
            Return m_ModelOutputs.Count
        End Get
    End Property
    ''' <summary>
    ''' Same base-index translation as the inputs collection; with g_BaseIndex 0, Item(0) is the
    ''' first output.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal p_Index As Integer) As RiskModelDefinitionOutput
        Get
            Return m_ModelOutputs.Item(p_Index - g_BaseIndex)
        End Get
    End Property
End Class

#End Region

#Region "Opt Adjustable Cell Group Range"

''' <summary>
''' Represents a group in Adjustable cells collection
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskOptimizerAdjustableCellGroup

    ''' <summary>
    ''' Every public property except AdjustableCellRanges reads and writes straight through to this
    ''' workbook group; no values are cached in the wrapper.
    ''' </summary>
    Private m_InnerObject As Ptl.OptAdjustableCellGroupInWorkbook
    Private m_Disposed As Boolean = False

    ''' <summary>
    ''' Every public property calls this first, so after Dispose any access throws
    ''' ObjectDisposedException instead of dereferencing the cleared m_InnerObject.
    ''' </summary>
    Private Sub CheckObject()
        If m_Disposed Then Throw New ObjectDisposedException("RiskOptimizerAdjustableCellGroup")
    End Sub

    ''' <summary>
    ''' Friend, so only code in this assembly can dispose a group. m_AdjustableCellRanges is not
    ''' cleared here; it simply becomes unreachable because the property's CheckObject call throws.
    ''' </summary>
    Friend Sub Dispose()
        m_Disposed = True
        m_InnerObject = Nothing
    End Sub

    Private m_AdjustableCellRanges As RiskOptimizerAdjustableCellRanges
    ''' <summary>
    ''' The ranges wrapper is built once from AdjustableCellRangesInWorkbook, so
    ''' AdjustableCellRanges returns the same instance on every read.
    ''' </summary>
    Friend Sub New(ByVal p_InnerObject As Ptl.OptAdjustableCellGroupInWorkbook)
        m_InnerObject = p_InnerObject
        m_AdjustableCellRanges = New RiskOptimizerAdjustableCellRanges(p_InnerObject.AdjustableCellRangesInWorkbook)
    End Sub

    Friend ReadOnly Property InnerObject() As Ptl.OptAdjustableCellGroupInWorkbook
        Get
            Return m_InnerObject
        End Get
    End Property

#Region "Not visible to API clients"

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub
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
    ''' Returns all the adjustable cell ranges for this group.
    ''' </summary>
    Public ReadOnly Property AdjustableCellRanges() As RiskOptimizerAdjustableCellRanges
        Get
            CheckObject()
            Return m_AdjustableCellRanges
        End Get
    End Property

    ''' <summary>
    '''  Gets or sets the Solving Method used for the model.
    ''' </summary>
    Public Property SolvingMethod() As RiskOptimizerSolvingMethod
        Get
            CheckObject()
            ' Converts between the public and inner enum types with CType, which relies on both
            ' enums using the same numeric values for each method.
            Return CType(m_InnerObject.SolvingMethod, RiskOptimizerSolvingMethod)
        End Get
        Set(ByVal value As RiskOptimizerSolvingMethod)
            CheckObject()
            m_InnerObject.SolvingMethod = CType(value, OptimizerSolvingMethod)

        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the description for the group 
    ''' </summary>
    Public Property Description() As String
        Get
            CheckObject()
            Return m_InnerObject.Description

        End Get
        Set(ByVal value As String)
            CheckObject()
            m_InnerObject.Description = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the number of time blocks that the Financial Optimizer cells exist in 
    ''' </summary>
    Public Property NumTimeBlocks() As Integer
        Get
            CheckObject()
            Return m_InnerObject.NumTimeBlocks

        End Get
        Set(ByVal value As Integer)
            CheckObject()
            m_InnerObject.NumTimeBlocks = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a boolean value specifying if all groups must be used in the group 
    ''' During Simulation optimization specifies if all groups must be used in the group at every 
    ''' replication. During combined optimizations specifies if all groups must 
    ''' be used by all replications in total.
    ''' </summary>
    Public Property AllGroupsMustBeUsed() As Boolean
        Get
            CheckObject()
            Return m_InnerObject.AllGroupsMustBeUsed

        End Get
        Set(ByVal value As Boolean)
            CheckObject()
            m_InnerObject.AllGroupsMustBeUsed = value
        End Set
    End Property
    ''' <summary>
    ''' The range in the workbook where the constraint information is maintained for the group 
    ''' </summary>
    Public Property ConstraintRange() As Microsoft.Office.Interop.Excel.Range
        Get
            CheckObject()
            Return m_InnerObject.ConstraintRange
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Range)
            CheckObject()
            m_InnerObject.ConstraintRange = value
        End Set
    End Property

    ''' <summary>
    ''' The range in the workbook where the group name information is maintained 
    ''' </summary>
    Public Property GroupNameRange() As Microsoft.Office.Interop.Excel.Range
        Get
            CheckObject()
            Return m_InnerObject.GroupNameRange
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Range)
            CheckObject()
            m_InnerObject.GroupNameRange = value
        End Set
    End Property

End Class

#End Region
