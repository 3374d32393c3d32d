' Holds two distribution-parameter defaults, a truncation mode and a shift-factor flag, which are
' loaded once at construction and written back only by SaveAsDefaults. The constructor takes its
' values either from the built-in defaults or from a registry key under the context's settings
' root. ReadProperties copies those values into the fields, and the properties then change the
' fields in memory only.
Option Strict On
Option Explicit On

Imports System
Imports Galvator.DT.Core

Partial Public Class DefaultParameterOptions
    Private m_Context As RiskContext

#Region "Members"

    Private m_DefaultsRegistryPath As String

    ' Default member values
    Private m_Truncation As DistributionTruncation
    Private m_ShiftFactor As Boolean

#End Region

#Region "Construction"

    Public Sub New(ByVal p_Context As RiskContext, Optional ByVal p_UseInternalDefaults As Boolean = False)
        m_Context = p_Context
        ' With settings root R the key becomes R\Default Parameter Options, and SaveAsDefaults
        ' writes to this path even when the object was built from internal defaults.
        m_DefaultsRegistryPath = String.Concat(p_Context.SettingDefaults(False), "\Default Parameter Options")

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

        m_Truncation = p_Store.ReadEnum(Of DistributionTruncation)("Truncation", Nothing, DistributionTruncation.None)

        m_ShiftFactor = p_Store.ReadValue("ShiftFactor", Nothing, False)
    End Sub

    Private Sub WriteProperties(ByVal p_Store As PersistenceStore)

        ' The enum is stored as its integer value. The key names here must stay identical to those
        ' in ReadProperties, or saved values are not found on the next load.
        p_Store.WriteValue("Truncation", Nothing, CInt(m_Truncation))

        p_Store.WriteValue("ShiftFactor", Nothing, m_ShiftFactor)
    End Sub

    Public Property Truncation() As DistributionTruncation
        Get
            Return m_Truncation
        End Get
        Set(ByVal p_Truncation As DistributionTruncation)
            m_Truncation = p_Truncation
        End Set
    End Property

    Public Property ShiftFactor() As Boolean
        Get
            Return m_ShiftFactor
        End Get
        Set(ByVal p_ShiftFactor As Boolean)
            m_ShiftFactor = p_ShiftFactor
        End Set
    End Property

End Class
