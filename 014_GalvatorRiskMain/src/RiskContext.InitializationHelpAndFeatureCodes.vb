Imports Microsoft.Office.Interop

Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel

''' <summary>
''' The product context object for RISK.  This object exists only in the master AddIn Domain.
''' </summary>
''' <remarks>
'''  Note that the contents of the Galvator.Risk.Main.Setting objects mirror the contents of the
'''  corresponding settings in the IntGalvatorSettingDefaults interface.  This is just a
'''  convenience.  The settings are stored in this way (instead of being stored in the
'''  installed file) because the contents in the installed files are read-only at runtime
'''  but these settings need to be read-write at runtime.
''' </remarks>
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)>
Partial Public Class RiskContext
  Inherits Galvator.DT.XLUtil.AddinContext

  Public Sub New( _
    ByVal p_AddinWorkbook As Microsoft.Office.Interop.Excel.Workbook, _
    ByVal p_AddinCallbacks As Object, _
    ByVal p_DebugLog As DebugLog, _
    ByVal p_Version As DT.Core.ProductVersion _
    )

    ' NOTE:
    ' this constructor is called after the LibContext constructor.
    ' But remember that the LibContext constructor calls Main.Initialize

    ' Delegate to the parent constructor
    MyBase.New( _
      p_AddinWorkbook, _
      p_AddinCallbacks, _
      Product.Risk, _
      p_Version, _
      p_DebugLog _
      )

    ' Members are assigned in this order, and each constructor is passed Me. Code reaching back
    ' into the context can only see members assigned above it.
    p_DebugLog.WriteText("Setting FitLib context object", False)
    ' FitLib gets this object before any member below is assigned. Anything it reads through
    ' Context during this constructor finds them still Nothing.
    FitLib.Context = Me

    p_DebugLog.WriteText("Initializing preferences", False)
    m_Preferences = New Preferences(Me)

    p_DebugLog.WriteText("Initializing default settings", False)
    m_SettingDefaults = New SettingDefaults(Me)

    p_DebugLog.WriteText("Initializing known workbook collection", False)
    m_KnownWorkbooks = New RiskWorkbookCollection(Me)

    p_DebugLog.WriteText("Initializing recently simulated workbooks", False)
    m_RecentlySimulatedWorkbooks = New RecentlySimulatedWorkbooks(Me)

    p_DebugLog.WriteText("Initializing predefined distribution collection", False)
    m_PredefinedDistributions = New PredefinedDistributionCollection(Me)

    p_DebugLog.WriteText("Initializing favorite distribution list", False)
    ' Favorites start from the RiskFunctions default lists, while the recent lists start from
    ' Nothing. The third argument is True only for the time-series lists.
    m_FavoriteDistributions = New DistributionTypeList( _
      Me, _
      "Favorite Distributions", _
      False, _
      64, _
      RiskFunctions.List(Me, RiskFunctions.Category.DistributionsFavoriteDefaults) _
      )

    p_DebugLog.WriteText("Initializing recently used distribution list", False)
    m_RecentlyUsedDistributions = New DistributionTypeList( _
      Me, _
      "Recent Distributions", _
      False, _
      10, _
      Nothing _
      )

    p_DebugLog.WriteText("Initializing favorite time-series list", False)
    m_FavoriteTimeSeries = New DistributionTypeList( _
      Me, _
      "Favorite Time-Series", _
      True, _
      64, _
      RiskFunctions.List(Me, RiskFunctions.Category.TimeSeriesFavoritesDefaults) _
      )

    p_DebugLog.WriteText("Initializing recently used time-series list", False)
    m_RecentlyUsedTimeSeries = New DistributionTypeList( _
      Me, _
      "Recent Time-Series", _
      True, _
      10, _
      Nothing _
      )

    p_DebugLog.WriteText("Initializing RISKOptimizer stopping options", False)
    m_OptStoppingOptions = New OptStoppingOptions()

    p_DebugLog.WriteText("RiskContext Initialized", False)
  End Sub

  Public Sub CompleteInitialization(ByVal p_AuthorizationHandle As Integer, ByVal p_OLProcessID As Integer)
    '**************************************************************************
    '* Third phase of initialization. Called after the RiskContext construtor
    '* but before the SimulationSettings constructor.
    '*
    '* NOTE: this is not implemented as an Initialize method in order to avoid
    '* potential hangs caused by failures of the invoked methods.
    '**************************************************************************

    DebugLog.WriteText("Completing RiskContext initialization", True)

    ' Store context for RunningExcelSimLib
    m_NativeContext = New RunningExcelSimLibContext
    DebugLog.WriteText("Stored RunningExcelSimLibContext", False)

    ' Initialize RunningExcelSimLib
    InitializeNativeContext(m_NativeContext)
    DebugLog.WriteText("Native context initialized", False)

    ' Get multiple CPU information
    RskLib.RSK8_GetNumCoresForSim( _
        p_AuthorizationHandle, _
        Nothing, _
        m_MultipleCPURecommendedCount, _
        m_MultipleCPUMaxCount)

    ' Caps the suggestion at 8. For example, a maximum of 16 gives 8 and a maximum of 4 gives 4. A
    ' maximum left at 0 gives 0.
    m_MultipleCPURecommendedCount = Math.Min(m_MultipleCPUMaxCount, 8)
    DebugLog.WriteText( _
        "Multiple CPU Maximum Count = " & m_MultipleCPUMaxCount, False)
    DebugLog.WriteText( _
        "Multiple CPU Recommended Count = " & m_MultipleCPURecommendedCount, False)

    ' Record the ID of the Excel process
    m_OLProcessID = p_OLProcessID

    DebugLog.WriteText("OLProcessID = " & p_OLProcessID, False)

    ' Every other WriteText in this method passes False. This ends the log indentation for the
    ' phase begun by the opening call that passes True.
    DebugLog.IndentSubtract()
  End Sub

#Region "Version Info"

#End Region

#Region "Simulation Settings"

  Public Overrides ReadOnly Property OLProcessID() As Integer
    Get
      ' Stays 0 until CompleteInitialization has run.
      Return m_OLProcessID
    End Get
  End Property

#End Region

#Region "Properties"

#Region "Warehouses"

#End Region

#Region "Known Workbooks"

  ' Get the collection of known workbooks.

  ' Get the known workbook given the Excel workbook.  Note that
  ' a known workbook is automatically created if it does not exist.

#End Region

#Region "Simulation Settings"

  ' Get or Set the current simulation's settings.
  ' Note that when it is set, these settings were cloned from
  ' the settings for a known workbook.  Note that this should not
  ' occur when a simulation is running because the simulation will be
  ' using the current simulation settings during the simulation.

#End Region

#Region "Model Scan"

  ' Return the current model scan.  Note that this object will be 
  ' Nothing if the model scan has not yet been performed.

  ' Do whatever a Native Reset can't do to prepare for an edit phase.

#End Region

#Region "Simulation Results"

  ' Return the current simulation's simulation results.
  ' If this object is Nothing, then the last simulation failed.

  ' Replace results object for current simulation.

  ' Return the collection of non-empty simulation results.
  Public ReadOnly Property RecentlySimulatedWorkbooks() As RecentlySimulatedWorkbooks
    Get
      Return m_RecentlySimulatedWorkbooks
    End Get
  End Property

#End Region

#Region "RISKOptimizer"

  Public Property NewRISKOptimizer() As Boolean
    Get
      Return m_NewRISKOptimizer
    End Get
    Set(ByVal value As Boolean)
      m_NewRISKOptimizer = value
    End Set
  End Property

#End Region

#Region "Help"

  Private Const HH_HELP_CONTEXT As Integer = &HF

  Private Declare Ansi Function HtmlHelp Lib "Hhctrl.ocx" Alias "HtmlHelpA" (ByVal hWndCaller As Integer, ByVal pszFile As String,
                                                                             ByVal uCommand As Integer, ByVal dwData As Integer) As Integer

  ' Display specific help:
  ' if p_HelpContext < 0, it is ignored and the contents page is displayed instead;
  ' if p_HelpContext = 0, the contents page is displayed;
  ' if p_HelpContext > 0 then the specific page is displayed.

  Private Sub DisplayHelp_Local(ByVal p_HelpContext As Integer)
    ' Note that if the help context is invalid then the contents will be shown
    Dim l_HelpCommand As Integer
    ' Same nonzero test as the online path. A nonzero context asks for that topic, and zero takes
    ' the other command.
    If p_HelpContext Then
      l_HelpCommand = HH_HELP_CONTEXT
    Else
      l_HelpCommand = 1
    End If

    Dim l_strPath As String = HelpLocalFilePath()

    ' Calls the external library function to show window.
    If 0 = HtmlHelp(0, l_strPath, l_HelpCommand, p_HelpContext) Then
      ' HtmlHelp returns a zero window handle when no window opened. That is reported as a missing
      ' file, and DisplayHelp's Try catches it.
      Throw New Exception(CommonString(DT.Core.CommonString.FileNotFound, "Context Help File"))
    End If
    Telemetry.RecordEvent_Help_Local(p_HelpContext.ToString)
  End Sub

  ' Return the full path for the local help file.
  Public ReadOnly Property HelpLocalFilePath() As String
    Get
      ' For a language abbreviation "en", this gives DocumentationDirectory followed by
      ' \Risk8_en.chm.
      Return DocumentationDirectory() & "\Risk8_" & _
        Localization.LanguageAbbreviation(Me.Language) & ".chm"
    End Get
  End Property

  ' Return the full path for the help file.

  Public Property UseTestHelp() As Boolean
    Get
      ' Read on every access, so a change takes effect for the next HelpOnlinePath call.
      Return RegistryUtil.ReadValue(Of Boolean)(RootRegistryKey, "Use Test Help", False)
    End Get
    Set(ByVal value As Boolean)
      RegistryUtil.WriteValue(RootRegistryKey, "Use Test Help", value)
    End Set
  End Property

  Public Property UseTelemetrySandbox() As Boolean
    Get
      ' On that domain the sandbox is always used and the stored value is ignored. The setter
      ' still writes it.
      If IsUnderGalvatorDomain() Then
        Return True
      Else
        Return RegistryUtil.ReadValue(Of Boolean)(RootRegistryKey, _
          "Use Telemetry Sandbox", False)
      End If
    End Get
    Set(ByVal value As Boolean)
      RegistryUtil.WriteValue(RootRegistryKey, _
          "Use Telemetry Sandbox", value)
    End Set
  End Property

  Public ReadOnly Property IsUnderGalvatorDomain As Boolean
    Get
      Dim l_IsOurDomain As Boolean = False
      Try
        ' Both sides are uppercased, so the match ignores case. Another network domain, or any
        ' failure reading it, falls back to the user's domain, and a second failure yields False.
        l_IsOurDomain = Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties.DomainName.ToUpper.CompareTo("GALVATOR.US") = 0
      Catch
      End Try
      If Not l_IsOurDomain Then
        Try
          l_IsOurDomain = Environment.UserDomainName.ToUpper.CompareTo("GALVATOR") = 0
        Catch
          l_IsOurDomain = False
        End Try
      End If
      Return l_IsOurDomain
    End Get
  End Property

#End Region

#End Region

#Region "Development-Only Feature Codes"

  ''' <summary>
  ''' Shared, so it is read from the registry once, when the class is first used, and every instance
  ''' sees the same value. Registry edits made elsewhere are not seen until the add-in reloads.
  ''' </summary>
  Private Shared s_FeatureCodes As Integer = RegistryUtil.ReadValue(Of Integer)( _
      RegistryUtil.GalvatorRootKey(RegistryBranch.everyone), _
      "Feature Codes", _
      0 _
      )

  Public Property FeatureCodes() As Integer
    ' Feature codes are used to allow developers to enable or
    ' disable code without having to modify the registry.
    ' Return no feature codes unless the development mode is on.
    Get
      If InDevelopmentMode() Then
        Return s_FeatureCodes
      Else
        Return 0
      End If
    End Get

    Set(ByVal value As Integer)
      ' The setter throws unless development mode is on. The getter never exposes stored codes
      ' outside that mode.
      If Not InDevelopmentMode() Then
        ' This shouldn't occur
        Throw New InvalidOperationException( _
            "You are not in the development mode." _
            )
      End If

      ' Updates the shared field and the machine-wide registry value, so every instance sees the
      ' change. m_NewRISKOptimizer is not recomputed.
      s_FeatureCodes = value
      RegistryUtil.WriteValue(RegistryUtil.GalvatorRootKey(RegistryBranch.everyone), _
        "Feature Codes", _
        s_FeatureCodes _
      )
    End Set
  End Property

#End Region

#Region "Member Variables"

  ' RunningExcelSimLib native context
  Private m_NativeContext As RunningExcelSimLibContext

  ' Process ID of Excel process
  Private m_OLProcessID As Integer

  Private m_SettingDefaults As SettingDefaults
  Private m_Preferences As Preferences

  Private m_FavoriteDistributions As DistributionTypeList
  Private m_RecentlyUsedDistributions As DistributionTypeList
  Private m_PredefinedDistributions As PredefinedDistributionCollection

  Private m_FavoriteTimeSeries As DistributionTypeList
  Private m_RecentlyUsedTimeSeries As DistributionTypeList

  Private m_KnownWorkbooks As RiskWorkbookCollection
  Private m_SimulationSettings As SimulationSettings

  Private m_ModelScan As ModelScan
  Private m_SimulationResults As SimulationResults

  Private m_RecentlySimulatedWorkbooks As RecentlySimulatedWorkbooks

  ' Maximum number of cores available
  Private m_MultipleCPUMaxCount As Integer

  ' Recommended number of cores
  Private m_MultipleCPURecommendedCount As Integer

  Private m_OptRunInfo As OptRunInfo
  ''' <summary>
  ''' Instance field initializers run after MyBase.New returns but before the rest of New, so
  ''' FeatureCodes is read once here. Outside development mode FeatureCodes is 0. Later changes to
  ''' FeatureCodes never update this flag.
  ''' </summary>
  Private m_NewRISKOptimizer As Boolean = FeatureCodeUtil.FeatureCodeEnabled(FeatureCodes, 32)

  Private m_Disposed As Boolean

#End Region

End Class
