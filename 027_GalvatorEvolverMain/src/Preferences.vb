Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.ExcelUtil

''' <summary>
''' Preferences live in the current user's registry under the product root, in the "Preferences"
''' subkey. The constructor loads them, and only PersistChanges writes them back.
''' </summary>
Public Class Preferences
    Private m_Context As EvolverContext

    '=== Members related to RegistrySupport
    Private Const RELATIVE_REGISTRY_PATH As String = "Preferences"

    'Indicates for what version the reset is intended to work.  If you increase this value, that
    'reset is immediately carried out at the next bootup.
    Private Const CURRENT_RESET_VALUE As Integer = 1

    Private m_RegistryPersistencePath As String


    '=== Members related to specific Preference fields
    Private m_LanguageOnNextBootup As Language


    'Option Name: Window Default Size
    Private m_WindowDefaultSize As WindowSize

    'Option Name: Show Welcome Screen At Startup
    Private m_ShowWelcomeScreenAtStartup As Boolean

    Public Sub New(ByVal p_Context As EvolverContext)
        m_Context = p_Context

        '=== Default Language to the same as application language
        m_LanguageOnNextBootup = m_Context.Language

        '=== Preset the absolute path below which our persistence data are located
        m_RegistryPersistencePath = m_Context.RootRegistryKey(RegistryBranch.CurrentUser) & "\" & RELATIVE_REGISTRY_PATH

        '=== Read preference settings from Registry
        Dim l_EssentialResetNeeded As Boolean
        ' A missing flag reads as CURRENT_RESET_VALUE and so triggers no reset. Only a stored
        ' value below it, such as 0 when the constant is 1, does.
        l_EssentialResetNeeded = (RegistryUtil.ReadValue(m_RegistryPersistencePath, "Reset Flag", CURRENT_RESET_VALUE) < CURRENT_RESET_VALUE)

        'If the reset flag was not found or has a value of 0, that means somebody is
        'is requesting a reset to graduate to a higher reset level
        Me.Reset(l_EssentialResetNeeded)
    End Sub

    Public Sub Reset(ByVal p_UseInternalDefaults As Boolean)

        '=== If interal defaults are to be obtained:
        '   * Delete the entire preference subtree from the current user portion of the registry
        '   * Pull the internal defauls in the ReadValue command below
        If p_UseInternalDefaults Then
            ' Deleting the subtree also removes "Reset Flag", which then reads as current, so the
            ' reset is not repeated at the next startup even if PersistChanges is never called.
            m_Context.DeleteHKCURegistrySubKey(RELATIVE_REGISTRY_PATH)

        End If

        Dim l_Store As PersistenceStore
        If p_UseInternalDefaults Then
            l_Store = New PersistenceStore(PersistenceStore.StorageLocation.InternalDefaults, Nothing)
        Else
            l_Store = New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_RegistryPersistencePath)
        End If

        'Property values are read from the registry using a persistence delegate
        Me.ReadGeneralProperties(l_Store)

    End Sub

    Public Sub PersistChanges(ByVal p_IncludeChildObjects As Boolean)
        Dim l_Store As PersistenceStore = New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_RegistryPersistencePath)

        'Property values are written to the registry using a persistence delegate
        Me.WriteGeneralProperties(l_Store)

    End Sub

    Private Sub ReadGeneralProperties(ByVal p_Store As PersistenceStore)

        ' Medium here and True below are the fallbacks passed to the store for a missing value.
        m_WindowDefaultSize = p_Store.ReadEnum(Of WindowSize)("WindowDefaultSize", Nothing, CType(WindowSize.Medium, WindowSize))

        m_ShowWelcomeScreenAtStartup = p_Store.ReadValue("ShowWelcomeScreenAtStartup", Nothing, True)

    End Sub

    Private Sub WriteGeneralProperties(ByVal p_Store As PersistenceStore)

        p_Store.WriteValue("WindowDefaultSize", Nothing, CInt(m_WindowDefaultSize))

        p_Store.WriteValue("ShowWelcomeScreenAtStartup", Nothing, m_ShowWelcomeScreenAtStartup)

        ' Writing the flag at the current level keeps the next startup from resetting these
        ' values.
        p_Store.WriteValue("Reset Flag", Nothing, CURRENT_RESET_VALUE)

    End Sub

    Public ReadOnly Property Context() As EvolverContext
        Get
            Return m_Context
        End Get
    End Property


    ''' <summary>
    ''' Default property: True gives the subkey relative to the product root, False the full path
    ''' under HKCU.
    ''' </summary>
    Default Public ReadOnly Property RegistryPersistencePath(ByVal p_RelativeToProductRoot As Boolean) As String
        Get
            If p_RelativeToProductRoot Then
                RegistryPersistencePath = RELATIVE_REGISTRY_PATH
            Else
                RegistryPersistencePath = m_RegistryPersistencePath
            End If
        End Get
    End Property


    Public Property LanguageOnNextBootup() As Language
        Get
            Return m_LanguageOnNextBootup
        End Get
        Set(ByVal Value As Language)
            m_LanguageOnNextBootup = Value
        End Set
    End Property

    Public Property WindowDefaultSize() As WindowSize
        Get
            Return CType(m_WindowDefaultSize, WindowSize)
        End Get
        Set(ByVal Value As WindowSize)
            ' Rejects integers cast to WindowSize that name no member. Values read from the
            ' registry are assigned to the field directly and skip this check.
            If [Enum].IsDefined(GetType(WindowSize), Value) = False Then
                Throw New ArgumentOutOfRangeException("WindowDefaultSize")
            End If
            m_WindowDefaultSize = CType(Value, WindowSize)
        End Set
    End Property

    Public Property ShowWelcomeScreenAtStartup() As Boolean
        Get
            Return m_ShowWelcomeScreenAtStartup
        End Get
        Set(ByVal Value As Boolean)
            m_ShowWelcomeScreenAtStartup = Value
        End Set
    End Property

End Class 'Preferences
