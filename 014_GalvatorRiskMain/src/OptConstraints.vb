' Holds an ordered list of optimization constraints for a model as a read-only enumerable
' collection, with Add and Remove supplied by derived classes. RemoveAll and CopyFrom are built on
' those two abstract members, so any bookkeeping a derived class does in them also applies here.
' The efficient frontier helpers scan for constraints that are both enabled and marked for
' frontier use.
Imports System
Imports System.Collections.Generic
Imports Microsoft.Office.Interop
Public MustInherit Class OptConstraints
    Implements IReadOnlyCollection(Of OptConstraint)

    Private m_Model As OptModel
    ''' <summary>
    ''' Protected so that derived Add and Remove implementations can change the list that Count,
    ''' Item and enumeration read.
    ''' </summary>
    Protected m_Collection As List(Of OptConstraint)

    Public MustOverride Sub Add(ByVal p_Constraint As OptConstraint)

    Public MustOverride Sub Remove(ByVal index As Integer)

    Protected Sub New(ByVal p_Model As OptModel)

        m_Model = p_Model
        m_Collection = New List(Of OptConstraint)

    End Sub

    Public Function GetEnumerator() As IEnumerator(Of OptConstraint) Implements IEnumerable(Of OptConstraint).GetEnumerator
        Return m_Collection.GetEnumerator
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Collection.GetEnumerator
    End Function

    Private ReadOnly Property Count_IEnumerable() As Integer Implements IReadOnlyCollection(Of OptConstraint).Count
        Get
            Return m_Collection.Count
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Collection.Count
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal index As Integer) As OptConstraint
        Get
            Return m_Collection(index)
        End Get
    End Property

    ''' <summary>
    ''' Removes from the last index down through the derived Remove until Count reaches zero.
    ''' </summary>
    Public Sub RemoveAll()
        Do While Count > 0
            Remove(Count - 1)
        Loop
    End Sub

    ''' <summary>
    ''' Empties this collection first, then passes each source constraint to the derived Add in the
    ''' source's order.
    ''' </summary>
    Public Sub CopyFrom(ByVal p_Constraints As OptConstraints)

        RemoveAll()

        For Each Cons As OptConstraint In p_Constraints
            Add(Cons)
        Next

    End Sub


    ''' <summary>
    ''' Lets callers see whether there are zero, one or several enabled frontier constraints before
    ''' asking for one.
    ''' </summary>
    Public Function CountEfficientFrontierConstraints() As Integer

        Dim result As Integer

        For Each Constraint As OptConstraint In m_Collection
            If Constraint.Enabled AndAlso Constraint.UseForEfficientFrontier Then
                result += 1
            End If
        Next

        Return result
    End Function

    ' Must be called only AFTER the first check for EF constraint
    Public Function GetEfficientFrontierConstraint() As OptConstraint

        ' Returns the first enabled constraint marked for the efficient frontier in list order, or
        ' Nothing if there is none.
        Dim EF_Constraint As OptConstraint = Nothing

        For Each Constraint As OptConstraint In m_Collection
            If Constraint.Enabled AndAlso Constraint.UseForEfficientFrontier Then
                EF_Constraint = Constraint
                Exit For
            End If
        Next

        Return EF_Constraint
    End Function

End Class
