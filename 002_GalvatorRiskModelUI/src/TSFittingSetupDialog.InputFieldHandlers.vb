' Connects the time-series fitting dialog's input fields to its shared refresh and validation
' logic. Text changes in several fields call UpdateControls. Both those handlers and the
' auto-detect button are guarded by m_PreventEvents, so changes made during a refresh do not
' trigger it again. Clicking the data range field raises DisplayExcelRangeSelector, which carries
' a click callback and a validation callback.
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.MainUI
Imports Galvator.DT.XLUtil

Partial Public Class TSFittingSetupDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements ITSFittingSetupDialog

    ''' <summary>
    ''' Converts the range to its display text and applies the same ValidateInputDataRange check
    ''' used for typed input. On failure it shows the message and returns False. The SingleArea
    ''' output is not used here.
    ''' </summary>
    Private Function ExcelTextInputDataRange_ValidationCallback(ByVal p_Range As Microsoft.Office.Interop.Excel.Range) As Boolean
        Dim Address As String = DT.XLUtil.XLRange.ToDialogDisplayString(p_Range)
        Dim ErrMsg As String = Nothing
        Dim SingleArea As Microsoft.Office.Interop.Excel.Range = Nothing

        If Not ValidateInputDataRange(Address, ErrMsg, SingleArea) Then
            Context.DisplayAppMessage(ErrMsg)
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub ExcelTextInputDataRange_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExcelTextInputDataRange.Click
        ' The current field text becomes the starting range. The dialog does not choose a range
        ' itself; whatever subscribes to DisplayExcelRangeSelector does, and it reports back
        ' through the callbacks.
        Dim args As New ExcelRangeSelectorEventArgs(Context, AddressOf ExcelTextInputDataRange_ClickCallback, ExcelTextInputDataRange.Text, "", AddressOf ExcelTextInputDataRange_ValidationCallback, Nothing)
        RaiseEvent DisplayExcelRangeSelector(args)
    End Sub
    Private Sub DXButtonAutoDetect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DXButtonAutoDetect.Click
        If m_PreventEvents Then
        Else
            m_PreventEvents = True
            ' Finally releases the flag even if TransformationAutodetect throws, so later events
            ' are not blocked permanently.
            Try

                TransformationAutodetect()

            Finally
                ' Release flag
                m_PreventEvents = False
            End Try
        End If
    End Sub
    Private Sub DXTextTimeSeriesName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXTextTimeSeriesName.TextChanged
        ' The flag stops UpdateControls from re-entering if it changes field text itself, which
        ' would raise this event again.
        If m_PreventEvents Then
        Else
            m_PreventEvents = True
            UpdateControls()
            m_PreventEvents = False
        End If
    End Sub
    Private Sub ExcelTextInputDataRange_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ExcelTextInputDataRange.TextChanged
        If m_PreventEvents Then
        Else
            m_PreventEvents = True
            UpdateControls()
            m_PreventEvents = False
        End If
    End Sub
    Private Sub DXTextShift_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXTextShift.TextChanged

        If m_PreventEvents Then
        Else
            m_PreventEvents = True
            UpdateControls()
            m_PreventEvents = False
        End If
    End Sub
    Private Sub DXTextNumberOfSeasons_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXTextNumberOfSeasons.TextChanged
        If m_PreventEvents Then
        Else
            m_PreventEvents = True
            UpdateControls()
            m_PreventEvents = False
        End If
    End Sub
    Private Sub DXTextNumberOfElements_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXTextNumberOfElements.TextChanged

        If m_PreventEvents Then
        Else
            m_PreventEvents = True
            UpdateControls()
            m_PreventEvents = False
        End If
    End Sub
    Private Sub DXTextStartIndex_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        If m_PreventEvents Then
        Else
            m_PreventEvents = True
            UpdateControls()
            m_PreventEvents = False
        End If
    End Sub

    ''' <summary>
    ''' Checks every entry in the model list. The handler below clears them all.
    ''' </summary>
    Private Sub DXDropDownButtonSelect_SelectAll(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DXCheckedListModels.CheckAll()
    End Sub
    Private Sub DXDropDownButtonSelect_ClearAll(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DXCheckedListModels.UnCheckAll()
    End Sub


End Class
