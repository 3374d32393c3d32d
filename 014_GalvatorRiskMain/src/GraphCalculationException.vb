Imports Galvator.Risk
Imports Galvator.DT.Simulation
Imports Galvator.DT.Core
Imports Galvator.DT.Simulation.OutputSimResults
Imports Galvator.DT.CoreStrings

''' <summary>An exception that can occur during an attempt to build a graph, representing a fatal failure to build
''' the requested graph</summary>
''' <remarks>This exception indicates complete failure of the requested graph generation.  This exception is thrown,
''' for example, if calculations that form the basis of the graph's data are canceled.
''' 
''' A reason for this failure is supplied, to support the creation of an appropriate message to the user.</remarks>
Public Class GraphCalculationException
	Inherits PalDisplayableException

	''' <summary>
	''' Set once in the constructor; Message maps it to a localized string.
	''' </summary>
	Private m_Status As GraphCalculationStatus
	Private m_StringServer As StringServer

	''' <summary>Given the status of the regression results, report an exception if and only if there is
	''' something amiss that blocks good regression results from being generated.  This can be either
	''' a failure of the regression or the inability to construct a regression due to problems with the
	''' data.</summary>
	''' <param name="p_OutputResult"></param>
	''' <param name="p_Status"></param>
	''' <remarks>This routine can be useful when regression sources are not on a standard report.
	''' If the regression sources are on a standard report, the exception must be avoided to allow
	''' for the normal provision of regression errors in the report.</remarks>
	Public Shared Sub ThrowIfBadRegressionsResultsStatus(ByVal p_OutputResult As SimulatedResult, ByVal p_Status As StepwiseRegressionResults.ResultsStatus)
		' Returns without throwing for OK and for any status not listed here, so callers treat
		' those as usable results.
		Select Case p_Status
			' A user cancel and a software cancel both report as Canceled.
			Case StepwiseRegressionResults.ResultsStatus.cancelledWithNoResults, StepwiseRegressionResults.ResultsStatus.cancelledWithResults
				Throw New GraphCalculationException(p_OutputResult.Context, GraphCalculationStatus.Canceled)
			Case StepwiseRegressionResults.ResultsStatus.manyIterationsRemoved
				Dim l_NumError As Integer
				Dim l_NumFiltered As Integer

				l_NumError = p_OutputResult.Statistics.NumErrorValues
				l_NumFiltered = p_OutputResult.Statistics.NumFilteredValues

				' Errors only gives TooManyErrorValues and filtered only gives
				' TooManyFilteredValues. Both or neither fall through to the generic
				' TooManyRemovedValues.
				If l_NumError > 0 And l_NumFiltered = 0 Then
					Throw New GraphCalculationException(p_OutputResult.Context, GraphCalculationStatus.TooManyErrorValues)
				ElseIf l_NumError = 0 And l_NumFiltered > 0 Then
					Throw New GraphCalculationException(p_OutputResult.Context, GraphCalculationStatus.TooManyFilteredValues)
				Else
					' make it the default -- the most generic reason
					Throw New GraphCalculationException(p_OutputResult.Context, GraphCalculationStatus.TooManyRemovedValues)
				End If

			' A regression with no sources reports as NoPrecedents, meaning nothing feeds the
			' output.
			Case StepwiseRegressionResults.ResultsStatus.noDependantData
				Throw New GraphCalculationException(p_OutputResult.Context, GraphCalculationStatus.NoPrecedents)
			Case StepwiseRegressionResults.ResultsStatus.OK
				' nothing to say on this (the no sources are noted above.)
		End Select
	End Sub

	''' <summary>Construct an exception with the specified reason for failure</summary>
	''' <param name="p_Context">Program context</param>
	''' <param name="p_Status">Reason for the failure</param>
	Public Sub New(ByVal p_Context As RiskContext, ByVal p_Status As GraphCalculationStatus)
		MyBase.New()
		m_Status = p_Status
		' The string server is created here, so p_Context must not be Nothing. Message looks
		' its strings up later.
		m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Risk_Queries, "GraphCalculationException")
	End Sub

	Public ReadOnly Property Status() As GraphCalculationStatus
		Get
			Return m_Status
		End Get
	End Property

	Public Overrides ReadOnly Property Message() As String
		Get
			' Each status reads its own resource key. Any status without a case,
			' CalculationError included, gets the generic graphing error text.
			Select Case m_Status
				Case GraphCalculationStatus.OK
					Return m_StringServer.ResourceString("Message_OK")
				Case GraphCalculationStatus.NoInputs
					Return m_StringServer.ResourceString("Message_NoInputs")
				Case GraphCalculationStatus.NoCollectedInputs
					Return m_StringServer.ResourceString("Message_NoCollectedInputs")
				Case GraphCalculationStatus.NoSignificantInputs
					Return m_StringServer.ResourceString("Message_NoSignificantInputs")
				Case GraphCalculationStatus.Canceled
					Return m_StringServer.ResourceString("Message_CalculationCanceled")
				Case GraphCalculationStatus.TooManyErrorValues
					Return m_StringServer.ResourceString("Message_TooManyErrorValues")
				Case GraphCalculationStatus.TooManyFilteredValues
					Return m_StringServer.ResourceString("Message_TooManyFilteredValues")
				Case GraphCalculationStatus.TooManyRemovedValues
					Return m_StringServer.ResourceString("Message_TooManyRemovedValues")
				Case GraphCalculationStatus.NoPrecedents
					Return m_StringServer.ResourceString("Message_NoPrecedents")
				Case GraphCalculationStatus.NotEnoughData
					Return m_StringServer.ResourceString("Message_NotEnoughData")
				Case GraphCalculationStatus.UngraphableRiskCompound
					Return m_StringServer.ResourceString("Message_UngraphableRiskCompound")
				Case GraphCalculationStatus.UngraphableRiskMakeInput
					Return m_StringServer.ResourceString("Message_UngraphableRiskMakeInput")
				Case Else
					Return m_StringServer.ResourceString("Message_GraphingCalculationError")
			End Select
		End Get
	End Property

End Class
