Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' A collection of <see cref="OptAdjustableCellRangeInMemory"/> objects in a 
''' <see cref="OptAdjustableCellGroupInMemory"/> object.
''' </summary>
''' <remarks>
''' <para>A collection of OptAdjustableCellRangesInMemory objects is an enumerable, countable collection.</para>
''' <para>Has a custom Add method.</para>
''' </remarks>
Partial Public Class OptAdjustableCellRangesInMemory
    Inherits OptAdjustableCellRanges
    Implements IReadOnlyCollection(Of OptAdjustableCellRangeInMemory)

End Class
