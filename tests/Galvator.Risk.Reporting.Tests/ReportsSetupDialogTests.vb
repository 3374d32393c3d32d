Imports System.Windows.Forms

''' <summary>The reports setup dialog, as the Risk manager shows it for one report type.</summary>
Public Class ReportsSetupDialogTests

    <Fact>
    Public Sub DialogOpensOnTheSettingsAndWritesBackTheChoices()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Model = l_Context.ExcelApplication.Workbooks.Add()
        ' The Risk manager keeps the active model's simulation settings in the context.
        l_Context.SimulationSettings = New SimulationSettings(l_Context, l_Model)
        Dim l_Setup As New ReportSetup(l_Context, "Outputs", ReportType.OutputsV8, l_Model) With {.ReportDestination = ReportDestinationType.PDF}
        Using l_Dialog As New ReportsSetupDialog(Nothing, l_Context, False)
            l_Dialog.SetDialogState(l_Setup)
            l_Dialog.Show()
            Application.DoEvents()
            ' The gallery offers the output report layouts; the destination is the setup's.
            Assert.Equal(5, l_Dialog.TileBarGroupReportsGallery.Items.Count)
            Assert.Equal(DialogUtilities.ReportDestination.ReportDestinationPDF, l_Dialog.PalEnumComboApplicationType.SelectedEnum)

            ' The user ticks the first simulation and sends the report to a new workbook.
            l_Dialog.PalComboEditSimulationSelector.SetItemChecked(0, True)
            l_Dialog.PalEnumComboApplicationType.SelectedEnum = DialogUtilities.ReportDestination.ReportDestinationExcelNewWorkbook
            Dim l_Result As New ReportSetup(l_Context, "Result", ReportType.OutputsV8, l_Model)
            l_Dialog.GetDialogState(l_Result)
            Assert.Equal(ReportDestinationType.Excel, l_Result.ReportDestination)
            Assert.Equal(ReportExcelWorkbookType.NewWorkbook, l_Result.ReportWhichExcelWorkbook)
            Assert.Equal({0}, l_Result.SelectedSimulations)
            l_Dialog.Close()
        End Using
    End Sub

    <Fact>
    Public Sub OpenChoiceComesBackWhenExcelIsChosenAgainAfterPdf()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Model = l_Context.ExcelApplication.Workbooks.Add()
        l_Context.SimulationSettings = New SimulationSettings(l_Context, l_Model)
        Dim l_Setup As New ReportSetup(l_Context, "Outputs", ReportType.OutputsV8, l_Model) With {
            .ReportDestination = ReportDestinationType.Excel, .OpenGeneratedReport = False}
        Using l_Dialog As New ReportsSetupDialog(Nothing, l_Context, False)
            l_Dialog.SetDialogState(l_Setup)
            l_Dialog.Show()
            Application.DoEvents()
            Assert.False(l_Dialog.DXCheckOpenInApplication.Checked)

            ' PDF always opens the file; the dialog is refreshed once more while PDF is chosen.
            l_Dialog.PalEnumComboApplicationType.SelectedEnum = DialogUtilities.ReportDestination.ReportDestinationPDF
            Assert.True(l_Dialog.DXCheckOpenInApplication.Checked)
            l_Dialog.UpdateSettings(l_Setup)
            l_Dialog.PalEnumComboApplicationType.SelectedEnum = DialogUtilities.ReportDestination.ReportDestinationExcelNewWorkbook
            Assert.False(l_Dialog.DXCheckOpenInApplication.Checked)
            l_Dialog.Close()
        End Using
    End Sub

End Class
