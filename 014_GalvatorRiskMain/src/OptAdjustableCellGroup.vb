' Defines the common shape of a group of adjustable cell ranges within an optimization model, with
' derived classes supplying the group's settings and the base class handling the shared range
' collection. The group keeps its position in the model's group collection and pushes that index
' down to its ranges collection and to each range, so all three agree. A group counts as enabled
' when at least one of its ranges is enabled. Copying replaces this group's ranges with new ones
' built from another group's range settings.
Option Explicit On


Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop.Excel

Imports Galvator.DT.Core

Public MustInherit Class OptAdjustableCellGroup

    ''' <summary>
    ''' Derived constructors must assign these three fields, because the base constructor leaves
    ''' them unset.
    ''' </summary>
    Protected m_Model As OptModel
    Protected m_AdjustableCellRanges As OptAdjustableCellRanges
    Protected m_CollectionIndex As Integer

    Protected Sub New()
        'Just to set scope for the constructor.
    End Sub
    Public MustOverride Property SolvingMethod() As OptimizerSolvingMethod

    Public MustOverride Property Description() As String

    Public MustOverride Property NumTimeBlocks() As Integer

    Public MustOverride Property AllGroupsMustBeUsed() As Boolean

    Public MustOverride Property ConstraintRange() As Microsoft.Office.Interop.Excel.Range

    Public MustOverride Property GroupNameRange() As Microsoft.Office.Interop.Excel.Range

    Protected ReadOnly Property Model() As OptModel
        Get
            Model = m_Model
        End Get
    End Property
    Public ReadOnly Property AdjustableCellRanges() As OptAdjustableCellRanges
        Get
            AdjustableCellRanges = m_AdjustableCellRanges
        End Get
    End Property
    Public ReadOnly Property CollectionIndex() As Integer
        Get
            CollectionIndex = m_CollectionIndex
        End Get
    End Property

    ''' <summary>
    ''' True only for the Recipe and Budget methods; reads the overridden SolvingMethod each time,
    ''' so it follows later changes.
    ''' </summary>
    Public ReadOnly Property IsBudgetOrRecipe() As Boolean
        Get
            Return (SolvingMethod = OptimizerSolvingMethod.Recipe OrElse SolvingMethod = OptimizerSolvingMethod.Budget)
        End Get
    End Property
    ''' <summary>
    ''' Call this whenever the group moves in its collection, so the collection and every range
    ''' carry the same index as the group.
    ''' </summary>
    Friend Sub UpdateCollectionIndex(ByVal NewIndex As Integer)
        m_CollectionIndex = NewIndex
        m_AdjustableCellRanges.UpdateCollectionIndex(NewIndex)
        For Each acr As OptAdjustableCellRange In m_AdjustableCellRanges
            acr.UpdateGroupCollectionIndex(NewIndex)
        Next
    End Sub

    'Copy the ranges from the temp group into this group.  this group is presumed to be
    'in the model (having a valid index) and the range is not.
    Public Sub CopyAdjustableCellRangesFrom(ByVal p_Group As OptAdjustableCellGroup)

        Dim tempGroup = p_Group

        ' clear all the ranges
        Me.AdjustableCellRanges.RemoveAll()

        For Each acr As OptAdjustableCellRange In tempGroup.AdjustableCellRanges
            ' Add creates a fresh range owned by this group's collection, so the copy carries this
            ' group's index rather than the source's.
            With m_AdjustableCellRanges.Add(acr.AdjustableCells, _
                                     acr.MinValue, acr.MinRange, _
                                     acr.MaxValue, acr.MaxRange, _
                                     acr.IsInteger, _
                                     acr.ExcludeMinValue, _
                                     acr.ExcludeMaxValue, _
                                     acr.DiscreteStepSize)
                ' Enabled is not an Add argument, so it is copied separately onto the new range.
                .Enabled = acr.Enabled
            End With
        Next

        ' Only drops the local reference; the caller's group is untouched.
        tempGroup = Nothing

    End Sub

    Public ReadOnly Property Enabled() As Boolean
        Get
            ' An empty group has a count of zero, so it reports not enabled.
            Return (AdjustableCellRanges.CountEnabled > 0)
        End Get
    End Property
End Class
