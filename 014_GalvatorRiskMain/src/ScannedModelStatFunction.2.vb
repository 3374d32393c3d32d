Imports Galvator.Risk.Main.FunctionUtilities
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting
Imports Galvator.DT.Native
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.ParseExcelFormula.ParsedExcelFormula

''' <summary>
''' Wraps a statistic function found by the native scan. The first three constructors fix the
''' category from the native item's type, and the last takes it from the caller.
''' </summary>
Public Class ScannedModelStatFunction
    Inherits ModelStatFunction

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_NativeItem As StatisticFunc)
        ' The cell is resolved inside the base constructor call, before m_NativeItem is
        ' assigned.
        MyBase.New(p_Context, StatFunctionCategory.SimResult, DT.XLUtil.XLRange.FromFullyQualifiedString(p_NativeItem.Cell.FullyQualifiedAddress, p_Context.ExcelApplication))
        m_NativeItem = p_NativeItem
    End Sub

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_NativeItem As SixSigmaFunc)
        MyBase.New(p_Context, StatFunctionCategory.SixSigma, DT.XLUtil.XLRange.FromFullyQualifiedString(p_NativeItem.Cell.FullyQualifiedAddress, p_Context.ExcelApplication))
        m_NativeItem = p_NativeItem
    End Sub

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_NativeItem As TheoStatisticFunc)
        MyBase.New(p_Context, StatFunctionCategory.Theoretical, DT.XLUtil.XLRange.FromFullyQualifiedString(p_NativeItem.Cell.FullyQualifiedAddress, p_Context.ExcelApplication))
        m_NativeItem = p_NativeItem
    End Sub

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Category As StatFunctionCategory, ByVal p_NativeItem As CellRefFunc)
        MyBase.New(p_Context, p_Category, DT.XLUtil.XLRange.FromFullyQualifiedString(p_NativeItem.Cell.FullyQualifiedAddress, p_Context.ExcelApplication))
        m_NativeItem = p_NativeItem
    End Sub

    Public Overrides ReadOnly Property FormulaSegment As TextSegment
        Get
            Return New DT.XLUtil.TextSegment(m_NativeItem.LocationInFormula.Start, m_NativeItem.LocationInFormula.Length)
        End Get
    End Property

    Public Overrides ReadOnly Property LocalFunction As String
        Get
            Return m_NativeItem.FormulaLocal
        End Get
    End Property

    Public Overrides ReadOnly Property ExcelCellAddressDisplayText(ByVal p_Qualification As ExcelCellAddressQualification) As String
        Get
            Return Me.Context.ModelScan.NativeCellAddressDisplayText(m_NativeItem.Cell, p_Qualification)
        End Get
    End Property

    Public Overrides ReadOnly Property TargetName(Optional ByVal p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
        Get

            ' The native name is copied on first use. Blank substitution and "..." are applied
            ' to a local copy, so the stored name stays raw.
            If (m_TargetName Is Nothing) Then
                m_TargetName = m_NativeItem.Name
            End If

            Dim name_ As String = m_TargetName

            If (p_ReplaceBlankNamesWithCellAddress AndAlso String.IsNullOrWhiteSpace(name_)) Then
                Dim ref_cell As String = Me.TargetCellAddressDisplayText(ExcelCellAddressQualification.Cell)
                If (Not ref_cell Is Nothing) Then
                    name_ = GetResourceString(Me.Context, "BlankNameFormat", ref_cell, Nothing, Nothing, Nothing)
                End If
            End If

            If (Me.TargetIsMultiple AndAlso Not (name_ Is Nothing)) Then
                name_ = name_ & "..."
            End If

            Return name_

        End Get
    End Property

    Public Overrides ReadOnly Property TargetCell As Microsoft.Office.Interop.Excel.Range
        Get

            ' The target is found by its type and index in the matching native scan list, and
            ' the resolved range is kept.
            If (m_TargetCell Is Nothing) Then
                Dim cell_ As DT.Simulation.Excel.Cell
                With m_NativeItem
                    Select Case .TargetType
                        Case SampleDataType.Input
                            cell_ = Me.Context.ModelScan.NativeScan.Inputs(.TargetIndex).Cell
                        Case SampleDataType.Output
                            cell_ = Me.Context.ModelScan.NativeScan.Outputs(.TargetIndex).Cell
                        Case SampleDataType.CellRefFunc
                            cell_ = Me.Context.ModelScan.NativeScan.CellRefFuncTargets(.TargetIndex).Cell
                        Case Else
                            ' Unknown target types return Nothing without caching, so the
                            ' lookup repeats on every call.
                            Return Nothing
                    End Select
                End With
                Me.m_TargetCell = DT.XLUtil.XLRange.FromFullyQualifiedString(cell_.FullyQualifiedAddress, Me.Context.ExcelApplication)
                Return Me.m_TargetCell
            End If

            Return Me.m_TargetCell

        End Get
    End Property

    Public Overrides ReadOnly Property TargetIsMultiple As Boolean
        Get
            ' More than one target index marks the function as multi-target, which adds "..."
            ' to its name.
            Return m_NativeItem.TargetIndices.Length > 1
        End Get
    End Property

    Protected Overrides ReadOnly Property RiskFunction As DT.ParseExcelFormula.ParsedExcelFormula.RiskFunction
        Get
            Return m_NativeItem.ParsedFormulaLocal.RiskFunctions(0)
        End Get
    End Property

    Private m_NativeItem As CellRefFunc

End Class
