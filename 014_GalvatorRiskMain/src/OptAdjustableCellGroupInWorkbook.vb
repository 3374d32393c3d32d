' Exposes one adjustable cell group whose settings are held by the workbook model rather than in
' fields. Every property reads or writes the model's per-group Chromosomes accessors at the
' group's zero-based collection index plus one. The constructor wires the group to its model, its
' position and a workbook-backed range collection, and also hands that collection to the base
' class. Setters check that the group's current solving method fits the property before storing,
' so SolvingMethod has to be set before any method-specific property.
Imports Galvator.DT.Core


Partial Public Class OptAdjustableCellGroupInWorkbook : Inherits OptAdjustableCellGroup
    Private m_AdjustableCellRangesInWorkbook As OptAdjustableCellRangesInWorkbook
    Private m_ModelInWorkbook As OptModelInWorkbook

    ''' <summary>
    ''' Sets the base model field and the typed workbook field to the same object, so base-class
    ''' code and the overrides here reach one model.
    ''' </summary>
    Friend Sub New(p_ModelInWorkbook As OptModelInWorkbook, p_ColIndex As Integer)
        m_Model = p_ModelInWorkbook
        m_CollectionIndex = p_ColIndex
        m_ModelInWorkbook = p_ModelInWorkbook
        m_AdjustableCellRangesInWorkbook = New OptAdjustableCellRangesInWorkbook(p_ModelInWorkbook, Me, p_ColIndex)

        ' Publishes the same range collection through the base field, so code holding only the
        ' base type sees the workbook-backed ranges.
        m_AdjustableCellRanges = m_AdjustableCellRangesInWorkbook
    End Sub

    Public ReadOnly Property AdjustableCellRangesInWorkbook As OptAdjustableCellRangesInWorkbook
        Get
            ' Returns the base field, which the constructor set to the workbook range collection.
            Return m_AdjustableCellRanges
        End Get
    End Property

    Public Overrides Property SolvingMethod As OptimizerSolvingMethod
        Get
            ' The model's accessors are addressed one-based, so collection index 0 maps to slot 1.
            Return Me.m_ModelInWorkbook(True).Chromosomes_SolvingMethod(Me.m_CollectionIndex + 1)
        End Get
        Set(value As OptimizerSolvingMethod)
            Me.m_ModelInWorkbook(True).Chromosomes_SolvingMethod(Me.m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property Description As String
        Get
            Return Me.m_ModelInWorkbook(True).Chromosomes_Description(Me.m_CollectionIndex + 1)
        End Get
        Set(value As String)
            Me.m_ModelInWorkbook(True).Chromosomes_Description(Me.m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property NumTimeBlocks As Integer
        Get
            Return Me.m_ModelInWorkbook(True).Chromosomes_NumTimeBlocks(Me.m_CollectionIndex + 1)
        End Get
        Set(value As Integer)
            ' The method check runs before the range test, so a non-Schedule group throws
            ' PalException even for a valid count.
            If Me.SolvingMethod <> OptimizerSolvingMethod.Schedule Then Throw New PalException("Property should only be used with Schedule solving method.")
            ' 32767 is the largest Int16 value; for example 0 or 40000 throws, while 2, the
            ' default Add offers, passes.
            If value < 1 Or value > 32767 Then Throw New ArgumentOutOfRangeException("NumTimeBlocks must be between 1 and " & 32767)
            Me.m_ModelInWorkbook(True).Chromosomes_NumTimeBlocks(Me.m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property AllGroupsMustBeUsed As Boolean
        Get
            Return Me.m_ModelInWorkbook(True).Chromosomes_AllGroupsMustBeUsed(Me.m_CollectionIndex + 1)
        End Get
        Set(value As Boolean)
            If Me.SolvingMethod <> OptimizerSolvingMethod.Grouping Then Throw New PalException("Property should only be used with Grouping solving method.")
            Me.m_ModelInWorkbook(True).Chromosomes_AllGroupsMustBeUsed(Me.m_CollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property ConstraintRange As Microsoft.Office.Interop.Excel.Range
        Get
            Return Me.m_ModelInWorkbook(True).Chromosomes_ConstraintRange(Me.m_CollectionIndex + 1)
        End Get
        Set(value As Microsoft.Office.Interop.Excel.Range)
            If Me.SolvingMethod <> OptimizerSolvingMethod.Schedule And Me.SolvingMethod <> OptimizerSolvingMethod.Project Then Throw New PalException("Property should only be used with Project and Schedule solving methods.")
            ' Nothing skips every shape check and goes straight to the model.
            If value IsNot Nothing Then
                If value.Areas.Count > 1 Then Throw New ArgumentException("ConstraintRange must not be disjoint.")
                If Me.SolvingMethod = OptimizerSolvingMethod.Schedule Then
                    ' A Schedule table must be exactly three columns wide, e.g. A1:C10 passes and
                    ' A1:D10 throws; a Project table needs two or more columns.
                    If value.Columns.Count <> 3 Then Throw New ArgumentException("ConstraintRange must have 3 columns.")
                ElseIf Me.SolvingMethod = OptimizerSolvingMethod.Project Then
                    If value.Columns.Count < 2 Then Throw New ArgumentException("ConstraintRange must have at least 2 columns.")
                End If
            End If
            Me.m_ModelInWorkbook(True).Chromosomes_ConstraintRange_Set(Me.m_CollectionIndex + 1, value)
        End Set
    End Property

    Public Overrides Property GroupNameRange As Microsoft.Office.Interop.Excel.Range
        Get
            Return Me.m_ModelInWorkbook(True).Chromosomes_ConstraintRange(Me.m_CollectionIndex + 1)
        End Get
        Set(value As Microsoft.Office.Interop.Excel.Range)
            If Me.SolvingMethod <> OptimizerSolvingMethod.Grouping Then Throw New PalException("Property should only be used with Grouping solving method.")
            If value IsNot Nothing AndAlso value.Areas.Count > 1 Then Throw New ArgumentException("GroupNameRange must not be disjoint.")
            ' GroupNameRange reads and writes the same stored slot as ConstraintRange; the method
            ' checks in the two setters keep those uses on different kinds of group.
            Me.m_ModelInWorkbook(True).Chromosomes_ConstraintRange_Set(Me.m_CollectionIndex + 1, value)
        End Set
    End Property

End Class
