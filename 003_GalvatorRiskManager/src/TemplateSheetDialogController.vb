Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI

''' <summary>
''' The <see cref="DialogController"/> for the <see cref="TemplateSheetDialog"/>.
''' </summary>
''' <remarks></remarks>
Class TemplateSheetDialogController
    Inherits DialogController

    ''' <summary>
    ''' Holds settings that auto-persist from one invocation of the dialog to another, until Excel is closed.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared s_TemplateSheetSettings As TemplateSheetSettings
    ''' <summary>
    ''' Holds the <see cref="ITemplateSheetDialog"/> view assigned to this controller.
    ''' </summary>
    Private WithEvents m_View As ITemplateSheetDialog
    Private m_RiskWB As RiskWorkbook

#Region "Constructor"

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="p_Form"></param>
    ''' <remarks></remarks>
    Private Sub New(ByVal p_Form As TemplateSheetDialog)

        ' call the base class with the associated dialog type
        MyBase.New(p_Form)

        ' save the view
        m_View = p_Form

    End Sub

#End Region

#Region "Display"

    ''' <summary>
    ''' Instructs the controller to display the <see cref="TemplateSheetDialog"/>.
    ''' </summary>
    ''' <param name="p_Settings">TemplateSheetSettings to configure the dialog.</param>
    ''' <param name="p_Parent">The parent form for centering purposes.</param>
    ''' <remarks></remarks>
    Public Shared Function Display(ByRef p_Settings As TemplateSheetSettings, Optional p_Parent As System.Windows.Forms.Form = Nothing) As Boolean

        ' The Using block disposes the dialog when DisplayDialog returns.
        Using Form As New TemplateSheetDialog(g_Context)

            ' wrap the view with the controller and have it invoke the view on our behalf
            Dim _Controller As New TemplateSheetDialogController(Form)
            Return _Controller.DisplayDialog(p_Parent, p_Settings)

        End Using

    End Function


    ''' <summary>
    ''' Instructs the controller to display the <see cref="TemplateSheetDialog"/>.
    ''' </summary>
    ''' <param name="p_Parent">The parent form for centering purposes.</param>
    ''' <remarks></remarks>
    Public Shared Function Display(Optional p_Parent As System.Windows.Forms.Form = Nothing) As Boolean
        ' The shared field keeps the last settings accepted with OK for the rest of the Excel
        ' session. Before the first OK it is Nothing, and the settings are built as
        ' ResetToDefaults builds them.
        Dim _Temp As TemplateSheetSettings = s_TemplateSheetSettings
        If _Temp Is Nothing Then
            _Temp = New TemplateSheetSettings(DirectCast(g_Context, RiskContext), False)
        End If
        ' The ByRef call can replace _Temp only. The shared field changes only inside
        ' DisplayDialog on OK.
        Return Display(_Temp, p_Parent)
    End Function

    ''' <summary>
    ''' Displays the <see cref="TemplateSheetDialog"/> view to the user.
    ''' </summary>
    ''' <param name="p_Parent">The parent form for centering purposes.</param>
    ''' <param name="p_Settings">The TemplateSheetSettings to display.</param>
    ''' <remarks></remarks>
    Private Function DisplayDialog( _
        ByVal p_Parent As System.Windows.Forms.Form, _
        ByRef p_Settings As TemplateSheetSettings) As Boolean

        ' A report needs the active workbook to be one the risk context knows. When the lookup
        ' gives Nothing, the user gets a message and the dialog is never shown.
        m_RiskWB = DirectCast(g_Context, RiskContext).KnownWorkbooks.Item(g_Context.ExcelApplication.ActiveWorkbook)
        If m_RiskWB Is Nothing Then
            g_Context.DisplayAppMessage(Localizer.Message("UnableToGenerateReportWorkbookDoesntContainAtRiskFunctions", Nothing, Nothing, Nothing), False, Nothing)
            Return False
        End If

        ' initialize the state of the dialog based on the parameters passed in
        m_View.SetDialogState(p_Settings)

        ' invoke the dialog

        Select Case g_Context.DisplayModalDialog( _
            Me, _
            p_Parent, _
            Nothing)

            Case Windows.Forms.DialogResult.OK

                ' The order is: read the view, generate the report, then remember the
                ' settings. If report generation throws, the previously remembered settings
                ' stay in place.
                m_View.GetDialogState(p_Settings)
                UtilityCommands.GenerateTemplateReport(p_Settings)
                s_TemplateSheetSettings = p_Settings
                ' The workbook is updated only after the report has been generated.
                g_ExcelInterface.Update(True, True, False)

                Return True

            Case Else

                ' Cancel neither generates a report nor changes the remembered settings.
                Return False

        End Select

    End Function

    ''' <summary>
    ''' Occurs when the user requests to use the current settings as the defaults.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub m_View_SetAsDefaults() Handles m_View.SetAsDefaults

        ' Errors go to the user instead of propagating out of the view's event, so the dialog
        ' stays usable after a failed save.
        Try
            ' initialize a Preferences object with the current settings from the Dialog
            Dim _Settings As New TemplateSheetSettings(DirectCast(g_Context, RiskContext), True)
            ' A separate settings object is filled from the view, so saving defaults does not
            ' touch p_Settings or the remembered session settings.
            m_View.GetDialogState(_Settings)
            ' save the data as the new defaults
            _Settings.SaveAsDefaults()

        Catch _E As Exception
            CType(g_Context, WinFormsProductContext).DisplayAppException(_E, g_Context.CommonString(CommonString.SetAsDefaultsException, Nothing, Nothing, Nothing), False)
        End Try

    End Sub

    ''' <summary>
    ''' Occurs when the user requests to reestablish the default settings.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub m_View_ResetToDefaults() Handles m_View.ResetToDefaults

        ' Reset only reloads the view. Nothing is saved or remembered until the user accepts
        ' with OK.
        Try
            ' establish a Preferences object with the current settings from the Dialog
            Dim _Settings As New TemplateSheetSettings(DirectCast(g_Context, RiskContext), False)
            ' set the state of the dialog from the settings
            m_View.SetDialogState(_Settings)

        Catch _E As Exception
            CType(g_Context, WinFormsProductContext).DisplayAppException(_E, g_Context.CommonString(CommonString.ResetToDefaultsException, Nothing, Nothing, Nothing), False)
        End Try

    End Sub

#End Region

End Class
