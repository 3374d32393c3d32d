' Turns one simulated result into the value shown in a single cell of the results summary grid,
' with the column's field name choosing the value. Text, status, address, convergence and
' thumbnail columns build their value and return straight from their branch. Numeric statistic
' columns instead set a shared Double that falls through to a common tail. There, NaN is replaced
' by a dashes string, so a missing statistic and an unmatched field name both display the same
' way.
#Region " Imports"

Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

#End Region


Partial Public Class ResultsSummaryWindow
    Inherits ResultGridWindow

#Region " Data Context "

#Region " Properties "

#Region " Value Retrieval "

    ''' <summary>
    ''' Given a sim result, return the requested property's value
    ''' </summary>
    ''' <param name="p_GridColumn">Grid column whose property to get the value for</param>
    ''' <param name="p_SimResult">SimulatedResult to return the value for</param>
    ''' <returns>an object that is the property's value</returns>
    Private Function GetSimResultPropertyValue(ByVal p_GridColumn As GridColumn, ByVal p_SimResult As SimulatedResult) As Object

        Dim returnValue As Object
        ' NaN is the sentinel for "no number", so any field name that no branch matches ends up
        ' displayed as dashes.
        Dim dReturnValue As Double = Double.NaN

        ' Branches that Return exit here and skip the NaN-to-dashes conversion at the end; only
        ' branches that merely assign dReturnValue reach it.
        With p_SimResult
            Select Case p_GridColumn.FieldName

                Case "Status"
                    ' The status cell can hold several status items at once: one for errors and
                    ' one for a locked input.
                    Dim statusItemsResult As RiskTableStatusItemCollection = New RiskTableStatusItemCollection()

                    Dim errorCount As Integer = .Statistics.NumErrorValues
                    Dim statusText As String
                    ' The error item is added only when error scanning is on for the simulation
                    ' results and at least one error value was recorded.
                    If (Context.SimulationResults.ErrorScanningEnabled AndAlso errorCount > 0) Then
                        ' A single error uses its own message; larger counts are formatted with
                        ' "N0", so 1234 becomes "1,234" under a culture that groups by thousands.
                        If (errorCount = 1) Then
                            statusText = Localizer.MiscText("FunctionWithError", Nothing, Nothing, Nothing)
                        Else
                            statusText = Localizer.MiscText("FunctionWithErrors", errorCount.ToString("N0"), Nothing, Nothing)
                        End If

                        statusItemsResult.Add(New RiskTableStatusItem(Context, RiskTableStatusItemType.ErrorsPresent, statusText))
                    End If

                    ' Any non-null native input is cast to the Excel Input type before HasRiskLock
                    ' is read, so it must be of that type or the cast throws.
                    If ((.NativeInput IsNot Nothing) AndAlso (CType(.NativeInput, Galvator.DT.Simulation.Excel.Input).HasRiskLock)) Then
                        statusItemsResult.Add(New RiskTableStatusItem(Context, RiskTableStatusItemType.Input, Nothing))
                    End If

                    ' An empty collection becomes Nothing, so a result with no errors and no lock
                    ' gets an empty status cell.
                    returnValue = If(statusItemsResult.Count = 0, Nothing, statusItemsResult)
                    Return returnValue
                Case "Workbook"
                    returnValue = .ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook)
                    Return returnValue

                Case "Category"
                    ' Outputs show the range name for the window's default output range type, and
                    ' inputs show the category name for its default input category type.
                    Dim categoryName As String = If(.IsOutput, .OutputRangeName(WindowConfiguration.DefaultOutputRangeType), .InputCategoryName(WindowConfiguration.DefaultInputCategoryType))
                    ' A null or empty name is replaced by the localized "no category" label rather
                    ' than left blank.
                    returnValue = If(String.IsNullOrEmpty(categoryName), Localizer.MiscText("NoCategoryLabel", Nothing, Nothing, Nothing), categoryName)
                    Return returnValue
                Case "ConvergenceTestStatus"

                    Dim convergenceLevel As Integer = .OutputConvergenceLevel
                    ' Levels of 100 or more show the localized "ok" text, negative levels return
                    ' the integer 0, and levels in between are shown as a percentage.
                    If (convergenceLevel >= 100) Then
                        returnValue = Localizer.MiscText("ConvergenceOk", Nothing, Nothing, Nothing)
                    ElseIf (convergenceLevel < 0) Then
                        returnValue = 0
                    Else
                        ' The level is divided by 100 to give a fraction, so a level of 73 is
                        ' passed as 0.73 and formatted as a percentage in the context's language.
                        returnValue = FormatUtil.FormatDistributedValue(convergenceLevel / 100.0, 0.0, NumberFormatCategory.Percentage, Context.Language, True, "$", False)
                    End If
                    Return returnValue

                Case "Name"
                    returnValue = .Name(True)
                    Return returnValue

                Case "Worksheet"
                    returnValue = .ExcelCellAddressDisplayText(ExcelCellAddressQualification.Worksheet)
                    Return returnValue
                Case "Cell"
                    returnValue = .ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell)
                    Return returnValue
                Case "Simulation"
                    ' The stored index is zero-based, while the grid shows it one-based: index 0
                    ' displays as 1.
                    returnValue = .SimulationIndex + 1
                    Return returnValue
                Case "SimulationName"
                    returnValue = .SimulationName
                    Return returnValue
                Case "Graph"
                    ' The thumbnail height is 50 units times the grid's vertical scale factor, so
                    ' a factor of 1.5 gives 75, and the width follows the column's visible width.
                    Dim height As Integer = CInt(p_GridColumn.View.GridControl.ScaleFactor.Height * 50.0F)
                    Dim imageSize As Size = New Size(p_GridColumn.VisibleWidth, height)
                    returnValue = .BrowseThumbnail(imageSize)
                    Return returnValue
                Case "Function"
                    returnValue = .FormulaLocal
                    Return returnValue
                ' From here on, each branch only sets dReturnValue, and the shared tail turns it
                ' into either a number or dashes.
                Case "Minimum"
                    dReturnValue = .Statistics.Minimum
                Case "Maximum"
                    dReturnValue = .Statistics.Maximum
                Case "Mean"
                    dReturnValue = .Statistics.Mean
                Case "Mode"
                    dReturnValue = .Statistics.Mode
                Case "Median"
                    ' The median is read with PtoX at probability 0.5, in the same way the
                    ' percentile columns are read.
                    dReturnValue = .PtoX(0.5)
                Case "StdDeviation"
                    dReturnValue = .Statistics.StandardDeviation
                Case "Variance"
                    dReturnValue = .Statistics.Variance
                Case "Skewness"
                    dReturnValue = .Statistics.Skewness
                Case "Kurtosis"
                    dReturnValue = .Statistics.Kurtosis
                Case "Errors"
                    dReturnValue = .Statistics.NumErrorValues
                Case "FilteredValues"
                    dReturnValue = .Statistics.NumFilteredValues
                Case "LPercentile", "UPercentile"

                    ' Both percentile columns take their probability from the column caption, with
                    ' the cumulative-descending preference applied when it is parsed, so the
                    ' caption alone decides which percentile is shown.
                    Dim percentile As Double = FormatUtil.UnformatPercentileLabel(p_GridColumn.Caption, Context.Preferences.CumulativeDescendingPercentiles)
                    dReturnValue = .PtoX(percentile)

                ' The six-sigma statistics are nullable; when they are absent, every six-sigma
                ' column gets NaN and therefore displays as dashes.
                Case "SixSigmaCpk"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.Cpk, Double.NaN)

                Case "SixSigmaZmin"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.Zmin, Double.NaN)

                Case "SixSigmaCpm"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.Cpm, Double.NaN)

                Case "SixSigmaLowerXBound"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.LowerXBound, Double.NaN)

                Case "SixSigmaUpperXBound"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.UpperXBound, Double.NaN)

                Case "SixSigmaYV"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.YV, Double.NaN)

                Case "SixSigmaK"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.K, Double.NaN)

                Case "SixSigmaPNCLower"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.PNCLower, Double.NaN)

                Case "SixSigmaPNCUpper"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.PNCUpper, Double.NaN)

                Case "SixSigmaPPMLower"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.PPMLower, Double.NaN)

                Case "SixSigmaPPMUpper"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.PPMUpper, Double.NaN)

                Case "SixSigmaSigmaLevel"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.SigmaLevel, Double.NaN)

                Case "SixSigmaDPM"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.DPM, Double.NaN)

                Case "SixSigmaZlower"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.Zlower, Double.NaN)

                Case "SixSigmaZupper"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.Zupper, Double.NaN)

                Case "SixSigmaCp"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.Cp, Double.NaN)

                Case "SixSigmaCpkLower"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.CpkLower, Double.NaN)

                Case "SixSigmaCpkUpper"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.CpkUpper, Double.NaN)

                Case "SixSigmaPNC"
                    dReturnValue = If(.SixSigmaStatistics.HasValue, .SixSigmaStatistics.Value.PNC, Double.NaN)
            End Select
        End With

        ' NaN, whether from a missing statistic, an unmatched field or NaN returned by the
        ' statistic itself, is shown as the common dashes string.
        If Double.IsNaN(dReturnValue) Then
            returnValue = Context.CommonString(CommonString.MultipleDashes, Nothing, Nothing, Nothing)
        Else
            ' Every other numeric result is returned boxed as a Double.
            returnValue = dReturnValue
        End If

        Return returnValue

    End Function

#End Region

#End Region

#End Region

End Class
