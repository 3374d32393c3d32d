' Holds where template sheets are produced: the destination application type and which Excel
' workbook to use. The constructor loads both values from internal defaults or from the Template
' Sheet key under the context's settings root. The properties change them in memory, and
' SaveAsDefaults writes them back to that registry key.
Option Strict On
Option Explicit On

Imports System
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting

Partial Public Class TemplateSheetSettings
    Private m_Context As RiskContext

#Region "Members"

    Public Const REGISTRY_KEY As String = "Template Sheet"
    Public Const TEMPLATE_PREFIX As String = "RiskTemplate_"

    Private m_DefaultsRegistryPath As String

    ' Default member values
    Private m_ApplicationType As ReportDestinationType
    Private m_ExcelWorkbookType As ReportExcelWorkbookType

#End Region

#Region "Construction"

    Public Sub New(ByVal p_Context As RiskContext, Optional ByVal p_UseInternalDefaults As Boolean = False)
        m_Context = p_Context
        ' With settings root R the key is R\Template Sheet. SaveAsDefaults writes to this path
        ' regardless of which store the constructor read from.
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

    Private Sub ReadProperties(ByVal p_Store As PersistenceStore)
        ' Excel and ActiveWorkbook are the fallback values supplied to these reads.
        m_ApplicationType = p_Store.ReadEnum(Of ReportDestinationType)("ApplicationType", Nothing, ReportDestinationType.Excel)
        m_ExcelWorkbookType = p_Store.ReadEnum(Of ReportExcelWorkbookType)("ExcelWorkbookType", Nothing, ReportExcelWorkbookType.ActiveWorkbook)
    End Sub

    Private Sub WriteProperties(ByVal p_Store As PersistenceStore)
        ' Both enums are stored as integers, so renumbering ReportDestinationType or
        ' ReportExcelWorkbookType changes how previously saved values are read back.
        p_Store.WriteValue("ApplicationType", Nothing, CInt(m_ApplicationType))
        p_Store.WriteValue("ExcelWorkbookType", Nothing, CInt(m_ExcelWorkbookType))
    End Sub

    Public Property ApplicationType() As ReportDestinationType
        Get
            Return m_ApplicationType
        End Get
        Set(ByVal p_ApplicationType As ReportDestinationType)
            ' Rejects integers cast to the enum that name no member. ReadProperties assigns the
            ' fields directly and does not go through this check.
            If (Not System.Enum.IsDefined(GetType(ReportDestinationType), p_ApplicationType)) Then Throw New ArgumentOutOfRangeException("ApplicationType")
            m_ApplicationType = p_ApplicationType
        End Set
    End Property


    Public Property ExcelWorkbookType() As ReportExcelWorkbookType
        Get
            Return m_ExcelWorkbookType
        End Get
        Set(ByVal p_ExcelWorkbookType As ReportExcelWorkbookType)
            If (Not System.Enum.IsDefined(GetType(ReportExcelWorkbookType), p_ExcelWorkbookType)) Then Throw New ArgumentOutOfRangeException("ExcelWorkbookType")
            m_ExcelWorkbookType = p_ExcelWorkbookType
        End Set
    End Property


End Class
