' Holds four Function Swap thumbnail options (visibility, function type, graph size and whether a
' statistics legend is included) and moves them between memory and a persistence store. The
' constructor works out the registry path once, then fills the fields from either the built-in
' defaults or that registry path. SaveAsDefaults and PersistChanges both write all four values
' back to that same path under the Thumbnails subkey. The enum-typed properties reject undefined
' values when set, but loading writes straight to the fields.
Option Strict On
Imports System
Imports Microsoft.Office.Interop

''' <summary>Settings related to Function Swap thumbnails.</summary>
Partial Public Class FunctionSwapThumbnailSettings
    Private m_Context As RiskContext
    ''' <summary>
    ''' Computed once in the constructor and used by every registry read and write, so loading from
    ''' and saving to the registry share one location.
    ''' </summary>
    Private m_DefaultsRegistryPath As String

    Private m_Visible As Boolean
    Private m_FunctionType As FunctionSwapThumbnailFunctionType
    Private m_GraphSize As WindowSize
    Private m_IncludeStatisticsLegend As Boolean

    Public Const REGISTRY_KEY As String = "Function Swap"
    Public Const REGISTRY_SUBKEY As String = "Thumbnails"

    Public Const THUMBNAIL_GRAPH_WIDTH As Integer = 512
    Public Const THUMBNAIL_GRAPH_HEIGHT As Integer = 300

    ''' <summary>Creates a new instance of the FunctionSwapThumbnailSettings.</summary>
    ''' <param name="p_Context">Application Context.</param>
    ''' <param name="p_UseInternalDefaults">Whether the built-in default values or the Application defaults should initially be used.</param>
    Public Sub New(ByVal p_Context As RiskContext, Optional ByVal p_UseInternalDefaults As Boolean = False)
        m_Context = p_Context
        ' The path is the application's settings-defaults root, then a backslash, then "Function
        ' Swap". It is computed even when internal defaults are chosen, so a later save still goes
        ' to the registry.
        m_DefaultsRegistryPath = p_Context.SettingDefaults(False) & "\" & REGISTRY_KEY
        Dim defaultsStore As Galvator.DT.Core.PersistenceStore
        If p_UseInternalDefaults Then
            defaultsStore = New Galvator.DT.Core.PersistenceStore(DT.Core.PersistenceStore.StorageLocation.InternalDefaults, Nothing)
        Else
            defaultsStore = New Galvator.DT.Core.PersistenceStore(DT.Core.PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
        End If
        ReadProperties(defaultsStore)
    End Sub

    Public Sub SaveAsDefaults()
        Dim registryStore = New DT.Core.PersistenceStore(DT.Core.PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
        WriteProperties(registryStore)
    End Sub

    Public Sub PersistChanges()
        Dim registryStore = New DT.Core.PersistenceStore(DT.Core.PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
        WriteProperties(registryStore)
    End Sub

    Private Sub ReadProperties(ByVal p_Store As DT.Core.PersistenceStore)
        ' Each read supplies a default as its third argument: hidden, OutputsAndInputs, Medium
        ' size and legend shown. Values go directly into the fields, bypassing the Enum.IsDefined
        ' checks in the property setters.
        m_Visible = p_Store.ReadValue("Visible", REGISTRY_SUBKEY, False)
        m_FunctionType = p_Store.ReadEnum("FunctionType", REGISTRY_SUBKEY, FunctionSwapThumbnailFunctionType.OutputsAndInputs)
        m_GraphSize = p_Store.ReadEnum(Of WindowSize)("Size", REGISTRY_SUBKEY, WindowSize.Medium)
        m_IncludeStatisticsLegend = p_Store.ReadValue("IncludeStatisticsLegend", REGISTRY_SUBKEY, True)
    End Sub

    Private Sub WriteProperties(ByVal p_Store As DT.Core.PersistenceStore)
        p_Store.WriteValue("Visible", REGISTRY_SUBKEY, m_Visible)
        ' Both enums are stored as Integer, under the same value names that ReadProperties passes
        ' to ReadEnum.
        p_Store.WriteValue("FunctionType", REGISTRY_SUBKEY, CInt(m_FunctionType))
        p_Store.WriteValue("Size", REGISTRY_SUBKEY, CInt(m_GraphSize))
        p_Store.WriteValue("IncludeStatisticsLegend", REGISTRY_SUBKEY, m_IncludeStatisticsLegend)
    End Sub

    Public Property Visible As Boolean
        Get
            Return m_Visible
        End Get
        Set(value As Boolean)
            m_Visible = value
        End Set
    End Property

    Public Property FunctionType As FunctionSwapThumbnailFunctionType
        Get
            Return m_FunctionType
        End Get
        Set(value As FunctionSwapThumbnailFunctionType)
            ' Guards against casts of arbitrary integers; for example, CType(99,
            ' FunctionSwapThumbnailFunctionType) is accepted by the compiler but throws here if 99
            ' is not a member.
            If Not [Enum].IsDefined(GetType(FunctionSwapThumbnailFunctionType), value) Then
                Throw New ArgumentOutOfRangeException("ThumbnailFunctionType")
            End If
            m_FunctionType = value
        End Set
    End Property


    Public Property GraphSize As WindowSize
        Get
            Return m_GraphSize
        End Get
        Set(value As WindowSize)
            ' The same guard as FunctionType, so only named WindowSize members can be stored and
            ' later written as Integer.
            If Not [Enum].IsDefined(GetType(WindowSize), value) Then
                Throw New ArgumentOutOfRangeException("ThumbnailGraphSize")
            End If
            m_GraphSize = value
        End Set
    End Property

    Public Property IncludeStatisticsLegend As Boolean
        Get
            Return m_IncludeStatisticsLegend
        End Get
        Set(value As Boolean)
            m_IncludeStatisticsLegend = value
        End Set
    End Property
End Class
