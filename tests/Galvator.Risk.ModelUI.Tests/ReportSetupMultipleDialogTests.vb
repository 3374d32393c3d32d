''' <summary>The multiple reports dialog: which reports are made, and the options of each through the controller.</summary>
Public Class ReportSetupMultipleDialogTests

    <Fact>
    Public Sub DialogIncludesTheCheckedReportsAndShowsTheRangeTheOptionsGave()
        Dim l_Context = NewRiskContext()
        l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Setup As New ReportSetup(l_Context, "Multiple")
        Using l_Dialog As New ReportSetupMultipleDialog(Nothing, l_Context)
            ' The handler answers an Options click the way a controller would, by handing the
            ' dialog a range text for that report.
            AddHandler l_Dialog.ShowReportOptions,
                Sub(p_Type As ReportType, ByRef p_Settings As ReportSetup, p_Results As SimulationResults)
                    l_Dialog.UpdateReportRangeReferences(p_Type, p_Settings, "Sheet1!$B$2:$B$9")
                End Sub
            l_Dialog.SetDialogState(l_Setup)
            l_Dialog.Show()
            ' With every report unchecked there is nothing to make, so the dialog must refuse.
            For Each l_Check In l_Dialog.PalTLPCheckReports
                l_Check.Checked = False
            Next
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
            Dim l_Inputs = Array.IndexOf(ReportSetupMultipleDialog.ReportTypes, ReportType.InputsV8)
            ' A report's Options button stays disabled while its check is off.
            Assert.False(l_Dialog.DXButtonOptions(l_Inputs).Enabled)
            l_Dialog.PalTLPCheckReports(l_Inputs).Checked = True
            ' The click raises ShowReportOptions, and the handler's range text must then appear in
            ' that report's label.
            l_Dialog.DXButtonOptions(l_Inputs).PerformClick()
            Assert.Equal("Sheet1!$B$2:$B$9", l_Dialog.PalTLPLabelRanges(l_Inputs).Text)
            ' Index 1 of the destination combo is PDF, as the final check confirms.
            l_Dialog.DXComboDestination.SelectedIndex = 1
            Assert.True(l_Dialog.ValidateDialog())
            l_Dialog.GetDialogState(l_Setup)
            Assert.True(l_Setup.MultiInputReports)
            Assert.False(l_Setup.MultiOutputReports)
            Assert.Equal(DT.Reporting.ReportDestinationType.PDF, l_Setup.ReportDestination)
        End Using
    End Sub

End Class
