' Provides shared helpers that turn the window size preference into a scale factor. The default
' form position is anchored to the Excel window and scaled by that factor only when the instance
' flag is set.
Imports Galvator.Risk.MainUI
Imports Galvator.DT.CoreUI


Partial Class WindowController
	Inherits DT.XLUtil.AddinModelessWindowController

#Region "Shared Utility Methods"

	Public Shared ReadOnly Property InflationFactorFromWindowSize(p_WindowSize As WindowSize) As Double
		Get
			' Small gives 0.88 and Large gives 1.2; any other value falls through to the
			' exception.
			Select Case p_WindowSize
				Case WindowSize.Small
					Return 0.88
				Case WindowSize.Medium
					Return 1.0
				Case WindowSize.Large
					Return 1.2
			End Select
			Throw New ArgumentOutOfRangeException("WindowSize")
		End Get
	End Property

	Public Shared ReadOnly Property InflationFactorFromCurrentUserPreference As Double
		Get
			Return InflationFactorFromWindowSize(g_Context.Preferences.WindowDefaultSize)
		End Get
	End Property

#End Region

#Region "Form Layout"

	''' <summary>
	''' When False, the default position uses factor 1.0 whatever the user's window size preference.
	''' </summary>
	Private m_RespectWindowDefaultSizeApplicationSetting As Boolean
	Protected Overrides ReadOnly Property DefaultFormPosition As FormPosition
		Get
			Dim inflationFactor As Double = 1.0
			If m_RespectWindowDefaultSizeApplicationSetting Then
				inflationFactor = InflationFactorFromCurrentUserPreference
			End If
			Return New FormPosition(g_Context.ExcelHwnd, inflationFactor)
		End Get
	End Property

#End Region

End Class
