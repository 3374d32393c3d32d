Imports System.Drawing.Design

''' <summary>
''' Kind of cell in an optimization; distributed formatting rejects adjustable cells.
''' </summary>
Public Enum OptQuantityType
    ''' <summary>An adjustable cell</summary>
    AdjustableCell
    ''' <summary>A Target cell</summary>
    TargetCell
    ''' <summary>A constrained cell</summary>
    ConstrainedCell
    ''' <summary>Linking cells, shown without a number format</summary>
    Linkages
    ''' <summary>A percentage in a report</summary>
    Percent
    ''' <summary>Any other number in a report</summary>
    GeneralNumber
End Enum
