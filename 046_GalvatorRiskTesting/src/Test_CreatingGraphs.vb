Imports Galvator.Risk.XDK
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Tests for the chapter "Creating Graphs" as presented in the Simulation User Guide
''' </summary>
''' <remarks></remarks>
Public Class Test_CreatingGraphs : Inherits TestSet

#Region "Tests"

#Region "Simulation Results"

#Region "Distribution graphs"

''' <summary>
''' Test_CreatingGraphs_DistributionOutputHistogram test
''' </summary>
''' <param name="p_TestHelper">is in stContext.TestHelper. Used for the test assertions and setting the Actual value.</param>
''' <remarks></remarks>
Public Shared Sub Test_CreatingGraphs_DistributionOutputHistogram(p_TestHelper As ITestHelper)
	Test_CreatingGraphs_DistributionOutput(p_TestHelper, 0)	' 0 = DistributionsDisplayFormat.Histogram
End Sub

''' <summary>
''' Test_CreatingGraphs_DistributionOutputCumulativeAsc test
''' </summary>
''' <param name="p_TestHelper">is in stContext.TestHelper. Used for the test assertions and setting the Actual value.</param>
''' <remarks></remarks>
Public Shared Sub Test_CreatingGraphs_DistributionOutputCumulativeAsc(p_TestHelper As ITestHelper)
	Test_CreatingGraphs_DistributionOutput(p_TestHelper, 1)	' 1 = DistributionsDisplayFormat.CumulativeAscending
End Sub

''' <summary>
''' Test_CreatingGraphs_DistributionOutput overload. Generates either a histogram or cumulative asc for simulation result values only for all 4 test versions.
''' </summary>
''' <param name="p_TestHelper">is in stContext.TestHelper. Used for the test assertions and setting the Actual value.</param>
''' <param name="p_DisplayType">Simulation Result Distribution types.<ul><li>0 = DistributionsDisplayFormat.Histogram</li><li>1 = DistributionsDisplayFormat.CumulativeAscending</li></ul></param>
''' <remarks></remarks>
Private Shared Sub Test_CreatingGraphs_DistributionOutput(p_TestHelper As ITestHelper, p_DisplayType As Integer)
	' oWb starts as Nothing so the Finally block closes a workbook only if OpenTestFile
	' returned one.
	Dim oWb As Workbook = Nothing

	Try
		With p_TestHelper.Assert

			' ==================Setup==================
			oWb = p_TestHelper.OpenTestFile("Creating Graphs 2.xlsx", True)
			Dim oModelWs As Worksheet = oWb.Worksheets("Model")
			Dim oGraphWs As Worksheet = oWb.Worksheets("Graphs")
			Dim oOutputRange As Range = oModelWs.Range("D28:H28")

			' =================Run======================
			Dim iLeft As Double
			Dim iTop As Double = 4.5
			Dim iWidth As Double = 300
			Dim iHeight As Double = 250
			Dim iSetNumber As Integer
			' iSetNumber 0 to 3 is passed as the simulation number. That gives one grid row
			' per set of portfolio weights, titled Set 1 to Set 4.
			For iSetNumber = 0 To 3
				' Rows step by the height plus a 15 point gap, so row n starts at 4.5 + n *
				' 265. The fourth row starts at 799.5.
				If iSetNumber > 0 Then iTop = iTop + iHeight + 15
				iLeft = 9
				Dim iCounter As Integer
				' oOutputRange is a single row, so the 1-based index iCounter + 1 walks D28 to
				' H28, one output per year.
				For iCounter = 0 To 4
					' Columns step by the width plus a 20 point gap, so column n starts at 9 +
					' n * 320. The fifth column starts at 1289 and ends at 1589.
					If iCounter > 0 Then iLeft = iLeft + iWidth + 20
					' set up the graph of just this output
					Dim oGraph As RiskGraph = XDK.Risk.Simulation.Results.GraphDistribution(oOutputRange(iCounter + 1), iSetNumber, False)
					' Any display type other than 0 yields a cumulative ascending graph.
					oGraph.DistributionDisplayFormat = If(p_DisplayType = 0, RiskDistributionDisplayFormat.Histogram, RiskDistributionDisplayFormat.CumulativeAscending)
					oGraph.TitleMainText = "Return through Year " & CStr(iCounter + 1)
					oGraph.TitleDescriptionText = "Set " & CStr(iSetNumber + 1) & " of portfolio weights"
					oGraph.LegendView = RiskGraphLegendView.Horizontal
					oGraph.ImageToWorksheet(oGraphWs, RiskImageFormat.Png, iLeft, iTop, iWidth, iHeight)
				Next iCounter
			Next iSetNumber

			' ==================Assert=================
			oGraphWs.Activate()

		End With

	Finally
		' This runs even when a graph call throws. Closing with False discards changes, so the
		' images placed on Graphs are never saved back to the workbook.
		If oWb IsNot Nothing Then
			oWb.Close(False)
		End If

	End Try
End Sub

#End Region

#Region "Sensitivity graphs"

''' <summary>
''' Test_CreatingGraphs_SensitivityOutputVsInputTornado
''' </summary>
''' <param name="p_TestHelper">is in stContext.TestHelper. Used for the test assertions and setting the Actual value.</param>
''' <remarks></remarks>
Public Shared Sub Test_CreatingGraphs_SensitivityOutputVsInputTornado(p_TestHelper As ITestHelper)
	Test_CreatingGraphs_SensitivityOutputVsInput(p_TestHelper, 0)	' 0 = SensitivityDisplayType.Tornado
End Sub

''' <summary>
''' Test_CreatingGraphs_SensitivityOutputVsInputSpider
''' </summary>
''' <param name="p_TestHelper">is in stContext.TestHelper. Used for the test assertions and setting the Actual value.</param>
''' <remarks></remarks>
Public Shared Sub Test_CreatingGraphs_SensitivityOutputVsInputSpider(p_TestHelper As ITestHelper)
	Test_CreatingGraphs_SensitivityOutputVsInput(p_TestHelper, 1)	' 1 = SensitivityDisplayType.Spider
End Sub

''' <summary>
''' Test_CreatingGraphs_SensitivityOutputVsInput overload. Generates either a tornado or spider graph for simulation result values only for all 4 test versions.
''' </summary>
''' <param name="p_TestHelper">is in stContext.TestHelper. Used for the test assertions and setting the Actual value.</param>
''' <param name="p_DisplayType">Simulation Result Sensitivity types.<ul><li>0 = SensitivityDisplayType.Tornado</li><li>1 = SensitivityDisplayType.Spider</li></ul></param>
''' <remarks></remarks>
Private Shared Sub Test_CreatingGraphs_SensitivityOutputVsInput(p_TestHelper As ITestHelper, p_DisplayType As Integer)

	Dim oWb As Workbook = Nothing

	Try
		With p_TestHelper.Assert

			' ==================Setup==================
			oWb = p_TestHelper.OpenTestFile("Creating Graphs 2.xlsx", True)
			Dim oModelWs As Worksheet = oWb.Worksheets("Model")
			Dim oGraphWs As Worksheet = oWb.Worksheets("Graphs")
			Dim oOutputRange As Range = oModelWs.Range("D28:H28")

			' =================Run======================
			Dim oSens As New RiskSensitivitySettings
			' One settings object is shared by all twenty graphs. Only the fields for the
			' chosen display type are set, and the rest keep their defaults. A value other
			' than 0 or 1 sets nothing here but still draws spider graphs below.
			Select Case p_DisplayType
				Case 0	' SensitivityDisplayType.Tornado
					' Tornado bars are computed by the difference method and capped at five.
					oSens.CalculationMethod = RiskSensitivityTornadoFormat.Difference
					oSens.GraphMaxTornadoBars = 5
				Case 1 ' SensitivityDisplayType.Spider
					oSens.GraphMaxSpiderLines = 5
			End Select

			Dim iLeft As Double
			Dim iTop As Double = 4.5
			Dim iWidth As Double = 300
			Dim iHeight As Double = 250
			Dim iSetNumber As Integer
			Dim oGraph As RiskGraph
			For iSetNumber = 0 To 3
				If iSetNumber > 0 Then iTop = iTop + iHeight + 15
				iLeft = 9
				Dim iCounter As Integer
				For iCounter = 0 To 4
					If iCounter > 0 Then iLeft = iLeft + iWidth + 20
					' set up the graph of just this output
					If p_DisplayType = 0 Then ' SensitivityDisplayType.Tornado
						oGraph = XDK.Risk.Simulation.Results.GraphSensitivityTornado(oOutputRange(iCounter + 1), oSens, iSetNumber)
					Else
						oGraph = XDK.Risk.Simulation.Results.GraphSensitivitySpider(oOutputRange(iCounter + 1), oSens, iSetNumber)
					End If
					oGraph.TitleMainText = "Sensitivity of Return through Year " & CStr(iCounter + 1) & " to Stock Returns"
					oGraph.TitleDescriptionText = "Set " & CStr(iSetNumber + 1) & " of portfolio weights"
					oGraph.ImageToWorksheet(oGraphWs, RiskImageFormat.Png, iLeft, iTop, iWidth, iHeight)
				Next iCounter
			Next iSetNumber

			' ==================Assert=================
			oGraphWs.Activate()

		End With

	Finally
		If oWb IsNot Nothing Then
			oWb.Close(False)
		End If

	End Try
End Sub

#End Region

#Region "Scatter Plots"

#Region "Input vs Input and Output vs Input"

''' <summary>
''' Test_CreatingGraphs_ScatterInputVsInput
''' </summary>
''' <param name="p_TestHelper">is in stContext.TestHelper. Used for the test assertions and setting the Actual value.</param>
''' <remarks></remarks>
Public Shared Sub Test_CreatingGraphs_ScatterInputVsInput(p_TestHelper As ITestHelper)

	Dim oWb As Workbook = Nothing

	Try
		With p_TestHelper.Assert

			' ==================Setup==================
			oWb = p_TestHelper.OpenTestFile("Creating Graphs 2.xlsx", True)
			Dim oModelWs As Worksheet = oWb.Worksheets("Model")
			Dim oGraphWs As Worksheet = oWb.Worksheets("Graphs")
			Dim oInputRange As Range = oModelWs.Range("D21:H24")

			' =================Run======================
			Dim iLeft As Double
			Dim iTop As Double = 4.5
			Dim iWidth As Double = 300
			Dim iHeight As Double = 250
			' loop over the stocks (year 1 values) and set up scatters
			Dim iStock As Integer
			For iStock = 0 To 3
				If iStock > 0 Then iTop = iTop + iHeight + 15
				iLeft = 9
				Dim iKeyStock As Integer
				' oInputRange(row, 1) reads column D of rows 21 to 24, so each stock is
				' compared by its year 1 value only. The key stock is passed first.
				For iKeyStock = 0 To 3
					' if this isn't the same stock for key and remaining input
					If iStock <> iKeyStock Then
						' Only the first graph drawn in each row stays at the left margin.
						' Because the diagonal is skipped, row 0 starts at key stock 1 and the
						' other rows start at key stock 0. Neither case advances iLeft, so
						' each row holds three graphs at 9, 329 and 649.
						If iKeyStock > 0 And Not (iStock = 0 And iKeyStock = 1) Then iLeft = iLeft + iWidth + 20
						' set up the graph of key stock vs each stock
						With XDK.Risk.Simulation.Results.GraphScatter(oInputRange(iKeyStock + 1, 1), oInputRange(iStock + 1, 1), Nothing)
							.TitleMainText = "Stock " & CStr(iStock + 1) & " Return vs Stock " & CStr(iKeyStock + 1) & " Return (Year 1)"
							.ImageToWorksheet(oGraphWs, RiskImageFormat.Png, iLeft, iTop, iWidth, iHeight)
						End With
					End If
				Next iKeyStock
			Next iStock

			' ==================Assert=================
			oGraphWs.Activate()

		End With

	Finally
		If oWb IsNot Nothing Then
			oWb.Close(False)
		End If

	End Try
End Sub

''' <summary>
''' Test_CreatingGraphs_ScatterOutputVsInput
''' </summary>
''' <param name="p_TestHelper">is in stContext.TestHelper. Used for the test assertions and setting the Actual value.</param>
''' <remarks></remarks>
Public Shared Sub Test_CreatingGraphs_ScatterOutputVsInput(p_TestHelper As ITestHelper)

	Dim oWb As Workbook = Nothing

	Try
		With p_TestHelper.Assert

			' ==================Setup==================
			oWb = p_TestHelper.OpenTestFile("Creating Graphs 2.xlsx", True)
			Dim oModelWs As Worksheet = oWb.Worksheets("Model")
			Dim oGraphWs As Worksheet = oWb.Worksheets("Graphs")
			Dim oInputRange As Range = oModelWs.Range("D21:H24")
			Dim oOutputRange As Range = oModelWs.Range("D28:H28")

			' =================Run======================
			Dim iLeft As Double
			Dim iTop As Double = 4.5
			Dim iWidth As Double = 300
			Dim iHeight As Double = 250
			Dim iSetNumber As Integer
			For iSetNumber = 0 To 3
				If iSetNumber > 0 Then iTop = iTop + iHeight + 15
				iLeft = 9
				' loop over the output variables for all sets and stocks and set up scatters
				Dim iStock As Integer
				For iStock = 0 To 3
					' The input is the year 1 value of each stock, and oOutputRange(5) is H28,
					' the final year output. This gives one row per set and four stocks
					' across.
					If iStock > 0 Then iLeft = iLeft + iWidth + 20
					' set up the graph of this output vs the given stock return
					With XDK.Risk.Simulation.Results.GraphScatter(oInputRange(iStock + 1, 1), oOutputRange(5), iSetNumber)
						.TitleMainText = "Cum Return Year " & CStr(5) & " vs Stock " & CStr(iStock + 1) & " Return Year 1"
						.TitleDescriptionText = "Set " & CStr(iSetNumber + 1) & " of portfolio weights"
						.ImageToWorksheet(oGraphWs, RiskImageFormat.Png, iLeft, iTop, iWidth, iHeight)
					End With
				Next iStock
			Next iSetNumber

			' ==================Assert=================
			oGraphWs.Activate()

		End With

	Finally
		If oWb IsNot Nothing Then
			oWb.Close(False)
		End If

	End Try
End Sub

#End Region

#End Region

#Region "GraphSummary"

''' <summary>
''' Test_CreatingGraphs_SummaryOutput
''' </summary>
''' <param name="p_TestHelper">is in stContext.TestHelper. Used for the test assertions and setting the Actual value.</param>
''' <remarks></remarks>
Public Shared Sub Test_CreatingGraphs_SummaryOutput(p_TestHelper As ITestHelper)

	Dim oWb As Workbook = Nothing

	Try
		With p_TestHelper.Assert

			' ==================Setup==================
			oWb = p_TestHelper.OpenTestFile("Creating Graphs 2.xlsx", True)
			Dim oModelWs As Worksheet = oWb.Worksheets("Model")
			Dim oGraphWs As Worksheet = oWb.Worksheets("Graphs")
			Dim oInputRange As Range = oModelWs.Range("D21:H24")
			Dim oOutputRange As Range = oModelWs.Range("D28:H28")

			Dim oGraph As RiskGraph = Nothing

			' =================Run======================
			Dim iLeft As Double
			Dim iTop As Double = 4.5
			Dim iWidth As Double = 300
			Dim iHeight As Double = 250
			Dim iSetNumber As Integer
			For iSetNumber = 0 To 3
				If iSetNumber > 0 Then iTop = iTop + iHeight + 15
				iLeft = 9
				Dim iCounter As Integer
				' Each row holds three summary graphs of all five outputs D28:H28: trend, box
				' plot and letter value. The Select covers every value 0 to 2, so oGraph is
				' always assigned before its title is set.
				For iCounter = 0 To 2
					If iCounter > 0 Then iLeft = iLeft + iWidth + 20
					Select Case iCounter
						Case 0
							oGraph = XDK.Risk.Simulation.Results.GraphSummaryTrend(oOutputRange, iSetNumber, False)
						Case 1
							oGraph = XDK.Risk.Simulation.Results.GraphSummaryBoxPlot(oOutputRange, iSetNumber)
						Case 2
							oGraph = XDK.Risk.Simulation.Results.GraphSummaryLetterValue(oOutputRange, iSetNumber)
					End Select
					oGraph.TitleMainText = "Cumulative Return Through Time"
					oGraph.TitleDescriptionText = "Set " & CStr(iSetNumber + 1) & " of portfolio weights"
					oGraph.ImageToWorksheet(oGraphWs, RiskImageFormat.Png, iLeft, iTop, iWidth, iHeight)
				Next iCounter
			Next iSetNumber

			' ==================Assert=================
			oGraphWs.Activate()

		End With

	Finally
		If oWb IsNot Nothing Then
			oWb.Close(False)
		End If

	End Try
End Sub

#End Region

#Region "Overlaid Distributions"

''' <summary>
''' Test_CreatingGraphs_OverlayInputOnOutput
''' </summary>
''' <param name="p_TestHelper">is in stContext.TestHelper. Used for the test assertions and setting the Actual value.</param>
''' <remarks></remarks>
Public Shared Sub Test_CreatingGraphs_OverlayInputOnOutput(p_TestHelper As ITestHelper)

	Dim oWb As Workbook = Nothing

	Try
		With p_TestHelper.Assert

			' ==================Setup==================
			oWb = p_TestHelper.OpenTestFile("Creating Graphs 2.xlsx", True)
			Dim oModelWs As Worksheet = oWb.Worksheets("Model")
			Dim oGraphWs As Worksheet = oWb.Worksheets("Graphs")
			Dim oInputRange As Range = oModelWs.Range("D21:H24")
			Dim oOutputRange As Range = oModelWs.Range("D28:H28")

			' =================Run======================
			Dim iLeft As Double
			Dim iTop As Double = 4.5
			Dim iWidth As Double = 300
			Dim iHeight As Double = 250
			Dim iSetNumber As Integer
			For iSetNumber = 0 To 3
				If iSetNumber > 0 Then iTop = iTop + iHeight + 15
				iLeft = 9
				Dim iStock As Integer
				' iStock walks the year columns D to H of row 24. Each graph overlays stock 4
				' in one year on the final output H28, matching the title.
				For iStock = 0 To 4
					If iStock > 0 Then iLeft = iLeft + iWidth + 20
					' set up the graph of this output vs the given stock return
					With XDK.Risk.Simulation.Results.GraphDistribution(New Object() {oInputRange(4, iStock + 1), oOutputRange(5)}, iSetNumber, True)
						.TitleMainText = "Cum Return Year " & CStr(5) & " vs Stock " & CStr(4) & " Return Year " & CStr(iStock + 1)
						.TitleDescriptionText = "Set " & CStr(iSetNumber + 1) & " of portfolio weights"
						.ImageToWorksheet(oGraphWs, RiskImageFormat.Png, iLeft, iTop, iWidth, iHeight)
					End With
				Next iStock
			Next iSetNumber

			' ==================Assert=================
			oGraphWs.Activate()

		End With

	Finally
		If oWb IsNot Nothing Then
			oWb.Close(False)
		End If

	End Try
End Sub

''' <summary>
''' Test_CreatingGraphs_OverlayOutputOnOutput
''' </summary>
''' <param name="p_TestHelper">is in stContext.TestHelper. Used for the test assertions and setting the Actual value.</param>
''' <remarks></remarks>
Public Shared Sub Test_CreatingGraphs_OverlayOutputOnOutput(p_TestHelper As ITestHelper)

	Dim oWb As Workbook = Nothing

	Try
		With p_TestHelper.Assert

			' ==================Setup==================
			oWb = p_TestHelper.OpenTestFile("Creating Graphs 2.xlsx", True)
			Dim oModelWs As Worksheet = oWb.Worksheets("Model")
			Dim oGraphWs As Worksheet = oWb.Worksheets("Graphs")
			Dim oInputRange As Range = oModelWs.Range("D21:H24")
			Dim oOutputRange As Range = oModelWs.Range("D28:H28")

			' =================Run======================
			Dim iLeft As Double
			Dim iTop As Double = 4.5
			Dim iWidth As Double = 300
			Dim iHeight As Double = 250
			' loop over all sets and set up graphs
			Dim iKeySet As Integer
			For iKeySet = 0 To 3
				If iKeySet > 0 Then iTop = iTop + iHeight + 15
				iLeft = 9
				Dim iSet As Integer
				' iKeySet and iSet are passed together as simulation numbers, so each graph
				' compares H28 across two different sets. Each pair of sets appears twice,
				' once under each set as the key.
				For iSet = 0 To 3
					' if this isn't the same set for key and remaining outputs
					If iKeySet <> iSet Then
						' This uses the same spacing rule as the stock scatter grid. The
						' skipped diagonal means the first graph drawn in each row never
						' advances iLeft, which gives three columns per row, one for each
						' other set.
						If iSet > 0 And Not (iKeySet = 0 And iSet = 1) Then iLeft = iLeft + iWidth + 20
						' set up the histograms comparing the output for key set and set
						With XDK.Risk.Simulation.Results.GraphDistribution(oOutputRange(5), New Integer() {iKeySet, iSet}, False)
							.TitleMainText = "Final Cum Return for Sets " & CStr(iKeySet + 1) & " and " & CStr(iSet + 1) & " of Weights"
							.ImageToWorksheet(oGraphWs, RiskImageFormat.Png, iLeft, iTop, iWidth, iHeight)
						End With
					End If
				Next iSet
			Next iKeySet

			' ==================Assert=================
			oGraphWs.Activate()

		End With

	Finally
		If oWb IsNot Nothing Then
			oWb.Close(False)
		End If

	End Try
End Sub

#End Region

#End Region

#End Region

End Class
