' Writes a JSON summary of simulation results into a named textbox on a hidden worksheet of each
' workbook that holds simulated cells. WriteStatsSheet walks the workbooks listed in the results.
' For each one, WriteStatsSheetForWorkbook checks that simulation 0 has inputs or outputs there,
' finds or adds the sheet, and replaces the textbox with the text from BuildJson. BuildJson writes
' one object per simulation, each with inputs and outputs arrays; outputs also carry a sensitivity
' object. The JSON is built by hand in one shared StringBuilder, so every helper puts a comma
' before its field unless the caller marks that field as the first in its object.
Imports System.Reflection
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Friend Module SimulationStatsSheetWriter

  ''' <summary>
  ''' The sheet is found again on later runs by this exact name, so renaming it in the workbook
  ''' makes the next run add a second sheet.
  ''' </summary>
  Friend Const SHEET_NAME As String = "_atRiskAI"
  ''' <summary>
  ''' Finding the textbox by this name lets each run replace the earlier JSON instead of adding
  ''' another box.
  ''' </summary>
  Private Const TEXTBOX_NAME As String = "atRiskAIData"

  ' Fixed analysis parameters
  Private Const SENSITIVITY_TOP_N As Integer = 10
  ''' <summary>
  ''' Compared with absolute values, so a variance fraction of 0.004 is dropped while 0.006 is kept.
  ''' </summary>
  Private Const SENSITIVITY_THRESHOLD As Double = 0.005
  Private Const SENSITIVITY_INCLUDE_CORRELATION As Boolean = False
  Private Const SENSITIVITY_INCLUDE_REGRESSION As Boolean = False

#Region " Public Entry Point "

  ''' <summary>
  ''' There are two levels of Try. The inner one lets the remaining workbooks still be written when
  ''' one fails, and the outer one covers reading the results and walking the workbook list.
  ''' Failures are logged, not rethrown.
  ''' </summary>
  Friend Sub WriteStatsSheet(p_Context As RiskContext)
    Try
      Dim results As SimulationResults = p_Context.SimulationResults
      ' With no results nothing is written and nothing is logged.
      If results Is Nothing Then
        Return
      End If
      For Each workbook As Workbook In results.Workbooks
        If workbook IsNot Nothing Then
          Try
            WriteStatsSheetForWorkbook(p_Context, results, workbook)
          Catch ex As Exception
            p_Context.DebugLog.WriteText("SimulationStatsSheetWriter error for workbook '" & workbook.Name & "': " & ex.ToString(), False)
          End Try
        End If
      Next
    Catch ex As Exception
      p_Context.DebugLog.WriteText("SimulationStatsSheetWriter error: " & ex.ToString(), False)
    End Try
  End Sub

#End Region

#Region " Per-Workbook Logic "

  Private Sub WriteStatsSheetForWorkbook(p_Context As RiskContext, p_Results As SimulationResults, p_Workbook As Workbook)
    ' Presence is judged from simulation index 0 only. A workbook with no input or output there at
    ' all gets no sheet, while existing sheets are left as they are.
    If p_Results.NumSimulations > 0 Then
      Dim inputs As List(Of SimulatedInput) = CollectInputsForWorkbook(p_Results, p_Workbook, 0)
      Dim outputs As List(Of SimulatedOutput) = CollectOutputsForWorkbook(p_Results, p_Workbook, 0)
      If inputs.Count = 0 AndAlso outputs.Count = 0 Then
        Return
      End If
      ' An existing sheet is reused, so a rerun overwrites its textbox rather than adding sheets.
      Dim sheet As Worksheet = GetOrCreateSheet(p_Workbook)
      WriteJsonTextbox(sheet, BuildJson(p_Results, p_Workbook))
      ' Hidden only after the textbox is written. xlSheetHidden still lets a user unhide the sheet
      ' from Excel's own menus.
      sheet.Visible = XlSheetVisibility.xlSheetHidden
    End If
  End Sub

  ' Collects all inputs that have samples and live in the given workbook.
  Private Function CollectInputsForWorkbook(p_Results As SimulationResults, p_Workbook As Workbook, p_SimIndex As Integer) As List(Of SimulatedInput)
    ' Each input is looked up by input index and simulation index. Unlike outputs, an input must
    ' also report collected samples to be included.
    Dim inputs As New List(Of SimulatedInput)
    For i As Integer = 0 To p_Results.NumInputs - 1
      Dim simInput As SimulatedInput = p_Results.SimulatedInputResult(i, p_SimIndex)
      ' The Nothing test comes first, so AndAlso never reads properties of a missing result.
      If simInput IsNot Nothing AndAlso simInput.SamplesWereCollected AndAlso XLRange.IsInWorkbook(simInput.ExcelCell, p_Workbook) Then
        inputs.Add(simInput)
      End If
    Next
    Return inputs
  End Function

  ' Collects all outputs living in the given workbook.
  Private Function CollectOutputsForWorkbook(p_Results As SimulationResults, p_Workbook As Workbook, p_SimIndex As Integer) As List(Of SimulatedOutput)
    Dim outputs As New List(Of SimulatedOutput)
    For i As Integer = 0 To p_Results.NumOutputs - 1
      Dim simOutput As SimulatedOutput = p_Results.SimulatedOutputResult(i, p_SimIndex)
      If simOutput IsNot Nothing AndAlso XLRange.IsInWorkbook(simOutput.ExcelCell, p_Workbook) Then
        outputs.Add(simOutput)
      End If
    Next
    Return outputs
  End Function

  ''' <summary>
  ''' Removes the first shape that has the textbox name, then adds a fresh 100 by 100 point box at
  ''' the sheet's top-left corner and puts the whole JSON string in its text.
  ''' </summary>
  Private Sub WriteJsonTextbox(p_Sheet As Worksheet, p_Json As String)
    Dim newShape As Shape
    For Each existingShape As Shape In p_Sheet.Shapes
      If existingShape.Name = TEXTBOX_NAME Then
        existingShape.Delete()
        ' Leaving the loop right after Delete means it never keeps walking a Shapes collection it
        ' has just changed.
        Exit For
      End If
    Next
    newShape = p_Sheet.Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, 0, 0, 100, 100)
    newShape.Name = TEXTBOX_NAME
    newShape.TextFrame2.TextRange.Text = p_Json
  End Sub

  Private Function GetOrCreateSheet(p_Workbook As Workbook) As Worksheet
    ' Sheets are matched by exact name. TryCast skips any item that is not a Worksheet instead of
    ' throwing.
    For Each sheet As Object In p_Workbook.Worksheets
      Dim ws As Worksheet = TryCast(sheet, Worksheet)
      If ws IsNot Nothing AndAlso ws.Name = SHEET_NAME Then
        Return ws
      End If
    Next
    ' Sheets also counts chart sheets, so the new sheet goes after the very last tab.
    Dim after As Object = p_Workbook.Sheets(p_Workbook.Sheets.Count)
    ' Missing.Value fills the COM optional arguments that are not used. Add returns Object, hence
    ' the CType.
    Dim sh As Worksheet = CType(p_Workbook.Worksheets.Add(Missing.Value, after, Missing.Value, Missing.Value), Worksheet)
    sh.Name = SHEET_NAME
    Return sh
  End Function

#End Region

#Region " JSON Builder "

  ''' <summary>
  ''' The result looks like {"simulationDate":"…","numSimulations":2,"simulations":[{…},{…}]}. The
  ''' date is the local time when the JSON is built, written without an offset.
  ''' </summary>
  Private Function BuildJson(p_Results As SimulationResults, p_Workbook As Workbook) As String
    Dim sb As New System.Text.StringBuilder()
    Dim numSims As Integer = p_Results.NumSimulations

    sb.Append("{")

    AppendJsonString(sb, "simulationDate", DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss"), True)

    AppendJsonInt(sb, "numSimulations", numSims)

    sb.Append(",""simulations"":[")
    ' Per-simulation sections
    Dim firstSim As Boolean = True
    For simIdx As Integer = 0 To numSims - 1
      ' The comma goes before each element except the first, so zero simulations give an empty
      ' array.
      If Not firstSim Then sb.Append(",")
      firstSim = False
      AppendSimulationJson(sb, p_Results, p_Workbook, simIdx)
    Next
    sb.Append("]")
    sb.Append("}")
    Return sb.ToString()
  End Function

  ' Writes the JSON object for a single simulation index.
  ' Scalar fields are flat keys; per-simulation data lives
  ' in "inputs" and "outputs" arrays.
  Private Sub AppendSimulationJson(sb As System.Text.StringBuilder, p_Results As SimulationResults, p_Workbook As Workbook, p_SimIndex As Integer)
    ' Members are gathered again for each simulation index, so every simulation lists its own
    ' inputs and outputs, even though only index 0 decided whether the sheet was written.
    Dim inputs As List(Of SimulatedInput) = CollectInputsForWorkbook(p_Results, p_Workbook, p_SimIndex)
    Dim outputs As List(Of SimulatedOutput) = CollectOutputsForWorkbook(p_Results, p_Workbook, p_SimIndex)

    sb.Append("{")

    ' Basic info
    AppendJsonString(sb, "name", p_Results.SimulationName(p_SimIndex), True)
    ' This is the count of completed iterations for this simulation.
    AppendJsonInt(sb, "iterations", p_Results.NumCompletedIterations(p_SimIndex))

    ' --- Inputs array ---
    sb.Append(",""inputs"":[")
    Dim firstInput As Boolean = True
    For Each inp As SimulatedInput In inputs
      If Not firstInput Then sb.Append(",")
      firstInput = False
      AppendResultJson(sb, inp, False)
    Next
    sb.Append("]")

    ' --- Outputs array ---
    sb.Append(",""outputs"":[")
    ' The same flag is reset so the outputs array gets its own comma handling.
    firstInput = True
    For Each outp As SimulatedOutput In outputs
      If Not firstInput Then sb.Append(",")
      firstInput = False
      AppendResultJson(sb, outp, True)
    Next
    sb.Append("]")

    sb.Append("}")
  End Sub

#End Region

#Region " Result (Input / Output) "

  ''' <summary>
  ''' Inputs and outputs share this layout. "name" is passed as the first field because it follows
  ''' the opening brace directly. Statistic values that come back NaN or infinite are written as
  ''' null.
  ''' </summary>
  Private Sub AppendResultJson(sb As System.Text.StringBuilder, p_Result As SimulatedResult, Optional p_IsOutput As Boolean = False)
    sb.Append("{")

    AppendJsonString(sb, "name", p_Result.Name(True), True)
    AppendJsonString(sb, "formula", p_Result.FormulaLocal)
    AppendJsonString(sb, "address", p_Result.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook))

    ' Distribution statistics
    AppendJsonDouble(sb, "mean", p_Result.Statistic(DistributionStatistic.Mean, Double.NaN))
    AppendJsonDouble(sb, "median", p_Result.Statistic(DistributionStatistic.Median, Double.NaN))
    AppendJsonDouble(sb, "stdDev", p_Result.Statistic(DistributionStatistic.StdDeviation, Double.NaN))
    AppendJsonDouble(sb, "skewness", p_Result.Statistic(DistributionStatistic.Skewness, Double.NaN))
    AppendJsonDouble(sb, "kurtosis", p_Result.Statistic(DistributionStatistic.Kurtosis, Double.NaN))
    AppendJsonDouble(sb, "min", p_Result.Statistic(DistributionStatistic.Minimum, Double.NaN))
    AppendJsonDouble(sb, "max", p_Result.Statistic(DistributionStatistic.Maximum, Double.NaN))
    AppendJsonInt(sb, "errors", p_Result.NumSamplesError)

    ' Percentiles
    AppendJsonDouble(sb, "p5", p_Result.Statistic(DistributionStatistic.Percentile, 0.05))
    ' For percentiles the second argument is the fraction, so 0.1 gives the 10th percentile.
    AppendJsonDouble(sb, "p10", p_Result.Statistic(DistributionStatistic.Percentile, 0.1))
    AppendJsonDouble(sb, "p25", p_Result.Statistic(DistributionStatistic.Percentile, 0.25))
    AppendJsonDouble(sb, "p75", p_Result.Statistic(DistributionStatistic.Percentile, 0.75))
    AppendJsonDouble(sb, "p90", p_Result.Statistic(DistributionStatistic.Percentile, 0.9))
    AppendJsonDouble(sb, "p95", p_Result.Statistic(DistributionStatistic.Percentile, 0.95))

    ' Extra scalars and sensitivity for outputs only
    If p_IsOutput Then
      ' The value XtoP returns for 0 is stored under probBelowZero, and it appears on outputs
      ' only.
      AppendJsonDouble(sb, "probBelowZero", p_Result.XtoP(0))

      ' Sensitivity
      AppendSensitivityJson(sb, p_Result)
    End If
    sb.Append("}")
  End Sub

#End Region

#Region " Sensitivity Data "
  ''' <summary>
  ''' Produces ,"sensitivity":{"changeInMean":[…],"contribToVariance":[…]}. Each inner array writes
  ''' its own brackets, so the shape holds even when an array ends up empty.
  ''' </summary>
  Private Sub AppendSensitivityJson(sb As System.Text.StringBuilder, p_Output As SimulatedResult)
    sb.Append(",""sensitivity"":{")
    sb.Append("""changeInMean"":")
    AppendChangeInMeanArray(sb, p_Output)
    sb.Append(",""contribToVariance"":")
    AppendContribToVarianceArray(sb, p_Output)
    sb.Append("}")
  End Sub

  Private Sub AppendCorrelationArray(sb As System.Text.StringBuilder, p_Output As SimulatedResult)
    sb.Append("[")
    Try
      Dim corrs = p_Output.GetCorrelationResults()
      If corrs IsNot Nothing Then
        Dim firstEntry As Boolean = True
        Dim count As Integer = 0
        For Each c In corrs
          If count >= SENSITIVITY_TOP_N Then Exit For
          If Math.Abs(c.CorrCoeff) < SENSITIVITY_THRESHOLD Then Continue For
          Dim inp As SimulatedInput = p_Output.Parent.SimulatedInputResult(c.InputIndex, p_Output.SimulationIndex)
          If inp Is Nothing Then Continue For
          If Not firstEntry Then sb.Append(",")
          firstEntry = False
          sb.Append("{")
          AppendJsonInt(sb, "rank", count + 1, True)
          AppendJsonString(sb, "input", inp.Name(True))
          AppendJsonString(sb, "cell", inp.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook))
          AppendJsonDouble(sb, "value", c.CorrCoeff)
          sb.Append("}")
          count += 1
        Next
      End If
    Catch ex As Exception
    End Try
    sb.Append("]")
  End Sub

  Private Sub AppendRegressionArray(sb As System.Text.StringBuilder, p_Output As SimulatedResult)
    sb.Append("[")
    Try
      Dim regr = p_Output.GetStepwiseRegressionResults(OutputSimResults.StepwiseRegressionResults.OrderMethod.sssrFraction)
      If regr IsNot Nothing AndAlso regr.Coeffs IsNot Nothing Then
        Dim rSquared As Double = regr.RSquared
        Dim firstEntry As Boolean = True
        Dim count As Integer = 0
        For Each coeff In regr.Coeffs
          If count >= SENSITIVITY_TOP_N Then Exit For
          If Math.Abs(coeff.StandardizedB) < SENSITIVITY_THRESHOLD Then Continue For
          Dim inp As SimulatedInput = p_Output.Parent.SimulatedInputResult(coeff.InputIndex, p_Output.SimulationIndex)
          If inp Is Nothing Then Continue For
          If Not firstEntry Then sb.Append(",")
          firstEntry = False
          sb.Append("{")
          AppendJsonInt(sb, "rank", count + 1, True)
          AppendJsonString(sb, "input", inp.Name(True))
          AppendJsonString(sb, "cell", inp.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook))
          AppendJsonDouble(sb, "stdB", coeff.StandardizedB)
          AppendJsonDouble(sb, "mapped", coeff.Mapped)
          AppendJsonDouble(sb, "rSquared", rSquared)
          sb.Append("}")
          count += 1
        Next
      End If
    Catch ex As Exception
    End Try
    sb.Append("]")
  End Sub

  ''' <summary>
  ''' Uses the regression ordered by stdBCoeff. Entries whose absolute SssrFraction falls below the
  ''' threshold are skipped, and at most SENSITIVITY_TOP_N entries are written. The rank counts only
  ''' written entries, so fractions 0.4, 0.003 and 0.2 give ranks 1 and 2 with no gap.
  ''' </summary>
  Private Sub AppendContribToVarianceArray(sb As System.Text.StringBuilder, p_Output As SimulatedResult)
    sb.Append("[")
    Try
      Dim regr = p_Output.GetStepwiseRegressionResults(OutputSimResults.StepwiseRegressionResults.OrderMethod.stdBCoeff)
      If regr IsNot Nothing AndAlso regr.Coeffs IsNot Nothing Then
        Dim rSquared As Double = regr.RSquared
        Dim firstEntry As Boolean = True
        Dim count As Integer = 0
        For Each coeff In regr.Coeffs
          ' The cap is checked against written entries, so skipped coefficients do not use up
          ' slots.
          If count >= SENSITIVITY_TOP_N Then Exit For
          If Math.Abs(coeff.SssrFraction) < SENSITIVITY_THRESHOLD Then Continue For
          Dim inp As SimulatedInput = p_Output.Parent.SimulatedInputResult(coeff.InputIndex, p_Output.SimulationIndex)
          ' An input index with no result for this simulation is skipped without taking a rank.
          If inp Is Nothing Then Continue For
          If Not firstEntry Then sb.Append(",")
          firstEntry = False
          sb.Append("{")
          AppendJsonInt(sb, "rank", count + 1, True)
          AppendJsonString(sb, "input", inp.Name(True))
          AppendJsonString(sb, "cell", inp.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook))
          AppendJsonDouble(sb, "fraction", coeff.SssrFraction)
          ' Math.Sign throws on NaN, so a NaN coefficient is written as direction 0 instead.
          Dim dir As Integer = If(Double.IsNaN(coeff.StandardizedB), 0, Math.Sign(coeff.StandardizedB))
          AppendJsonInt(sb, "direction", dir)
          ' The model's R² is repeated in every entry, so each entry can be read on its own.
          AppendJsonDouble(sb, "rSquared", rSquared)
          sb.Append("}")
          count += 1
        Next
      End If
    Catch ex As Exception
    End Try
    ' After any exception the closing bracket is still appended here, since the catch swallows the
    ' error.
    sb.Append("]")
  End Sub

  ''' <summary>
  ''' Writes the change-in-mean list from the conditional sensitivity results and attaches each
  ''' input's correlation coefficient where one exists.
  ''' </summary>
  Private Sub AppendChangeInMeanArray(sb As System.Text.StringBuilder, p_Output As SimulatedResult)
    sb.Append("[")
    Try
      ' Build a correlation lookup keyed by input index for use alongside sensitivity data.
      Dim corrLookup As New Dictionary(Of Integer, Double)
      ' The inner Try means a correlation failure only leaves every corrValue null, without losing
      ' the sensitivity entries.
      Try
        Dim corrs = p_Output.GetCorrelationResults()
        If corrs IsNot Nothing Then
          For Each c In corrs
            ' If an input index appears more than once, the first coefficient is kept.
            If Not corrLookup.ContainsKey(c.InputIndex) Then
              corrLookup(c.InputIndex) = c.CorrCoeff
            End If
          Next
        End If
      Catch
      End Try

      ' The output's overall mean is repeated in each entry as the baseline for low and high.
      Dim baselineMean As Double = p_Output.Statistic(DistributionStatistic.Mean, Double.NaN)
      Dim sensResults() As OutputSimResults.ConditionalSensitivityResults = _
        p_Output.GetConditionalSensitivityResults(SENSITIVITY_TOP_N, DistributionStatistic.Mean, 0, SENSITIVITY_TOP_N)
      If sensResults IsNot Nothing Then
        Dim firstEntry As Boolean = True
        Dim count As Integer = 0
        For Each sensResult In sensResults
          Dim simInput As SimulatedInput = p_Output.Parent.SimulatedInputResult(sensResult.InputIndex, p_Output.SimulationIndex)
          If simInput Is Nothing Then Continue For
          If Not firstEntry Then sb.Append(",")
          firstEntry = False
          ' Count is incremented before it is written, so ranks start at 1. No cap is applied here
          ' beyond what the call returns.
          count += 1
          sb.Append("{")
          AppendJsonInt(sb, "rank", count, True)
          AppendJsonString(sb, "input", simInput.Name(True))
          AppendJsonString(sb, "cell", simInput.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook))
          AppendJsonDouble(sb, "baseline", baselineMean)
          AppendJsonDouble(sb, "outputLow", sensResult.MinStat)
          AppendJsonDouble(sb, "outputHigh", sensResult.MaxStat)
          ' The length is absolute, so a low of 120 and a high of 80 still give 40.
          AppendJsonDouble(sb, "barLength", Math.Abs(sensResult.MaxStat - sensResult.MinStat))
          Dim corrVal As Double
          If corrLookup.TryGetValue(sensResult.InputIndex, corrVal) Then
            AppendJsonDouble(sb, "corrValue", corrVal)
          Else
            ' A literal null is written because an input with no correlation has no Double to
            ' pass.
            sb.Append(",""corrValue"":null")
          End If
          sb.Append("}")
        Next
      End If
    Catch ex As Exception
    End Try
    sb.Append("]")
  End Sub
#End Region


#Region " JSON Helpers "

  ''' <summary>
  ''' Both key and value are escaped. A Nothing value is written as "" rather than null, so a
  ''' missing formula gives ,"formula":"".
  ''' </summary>
  Private Sub AppendJsonString(sb As System.Text.StringBuilder, key As String, value As String, Optional isFirst As Boolean = False)
    If Not isFirst Then sb.Append(",")
    sb.Append("""")
    sb.Append(EscapeJsonString(key))
    sb.Append(""":""")
    sb.Append(If(value Is Nothing, String.Empty, EscapeJsonString(value)))
    sb.Append("""")
  End Sub

  ''' <summary>
  ''' The key is not escaped, so callers must pass plain literal keys.
  ''' </summary>
  Private Sub AppendJsonInt(sb As System.Text.StringBuilder, key As String, value As Integer, Optional isFirst As Boolean = False)
    If Not isFirst Then sb.Append(",")
    sb.Append("""")
    sb.Append(key)
    sb.Append(""":")
    sb.Append(value)
  End Sub

  ''' <summary>
  ''' NaN and infinity become null because JSON has no such numbers. G6 with the invariant culture
  ''' always uses a dot as the decimal point: 1234567.89 becomes 1.23457E+06 and 0.1234567 becomes
  ''' 0.123457.
  ''' </summary>
  Private Sub AppendJsonDouble(sb As System.Text.StringBuilder, key As String, value As Double, Optional isFirst As Boolean = False)
    If Not isFirst Then sb.Append(",")
    sb.Append("""")
    sb.Append(key)
    sb.Append(""":")
    If Double.IsNaN(value) OrElse Double.IsInfinity(value) Then
      sb.Append("null")
    Else
      sb.Append(value.ToString("G6", System.Globalization.CultureInfo.InvariantCulture))
    End If
  End Sub

  Private Function EscapeJsonString(s As String) As String
    ' Backslashes are doubled first so the escapes added afterward are not doubled again. Named
    ' escapes cover backspace, form feed, CR, LF and tab.
    Dim result As String = s _
      .Replace("\", "\\") _
      .Replace("""", "\""") _
      .Replace(ChrW(8), "\b") _
      .Replace(ChrW(12), "\f") _
      .Replace(ChrW(13), "\r") _
      .Replace(ChrW(10), "\n") _
      .Replace(ChrW(9), "\t")
    Dim sb As New System.Text.StringBuilder(result.Length)
    For Each c As Char In result
      If Char.IsControl(c) Then
        sb.Append("\u")
        sb.Append((AscW(c)).ToString("x4"))
      Else
        sb.Append(c)
      End If
    Next
    Return sb.ToString()
  End Function

#End Region

End Module
