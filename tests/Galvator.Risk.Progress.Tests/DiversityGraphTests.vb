Imports System.Reflection
Imports System.Runtime.Serialization
Imports Galvator.Risk.Progress

''' <summary>The watcher's diversity graph colours a real-valued gene by the place of an organism's value among
''' the distinct values gathered for it.</summary>
Public Class DiversityGraphTests

    Private Shared Function Method(p_Name As String) As MethodInfo
        Return GetType(OptWatcherWindow).GetMethod(p_Name, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function

    ' The values are kept sorted and once each, and each one, the last included, is found at its place.
    <Fact>
    Public Sub GeneValuesAreKeptSortedOnceEachAndFoundAtTheirPlace()
        Dim l_Window = FormatterServices.GetUninitializedObject(GetType(OptWatcherWindow))
        Dim l_Args As Object() = {New Double() {}, 0.0, 256}
        For Each l_Value In {3.0, 1.0, 2.0, 3.0, 1.0}
            l_Args(1) = l_Value
            Method("ColorGraph_AddToSortedDoubleArray").Invoke(l_Window, l_Args)
        Next
        Dim l_Sorted = CType(l_Args(0), Double())
        Assert.Equal(New Double() {1, 2, 3}, l_Sorted)
        For i As Integer = 0 To l_Sorted.Length - 1
            Assert.Equal(i, CInt(Method("ColorGraph_FindInDoubleArray").Invoke(l_Window, {l_Sorted, l_Sorted(i)})))
        Next
    End Sub

End Class
