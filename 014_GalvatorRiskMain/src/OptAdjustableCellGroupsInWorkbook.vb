Imports Microsoft.Office.Interop

''' <summary>
''' Collection of adjustable cell groups in an Optimization model in an Excel workbook.
''' </summary>
Partial Public Class OptAdjustableCellGroupsInWorkbook
  Inherits OptAdjustableCellGroups
  Implements IReadOnlyCollection(Of OptAdjustableCellGroupInWorkbook)

  ' Private data
  Private m_ModelInWorkbook As OptModelInWorkbook

  ' Public Methods/Properties

  Public Sub New(ByVal p_Model As OptModelInWorkbook)
    MyBase.New(p_Model)
    m_ModelInWorkbook = p_Model
    ' If the hidden sheet exists, instantiate a group for each group on the hidden sheet. The hidden sheet must
    ' be present in order for adjustable cell groups to be present in this Excel add-in.
    If m_ModelInWorkbook.HiddenSheetExists Then
      Dim i As Integer
      ' Group i of the list is bound to position i of the workbook's groups. The groups are only
      ' loaded when the hidden sheet exists, so without it the collection starts empty.
      For i = 0 To m_ModelInWorkbook(True).Chromosomes_Count - 1
        m_Collection.Add(New OptAdjustableCellGroupInWorkbook(p_Model, i))
      Next i
    End If
  End Sub

  ''' <summary>
  ''' This explicit, private implementation makes Count reachable only through the
  ''' IReadOnlyCollection interface. It always equals the number of groups in m_Collection.
  ''' </summary>
  Private ReadOnly Property ICount As Integer Implements IReadOnlyCollection(Of OptAdjustableCellGroupInWorkbook).Count
    Get
      Return m_Collection.Count
    End Get
  End Property

  Public Function GetEnumerator() As IEnumerator(Of OptAdjustableCellGroupInWorkbook) Implements IEnumerable(Of OptAdjustableCellGroupInWorkbook).GetEnumerator
    ' The cast is deferred. Each item is cast only when the enumerator reaches it, so an item of
    ' another type throws InvalidCastException during the loop, not here.
    Return (From item In m_Collection Select DirectCast(item, OptAdjustableCellGroupInWorkbook)).GetEnumerator
  End Function

  ''' <summary>
  ''' <p>The item of the collection designated by the specified index.</p>
  ''' </summary>
  Default Public ReadOnly Property ItemInWorkbook(ByVal index As Integer) As OptAdjustableCellGroupInWorkbook
    Get
      Return DirectCast(m_Collection(index), OptAdjustableCellGroupInWorkbook)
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

  ''' <summary>
  ''' <p>Deletes the adjustable cell group from the optimization model, as specified by the <em>Index</em>
  ''' argument.</p>
  ''' </summary>
  ''' <param name="index">The index of the group to delete.</param>
  Public Overrides Sub Remove(ByVal index As Integer)
    ' Valid indexes are 0 to Count - 1, so with an empty collection every index throws. Or
    ' evaluates both tests, which does no harm here.
    If index < 0 Or index > m_Collection.Count - 1 Then Throw New System.ArgumentOutOfRangeException("Index")
    ' The workbook is updated before the in-memory list, using index + 1 because the workbook
    ' store counts groups from 1. If the workbook call throws, the list is left unchanged, so the
    ' two stay in step.
    m_ModelInWorkbook(True).Chromosomes_Remove(index + 1)
    MyBase.Remove(index)
  End Sub

  ''' <summary>
  ''' <p>Defines a new adjustable cell group to add to the collection and uses the version of <em>Add</em> 
  ''' that takes an argument for <em>SolvingMethod</em> as a parameter. </p>
  ''' </summary>
  ''' <returns>Returns the <em>OptAdjustableCellGroup</em> object that was added to the collection.</returns>
  ''' <remarks>
  ''' <p>For example, the following adds a group that uses the Recipe solving method to the optimization 
  ''' in the current workbook.
  ''' <code>ThisWorkbook.Optimization.ModelInWorkbook.OptAdjustableCellGroups.AddWithRecipeSolvingMethod()</code>
  ''' </p>
  ''' </remarks>
  Public Function AddWithRecipeSolvingMethod(Optional ApplyUserDefaults As Boolean = False) As OptAdjustableCellGroup
    ' Recipe, Budget, Order and Grouping take no time blocks and no constraint range, so they pass
    ' 0 and Nothing.
    Return Add2(OptimizerSolvingMethod.Recipe, ApplyUserDefaults, 0, Nothing)
  End Function

  ''' <summary>
  ''' <p>Defines a new adjustable cell group to add to the collection and uses the version of <em>Add</em> 
  ''' that takes an argument for <em>SolvingMethod</em> as a parameter. </p>
  ''' </summary>
  ''' <returns>Returns the <em>OptAdjustableCellGroup</em> object that was added to the collection.</returns>
  ''' <remarks>
  ''' <p>For example, the following adds a group that uses the Budget solving method to the optimization 
  ''' in the current workbook.
  ''' <code>ThisWorkbook.Optimization.ModelInWorkbook.OptAdjustableCellGroups.AddWithBudgetSolvingMethod()</code></p>
  ''' </remarks>
  Public Function AddWithBudgetSolvingMethod(Optional ApplyUserDefaults As Boolean = False) As OptAdjustableCellGroup
    Return Add2(OptimizerSolvingMethod.Budget, ApplyUserDefaults, 0, Nothing)
  End Function

  ''' <summary>
  ''' <p>Defines a new adjustable cell group to add to the collection and uses the version of <em>Add</em> 
  ''' that takes an argument for <em>SolvingMethod</em> as a parameter. </p>
  ''' </summary>
  ''' <returns>Returns the <em>OptAdjustableCellGroup</em> object that was added to the collection.</returns>
  ''' <remarks>
  ''' <p>For example, the following adds a group that uses the Order solving method to the optimization 
  ''' in the current workbook.
  ''' <code>ThisWorkbook.Optimization.ModelInWorkbook.OptAdjustableCellGroups.AddWithOrderSolvingMethod()</code></p>
  ''' </remarks>
  Public Function AddWithOrderSolvingMethod(Optional ApplyUserDefaults As Boolean = False) As OptAdjustableCellGroup
    Return Add2(OptimizerSolvingMethod.Order, ApplyUserDefaults, 0, Nothing)
  End Function

  ''' <summary>
  ''' <p>Defines a new adjustable cell group to add to the collection and uses the version of <em>Add</em> 
  ''' that takes an argument for <em>SolvingMethod</em> as a parameter. </p>
  ''' </summary>
  ''' <returns>Returns the <em>OptAdjustableCellGroup</em> object that was added to the collection.</returns>
  ''' <remarks>
  ''' <p>For example, the following adds a group that uses the Grouping solving method to the optimization 
  ''' in the current workbook.
  ''' <code>ThisWorkbook.Optimization.ModelInWorkbook.OptAdjustableCellGroups.AddWithGroupingSolvingMethod()</code></p>
  ''' </remarks>
  Public Function AddWithGroupingSolvingMethod(Optional ApplyUserDefaults As Boolean = False) As OptAdjustableCellGroup
    Return Add2(OptimizerSolvingMethod.Grouping, ApplyUserDefaults, 0, Nothing)
  End Function

  ''' <summary>
  ''' <p>Defines a new adjustable cell group to add to the collection and uses the version of <em>Add</em> 
  ''' that takes an argument for <em>SolvingMethod</em> and <em>ConstraintRange</em>
  ''' as parameters. </p>
  ''' </summary>
  ''' <returns>Returns the <em>OptAdjustableCellGroup</em> object that was added to the collection.</returns>
  ''' <remarks>
  ''' <p>For example, the following adds a group that uses the project solving method to the optimization 
  ''' in the current workbook.
  ''' <code>Dim ConstraintRange as Range = ThisWorkbook.Worksheets("Sheet1").Range("A1:B2")
  ''' ThisWorkbook.Optimization.ModelInWorkbook.OptAdjustableCellGroups.AddWithProjectSolvingMethod(ConstraintRange)</code></p>
  ''' </remarks>
  Public Function AddWithProjectSolvingMethod(ByVal ConstraintRange As Excel.Range, Optional ApplyUserDefaults As Boolean = False) As OptAdjustableCellGroup
    If Not ConstraintRange Is Nothing Then
      ' A Range with more than one area is rejected as disjoint. A Nothing range skips both checks
      ' and is passed on as it is.
      If ConstraintRange.Areas.Count > 1 Then Throw New System.ArgumentException("ConstraintRange must not be disjoint.")
      If ConstraintRange.Columns.Count < 2 Then Throw New System.ArgumentException("ConstraintRange must have at least 2 columns.")
    End If
    Return Add2(OptimizerSolvingMethod.Project, ApplyUserDefaults, 0, ConstraintRange)
  End Function

  ''' <summary>
  ''' <p>Defines a new adjustable cell group to add to the collection and uses the version of <em>Add</em> 
  ''' that takes arguments for <em>SolvingMethod</em>, <em>NumTimeBlocks</em> and <em>ConstraintRange</em>
  ''' as parameters. </p>
  ''' </summary>
  ''' <returns>Returns the <em>OptAdjustableCellGroup</em> object that was added to the collection.</returns>
  ''' <remarks>
  ''' <p>For example, the following adds a group that uses the schedule solving method to the optimization 
  ''' in the current workbook.
  ''' <code>Dim ConstraintRange as Range = ThisWorkbook.Worksheets("Sheet1").Range("A1:C10")
  ''' ThisWorkbook.Optimization.ModelInWorkbook.OptAdjustableCellGroups.AddWithScheduleSolvingMethod(14, ConstraintRange)</code>
  ''' </p>
  ''' </remarks>
  Public Function AddWithScheduleSolvingMethod(ByVal NumTimeBlocks As Integer, ByVal ConstraintRange As Excel.Range, Optional ApplyUserDefaults As Boolean = False) As OptAdjustableCellGroup
    ' The accepted range is 1 to 32767 inclusive, so 0 and 32768 both throw. These checks run
    ' before anything is written to the workbook.
    If NumTimeBlocks < 1 Or NumTimeBlocks > 32767 Then Throw New System.ArgumentOutOfRangeException("NumTimeBlocks must be between 1 and " & 32767)
    If Not ConstraintRange Is Nothing Then
      If ConstraintRange.Areas.Count > 1 Then Throw New System.ArgumentException("ConstraintRange must not be disjoint.")
      ' Schedule needs exactly 3 columns, while Project only needs at least 2.
      If ConstraintRange.Columns.Count <> 3 Then Throw New System.ArgumentException("ConstraintRange must have 3 columns.")
    End If
    Return Add2(OptimizerSolvingMethod.Schedule, ApplyUserDefaults, NumTimeBlocks, ConstraintRange)
  End Function



  Public Function [Add2](ByRef p_SolvingMethod As OptimizerSolvingMethod, ByRef p_ApplyUserDefaults As Boolean,
                         ByVal p_NumTimeBlocks As Integer, ByVal p_ConstraintRange As Excel.Range) As OptAdjustableCellGroupInWorkbook
    ' The workbook entry is created first. If this call throws, no group object is added to the
    ' list.
    m_ModelInWorkbook(True).Chromosomes_AddNewChromosome(p_SolvingMethod, p_NumTimeBlocks, p_ConstraintRange)
    ' m_Collection.Count is read before the Add, so the new group gets its own 0-based position.
    ' For example, it gets 3 when three groups already exist.
    Dim NewGroup = New OptAdjustableCellGroupInWorkbook(m_ModelInWorkbook, m_Collection.Count)
    m_Collection.Add(NewGroup)
    Return NewGroup
  End Function

  ' Overrides

  Public Overrides Function [Add](
                     ByVal p_SolvingMethod As OptimizerSolvingMethod,
                     Optional ByVal p_Description As String = "",
                     Optional ByVal p_NumTimeBlocks As Integer = 2,
                     Optional ByVal p_ConstraintRange As Excel.Range = Nothing,
                     Optional p_GroupNameRange As Excel.Range = Nothing,
                     Optional ByVal p_AllGroupsMustBeUsed As Boolean = False) As OptAdjustableCellGroup
    Dim NewGroup As OptAdjustableCellGroupInWorkbook
    ' User defaults are never applied on this path. Description and the Grouping settings are set
    ' only after Add2 has created the workbook entry.
    NewGroup = Add2(p_SolvingMethod, False, p_NumTimeBlocks, p_ConstraintRange)
    NewGroup.Description = p_Description
    If p_SolvingMethod = OptimizerSolvingMethod.Grouping Then
      ' GroupNameRange keeps its default when no range is given. AllGroupsMustBeUsed is always
      ' written for Grouping groups, and is False unless requested. Other solving methods ignore
      ' both arguments.
      If Not p_GroupNameRange Is Nothing Then NewGroup.GroupNameRange = p_GroupNameRange
      NewGroup.AllGroupsMustBeUsed = p_AllGroupsMustBeUsed
    End If

    Return NewGroup
  End Function

End Class
