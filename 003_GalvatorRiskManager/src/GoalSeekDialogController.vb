Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI

''' <summary>
''' The <see cref="DialogController"/> for the <see cref="GoalSeekDialog"/>.
''' </summary>
''' <remarks></remarks>
Class GoalSeekDialogController
    Inherits DialogController

    ''' <summary>
    ''' Holds the <see cref="IGoalSeekDialog"/> view assigned to this controller.
    ''' </summary>
    Private WithEvents m_View As IGoalSeekDialog
    Private m_Callout As CellCallout = Nothing

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="p_Dialog"></param>
    ''' <remarks></remarks>
    Private Sub New(ByVal p_Dialog As GoalSeekDialog)

        ' call the base class with the associated dialog type
        MyBase.New(p_Dialog)

        ' save the view
        m_View = p_Dialog

    End Sub

#Region "Display"

    ''' <summary>
    ''' Instructs the controller to display the <see cref="GoalSeekDialog"/>.
    ''' </summary>
    ''' <param name="p_Settings">GoalSeekAnalysisSetup to configure the dialog.</param>
    ''' <param name="p_SaveSetting">Did the user save settings?</param>
    ''' <param name="p_PerformAnalysis">Did the user press perform analysis?</param>
    ''' <remarks></remarks>
    Public Shared Sub Display(ByRef p_Settings As GoalSeekAnalysisSetup, ByRef p_SaveSetting As Boolean, ByRef p_PerformAnalysis As Boolean)

        ' The Using block disposes the dialog when DisplayDialog returns or throws.
        Using Form As New GoalSeekDialog(g_Context)
            ' wrap the view with the controller and have it invoke the view on our behalf
            Dim _Controller As New GoalSeekDialogController(Form)
            ' The flags are written only on OK with one of the two known actions, or on
            ' Cancel. In every other case they keep the caller's values.
            _Controller.DisplayDialog(p_Settings, p_SaveSetting, p_PerformAnalysis)
        End Using

    End Sub

    ''' <summary>
    ''' Displays the <see cref="GoalSeekDialog"/> view to the user.
    ''' </summary>
    ''' <param name="p_Settings">GoalSeekAnalysisSetup to configure the dialog.</param>
    ''' <param name="p_SaveSetting">Did the user save settings?</param>
    ''' <param name="p_PerformAnalysis">Did the user press perform analysis?</param>
    ''' <remarks></remarks>
    Private Sub DisplayDialog(ByRef p_Settings As GoalSeekAnalysisSetup, ByRef p_SaveSetting As Boolean, ByRef p_PerformAnalysis As Boolean)

        ' The Finally runs on every exit, including the throw for an unexpected result, so the
        ' callout update always follows the dialog.
        Try

            m_View.SetDialogState(p_Settings)

            ' determine form position
            Dim _FormPosition As FormPosition = Nothing
            ' The dialog is placed next to the goal cell only when one is set. Without a goal
            ' cell, Nothing is passed as the position.
            If Not p_Settings.GoalCell Is Nothing Then _FormPosition = XLRange.AutoFormPosition(p_Settings.GoalCell, Form, True, 100, 25, Nothing)

            ' invoke the dialog
            Select Case g_Context.DisplayModalDialog(Me, Nothing, _FormPosition)

                Case DialogResult.OK
                    ' The settings are read back before the action is checked, so both actions
                    ' return the edited settings in p_Settings.
                    m_View.GetDialogState(p_Settings)
                    Select Case m_View.ActionToPerform

                        ' Save-only still reports that the settings were saved but requests no
                        ' analysis.
                        Case IGoalSeekDialog.Action.SaveAndExit
                            p_SaveSetting = True
                            p_PerformAnalysis = False

                        Case IGoalSeekDialog.Action.PerformAnalysis
                            p_SaveSetting = True
                            p_PerformAnalysis = True

                    End Select

                ' Cancel clears both flags, and p_Settings is not read back from the view.
                Case DialogResult.Cancel
                    p_SaveSetting = False
                    p_PerformAnalysis = False

                Case Else
                    ' A modal result other than OK or Cancel throws; the Finally still runs.
                    Throw New ArgumentOutOfRangeException("IGoalSeekDialog returned value")

            End Select

        Finally
            ' With Nothing, the creation step below never builds a new callout, so none is
            ' started after the dialog ends.
            UpdateCallout(Nothing)
        End Try


    End Sub


    ''' <summary>
    ''' Displays an <see cref="ExcelRangeSelector"/>.
    ''' </summary>
    ''' <param name="p_Args"></param>
    ''' <remarks></remarks>
    Private Sub DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector

        ' Range selection is delegated to the base class with the view's arguments unchanged.
        MyBase.CloseTemporarilyToDisplayRangeSelector(p_Args)

    End Sub

    ''' <summary>
    ''' Updates the <see cref="Callout"/> based on the <see cref="GoalSeekDialog"/> state.
    ''' </summary>
    ''' <param name="p_GoalCell"></param>
    ''' <remarks></remarks>
    Private Sub UpdateCallout(p_GoalCell As Microsoft.Office.Interop.Excel.Range) Handles m_View.UpdateCallout

        ' A callout belongs to one anchor cell. When the goal cell is different, it is closed
        ' and cleared so that the next step can build one for the new cell.
        If Not m_Callout Is Nothing AndAlso _
           Not XLRange.Equivalent(m_Callout.AnchorCell, p_GoalCell) Then

            ' if the anchor cell changed, destroy the callout - it's no longer valid
            CType(m_Callout, System.Windows.Forms.Form).Close()
            m_Callout = Nothing

        End If

        ' A callout is created only when none exists and a goal cell is given. An unchanged
        ' goal cell keeps the existing callout instead of adding a second one.
        If m_Callout Is Nothing AndAlso Not p_GoalCell Is Nothing Then

            ' create the callout and show it
            m_Callout = New CellCallout(g_Context, p_GoalCell, Form)

        End If

    End Sub

#End Region

End Class
