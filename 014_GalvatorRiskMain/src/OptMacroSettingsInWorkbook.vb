' Two stores for the five macro hooks an optimization can name: start, after storage, finish,
' before recalculation and after recalculation. Each hook is a pair made of an enabled flag and a
' macro name. OptMacroSettingsInWorkbook passes every property straight to the model's hidden
' sheet, creating that sheet with user defaults on first access. OptMacroSettingsInMemory keeps
' the same pairs in fields. Neither variant checks the values, and a flag and its name are set
' independently of each other.
Partial Public Class OptMacroSettingsInWorkbook
    Inherits OptMacroSettings

    Sub New(p_Model As OptModelInWorkbook)
        MyBase.New(CType(p_Model, OptModelInWorkbook))
        m_ModelInWorkbook = p_Model
    End Sub

    Overrides Property StartMacroEnabled As Boolean
        Get
            ' Even reading a flag goes through HiddenSheet(), so on a workbook without the sheet
            ' this getter first creates it and applies user defaults.
            Return m_ModelInWorkbook.HiddenSheet().MacroSettings_StartMacroEnabled
        End Get
        Set(value As Boolean)
            ' The flag and the name are stored separately, so turning a hook off keeps its macro
            ' name for when it is turned back on.
            m_ModelInWorkbook.HiddenSheet().MacroSettings_StartMacroEnabled = value
        End Set
    End Property

    Overrides Property StartMacro As String
        Get
            ' The name is passed through unchanged; nothing here checks that it is non-empty or
            ' refers to an existing macro.
            Return m_ModelInWorkbook.HiddenSheet().MacroSettings_StartMacro
        End Get
        Set(value As String)
            ' Each setter writes to the sheet immediately, so the change sits in the workbook's
            ' worksheet contents with no separate save step in this class.
            m_ModelInWorkbook.HiddenSheet().MacroSettings_StartMacro = value
        End Set
    End Property

    Overrides Property AfterStorageMacroEnabled As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet().MacroSettings_AfterStorageMacroEnabled
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet().MacroSettings_AfterStorageMacroEnabled = value
        End Set
    End Property

    Overrides Property AfterStorageMacro As String
        Get
            Return m_ModelInWorkbook.HiddenSheet().MacroSettings_AfterStorageMacro
        End Get
        Set(value As String)
            m_ModelInWorkbook.HiddenSheet().MacroSettings_AfterStorageMacro = value
        End Set
    End Property

    Overrides Property FinishMacroEnabled As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet().MacroSettings_FinishMacroEnabled
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet().MacroSettings_FinishMacroEnabled = value
        End Set
    End Property

    Overrides Property FinishMacro As String
        Get
            Return m_ModelInWorkbook.HiddenSheet().MacroSettings_FinishMacro
        End Get
        Set(value As String)
            m_ModelInWorkbook.HiddenSheet().MacroSettings_FinishMacro = value
        End Set
    End Property

    Overrides Property BeforeRecalculationMacroEnabled As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet().MacroSettings_BeforeRecalculationMacroEnabled
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet().MacroSettings_BeforeRecalculationMacroEnabled = value
        End Set
    End Property

    Overrides Property BeforeRecalculationMacro As String
        Get
            Return m_ModelInWorkbook.HiddenSheet().MacroSettings_BeforeRecalculationMacro
        End Get
        Set(value As String)
            m_ModelInWorkbook.HiddenSheet().MacroSettings_BeforeRecalculationMacro = value
        End Set
    End Property

    Overrides Property AfterRecalculationMacroEnabled As Boolean
        Get
            Return m_ModelInWorkbook.HiddenSheet().MacroSettings_AfterRecalculationMacroEnabled
        End Get
        Set(value As Boolean)
            m_ModelInWorkbook.HiddenSheet().MacroSettings_AfterRecalculationMacroEnabled = value
        End Set
    End Property

    Overrides Property AfterRecalculationMacro As String
        Get
            Return m_ModelInWorkbook.HiddenSheet().MacroSettings_AfterRecalculationMacro
        End Get
        Set(value As String)
            m_ModelInWorkbook.HiddenSheet().MacroSettings_AfterRecalculationMacro = value
        End Set
    End Property

End Class
Partial Public Class OptMacroSettingsInMemory
    Inherits OptMacroSettings

    Sub New(p_Model As OptModelInMemory)
        ' The model goes only to the base constructor; this variant stores every hook in its own
        ' fields.
        MyBase.New(CType(p_Model, OptModelInMemory))
    End Sub

    Overrides Property StartMacroEnabled As Boolean
        Get
            Return m_StartMacroEnabled
        End Get
        Set(value As Boolean)
            m_StartMacroEnabled = value
        End Set
    End Property

    Overrides Property StartMacro As String
        Get
            Return m_StartMacro
        End Get
        Set(value As String)
            m_StartMacro = value
        End Set
    End Property

    Overrides Property AfterStorageMacroEnabled As Boolean
        Get
            Return m_AfterStorageMacroEnabled
        End Get
        Set(value As Boolean)
            ' Setting the flag does not touch AfterStorageMacro, and setting the name does not
            ' touch the flag.
            m_AfterStorageMacroEnabled = value
        End Set
    End Property

    Overrides Property AfterStorageMacro As String
        Get
            Return m_AfterStorageMacro
        End Get
        Set(value As String)
            m_AfterStorageMacro = value
        End Set
    End Property

    Overrides Property FinishMacroEnabled As Boolean
        Get
            Return m_FinishMacroEnabled
        End Get
        Set(value As Boolean)
            m_FinishMacroEnabled = value
        End Set
    End Property

    Overrides Property FinishMacro As String
        Get
            Return m_FinishMacro
        End Get
        Set(value As String)
            m_FinishMacro = value
        End Set
    End Property

    Overrides Property BeforeRecalculationMacroEnabled As Boolean
        Get
            ' m_BeforeRecalculationMacroEnabled has no initializer, so this reads False until it
            ' is set.
            Return m_BeforeRecalculationMacroEnabled
        End Get
        Set(value As Boolean)
            m_BeforeRecalculationMacroEnabled = value
        End Set
    End Property

    Overrides Property BeforeRecalculationMacro As String
        Get
            ' This reads Nothing until a name is assigned, so code that compares it must allow for
            ' Nothing.
            Return m_BeforeRecalculationMacro
        End Get
        Set(value As String)
            m_BeforeRecalculationMacro = value
        End Set
    End Property

    Overrides Property AfterRecalculationMacroEnabled As Boolean
        Get
            Return m_AfterRecalculationMacroEnabled
        End Get
        Set(value As Boolean)
            m_AfterRecalculationMacroEnabled = value
        End Set
    End Property

    Overrides Property AfterRecalculationMacro As String
        Get
            Return m_AfterRecalculationMacro
        End Get
        Set(value As String)
            m_AfterRecalculationMacro = value
        End Set
    End Property

    ''' <summary>
    ''' These four fields back the two recalculation hooks; because they have no initializers, they
    ''' start as False and Nothing.
    ''' </summary>
    Private m_BeforeRecalculationMacroEnabled As Boolean
    Private m_BeforeRecalculationMacro As String
    Private m_AfterRecalculationMacroEnabled As Boolean
    Private m_AfterRecalculationMacro As String

End Class
