''' <summary>
''' Wraps a native cell-reference target so it can be used as a simulated result, and describes the
''' status column of tables. SimulatedCellRefTarget keeps the native item and reaches its cell
''' through a cast. It caches the resolved Excel range and decides whether it is an output by
''' looking up its cell in the context's simulation results. RiskFieldInfoStatus tracks which of
''' three status locations are active, and derives a width and a count from those flags.
''' </summary>
Public Class SimulatedCellRefTarget
    Inherits SimulatedResult

    Private m_NativeItem As DT.Simulation.Excel.CellRefFuncTargetWithRunResults


    Public Sub New(ByRef p_Parent As SimulationResults, p_NativeItem As DT.Simulation.Excel.CellRefFuncTargetWithRunResults, p_SimIndex As Integer)
        MyBase.New(p_Parent, p_NativeItem, p_SimIndex)
        m_NativeItem = p_NativeItem
        Return
    End Sub


    Protected Overrides ReadOnly Property Cell As DT.Simulation.Excel.Cell
        Get
            ' The native item is cast to CellRefFuncTarget to reach its Cell, and FormulaLocal,
            ' ExcelCell and IsOutput all work through this cell.
            Return CType(m_NativeItem, DT.Simulation.Excel.CellRefFuncTarget).Cell
        End Get
    End Property


    Public ReadOnly Property NativeItem() As DT.Simulation.Excel.CellRefFuncTargetWithRunResults
        Get
            Return m_NativeItem
        End Get
    End Property


    Public Overrides ReadOnly Property ItemIndexInCell As Integer
        Get
            ' This is always 0, so a cell-reference target counts as the first item in its cell.
            Return 0
        End Get
    End Property


    Public Overrides ReadOnly Property FormulaLocal As String
        Get
            Return Cell.FormulaLocal
        End Get
    End Property


    Public Overrides ReadOnly Property Description(Optional p_Style As SimResultDescriptionStyle = SimResultDescriptionStyle.InputOutputTableHeader,
                                                   Optional p_QualifyWithSimulationName As Boolean = True) As String
        Get
            Return Nothing
        End Get
    End Property


    Public Overrides ReadOnly Property UnitsLabel() As String
        Get
            Return Nothing
        End Get
    End Property


    Public Overrides ReadOnly Property ExcelCell As Microsoft.Office.Interop.Excel.Range
        Get
            ' The cache key is this property's own method name, so the Range is resolved from the
            ' fully qualified address only on first access and reused after that.
            Dim l_Item As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            If m_CachedData.ContainsKey(l_Item) Then
                Return CType(m_CachedData.Item(l_Item), Microsoft.Office.Interop.Excel.Range)
            Else
                Dim l_Val = DT.XLUtil.XLRange.FromFullyQualifiedString(Cell.FullyQualifiedAddress, Me.Context.ExcelApplication)
                m_CachedData.Add(l_Item, l_Val)
                Return l_Val
            End If
        End Get
    End Property


    Public Overrides ReadOnly Property IsOutput As Boolean
        Get
            ' Looks up this cell within this result's simulation at item 0. Only a reference found
            ' as a simulated input makes the result False.
            With Me.Context.SimulationResults.SimulatedResultReferenceFromCell(Cell, SimulatedResultReferenceType.Auto, Me.SimulationIndex, 0)
                If .HasValue Then
                    Return .Value.Type <> SimulatedResultReferenceType.SimulatedInput
                End If
            End With
            Return True 'NOTE: Many targets are not referenced by a risk function or other simulation reference, so this is basically the default
        End Get
    End Property

End Class


''' <summary>
''' Represents the status column (leftmost) characteristics for tables
''' </summary>
''' <remarks></remarks>
Public Class RiskFieldInfoStatus
    Inherits RiskFieldInfo
    Public Const DEFAULT_WIDTH As Integer = 20

    Public Sub New(p_Context As RiskContext)
        MyBase.New(p_Context, RiskFieldCommonType.Status)
        MyBase.Caption = ""
        ' The dictionary must exist before Reset runs, because Reset clears and refills it.
        _ActiveLocations = New Dictionary(Of RiskTableStatusLocation, Boolean)
        Reset()
    End Sub

    Private _ActiveLocations As Dictionary(Of RiskTableStatusLocation, Boolean)


    Public ReadOnly Property ActiveLocations As IDictionary(Of RiskTableStatusLocation, Boolean)
        Get
            Return _ActiveLocations
        End Get
    End Property


    ''' <summary>
    ''' Adds DEFAULT_WIDTH for each active location, so Left and Right active gives 40. With none
    ''' active the result is 0, while Reset sets Width to 20.
    ''' </summary>
    Public Function GetBestWidth() As Integer
        Dim l_Width As Integer
        For Each elem In ActiveLocations.Values
            If elem = True Then l_Width += DEFAULT_WIDTH
        Next
        Return l_Width
    End Function


    Public Function GetActiveCount() As Integer
        Dim l_Count As Integer
        For Each elem In ActiveLocations.Values
            If elem = True Then l_Count += 1
        Next
        Return l_Count
    End Function


    Public Sub Reset()
        ' The dictionary is cleared first because Add throws on a key that already exists. This
        ' leaves exactly three inactive entries.
        ActiveLocations.Clear()
        ActiveLocations.Add(RiskTableStatusLocation.Left, False)
        ActiveLocations.Add(RiskTableStatusLocation.Center, False)
        ActiveLocations.Add(RiskTableStatusLocation.Right, False)
        MyBase.Width = DEFAULT_WIDTH
    End Sub


End Class
