Imports Galvator.DT.Graphing

Friend Class TornadoBarCollection
    ''' <summary>  Constructor (always does immediate configuration) </summary>
    ''' <param name="p_Bars">                 The bars.</param>
    ''' <param name="p_MaximumNumBarGroups">  Number of maximum bar groups.</param>
    Public Sub New(p_Bars() As List(Of TornadoBar), p_MaximumNumBarGroups As Integer)
        m_Bars = p_Bars
        ' A single output keeps its bars exactly as passed in, with no grouping, sorting or limit
        ' on the number of bars.
        If m_Bars.Length > 1 Then
            ReconfigureForMultipleTornadoDisplay(p_MaximumNumBarGroups)
        End If
    End Sub

    ''' <summary>  Gets the list of tornado bars for the specified curve. </summary>
    ''' <param name="p_CurveIndex"> Zero-based index of the curve. </param>
    ''' <returns></returns>
    Default Public ReadOnly Property GetList(p_CurveIndex As Integer) As List(Of TornadoBar)
        Get
            Return m_Bars(p_CurveIndex)
        End Get
    End Property

    ''' <summary>  Rearranges the bars of all outputs so they can be displayed side by side.
    '''            Bars of the same input are collected into one group across all outputs,
    '''            the groups are sorted, and only the first p_MaximumNumBarGroups groups
    '''            are kept. Every output gets one bar per kept group, in the same order;
    '''            an output that has no bar for a group gets an empty bar. The input name
    '''            is only shown on the bar of the first output.
    ''' </summary>
    ''' <param name="p_MaximumNumBarGroups"></param>
    Private Sub ReconfigureForMultipleTornadoDisplay(p_MaximumNumBarGroups As Integer)
        Dim lNumOutputs As Integer = m_Bars.Length
        Dim lBarGroups As New Dictionary(Of Integer, MultiBarTornadoGroup)
        For lOutput As Integer = 0 To lNumOutputs - 1
            For Each lBar As TornadoBar In m_Bars(lOutput)
                Dim lGroup As MultiBarTornadoGroup = Nothing
                If lBarGroups.TryGetValue(lBar.InputIndex, lGroup) = False Then
                    lGroup = New MultiBarTornadoGroup(lNumOutputs, lBar.InputIndex)
                    lGroup.AddBar(lOutput, lBar)
                    lBarGroups.Add(lBar.InputIndex, lGroup)
                Else
                    lGroup.AddBar(lOutput, lBar)
                End If
            Next
        Next

        Dim lGroupList As List(Of MultiBarTornadoGroup) = lBarGroups.Values.ToList
        lGroupList.Sort()

        Dim lResortedBars(lNumOutputs - 1) As List(Of TornadoBar)
        ' Only the first groups after sorting are kept, so the sort order decides which inputs
        ' survive. For example, 12 groups with a maximum of 8 give each output 8 bars, and a
        ' maximum of 0 or less gives every output an empty list.
        Dim lNumMaxGroups As Integer = System.Math.Min(lGroupList.Count, p_MaximumNumBarGroups)
        For lOutput As Integer = 0 To lNumOutputs - 1
            lResortedBars(lOutput) = New List(Of TornadoBar)
            For lGroup As Integer = 0 To lNumMaxGroups - 1
                Dim lBarGroup As MultiBarTornadoGroup = lGroupList(lGroup)
                Dim lBar As TornadoBar = lBarGroup(lOutput)
                If lBar Is Nothing Then
                    ' The zero-valued placeholder keeps positions aligned, so bar k refers to the
                    ' same input in every output.
                    lBar = New TornadoBar(lBarGroup.InputIndex, "", 0, 0, 0, Nothing, Nothing)
                End If
                ' This sets the name on the caller's own bar objects as well as on any new
                ' placeholders.
                lBar.InputName = If(lOutput = 0, lBarGroup.GroupName, "")
                lResortedBars(lOutput).Add(lBar)
            Next
        Next

        m_Bars = lResortedBars


    End Sub

    Private m_Bars() As List(Of TornadoBar)

End Class
