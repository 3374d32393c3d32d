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

    ''' <summary>
    ''' The collection is filled from the chromosomes already in the workbook model when it is
    ''' built. If the hidden sheet does not exist, it starts empty and nothing is read from the
    ''' workbook.
    ''' </summary>
    Public Sub New(ByVal p_Model As OptModelInWorkbook)
        MyBase.New(p_Model)
        m_ModelInWorkbook = p_Model

        ' Create the in workbook adjustable cell groups present in the model.
        If m_ModelInWorkbook.HiddenSheetExists Then
            For i As Integer = 0 To m_ModelInWorkbook(True).Chromosomes_Count - 1
                ' Group i wraps the chromosome at zero-based position i, so collection order
                ' follows chromosome order.
                m_Collection.Add(New OptAdjustableCellGroupInWorkbook(p_Model, i))
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Total number of <see cref="OptAdjustableCellGroupInWorkbook"/> objects in the collection.
    ''' </summary>
    ''' <returns>An Integer</returns>
    Private ReadOnly Property Count_OfcOAMIWBROC As Integer _
        Implements IReadOnlyCollection(Of OptAdjustableCellGroupInWorkbook).Count
        Get
            Return m_Collection.Count()
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of OptAdjustableCellGroupInWorkbook) _
        Implements IEnumerable(Of OptAdjustableCellGroupInWorkbook).GetEnumerator
        Return m_Collection.Cast(Of OptAdjustableCellGroupInWorkbook)().GetEnumerator()
    End Function

    ''' <summary>
    ''' Return the specified <see cref="OptAdjustableCellGroupInWorkbook"/> object in the collection.
    ''' </summary>
    ''' <param name="index">The index of the <see cref="OptAdjustableCellGroupInWorkbook"/> object in 
    ''' the collection</param>
    ''' <returns>An <see cref="OptAdjustableCellGroupInWorkbook"/> object </returns>
    ''' <remarks>If index is less than zero or greater than the total number of  
    ''' <see cref="OptAdjustableCellGroupInWorkbook"/> objects in the collection minus 1, an 
    ''' ArgumentOutOfRangeException will be thrown.
    ''' </remarks>
    Default Public ReadOnly Property ItemInWorkbook _
        (ByVal index As Integer) _
        As OptAdjustableCellGroupInWorkbook
        Get
            Return DirectCast(m_Collection.Item(index), OptAdjustableCellGroupInWorkbook)
        End Get
    End Property

    ''' <summary>
    ''' Get the in-workbook model that is used to open this <see cref="OptAdjustableCellGroupsInWorkbook"/> 
    ''' object
    ''' </summary>
    ''' <returns>The <see cref="OptModelInWorkbook"/> object that this collection belongs to</returns>
    Public ReadOnly Property ModelInWorkbook() As OptModelInWorkbook
        Get
            Return m_ModelInWorkbook
        End Get
    End Property

    Public Overrides Sub Remove(index As Integer)
        ' The index is checked before anything changes, so an out-of-range call leaves both
        ' the workbook and the collection untouched. Workbook chromosomes are addressed
        ' one-based, so collection index 0 removes chromosome 1.
        If index < 0 Or index > m_Collection.Count - 1 Then
            Throw New ArgumentOutOfRangeException("Index")
        End If

        ' Remove associated adjustable cell group in the workbook (in RiskOptimizer)
        m_ModelInWorkbook(True).Chromosomes_Remove(index + 1)

        ' Remove associated adjustable cell group from the collection and
        ' update the collection index of all the groups after the removed group.
        MyBase.Remove(index)
    End Sub

    ''' <summary>
    ''' Create a new <see cref="OptAdjustableCellGroupInWorkbook"/> (in the model) and return an representing object to the new chromosome.
    ''' </summary>
    ''' <param name="ApplyUserDefaults"></param>
    ''' <returns>An <see cref="OptAdjustableCellGroupInWorkbook"/> object referring to the newly-created group</returns>
    ''' <remarks>
    ''' <para>This feature allows RiskOptimizer to be completely controlled using macro commands.</para> 
    ''' <para>This overload uses the recipe solving method.</para>
    ''' </remarks>
    Public Function AddWithRecipeSolvingMethod _
        (Optional ByVal ApplyUserDefaults As Boolean = False) _
        As OptAdjustableCellGroup
        ' No time blocks and no constraint range apply to this method, so Add2 gets 0 and
        ' Nothing. ApplyUserDefaults is passed through as given.
        Return Add2(Main.OptimizerSolvingMethod.Recipe, ApplyUserDefaults, 0, Nothing)
    End Function

    ''' <summary>
    ''' Create a new <see cref="OptAdjustableCellGroupInWorkbook"/> (in the model) and return an representing object to the new chromosome.
    ''' </summary>
    ''' <param name="ApplyUserDefaults"></param>
    ''' <returns>An <see cref="OptAdjustableCellGroupInWorkbook"/> object referring to the newly-created group</returns>
    ''' <remarks>
    ''' <para>This feature allows RiskOptimizer to be completely controlled using macro commands.</para> 
    ''' <para>This overload uses the budget solving method.</para>
    ''' </remarks>
    Public Function AddWithBudgetSolvingMethod _
        (Optional ByVal ApplyUserDefaults As Boolean = False) _
        As OptAdjustableCellGroup
        Return Add2(Main.OptimizerSolvingMethod.Budget, ApplyUserDefaults, 0, Nothing)
    End Function

    ''' <summary>
    ''' Create a new <see cref="OptAdjustableCellGroupInWorkbook"/> (in the model) and return an representing object to the new chromosome.
    ''' </summary>
    ''' <param name="ApplyUserDefaults"></param>
    ''' <returns>An <see cref="OptAdjustableCellGroupInWorkbook"/> object referring to the newly-created group</returns>
    ''' <remarks>
    ''' <para>This feature allows RiskOptimizer to be completely controlled using macro commands.</para> 
    ''' <para>This overload uses the order solving method.</para>
    ''' </remarks>
    Public Function AddWithOrderSolvingMethod _
        (Optional ByVal ApplyUserDefaults As Boolean = False) _
        As OptAdjustableCellGroup
        Return Add2(Main.OptimizerSolvingMethod.Order, ApplyUserDefaults, 0, Nothing)
    End Function

    ''' <summary>
    ''' Create a new <see cref="OptAdjustableCellGroupInWorkbook"/> (in the model) and return an representing object to the new chromosome.
    ''' </summary>
    ''' <param name="ApplyUserDefaults"></param>
    ''' <returns>An <see cref="OptAdjustableCellGroupInWorkbook"/> object referring to the newly-created group</returns>
    ''' <remarks>
    ''' <para>This feature allows RiskOptimizer to be completely controlled using macro commands.</para> 
    ''' <para>This overload uses the grouping solving method.</para>
    ''' </remarks>
    Public Function AddWithGroupingSolvingMethod _
        (Optional ByVal ApplyUserDefaults As Boolean = False) _
        As OptAdjustableCellGroup
        Return Add2(Main.OptimizerSolvingMethod.Grouping, ApplyUserDefaults, 0, Nothing)
    End Function

    ''' <summary>
    ''' Create a new <see cref="OptAdjustableCellGroupInWorkbook"/> (in the model) and return an representing object to the new chromosome.
    ''' </summary>
    ''' <param name="ConstraintRange">A table on a spreadsheet for constraint definitions.  This 
    ''' parameter is a <see cref="Microsoft.Office.Interop.Excel.Range"/> object.</param>
    ''' <param name="ApplyUserDefaults"></param>
    ''' <returns>An <see cref="OptAdjustableCellGroupInWorkbook"/> object referring to the newly-created group</returns>
    ''' <remarks>
    ''' <para>This feature allows RiskOptimizer to be completely controlled using macro commands. 
    ''' This overload uses the project solving method.
    ''' ConstraintRange can be an empty cells or formula written to a spreadsheet by the user.  
    ''' So long as governing criteria (dimensions, etc.) are satisfied, no other checks are performed 
    ''' on the contents of this table.  User defined cell formulas can use functions that reference 
    ''' adjustable cells from any adjustable cell group less than the current group index.</para> 
    ''' <para>The <see cref="Microsoft.Office.Interop.Excel.Range"/> object for ConstraintRange
    ''' must not have disjoint cells and must not cover cells from more than one worksheet.  This range must have 
    ''' at least 2 columns. The number of rows must be equal to the number of adjustable cells in the same 
    ''' adjustable cell group, plus the number of constraints, plus an extra row for header row if objective 
    ''' cell is ranked by user satisfaction level.</para>
    ''' </remarks>
    Public Function AddWithProjectSolvingMethod _
        (ByVal ConstraintRange As Excel.Range,
         Optional ByVal ApplyUserDefaults As Boolean = False) _
        As OptAdjustableCellGroup
        ' Validate parameters
        If ConstraintRange IsNot Nothing Then
            ' These checks run before the workbook is changed, so an invalid range adds no
            ' chromosome. A Nothing range skips them. Areas.Count above 1 means a multi-area
            ' selection.
            If ConstraintRange.Areas.Count > 1 Then
                Throw New ArgumentException("ConstraintRange must not be disjoint.")
            End If

            ' Project tables need at least 2 columns, while schedule tables need exactly 3.
            If ConstraintRange.Columns.Count < 2 Then
                Throw New ArgumentException("ConstraintRange must have at least 2 columns.")
            End If
        End If

        Return Add2(Main.OptimizerSolvingMethod.Project, ApplyUserDefaults, 0, ConstraintRange)
    End Function

    ''' <summary>
    ''' Create a new <see cref="OptAdjustableCellGroupInWorkbook"/> (in the model) and return an representing object to the new chromosome.
    ''' </summary>
    ''' <param name="NumTimeBlocks">The number of time blocks of a group using the
    ''' <see cref="OptimizerSolvingMethod.Schedule"/> solving method.</param>
    ''' <param name="ConstraintRange">A table on a spreadsheet for constraint and 
    ''' schedule definitions.  This parameter is a <see cref="Microsoft.Office.Interop.Excel.Range"/> object.</param>
    ''' <param name="ApplyUserDefaults"></param>
    ''' <returns>An <see cref="OptAdjustableCellGroupInWorkbook"/> object referring to the newly-created group</returns>
    ''' <remarks>
    ''' <para>This feature allows RiskOptimizer to be completely controlled using macro commands. 
    ''' This overload uses the schedule solving method.</para>
    ''' <para>NumTimeBlocks must be between 1 and 32767.</para>
    ''' <para>The <see cref="Microsoft.Office.Interop.Excel.Range"/> object for ConstraintRange
    ''' must not have disjoint cells and must not cover cells from more than one worksheet.  This range must have 
    ''' exactly 3 columns. The number of rows must be equal to the number of adjustable cells in the same 
    ''' adjustable cell group, plus the number of constraints, plus an extra row for header row if objective 
    ''' cell is ranked by user satisfaction level.</para>
    ''' <para>ConstraintRange can be an empty cells or formula written to a spreadsheet by the user.  
    ''' So long as governing criteria (dimensions, etc.) are satisfied, no other checks are performed 
    ''' on the contents of this table.  User defined cell formulas can use functions
    ''' that reference adjustable
    ''' cells from any adjustable cell group less than the current group index.</para>
    ''' </remarks>
    Public Function AddWithScheduleSolvingMethod _
        (ByVal NumTimeBlocks As Integer,
         ByVal ConstraintRange As Excel.Range,
         Optional ByVal ApplyUserDefaults As Boolean = False) _
        As OptAdjustableCellGroup
        ' Validate parameters
        If NumTimeBlocks < 1 Or NumTimeBlocks > Short.MaxValue Then
            ' The upper bound is Short.MaxValue, 32767. Zero and negative counts are rejected
            ' here, before any chromosome is added.
            Throw New ArgumentOutOfRangeException(
                "NumTimeBlocks must be between 1 and " & Short.MaxValue)
        End If

        If ConstraintRange IsNot Nothing Then
            If ConstraintRange.Areas.Count > 1 Then
                Throw New ArgumentException("ConstraintRange must not be disjoint.")
            End If

            ' Schedule tables need exactly 3 columns, unlike the project method, which accepts
            ' 2 or more.
            If ConstraintRange.Columns.Count <> 3 Then
                Throw New ArgumentException("ConstraintRange must have 3 columns.")
            End If
        End If

        ' Only this method passes a nonzero time-block count to Add2.
        Return Add2(Main.OptimizerSolvingMethod.Schedule, ApplyUserDefaults, NumTimeBlocks, ConstraintRange)
    End Function

    ''' <summary>
    ''' This method is added for convenience to call ECSS_OPT_ClearForm in ECOM to create a new group
    ''' that supports all solving methods, and also returns the new In-Workbook Group instance
    ''' </summary>
    ''' <param name="p_SolvingMethod"></param>
    ''' <param name="p_ApplyUserDefaults"></param>
    ''' <param name="p_NumTimeBlocks"></param>
    ''' <param name="p_ConstraintRange"></param>
    ''' <returns></returns>
    Public Function Add2 _
        (ByRef p_SolvingMethod As OptimizerSolvingMethod,
         ByRef p_ApplyUserDefaults As Boolean,
         ByVal p_NumTimeBlocks As Integer,
         ByVal p_ConstraintRange As Excel.Range) As OptAdjustableCellGroupInWorkbook

        ' Add a new group incorporating the applicable defaults
        m_ModelInWorkbook(True).Chromosomes_AddNewChromosome _
            (p_SolvingMethod, p_NumTimeBlocks, p_ConstraintRange)

        ' Return a reference object for the newly-created group
        Dim l_OptAdjustableCellGroupInWorkbook As New OptAdjustableCellGroupInWorkbook(m_ModelInWorkbook, m_Collection.Count)
        ' The wrapper gets the collection count from before the append, which is its last
        ' zero-based position once added. This pairs it with the chromosome at that position,
        ' as the constructor does for existing groups.
        m_Collection.Add(l_OptAdjustableCellGroupInWorkbook)
        Return l_OptAdjustableCellGroupInWorkbook
    End Function

    Public Overrides Function Add(
        ByVal p_SolvingMethod As Main.OptimizerSolvingMethod,
        Optional ByVal p_Description As String = "",
        Optional ByVal p_NumTimeBlocks As Integer = 2,
        Optional ByVal p_ConstraintRange As Excel.Range = Nothing,
        Optional ByVal p_GroupNameRange As Excel.Range = Nothing) _
        As OptAdjustableCellGroup
        ' A group name range goes into the constraint-range slot only when no constraint range
        ' is given. If both are set, p_GroupNameRange is dropped. User defaults are never
        ' applied through this overload.
        Dim l_OptAdjustableCellGroupInWorkbook As OptAdjustableCellGroupInWorkbook =
                Add2(p_SolvingMethod, False, p_NumTimeBlocks,
                     If(p_ConstraintRange Is Nothing, p_GroupNameRange, p_ConstraintRange))

        ' The description is set after the chromosome already exists in the workbook, because
        ' Add2 takes no description.
        l_OptAdjustableCellGroupInWorkbook.Description = p_Description
        Return l_OptAdjustableCellGroupInWorkbook
    End Function

End Class
