' Shows the scenario settings dialog. The constructor configures its four-column grid, and the
' caller's ScenarioSettings are updated only on OK, followed by an Excel refresh. The two default
' handlers each work on a freshly built ScenarioSettings rather than the caller's object: one
' copies the view's current values into it and saves them as defaults, the other loads it into the
' view. Errors in either handler are shown to the user and not passed on.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

Friend Class ScenarioSettingsDialogController
    Inherits DialogController

    Private m_Parent As Form
    Private WithEvents m_View As IScenarioSettingsDialog

    ' ***************************************************************************************************************
    Public Shared Function Display(ByRef p_Settings As ScenarioSettings, Optional p_Parent As Form = Nothing,
                                   Optional p_DisplayMode As IScenarioSettingsDialog.DisplayMode = IScenarioSettingsDialog.DisplayMode.Standard) As Boolean
        Using dialog As New ScenarioSettingsDialog(Globals.g_Context, p_DisplayMode)
            Dim controller As New ScenarioSettingsDialogController(dialog)
            Return controller.DisplayDialog(p_Settings, p_Parent)
        End Using
    End Function
    ' ***************************************************************************************************************
    Private Sub New(ByVal p_Form As ScenarioSettingsDialog)
        MyBase.New(p_Form)
        m_View = p_Form

        ' Configuration
        Dim dlgConfig As ScenarioSettingsDialogConfiguration = m_View.DialogConfiguration
        ' The field collection is identified by the form's name and caption.
        dlgConfig.Fields = New RiskFieldInfoCollection(MyBase.Form.Name, MyBase.Form.Text)
        With dlgConfig.Fields
            ' The name column is fixed and has no AllowEdit, while the three columns after it are
            ' editable; none of the four can be shown or hidden by the user.
            .Add(New RiskFieldInfo("ScenarioName", Localizer.GridColumnHeader("DXGridScenarioSettings", "ScenarioName")) With {.IsFixed = True, .AllowShowHide = False, .DataType = PalFieldDataType.String})
            .Add(New RiskFieldInfo("ScenarioValueType", Localizer.GridColumnHeader("DXGridScenarioSettings", "ScenarioValueType")) With {.AllowEdit = True, .AllowShowHide = False, .DataType = PalFieldDataType.String, .Width = 100, .HeaderHorzAlignment = PalFieldHorzAlignment.Center, .CellHorzAlignment = PalFieldHorzAlignment.Center})
            .Add(New RiskFieldInfo("ScenarioMin", Localizer.GridColumnHeader("DXGridScenarioSettings", "ScenarioMin")) With {.AllowEdit = True, .AllowShowHide = False, .Width = 100})
            .Add(New RiskFieldInfo("ScenarioMax", Localizer.GridColumnHeader("DXGridScenarioSettings", "ScenarioMax")) With {.AllowEdit = True, .AllowShowHide = False, .Width = 100})
        End With
    End Sub
    ' ***************************************************************************************************************
    Private Function DisplayDialog(ByRef p_Settings As ScenarioSettings, ByVal p_Parent As Form) As Boolean
        m_Parent = p_Parent

        m_View.SetDialogState(p_Settings)

        ' Returning False here leaves p_Settings exactly as it was passed in.
        If Globals.g_Context.DisplayModalDialog(Me, p_Parent, Nothing) <> DialogResult.OK Then Return False

        m_View.GetDialogState(p_Settings)
        ' Excel is refreshed only after accepted changes have been copied into p_Settings.
        Globals.g_ExcelInterface.Update(True, True, False)
        Return True
    End Function

    Private Sub m_View_SetAsDefaults() Handles m_View.SetAsDefaults
        Try
            Dim dfltSettings As ScenarioSettings = New ScenarioSettings(Globals.g_Context, True)
            ' Reads the view into a separate object, so saving defaults does not touch the
            ' settings that OK or Cancel will later decide on.
            m_View.GetDialogState(dfltSettings)
            dfltSettings.SaveAsDefaults()
        Catch ex As Exception
            CType(Globals.g_Context, WinFormsProductContext).DisplayAppException(ex, CType(Globals.g_Context, ProductContext).CommonString(CommonString.DisplaySettings_ErrorSaving), False)
        End Try
    End Sub

    Private Sub m_View_ResetToDefaults() Handles m_View.ResetToDefaults
        Try
            Dim dfltSettings As ScenarioSettings = New ScenarioSettings(Globals.g_Context, False)
            ' Resetting only changes what the view shows; the caller's settings change only if the
            ' user then presses OK.
            m_View.SetDialogState(dfltSettings)
        Catch ex As Exception
            CType(Globals.g_Context, WinFormsProductContext).DisplayAppException(ex, CType(Globals.g_Context, ProductContext).CommonString(CommonString.DisplaySettings_ErrorResetting), False)
        End Try
    End Sub

End Class
