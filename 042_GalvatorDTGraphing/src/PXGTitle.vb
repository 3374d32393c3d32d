' Holds a graph title made of a main line and a description line, each with its own trimmed text,
' font and display flag, and exposes each font's color. The title owns both fonts: Dispose
' releases them once and sets a flag that CheckDisposed turns into an ObjectDisposedException for
' callers that check it.
Option Strict Off
Option Explicit On

Friend Class PXGTitle
	Implements System.IDisposable
	
	Private m_MainText As String
	Private m_DescriptionText As String
	
	Private m_MainFont As PXGFont
	Private m_DescriptionFont As PXGFont
	
	Private m_DisplayMainText As Boolean
	Private m_DisplayDescriptionText As Boolean
	
	Public Property MainText() As String
		Get
			Dim curReturn As String
			
			curReturn = String.Empty
			On Error Resume Next
			curReturn = m_MainText
			
			MainText = curReturn
		End Get
		Set(ByVal newValue As String)
			' Trim strips leading and trailing spaces and turns Nothing into an empty string;
			' before any set, the getter returns Nothing.
			m_MainText = Trim(newValue)
		End Set
	End Property
	
	Public Property DescriptionText() As String
		Get
			Dim curReturn As String
			
			curReturn = String.Empty
			On Error Resume Next
			curReturn = m_DescriptionText
			
			DescriptionText = curReturn
		End Get
		Set(ByVal newValue As String)
			m_DescriptionText = Trim(newValue)
		End Set
	End Property
	
	Public Property MainFont() As PXGFont
		Get
			On Error Resume Next
			MainFont = m_MainFont
		End Get
		Set(ByVal Value As PXGFont)
			m_MainFont = Value
		End Set
	End Property
	
	Public Property DescriptionFont() As PXGFont
		Get
			On Error Resume Next
			DescriptionFont = m_DescriptionFont
		End Get
		Set(ByVal Value As PXGFont)
			m_DescriptionFont = Value
		End Set
	End Property
	
	Public ReadOnly Property MainColor() As Integer
		Get
			On Error Resume Next
			' Once Dispose has released the fonts, reading Color fails and the error is skipped,
			' so 0 is returned instead of an exception.
			MainColor = m_MainFont.Color
		End Get
	End Property
	
	Public ReadOnly Property DescriptionColor() As Integer
		Get
			On Error Resume Next
			DescriptionColor = m_DescriptionFont.Color
		End Get
	End Property
	
	Public Property DisplayMainText() As Boolean
		Get
			DisplayMainText = m_DisplayMainText
		End Get
		Set(ByVal newValue As Boolean)
			m_DisplayMainText = newValue
		End Set
	End Property
	
	Public Property DisplayDescriptionText() As Boolean
		Get
			DisplayDescriptionText = m_DisplayDescriptionText
		End Get
		Set(ByVal newValue As Boolean)
			m_DisplayDescriptionText = newValue
		End Set
	End Property
	
	Private m_Disposed As Boolean
	
	Public Sub New()
		MyBase.New()
		
		' Both fonts exist from construction, so the color getters work until Dispose clears them.
		m_MainFont = New PXGFont
		m_DescriptionFont = New PXGFont
	End Sub
	
	Friend Overloads Sub Dispose() Implements IDisposable.Dispose
		' The flag turns repeated calls into no-ops, so each font is released only once.
		If Not m_Disposed Then
			DisposeUnmanagedResources()
			m_Disposed = True
			GC.SuppressFinalize(Me)
		End If
	End Sub
	
	Friend Sub CheckDisposed()
		If m_Disposed Then
			Throw New ObjectDisposedException(Me.GetType().Name)
		End If
	End Sub
	
	Private Sub DisposeUnmanagedResources()
		' Errors from either font's Dispose are swallowed, so Dispose still sets the flag. On Error
		' GoTo 0 then restores normal error handling.
		On Error Resume Next
		If m_MainFont IsNot Nothing Then
			m_MainFont.Dispose()
			m_MainFont = Nothing
		End If
		If m_DescriptionFont IsNot Nothing Then
			m_DescriptionFont.Dispose()
			m_DescriptionFont = Nothing
		End If
		On Error GoTo 0
	End Sub
	
End Class
