' Optimization model whose goal, settings, adjustable cell groups and constraints are in-memory
' objects rather than hidden-sheet wrappers, with results and run info held in fields. Both
' constructors call SharedConstruction after the base constructor, since each part receives Me.
' The constructor taking a workbook model copies only its context and workbook. No settings values
' are read from it here.
Option Strict On
Option Explicit On

Public Class OptModelInMemory
   Inherits OptModel

   Private m_EFRunInfo As OptEFRunInfo

   Private m_Results As OptResults

   Private Sub SharedConstruction(p_Context As EvolverContext)

     ' Assign sub-classes.
     '
     m_Goal = New OptGoalInMemory(Me)
     m_Settings = New OptOptimizationSettingsInMemory(Me)
     m_AdjustableCellGroups = New OptAdjustableCellGroupsInMemory(Me)
     m_Constraints = New OptConstraintsInMemory(Me)

     ' Assign results
     '
     m_Results = New OptResults(Me)
   End Sub

   ''' <summary>
   ''' Passing False for p_SetToDefaults throws NotImplementedException after the parts are built,
   ''' so callers must pass True.
   ''' </summary>
   Public Sub New(p_Context As EvolverContext, p_Workbook As Microsoft.Office.Interop.Excel.Workbook, p_SetToDefaults As Boolean, Optional p_DefaultsType As OptimizerDefaultsType = OptimizerDefaultsType.User)

     MyBase.New(p_Context, p_Workbook)
     ' The analysis type always starts at Standard and lives only in this object's field.
     m_AnalysisType = OptimizerAnalysisType.Standard

     SharedConstruction(p_Context)

     If p_SetToDefaults Then
       SetToDefaults(p_DefaultsType)
     Else
       Throw New NotImplementedException
     End If
   End Sub

   Public Sub New(p_SourceModel As OptModelInWorkbook)
     MyBase.New(p_SourceModel.Context, p_SourceModel.ExcelWorkbook)
     m_AnalysisType = OptimizerAnalysisType.Standard

     SharedConstruction(p_SourceModel.Context)
   End Sub

   ''' <summary>Specifies how (if at all) risk analysis simulations are being run.</summary>
   ''' <value>One-time setting, do not save with model.</value>
   Public Overrides Property AnalysisType() As OptimizerAnalysisType
     Get
       Return m_AnalysisType
     End Get
     Set(value As OptimizerAnalysisType)
       m_AnalysisType = value
     End Set
   End Property

   ''' <summary>
   ''' Results are created once in SharedConstruction and never replaced here.
   ''' </summary>
   Public ReadOnly Property Results() As OptResults
     Get
       Return m_Results
     End Get
   End Property

   Public Property EFRunInfo() As OptEFRunInfo
     Get
       Return m_EFRunInfo
     End Get
     Set(ByVal value As OptEFRunInfo)
       m_EFRunInfo = value
     End Set
   End Property
End Class
