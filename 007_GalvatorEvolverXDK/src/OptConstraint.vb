' Wraps one constraint held by the workbook model and forwards each property and method to
' m_InnerObject. OptConstraints creates and disposes these wrappers while keeping its list in step
' with the workbook. After Dispose, every member that calls CheckObject throws
' ObjectDisposedException instead of touching the dropped inner object. Enum values cross between
' the inner model's types and the public Opt enums by numeric cast. Value lists come back in one
' form for .NET callers and another for COM.
Option Strict On
Option Explicit On

Imports System
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core

<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Partial Public Class OptConstraint

   Friend Sub New(p_InnerObject As Main.OptConstraintInWorkbook)
      Me.m_InnerObject = p_InnerObject
   End Sub
    ''' <summary>
    ''' Called when the constraint has left the workbook's collection. Clearing m_InnerObject also
    ''' makes InnerObject return Nothing, so the reference match in OptConstraints can never pair
    ''' this wrapper with a live item again.
    ''' </summary>
    Friend Sub Dispose()
        m_Disposed = True
        m_InnerObject = Nothing
    End Sub
    ''' <summary>
    ''' Placed at the start of each forwarding member so a disposed wrapper fails with a named
    ''' ObjectDisposedException rather than a null reference.
    ''' </summary>
    Private Sub CheckObject()
        If Me.m_Disposed Then
            Throw New ObjectDisposedException("EvolverConstraint")
        End If
    End Sub
    Private m_Disposed As Boolean = False
    Friend ReadOnly Property InnerObject() As Main.OptConstraintInWorkbook
        Get
            Return Me.m_InnerObject
        End Get
    End Property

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
    ''' CType between enums maps by underlying number, so OptConstraintType must keep the same
    ''' numeric values as the inner model's constraint type.
    ''' </summary>
    Public ReadOnly Property ConstraintType() As OptConstraintType
        Get
            CheckObject()
            Return CType(m_InnerObject.ConstraintType, OptConstraintType)
        End Get
    End Property
    Public Property Description() As String
        Get
            CheckObject()
            Return Me.m_InnerObject.Description
        End Get
        Set(ByVal Value As String)
            CheckObject()
            Me.m_InnerObject.Description = Value
        End Set
    End Property
    Public Property Enabled() As Boolean
        Get
            CheckObject()
            Return Me.m_InnerObject.Enabled
        End Get
        Set(ByVal Value As Boolean)
            CheckObject()
            Me.m_InnerObject.Enabled = Value
        End Set
    End Property
    Public ReadOnly Property EntryMode() As OptConstraintEntryMode
        Get
            CheckObject()
            Return CType(Me.m_InnerObject.EntryMode, OptConstraintEntryMode)
        End Get
    End Property
    ''' <summary>
    ''' Formula and FormulaLocal both call FormulaToDisplay: here the second argument is False, in
    ''' FormulaLocal it is True. Only this default property lets the caller choose the first
    ''' argument, which FormulaLocal fixes at False.
    ''' </summary>
    Default Public ReadOnly Property Formula(ByVal OmitActiveSheetName As Boolean) As String
        Get
            CheckObject()
            Return Me.m_InnerObject.FormulaToDisplay(OmitActiveSheetName, False)
        End Get
    End Property
   Public ReadOnly Property FormulaLocal() As String
      Get
            CheckObject()
            Return Me.m_InnerObject.FormulaToDisplay(False, True)
        End Get
    End Property
    ''' <summary>
    ''' Returns True without calling CheckObject or reading m_InnerObject.
    ''' </summary>
    Public ReadOnly Property IsMetOnCurrentTrial() As Boolean
        Get
            Return True

        End Get
    End Property
   ''' <summary>
   ''' Both penalty properties fix the first argument at False and differ only in the second, the
   ''' same pairing used by Formula and FormulaLocal.
   ''' </summary>
   Public ReadOnly Property PenaltyFunctionFormula() As String
      Get
            CheckObject()
            Return Me.m_InnerObject.PenaltyFunctionFormulaToDisplay(False, False)
        End Get
    End Property
   Public ReadOnly Property PenaltyFunctionFormulaLocal() As String
      Get
            CheckObject()
            Return Me.m_InnerObject.PenaltyFunctionFormulaToDisplay(False, True)
        End Get
    End Property
    Public Property Precision() As Double
        Get
            CheckObject()
            Return Me.m_InnerObject.Precision
        End Get
        Set(ByVal Value As Double)
            CheckObject()
            Me.m_InnerObject.Precision = Value
        End Set
    End Property
    ''' <summary>
    ''' Switching precision to automatic and testing for it are separate calls, both forwarded
    ''' directly to the inner object.
    ''' </summary>
    Public Sub PrecisionSetToAutomatic()
        CheckObject()
        Me.m_InnerObject.PrecisionSetToAutomatic()
    End Sub
    Public Function PrecisionIsAutomatic() As Boolean
        CheckObject()
        Return Me.m_InnerObject.PrecisionIsAutomatic
    End Function
   Public ReadOnly Property SimpleEntry_LeftValue() As Double
      Get
            CheckObject()
            Return Me.m_InnerObject.SimpleEntry_LeftValue
        End Get
    End Property
   Public ReadOnly Property SimpleEntry_RightValue() As Double
      Get
            CheckObject()
            Return Me.m_InnerObject.SimpleEntry_RightValue
        End Get
    End Property
   ''' <summary>
   ''' Operators are cast by number into OptConstraintOperator, so both operator enums need matching
   ''' values.
   ''' </summary>
   Public ReadOnly Property SimpleEntry_LeftOperator() As OptConstraintOperator
      Get
            CheckObject()
            Return CType(Me.m_InnerObject.SimpleEntry_LeftOperator, OptConstraintOperator)
        End Get
    End Property
   Public ReadOnly Property SimpleEntry_RightOperator() As OptConstraintOperator
      Get
            CheckObject()
            Return CType(Me.m_InnerObject.SimpleEntry_RightOperator, OptConstraintOperator)
        End Get
    End Property
   Public ReadOnly Property SimpleEntry_ConstrainedRange() As Excel.Range
      Get
            CheckObject()
            Return Me.m_InnerObject.SimpleEntry_ConstrainedRange
      End Get
   End Property
   Public ReadOnly Property UseForEfficientFrontier() As Boolean
      Get
            CheckObject()
            Return Me.m_InnerObject.UseForEfficientFrontier
      End Get
   End Property
   Public ReadOnly Property EF_MinimumConstrainingValue() As Double
      Get
            CheckObject()
            Return Me.m_InnerObject.EF_MinimumConstrainingValue
      End Get
   End Property
   Public ReadOnly Property EF_MaximumConstrainingValue() As Double
      Get
            CheckObject()
            Return Me.m_InnerObject.EF_MaximumConstrainingValue
      End Get
   End Property
   Public ReadOnly Property EF_NumberOfConstrainingValuesBetweenMinAndMax() As Integer
      Get
            CheckObject()
            Return Me.m_InnerObject.EF_NumberOfConstrainingValuesBetweenMinAndMax
      End Get
   End Property
    ''' <summary>
    ''' Hidden from COM because a generic List cannot be exposed there; COM callers use
    ''' EF_ListOfConstrainingValues_GetArray instead.
    ''' </summary>
    <ComVisible(False)> _
   Public ReadOnly Property EF_ListOfConstrainingValues() As List(Of Double)
      Get
            CheckObject()
            Return Me.m_InnerObject.EF_ConstrainingValuesFromList
      End Get
   End Property
    ''' <summary>
    ''' Converts the list to an array and has ArrayUtil.ArrayChangeBaseIndex give it a lower bound
    ''' of g_BaseIndex, so COM callers index it like the collections. The result is marshalled as a
    ''' SAFEARRAY of doubles (VT_R8).
    ''' </summary>
    <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Function EF_ListOfConstrainingValues_GetArray() As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> Array
        CheckObject()
        Return ArrayUtil.ArrayChangeBaseIndex(Me.m_InnerObject.EF_ConstrainingValuesFromList.ToArray, GetType(Double), g_BaseIndex)
    End Function
    Public ReadOnly Property EF_ExcelRangeWithConstrainingValues() As Excel.Range
        Get
            CheckObject()
            Return Me.m_InnerObject.EF_ExcelRangeWithConstrainingValues
        End Get
    End Property

End Class
