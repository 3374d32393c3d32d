' Exposes the workbook's constraints as a live, indexable list of OptConstraint wrappers, with one
' add method per way of defining a constraint. Each read and each change first acts on
' m_InnerObject and then calls UpdateCollection. UpdateCollection rebuilds m_Constraints in the
' inner order, keeps wrappers for items that still exist and disposes the others. Public operator
' enums are cast by number to Main.OptimizerConstraintOperator before being passed on, and value
' lists arriving as .NET or COM arrays become List(Of Double). The add methods return nothing, so
' a new constraint is reached through Item or enumeration.
Option Strict On
Option Explicit On

Imports System

Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Partial Public Class OptConstraints
   Implements IEnumerable(Of OptConstraint)

    Friend Sub New(p_GroupsInWorkbook As Main.OptConstraintsInWorkbook)
        MyBase.New()
        Me.m_InnerObject = p_GroupsInWorkbook
        Me.m_Constraints = New Collection(Of OptConstraint)
   End Sub
    ''' <summary>
    ''' Example: wrappers P and Q cover constraints p and q, and AddHardInFormulaMode adds r. The
    ''' inner loop yields p, q, r, so P and Q are reused, a wrapper is made for r, and nothing is
    ''' disposed. Had q been removed instead, Q would stay in the copy and be disposed, and any
    ''' reference a caller kept to it would then throw ObjectDisposedException.
    ''' </summary>
    Private Sub UpdateCollection()
        Dim NewCollection As New Collection(Of OptConstraint)
        ' The removals below work on a copy: a For Each over the list handed out earlier may still be running.
        Me.m_Constraints = New Collection(Of OptConstraint)(Me.m_Constraints.ToList())
        Dim ConstraintInWorkbook As Main.OptConstraintInWorkbook
        Dim ConstraintWrapper As OptConstraint
        For Each ConstraintInWorkbook In Me.m_InnerObject
            ConstraintWrapper = Me.FindWrapperForItem(ConstraintInWorkbook)
            If ConstraintWrapper IsNot Nothing Then
                NewCollection.Add(ConstraintWrapper)
                ' Removing matched wrappers from the copy is what leaves only stale ones for the
                ' disposal loop below.
                Me.m_Constraints.Remove(ConstraintWrapper)
            Else
                NewCollection.Add(New OptConstraint(ConstraintInWorkbook))
            End If
        Next
        For Each StaleWrapper As OptConstraint In Me.m_Constraints
            StaleWrapper.Dispose()
        Next
        Me.m_Constraints = NewCollection
    End Sub

    ''' <summary>
    ''' Linear scan by reference identity. Returning Nothing for an item with no wrapper yet makes
    ''' UpdateCollection create one.
    ''' </summary>
    Private Function FindWrapperForItem(ByVal InnerItem As Main.OptConstraintInWorkbook) As OptConstraint
        Dim ConstraintWrapper As OptConstraint
        For Each ConstraintWrapper In Me.m_Constraints
            If Object.ReferenceEquals(ConstraintWrapper.InnerObject, InnerItem) Then
                Return ConstraintWrapper
            End If
        Next
        Return Nothing
    End Function
    Private m_Constraints As Collection(Of OptConstraint)

    Public Overloads Sub Reserved(ByVal param8 As Integer)

    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function
    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Each Count read walks the inner collection and refreshes, so a loop that tests Count on
    ''' every pass repeats that work each time.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Me.UpdateCollection()
            Return Me.m_Constraints.Count
        End Get
    End Property
    ''' <summary>
    ''' Enumeration runs over the collection instance current at this call. A refresh during the
    ''' loop swaps in a new collection, so the loop neither fails nor sees the change.
    ''' </summary>
    Private Function GetGenericEnumerator() As System.Collections.Generic.IEnumerator(Of OptConstraint) Implements System.Collections.Generic.IEnumerable(Of OptConstraint).GetEnumerator
        Me.UpdateCollection()
        Return Me.m_Constraints.GetEnumerator
    End Function
    Private Function GetNonGenericEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Me.UpdateCollection()
        Return Me.m_Constraints.GetEnumerator
    End Function
    <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Function GetEnumerator() As System.Collections.IEnumerator
        Me.UpdateCollection()
        Return Me.m_Constraints.GetEnumerator()
    End Function
    ''' <summary>
    ''' The caller's index minus g_BaseIndex gives the zero-based position. Out-of-range values
    ''' throw ArgumentOutOfRangeException after the refresh.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal p_Index As Integer) As OptConstraint
        Get
            Me.UpdateCollection()
            Return Me.m_Constraints.Item(p_Index - g_BaseIndex)
        End Get
    End Property
    ''' <summary>
    ''' The base-adjusted index goes to the inner Remove. The refresh then disposes the removed
    ''' constraint's wrapper, and later wrappers move down one position.
    ''' </summary>
    Public Overloads Sub Remove(ByVal index As Integer)
        index = index - g_BaseIndex
        Me.m_InnerObject.Remove(index)
        Me.UpdateCollection()
    End Sub

    ''' <summary>
    ''' The refresh that follows disposes every wrapper handed out so far.
    ''' </summary>
    Public Overloads Sub RemoveAll()
        Me.m_InnerObject.RemoveAll()
        Me.UpdateCollection()
    End Sub

    ''' <summary>
    ''' Arguments reach the inner model unchanged apart from the operator cast. This wrapper makes
    ''' no check on the minimum, maximum or count.
    ''' </summary>
    Public Sub AddForEfficientFrontier_ConstrainingValuesBetweenMinAndMax(ByVal ConstrainedCell As Excel.Range, ByVal p_Operator As OptConstraintOperator, _
                    ByVal EF_MinimumConstrainingValue As Double, _
                    ByVal EF_MaximumConstrainingValue As Double, _
                    ByVal EF_NumberOfConstrainingValuesBetweenMinAndMax As Integer, _
                    Optional ByVal Description As String = "", _
                    Optional ByVal PrecisionIsAutomatic As Boolean = True, _
                    Optional ByVal Precision As Double = 0)
        Me.m_InnerObject.AddForEfficientFrontier_ConstrainingValuesBetweenMinAndMax(ConstrainedCell, CType(p_Operator, Main.OptimizerConstraintOperator), EF_MinimumConstrainingValue, EF_MaximumConstrainingValue, EF_NumberOfConstrainingValuesBetweenMinAndMax, Description, PrecisionIsAutomatic, Precision)
        Me.UpdateCollection()
    End Sub

    ''' <summary>
    ''' Overload for .NET callers, hidden from COM. The array is copied into a new List(Of Double)
    ''' before the inner call, and a Nothing array throws ArgumentNullException from the List
    ''' constructor.
    ''' </summary>
    <ComVisible(False)> _
    Public Sub AddForEfficientFrontier_ConstrainingValuesListed(ByVal ConstrainedCell As Excel.Range, ByVal p_Operator As OptConstraintOperator, ByVal EF_ListOfConstrainingValues() As Double, Optional ByVal Description As String = "", Optional ByVal PrecisionIsAutomatic As Boolean = True, Optional ByVal Precision As Double = 0)
        Dim ConstrainingValues As New List(Of Double)(EF_ListOfConstrainingValues)
        Me.m_InnerObject.AddForEfficientFrontier_ConstrainingValuesListed(ConstrainedCell, CType(p_Operator, Main.OptimizerConstraintOperator), ConstrainingValues, Description, PrecisionIsAutomatic, Precision)
        Me.UpdateCollection()
    End Sub

    ''' <summary>
    ''' COM-facing overload taking a SAFEARRAY of doubles. The array is rebased to a lower bound of
    ''' 0 so that the CType to Double() and the List copy see an ordinary zero-based array. The
    ''' array is only read here.
    ''' </summary>
    <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub AddForEfficientFrontier_ConstrainingValuesListed(ByVal ConstrainedCell As Excel.Range, ByVal p_Operator As OptConstraintOperator, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef EF_ListOfConstrainingValues As System.Array, Optional ByVal Description As String = "", Optional ByVal PrecisionIsAutomatic As Boolean = True, Optional ByVal Precision As Double = 0)
        Dim ConstrainingValuesIn As Double() = CType(Galvator.DT.Core.ArrayUtil.ArrayChangeBaseIndex(EF_ListOfConstrainingValues, GetType(Double), 0), Double())
        Dim ConstrainingValues As New List(Of Double)(ConstrainingValuesIn)
        Me.m_InnerObject.AddForEfficientFrontier_ConstrainingValuesListed(ConstrainedCell, CType(p_Operator, Main.OptimizerConstraintOperator), ConstrainingValues, Description, PrecisionIsAutomatic, Precision)
        Me.UpdateCollection()
    End Sub

    ''' <summary>
    ''' Here the constraining values are supplied as an Excel range, passed through as is instead of
    ''' being copied into a list.
    ''' </summary>
    Public Sub AddForEfficientFrontier_ConstrainingValuesInExcelRange(ByVal ConstrainedCell As Excel.Range, ByVal p_Operator As OptConstraintOperator, ByVal EF_ExcelRangeWithConstrainingValues As Excel.Range, Optional ByVal Description As String = "", Optional ByVal PrecisionIsAutomatic As Boolean = True, Optional ByVal Precision As Double = 0)
        Me.m_InnerObject.AddForEfficientFrontier_ConstrainingValuesInExcelRange(ConstrainedCell, CType(p_Operator, Main.OptimizerConstraintOperator), EF_ExcelRangeWithConstrainingValues, Description, PrecisionIsAutomatic, Precision)
        Me.UpdateCollection()
   End Sub

   ''' <summary>
   ''' Hard adds carry PrecisionIsAutomatic and Precision. The soft adds below take a penalty
   ''' function formula instead and have no precision arguments.
   ''' </summary>
   Public Sub AddHardInFormulaMode(ByVal ConstraintFormula As String, Optional ByVal ConstraintFormulaIsLocal As Boolean = False, Optional ByVal Description As String = "", Optional ByVal PrecisionIsAutomatic As Boolean = True, Optional ByVal Precision As Double = 0)
        Me.m_InnerObject.AddHardInFormulaMode(ConstraintFormula, ConstraintFormulaIsLocal, Description, PrecisionIsAutomatic, Precision)
      Me.UpdateCollection()
   End Sub

   ''' <summary>
   ''' Two-sided simple form, in order: left value or cells, operator, constrained range, operator,
   ''' right value or cells. Both operators are cast by number.
   ''' </summary>
   Public Sub AddHardInSimpleMode(ByVal LeftValueOrCells As Object, ByVal LeftOperator As OptConstraintOperator, ByVal ConstrainedRange As Excel.Range, ByVal RightOperator As OptConstraintOperator, ByVal RightValueOrCells As Object, Optional ByVal Description As String = "", Optional ByVal PrecisionIsAutomatic As Boolean = True, Optional ByVal Precision As Double = 0)
      Me.m_InnerObject.AddHardInSimpleMode(LeftValueOrCells, CType(LeftOperator, Main.OptimizerConstraintOperator), ConstrainedRange, CType(RightOperator, Main.OptimizerConstraintOperator), RightValueOrCells, Description, PrecisionIsAutomatic, Precision)
      Me.UpdateCollection()
   End Sub

   ''' <summary>
   ''' One-sided form puts the constrained range first, followed by a single operator and value or
   ''' cells.
   ''' </summary>
   Public Sub AddHardInSimpleMode_OneSided(ByVal ConstrainedRange As Excel.Range, ByVal p_Operator As OptConstraintOperator, ByVal ConstrainingValueOrCells As Object, Optional ByVal Description As String = "", Optional ByVal PrecisionIsAutomatic As Boolean = True, Optional ByVal Precision As Double = 0)
      Me.m_InnerObject.AddHardInSimpleMode_OneSided(ConstrainedRange, CType(p_Operator, Main.OptimizerConstraintOperator), ConstrainingValueOrCells, Description, PrecisionIsAutomatic, Precision)
      Me.UpdateCollection()
   End Sub

   ''' <summary>
   ''' A soft constraint passes the penalty function formula, with its own local flag, alongside the
   ''' constraint formula.
   ''' </summary>
   Public Sub AddSoftInFormulaMode(ByVal ConstraintFormula As String, ByVal PenaltyFunctionFormula As String, Optional ByVal ConstraintFormulaIsLocal As Boolean = False, Optional ByVal PenaltyFunctionFormulaIsLocal As Boolean = False, Optional ByVal Description As String = "")
      Me.m_InnerObject.AddSoftInFormulaMode(ConstraintFormula, PenaltyFunctionFormula, ConstraintFormulaIsLocal, PenaltyFunctionFormulaIsLocal, Description)

      Me.UpdateCollection()
   End Sub

   Public Sub AddSoftInSimpleMode(ByVal LeftValueOrCells As Object, ByVal LeftOperator As OptConstraintOperator, ByVal ConstrainedRange As Excel.Range, ByVal RightOperator As OptConstraintOperator, ByVal RightValueOrCells As Object, ByVal PenaltyFunctionFormula As String, Optional ByVal PenaltyFunctionFormulaIsLocal As Boolean = False, Optional ByVal Description As String = "")
      Me.m_InnerObject.AddSoftInSimpleMode(LeftValueOrCells, CType(LeftOperator, Main.OptimizerConstraintOperator), ConstrainedRange, CType(RightOperator, Main.OptimizerConstraintOperator), RightValueOrCells, PenaltyFunctionFormula, PenaltyFunctionFormulaIsLocal, Description)
      Me.UpdateCollection()
   End Sub

   ''' <summary>
   ''' One-sided soft form: the constrained range comes first, a single operator and value bound it,
   ''' and the penalty formula follows.
   ''' </summary>
   Public Sub AddSoftInSimpleMode_OneSided(ByVal ConstrainedRange As Excel.Range, ByVal p_Operator As OptConstraintOperator, ByVal ConstrainingValueOrCells As Object, ByVal PenaltyFunctionFormula As String, Optional ByVal PenaltyFunctionFormulaIsLocal As Boolean = False, Optional ByVal Description As String = "")
      Me.m_InnerObject.AddSoftInSimpleMode_OneSided(ConstrainedRange, CType(p_Operator, Main.OptimizerConstraintOperator), ConstrainingValueOrCells, PenaltyFunctionFormula, PenaltyFunctionFormulaIsLocal, Description)
      Me.UpdateCollection()
   End Sub

End Class
