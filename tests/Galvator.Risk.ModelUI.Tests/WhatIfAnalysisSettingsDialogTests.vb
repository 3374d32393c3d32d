''' <summary>The what-if analysis settings dialog.</summary>
Public Class WhatIfAnalysisSettingsDialogTests

    <Fact>
    Public Sub DialogShowsTheSettingsAndWritesTheEditedOnesBack()
        Dim l_Context = NewRiskContext()
        ' A workbook is opened before the settings object is built on this context.
        l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Settings As New WhatIfAnalysisSettings(l_Context, True)
        Using l_Dialog As New WhatIfAnalysisSettingsDialog(l_Context)
            l_Dialog.SetDialogState(l_Settings)
            l_Dialog.Show()
            ' The enum combos are set by value rather than by index, so the test does not depend
            ' on item order.
            l_Dialog.PalEnumComboDistribution.SelectedEnum = RiskVaryDistributionType.Normal
            l_Dialog.PalEnumComboRangeType.SelectedEnum = RiskVaryRangeType.AbsoluteValue
            ' The same settings object is read back into, so the asserts see the two fields the
            ' dialog overwrote.
            l_Dialog.GetDialogState(l_Settings)
            Assert.Equal(RiskVaryDistributionType.Normal, l_Settings.DistributionType)
            Assert.Equal(RiskVaryRangeType.AbsoluteValue, l_Settings.RangeType)
        End Using
    End Sub

End Class
