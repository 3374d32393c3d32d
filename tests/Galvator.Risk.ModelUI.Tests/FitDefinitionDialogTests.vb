Imports Microsoft.Office.Interop

''' <summary>
''' The distribution fit dialog's checks of its entries. (A FitDefinition cannot be built under Mono: its defaults
''' name the recommended distributions through FitLib's PDFGetNameVB, a ByRef String declaration Mono does not marshal.)
''' </summary>
Public Class FitDefinitionDialogTests

    <Fact>
    Public Sub EntriesTheFitCannotUseAreRefused()
        Dim l_Context = NewRiskContext()
        Dim l_Sheet As Excel.Worksheet = l_Context.ExcelApplication.Workbooks.Add().Worksheets(1)
        Using l_Dialog As New FitDefinitionDialog(l_Context)
            l_Dialog.Show()
            ' No data range.
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
            l_Dialog.ExcelTextRange.Text = "$A$1:$A$30"
            l_Dialog.PalTextName.Text = " "
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
            ' No distribution chosen to fit.
            l_Dialog.PalTextName.Text = "Demand"
            l_Dialog.PalEnumComboFittingMethod.SelectedEnum = CInt(FitMethod.EstimatedParameters)
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
            l_Dialog.DXCheckedListSelectedFits.SetItemChecked(0, True)
            l_Dialog.PalRadioGroupChiSqBinArrangement.SelectedIndex = CInt(ChiSqBinArrangement.EqualIntervals)
            l_Dialog.PalComboChiSqNumBins.SelectedIndex = 0
            l_Dialog.PalTLPCheckChiSqAutoBoundaryLimits.Checked = True
            Assert.True(l_Dialog.ValidateDialog())
            ' Custom chi-square bins need two rising boundaries at least.
            l_Dialog.PalRadioGroupChiSqBinArrangement.SelectedIndex = CInt(ChiSqBinArrangement.CustomBins)
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
        End Using
    End Sub

End Class
