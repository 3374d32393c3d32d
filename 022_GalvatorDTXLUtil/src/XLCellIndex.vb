''' <summary>
''' Row and column numbers named R<row>/C<column>, for the hidden model sheets that address fixed
''' cells by number: Cells(R1, C4) is row 1, column 4.
''' </summary>
Public Module XLCellIndex
    Public Const R1 As Integer = 1
    Public Const C1 As Integer = 1
    Public Const C4 As Integer = 4
    Public Const C5 As Integer = 5
    Public Const C6 As Integer = 6
    Public Const C7 As Integer = 7
End Module
