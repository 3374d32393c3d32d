Public Class ArrayUtil
    ''' <summary>
    ''' Works on 1-D arrays only. When the base already matches, the same instance is returned, not
    ''' a copy. p_ElementType must accept every element for the copy to succeed.
    ''' </summary>
    Public Shared Function ArrayChangeBaseIndex(p_Array As System.Array, p_ElementType As System.Type,
                                                ByVal p_NewBaseIndex As Integer) As Array
        If (p_Array Is Nothing) Then

            Return Nothing
        End If

        If (p_Array.GetLowerBound(0) = p_NewBaseIndex) Then

            Return p_Array
        End If

        ' Create a new 1D array of the required type with the required bounds.
        '
        Dim l_NewArray As Array =
            System.Array.CreateInstance(p_ElementType, New Integer() {p_Array.Length},
                                                       New Integer() {p_NewBaseIndex})

        If (p_Array.Length = 0) Then

            Return l_NewArray
        End If

        ' Copy the elements across to the new array.
        '
        p_Array.CopyTo(l_NewArray, p_NewBaseIndex)

        Return l_NewArray
    End Function

    ''' --------------------------------------------------------------------
    ''' <summary>
    ''' Return a subarray of an array of Double values.
    ''' </summary>
    ''' <param name="p_SourceArray">
    ''' The array from which to copy the sub-array.
    ''' </param>
    ''' <param name="p_StartIndex">
    ''' The index of the first element to copy from the source array.
    ''' </param>
    ''' <param name="p_NumElements">
    ''' The number of elements to copy from the source array.
    ''' </param>
    ''' <remarks> The returned array has base index 0. </remarks>
    Public Shared Function MakeSubArrayOfDoubleArray(p_SourceArray As Double(),
                                                     ByVal p_StartIndex As Integer,
                                                     ByVal p_NumElements As Integer) As Double()
        ' A count of 0 gives an empty array. Start plus count must stay inside the source, or
        ' Array.Copy throws. Example: source of 10, start 2, count 3 copies elements 2 to 4.
        Dim l_DestArray As Double() = New Double(p_NumElements - 1) {}
        System.Array.Copy(p_SourceArray, p_StartIndex, l_DestArray, 0, p_NumElements)

        Return l_DestArray
    End Function

End Class
