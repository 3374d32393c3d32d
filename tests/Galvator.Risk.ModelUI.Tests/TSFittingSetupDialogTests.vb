Imports Microsoft.Office.Interop

''' <summary>The time-series fit setup dialog (Time Series > Fit) on a series in a stand-in worksheet.</summary>
Public Class TSFittingSetupDialogTests

    ''' <summary>
    ''' Fills column A of a new workbook's first sheet with 40 values and returns A1:A40 as the
    ''' series range.
    ''' </summary>
    Private Shared Function SeriesRange(p_Context As RiskContext) As Excel.Range
        Dim l_Sheet As Excel.Worksheet = p_Context.ExcelApplication.Workbooks.Add().Worksheets(1)
        For i As Integer = 1 To 40
            ' Each value is 100 + i plus a sine swing of amplitude 5. Row 1 holds about 105.21 and
            ' row 40 about 143.73.
            l_Sheet.Range("A" & i).Value2 = 100 + i + 5 * Math.Sin(i)
        Next
        Return l_Sheet.Range("A1:A40")
    End Function

    <Fact>
    Public Sub DialogShowsTheSetupAndWritesTheEditedOneBack()
        Dim l_Context = NewRiskContext()
        Dim l_Setup As New TSFittingSetup(l_Context, TSFittingSetup.FittingModeEnum.Normal, "Sales", SeriesRange(l_Context), True)
        Using l_Dialog As New TSFittingSetupDialog(l_Context, TSFittingSetup.FittingModeEnum.Normal)
            l_Dialog.SetDialogState(l_Setup, False)
            l_Dialog.Show()
            ' The setup's name must appear in the name box after SetDialogState.
            Assert.Equal("Sales", l_Dialog.DXTextTimeSeriesName.Text)
            ' The detrend tick turns detrending on, and index 1 of its combo comes back as
            ' Difference2.
            l_Dialog.PalTLPCheckTransformDetrend.Checked = True
            l_Dialog.DXComboDetrend.SelectedIndex = 1
            ' Clearing every model and ticking the first two leaves exactly two models in the
            ' result.
            l_Dialog.DXCheckedListModels.UnCheckAll()
            l_Dialog.DXCheckedListModels.SetItemChecked(0, True)
            l_Dialog.DXCheckedListModels.SetItemChecked(1, True)

            ' GetDialogState creates the result, so the variable starts as Nothing.
            Dim l_Result As TSFittingSetup = Nothing
            l_Dialog.GetDialogState(l_Result, False)
            Assert.Equal("Sales", l_Result.Name)
            Assert.True(l_Result.DetrendEnabled)
            Assert.Equal(TSFittingSetup.DetrendTypeEnum.Difference2, l_Result.DetrendType)
            Assert.Equal(2, l_Result.Models.Count)
            Dim l_Data() As Double = Nothing
            ' The data is read from A1:A40, one value per cell, which gives 40 values.
            Assert.True(l_Dialog.GetDataForSingleFitting(l_Result, l_Data))
            Assert.Equal(40, l_Data.Length)
        End Using
    End Sub

    <Fact>
    Public Sub OKIsRefusedWithoutModelsOrWithAnUnreadableRange()
        Dim l_Context = NewRiskContext()
        Using l_Dialog As New TSFittingSetupDialog(l_Context, TSFittingSetup.FittingModeEnum.Normal)
            l_Dialog.SetDialogState(New TSFittingSetup(l_Context, TSFittingSetup.FittingModeEnum.Normal, "S", SeriesRange(l_Context), True), False)
            l_Dialog.Show()
            ' With no model ticked, OK must not close the dialog with DialogResult.OK.
            l_Dialog.DXCheckedListModels.UnCheckAll()
            Assert.True(Refuses(Function()
                                    ' The OK button is searched for through nested controls and
                                    ' clicked as a user would click it, so the dialog runs its own
                                    ' check.
                                    CType(l_Dialog.Controls.Find("DXButtonOK", True).Single(), System.Windows.Forms.IButtonControl).PerformClick()
                                    Return l_Dialog.DialogResult = System.Windows.Forms.DialogResult.OK
                                End Function))
            ' The text is not a range address, so the data range cannot be read.
            l_Dialog.ExcelTextInputDataRange.Text = "not a range"
            Dim l_Result As TSFittingSetup = Nothing
            l_Dialog.GetDialogState(l_Result, False)
            ' When the range cannot be read, GetDialogState leaves the result as Nothing.
            Assert.Null(l_Result)
        End Using
    End Sub

End Class
