Imports Excel = Microsoft.Office.Interop.Excel
Imports System.ComponentModel
''' <summary>
''' A collection of <see cref="OptAdjustableCellGroupInWorkbook"/> objects
''' for optimization with a workbook model.
''' </summary>
''' <remarks>
''' A collection of OptAdjustableCellGroupsInWorkbook is an enumerable, countable collection.
''' <para>Has methods Add and Remove and a Default property to return a <see cref="OptAdjustableCellGroupInWorkbook"/> 
''' object.  Each <see cref="OptAdjustableCellGroupInWorkbook"/> adjustable
''' cell group object is a group in the RiskOptimizer model, and new adjustable cell groups can be added
''' by using the Add methods.  When pulling up a <see cref="OptAdjustableCellGroupInWorkbook"/>
''' object, it could represent a new adjustable cell group just created in the RiskOptimizer model or a reference 
''' to an existing <see cref="OptAdjustableCellGroupInWorkbook"/> (perhaps by being created by an 
''' earlier macro command, or by the user in using the program conventionally).</para></remarks>
Partial Public Class OptAdjustableCellGroupsInWorkbook
    Inherits OptAdjustableCellGroups
    Implements IReadOnlyCollection(Of OptAdjustableCellGroupInWorkbook)

End Class
