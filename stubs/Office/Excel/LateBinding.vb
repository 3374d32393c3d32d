' Stand-in for the late binding Excel's COM objects get from C# "dynamic": members are found by name at run time.
Imports System.Dynamic
Imports System.Linq.Expressions
Imports Microsoft.VisualBasic.CompilerServices

Namespace Global.Microsoft.Office.Interop.Excel

    ' C# binds a dynamic call on a COM object through its IDispatch; these classes bind it themselves, so parameterized
    ' properties (Address(...), Offset(...)) and values typed object (Cells(1).Value2) resolve on the stand-in as well.
    Partial Public Class RangeClass
        Implements IDynamicMetaObjectProvider
        Public Function GetMetaObject(parameter As Expression) As DynamicMetaObject Implements IDynamicMetaObjectProvider.GetMetaObject
            Return New LateBoundMetaObject(parameter, Me)
        End Function
    End Class

    Partial Public Class WorksheetClass
        Implements IDynamicMetaObjectProvider
        Public Function GetMetaObject(parameter As Expression) As DynamicMetaObject Implements IDynamicMetaObjectProvider.GetMetaObject
            Return New LateBoundMetaObject(parameter, Me)
        End Function
    End Class

    ''' <summary>Calls made by name on a stand-in object, as Excel's dispatch interface takes them.</summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class LateBound
        Public Shared Function [Get](Target As Object, Name As String, Args As Object(), Names As String()) As Object
            Return NewLateBinding.LateGet(Target, Nothing, Name, Args, Names, Nothing, Nothing)
        End Function
        Public Shared Function [Set](Target As Object, Name As String, Args As Object()) As Object
            NewLateBinding.LateSet(Target, Nothing, Name, Args, Nothing, Nothing)
            Return Args(Args.Length - 1)
        End Function
        Public Shared Function IndexGet(Target As Object, Args As Object(), Names As String()) As Object
            Return NewLateBinding.LateIndexGet(Target, Args, Names)
        End Function
        Public Shared Function IndexSet(Target As Object, Args As Object(), Names As String()) As Object
            NewLateBinding.LateIndexSet(Target, Args, Names)
            Return Args(Args.Length - 1)
        End Function
    End Class

    Friend Class LateBoundMetaObject
        Inherits DynamicMetaObject

        Public Sub New(Expr As Expression, Value As Object)
            MyBase.New(Expr, BindingRestrictions.GetTypeRestriction(Expr, Value.GetType()), Value)
        End Sub

        Private Function CallHelper(Method As String, ParamArray Operands As Expression()) As DynamicMetaObject
            Dim all = New Expression() {Expressions.Expression.Convert(Expression, GetType(Object))}.Concat(Operands).ToArray()
            Return New DynamicMetaObject(Expressions.Expression.Call(GetType(LateBound).GetMethod(Method), all), Restrictions)
        End Function

        Private Shared Function Values(Args As IEnumerable(Of DynamicMetaObject)) As Expression
            Return Expressions.Expression.NewArrayInit(GetType(Object), Args.Select(Function(a) CType(Expressions.Expression.Convert(a.Expression, GetType(Object)), Expression)))
        End Function

        ' C# puts named arguments last; the late binder takes their names in the same order.
        Private Shared Function Names(Info As CallInfo) As Expression
            Return Expressions.Expression.Constant(If(Info.ArgumentNames.Count = 0, Nothing, Info.ArgumentNames.ToArray()), GetType(String()))
        End Function

        ' Only C# calls are taken here; Visual Basic's own late binder reaches these members itself (and is what the
        ' helpers above call, so taking its calls too would loop).
        Private Shared Function FromCSharp(Binder As DynamicMetaObjectBinder) As Boolean
            Return Binder.GetType().Namespace.StartsWith("Microsoft.CSharp", StringComparison.Ordinal)
        End Function

        Public Overrides Function BindGetMember(Binder As GetMemberBinder) As DynamicMetaObject
            If Not FromCSharp(Binder) Then Return MyBase.BindGetMember(Binder)
            Return CallHelper("Get", Expressions.Expression.Constant(Binder.Name), Values(New DynamicMetaObject() {}), Expressions.Expression.Constant(Nothing, GetType(String())))
        End Function

        Public Overrides Function BindSetMember(Binder As SetMemberBinder, Value As DynamicMetaObject) As DynamicMetaObject
            If Not FromCSharp(Binder) Then Return MyBase.BindSetMember(Binder, Value)
            Return CallHelper("Set", Expressions.Expression.Constant(Binder.Name), Values(New DynamicMetaObject() {Value}))
        End Function

        Public Overrides Function BindInvokeMember(Binder As InvokeMemberBinder, Args As DynamicMetaObject()) As DynamicMetaObject
            If Not FromCSharp(Binder) Then Return MyBase.BindInvokeMember(Binder, Args)
            Return CallHelper("Get", Expressions.Expression.Constant(Binder.Name), Values(Args), Names(Binder.CallInfo))
        End Function

        Public Overrides Function BindGetIndex(Binder As GetIndexBinder, Indexes As DynamicMetaObject()) As DynamicMetaObject
            If Not FromCSharp(Binder) Then Return MyBase.BindGetIndex(Binder, Indexes)
            Return CallHelper("IndexGet", Values(Indexes), Names(Binder.CallInfo))
        End Function

        Public Overrides Function BindSetIndex(Binder As SetIndexBinder, Indexes As DynamicMetaObject(), Value As DynamicMetaObject) As DynamicMetaObject
            If Not FromCSharp(Binder) Then Return MyBase.BindSetIndex(Binder, Indexes, Value)
            Return CallHelper("IndexSet", Values(Indexes.Concat(New DynamicMetaObject() {Value})), Names(Binder.CallInfo))
        End Function

    End Class

End Namespace
