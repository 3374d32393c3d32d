Option Strict On
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.XLUtil

''' <summary>
''' Model backed by a workbook. Its settings live in the hidden worksheet "ro_HiddenInfo".
''' </summary>
Public Class OptModelInWorkbook
    Inherits OptModel

    Sub New(ByVal p_Context As RiskContext, ByVal p_Workbook As Workbook)
        MyBase.New(p_Context, p_Workbook)
        ' Only attaches a sheet that already exists. Construction alone never adds one; the
        ' first default HiddenSheet access does.
        If XLWorksheet.Exists(p_Workbook, "ro_HiddenInfo") Then
            m_HiddenSheet = New OptHiddenSheet(Me, XLWorksheet.FromName(p_Workbook, "ro_HiddenInfo"))
        End If

        ' The children only store Me. They reach the sheet later through HiddenSheet, so
        ' creating them here writes nothing.
        m_Goal = New OptGoalInWorkbook(Me)
        m_Settings = New OptOptimizationSettingsInWorkbook(Me)
        m_AdjustableCellGroups = New OptAdjustableCellGroupsInWorkbook(Me)
        m_Constraints = New OptConstraintsInWorkbook(Me)

        ' Cleanup for models
        '  that are TEMPORARILY using left-hand-only constraints.
        If Not m_HiddenSheet Is Nothing Then
            ' Runs only when the sheet already existed. A workbook without one is left
            ' unchanged by construction.
            CType(m_Constraints, OptConstraintsInWorkbook).ConvertLeftHandOnlyIntoRightHandOnly()
        End If
    End Sub

    Private m_HiddenSheet As OptHiddenSheet
    Public ReadOnly Property AdjustableCellGroupsInWorkbook As OptAdjustableCellGroupsInWorkbook
        Get
            Return CType(m_AdjustableCellGroups, OptAdjustableCellGroupsInWorkbook)
        End Get
    End Property

    Public ReadOnly Property ConstraintsInWorkbook As OptConstraintsInWorkbook
        Get
            Return CType(m_Constraints, OptConstraintsInWorkbook)
        End Get
    End Property

    ''' <summary>
    ''' With the default True, a missing sheet is created with user defaults. Pass False to look
    ''' without side effects; the result may then be Nothing.
    ''' </summary>
    Public ReadOnly Property HiddenSheet(Optional ByVal p_MakeIfNotThere As Boolean = True) As OptHiddenSheet
        Get
            If p_MakeIfNotThere Then
                MakeHiddenSheetIfNotThere(OptimizerDefaultsType.User)
            End If
            Return m_HiddenSheet
        End Get
    End Property

    Public ReadOnly Property HiddenSheetExists As Boolean
        Get
            ' Checks for the sheet without creating it, unlike HiddenSheet().
            Return Not (m_HiddenSheet Is Nothing)
        End Get
    End Property

    Public Overrides Property AnalysisType As OptimizerAnalysisType
        Get
            Return HiddenSheet.Model_AnalysisType
        End Get
        Set(ByVal value As OptimizerAnalysisType)
            HiddenSheet.Model_AnalysisType = value
        End Set
    End Property

    Private m_CurrentOptimizationModel As OptModelInMemory
    Public Property CurrentOptModel As OptModelInMemory
        Get
            Return m_CurrentOptimizationModel
        End Get
        Set(value As OptModelInMemory)
            m_CurrentOptimizationModel = value
        End Set
    End Property

    ''' <summary>
    ''' p_DefaultsType matters only when the sheet is created here. An existing sheet keeps its
    ''' values.
    ''' </summary>
    Public Sub MakeHiddenSheetIfNotThere(ByVal p_DefaultsType As OptimizerDefaultsType)
        If m_HiddenSheet Is Nothing Then
            ' Assigned before SetToDefaults. Any write made through HiddenSheet meanwhile
            ' finds the sheet and does not come back here.
            m_HiddenSheet = New OptHiddenSheet(Me, ExcelWorkbook)
            SetToDefaults(p_DefaultsType)
        End If
    End Sub

End Class

Public Class OptModelInMemory
    Inherits OptModel

    ''' <summary>
    ''' Shared by both constructors. Only the in-memory model gets an OptResults.
    ''' </summary>
    Private Sub SharedConstruction()
        m_Goal = New OptGoalInMemory(Me)
        m_Settings = New OptOptimizationSettingsInMemory(Me)
        m_AdjustableCellGroups = New OptAdjustableCellGroupsInMemory(Me)
        m_Constraints = New OptConstraintsInMemory(Me)
        m_Results = New OptResults(Me)
    End Sub

    ' Used for new models.
    Sub New(ByVal p_Context As RiskContext, ByVal p_Workbook As Workbook, ByVal p_SetToDefaults As Boolean, Optional ByVal p_DefaultsType As OptimizerDefaultsType = OptimizerDefaultsType.User)
        MyBase.New(p_Context, p_Workbook)
        SharedConstruction()

        If p_SetToDefaults Then
            SetToDefaults(p_DefaultsType)
        Else
            Throw New System.NotImplementedException()
        End If
    End Sub

    ' Used for copies of models
    Sub New(ByVal p_SourceModel As OptModelInWorkbook)
        ' No settings are copied from p_SourceModel here, and SetToDefaults is not applied.
        ' All children start with field defaults.
        MyBase.New(p_SourceModel.Context, p_SourceModel.ExcelWorkbook)
        SharedConstruction()
    End Sub

    ''' <summary>
    ''' Starts as Standard, whereas the workbook model reads its analysis type from the hidden
    ''' sheet.
    ''' </summary>
    Private m_AnalysisType As OptimizerAnalysisType = OptimizerAnalysisType.Standard
    Public Overrides Property AnalysisType As OptimizerAnalysisType
        Get
            Return m_AnalysisType
        End Get
        Set(ByVal value As OptimizerAnalysisType)
            m_AnalysisType = value
        End Set
    End Property

    Private m_Results As OptResults
    Public ReadOnly Property Results As OptResults
        Get
            Return m_Results
        End Get
    End Property
End Class
