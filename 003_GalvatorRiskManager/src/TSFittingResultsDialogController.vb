' Shows the results of a time-series fit in a modal dialog and reports whether the user went back
' to the settings. Display creates the dialog, wraps it in a private controller and lets
' DisplayDialog fill the view before showing it. The handlers below serve the view's requests for
' an Excel range selector, charting in Excel and graph formatting. Both Excel requests go through
' the base class's temporary-close helpers.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.TimeSeries

Imports Galvator.Risk.ModelUI
Imports Galvator.DT.XLUtil

Friend Class TSFittingResultsDialogController
    Inherits DialogController

#Region "Public Static"

    ''' <summary>
    ''' The Using block disposes the dialog after the controller returns, whatever the outcome.
    ''' </summary>
    Public Shared Function Display(p_Setup As TSFittingSetup, p_Input As DT.TimeSeries.FitInput, p_Results As DT.TimeSeries.FitResults, Optional p_Parent As Form = Nothing) As Boolean
        Using l_Dialog As New TSFittingResultsDialog(g_Context)
            Dim l_Controller As New TSFittingResultsDialogController(l_Dialog)
            Return l_Controller.DisplayDialog(p_Setup, p_Input, p_Results, p_Parent)
        End Using
    End Function

#End Region 'Public Static


    Private WithEvents m_View As ITSFittingResultsDialog

#Region "Constructor"

    Private Sub New(p_Form As TSFittingResultsDialog)
        MyBase.New(p_Form)
        m_View = p_Form
    End Sub

#End Region 'Constructor


    Private Function DisplayDialog(p_Setup As TSFittingSetup, p_Input As DT.TimeSeries.FitInput, p_Results As DT.TimeSeries.FitResults, p_Parent As Form) As Boolean
        ' The view is filled before it is shown, so the user opens it with the results already
        ' present.
        m_View.UpdateWindow(p_Setup, p_Input, p_Results)

        ' Only Cancel together with BackToSettings yields False. A Cancel without that flag still
        ' returns True, as does any other result.
        If g_Context.DisplayModalDialog(Me,
                                        p_Parent,
                                        Nothing) = DialogResult.Cancel Then

            If m_View.BackToSettings Then
                Return False
            End If
        End If

        Return True
    End Function

    Private Sub DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub

    Private Sub ChartInExcel(p_Graph As Graph) Handles m_View.ChartInExcel
        CloseTemporarily(
            Sub()
                ' The try sits inside the lambda, so a failure is reported while the dialog is
                ' temporarily closed.
                Try
                    p_Graph.ChartInExcelInteractive(Me.Form)
                Catch ex As Exception
                    g_Context.DisplayAppException(ex,
                                                  Localizer.Message("ChartInExcelFailed", Nothing, Nothing, Nothing),
                                                  False)
                End Try
            End Sub)
    End Sub

    Private Sub View_DisplayGraphFormattingOptions(p_GraphControl As GraphControl) _
                                               Handles m_View.DisplayGraphFormattingOptions
        ' Formatting errors are shown as a message and leave the dialog open.
        Try
            p_GraphControl.Graph.ShowOptionsDialog()
        Catch ex As Exception
            g_Context.DisplayAppException(ex,
                                          Localizer.Message("ChangeGraphFormattingFailed", Nothing, Nothing, Nothing),
                                          False)
        End Try
    End Sub
End Class
