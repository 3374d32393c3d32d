' Pairs two simulated results for a scatter comparison and enforces that both come from the same
' simulation. TwoDSimulatedResultReference holds the two references and checks their sim indexes
' on construction, or rebuilds both for another index. TwoDSimulatedResult resolves a reference
' pair through the context's SimulationResults, optionally forcing both sides to one index, then
' checks the resolved results again. It also builds a localized graph title from the two results.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

Friend Class TwoDSimulatedResult

	''' <summary>
	''' A negative p_AlternateSimIndex (the default -1) lets each side use its own reference's
	''' SimIndex; any other value forces both sides to that index.
	''' </summary>
	Public Sub New(ByVal p_Context As RiskContext, ByVal p_CurveSource As TwoDSimulatedResultReference, Optional ByVal p_AlternateSimIndex As Integer = -1)
        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.TwoDSimulatedResult, "TwoDSimulatedResult")
        'Two separate SimulatedResults are stored inside this one us

        m_X = p_Context.SimulationResults.SimulatedResult(p_CurveSource.X, If(p_AlternateSimIndex < 0, p_CurveSource.X.SimIndex, p_AlternateSimIndex))
		m_Y = p_Context.SimulationResults.SimulatedResult(p_CurveSource.Y, If(p_AlternateSimIndex < 0, p_CurveSource.Y.SimIndex, p_AlternateSimIndex))

		' The check runs on the resolved results, so X's index can stand for the pair in SimIndex
		' and SimulationName.
		If m_X.SimulationIndex <> m_Y.SimulationIndex Then Throw New PalDisplayableException(m_StringServer.ResourceString("Message_TwoVarsSameSimulationException"))
	End Sub

	Public ReadOnly Property SimIndex As Integer
		Get
			Return X.SimulationIndex
		End Get
	End Property

	Public ReadOnly Property X As SimulatedResult
		Get
			Return m_X
		End Get
	End Property

	Public ReadOnly Property Y As SimulatedResult
		Get
			Return m_Y
		End Get
	End Property

	''' <summary>
	''' The resource title takes Y's description first and X's second. The simulation name is
	''' appended in parentheses only when the flag is set and X's native item has more than one sim.
	''' </summary>
	Default Public ReadOnly Property GraphDescription(ByVal p_QualifyWithSimulationNameIfMoreThanOneSimulation As Boolean) As String
		Get
			Dim strResult As String = m_StringServer.ResourceString("Title_ScatterComparison", m_Y.DescriptionForGraph(False), m_X.DescriptionForGraph(False))

			If p_QualifyWithSimulationNameIfMoreThanOneSimulation AndAlso m_X.NativeItem.Sims.Length > 1 Then strResult &= " (" & m_X.SimulationName & ")"

			Return strResult
		End Get
	End Property

	'Return the Simulation Name of the Simulated Resul.  Wrapper for Simulated Results .SimulationName
	Public ReadOnly Property SimulationName As String
		Get
			Return m_X.SimulationName
		End Get
	End Property

#Region " Private Members "

    Private m_X As SimulatedResult
    Private m_Y As SimulatedResult

    Private m_StringServer As StringServer

#End Region

End Class

Public Class TwoDSimulatedResultReference

	''' <summary>
	''' Rejects a pair whose references point at different simulations, so X.SimIndex alone can
	''' serve as the pair's index.
	''' </summary>
	Public Sub New(ByVal p_Context As RiskContext, ByVal p_X As SimulatedResultReference, ByVal p_Y As SimulatedResultReference)
		If p_X.SimIndex <> p_Y.SimIndex Then Throw New PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.TwoDSimulatedResult, "TwoDSimulatedResult_Message_TwoVarsSameSimulationException"))

		_X = p_X
		_Y = p_Y
	End Sub

	''' <summary>
	''' Rebuilds both sides with the same index, and no mismatch check runs here.
	''' </summary>
	Public Sub New(ByVal p_Original As TwoDSimulatedResultReference, p_DifferentSimIndex As Integer)
		_X = New SimulatedResultReference(p_Original.X, p_DifferentSimIndex)
		_Y = New SimulatedResultReference(p_Original.Y, p_DifferentSimIndex)
	End Sub

	Public ReadOnly Property X As SimulatedResultReference

	Public ReadOnly Property Y As SimulatedResultReference

	Public ReadOnly Property SimIndex As Integer
		Get
			Return X.SimIndex
		End Get
	End Property

End Class
