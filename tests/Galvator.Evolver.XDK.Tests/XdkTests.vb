Imports Microsoft.Office.Interop
Imports Galvator.Evolver.Manager
Imports Galvator.Evolver.XDK

''' <summary>
''' StartXdk and RunningApplication serve both test classes here: each class starts a Library in a
''' field initializer and frees it in Dispose.
''' </summary>
Friend Module XdkTestSupport

    ''' <summary>The XDK as the add-in's VBA starts it: the Library made by CreateObject, handed the running application
    ''' (taken as its start leaves it, behind the licence check). Returns the Library; p_Root gets the root object.</summary>
    Public Function StartXdk(p_Context As EvolverContext, Optional ByRef p_Root As Object = Nothing) As Object
        ' The start sets the manager's context; its Globals module is the add-in's own.
        GetType(EvolverApplication).Assembly.GetType("Galvator.Evolver.Manager.Globals").GetProperty("g_Context").SetValue(Nothing, p_Context)
        ' The Library is made by ProgID through COM, as VBA's CreateObject makes it, so every
        ' later call on it and on what it returns is late-bound.
        Dim l_Library As Object = CreateObject("Galvator.Evolver.XDK.Library")
        ' The root comes back through the ByRef p_Root. While that root is live, Initialize on
        ' another Library throws InvalidOperationException, as TheLibraryGivesOutOneRootUntilFreed
        ' shows.
        p_Root = l_Library.Initialize(RunningApplication())
        Return l_Library
    End Function

    Public Function RunningApplication() As EvolverApplication
        ' GetUninitializedObject runs no constructor and no field initializer, so the application
        ' object holds only default field values and none of its start-up code has run.
        Return CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(EvolverApplication)), EvolverApplication)
    End Function

End Module

''' <summary>Everything reached from the root through late-bound calls, as VBA makes them.</summary>
Public Class XdkTests
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run in declaration order. m_Context must exist before StartXdk reads it,
    ''' and StartXdk writes the root into m_Root through its ByRef parameter.
    ''' </summary>
    Private ReadOnly m_Context As EvolverContext = NewContext()
    Private m_Root As Object
    Private ReadOnly m_Library As Object = StartXdk(m_Context, m_Root)

    ''' <summary>
    ''' xUnit makes a fresh instance for each test and disposes it afterwards. Freeing here lets the
    ''' next test's Initialize succeed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_Library.Free()
    End Sub

    <Fact>
    Public Sub ModelDefinedThroughTheXdkIsStoredInTheWorkbookAndReadBack()
        Dim l_Workbook = NewUserWorkbook(m_Context)
        Dim l_Sheet As Excel.Worksheet = l_Workbook.Worksheets(1)
        ' True asks for defaults to be applied, which is what makes the workbook count as having a
        ' model (see the next test).
        Dim l_Model = m_Root.ModelWorkbook(l_Workbook, True)
        ' One group with one range, B2:B4, each cell bounded 0 to 10.
        l_Model.AdjustableCellGroups.AddWithRecipeSolvingMethod().AdjustableCellRanges.AddForRecipeSolvingMethod(l_Sheet.Range("B2:B4"), 0, 10)
        l_Model.Goal.CellToOptimize = l_Sheet.Range("B6")
        l_Model.Goal.GoalType = OptGoalType.GoalTypeTarget
        l_Model.Goal.TargetValue = 42
        l_Model.Constraints.AddHardInSimpleMode_OneSided(l_Sheet.Range("B5"), OptConstraintOperator.soLessOrEqualOperator, 100, "Budget")

        ' The model lives in the workbook's hidden sheet: a model read afresh from it has the definition.
        Dim l_Stored As New OptModelInWorkbook(m_Context, l_Workbook)
        ' The internal model is indexed from 0 and uses its own enum, so GoalTypeTarget reads back
        ' here as TargetValue.
        Assert.True(l_Stored.HiddenSheetExists)
        Assert.Equal("$B$6", l_Stored.Goal.CellToOptimize.Address)
        Assert.Equal(OptimizerGoalType.TargetValue, l_Stored.Goal.GoalType)
        Assert.Equal("$B$2:$B$4", l_Stored.AdjustableCellGroups(0).AdjustableCellRanges(0).AdjustableCells.Address)
        Assert.Equal(10.0, l_Stored.AdjustableCellGroups(0).AdjustableCellRanges(0).MaxValue)

        ' And the XDK reads it back, collections counted from 1 as VBA counts them.
        m_Library.Free()
        Dim l_Root = CreateObject("Galvator.Evolver.XDK.Library").Initialize(RunningApplication())
        Dim l_Again = l_Root.ModelWorkbook(l_Workbook)
        Assert.True(l_Root.WorkbookHasModel(l_Workbook))
        Assert.Equal(42.0, l_Again.Goal.TargetValue)
        Assert.Equal(OptGoalType.GoalTypeTarget, l_Again.Goal.GoalType)
        Assert.Equal("$B$2:$B$4", l_Again.AdjustableCellGroups(1).AdjustableCellRanges(1).AdjustableCells.Address)
        Dim l_Constraint = l_Again.Constraints(1)
        Assert.Equal("Budget", l_Constraint.Description)
        Assert.Equal(OptConstraintType.soHardConstraint, l_Constraint.ConstraintType)
        ' A one-sided constraint is kept as the right side of the simple entry: B5 <= 100.
        Assert.Equal(OptConstraintOperator.soLessOrEqualOperator, l_Constraint.SimpleEntry_RightOperator)
        Assert.Equal(100.0, l_Constraint.SimpleEntry_RightValue)
    End Sub

    <Fact>
    Public Sub ModelWorkbookMakesAModelOnlyWhenAskedToApplyDefaultsAndIsOneObjectPerWorkbook()
        Dim l_Workbook = NewUserWorkbook(m_Context)
        ' With False no defaults are applied, so an object exists while WorkbookHasModel still
        ' reports False.
        Dim l_Model = m_Root.ModelWorkbook(l_Workbook, False)
        Assert.False(m_Root.WorkbookHasModel(l_Workbook))
        ' A later call without the flag returns the cached object for that workbook.
        Assert.Same(l_Model, m_Root.ModelWorkbook(l_Workbook))
        m_Root.ModelWorkbook(l_Workbook, True)
        Assert.True(m_Root.WorkbookHasModel(l_Workbook))
        ' With no workbook named, the active one.
        l_Workbook.Activate()
        ' With no workbook argument the active workbook is used, giving the same object as before.
        Assert.Same(l_Model, m_Root.ModelWorkbook())
    End Sub

    <Fact>
    Public Sub ConstraintsAreCountedFromTheBaseIndexAndARemovedOneIsDisposed()
        Dim l_Workbook = NewUserWorkbook(m_Context)
        Dim l_Sheet As Excel.Worksheet = l_Workbook.Worksheets(1)
        Dim l_Constraints = m_Root.ModelWorkbook(l_Workbook, True).Constraints
        l_Constraints.AddHardInSimpleMode_OneSided(l_Sheet.Range("A1"), OptConstraintOperator.soLessOperator, 1, "first")
        ' A two-sided constraint: 0 <= A2 <= 5.
        l_Constraints.AddHardInSimpleMode(0, OptConstraintOperator.soLessOrEqualOperator, l_Sheet.Range("A2"), OptConstraintOperator.soLessOrEqualOperator, 5, "second")
        Dim l_First = l_Constraints(1)
        Dim l_Second = l_Constraints(2)
        ' Constraints count from 1, so index 0 throws.
        Assert.ThrowsAny(Of Exception)(Function() l_Constraints(0))
        l_Constraints.Remove(1)
        Assert.Equal(1, l_Constraints.Count)
        ' After Remove(1) the old second item moves down to index 1 as the same object.
        Assert.Same(l_Second, l_Constraints(1))
        Assert.Equal("second", l_Second.Description)
        ' The removed constraint is disposed, so reading any of its members throws.
        Assert.Throws(Of ObjectDisposedException)(Function() l_First.Description)
    End Sub

    ' A script may read a collection's Count or items inside a For Each over the same collection.
    <Fact>
    Public Sub CollectionsReadInsideAForEachOverThemKeepTheLoopGoing()
        Dim l_Workbook = NewUserWorkbook(m_Context)
        Dim l_Sheet As Excel.Worksheet = l_Workbook.Worksheets(1)
        Dim l_Model = m_Root.ModelWorkbook(l_Workbook, True)
        Dim l_Ranges = l_Model.AdjustableCellGroups.AddWithRecipeSolvingMethod().AdjustableCellRanges
        For Each l_Address In {"B1", "B2"}
            l_Model.Constraints.AddHardInSimpleMode_OneSided(l_Sheet.Range(l_Address), OptConstraintOperator.soLessOrEqualOperator, 5)
            ' "C" & "1" gives C1 for B1, and C2 for B2.
            l_Ranges.AddForRecipeSolvingMethod(l_Sheet.Range("C" & l_Address.Substring(1)), 0, 10)
        Next
        ' A second group, so each of the three collections holds two items.
        l_Model.AdjustableCellGroups.AddWithRecipeSolvingMethod()
        For Each l_Collection In {l_Model.Constraints, l_Ranges, l_Model.AdjustableCellGroups}
            Dim l_Seen = 0
            For Each l_Item In l_Collection
                l_Seen += 1
                ' Indexing the last item by Count in the middle of the enumeration must not cut
                ' the loop short; l_Seen still has to reach 2.
                Assert.NotNull(l_Collection(l_Collection.Count))
            Next
            Assert.Equal(2, l_Seen)
        Next
    End Sub

    <Fact>
    Public Sub ConstraintsTheModelCannotUseAreRefused()
        Dim l_Workbook = NewUserWorkbook(m_Context)
        Dim l_Sheet As Excel.Worksheet = l_Workbook.Worksheets(1)
        Dim l_Constraints = m_Root.ModelWorkbook(l_Workbook, True).Constraints
        ' A bound that is neither a number nor cells; a lower bound above the upper one.
        Assert.Throws(Of ArgumentException)(Sub() l_Constraints.AddHardInSimpleMode_OneSided(l_Sheet.Range("A1"), OptConstraintOperator.soLessOperator, "many"))
        ' The lower bound 9 lies above the upper bound 1.
        Assert.ThrowsAny(Of ArgumentException)(Sub() l_Constraints.AddHardInSimpleMode(9, OptConstraintOperator.soLessOperator, l_Sheet.Range("A1"), OptConstraintOperator.soLessOperator, 1))
        ' Neither refused call adds a constraint.
        Assert.Equal(0, l_Constraints.Count)
    End Sub

    <Fact>
    Public Sub StopReasonsOfARunReachTheCallerInTheXdksTerms()
        Dim l_Workbook = NewUserWorkbook(m_Context)
        Dim l_Model = m_Root.ModelWorkbook(l_Workbook, True)
        ' With no run made, the stop reason is None.
        Assert.Equal(OptStopReason.None, l_Model.Results.StopReason)
        Dim l_Inner As OptModelInWorkbook = m_Context.KnownWorkbooks(l_Workbook).OptimizerModel
        ' An in-memory model is set so that Results exist to write stop reasons into.
        l_Inner.CurrentOptModel = New OptModelInMemory(l_Inner)
        ' Each pair holds an internal stop reason and the XDK value it must surface as. The
        ' mapping does not follow the names, for example ButtonPressed becomes Other.
        For Each l_Pair In {({OptimizerStopReason.Trials, OptStopReason.MaxTrials}), ({OptimizerStopReason.ButtonPressed, OptStopReason.Other}),
                            ({OptimizerStopReason.UserCanceled, OptStopReason.UserCancelled}), ({OptimizerStopReason.TargetReached, OptStopReason.TargetCellStopping})}
            l_Inner.CurrentOptModel.Results.StopReason = l_Pair(0)
            Assert.Equal(CType(l_Pair(1), OptStopReason), l_Model.Results.StopReason)
        Next
    End Sub

    <Fact>
    Public Sub TheLibraryGivesOutOneRootUntilFreed()
        Dim l_App = RunningApplication()
        Assert.Throws(Of InvalidOperationException)(Function() CreateObject("Galvator.Evolver.XDK.Library").Initialize(l_App))
        m_Library.Free()
        ' Once the Library is freed, a read through Evolver throws instead of reaching a stale
        ' root.
        Assert.Throws(Of InvalidOperationException)(Function() Evolver.DisplayAlerts)
        ' The same freed Library can be initialized again.
        Assert.NotNull(m_Library.Initialize(l_App))
    End Sub

End Class
