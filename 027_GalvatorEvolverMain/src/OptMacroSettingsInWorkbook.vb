' Macro settings for five points of a run, each an enabled flag plus a macro name, stored in the
' workbook's hidden sheet through the model's default HiddenSheet property with no local copy.
' Each get or set passes True, so the first access on a workbook without the sheet creates it and
' applies user defaults. No value is validated or changed on the way, so the sheet holds exactly
' what callers pass.
Option Strict On
Option Explicit On

Public Class OptMacroSettingsInWorkbook
  Inherits OptMacroSettings

  ''' <summary>
  ''' Keeps the typed workbook model so the accessors can use its default HiddenSheet property. The
  ''' base constructor receives the same model.
  ''' </summary>
  Public Sub New(ByVal p_Model As OptModelInWorkbook)
    MyBase.New(p_Model)
    m_ModelInWorkbook = p_Model
  End Sub

  ''' <summary>
  ''' Because the getter passes True, even reading this flag on a workbook without the hidden sheet
  ''' adds that sheet and resets the settings to user defaults.
  ''' </summary>
  Overrides Property StartMacroEnabled() As Boolean
    Get
      Return m_ModelInWorkbook(True).MacroSettings_StartMacroEnabled
    End Get
    Set(ByVal Value As Boolean)
      m_ModelInWorkbook(True).MacroSettings_StartMacroEnabled = Value
    End Set
  End Property

  ''' <summary>
  ''' An empty or Nothing macro name is written to the sheet unchanged.
  ''' </summary>
  Overrides Property StartMacro() As String
    Get
      Return m_ModelInWorkbook(True).MacroSettings_StartMacro
    End Get
    Set(ByVal Value As String)
      m_ModelInWorkbook(True).MacroSettings_StartMacro = Value
    End Set
  End Property

  Overrides Property AfterStorageMacroEnabled() As Boolean
    Get
      Return m_ModelInWorkbook(True).MacroSettings_AfterStorageMacroEnabled
    End Get
    Set(ByVal Value As Boolean)
      m_ModelInWorkbook(True).MacroSettings_AfterStorageMacroEnabled = Value
    End Set
  End Property

  Overrides Property AfterStorageMacro() As String
    Get
      Return m_ModelInWorkbook(True).MacroSettings_AfterStorageMacro
    End Get
    Set(ByVal Value As String)
      m_ModelInWorkbook(True).MacroSettings_AfterStorageMacro = Value
    End Set
  End Property

  Overrides Property FinishMacroEnabled() As Boolean
    Get
      Return m_ModelInWorkbook(True).MacroSettings_FinishMacroEnabled
    End Get
    Set(ByVal Value As Boolean)
      m_ModelInWorkbook(True).MacroSettings_FinishMacroEnabled = Value
    End Set
  End Property

  Overrides Property FinishMacro() As String
    Get
      Return m_ModelInWorkbook(True).MacroSettings_FinishMacro
    End Get
    Set(ByVal Value As String)
      m_ModelInWorkbook(True).MacroSettings_FinishMacro = Value
    End Set
  End Property

  Overrides Property BeforeRecalculationMacroEnabled() As Boolean
    Get
      Return m_ModelInWorkbook(True).MacroSettings_BeforeRecalculationMacroEnabled
    End Get
    Set(ByVal Value As Boolean)
      m_ModelInWorkbook(True).MacroSettings_BeforeRecalculationMacroEnabled = Value
    End Set
  End Property

  Overrides Property BeforeRecalculationMacro() As String
    Get
      Return m_ModelInWorkbook(True).MacroSettings_BeforeRecalculationMacro
    End Get
    Set(ByVal Value As String)
      m_ModelInWorkbook(True).MacroSettings_BeforeRecalculationMacro = Value
    End Set
  End Property

  Overrides Property AfterRecalculationMacroEnabled() As Boolean
    Get
      Return m_ModelInWorkbook(True).MacroSettings_AfterRecalculationMacroEnabled
    End Get
    Set(ByVal Value As Boolean)
      m_ModelInWorkbook(True).MacroSettings_AfterRecalculationMacroEnabled = Value
    End Set
  End Property

  Overrides Property AfterRecalculationMacro() As String
    Get
      Return m_ModelInWorkbook(True).MacroSettings_AfterRecalculationMacro
    End Get
    Set(ByVal Value As String)
      m_ModelInWorkbook(True).MacroSettings_AfterRecalculationMacro = Value
    End Set
  End Property
End Class
