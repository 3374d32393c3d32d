' Exposes the macro hooks of one model workbook to COM clients: for each of five points (start,
' before recalculation, after recalculation, after storage, finish) there is a macro name and a
' separate enabled flag. Every accessor casts the workbook's inner object to Main.OptModel again
' and reads or writes OptimizationSettings.Macro, so the wrapper holds no copy and a change shows
' up at once. This class forwards a name and its flag as separate calls and never sets one from
' the other.
Imports System.Runtime.InteropServices

''' <summary>
''' AutoDual exposes a dual interface built from the public members, so changing their set or order
''' changes the interface that early-bound COM clients compile against.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class OptMacroSettings

    ''' <summary>
    ''' Set once by the constructor; an inner object that is Nothing makes every accessor throw
    ''' NullReferenceException, and one that is not an OptModel makes the cast throw
    ''' InvalidCastException.
    ''' </summary>
    Private m_ModelWorkbook As OptModelWorkbook

    ''' <summary>
    ''' Friend keeps construction inside this assembly, so COM and outside callers cannot create one
    ''' directly.
    ''' </summary>
    Friend Sub New(ByVal ModelWorkbook As OptModelWorkbook)
        m_ModelWorkbook = ModelWorkbook
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)

    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode
    End Function

    ''' <summary>
    ''' Hidden from COM and left as Object's reference equality, so two wrappers over the same
    ''' workbook compare unequal.
    ''' </summary>
    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Set the flag together with the name: a caller who sets only one leaves the other at whatever
    ''' the model already held.
    ''' </summary>
    Public Property AfterRecalculationMacroEnabled() As Boolean
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.AfterRecalculationMacroEnabled
        End Get
        Set(ByVal Value As Boolean)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.AfterRecalculationMacroEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' The string passes through unchanged; no trimming, empty check or check that the macro exists
    ''' happens here, so Nothing or an unknown name reaches the model as given.
    ''' </summary>
    Public Property AfterRecalculationMacro() As String
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.AfterRecalculationMacro
        End Get
        Set(ByVal Value As String)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.AfterRecalculationMacro = Value
        End Set
    End Property

    Public Property AfterStorageMacroEnabled() As Boolean
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.AfterStorageMacroEnabled
        End Get
        Set(ByVal Value As Boolean)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.AfterStorageMacroEnabled = Value
        End Set
    End Property

    Public Property AfterStorageMacro() As String
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.AfterStorageMacro
        End Get
        Set(ByVal Value As String)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.AfterStorageMacro = Value
        End Set
    End Property

    Public Property BeforeRecalculationMacroEnabled() As Boolean
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.BeforeRecalculationMacroEnabled
        End Get
        Set(ByVal Value As Boolean)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.BeforeRecalculationMacroEnabled = Value
        End Set
    End Property

    Public Property BeforeRecalculationMacro() As String
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.BeforeRecalculationMacro
        End Get
        Set(ByVal Value As String)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.BeforeRecalculationMacro = Value
        End Set
    End Property

    Public Property FinishMacroEnabled() As Boolean
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.FinishMacroEnabled
        End Get
        Set(ByVal Value As Boolean)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.FinishMacroEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Like the other names, the finish macro is stored in the model even while FinishMacroEnabled
    ''' is False.
    ''' </summary>
    Public Property FinishMacro() As String
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.FinishMacro
        End Get
        Set(ByVal Value As String)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.FinishMacro = Value
        End Set
    End Property

    Public Property StartMacroEnabled() As Boolean
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.StartMacroEnabled
        End Get
        Set(ByVal Value As Boolean)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.StartMacroEnabled = Value
        End Set
    End Property

    Public Property StartMacro() As String
        Get
            Return CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.StartMacro
        End Get
        Set(ByVal Value As String)
            CType(m_ModelWorkbook.InnerObject, Main.OptModel).OptimizationSettings.Macro.StartMacro = Value
        End Set
    End Property

End Class
