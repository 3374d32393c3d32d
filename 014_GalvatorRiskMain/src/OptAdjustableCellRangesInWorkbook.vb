Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

''' <summary>
''' This class holds the adjustable cell ranges of one group, stored in the workbook. Group and
''' range positions are 0-based here and 1-based when passed to the workbook store.
''' </summary>
Public Class OptAdjustableCellRangesInWorkbook
  Inherits OptAdjustableCellRanges
  Implements IReadOnlyCollection(Of OptAdjustableCellRangeInWorkbook)

  ' Private data
  Private m_ModelInWorkbook As OptModelInWorkbook

  Public Sub New(ByVal p_Model As OptModelInWorkbook, ByVal p_ParentGroup As OptAdjustableCellGroup, ByVal p_AdjGroupCollectionIndex As Integer)
    MyBase.New(p_Model, p_ParentGroup)
    m_ModelInWorkbook = p_Model
    m_AdjGroupCollectionIndex = p_AdjGroupCollectionIndex
    Dim i As Integer
    ' The workbook store is asked for the range count of group p_AdjGroupCollectionIndex + 1,
    ' because its groups count from 1. Range i of the list is bound to position i.
    For i = 0 To m_ModelInWorkbook(True).Chromosomes_NumRanges(p_AdjGroupCollectionIndex + 1) - 1
      m_Collection.Add(New OptAdjustableCellRangeInWorkbook(p_Model, p_AdjGroupCollectionIndex, i))
    Next
  End Sub

  Private ReadOnly Property ICount As Integer Implements IReadOnlyCollection(Of OptAdjustableCellRangeInWorkbook).Count
    Get
      Return Count
    End Get
  End Property

  Public Function GetEnumerator() As IEnumerator(Of OptAdjustableCellRangeInWorkbook) Implements IEnumerable(Of OptAdjustableCellRangeInWorkbook).GetEnumerator
    Return (From item In m_Collection Select DirectCast(item, OptAdjustableCellRangeInWorkbook)).GetEnumerator
  End Function

  ''' <summary>
  ''' <p>The adjustable cell range in the collection desginated by the specified index.</p>
  ''' </summary>
  Default Public ReadOnly Property ItemInWorkbook(ByVal index As Integer) As OptAdjustableCellRangeInWorkbook
    Get
      Return DirectCast(m_Collection(index), OptAdjustableCellRangeInWorkbook)
    End Get
  End Property

  ''' <summary>
  ''' <p>The workbook that is associated with this collection.</p>
  ''' </summary>
  Public ReadOnly Property ModelInWorkbook() As OptModelInWorkbook
    Get
      Return m_ModelInWorkbook
    End Get
  End Property


  Public Overrides Sub Remove(index As Integer)
    ' The workbook is changed first, then the list, so a failing delete leaves the list as it was.
    ' Both indexes are 1-based on the workbook side, so group 0, range 2 is deleted as (1, 3).
    m_ModelInWorkbook(True).AdjustableRange_Delete(m_AdjGroupCollectionIndex + 1, index + 1)
    MyBase.Remove(index)
  End Sub

  ' Methods

  ''' <summary>
  ''' <p>Adds an adjustable cell range to the collection and uses the version of AddFor RecipeSolvingMethod that employs 
  ''' <em>AdjustableCells, MinValueOrRange, MaxValueOrRange, IsInteger, ExcludeMinValue and </em>
  ''' <em>ExcludeMaxValue</em> as parameters.</p>
  ''' </summary>
  ''' <returns>Returns the <em>OptAdjustableCellRangeInWorkbook</em> object that was added to the collection.</returns>
  ''' <remarks>
  ''' <p>For example, the following applies an adjustable cell range that uses the Recipe solving method to a
  ''' group in the optimization model:
  ''' <code>Dim ExcludeMin As Boolean = True
  ''' Dim ExcludeMax As Boolean = False
  ''' 'AdjustableCells is a Range, Min is a Double, Max is a Single and IsInteger is a Boolean
  ''' oModel.RecipeGroups.Item(0).Ranges.AddForRecipeSolvingMethod(AdjustableCells, Min, Max, IsInteger, ExcludeMin, ExcludeMax)</code></p>
  ''' <p><em>Note</em>: The adjustable cells must be part of the Excel workbook, as the values for these ranges
  ''' are physically contained in the workbook.</p>
  ''' </remarks>
  Public Function AddForRecipeSolvingMethod(ByVal adjustableCells As Excel.Range, ByVal MinValueOrRange As Object, ByVal MaxValueOrRange As Object, Optional ByRef IsInteger As Boolean = False, Optional ByVal ExcludeMinValue As Boolean = False, Optional ByVal ExcludeMaxValue As Boolean = False, Optional ByVal DiscreteStepSize As Double = 0) As OptAdjustableCellRangeInWorkbook
    ' Bounds are validated before the solving method is checked. A bad bound therefore raises an
    ' argument error even when the group's method does not match.
    ValidateMinOrMax(MinValueOrRange)
    ValidateMinOrMax(MaxValueOrRange)
    If OptimizerSolvingMethod.Recipe <> m_ParentGroup.SolvingMethod Then Throw New PalException("Add method corresponding to group solving method must be used.")

    Return Add2(adjustableCells, MinValueOrRange, MaxValueOrRange, IsInteger, ExcludeMinValue, ExcludeMaxValue, DiscreteStepSize)
  End Function

  ''' <summary>
  ''' <p>Adds an adjustable cell range to the collection and uses the version of AddFor BudgetSolvingMethod that employs 
  ''' <em>AdjustableCells, MinValueOrRange, MaxValueOrRange, IsInteger, ExcludeMinValue and </em>
  ''' <em>ExcludeMaxValue</em> as parameters.</p>
  ''' </summary>
  ''' <returns>Returns the <em>OptAdjustableCellRangeInWorkbook</em> object that was added to the collection.</returns>
  ''' <remarks>
  ''' <p>For example, the following applies an adjustable cell range that uses the Budget solving method to a
  ''' group in the optimization model.
  ''' <code>Dim ExcludeMin As Boolean = True
  ''' Dim ExcludeMax As Boolean = False
  ''' 'AdjustableCells is a Range, Min is a Double, Max is a Single and IsInteger is a Boolean
  ''' oModel.BudgetGroups.Item(0).Ranges.AddForBudgetSolvingMethod(AdjustableCells, Min, Max, IsInteger, ExcludeMin, ExcludeMax)</code></p>
  ''' <p><em>Note</em>: The adjustable cells must be part of the Excel workbook, as the values for these ranges
  ''' are physically contained in the workbook.</p>
  ''' </remarks>
  Public Function AddForBudgetSolvingMethod(ByVal adjustableCells As Excel.Range, ByVal MinValueOrRange As Object, ByVal MaxValueOrRange As Object, Optional ByRef IsInteger As Boolean = False, Optional ByVal ExcludeMinValue As Boolean = False, Optional ByVal ExcludeMaxValue As Boolean = False, Optional ByVal DiscreteStepSize As Double = 0) As OptAdjustableCellRangeInWorkbook
    ValidateMinOrMax(MinValueOrRange)
    ValidateMinOrMax(MaxValueOrRange)
    If OptimizerSolvingMethod.Budget <> m_ParentGroup.SolvingMethod Then Throw New PalException("Add method corresponding to group solving method must be used.")
    Return Add2(adjustableCells, MinValueOrRange, MaxValueOrRange, IsInteger, ExcludeMinValue, ExcludeMaxValue, DiscreteStepSize)
  End Function

  ''' <summary>
  ''' <p>Adds an adjustable cell range to the collection and uses the version of AddFor GroupingSolvingMethod that employs 
  ''' <em>AdjustableCells</em> as a parameter.</p>
  ''' </summary>
  ''' <returns>Returns the <em>OptAdjustableCellRangeInWorkbook</em> object that was added to the collection.</returns>
  ''' <remarks>
  ''' <p>For example, the following applies an adjustable cell range that uses the Grouping solving method to a
  ''' group in the optimization model.
  ''' <code>'AdjustableCells is a Range
  ''' oModel.GroupingGroups.Item(0).Ranges.AddForGroupingSolvingMethod(AdjustableCells)</code></p>
  ''' <p><em>Note</em>: The adjustable cells must be part of the Excel workbook, as the values for these ranges
  ''' are physically contained in the workbook.</p>
  ''' </remarks>
  Public Function AddForGroupingSolvingMethod(ByVal adjustableCells As Excel.Range) As OptAdjustableCellRangeInWorkbook
    If OptimizerSolvingMethod.Grouping <> m_ParentGroup.SolvingMethod Then Throw New PalException("Add method corresponding to group solving method must be used.")
    ' Grouping, Order, Project and Schedule ranges have no bounds, integer flag or step size, so
    ' zeros and False are passed. A zero step size passes the check in Add2.
    Return Add2(adjustableCells, 0, 0, False, False, False, 0)
  End Function

  ''' <summary>
  ''' <p>Adds an adjustable cell range to the collection and uses the version of AddFor OrderSolvingMethod that employs 
  ''' <em>AdjustableCells</em> as a parameter.</p>
  ''' </summary>
  ''' <returns>Returns the <em>OptAdjustableCellRangeInWorkbook</em> object that was added to the collection.</returns>
  ''' <remarks>
  ''' <p>For example, the following applies an adjustable cell range that uses the Order solving method to a
  ''' group in the optimization model.
  ''' <code>'AdjustableCells is a Range
  ''' oModel.OrderGroups.Item(0).Ranges.AddForOrderSolvingMethod(AdjustableCells)</code></p>
  ''' <p><em>Note</em>: The adjustable cells must be part of the Excel workbook, as the values for these ranges
  ''' are physically contained in the workbook.</p>
  ''' </remarks>
  Public Function AddForOrderSolvingMethod(ByVal adjustableCells As Excel.Range) As OptAdjustableCellRangeInWorkbook
    If OptimizerSolvingMethod.Order <> m_ParentGroup.SolvingMethod Then Throw New PalException("Add method corresponding to group solving method must be used.")
    Return Add2(adjustableCells, 0, 0, False, False, False, 0)
  End Function

  ''' <summary>
  ''' <p>Adds an adjustable cell range to the collection and uses the version of AddFor ProjectSolvingMethod that employs 
  ''' <em>AdjustableCells</em> as a parameter.</p>
  ''' </summary>
  ''' <returns>Returns the <em>OptAdjustableCellRangeInWorkbook</em> object that was added to the collection.</returns>
  ''' <remarks>
  ''' <p>For example, the following applies an adjustable cell range that uses the Project solving method to a
  ''' group in the optimization model.
  ''' <code>'AdjustableCells is a Range
  ''' oModel.ProjectGroups.Item(0).Ranges.AddForProjectSolvingMethod(AdjustableCells)</code></p>
  ''' <p><em>Note</em>: The adjustable cells must be part of the Excel workbook, as the values for these ranges
  ''' are physically contained in the workbook.</p>
  ''' </remarks>
  Public Function AddForProjectSolvingMethod(ByVal adjustableCells As Excel.Range) As OptAdjustableCellRangeInWorkbook
    If OptimizerSolvingMethod.Project <> m_ParentGroup.SolvingMethod Then Throw New PalException("Add method corresponding to group solving method must be used.")
    Return Add2(adjustableCells, 0, 0, False, False, False, 0)
  End Function

  ''' <summary>
  ''' <p>Adds an adjustable cell range to the collection and uses the version of AddFor ScheduleSolvingMethod that employs 
  ''' <em>AdjustableCells</em> as a parameter.</p>
  ''' </summary>
  ''' <returns>Returns the <em>OptAdjustableCellRangeInWorkbook</em> object that was added to the collection.</returns>
  ''' <remarks>
  ''' <p>For example, the following applies an adjustable cell range that uses the Schedule solving method to a
  ''' group in the optimization model.
  ''' <code>oModel.ScheduleGroups.Item(0).Ranges.AddForScheduleSolvingMethod(ThisWorkbook.Worksheets("Sheet1").Range("C1:C20"))</code>
  ''' </p>
  ''' <p><em>Note</em>: The adjustable cells must be part of the Excel workbook, as the values for these ranges
  ''' are physically contained in the workbook.</p>
  ''' </remarks>
  Public Function AddForScheduleSolvingMethod(ByVal adjustableCells As Excel.Range) As OptAdjustableCellRangeInWorkbook
    If OptimizerSolvingMethod.Schedule <> m_ParentGroup.SolvingMethod Then Throw New PalException("Add method corresponding to group solving method must be used.")
    Return Add2(adjustableCells, 0, 0, False, False, False, 0)
  End Function

  Public Function [Add2](ByVal adjustableCells As Excel.Range, ByVal MinValueOrRange As Object, ByVal MaxValueOrRange As Object,
                         ByVal IsInteger As Boolean, ExcludeMinValue As Boolean, ExcludeMaxValue As Boolean, ByVal p_DiscreteStepSize As Double) As OptAdjustableCellRangeInWorkbook
    ' A step size of 0 means no discrete step. Any other value must be at least 0.0001, so
    ' negatives are rejected too. For example, 0.00005 and -1 throw, while 0.0001 and 0.5 pass.
    If p_DiscreteStepSize <> 0 AndAlso p_DiscreteStepSize < 0.0001 Then Throw New PalException("Invalid discrete step size.")

    ' Add2 itself checks neither the solving method nor the bounds. The AddFor methods check these
    ' before calling it, while Add below reaches it directly.
    m_ModelInWorkbook(True).AdjustableRange_Add(m_AdjGroupCollectionIndex + 1, m_ParentGroup.IsBudgetOrRecipe, adjustableCells,
                                                MinValueOrRange, MaxValueOrRange, IsInteger, ExcludeMinValue, ExcludeMaxValue, p_DiscreteStepSize)
    ' Count is read before the Add, so the new range's index is its own 0-based position in the
    ' list.
    Dim NewRange = New OptAdjustableCellRangeInWorkbook(m_ModelInWorkbook, m_AdjGroupCollectionIndex, m_Collection.Count)
    m_Collection.Add(NewRange)
    Return NewRange
  End Function

  ' Overrides

  Public Overrides Function [Add](
                  ByVal p_AdjustableCells As Excel.Range,
                  ByVal p_MinValue As Double,
                  ByVal p_MinRange As Excel.Range,
                  ByVal p_MaxValue As Double,
                  ByVal p_MaxRange As Excel.Range,
                  Optional ByVal p_IsInteger As Boolean = False,
                  Optional ByVal p_ExcludeMinValue As Boolean = False,
                  Optional ByVal p_ExcludeMaxValue As Boolean = False,
                  Optional ByVal p_DiscreteStepSize As Double = 0) As OptAdjustableCellRange
    ' A range, when given, replaces the numeric value. With p_MinValue 5 and p_MinRange set, only
    ' the range is passed on.
    Dim MinRangeOrValue As Object = If(p_MinRange Is Nothing, p_MinValue, p_MinRange)
    Dim MaxRangeOrValue As Object = If(p_MaxRange Is Nothing, p_MaxValue, p_MaxRange)
    Return Add2(p_AdjustableCells, MinRangeOrValue, MaxRangeOrValue, p_IsInteger, p_ExcludeMinValue, p_ExcludeMaxValue, p_DiscreteStepSize)
  End Function

  Private Sub ValidateMinOrMax(p_ValueOrRange As Object)
    If p_ValueOrRange Is Nothing OrElse TypeOf p_ValueOrRange Is Range Then
      If p_ValueOrRange Is Nothing Then Throw New ArgumentNullException("p_ValueOrRange null")
    Else
      ' A Range is accepted without further checks. Anything else must be numeric as judged by
      ' IsOptNumeric.
      If Not OptUtilsGeneral.IsOptNumeric(p_ValueOrRange) Then Throw New ArgumentException("NewValue does not have correct type")
      ' Both limits are inclusive: -1E+30 and 1E+30 pass, while 2E+30 throws
      ' ArgumentOutOfRangeException.
      If CDbl(p_ValueOrRange) < -1.0E+30 Or CDbl(p_ValueOrRange) > 1.0E+30 Then Throw New ArgumentOutOfRangeException("p_ValueOrRange")
    End If
  End Sub

End Class
