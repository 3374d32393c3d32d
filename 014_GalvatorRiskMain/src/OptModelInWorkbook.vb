' A model whose settings live in a hidden worksheet named "ro_HiddenInfo". The constructor
' attaches that sheet only if it already exists. Otherwise HiddenSheet(), with its default
' argument, creates the sheet and applies user defaults on first use, and the workbook-backed
' components reach the sheet through that same call. DeleteHiddenSheet removes the sheet and
' clears the field, so the next such access starts over.
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Partial Public Class OptModelInWorkbook
    Inherits OptModel
    Sub New(p_Context As RiskContext, p_Workbook As Excel.Workbook)
        MyBase.New(p_Context, p_Workbook)

        If XLWorksheet.Exists(p_Workbook, "ro_HiddenInfo") Then _
             m_HiddenSheet = New OptHiddenSheet(Me, XLWorksheet.FromName(p_Workbook, "ro_HiddenInfo"))

        m_Goal = New OptGoalInWorkbook(Me)
        m_Settings = New OptOptimizationSettingsInWorkbook(Me)
        m_AdjustableCellGroups = New OptAdjustableCellGroupsInWorkbook(Me)
        m_Constraints = New OptConstraintsInWorkbook(Me)

        ' This tests the field rather than HiddenSheet(), so opening a workbook without the sheet
        ' does not create one; the conversion also has to come after m_Constraints is assigned.
        If m_HiddenSheet IsNot Nothing Then _
            DirectCast(m_Constraints, OptConstraintsInWorkbook).ConvertLeftHandOnlyIntoRightHandOnly()

    End Sub
    ReadOnly Property AdjustableCellGroupsInWorkbook As OptAdjustableCellGroupsInWorkbook
        Get
            Return DirectCast(m_AdjustableCellGroups, OptAdjustableCellGroupsInWorkbook)
        End Get
    End Property
    ReadOnly Property ConstraintsInWorkbook As OptConstraintsInWorkbook
        Get
            Return DirectCast(m_Constraints, OptConstraintsInWorkbook)
        End Get
    End Property

    ReadOnly Property HiddenSheet(Optional p_MakeIfNotThere As Boolean = True) As OptHiddenSheet
        Get
            If p_MakeIfNotThere Then MakeHiddenSheetIfNotThere(OptimizerDefaultsType.User)
            Return m_HiddenSheet
        End Get
    End Property
    ''' <summary>
    ''' The hidden sheet, as callers index the model with it: model(True) is HiddenSheet(True).
    ''' </summary>
    Default ReadOnly Property Item(p_MakeIfNotThere As Boolean) As OptHiddenSheet
        Get
            Return HiddenSheet(p_MakeIfNotThere)
        End Get
    End Property
    ReadOnly Property HiddenSheetExists As Boolean
        Get
            Return m_HiddenSheet IsNot Nothing
        End Get
    End Property

    Overrides Property AnalysisType As OptimizerAnalysisType
        Get
            Return Me.HiddenSheet.Model_AnalysisType
        End Get
        Set(value As OptimizerAnalysisType)
            Me.HiddenSheet.Model_AnalysisType = value
        End Set
    End Property
    Property CurrentOptModel As OptModelInMemory
        Get
            Return m_CurrentOptimizationModel
        End Get
        Set(value As OptModelInMemory)
            m_CurrentOptimizationModel = value
        End Set
    End Property

    Sub MakeHiddenSheetIfNotThere(p_DefaultsType As OptimizerDefaultsType)

        ' The field is assigned before SetToDefaults runs, so any HiddenSheet() call made while
        ' the defaults are written finds this sheet instead of creating another.
        If m_HiddenSheet Is Nothing Then
            m_HiddenSheet = New OptHiddenSheet(Me, ExcelWorkbook)
            SetToDefaults(p_DefaultsType)
        End If

    End Sub

    Sub DeleteHiddenSheet()

        If m_HiddenSheet IsNot Nothing Then
            XLWorksheet.DeleteSilently(m_HiddenSheet.ExcelWorksheet)
            ' Clearing the field makes HiddenSheetExists False and lets the next HiddenSheet()
            ' call build a new sheet with user defaults.
            m_HiddenSheet = Nothing
        End If

    End Sub

End Class
