' Exposes the efficient-frontier runtime settings of a model workbook as read/write properties for
' .NET and COM callers. Nothing is stored here. Every getter and setter casts
' m_ModelWorkbook.InnerObject to Main.OptModel and reads or writes
' OptimizationSettings.EfficientFrontierRuntime. As a result, values always reflect the model at
' the moment of the call. The settings cover three stopping conditions, each with its own enable
' flag: trial count, time span and progress.
Option Strict On
Option Explicit On

Imports System
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core

<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class OptEFRuntimeSettings

   ''' <summary>
   ''' Keeps the workbook rather than the settings object and re-resolves the whole path on each
   ''' access.
   ''' </summary>
   Friend Sub New(ByVal ModelWorkbook As OptModelWorkbook)
      Me.m_ModelWorkbook = ModelWorkbook
   End Sub
   Private m_ModelWorkbook As OptModelWorkbook

   Public Overloads Sub Reserved(ByVal param8 As Integer)

   End Sub
   <ComVisible(False)> _
   Public Overrides Function GetHashCode() As Integer
      Return MyBase.GetHashCode()
   End Function
   <ComVisible(False)> _
   Public Overrides Function Equals(ByVal obj As Object) As Boolean
      Return MyBase.Equals(obj)
   End Function

   ''' <summary>
   ''' If InnerObject is not a Main.OptModel, CType throws InvalidCastException on every access.
   ''' Each enable flag is written independently of its values, so setting EFTimeSpan alone does not
   ''' switch its condition on here.
   ''' </summary>
   Public Property EFTrialCountStoppingConditionEnabled() As Boolean
      Get
         Return CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTrialCountStoppingConditionEnabled
      End Get
      Set(ByVal Value As Boolean)
         CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTrialCountStoppingConditionEnabled = Value
      End Set
   End Property
   Public Property EFTrialCountPerConstrainingValue() As Double
      Get
         Return CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTrialCountPerConstrainingValue
      End Get
      Set(ByVal Value As Double)
         CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTrialCountPerConstrainingValue = Value
      End Set
   End Property
   Public Property EFTimeSpanStoppingConditionEnabled() As Boolean
      Get
         Return CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled
      End Get
      Set(ByVal Value As Boolean)
         CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled = Value
      End Set
   End Property
   Public Property EFTimeSpan() As Double
      Get
         Return CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTimeSpan
      End Get
      Set(ByVal Value As Double)
         CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTimeSpan = Value
      End Set
   End Property
   ''' <summary>
   ''' The unit crosses by numeric cast between OptTimeSpanUnit and Main.OptimizerTimeSpanUnit, so
   ''' both enums need matching values.
   ''' </summary>
   Public Property EFTimeSpanUnit() As OptTimeSpanUnit
      Get
         Return CType(CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanUnit, OptTimeSpanUnit)
      End Get
      Set(ByVal Value As OptTimeSpanUnit)
         CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanUnit = CType(Value, Main.OptimizerTimeSpanUnit)
      End Set
   End Property
   Public Property EFProgressStoppingConditionEnabled() As Boolean
      Get
         Return CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressStoppingConditionEnabled
      End Get
      Set(ByVal Value As Boolean)
         CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressStoppingConditionEnabled = Value
      End Set
   End Property
   ''' <summary>
   ''' EFProgressMaxChange and EFProgressMaxChangeIsPercent are separate settings written
   ''' independently. Neither setter checks the range of its value.
   ''' </summary>
   Public Property EFProgressMaxChange() As Double
      Get
         Return CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressMaxChange
      End Get
      Set(ByVal Value As Double)
         CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressMaxChange = Value
      End Set
   End Property
   Public Property EFProgressMaxChangeIsPercent() As Boolean
      Get
         Return CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressMaxChangeIsPercent
      End Get
      Set(ByVal Value As Boolean)
         CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressMaxChangeIsPercent = Value
      End Set
   End Property
   ''' <summary>
   ''' Trial counts are Double here, like EFTrialCountPerConstrainingValue, and pass through without
   ''' rounding.
   ''' </summary>
   Public Property EFProgressTrialCount() As Double
      Get
         Return CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressTrialCount
      End Get
      Set(ByVal Value As Double)
         CType(Me.m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.EfficientFrontierRuntime.EFProgressTrialCount = Value
      End Set
   End Property

End Class
