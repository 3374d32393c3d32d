' Supplies the cell values and number formats for the model list grid, keeps the remembered
' focused row of each display mode in step with the grid, and handles the grid's menu commands.
' GetInputPropertyValue maps a column's FieldName to data read from a ModelInput: status items,
' address parts, category, a thumbnail, or a distribution statistic. The two format helpers use
' the same field names, so each statistic column gets a matching screen format and Excel number
' format from the input's number formatter. The focus helpers convert between the m_Focused*Index
' fields, which hold data-source indices, and grid row handles, and raise a focus-changed event
' for the affected mode. Apart from the copy commands and the find-panel toggle, the menu handlers
' only raise events for the owner to act on.
Imports System.ComponentModel
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.Utils.Controls
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Layout
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.Controls
Imports Galvator.DT.CoreUI.Extensions
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.MainUI.Extensions
Imports Galvator.Risk.MainUI.Resources
Imports Galvator.Risk.ResultsUI

Partial Public Class ModelListDialog
    Inherits Galvator.DT.CoreUI.GalvatorWindow

    ''' <summary>
    ''' Text, image and status columns return from inside the Select, while statistic columns only
    ''' set l_Value and fall through to the NaN and infinity checks at the end. A FieldName not
    ''' listed here leaves l_Value at NaN, so the cell shows the NA text and no exception is raised.
    ''' </summary>
    Private Function GetInputPropertyValue(p_GridColumn As DevExpress.XtraGrid.Columns.GridColumn, _
                                           p_Input As ModelInput) As Object

        ' NaN serves two purposes: it marks that no numeric column matched, and it marks a
        ' statistic that is undefined for the input. Both cases end as the NA text.
        Dim l_Value As Double = Double.NaN
        With p_Input
            Select Case p_GridColumn.FieldName
                Case "Status"
                    Dim l_Collection As RiskTableStatusItemCollection = Nothing
                    Dim l_InputErrorMessage As String = Nothing

                    ' An error item is added only when error scanning is switched on and the input
                    ' has errors, so turning scanning off hides errors even on inputs that still
                    ' have them.
                    If Context.ModelScan.ErrorScanningEnabled AndAlso .HasErrors Then
                        l_InputErrorMessage = GetInputErrorMessage(p_Input, False)
                        l_Collection = New RiskTableStatusItemCollection
                        l_Collection.Add(New RiskTableStatusItem(Context, RiskTableStatusItemType.[Error], l_InputErrorMessage))
                    End If
                    ' The collection is created only when it is first needed. An input with both
                    ' errors and a lock therefore gets two items, with the error first and the
                    ' lock second.
                    If .HasLock Then
                        If l_Collection Is Nothing Then
                            l_Collection = New RiskTableStatusItemCollection
                        End If
                        l_Collection.Add(New RiskTableStatusItem(Context, RiskTableStatusItemType.Lock))
                    End If
                    ' When the input has neither errors nor a lock, the method returns Nothing
                    ' instead of an empty collection, so the cell shows no status.
                    Return If(l_Collection Is Nothing OrElse l_Collection.Count = 0, _
                              Nothing, l_Collection)

                Case "Workbook"
                    Return .ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.OnlyWorkbook)

                Case "Category"
                    ' The category shown depends on the category type set in the dialog
                    ' configuration. A null or empty category is replaced with the localized
                    ' "None" text.
                    Dim category As String = .Category(DialogConfiguration.DefaultInputCategoryType)
                    Return If(String.IsNullOrEmpty(category), _
                       Localizer.ControlText("DXGridInputs_CategoryColumn", "None"), _
                              category)

                Case "Name"
                    Return .Name

                Case "Worksheet"
                    Return .ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.OnlyWorksheet)

                Case "Cell"
                    Return .ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.Cell)

                Case "Graph"
                    ' set the image size
                    Dim l_ImageHeight As Integer = CInt(p_GridColumn.View.GridControl.ScaleFactor.Height * 50.0F)
                    Dim l_Size As New Size(p_GridColumn.VisibleWidth, l_ImageHeight)
                    Return .ThumbnailGraph(l_Size)

                Case "Function"
                    Return .LocalFunction

                Case "Minimum"
                    l_Value = .Statistic(DistributionStatistic.Minimum)

                Case "Maximum"
                    l_Value = .Statistic(DistributionStatistic.Maximum)

                Case "Mean"
                    l_Value = .Statistic(DistributionStatistic.Mean)

                Case "Mode"
                    l_Value = .Statistic(DistributionStatistic.Mode)

                Case "Median"
                    l_Value = .Statistic(DistributionStatistic.Median)

                Case "StdDeviation"
                    l_Value = .Statistic(DistributionStatistic.StdDeviation)

                Case "Variance"
                    l_Value = .Statistic(DistributionStatistic.Variance)

                Case "Skewness"
                    l_Value = .Statistic(DistributionStatistic.Skewness)

                Case "Kurtosis"
                    l_Value = .Statistic(DistributionStatistic.Kurtosis)

                ' Both percentile columns share one path. The percentile level is parsed back from
                ' the column caption, taking the descending-percentile preference into account, so
                ' captions must stay in the form FormatUtil can parse.
                Case "LPercentile", _
                     "UPercentile"
                    Dim pct As Double = FormatUtil.UnformatPercentileLabel(p_GridColumn.Caption, Context.Preferences.CumulativeDescendingPercentiles)
                    l_Value = .Statistic(DistributionStatistic.Percentile, pct)

                Case "BaseValue"
                    l_Value = .GetBaseValue()

            End Select
        End With
        ' Infinities are returned as text so they are not formatted as ordinary numbers. Finite
        ' values stay Double, which is the type the formatting helpers below accept.
        If Double.IsNaN(l_Value) Then
            Return Context.CommonString(CommonString.NA)
        ElseIf Double.IsNegativeInfinity(l_Value) Or _
               Double.IsPositiveInfinity(l_Value) Then
            Return l_Value.ToString
        Else
            Return l_Value
        End If
    End Function

    ''' <summary>
    ''' Returns what the input's number formatter gives for the column's statistic and value. For a
    ''' FieldName not listed, such as a text column, it falls back to "N", the .NET standard numeric
    ''' format specifier. The case list must match GetInputPropertyValue and GetInputXLNumberFormat.
    ''' </summary>
    Private Function GetInputFormattedValue(p_FieldName As String, _
                                            p_Input As ModelInput, _
                                            p_Value As Double) As String
        Const NF_Standard As String = "N"
        With p_Input
            Dim l_NumberFormatter As DistributionNumberFormatter = .NumberFormatter
            Dim l_StringFormat As String = NF_Standard
            Select Case p_FieldName
                Case "Minimum"
                    l_StringFormat = l_NumberFormatter.FormatStatistic(p_Value, DistributionStatistic.Minimum)
                Case "Maximum"
                    l_StringFormat = l_NumberFormatter.FormatStatistic(p_Value, DistributionStatistic.Maximum)
                Case "Mean"
                    l_StringFormat = l_NumberFormatter.FormatStatistic(p_Value, DistributionStatistic.Mean)
                Case "Mode"
                    l_StringFormat = l_NumberFormatter.FormatStatistic(p_Value, DistributionStatistic.Mode)
                Case "Median"
                    l_StringFormat = l_NumberFormatter.FormatStatistic(p_Value, DistributionStatistic.Median)
                Case "StdDeviation"
                    l_StringFormat = l_NumberFormatter.FormatStatistic(p_Value, DistributionStatistic.StdDeviation)
                Case "Variance"
                    l_StringFormat = l_NumberFormatter.FormatStatistic(p_Value, DistributionStatistic.Variance)
                Case "Skewness"
                    l_StringFormat = l_NumberFormatter.FormatStatistic(p_Value, DistributionStatistic.Skewness)
                Case "Kurtosis"
                    l_StringFormat = l_NumberFormatter.FormatStatistic(p_Value, DistributionStatistic.Kurtosis)
                Case "LPercentile", _
                    "UPercentile"
                    l_StringFormat = l_NumberFormatter.FormatStatistic(p_Value, DistributionStatistic.Percentile)
                Case "BaseValue"
                    ' The base value has no statistic kind of its own, so it is formatted with the
                    ' rules used for Mean.
                    l_StringFormat = l_NumberFormatter.FormatStatistic(p_Value, DistributionStatistic.Mean)
            End Select

            Return l_StringFormat
        End With
    End Function

    ''' <summary>
    ''' This is the Excel counterpart of GetInputFormattedValue. Its fallback is "General", Excel's
    ''' default number format, and it applies the same mapping from FieldName to statistic.
    ''' </summary>
    Private Function GetInputXLNumberFormat(p_FieldName As String, _
                                            p_Input As ModelInput, _
                                            p_Value As Double) As String
        Const NF_Standard As String = "General"
        With p_Input
            Dim l_NumberFormatter As DistributionNumberFormatter = .NumberFormatter
            Dim l_StringFormat As String = NF_Standard
            Select Case p_FieldName
                Case "Minimum"
                    l_StringFormat = l_NumberFormatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Minimum)
                Case "Maximum"
                    l_StringFormat = l_NumberFormatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Maximum)
                Case "Mean"
                    l_StringFormat = l_NumberFormatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Mean)
                Case "Mode"
                    l_StringFormat = l_NumberFormatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Mode)
                Case "Median"
                    l_StringFormat = l_NumberFormatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Median)
                Case "StdDeviation"
                    l_StringFormat = l_NumberFormatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.StdDeviation)
                Case "Variance"
                    l_StringFormat = l_NumberFormatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Variance)
                Case "Skewness"
                    l_StringFormat = l_NumberFormatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Skewness)
                Case "Kurtosis"
                    l_StringFormat = l_NumberFormatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Kurtosis)
                Case "LPercentile", _
                    "UPercentile"
                    l_StringFormat = l_NumberFormatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Percentile)
                Case "BaseValue"
                    ' Base value again uses the Mean rules, so the value exported to Excel is
                    ' formatted the same way as the value on screen.
                    l_StringFormat = l_NumberFormatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Mean)
            End Select

            Return l_StringFormat
        End With

    End Function

    ''' <summary>
    ''' Turns the remembered data-source index for a mode into a row handle of the given view. In
    ''' Correlations mode a detail view reuses the input index, while the master view uses the
    ''' correlation-instance index. An unknown mode throws.
    ''' </summary>
    Private Function GetFocusedRowByDisplayMode(p_DisplayMode As ModelListDialogDisplayMode, _
                                                p_GridView As DevExpress.XtraGrid.Views.Grid.GridView) As Integer

        Dim l_Row As Integer

        Select Case p_DisplayMode
            Case ModelListDialogDisplayMode.Inputs
                l_Row = m_FocusedInputIndex
            Case ModelListDialogDisplayMode.Outputs
                l_Row = m_FocusedOutputIndex
            Case ModelListDialogDisplayMode.StatisticFunctions
                l_Row = m_FocusedStatFunctionIndex
            Case ModelListDialogDisplayMode.Correlations

                If p_GridView.IsDetailView Then
                    l_Row = m_FocusedInputIndex
                Else
                    l_Row = m_FocusedCorrInstanceIndex
                End If

            Case Else
                Throw New ArgumentOutOfRangeException("DisplayMode")
        End Select

        ' Data-source indices are stored instead of handles because row handles change when the
        ' grid is sorted, grouped or filtered. The conversion is therefore done each time focus is
        ' restored.
        Return p_GridView.GetRowHandle(l_Row)

    End Function

    ''' <summary>
    ''' This is the reverse of GetFocusedRowByDisplayMode. It reads the focused handle, converts it
    ''' to a data-source index, stores that index in the field for the mode, and raises the matching
    ''' event.
    ''' </summary>
    Private Sub SetFocusedRowByDisplayMode(p_DisplayMode As ModelListDialogDisplayMode, _
                                           p_GridView As DevExpress.XtraGrid.Views.Grid.GridView)

        Dim l_RowHandle As Integer = p_GridView.FocusedRowHandle

        If p_GridView.IsValidRowHandle(l_RowHandle) Then
            Dim l_Index As Integer = p_GridView.GetDataSourceRowIndex(l_RowHandle)

            ' Unlike the getter, this Select has no Case Else. An unlisted mode stores nothing and
            ' raises no event, but the drop-down button state below is still updated.
            Select Case p_DisplayMode
                Case ModelListDialogDisplayMode.Inputs
                    m_FocusedInputIndex = l_Index
                    RaiseEvent FocusInputChanged(l_Index)
                Case ModelListDialogDisplayMode.Outputs
                    m_FocusedOutputIndex = l_Index
                    RaiseEvent FocusOutputChanged(l_Index)
                Case ModelListDialogDisplayMode.StatisticFunctions
                    m_FocusedStatFunctionIndex = l_Index
                    RaiseEvent FocusStatFunctionChanged(l_Index)
                Case ModelListDialogDisplayMode.Correlations
                    If p_GridView.IsDetailView Then
                        m_FocusedInputIndex = l_Index
                        RaiseEvent FocusInputChanged(l_Index)
                    Else
                        m_FocusedCorrInstanceIndex = l_Index
                        RaiseEvent FocusCorrInstanceChanged(l_Index)
                    End If
            End Select

            ' Group rows have no single item behind them, so the drop-down button is disabled on
            ' them. It is also disabled when no valid row is focused.
            DXDropDownButtonEdit.Enabled = Not p_GridView.IsGroupRow(l_RowHandle)
        Else
            DXDropDownButtonEdit.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' The two copy handlers differ only in the second argument: False here and True in
    ''' CopyAll_Click. All other arguments are the same, so both copies are built the same way.
    ''' </summary>
    Private Sub CopySelection_Click(sender As Object, e As EventArgs)
        Dim l_GridView As DevExpress.XtraGrid.Views.Grid.GridView = GetActiveGridView()
        DXGridUtil.CopyGridView(l_GridView, False, True, 100000, 16000, Nothing)
    End Sub

    Private Sub CopyAll_Click(sender As Object, e As EventArgs)
        Dim l_GridView As DevExpress.XtraGrid.Views.Grid.GridView = GetActiveGridView()
        DXGridUtil.CopyGridView(l_GridView, True, True, 100000, 16000, Nothing)
    End Sub

    Private Sub ReportPrintPreview_Click(sender As Object, e As EventArgs)
        RaiseEvent GenerateReportRequested(ReportDestinationType.PrintPreview)
    End Sub

    Private Sub ReportActiveWorkbook_Click(sender As Object, e As EventArgs)
        RaiseEvent GenerateReportRequested(ReportDestinationType.Excel)
    End Sub

    Private Sub ReportNewWorkbook_Click(sender As Object, e As EventArgs)
        RaiseEvent GenerateReportRequested(ReportDestinationType.Excel)
    End Sub

    Private Sub ShowTableSettings()
        RaiseEvent DisplayTableSettingsDialog()
    End Sub

    ''' <summary>
    ''' The grid is focused before the find panel is shown so the panel opens on the active grid.
    ''' The same command hides the panel when it is already visible.
    ''' </summary>
    Private Sub ToggleFindPanel()
        With GetActiveGridView()
            If .IsFindPanelVisible Then
                .HideFindPanel()
            Else
                .Focus()
                .ShowFindPanel()
            End If
        End With
    End Sub

    Private Sub CategorizeInputs()
        RaiseEvent CategorizeInputsRequested()
    End Sub

    ''' <summary>
    ''' Both correlation edit commands raise EditModeEntered with Correlations whatever the current
    ''' display mode, whereas EnterEditMode passes the configured mode.
    ''' </summary>
    Private Sub EditCorrelationMatrix()
        RaiseEvent EditModeEntered(ModelListDialogDisplayMode.Correlations)
    End Sub

    Private Sub EditCorrelations()
        RaiseEvent EditModeEntered(ModelListDialogDisplayMode.Correlations)
    End Sub

    Private Sub UncorrelateInputs()
        RaiseEvent UncorrelateInputsRequested()
    End Sub

    ''' <summary>
    ''' The matrix and copula commands raise the same event and differ only in the CorrelationMethod
    ''' passed to the owner.
    ''' </summary>
    Private Sub CorrelateInputsWithMatrix()
        RaiseEvent CorrelateInputsRequested(CorrelationMethod.Matrix)
    End Sub

    Private Sub CorrelateInputsWithCopula()
        RaiseEvent CorrelateInputsRequested(CorrelationMethod.Copula)
    End Sub

    ''' <summary>
    ''' Passing DialogConfiguration.DisplayMode lets the owner know which list is active.
    ''' EditFunction and DeleteSelection do the same with their own events.
    ''' </summary>
    Private Sub EnterEditMode()
        RaiseEvent EditModeEntered(DialogConfiguration.DisplayMode)
    End Sub

    Private Sub EditFunction()
        RaiseEvent EditFunctionRequested(DialogConfiguration.DisplayMode)
    End Sub

    Private Sub DeleteSelection()
        RaiseEvent DeleteRequested(DialogConfiguration.DisplayMode)
    End Sub

End Class
