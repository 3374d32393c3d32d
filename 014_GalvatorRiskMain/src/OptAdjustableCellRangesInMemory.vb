Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

''' <summary>
''' <p>Contains a collection of adjustable cell ranges in a group of adjustable cell ranges.</p>
''' </summary>
Partial Public Class OptAdjustableCellRangesInMemory
Inherits OptAdjustableCellRanges
Implements IReadOnlyCollection(Of OptAdjustableCellRangeInMemory)

' Private data
Private m_ModelInMemory As OptModelInMemory

''' <summary>
''' <p>Instantiates a new in-memory collection of adjustable cell ranges.</p>
''' </summary>
Public Sub New(Optional p_Model As OptModelInMemory = Nothing, Optional p_ParentGroup As OptAdjustableCellGroup = Nothing, Optional p_AdjGroupCollectionIndex As Integer = -1)
  MyBase.New(p_Model, p_ParentGroup)
  m_ModelInMemory = p_Model
  ' All constructor arguments are optional. The group index stays -1 when none is passed.
  m_AdjGroupCollectionIndex = p_AdjGroupCollectionIndex
End Sub

Private ReadOnly Property ICount As Integer Implements IReadOnlyCollection(Of OptAdjustableCellRangeInMemory).Count
  Get
    Return Count
  End Get
End Property

Public Function GetEnumerator() As IEnumerator(Of OptAdjustableCellRangeInMemory) Implements IEnumerable(Of OptAdjustableCellRangeInMemory).GetEnumerator
  Return (From item In m_Collection Select DirectCast(item, OptAdjustableCellRangeInMemory)).GetEnumerator
End Function

''' <summary>
''' <p>The adjustable cell range in the collection desginated by the specified index.</p>
''' </summary>
Default Public ReadOnly Property ItemInMemory(ByVal index As Integer) As OptAdjustableCellRangeInMemory
  Get
    Return DirectCast(m_Collection(index), OptAdjustableCellRangeInMemory)
  End Get
End Property

''' <summary>
''' <p>Adds an adjustable cell range with the specified properties to the collection.</p>
''' </summary>
''' <param name="p_AdjustableCells">The range of adjustable cells to be added.</param>
''' <param name="p_MinValue">The value to assign as minimum value.</param>
''' <param name="p_MinRange">The cell range from which to take the minimum value.</param>
''' <param name="p_MaxValue">The value to assign as maximum value.</param>
''' <param name="p_MaxRange">The cell range from which to take the maximum value.</param>
''' <param name="p_IsInteger">Whether the values in <em>AdjustableCells</em> are integer.</param>
''' <param name="p_ExcludeMinValue">Whether to exclude the minimum value from the defined range of adjustable cells.</param>
''' <param name="p_ExcludeMaxValue">Whether to exclude the maximum value from the defined range of adjustable cells.</param>
''' <returns>Returns the <em>OptAdjustableCellRangeInMemory</em> object added to the collection</returns>
Public Overrides Function Add(ByVal p_AdjustableCells As Range, ByVal p_MinValue As Double, ByVal p_MinRange As Range, ByVal p_MaxValue As Double, ByVal p_MaxRange As Range, Optional p_IsInteger As Boolean = False, Optional ByVal p_ExcludeMinValue As Boolean = False, Optional ByVal p_ExcludeMaxValue As Boolean = False, Optional ByVal p_DiscreteStepSize As Double = 0) As OptAdjustableCellRange
  ' The group index comes from the parent group's CollectionIndex, not from
  ' m_AdjGroupCollectionIndex. The position is the count before the Add, for example 2 when two
  ' ranges exist.
  Dim NewRange As New OptAdjustableCellRangeInMemory(m_ModelInMemory, m_ParentGroup.CollectionIndex, m_Collection.Count)
  ' Both the value and the range form of each bound are stored as given. Unlike the workbook
  ' collection, nothing here chooses between them or checks the step size.
  NewRange.AdjustableCells = p_AdjustableCells
  NewRange.MinValue = p_MinValue
  NewRange.MinRange = p_MinRange
  NewRange.MaxValue = p_MaxValue
  NewRange.MaxRange = p_MaxRange
  NewRange.ExcludeMinValue = p_ExcludeMinValue
  NewRange.ExcludeMaxValue = p_ExcludeMaxValue
  NewRange.IsInteger = p_IsInteger
  NewRange.DiscreteStepSize = p_DiscreteStepSize
  ' The range joins the list only after every setter has run, so a setter that throws leaves the
  ' list unchanged.
  m_Collection.Add(NewRange)
  Return NewRange
End Function

End Class
