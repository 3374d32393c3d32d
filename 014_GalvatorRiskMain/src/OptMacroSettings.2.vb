Option Strict On

''' <summary>
''' Keeps the start, after-storage and finish macros in the hidden sheet. Each name and its
''' enabled flag are stored separately, so a name survives while disabled and a flag can be on
''' with no name.
''' </summary>
Public Class OptMacroSettingsInWorkbook
    Inherits OptMacroSettings

    Sub New(ByVal p_Model As OptModelInWorkbook)
        MyBase.New(p_Model)
        m_ModelInWorkbook = p_Model
    End Sub
    Protected ReadOnly m_ModelInWorkbook As OptModelInWorkbook

    Public Overrides Property StartMacroEnabled As Boolean
        Get
            ' Reads go through HiddenSheet, which creates the sheet with user defaults when it
            ' is missing.
            Return m_ModelInWorkbook.HiddenSheet.MacroSettings_StartMacroEnabled
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet.MacroSettings_StartMacroEnabled = value
        End Set
    End Property

    Public Overrides Property StartMacro As String
        Get
            Return m_ModelInWorkbook.HiddenSheet.MacroSettings_StartMacro
        End Get
        Set(value As String)
            ' Names are stored as given, with no check that a macro of that name exists.
            m_ModelInWorkbook.HiddenSheet.MacroSettings_StartMacro = value
        End Set
    End Property

    Public Overrides Property AfterStorageMacroEnabled As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet.MacroSettings_AfterStorageMacroEnabled
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet.MacroSettings_AfterStorageMacroEnabled = value
        End Set
    End Property

    Public Overrides Property AfterStorageMacro As String
        Get
            Return m_ModelInWorkbook.HiddenSheet.MacroSettings_AfterStorageMacro
        End Get
        Set(value As String)
            m_ModelInWorkbook.HiddenSheet.MacroSettings_AfterStorageMacro = value
        End Set
    End Property

    Public Overrides Property FinishMacroEnabled As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet.MacroSettings_FinishMacroEnabled
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet.MacroSettings_FinishMacroEnabled = value
        End Set
    End Property

    Public Overrides Property FinishMacro As String
        Get
            Return m_ModelInWorkbook.HiddenSheet.MacroSettings_FinishMacro
        End Get
        Set(value As String)
            m_ModelInWorkbook.HiddenSheet.MacroSettings_FinishMacro = value
        End Set
    End Property
End Class

''' <summary>
''' Keeps the macro settings in fields. Flags start False and names start as Nothing, not "", so
''' callers must handle a null name.
''' </summary>
Public Class OptMacroSettingsInMemory
    Inherits OptMacroSettings

    Sub New(ByVal p_Model As OptModelInMemory)
        MyBase.New(p_Model)
    End Sub

    Private m_StartMacroEnabled As Boolean
    Public Overrides Property StartMacroEnabled As Boolean
        Get
            Return m_StartMacroEnabled
        End Get
        Set(value As Boolean)
            m_StartMacroEnabled = value
        End Set
    End Property

    Private m_StartMacro As String
    Public Overrides Property StartMacro As String
        Get
            Return m_StartMacro
        End Get
        Set(value As String)
            m_StartMacro = value
        End Set
    End Property

    Private m_AfterStorageMacroEnabled As Boolean
    Public Overrides Property AfterStorageMacroEnabled As Boolean
        Get
            Return m_AfterStorageMacroEnabled
        End Get
        Set(value As Boolean)
            m_AfterStorageMacroEnabled = value
        End Set
    End Property

    Private m_AfterStorageMacro As String
    Public Overrides Property AfterStorageMacro As String
        Get
            Return m_AfterStorageMacro
        End Get
        Set(value As String)
            m_AfterStorageMacro = value
        End Set
    End Property

    Private m_FinishMacroEnabled As Boolean
    Public Overrides Property FinishMacroEnabled As Boolean
        Get
            Return m_FinishMacroEnabled
        End Get
        Set(value As Boolean)
            m_FinishMacroEnabled = value
        End Set
    End Property

    Private m_FinishMacro As String
    Public Overrides Property FinishMacro As String
        Get
            Return m_FinishMacro
        End Get
        Set(value As String)
            m_FinishMacro = value
        End Set
    End Property
End Class
