' An in-memory collection of optimizer constraints tied to an OptModelInMemory. It exposes the
' base class's m_Collection as a typed read-only collection. Each element stores its own
' zero-based position, so Add stamps new elements with the current count and Remove renumbers the
' ones that shift. The collection also switches constraints between standard and
' efficient-frontier use. It feeds enabled constraints' atomic information into a run context,
' then sizes the context's constraint array to match.
Imports System.Collections
Imports System.Collections.Generic

Public Class OptConstraintsInMemory
    Inherits OptConstraints
    Implements IReadOnlyCollection(Of OptConstraintInMemory)

    Private m_ModelInMemory As OptModelInMemory

    Public Sub New(p_Model As OptModelInMemory)
        MyBase.New(p_Model)
        m_ModelInMemory = p_Model
    End Sub

#Region "Methods"

#Region "Standard Collection Methods Modified"

    Private ReadOnly Property CountInMemory As Integer Implements IReadOnlyCollection(Of OptConstraintInMemory).Count
        Get
            Return m_Collection.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of OptConstraintInMemory) Implements IEnumerable(Of OptConstraintInMemory).GetEnumerator
        ' The Cast relies on every stored element being an OptConstraintInMemory, which Add below
        ' guarantees by always creating that type.
        Return m_Collection.Cast(Of OptConstraintInMemory).GetEnumerator
    End Function

    Default Public ReadOnly Property ItemInMemory(index As Integer) As OptConstraintInMemory
        Get
            Return m_Collection(index)
        End Get
    End Property

    ''' <summary>
    ''' The passed constraint is never stored itself. A new in-memory constraint at position Count
    ''' receives a copy of its definition.
    ''' </summary>
    Public Overrides Sub Add(p_Constraint As OptConstraint)
        Dim NewConstraint As OptConstraintInMemory = New OptConstraintInMemory(
                                                        p_Model:=m_ModelInMemory,
                                                        p_CollectionIndex:=m_Collection.Count)

        NewConstraint.CopyFromDefinition(p_Constraint)

        ' Internal flags are copied only when the source's exact runtime type is
        ' OptConstraintInWorkbook.
        If p_Constraint.GetType Is GetType(OptConstraintInWorkbook) Then
            NewConstraint.SetInternalFlags(p_Constraint)
        End If

        m_Collection.Add(NewConstraint)
    End Sub

    ''' <summary>
    ''' After removal every later element moves down one place and is renumbered. For example, with
    ''' four items, removing index 1 gives the former items 2 and 3 the indices 1 and 2.
    ''' </summary>
    Public Overrides Sub Remove(index As Integer)
        If index < 0 Or
            index > m_Collection.Count - 1 Then
            Throw New System.ArgumentOutOfRangeException("Index")
        Else
            m_Collection.RemoveAt(index)

            For i As Integer = index To m_Collection.Count - 1
                Me.ItemInMemory(i).UpdateCollectionIndex(i)
            Next i
        End If
    End Sub


#End Region

    ''' <summary>
    ''' Returns a factory-default constraint without inserting it. It carries the index it would
    ''' occupy if appended.
    ''' </summary>
    Public Function AddNewConstraint() As OptConstraintInMemory
        Dim NewConstraint As OptConstraintInMemory
        NewConstraint = New OptConstraintInMemory(m_ModelInMemory, m_Collection.Count)
        NewConstraint.ResetToFactoryDefaults()
        Return NewConstraint
    End Function

    ''' <summary>
    ''' Constraints with defined EF settings are marked for the frontier when switching to it. Any
    ''' other constraint currently flagged, in either direction, is turned back into a standard one:
    ''' the left operator is cleared, and a right bound of "&lt;= 0" is supplied if none exists.
    ''' </summary>
    Public Sub SwitchEFStandard(p_SwitchToEfficientFrontier As Boolean)
        For Each c As OptConstraintInMemory In m_Collection
            If p_SwitchToEfficientFrontier And c.EF_SettingsHaveBeenDefined Then
                c.UseForEfficientFrontier = True
            Else
                If c.UseForEfficientFrontier = True Then

                    With c

                        .SimpleEntry_LeftOperator = OptimizerConstraintOperator.None
                        If .SimpleEntry_RightOperator = OptimizerConstraintOperator.None Then
                            .SimpleEntry_RightOperator = OptimizerConstraintOperator.LessOrEqual
                            .SimpleEntry_RightValueOrRange_Set(0)
                        End If

                        .UseForEfficientFrontier = False

                    End With
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Set up for "Simple" and "Efficient Frontier" Entry Modes.
    ''' </summary>
    Public Sub StoreAtomicConstraintInformation(p_Context As Galvator.Risk.Main.RiskContext)
        ' Nothing happens for an empty collection, and the context's array is then left untouched.
        ' Only enabled constraints contribute, and under efficient-frontier analysis those flagged
        ' for the frontier are skipped.
        If Count <> 0 Then
            For Each c In Me
                If c.Enabled = True Then
                    If m_ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                        If Not c.UseForEfficientFrontier Then
                            c.StoreAtomicConstraintInformation(p_Context)
                        End If
                    Else
                        c.StoreAtomicConstraintInformation(p_Context)
                    End If
                End If
            Next

            'initialize storage array of constraints
            If p_Context.OptRunInfo.AtomicConstraintObjects.Count() = 0 Then
                ' The array matches the number of atomic objects gathered, so 3 objects give
                ' indices 0 to 2. With none it becomes Nothing.
                p_Context.OptRunInfo.constraintArray = Nothing
            Else
                ReDim p_Context.OptRunInfo.constraintArray(0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count() - 1)
            End If
        End If
    End Sub
#End Region


End Class
