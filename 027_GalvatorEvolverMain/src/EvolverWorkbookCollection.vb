Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
'''     The collection of workbooks the Evolver add-in knows about
''' </summary>
Public Class EvolverWorkbookCollection
    Implements IEnumerable(Of EvolverWorkbook)

    Private ReadOnly m_Context As EvolverContext
    Private ReadOnly m_List As New List(Of EvolverWorkbook)()
    Private m_UniqueIDCounter As Integer

    ''' <summary>
    '''     Make new collection based on the current state of the Excel Application
    ''' </summary>
    Public Sub New(p_Context As EvolverContext)
        m_Context = p_Context
        Update(False)
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of EvolverWorkbook) Implements IEnumerable(Of EvolverWorkbook).GetEnumerator
        Return m_List.GetEnumerator()
    End Function

    Private Function GetEnumerator_NonGeneric() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_List.GetEnumerator()
    End Function

    ReadOnly Property Count As Integer
        Get
            Return m_List.Count
        End Get
    End Property

    Public Function Contains(p_Workbook As Excel.Workbook) As Boolean
        Return IndexOf(p_Workbook) >= 0
    End Function

    Public Function IndexOf(p_Workbook As Excel.Workbook) As Integer
        For I As Integer = 0 To m_List.Count - 1
            If m_List(I).Workbook Is p_Workbook Then Return I
        Next
        Return -1
    End Function

    ''' <summary>
    '''     The wrapper of the given Excel workbook, or Nothing
    ''' </summary>
    Default Public ReadOnly Property Item(p_Workbook As Excel.Workbook) As EvolverWorkbook
        Get
            If p_Workbook Is Nothing Then Return Nothing
            Dim l_Index As Integer = IndexOf(p_Workbook)
            If l_Index < 0 Then Return Nothing
            Return m_List(l_Index)
        End Get
    End Property

    ''' <summary>
    '''     Refresh the collection from the workbooks open in Excel. Returns True when closed workbooks were removed;
    '''     p_DeadWBs receives them.
    ''' </summary>
    Function Update(Optional ByVal p_OnlyRemoveDeadWorkbooks As Boolean = False, Optional ByRef p_DeadWBs As List(Of EvolverWorkbook) = Nothing) As Boolean
        p_DeadWBs = New List(Of EvolverWorkbook)()
        If Not p_OnlyRemoveDeadWorkbooks Then
            For Each l_XLWb As Excel.Workbook In m_Context.ExcelApplication.Workbooks
                If Not CanProcessWorkbook(l_XLWb) OrElse Contains(l_XLWb) Then Continue For
                m_List.Add(New EvolverWorkbook(m_Context, l_XLWb, m_UniqueIDCounter))
                m_UniqueIDCounter += 1
            Next
        End If

        Dim l_Open As New HashSet(Of Integer)
        For Each l_XLWb As Excel.Workbook In m_Context.ExcelApplication.Workbooks
            Dim l_Index As Integer = IndexOf(l_XLWb)
            If l_Index >= 0 Then l_Open.Add(l_Index)
        Next
        For I As Integer = m_List.Count - 1 To 0 Step -1
            If Not l_Open.Contains(I) Then
                p_DeadWBs.Add(m_List(I))
                m_List.RemoveAt(I)
            End If
        Next
        Return p_DeadWBs.Count > 0
    End Function

    ''' <summary>
    '''     Add-ins, the add-in's own workbook and workbooks whose first window is hidden are not tracked
    ''' </summary>
    Private Function CanProcessWorkbook(p_Workbook As Excel.Workbook) As Boolean
        If p_Workbook.IsAddin Then Return False
        If p_Workbook Is m_Context.AddinWorkbook Then Return False
        If p_Workbook.Windows(1).Visible = False Then Return False
        Return True
    End Function
End Class
