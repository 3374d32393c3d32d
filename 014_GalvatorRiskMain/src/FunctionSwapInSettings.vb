' Holds one function-swap setting, which kinds of changes to preview, and loads it once in the
' constructor. The value comes from the internal defaults or from the REGISTRY_KEY key under the
' context's settings root. SaveAsDefaults writes the field back to that registry key.
Option Strict On
Option Explicit On

Imports System
Imports Galvator.DT.Core

Partial Public Class FunctionSwapInSettings
    Private m_Context As RiskContext

#Region "Members"

    ''' <summary>
    ''' FunctionSwapSummaryReportSettings uses the same key text, so both classes write under one
    ''' registry path and their value names must not collide. This class writes at the key itself,
    ''' and that one writes under a subkey.
    ''' </summary>
    Public Const REGISTRY_KEY As String = "Function Swap"

    Private m_DefaultsRegistryPath As String

    ' Default member values
    Private m_PreviewChanges As FunctionSwapPreviewChanges

#End Region

#Region "Construction"

    Public Sub New(ByVal p_Context As RiskContext, Optional ByVal p_UseInternalDefaults As Boolean = False)
        m_Context = p_Context
        m_DefaultsRegistryPath = String.Concat(p_Context.SettingDefaults(False), "\", REGISTRY_KEY)

        Dim l_Store As PersistenceStore

        If (p_UseInternalDefaults) Then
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
        m_PreviewChanges = p_Store.ReadEnum(Of FunctionSwapPreviewChanges)("SwapInPreviewChanges", Nothing, FunctionSwapPreviewChanges.ModifiedFormulasAndStaticValues)
    End Sub

    Private Sub WriteProperties(ByVal p_Store As PersistenceStore)
        p_Store.WriteValue("SwapInPreviewChanges", Nothing, CInt(m_PreviewChanges))
    End Sub

    Public Property PreviewChanges() As FunctionSwapPreviewChanges
        Get
            Return m_PreviewChanges
        End Get
        Set(ByVal p_PreviewChanges As FunctionSwapPreviewChanges)
            ' An integer cast to the enum that names no member is rejected here. Values loaded by
            ' ReadProperties are assigned to the field directly and do not pass through this
            ' check.
            If (Not System.Enum.IsDefined(GetType(FunctionSwapPreviewChanges), p_PreviewChanges)) Then Throw New ArgumentOutOfRangeException("FunctionSwapPreviewChanges")
            m_PreviewChanges = p_PreviewChanges
        End Set
    End Property

End Class
