' Macro settings for five points of a run: start, after storage, finish, before recalculation and
' after recalculation. Each point has an enabled flag plus a macro name, held in fields of this
' object only. No setter validates or alters its value, so an empty or Nothing name is stored as
' given. A name can also be set while its flag is off.
Option Strict On
Option Explicit On

Public Class OptMacroSettingsInMemory
	Inherits OptMacroSettings

   Public Sub New(ByVal p_Model As OptModelInMemory)
     MyBase.New(p_Model)
   End Sub

   ''' <summary>
   ''' The flag and the name are independent. Turning the flag off keeps the stored name, so the
   ''' name is still there when the flag is turned back on.
   ''' </summary>
   Overrides Property StartMacroEnabled() As Boolean
     Get
       Return m_StartMacroEnabled
     End Get
     Set(ByVal Value As Boolean)
       m_StartMacroEnabled = Value
     End Set
   End Property

   Overrides Property StartMacro() As String
     Get
       Return m_StartMacro
     End Get
     Set(ByVal Value As String)
       m_StartMacro = Value
     End Set
   End Property

   Overrides Property AfterStorageMacroEnabled() As Boolean
     Get
       Return m_AfterStorageMacroEnabled
     End Get
     Set(ByVal Value As Boolean)
       m_AfterStorageMacroEnabled = Value
     End Set
   End Property

   Overrides Property AfterStorageMacro() As String
     Get
       Return m_AfterStorageMacro
     End Get
     Set(ByVal Value As String)
       m_AfterStorageMacro = Value
     End Set
   End Property

   Overrides Property FinishMacroEnabled() As Boolean
     Get
       Return m_FinishMacroEnabled
     End Get
     Set(ByVal Value As Boolean)
       m_FinishMacroEnabled = Value
     End Set
   End Property

   Overrides Property FinishMacro() As String
     Get
       Return m_FinishMacro
     End Get
     Set(ByVal Value As String)
       m_FinishMacro = Value
     End Set
   End Property

   ''' <summary>
   ''' The two recalculation pairs follow the same pattern as the three pairs above. Nothing ties a
   ''' before macro to its after macro.
   ''' </summary>
   Overrides Property BeforeRecalculationMacroEnabled() As Boolean
     Get
       Return m_BeforeRecalculationMacroEnabled
     End Get
     Set(ByVal Value As Boolean)
       m_BeforeRecalculationMacroEnabled = Value
     End Set
   End Property

   Overrides Property BeforeRecalculationMacro() As String
     Get
       Return m_BeforeRecalculationMacro
     End Get
     Set(ByVal Value As String)
       m_BeforeRecalculationMacro = Value
     End Set
   End Property

   Overrides Property AfterRecalculationMacroEnabled() As Boolean
     Get
       Return m_AfterRecalculationMacroEnabled
     End Get
     Set(ByVal Value As Boolean)
       m_AfterRecalculationMacroEnabled = Value
     End Set
   End Property

   Overrides Property AfterRecalculationMacro() As String
     Get
       Return m_AfterRecalculationMacro
     End Get
     Set(ByVal Value As String)
       m_AfterRecalculationMacro = Value
     End Set
   End Property
 End Class
