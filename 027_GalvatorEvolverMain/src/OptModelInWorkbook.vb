Option Strict On
Option Explicit On

Imports Galvator.DT.XLUtil

''' <summary>
''' Model whose settings live in the workbook's hidden sheet "ev_HiddenInfo".
''' </summary>
Public Class OptModelInWorkbook
  Inherits OptModel

   Public Sub New(ByVal p_Context As EvolverContext, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
    MyBase.New(p_Context, p_Workbook)

    ' Assign hidden information, if present.
    '
    If XLWorksheet.Exists(p_Workbook, OptHiddenSheet.HIDDEN_SHEET_NAME) Then
      m_HiddenSheet = New OptHiddenSheet(Me, XLWorksheet.FromName(p_Workbook, OptHiddenSheet.HIDDEN_SHEET_NAME))
    End If

    ' Assign groups.
    '
    m_Goal = New OptGoalInWorkbook(Me)
    m_Settings = New OptOptimizationSettingsInWorkbook(Me)
    m_AdjustableCellGroups = New OptAdjustableCellGroupsInWorkbook(Me)
    m_Constraints = New OptConstraintsInWorkbook(Me)

    ' Consolidate data from older versions.
    '
    If m_HiddenSheet IsNot Nothing Then
      CType(m_Constraints, OptConstraintsInWorkbook).ConvertLeftHandOnlyIntoRightHandOnly()
    End If
  End Sub

  Public ReadOnly Property AdjustableCellGroupsInWorkbook() As OptAdjustableCellGroupsInWorkbook
    Get
      Return CType(m_AdjustableCellGroups, OptAdjustableCellGroupsInWorkbook)
    End Get
  End Property

  Public ReadOnly Property ConstraintsInWorkbook() As OptConstraintsInWorkbook
    Get
      Return CType(m_Constraints, OptConstraintsInWorkbook)
    End Get
  End Property

  ' Always act FULLY age/version neutral (never make changes that require changes in other classes)
  ' in order to make DEBUG mode operations possible. (The general framework is in place. For now
  ' do it only for a few top level Opt objects.) IAGNI.
  '
  Default Public ReadOnly Property HiddenSheet(ByVal p_MakeIfNotThere As Boolean) As OptHiddenSheet
    Get
      ' With p_MakeIfNotThere True (the default, and what m_ModelInWorkbook(True) passes), any
      ' read creates the sheet. Pass False to get Nothing instead when the sheet is absent.
      If p_MakeIfNotThere Then
        MakeHiddenSheetIfNotThere(OptimizerDefaultsType.User)
      End If
      Return m_HiddenSheet
    End Get
  End Property

  ''' <summary>
  ''' Checks for the sheet without creating it, unlike HiddenSheet.
  ''' </summary>
  Public ReadOnly Property HiddenSheetExists() As Boolean
    Get
      Return m_HiddenSheet IsNot Nothing
    End Get
  End Property

  Public Overrides Property AnalysisType() As OptimizerAnalysisType
    Get
      ' Uses the default argument, so reading AnalysisType creates the hidden sheet if needed.
      Return HiddenSheet(True).Model_AnalysisType
    End Get
    Set(Value As OptimizerAnalysisType)
      HiddenSheet(True).Model_AnalysisType = Value
    End Set
  End Property

  Public Property CurrentOptModel() As OptModelInMemory
    Get
      Return m_CurrentOptimizationModel
    End Get
    Set(ByVal Value As OptModelInMemory)
      m_CurrentOptimizationModel = Value
    End Set
  End Property

  Public Sub MakeHiddenSheetIfNotThere(p_DefaultsType As OptimizerDefaultsType)

    ' Repeated calls keep an existing sheet.
    If m_HiddenSheet Is Nothing Then
      m_HiddenSheet = New OptHiddenSheet(Me, ExcelWorkbook)
      SetToDefaults(p_DefaultsType)
    End If
  End Sub

  Public Sub DeleteHiddenSheet()
    If m_HiddenSheet IsNot Nothing Then
      XLWorksheet.DeleteSilently(m_HiddenSheet.ExcelWorksheet)
      ' Clearing the field makes the next HiddenSheet access build a new sheet.
      m_HiddenSheet = Nothing
    End If
  End Sub
End Class
