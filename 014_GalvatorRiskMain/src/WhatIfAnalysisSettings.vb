Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI

''' ----------------------------------------------------------------------------
''' Class:    WhatIfAnalysisSettings
''' 
''' <summary>
'''    Summarises <see cref="WhatIfAnalysisSettings">WhatIfAnalysisSettings</see> arguments
'''    passed to Top Rank.
''' </summary>
''' ----------------------------------------------------------------------------
Partial Public Class WhatIfAnalysisSettings
   Implements ICloneable
   Private m_StepsPerInput, m_MinChange, m_MaxChange As FlexibleValue
   Private m_Context As RiskContext

#Region "Constants"
   Private Const LEGACY_XLNAME_PREFIX As String = "TopRank"

   Private Const DEFAULTS_REGISTRY_KEY_NAME = "What-If Analysis"
   Private Const NAME_RANGE_TYPE As String = LEGACY_XLNAME_PREFIX & "DefaultRangeType"
   Private Const NAME_DISTRIBUTION_TYPE As String = LEGACY_XLNAME_PREFIX & "DefaultDistForRange"
   Private Const NAME_MIN_CHANGE As String = LEGACY_XLNAME_PREFIX & "DefaultMinChange"
   Private Const NAME_MAX_CHANGE As String = LEGACY_XLNAME_PREFIX & "DefaultMaxChange"
   Private Const NAME_STEPS_PER_INPUT As String = LEGACY_XLNAME_PREFIX & "DefaultStepsPerInput"
   Private Const NAME_MULTI_STEPS_PER_INPUT As String = LEGACY_XLNAME_PREFIX & "DefaultMultiStepsPerInput"
   Private Const NAME_MULTI_GROUP_SIZE As String = LEGACY_XLNAME_PREFIX & "DefaultMultiGroupSize"
   Private Const NAME_NUM_RUNS As String = LEGACY_XLNAME_PREFIX & "NumberOfRuns"
   Private Const NAME_PAUSE_ON_OUTPUT_ERRORS As String = LEGACY_XLNAME_PREFIX & "PauseOnError"
   Private Const NAME_SHOW_EXCEL_RECALCULATIONS As String = LEGACY_XLNAME_PREFIX & "UpdateDisplay"
   Private Const NAME_PERFORM_PRECEDENT_SCAN_AT_START As String = LEGACY_XLNAME_PREFIX & "PerformPrecedentScanAtStart"
   Private Const NAME_PERFORM_PRECEDENT_SCAN_ADD_OUTPUT As String = LEGACY_XLNAME_PREFIX & "PerformPrecedentScanAddOutput"
   Private Const NAME_PRECEDENT_SCAN_TYPE As String = LEGACY_XLNAME_PREFIX & "PrecedentScanType"

   Private Const NAME_SHOW_PROGRESS_WINDOW As String = "ShowProgressWindow"
   Private Const NAME_SHOW_STATUS_DIALOG_BEFORE_RUNNING As String = "ShowStatusDialogBeforeRunning"

   Private Const DEFAULT_SHOW_PROGRESS_WINDOW As Boolean = True
   Private Const DEFAULT_SHOW_STATUS_DIALOG_BEFORE_RUNNING As Boolean = True

   Private Const DEFAULT_RANGE_TYPE As RiskVaryRangeType = RiskVaryRangeType.RelativeDifference
   Private Const DEFAULT_DISTRIBUTION_TYPE As RiskVaryDistributionType = RiskVaryDistributionType.Uniform
   Private Const DEFAULT_MIN_CHANGE As Double = -0.1
   Private Const DEFAULT_MAX_CHANGE As Double = 0.1
   Private Const DEFAULT_STEPS_PER_INPUT As Integer = 5
   Private Const DEFAULT_MULTI_STEPS_PER_INPUT As Integer = 2
   Private Const DEFAULT_MULTI_GROUP_SIZE As Integer = 2
   Private Const DEFAULT_NUM_RUNS As Integer = 1
   Private Const DEFAULT_PAUSE_ON_OUTPUT_ERRORS As Boolean = False
   Private Const DEFAULT_SHOW_EXCEL_RECALCULATIONS As Boolean = False
   Private Const DEFAULT_PERFORM_PRECEDENT_SCAN_AT_START As Boolean = True
   Private Const DEFAULT_PERFORM_PRECEDENT_SCAN_ADD_OUTPUT As Boolean = False
   Private Const DEFAULT_PRECEDENT_SCAN_TYPE As PrecedentScanType = PrecedentScanType.ScanSingleCellValues

   Public Const MIN_STEPS_PER_INPUT As Integer = 2
   Public Const MAX_STEPS_PER_INPUT As Integer = Short.MaxValue
   Public Const MIN_MULTI_STEPS_PER_INPUT As Integer = 2
   Public Const MAX_MULTI_STEPS_PER_INPUT As Integer = Short.MaxValue
   Public Const AUTO_MULTI_GROUP_SIZE As Integer = -1
   Public Const MIN_MULTI_GROUP_SIZE As Integer = 2
   Public Const MAX_MULTI_GROUP_SIZE As Integer = Short.MaxValue
#End Region

#Region "Fields"
   Private m_DefaultsRegistryPath As String

   Private m_ReportSettings As WhatIfAnalysisReportSettings

   Private m_ChangedFromDefaultsOrUsedInSimulation As Boolean

   Private m_RangeType As RiskVaryRangeType
   Private m_DistributionType As RiskVaryDistributionType
   Private m_MultiStepsPerInput As Integer
   Private m_MultiGroupSize As Integer
   Private m_NumRuns As Integer
   Private m_PauseOnOutputErrors As Boolean
   Private m_ShowExcelRecalculations As Boolean
   Private m_PerformPrecedentScanAtStart As Boolean
   Private m_PerformPrecedentScanAddOutput As Boolean
   Private m_PrecedentScanType As PrecedentScanType

   Private m_ShowProgressWindow As Boolean
   Private m_ShowStatusDialogBeforeRunning As Boolean
#End Region

#Region "Construction"
   Public Sub New(
         ByVal p_Context As RiskContext,
         Optional p_UseInternalDefaults As Boolean = False)

      MyBase.New()

      m_Context = p_Context
      m_DefaultsRegistryPath = p_Context.SettingDefaults.RegistryPersistencePath(False) &
                               "\" & DEFAULTS_REGISTRY_KEY_NAME

      Me.m_ReportSettings = New WhatIfAnalysisReportSettings(p_Context, p_UseInternalDefaults)

      'Read defaults settings from internal defaults or from HKEY_CURRENT_USER registry. 
      Dim l_Store As PersistenceStore
      If p_UseInternalDefaults Then
         l_Store = New PersistenceStore(PersistenceStore.StorageLocation.InternalDefaults, Nothing)
      Else
         l_Store = New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
      End If

      ReadProperties(l_Store)
   End Sub

   Public Sub New(
         ByVal p_Context As RiskContext,
         ByVal p_Workbook As Excel.Workbook)

      MyBase.New()

      m_Context = p_Context
      m_DefaultsRegistryPath = p_Context.SettingDefaults.RegistryPersistencePath(False) &
                               "\" & DEFAULTS_REGISTRY_KEY_NAME

      'Read settings from workbook names.
      ReadFromWorkbook(p_Workbook)

      Me.m_ReportSettings = New WhatIfAnalysisReportSettings(p_Context, p_Workbook)
   End Sub

#End Region

#Region "Save/Read To/From Workbook"
   Public Sub SaveAsDefaults()

      'Write as settings to HKEY_CURRENT_USER registry.
      Dim l_Store As New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)

      WriteProperties(l_Store)

      Me.ReportSettings.SaveAsDefaults()

   End Sub

   Public Sub SaveToWorkbook(
         ByVal p_Workbook As Excel.Workbook,
         ByVal p_OnlySaveIfChangedFromDefaultsOrUsedInSimulation As Boolean)
      If p_Workbook Is Nothing Then
         Throw New ArgumentNullException("Workbook")
      End If
      If p_OnlySaveIfChangedFromDefaultsOrUsedInSimulation AndAlso
         (Not Me.m_ChangedFromDefaultsOrUsedInSimulation) Then
         Exit Sub
      End If

      Dim l_Store As New AddinPersistenceStore(CType(m_Context, AddinContext), p_Workbook, "") With {.NameSeparator = ""}
      WriteProperties(l_Store)

      Me.ReportSettings?.SaveToWorkbook(p_Workbook)

   End Sub

   Public Sub ReadFromWorkbook(
         ByVal p_Workbook As Excel.Workbook)

      If p_Workbook Is Nothing Then
         Throw New ArgumentNullException("Workbook")
      End If

      Dim l_Store As New AddinPersistenceStore(CType(m_Context, AddinContext), p_Workbook, "") With {.NameSeparator = ""}
      ReadProperties(l_Store)

      Me.ReportSettings?.ReadFromWorkbook(p_Workbook)

   End Sub

   Private Sub ReadProperties(ByVal p_Store As PersistenceStore)

      'Read from registry or xlnames and set into members.
      m_MultiStepsPerInput = ReadValue(p_Store, NAME_MULTI_STEPS_PER_INPUT, DEFAULT_MULTI_STEPS_PER_INPUT)
      m_MultiGroupSize = ReadValue(p_Store, NAME_MULTI_GROUP_SIZE, DEFAULT_MULTI_GROUP_SIZE)

      m_NumRuns = ReadValue(p_Store, NAME_NUM_RUNS, DEFAULT_NUM_RUNS)

      m_PauseOnOutputErrors = ReadValue(p_Store, NAME_PAUSE_ON_OUTPUT_ERRORS, DEFAULT_PAUSE_ON_OUTPUT_ERRORS)
      m_ShowExcelRecalculations = ReadValue(p_Store, NAME_SHOW_EXCEL_RECALCULATIONS, DEFAULT_SHOW_EXCEL_RECALCULATIONS)

      m_PerformPrecedentScanAtStart = ReadValue(p_Store,
                                                NAME_PERFORM_PRECEDENT_SCAN_AT_START,
                                                DEFAULT_PERFORM_PRECEDENT_SCAN_AT_START)
      m_PerformPrecedentScanAddOutput = ReadValue(p_Store,
                                                  NAME_PERFORM_PRECEDENT_SCAN_ADD_OUTPUT,
                                                  DEFAULT_PERFORM_PRECEDENT_SCAN_ADD_OUTPUT)

      m_ShowProgressWindow = ReadValue(p_Store,
                                       NAME_SHOW_PROGRESS_WINDOW,
                                       DEFAULT_SHOW_PROGRESS_WINDOW)
      m_ShowStatusDialogBeforeRunning = ReadValue(p_Store,
                                                  NAME_SHOW_STATUS_DIALOG_BEFORE_RUNNING,
                                                  DEFAULT_SHOW_STATUS_DIALOG_BEFORE_RUNNING)

      'Range type (legacy name is Tornado Default Input Range)
      m_RangeType = ReadEnum(p_Store,
                             NAME_RANGE_TYPE,
                             DEFAULT_RANGE_TYPE)
      m_DistributionType = ReadEnum(p_Store,
                                    NAME_DISTRIBUTION_TYPE,
                                    DEFAULT_DISTRIBUTION_TYPE)
      m_PrecedentScanType = ReadEnum(p_Store,
                                     NAME_PRECEDENT_SCAN_TYPE,
                                     DEFAULT_PRECEDENT_SCAN_TYPE)

      Dim l_IsRelativeDifference As Boolean = (Me.m_RangeType = RiskVaryRangeType.RelativeDifference)
      m_MinChange = ReadFlexibleValue(p_Store,
                                      NAME_MIN_CHANGE,
                                      New FlexibleValue(m_Context, DEFAULT_MIN_CHANGE, l_IsRelativeDifference, Nothing),
                                      Not l_IsRelativeDifference)  'read percentages as percent (i.e. + 10 percent = 10)
      m_MaxChange = ReadFlexibleValue(p_Store,
                                      NAME_MAX_CHANGE,
                                      New FlexibleValue(m_Context, DEFAULT_MAX_CHANGE, l_IsRelativeDifference, Nothing),
                                      Not l_IsRelativeDifference)
      m_StepsPerInput = ReadFlexibleValue(p_Store,
                                          NAME_STEPS_PER_INPUT,
                                          New FlexibleValue(m_Context, DEFAULT_STEPS_PER_INPUT, False, Nothing))

   End Sub

   Private Sub WriteProperties(ByVal p_Store As PersistenceStore)

      'Write into registry or xlnames from members.

      WriteValue(p_Store, NAME_MULTI_STEPS_PER_INPUT, m_MultiStepsPerInput)
      WriteValue(p_Store, NAME_MULTI_GROUP_SIZE, m_MultiGroupSize)

      WriteValue(p_Store, NAME_NUM_RUNS, m_NumRuns)

      WriteValue(p_Store, NAME_PAUSE_ON_OUTPUT_ERRORS, m_PauseOnOutputErrors)
      WriteValue(p_Store, NAME_SHOW_EXCEL_RECALCULATIONS, m_ShowExcelRecalculations)
      WriteValue(p_Store, NAME_PERFORM_PRECEDENT_SCAN_AT_START, m_PerformPrecedentScanAtStart)
      WriteValue(p_Store, NAME_PERFORM_PRECEDENT_SCAN_ADD_OUTPUT, m_PerformPrecedentScanAddOutput)
      WriteValue(p_Store, NAME_SHOW_PROGRESS_WINDOW, m_ShowProgressWindow)
      WriteValue(p_Store, NAME_SHOW_STATUS_DIALOG_BEFORE_RUNNING, m_ShowStatusDialogBeforeRunning)

      'Range type (legacy name is Tornado default Input Range)
      WriteEnum(p_Store,
                NAME_RANGE_TYPE,
                m_RangeType)
      WriteEnum(p_Store,
                NAME_DISTRIBUTION_TYPE,
                m_DistributionType)
      WriteEnum(p_Store,
                NAME_PRECEDENT_SCAN_TYPE,
                m_PrecedentScanType)
      'FlexibleValues
      Dim l_IsRelativeDifference As Boolean = (Me.m_RangeType = RiskVaryRangeType.RelativeDifference)
      WriteFlexibleValue(p_Store,
                         NAME_MIN_CHANGE,
                         m_MinChange,
                         Not l_IsRelativeDifference)
      WriteFlexibleValue(p_Store,
                         NAME_MAX_CHANGE,
                         m_MaxChange,
                         Not l_IsRelativeDifference)
      WriteFlexibleValue(p_Store,
                         NAME_STEPS_PER_INPUT,
                         m_StepsPerInput)

   End Sub

   Public Sub BeingUsedInSimulation()
      m_ChangedFromDefaultsOrUsedInSimulation = True
   End Sub
#End Region

#Region "Public Properties"
   Public ReadOnly Property ReportSettings As WhatIfAnalysisReportSettings
      Get
         Return m_ReportSettings
      End Get
   End Property

   Public Property ShowProgressWindow As Boolean
      Get
         Return Me.m_ShowProgressWindow
      End Get
      Set(value As Boolean)
         If (Me.m_ShowProgressWindow <> value) Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         Me.m_ShowProgressWindow = value

      End Set
   End Property

   Public Property ShowStatusDialogBeforeRunning As Boolean
      Get
         Return Me.m_ShowStatusDialogBeforeRunning
      End Get
      Set(value As Boolean)
         If (Me.m_ShowStatusDialogBeforeRunning <> value) Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         Me.m_ShowStatusDialogBeforeRunning = value
      End Set
   End Property

   Public Property RangeType As RiskVaryRangeType
      Get
         Return m_RangeType
      End Get
      Set(ByVal Value As RiskVaryRangeType)
         If m_RangeType <> Value Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         m_RangeType = Value
      End Set
   End Property

   Public Property DistributionType As RiskVaryDistributionType
      Get
         Return m_DistributionType
      End Get
      Set(ByVal Value As RiskVaryDistributionType)
         If m_DistributionType <> Value Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         m_DistributionType = Value
      End Set
   End Property

   Public Property MinChange As FlexibleValue
      Get
         Return m_MinChange
      End Get
      Set(ByVal Value As FlexibleValue)
         If Not CObj(m_MinChange).Equals(CObj(Value)) Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         m_MinChange = Value
      End Set
   End Property

   Public Property MaxChange As FlexibleValue
      Get
         Return m_MaxChange
      End Get
      Set(ByVal Value As FlexibleValue)
         If Not CObj(m_MaxChange).Equals(CObj(Value)) Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         m_MaxChange = Value
      End Set
   End Property

   Public Property StepsPerInput As FlexibleValue
      Get
         Return m_StepsPerInput
      End Get
      Set(ByVal Value As FlexibleValue)
         If Not CObj(m_StepsPerInput).Equals(CObj(Value)) Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         m_StepsPerInput = Value
      End Set
   End Property

   Public Property MultiStepsPerInput As Integer
      Get
         Return m_MultiStepsPerInput
      End Get
      Set(ByVal Value As Integer)
         If m_MultiStepsPerInput <> Value Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         m_MultiStepsPerInput = Value
      End Set
   End Property

   Public Property MultiGroupSize As Integer
      Get
         Return m_MultiGroupSize
      End Get
      Set(ByVal Value As Integer)
         If m_MultiGroupSize <> Value Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         m_MultiGroupSize = Value
      End Set
   End Property

   Public Property NumRuns As Integer
      Get
         Return m_NumRuns
      End Get
      Set(ByVal Value As Integer)
         If m_NumRuns <> Value Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         m_NumRuns = Value
      End Set
   End Property

   Public Property PauseOnOutputErrors() As Boolean
      Get
         Return m_PauseOnOutputErrors
      End Get
      Set(ByVal Value As Boolean)
         If m_PauseOnOutputErrors <> Value Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         m_PauseOnOutputErrors = Value
      End Set
   End Property

   Public Property ShowExcelRecalculations() As Boolean
      Get
         Return m_ShowExcelRecalculations
      End Get
      Set(ByVal Value As Boolean)
         If m_ShowExcelRecalculations <> Value Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         m_ShowExcelRecalculations = Value
      End Set
   End Property

   Public Property PerformPrecedentScanAtStart() As Boolean
      Get
         Return m_PerformPrecedentScanAtStart
      End Get
      Set(ByVal Value As Boolean)
         If m_PerformPrecedentScanAtStart <> Value Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         m_PerformPrecedentScanAtStart = Value
      End Set
   End Property

   Public Property PerformPrecedentScanAddOutput() As Boolean
      Get
         Return m_PerformPrecedentScanAddOutput
      End Get
      Set(ByVal Value As Boolean)
         If m_PerformPrecedentScanAddOutput <> Value Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         m_PerformPrecedentScanAddOutput = Value
      End Set
   End Property

   Public Property PrecedentScanType() As PrecedentScanType
      Get
         Return m_PrecedentScanType
      End Get
      Set(ByVal Value As PrecedentScanType)
         If m_PrecedentScanType <> Value Then
            m_ChangedFromDefaultsOrUsedInSimulation = True
         End If
         m_PrecedentScanType = Value
      End Set
   End Property

#End Region

#Region "Public Methods"
   Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
      Return MemberwiseClone()
   End Function

   Public Function Clone() As WhatIfAnalysisSettings
      ' This is a shallow copy
      Return CType(MemberwiseClone(), WhatIfAnalysisSettings)
   End Function

   Public Function EquivalentTo(ByVal compareTo As WhatIfAnalysisSettings) As Boolean
      With compareTo
         If Not .MinChange.EquivalentTo(Me.MinChange) Then Return False
         If Not .MaxChange.EquivalentTo(Me.MaxChange) Then Return False
         If .RangeType <> Me.RangeType Then Return False
         If .DistributionType <> Me.DistributionType Then Return False
         If Not .StepsPerInput.EquivalentTo(Me.StepsPerInput) Then Return False
         If .MultiStepsPerInput <> Me.MultiStepsPerInput Then Return False
         If .MultiGroupSize <> Me.MultiGroupSize Then Return False
         If .NumRuns <> Me.NumRuns Then Return False
         If .PauseOnOutputErrors <> Me.PauseOnOutputErrors Then Return False
         If .ShowExcelRecalculations <> Me.ShowExcelRecalculations Then Return False
         If .PerformPrecedentScanAtStart <> Me.PerformPrecedentScanAtStart Then Return False
         If .PerformPrecedentScanAddOutput <> Me.PerformPrecedentScanAddOutput Then Return False
         If .PrecedentScanType <> Me.PrecedentScanType Then Return False
         If .ShowProgressWindow <> Me.ShowProgressWindow Then Return False
         If .ShowStatusDialogBeforeRunning <> Me.ShowStatusDialogBeforeRunning Then Return False

         If Not .ReportSettings.EquivalentTo(Me.ReportSettings) Then Return False
      End With

      Return True
   End Function

   Private Shared Function GetTopRankNames() As IEnumerable(Of String)
      Return New String() {
                  NAME_MULTI_STEPS_PER_INPUT,
                  NAME_MULTI_GROUP_SIZE,
                  NAME_NUM_RUNS,
                  NAME_PAUSE_ON_OUTPUT_ERRORS,
                  NAME_SHOW_EXCEL_RECALCULATIONS,
                  NAME_PERFORM_PRECEDENT_SCAN_AT_START,
                  NAME_PERFORM_PRECEDENT_SCAN_ADD_OUTPUT,
                  NAME_RANGE_TYPE,
                  NAME_DISTRIBUTION_TYPE,
                  NAME_PRECEDENT_SCAN_TYPE,
                  NAME_MIN_CHANGE,
                  NAME_MAX_CHANGE,
                  NAME_STEPS_PER_INPUT
                 }
   End Function

   Public Shared Function WorkbookContainsSettings(p_Workbook As Excel.Workbook) As Boolean
      'Look for names representing our what-if settings
      For Each l_Name As Excel.Name In p_Workbook.Names
         If l_Name.Name.StartsWith(WorkbookSettings.WHATIF_SETTINGS_STANDARD_PREFIX) Then Return True
      Next

      'Also look for TopRank settings
      For Each l_Key In WhatIfAnalysisSettings.GetTopRankNames
         If XLWorkbook.DefinedNameExists(p_Workbook, l_Key, False) Then Return True
      Next

      Return WhatIfAnalysisReportSettings.WorkbookContainsSettings(p_Workbook)

   End Function

   Public Shared Sub ClearSettingsFromWorkbook(p_Workbook As Excel.Workbook)

      'Delete names representing our what-if settings
      For Each l_Name As Excel.Name In p_Workbook.Names
         If l_Name.Name.StartsWith(WorkbookSettings.WHATIF_SETTINGS_STANDARD_PREFIX) Then l_Name.Delete()
      Next

      'Also delete TopRank settings only
      For Each l_Key In WhatIfAnalysisSettings.GetTopRankNames
         WhatIfAnalysisSettings.DeleteWorkbookValue(p_Workbook, l_Key)
      Next

      WhatIfAnalysisReportSettings.ClearSettingsFromWorkbook(p_Workbook)
   End Sub

   Private Shared Sub DeleteWorkbookValue(p_Workbook As Excel.Workbook,
                                          p_ItemName As String)
      'defined names collection does not support .Contains, therefore ignore exception if item does not exist
      On Error Resume Next
      p_Workbook.Names.Item(p_ItemName).Delete()
      On Error GoTo 0
   End Sub

   Public Function FlexibleValueToString(
         p_FlexValue As FlexibleValue,
         p_IsPercentage As Boolean) As String

      Select Case p_FlexValue.Source
         Case FlexibleValueSource.Value
            Return (p_FlexValue.ValueAsDouble * If(p_IsPercentage, 100, 1)).ToString()

         Case FlexibleValueSource.Value
            Return p_FlexValue.ValueAsText

         Case FlexibleValueSource.Range
            Return XLRange.DequalifiedAddress_SupportExcelNames(p_FlexValue.ValueAsRange,
                                                                CType(m_Context.ExcelApplication.ActiveSheet, Excel.Worksheet),
                                                                True,
                                                                True)

         Case Else
            Throw New ArgumentOutOfRangeException("p_FlexValue.Source")
      End Select

   End Function

#End Region

#Region "Read/Write Methods"

   Private Function ResolvedSettingName(p_Store As PersistenceStore,
                                        p_Name As String) As String

      'Read from registry or Xlnames
      'handle legacy naming - remove "TopRank" from the name
      'i.e. "TopRankNumberOfRuns" to "NumberOfRuns" for save as default to registry
      'adding "_AtRisk_WhatIfSetting_" prefix for xlnames
      If p_Store.Location = PersistenceStore.StorageLocation.Workbook Then
         If p_Name.StartsWith(LEGACY_XLNAME_PREFIX) Then
            Return p_Name
         End If
         Return "_AtRisk_WhatIfSetting_" & p_Name
      Else
         Return StringUtil.RemoveLeadingString(p_Name, LEGACY_XLNAME_PREFIX)
      End If

   End Function

   ' Reads and optionally converts p_Value and writes back converted p_Value
   Private Function ReadValue(
         ByVal p_Store As PersistenceStore,
         ByVal p_ItemName As String,
         ByVal p_DefaultValue As Boolean) As Boolean

      p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
      Return p_Store.ReadValue(p_ItemName, Nothing, p_DefaultValue)
   End Function

   Private Function ReadValue(
         ByVal p_Store As PersistenceStore,
         ByVal p_ItemName As String,
         ByVal p_DefaultValue As Integer) As Integer

      'Read from registry or xlnames.
      With p_Store
         p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
         Return .ReadValue(p_ItemName, Nothing, p_DefaultValue)
      End With
   End Function

   Private Function ReadEnum(Of T)(
         ByVal p_Store As PersistenceStore,
         ByVal p_ItemName As String,
         ByVal p_DefaultValue As T) As T

      'Read from registry or xlnames.
      With p_Store
         p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
         Return .ReadEnum(Of T)(p_ItemName, Nothing, p_DefaultValue)
      End With
   End Function

   Private Function ReadFlexibleValue(
         ByVal p_Store As PersistenceStore,
         ByVal p_ItemName As String,
         ByVal p_DefaultValue As FlexibleValue,
         Optional p_MultiplyByOneHundred As Boolean = False) As FlexibleValue
      'read FlexibleValues, multiply by 100 if flagged (i.e. for reading percentages)
      'Convert from old TopRank DefaultMinChange/DefaultMaxChange type data (.01 for +1%, 3.5 for +350%) to
      'current percent data (1 for +1%, 350 for 350%)

      'Read from registry or xlnames.
      With p_Store
         p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
         Dim l_ItemText As String = .ReadValue(p_ItemName, Nothing, "")
         If String.IsNullOrEmpty(l_ItemText) Then
            Return p_DefaultValue
         End If

         If IsNumeric(l_ItemText) Then
            Dim l_Value As Double = .ReadValue(p_ItemName, Nothing, Double.NaN)
            If (Double.IsNaN(l_Value)) Then
               Return p_DefaultValue
            End If
            Return New FlexibleValue(m_Context, If(p_MultiplyByOneHundred, l_Value * 100.0, l_Value), p_DefaultValue.NumberFormattedAsPercentage, Nothing)
         End If

         Dim l_AsRange As Excel.Range = XLRange.FromFullyQualifiedString(l_ItemText, m_Context.ExcelApplication)
         If (l_AsRange Is Nothing) Then
            Return New FlexibleValue(m_Context, l_ItemText)
         End If
         Return New FlexibleValue(m_Context, l_AsRange, Nothing, Nothing, False)
      End With
   End Function

   Private Sub WriteValue(
         ByVal p_Store As PersistenceStore,
         ByVal p_ItemName As String,
         ByVal p_Value As Boolean)

      'Handle conversions here, prior to writing to registry or xlnames.
      p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
      p_Store.WriteValue(p_ItemName, Nothing, p_Value)
   End Sub

   Private Sub WriteValue(
         ByVal p_Store As PersistenceStore,
         ByVal p_ItemName As String,
         ByVal p_Value As Integer)

      'Write to registry or xlnames.
      p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
      p_Store.WriteValue(p_ItemName, Nothing, p_Value)
   End Sub

   Private Sub WriteEnum(Of T)(
         ByVal p_Store As PersistenceStore,
         ByVal p_ItemName As String,
         ByVal p_Value As T)

      'Write to registry or xlnames.
      p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
      p_Store.WriteEnum(Of T)(p_ItemName, Nothing, p_Value)
   End Sub

   Private Sub WriteFlexibleValue(
         ByVal p_Store As PersistenceStore,
         ByVal p_ItemName As String,
         ByVal p_Value As FlexibleValue,
         Optional p_DivideByOneHundred As Boolean = False)

      'Write FlexibleValues, divide by 100 if flagged, before writing to registry or xlnames.

      p_ItemName = ResolvedSettingName(p_Store, p_ItemName)

      'Save as a string since we don't need to the Excel Range object.
      Select Case p_Value.Source
         Case FlexibleValueSource.Value
            p_Store.WriteValue(p_ItemName, Nothing, If(p_DivideByOneHundred, p_Value.ValueAsDouble / 100.0, p_Value.ValueAsDouble))
         Case FlexibleValueSource.Value
            p_Store.WriteValue(p_ItemName, Nothing, p_Value.DefiningText)
         Case FlexibleValueSource.Range
            Dim l_FullyQualifiedAddress As String = p_Value.ValueAsRange.Address(, , Excel.XlReferenceStyle.xlA1, True)
            p_Store.WriteValue(p_ItemName, Nothing, l_FullyQualifiedAddress)
         Case Else
            Throw New ArgumentOutOfRangeException("p_Value.Source")
      End Select

   End Sub

#End Region


End Class
