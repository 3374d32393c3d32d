' Exposes the optimizer model of an Excel workbook to COM and .NET automation through thin wrapper
' classes. RiskOptimizerConstraints mirrors an inner constraint collection. It rebuilds its list
' of RiskOptimizerConstraint wrappers before every read and after every add or remove, so callers
' see the current inner contents while unchanged constraints keep the same wrapper object. The
' goal, engine and efficient-frontier settings classes keep only a RiskOptimizerModelWorkbook and
' reach through its InnerObject, cast to OptModel, on every property access, so they cache
' nothing. RiskOptimization is the entry point: it builds the manager and GUI objects, resolves a
' workbook (defaulting to the active one) and starts runs through RISKOptimizer.
Imports System.Collections.ObjectModel

<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Partial Public Class RiskOptimizerConstraints
    Implements IEnumerable(Of RiskOptimizerConstraint)

    ''' <summary>
    ''' Stores the inner workbook collection and starts with an empty wrapper list. Wrappers are
    ''' only created by UpdateCollection, which every read and change member calls, so none exist
    ''' until the collection is first read or changed.
    ''' </summary>
    Friend Sub New(ByVal p_GroupsInWorkbook As Galvator.Risk.Main.OptConstraintsInWorkbook)

        m_InnerObject = p_GroupsInWorkbook
        m_Constraints = New Collection(Of RiskOptimizerConstraint)

    End Sub

    ''' <summary>
    ''' Wrapper list kept in step with m_InnerObject by UpdateCollection. Its order follows the
    ''' inner collection, and each wrapper is reused for as long as the same inner object, compared
    ''' by reference, is still present.
    ''' </summary>
    Private m_Constraints As Collection(Of RiskOptimizerConstraint)

    ''' <summary>
    ''' Reconciles wrappers with the inner collection in three steps: reuse or create a wrapper for
    ''' each inner item in inner order, dispose the wrappers left over, then swap in the new list.
    ''' Example: with wrappers A, B, C for inner items a, b, c, an inner collection that has become
    ''' a, c, d yields A, C and a fresh wrapper for d, and B is disposed.
    ''' </summary>
    Private Sub UpdateCollection()
        Dim NewSummaryItems As Collection(Of RiskOptimizerConstraint) = _
            New Collection(Of RiskOptimizerConstraint)
        ' The removals below work on a copy: a For Each over the list handed out earlier may still be running.
        m_Constraints = New Collection(Of RiskOptimizerConstraint)(m_Constraints.ToList())
        For Each InnerItem As Main.OptConstraintInWorkbook In m_InnerObject
            Dim Wrapper As RiskOptimizerConstraint
            ' The lookup is a linear scan over the working list, so a full update costs time
            ' proportional to the square of the constraint count, and every Count, Item or
            ' enumeration pays it.
            Wrapper = FindWrapperForItem(InnerItem)
            If Wrapper IsNot Nothing Then
                NewSummaryItems.Add(Wrapper)
                ' Taking the matched wrapper out of the working copy does two jobs. What remains
                ' after the loop is exactly the set of wrappers whose inner item disappeared. An
                ' inner item listed twice gets the old wrapper the first time and a new wrapper
                ' the second time, because the second lookup no longer finds it.
                m_Constraints.Remove(Wrapper)
            Else
                ' No wrapper matched this inner object by reference, so a new one is built around
                ' it and takes the inner item's position in the new list.
                NewSummaryItems.Add(New RiskOptimizerConstraint(InnerItem))
            End If
        Next

        ' Everything still here had no matching inner item, so its wrapper is disposed. A caller
        ' still holding one of these wrappers is left with a disposed object.
        For Each Item As RiskOptimizerConstraint In m_Constraints
            Item.Dispose()
        Next

        ' Replaces the reference instead of editing in place, so an enumerator obtained earlier
        ' keeps walking the collection it started on.
        m_Constraints = NewSummaryItems
    End Sub

    ''' <summary>
    ''' Matches by reference identity (Is), not Equals, so a distinct inner object holding equal
    ''' data still gets a new wrapper. Returns Nothing when no current wrapper holds the item.
    ''' </summary>
    Private Function FindWrapperForItem(ByVal InnerItem As Main.OptConstraintInWorkbook) As RiskOptimizerConstraint
        For Each Item As RiskOptimizerConstraint In m_Constraints
            If Item.InnerObject Is InnerItem Then Return Item
        Next
        Return Nothing
    End Function

    Public Sub Reserved(ByVal p_Reserved As Integer)
    End Sub

    ''' <summary>
    ''' GetHashCode and Equals keep Object's reference semantics. ComVisible(False) keeps them off
    ''' the COM dual interface, so automation clients see only the constraint members.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Refreshes first, so the count reflects constraints added or removed on the inner collection
    ''' by other code since the last call.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            UpdateCollection()
            Return m_Constraints.Count
        End Get
    End Property

    ''' <summary>
    ''' Both the generic and non-generic interface enumerators refresh before returning an
    ''' enumerator over the new list. A For Each therefore walks the constraints as they stood when
    ''' it started.
    ''' </summary>
    Private Function GetEnumerator1() As System.Collections.Generic.IEnumerator(Of RiskOptimizerConstraint) Implements System.Collections.Generic.IEnumerable(Of RiskOptimizerConstraint).GetEnumerator
        UpdateCollection()
        Return m_Constraints.GetEnumerator
    End Function

    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        UpdateCollection()
        Return m_Constraints.GetEnumerator
    End Function

    ''' <summary>
    ''' Public, editor-hidden copy of the non-generic enumerator with the same
    ''' refresh-then-enumerate behaviour, reachable through the class's own dual interface.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Function GetEnumerator() As System.Collections.IEnumerator
        UpdateCollection()
        Return m_Constraints.GetEnumerator
    End Function

    ''' <summary>
    ''' Caller indexes are shifted by g_BaseIndex before reaching the zero-based Collection; for
    ''' instance, if g_BaseIndex held 1, Item(1) would return element 0. An index outside the
    ''' shifted range raises the Collection's ArgumentOutOfRangeException after the refresh has
    ''' already run.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal p_Index As Integer) As RiskOptimizerConstraint
        Get
            UpdateCollection()
            Return m_Constraints(p_Index - g_BaseIndex)
        End Get
    End Property

    ''' <summary>
    ''' Converts the caller index the same way as Item and removes from the inner collection. The
    ''' refresh then disposes the removed constraint's wrapper, and the later wrappers move down one
    ''' position.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)

        index -= g_BaseIndex
        m_InnerObject.Remove(index)
        UpdateCollection()

    End Sub

    ''' <summary>
    ''' Casts the inner object to OptConstraints to reach RemoveAll; the cast raises
    ''' InvalidCastException if the inner object is of another type. The refresh afterwards disposes
    ''' the wrappers whose inner items are gone.
    ''' </summary>
    Public Sub RemoveAll()

        CType(m_InnerObject, Galvator.Risk.Main.OptConstraints).RemoveAll()
        UpdateCollection()

    End Sub

    ''' <summary>
    ''' Like every Add method here, forwards its arguments unchanged to the inner collection and
    ''' then refreshes. The new constraint is therefore already visible through Count and Item when
    ''' the call returns.
    ''' </summary>
    Public Sub AddForEfficientFrontier_ConstrainingValuesBetweenMinAndMax(ByVal ConstrainedCell As Microsoft.Office.Interop.Excel.Range, ByVal StatisticToConstrain As RiskOptimizerStatistic, ByVal StatisticParameter As Double, ByVal p_Operator As RiskOptimizerConstraintOperator, ByVal EF_MinimumConstrainingValue As Double, ByVal EF_MaximumConstrainingValue As Double, ByVal EF_NumberOfConstrainingValuesBetweenMinAndMax As Integer, Optional ByVal Description As String = "", Optional ByVal PrecisionIsAutomatic As Boolean = True, Optional ByVal Precision As Double = 0)
        m_InnerObject.AddForEfficientFrontier_ConstrainingValuesBetweenMinAndMax(ConstrainedCell, StatisticToConstrain, StatisticParameter, p_Operator, EF_MinimumConstrainingValue, EF_MaximumConstrainingValue, EF_NumberOfConstrainingValuesBetweenMinAndMax, Description, PrecisionIsAutomatic, Precision)
        UpdateCollection()
    End Sub

    ''' <summary>
    ''' .NET-only overload (ComVisible False). It copies the Double array into a List(Of Double)
    ''' because the inner method takes a list; a Nothing array makes the List constructor throw
    ''' ArgumentNullException before anything is forwarded.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Sub AddForEfficientFrontier_ConstrainingValuesListed(ByVal ConstrainedCell As Microsoft.Office.Interop.Excel.Range, ByVal StatisticToConstrain As RiskOptimizerStatistic, ByVal StatisticParameter As Double, ByVal p_Operator As RiskOptimizerConstraintOperator, ByVal EF_ListOfConstrainingValues As Double(), Optional ByVal Description As String = "", Optional ByVal PrecisionIsAutomatic As Boolean = True, Optional ByVal Precision As Double = 0)
        Dim NewList As New List(Of Double)(EF_ListOfConstrainingValues)
        m_InnerObject.AddForEfficientFrontier_ConstrainingValuesListed(ConstrainedCell, StatisticToConstrain, StatisticParameter, p_Operator, NewList, Description, PrecisionIsAutomatic, Precision)
        UpdateCollection()
    End Sub

    ''' <summary>
    ''' COM-facing overload taking a SafeArray of doubles ByRef. A SafeArray passed from COM may
    ''' start at a lower bound other than zero, so the array is first rebased to zero through
    ''' ArrayChangeBaseIndex, then copied into a list and forwarded like the .NET overload.
    ''' EditorBrowsable Never hides it from .NET editors, which offer the Double() overload instead.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub AddForEfficientFrontier_ConstrainingValuesListed(ByVal ConstrainedCell As Microsoft.Office.Interop.Excel.Range, ByVal StatisticToConstrain As RiskOptimizerStatistic, ByVal StatisticParameter As Double, ByVal p_Operator As RiskOptimizerConstraintOperator, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType:=System.Runtime.InteropServices.VarEnum.VT_R8)> ByRef EF_ListOfConstrainingValues As Array, Optional ByVal Description As String = "", Optional ByVal PrecisionIsAutomatic As Boolean = True, Optional ByVal Precision As Double = 0)
        Dim ArrayDoubles As Double() = CType(Galvator.DT.Core.ArrayUtil.ArrayChangeBaseIndex(EF_ListOfConstrainingValues, GetType(Double), 0), Double())
        Dim NewList As New List(Of Double)(ArrayDoubles)
        m_InnerObject.AddForEfficientFrontier_ConstrainingValuesListed(ConstrainedCell, StatisticToConstrain, StatisticParameter, p_Operator, NewList, Description, PrecisionIsAutomatic, Precision)
        UpdateCollection()
    End Sub

    ''' <summary>
    ''' The Range holding the constraining values is passed through as the object itself. Its cells
    ''' are not read here.
    ''' </summary>
    Public Sub AddForEfficientFrontier_ConstrainingValuesInExcelRange(ByVal ConstrainedCell As Microsoft.Office.Interop.Excel.Range, ByVal StatisticToConstrain As RiskOptimizerStatistic, ByVal StatisticParameter As Double, ByVal p_Operator As RiskOptimizerConstraintOperator, ByVal EF_ExcelRangeWithConstrainingValues As Microsoft.Office.Interop.Excel.Range, Optional ByVal Description As String = "", Optional ByVal PrecisionIsAutomatic As Boolean = True, Optional ByVal Precision As Double = 0)
        m_InnerObject.AddForEfficientFrontier_ConstrainingValuesInExcelRange(ConstrainedCell, StatisticToConstrain, StatisticParameter, p_Operator, EF_ExcelRangeWithConstrainingValues, Description, PrecisionIsAutomatic, Precision)
        UpdateCollection()
    End Sub

    ''' <summary>
    ''' Hard constraint given as formula text. The string and its ConstraintFormulaIsLocal flag
    ''' reach the inner collection exactly as given, with no checking at this level.
    ''' </summary>
    Public Sub AddHardInFormulaMode(ByVal EvaluationTime As RiskOptimizerConstraintEvaluationTime, ByVal ConstraintFormula As String, Optional ByVal ConstraintFormulaIsLocal As Boolean = False, Optional ByVal Description As String = "", Optional ByVal PrecisionIsAutomatic As Boolean = True, Optional ByVal Precision As Double = 0)
        m_InnerObject.AddHardInFormulaMode(EvaluationTime, ConstraintFormula, ConstraintFormulaIsLocal, Description, PrecisionIsAutomatic, Precision)
        UpdateCollection()
    End Sub

    ''' <summary>
    ''' Two-sided hard constraint. LeftValueOrCells and RightValueOrCells are typed Object so a
    ''' caller can pass either a value or a Range, and this wrapper forwards them without inspecting
    ''' which.
    ''' </summary>
    Public Sub AddHardInSimpleMode(ByVal EvaluationTime As RiskOptimizerConstraintEvaluationTime, ByVal LeftValueOrCells As Object, ByVal LeftOperator As RiskOptimizerConstraintOperator, ByVal ConstrainedRange As Microsoft.Office.Interop.Excel.Range, ByVal StatisticToConstrain As RiskOptimizerStatistic, ByVal StatisticParameter As Double, ByVal RightOperator As RiskOptimizerConstraintOperator, ByVal RightValueOrCells As Object, Optional ByVal Description As String = "", Optional ByVal PrecisionIsAutomatic As Boolean = True, Optional ByVal Precision As Double = 0)
        m_InnerObject.AddHardInSimpleMode(EvaluationTime, LeftValueOrCells, LeftOperator, ConstrainedRange, StatisticToConstrain, StatisticParameter, RightOperator, RightValueOrCells, Description, PrecisionIsAutomatic, Precision)
        UpdateCollection()
    End Sub

    ''' <summary>
    ''' One-sided variant with a single operator and a single constraining value or range, following
    ''' the same forward-then-refresh pattern.
    ''' </summary>
    Public Sub AddHardInSimpleMode_OneSided(ByVal EvaluationTime As RiskOptimizerConstraintEvaluationTime, ByVal ConstrainedRange As Microsoft.Office.Interop.Excel.Range, ByVal StatisticToConstrain As RiskOptimizerStatistic, ByVal StatisticParameter As Double, ByVal p_Operator As RiskOptimizerConstraintOperator, ByVal ConstrainingValueOrCells As Object, Optional ByVal Description As String = "", Optional ByVal PrecisionIsAutomatic As Boolean = True, Optional ByVal Precision As Double = 0)
        m_InnerObject.AddHardInSimpleMode_OneSided(EvaluationTime, ConstrainedRange, StatisticToConstrain, StatisticParameter, p_Operator, ConstrainingValueOrCells, Description, PrecisionIsAutomatic, Precision)
        UpdateCollection()
    End Sub

    ''' <summary>
    ''' Soft constraints take a penalty function formula and have no evaluation time or precision
    ''' arguments. Both formulas and their IsLocal flags are forwarded as given.
    ''' </summary>
    Public Sub AddSoftInFormulaMode(ByVal ConstraintFormula As String, ByVal PenaltyFunctionFormula As String, Optional ByVal ConstraintFormulaIsLocal As Boolean = False, Optional ByVal PenaltyFunctionFormulaIsLocal As Boolean = False, Optional ByVal Description As String = "")
        m_InnerObject.AddSoftInFormulaMode(ConstraintFormula, PenaltyFunctionFormula, ConstraintFormulaIsLocal, PenaltyFunctionFormulaIsLocal, Description)
        UpdateCollection()
    End Sub

    ''' <summary>
    ''' Two-sided soft constraint in simple mode: the same left/right value-or-range arguments as
    ''' AddHardInSimpleMode, plus the penalty formula.
    ''' </summary>
    Public Sub AddSoftInSimpleMode(ByVal LeftValueOrCells As Object, ByVal LeftOperator As RiskOptimizerConstraintOperator, ByVal ConstrainedRange As Microsoft.Office.Interop.Excel.Range, ByVal StatisticToConstrain As RiskOptimizerStatistic, ByVal StatisticParameter As Double, ByVal RightOperator As RiskOptimizerConstraintOperator, ByVal RightValueOrCells As Object, ByVal PenaltyFunctionFormula As String, Optional ByVal PenaltyFunctionFormulaIsLocal As Boolean = False, Optional ByVal Description As String = "")
        m_InnerObject.AddSoftInSimpleMode(LeftValueOrCells, LeftOperator, ConstrainedRange, StatisticToConstrain, StatisticParameter, RightOperator, RightValueOrCells, PenaltyFunctionFormula, PenaltyFunctionFormulaIsLocal, Description)
        UpdateCollection()
    End Sub

    ''' <summary>
    ''' One-sided soft constraint: one operator and one constraining value or range, plus the
    ''' penalty formula, then a refresh.
    ''' </summary>
    Public Sub AddSoftInSimpleMode_OneSided(ByVal ConstrainedRange As Microsoft.Office.Interop.Excel.Range, ByVal StatisticToConstrain As RiskOptimizerStatistic, ByVal StatisticParameter As Double, ByVal p_Operator As RiskOptimizerConstraintOperator, ByVal ConstrainingValueOrCells As Object, ByVal PenaltyFunctionFormula As String, Optional ByVal PenaltyFunctionFormulaIsLocal As Boolean = False, Optional ByVal Description As String = "")
        m_InnerObject.AddSoftInSimpleMode_OneSided(ConstrainedRange, StatisticToConstrain, StatisticParameter, p_Operator, ConstrainingValueOrCells, PenaltyFunctionFormula, PenaltyFunctionFormulaIsLocal, Description)
        UpdateCollection()
    End Sub

End Class

<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskOptimizerEFRuntimeSettings
    ''' <summary>
    ''' The only state kept. Every property goes through m_ModelWorkbook.InnerObject, so a value set
    ''' here is seen at once by any other wrapper of the same model.
    ''' </summary>
    Private m_ModelWorkbook As RiskOptimizerModelWorkbook

    ''' <summary>
    ''' Friend constructor: instances are created only inside this assembly and stay bound to one
    ''' model workbook for their lifetime.
    ''' </summary>
    Friend Sub New(ByVal ModelWorkbook As RiskOptimizerModelWorkbook)
        m_ModelWorkbook = ModelWorkbook
    End Sub

    Public Sub Reserved(ByVal p_Reserved As Integer)
    End Sub

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Each property casts InnerObject to OptModel with DirectCast on every access and reads or
    ''' writes OptimizationSettings.EfficientFrontierRuntime directly. The cast raises
    ''' InvalidCastException if the model workbook's inner object is not an OptModel.
    ''' </summary>
    Public Property EFTrialCountStoppingConditionEnabled() As Boolean
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTrialCountStoppingConditionEnabled
        End Get
        Set(ByVal value As Boolean)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTrialCountStoppingConditionEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Double and stored exactly as given; no rounding or range check happens in this
    ''' wrapper.
    ''' </summary>
    Public Property EFTrialCountPerConstrainingValue() As Double
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTrialCountPerConstrainingValue
        End Get
        Set(ByVal value As Double)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTrialCountPerConstrainingValue = value
        End Set
    End Property


    Public Property EFTimeSpanStoppingConditionEnabled() As Boolean
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled
        End Get
        Set(ByVal value As Boolean)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of EFTimeSpanUnit. Setting one never adjusts the other, so changing the
    ''' unit leaves the number as it was.
    ''' </summary>
    Public Property EFTimeSpan() As Double
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTimeSpan
        End Get
        Set(ByVal value As Double)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTimeSpan = value
        End Set
    End Property

    Public Property EFTimeSpanUnit() As RiskOptimizerTimeSpanUnit
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanUnit
        End Get
        Set(ByVal value As RiskOptimizerTimeSpanUnit)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanUnit = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other Enabled flags, this is only a switch. The values it governs are set through
    ''' their own properties and are kept when the flag is turned off.
    ''' </summary>
    Public Property EFProgressStoppingConditionEnabled() As Boolean
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressStoppingConditionEnabled
        End Get
        Set(ByVal value As Boolean)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressStoppingConditionEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' No conversion takes place when EFProgressMaxChangeIsPercent changes; the stored number stays
    ''' as given.
    ''' </summary>
    Public Property EFProgressMaxChange() As Double
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressMaxChange
        End Get
        Set(ByVal value As Double)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressMaxChange = value
        End Set
    End Property


    Public Property EFProgressMaxChangeIsPercent() As Boolean
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressMaxChangeIsPercent
        End Get
        Set(ByVal value As Boolean)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressMaxChangeIsPercent = value
        End Set
    End Property


    ''' <summary>
    ''' Forwarded as a Double without rounding, like EFTrialCountPerConstrainingValue.
    ''' </summary>
    Public Property EFProgressTrialCount() As Double
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressTrialCount
        End Get
        Set(ByVal value As Double)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressTrialCount = value
        End Set
    End Property


End Class


<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskOptimizerEngineSettings

    ''' <summary>
    ''' Same read-through pattern as the efficient-frontier settings: only the model workbook
    ''' reference is kept.
    ''' </summary>
    Private m_ModelWorkbook As RiskOptimizerModelWorkbook

    Friend Sub New(ByVal ModelWorkbook As RiskOptimizerModelWorkbook)
        m_ModelWorkbook = ModelWorkbook
    End Sub

    Public Sub Reserved(ByVal p_Reserved As Integer)
    End Sub

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Each member reaches OptimizationSettings.Engine through a fresh cast on every call, so
    ''' nothing is cached here and later changes made elsewhere show up at once.
    ''' </summary>
    Public Property OptimizationEngine() As RiskOptimizerEngine
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.OptimizationEngine
        End Get
        Set(ByVal value As RiskOptimizerEngine)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.OptimizationEngine = value
        End Set
    End Property

    Public Property GACrossoverRate() As Double
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.GACrossoverRate
        End Get
        Set(ByVal value As Double)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.GACrossoverRate = value
        End Set
    End Property

    Public Property GAMutationRate() As Double
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.GAMutationRate
        End Get
        Set(ByVal value As Double)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.GAMutationRate = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only. In this wrapper the only member that turns the automatic mode on is
    ''' GAMutationRateSelectAuto. Whether assigning GAMutationRate turns it off is up to the engine
    ''' object, since the setter only forwards.
    ''' </summary>
    Public ReadOnly Property GAMutationRateIsAuto() As Boolean
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.GAMutationRateIsAuto
        End Get
    End Property

    Public Sub GAMutationRateSelectAuto()
        CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.GAMutationRateSelectAuto()
    End Sub

    Public Property GAPopulationSize() As Integer
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.GAPopulationSize
        End Get
        Set(ByVal value As Integer)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.GAPopulationSize = value
        End Set
    End Property

    ''' <summary>
    ''' Operators are selected and deselected one at a time. GAOperatorIsSelected reads the current
    ''' state back from the same engine object.
    ''' </summary>
    Public Sub GAOperatorSelect(ByVal p_Operator As RiskOptimizerOperator)
        CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.GAOperatorSelect(p_Operator)
    End Sub

    Public Sub GAOperatorDeselect(ByVal p_Operator As RiskOptimizerOperator)
        CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.GAOperatorDeselect(p_Operator)
    End Sub

    Public Function GAOperatorIsSelected(ByVal p_Operator As RiskOptimizerOperator) As Boolean
        Return CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.GAOperatorIsSelected(p_Operator)
    End Function

    ''' <summary>
    ''' SelectAll and SelectDefault change the whole operator set in one call on the engine object,
    ''' replacing any earlier one-at-a-time selections.
    ''' </summary>
    Public Sub GAOperatorsSelectAll()
        CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.GAOperatorsSelectAll()
    End Sub

    Public Sub GAOperatorsSelectDefault()
        CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).OptimizationSettings.Engine.GAOperatorsSelectDefault()
    End Sub

End Class

<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskOptimizerGoal

    ''' <summary>
    ''' Goal wrapper with the same read-through design: every property reads or writes the model's
    ''' Goal directly.
    ''' </summary>
    Private m_ModelWorkbook As RiskOptimizerModelWorkbook

    Friend Sub New(ByVal ModelWorkbook As RiskOptimizerModelWorkbook)
        m_ModelWorkbook = ModelWorkbook
    End Sub

    Public Sub Reserved(ByVal p_Reserved As Integer)
    End Sub

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Returns whatever Range the model holds; assigning stores the given Range object as it is.
    ''' </summary>
    Public Property CellToOptimize() As Microsoft.Office.Interop.Excel.Range
        Get
            Return CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).Goal.CellToOptimize
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Range)
            CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).Goal.CellToOptimize = value
        End Set
    End Property

    Public Property StatisticToOptimize() As RiskOptimizerStatistic
        Get
            Return CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).Goal.StatisticToOptimize
        End Get
        Set(ByVal value As RiskOptimizerStatistic)
            CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).Goal.StatisticToOptimize = value
        End Set
    End Property

    Public Property StatisticParameter() As Double
        Get
            Return CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).Goal.StatisticParameter
        End Get
        Set(ByVal value As Double)
            CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).Goal.StatisticParameter = value
        End Set
    End Property

    Public Property GoalType() As RiskOptimizerGoalType
        Get
            Return DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).Goal.GoalType
        End Get
        Set(ByVal value As RiskOptimizerGoalType)
            DirectCast(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).Goal.GoalType = value
        End Set
    End Property

    ''' <summary>
    ''' Forwarded regardless of GoalType; the wrapper does not check whether the current goal type
    ''' uses a target value.
    ''' </summary>
    Public Property TargetValue() As Double
        Get
            Return CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).Goal.TargetValue
        End Get
        Set(ByVal value As Double)
            CType(m_ModelWorkbook.InnerObject, Galvator.Risk.Main.OptModel).Goal.TargetValue = value
        End Set
    End Property

End Class

<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskOptimization

    ''' <summary>
    ''' Builds the manager and the GUI object once per RiskOptimization. Constructing the GUI runs
    ''' CheckXDKLicense, so that check runs each time this object is created.
    ''' </summary>
    Friend Sub New()

        m_OptimizationManager = New RiskOptimizerManager
        m_GUI = New RiskOptimizerGUI

    End Sub

    ''' <summary>
    ''' Set in the constructor and never replaced, so OptimizationManager and GUI return the same
    ''' instances for the life of this object.
    ''' </summary>
    Private m_OptimizationManager As RiskOptimizerManager
    Private m_GUI As RiskOptimizerGUI

    Public Sub Reserved(ByVal p_Reserved As Integer)
    End Sub

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public ReadOnly Property OptimizationManager() As RiskOptimizerManager
        Get
            Return m_OptimizationManager
        End Get
    End Property

    ''' <summary>
    ''' Starts a run through RISKOptimizer.Optimize with False as the last argument.
    ''' SolveConstraints makes the identical call with True, which is the only difference between
    ''' the two.
    ''' </summary>
    Public Sub Optimize(Optional ByVal AtEndShowOptionsToUser As Boolean = False, Optional ByVal StopRoutine As String = "", Optional ByVal AtEndGenerateOptimizationSummary As Boolean = False, Optional ByVal AtEndWriteLogOfAllTrials As Boolean = False, Optional ByVal AtEndWriteLogOfProgressSteps As Boolean = False, Optional ByVal SolutionToKeep As RiskOptimizerWhichSolution = RiskOptimizerWhichSolution.Best)

        RISKOptimizer.Optimize(AtEndShowOptionsToUser, StopRoutine, AtEndGenerateOptimizationSummary, AtEndWriteLogOfAllTrials, AtEndWriteLogOfProgressSteps, SolutionToKeep, False)

    End Sub

    ''' <summary>
    ''' Resolves the target workbook. Nothing means the active workbook, and when there is no active
    ''' workbook an InvalidOperationException is raised instead of passing Nothing on. The lookup
    ''' and the ApplyUserDefaults flag are handled by g_OptModelWorkbooks.Item.
    ''' </summary>
    Public Function ModelWorkbook( _
       Optional ByVal Wb As Microsoft.Office.Interop.Excel.Workbook = Nothing, _
       Optional ByVal ApplyUserDefaults As Boolean = False) As RiskOptimizerModelWorkbook

        If Wb Is Nothing Then
            If g_Context.ExcelApplication.ActiveWorkbook Is Nothing Then _
               Throw New System.InvalidOperationException("Excel has no active workbook.")
            Wb = g_Context.ExcelApplication.ActiveWorkbook
        End If
        Return g_OptModelWorkbooks.Item(Wb, ApplyUserDefaults)

    End Function

    ''' <summary>
    ''' Read and written directly on RISKOptimizer, not on this object, so the value is shared by
    ''' every RiskOptimization instance.
    ''' </summary>
    Public Property SuppressProgressWindowDuringAutomatedOptimizations() As Boolean
        Set(ByVal value As Boolean)
            RISKOptimizer.SuppressProgressWindowDuringAutomatedOptimizations = value
        End Set
        Get
            Return RISKOptimizer.SuppressProgressWindowDuringAutomatedOptimizations
        End Get
    End Property

    Public ReadOnly Property GUI() As RiskOptimizerGUI
        Get
            Return m_GUI
        End Get
    End Property

    ''' <summary>
    ''' Uses the same active-workbook defaulting and exception as ModelWorkbook.
    ''' </summary>
    Public Function WorkbookHasModel( _
   Optional ByVal Wb As Microsoft.Office.Interop.Excel.Workbook = Nothing) _
   As Boolean

        If Wb Is Nothing Then
            If g_Context.ExcelApplication.ActiveWorkbook Is Nothing Then _
               Throw New System.InvalidOperationException( _
               "Excel has no active workbook.")
            Wb = g_Context.ExcelApplication.ActiveWorkbook
        End If

        ' A workbook counts as having a model only when it has an optimizer model object and that
        ' model's HiddenSheet(False) returns something. AndAlso stops the second test from running
        ' on a Nothing model.
        Dim M As Galvator.Risk.Main.OptModelInWorkbook = g_Context.KnownWorkbooks.Item(Wb).OptimizerModel
        If M IsNot Nothing AndAlso M.HiddenSheet(False) IsNot Nothing Then
            Return True
        Else
            Return False
        End If

    End Function


    Public Sub ResetWorkbook()

        ' Saves the caller's DisplayAlerts value and restores that value after the command, rather
        ' than forcing True. A caller that had already turned alerts off therefore keeps them off.
        Dim SavedDisplayAlerts As Boolean = g_Context.DisplayAlerts
        g_Context.DisplayAlerts = False

        RISKOptimizer.ExecuteCommand("ResetWorkbook")

        g_Context.DisplayAlerts = SavedDisplayAlerts

    End Sub

    ''' <summary>
    ''' Same arguments and defaults as Optimize, but passes True as the final argument to
    ''' RISKOptimizer.Optimize.
    ''' </summary>
    Public Sub SolveConstraints(Optional ByVal AtEndShowOptionsToUser As Boolean = False, Optional ByVal StopRoutine As String = "", Optional ByVal AtEndGenerateOptimizationSummary As Boolean = False, Optional ByVal AtEndWriteLogOfAllTrials As Boolean = False, Optional ByVal AtEndWriteLogOfProgressSteps As Boolean = False, Optional ByVal SolutionToKeep As RiskOptimizerWhichSolution = RiskOptimizerWhichSolution.Best)
        RISKOptimizer.Optimize(AtEndShowOptionsToUser, StopRoutine, AtEndGenerateOptimizationSummary, AtEndWriteLogOfAllTrials, AtEndWriteLogOfProgressSteps, SolutionToKeep, True)
    End Sub
End Class

<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskOptimizerGUI

    ''' <summary>
    ''' Public constructor, unlike the Friend constructors above, so a client can create a GUI
    ''' object directly; CheckXDKLicense runs on every construction.
    ''' </summary>
    Public Sub New()
        CheckXDKLicense()
    End Sub

    Public Sub Reserved(ByVal p_Reserved As Integer)
    End Sub

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Opens a dialog by passing a command name to RISKOptimizer.ExecuteCommand. The string must
    ''' match a name that method accepts, because nothing is checked here.
    ''' </summary>
    Public Sub DisplayOptimizationSettingsDialog()

        RISKOptimizer.ExecuteCommand("Settings")

    End Sub

    ''' <summary>
    ''' Same pattern as the settings dialog, with the model definition command name.
    ''' </summary>
    Public Sub DisplayModelDialog()

        RISKOptimizer.ExecuteCommand("ModelDefinition")

    End Sub

End Class
