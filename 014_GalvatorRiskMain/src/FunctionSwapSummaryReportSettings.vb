' Holds the function-swap summary-report options: whether the report is produced, its color
' scheme, and which Excel workbook receives it. The constructor reads the values once, from either
' the internal defaults or the registry, and they stay in memory until SaveAsDefaults or
' PersistChanges writes them back. Every value lives under the Summary Report subkey of the
' Function Swap key, a path that FunctionSwapInSettings also uses for its own value.
Option Strict On
Option Explicit On

Imports System
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting


Partial Public Class FunctionSwapSummaryReportSettings
    Private m_Context As RiskContext

#Region "Member Variables"

    ''' <summary>
    ''' This is the same key text as FunctionSwapInSettings.REGISTRY_KEY, so both classes resolve to
    ''' one registry path. REGISTRY_SUBKEY keeps these values apart from that class's value, which
    ''' sits at the key itself.
    ''' </summary>
    Public Const REGISTRY_KEY As String = "Function Swap"
    Public Const REGISTRY_SUBKEY As String = "Summary Report"

    Private m_DefaultsRegistryPath As String
    Private m_Enabled As Boolean
    Private m_ColorScheme As ReportColorScheme
    Private m_ReportWhichExcelWorkbook As ReportExcelWorkbookType

#End Region

#Region "Construction"

    Public Sub New(ByVal p_Context As RiskContext, Optional ByVal p_UseInternalDefaults As Boolean = False)
        m_Context = p_Context
        m_DefaultsRegistryPath = String.Concat(p_Context.SettingDefaults(False), "\", REGISTRY_KEY)

        Dim l_Store As PersistenceStore

        If p_UseInternalDefaults Then
            l_Store = New PersistenceStore(PersistenceStore.StorageLocation.InternalDefaults, Nothing)
        Else
            l_Store = New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
        End If

        ReadProperties(l_Store)

    End Sub

#End Region

    Public Sub SaveAsDefaults()
        Dim l_Store As New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
        WriteProperties(l_Store)
    End Sub

    ''' <summary>
    ''' Performs the same registry write as SaveAsDefaults; both overwrite the stored defaults at
    ''' this class's path.
    ''' </summary>
    Public Sub PersistChanges()
        Dim l_Store As New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
        WriteProperties(l_Store)
    End Sub

    Private Sub ReadProperties(ByVal p_Store As PersistenceStore)
        ' The built-in defaults are disabled, the ColorfulGalvator scheme and the active
        ' workbook. Key names and the subkey must match WriteProperties.
        m_Enabled = p_Store.ReadValue("Enabled", REGISTRY_SUBKEY, False)
        ' ActualColors is the value supplied as the fallback scheme for this read.
        m_ColorScheme = p_Store.ReadEnum(Of ReportColorScheme)("ColorScheme", REGISTRY_SUBKEY, ReportColorScheme.ActualColors)
        m_ReportWhichExcelWorkbook = p_Store.ReadEnum(Of ReportExcelWorkbookType)("ReportWhichExcelWorkbook", REGISTRY_SUBKEY, ReportExcelWorkbookType.ActiveWorkbook)
    End Sub

    Private Sub WriteProperties(ByVal p_Store As PersistenceStore)
        p_Store.WriteValue("Enabled", REGISTRY_SUBKEY, m_Enabled)
        ' Enums are written as their integer values, so renumbering ReportColorScheme or
        ' ReportExcelWorkbookType changes what previously saved settings mean when they are read
        ' back.
        p_Store.WriteValue("ColorScheme", REGISTRY_SUBKEY, CInt(m_ColorScheme))
        p_Store.WriteValue("ReportWhichExcelWorkbook", REGISTRY_SUBKEY, CInt(m_ReportWhichExcelWorkbook))
    End Sub

    Public Property Enabled() As Boolean
        Get
            Return m_Enabled
        End Get
        Set(ByVal p_Enabled As Boolean)
            m_Enabled = p_Enabled
        End Set
    End Property

    Public Property ColorScheme() As ReportColorScheme
        Get
            Return m_ColorScheme
        End Get
        Set(ByVal p_ColorScheme As ReportColorScheme)
            ' An integer cast to the enum that names no member is rejected. The constructor's read
            ' assigns the field directly and does not go through this check.
            If (Not System.Enum.IsDefined(GetType(ReportColorScheme), p_ColorScheme)) Then Throw New ArgumentOutOfRangeException("ColorScheme")
            m_ColorScheme = p_ColorScheme
        End Set
    End Property

    Public Property ReportWhichExcelWorkbook() As ReportExcelWorkbookType
        Get
            Return m_ReportWhichExcelWorkbook
        End Get
        Set(ByVal p_ReportWhichExcelWorkbook As ReportExcelWorkbookType)
            If (Not System.Enum.IsDefined(GetType(ReportExcelWorkbookType), p_ReportWhichExcelWorkbook)) Then Throw New ArgumentOutOfRangeException("ReportWhichExcelWorkbook")
            m_ReportWhichExcelWorkbook = p_ReportWhichExcelWorkbook
        End Set
    End Property

End Class
