' Wraps a FitResultCollection for API clients. The constructor creates one RiskFitResult per inner
' result, in enumeration order, plus a RiskFitInput, and keeps those wrappers in m_Results. Name,
' UDF-selector and best-fit lookups go through the inner collection and get back inner FitResult
' objects, which FindWrapper maps to the matching existing wrapper by reference. As a result,
' clients receive the same wrapper instance for a given result, while numeric indexing and
' enumeration read m_Results directly.
Imports Ptl = Galvator.Risk.Main
Imports Galvator.Risk.Main

''' <summary>
''' Represents a collection of RiskFitResult objects.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskFitResults
    Implements IEnumerable(Of RiskFitResult)

    Private m_InnerObject As FitResultCollection
    Private m_FitInput As RiskFitInput
    Private m_Results As List(Of RiskFitResult)

    Friend Sub New(ByVal p_InnerObject As FitResultCollection)
        m_InnerObject = p_InnerObject
        m_FitInput = New RiskFitInput(p_InnerObject.FitInput)
        m_Results = New List(Of RiskFitResult)
        For Each r As FitResult In m_InnerObject
            m_Results.Add(New RiskFitResult(r))
        Next
    End Sub

    ''' <summary>
    ''' Linear search by reference identity. It returns Nothing for a Nothing argument or for an
    ''' inner result that was not in the collection when this object was constructed.
    ''' </summary>
    Private Function FindWrapper(ByVal p_InnerResult As FitResult) As RiskFitResult
        If p_InnerResult Is Nothing Then
            Return Nothing
        End If

        For Each wrapper As RiskFitResult In m_Results
            If wrapper.InnerObject Is p_InnerResult Then
                Return wrapper
            End If
        Next

        Return Nothing

    End Function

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

    Public ReadOnly Property Count As Integer
        Get
            Return m_Results.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns the number of valid results.
    ''' </summary>
    Public ReadOnly Property CountValid() As Integer
        Get
            ' Recomputed on every read by asking each wrapper's ValidFit, so it reflects the inner
            ' results' current state.
            Dim nValid As Integer = 0
            For Each Result As RiskFitResult In m_Results
                If Result.ValidFit Then
                    nValid += 1
                End If
            Next
            Return nValid
        End Get
    End Property

    Private Function IEnumerable_GetEnumerator() As System.Collections.Generic.IEnumerator(Of RiskFitResult) Implements System.Collections.Generic.IEnumerable(Of RiskFitResult).GetEnumerator
        Return m_Results.GetEnumerator

    End Function

    Private Function IEnumerable_GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_Results.GetEnumerator
    End Function

    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
    Public Function GetEnumerator() As System.Collections.IEnumerator
        Return m_Results.GetEnumerator
    End Function

    ''' <summary>
    ''' Returns the item at the specified index in the collection
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal p_Index As Object) As RiskFitResult
        Get
            ' A String is treated as a key: fit names are checked first, then UDF selectors, and
            ' an unknown key throws. Any other value goes through CInt and is offset by
            ' g_BaseIndex; with g_BaseIndex 1, Item(2) returns m_Results(1).
            If TypeOf p_Index Is String Then
                Dim key As String = CType(p_Index, String)
                Dim Result As FitResult = m_InnerObject.ItemByFitName(key)
                If Result IsNot Nothing Then
                    Return FindWrapper(Result)
                ElseIf m_InnerObject.ItemByUDFSelector(key) IsNot Nothing Then
                    Return FindWrapper(m_InnerObject.ItemByUDFSelector(key))
                Else
                    Throw New ArgumentOutOfRangeException("Item does not exist in collection.")
                End If
            Else
                Return m_Results.Item(CInt(p_Index) - g_BaseIndex)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The RiskFitInput object associated with these fit results.
    ''' </summary>
    Public ReadOnly Property FitInput() As RiskFitInput
        Get
            Return m_FitInput
        End Get
    End Property

    ''' <summary>
    ''' Returns a RiskFitResult object that specifies the best fitting 
    ''' distribution according to the fitting statistic you specify.
    ''' </summary>
    Public ReadOnly Property BestFit(ByVal p_Statistic As RiskFitStatistic) As RiskFitResult
        Get
            ' The statistic is validated before the inner best-fit search. If that search returns
            ' Nothing, or a result missing from m_Results, FindWrapper yields Nothing.
            CheckEnumeration.FitStatistic(p_Statistic, "Statistic")
            Return FindWrapper(m_InnerObject.BestFit(p_Statistic))
        End Get
    End Property

End Class
