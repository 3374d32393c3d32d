Imports DevExpress.Utils.Menu
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

''' <summary>
''' The thumbnail graphs Function Swap writes into cell comments: whether they show, for which functions,
''' how large, and with or without the statistics legend.
''' </summary>
Public Class FunctionSwapThumbnailSettingsDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IThumbnailSettingsDialog

    ''' <summary>
    ''' The function-type combo is filled in this array's order, so a combo index is also an index
    ''' into this array. SetDialogState and GetDialogState both rely on that match.
    ''' </summary>
    Private Shared ReadOnly s_FunctionTypes As FunctionSwapThumbnailFunctionType() = CType([Enum].GetValues(GetType(FunctionSwapThumbnailFunctionType)), FunctionSwapThumbnailFunctionType())
    ' A thumbnail is never minimized.
    Private Shared ReadOnly s_Sizes As WindowSize() = {WindowSize.Small, WindowSize.Medium, WindowSize.Large}

    ''' <summary>
    ''' These interface events are raised only from the Defaults drop-down menu built in the
    ''' constructor.
    ''' </summary>
    Private Event SetAsDefaults As IThumbnailSettingsDialog.SetAsDefaultsEventHandler Implements IThumbnailSettingsDialog.SetAsDefaults
    Private Event ResetToDefaults As IThumbnailSettingsDialog.ResetToDefaultsEventHandler Implements IThumbnailSettingsDialog.ResetToDefaults

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        InitializeComponent()
        For Each l_Type In s_FunctionTypes
            DXComboFunctionType.Properties.Items.Add(p_Context.EnumString(l_Type))
        Next
        For Each l_Size In s_Sizes
            DXComboSize.Properties.Items.Add(p_Context.EnumString(l_Size))
        Next
        ' Each menu item only raises its event. Storing or restoring the defaults is left to
        ' whoever handles it.
        Dim l_Menu As New DXPopupMenu()
        l_Menu.Items.Add(New DXMenuItem(p_Context.CommonString(CommonString.SetAsDefaults), Sub() RaiseEvent SetAsDefaults()))
        l_Menu.Items.Add(New DXMenuItem(p_Context.CommonString(CommonString.ResetToDefaults), Sub() RaiseEvent ResetToDefaults()))
        InitializeStandardDropDownButton(DXDropDownButtonDefaults, StandardDropDownButton.Settings, l_Menu)
    End Sub

    Public Sub SetDialogState(p_Settings As FunctionSwapThumbnailSettings) Implements IThumbnailSettingsDialog.SetDialogState
        With p_Settings
            PalTLPCheckVisible.Checked = .Visible
            ' A function type missing from the array gives -1 here, which leaves the combo with no
            ' selection.
            DXComboFunctionType.SelectedIndex = Array.IndexOf(s_FunctionTypes, .FunctionType)
            ' A size outside the three listed ones gives -1, which is clamped to 0, so it shows as
            ' Small.
            DXComboSize.SelectedIndex = Math.Max(0, Array.IndexOf(s_Sizes, .GraphSize))
            PalTLPCheckLegend.Checked = .IncludeStatisticsLegend
        End With
        ' UpdateDialog is called directly because assigning Checked raises no CheckedChanged when
        ' the value is unchanged, and the enabled states must still follow the loaded value.
        UpdateDialog()
    End Sub

    Public Sub GetDialogState(ByRef p_Settings As FunctionSwapThumbnailSettings) Implements IThumbnailSettingsDialog.GetDialogState
        With p_Settings
            .Visible = PalTLPCheckVisible.Checked
            ' An empty selection (-1) is read as index 0, so a value from the array is always
            ' written. For example, a combo left blank stores the first function type.
            .FunctionType = s_FunctionTypes(Math.Max(0, DXComboFunctionType.SelectedIndex))
            .GraphSize = s_Sizes(Math.Max(0, DXComboSize.SelectedIndex))
            .IncludeStatisticsLegend = PalTLPCheckLegend.Checked
        End With
    End Sub

    ''' <summary>The graph options matter only while thumbnails are shown.</summary>
    Private Sub UpdateDialog()
        DXComboFunctionType.Enabled = PalTLPCheckVisible.Checked
        DXComboSize.Enabled = PalTLPCheckVisible.Checked
        PalTLPCheckLegend.Enabled = PalTLPCheckVisible.Checked
    End Sub

    ''' <summary>
    ''' Keeps the graph options enabled in step with the check box while the user toggles it.
    ''' </summary>
    Private Sub PalTLPCheckVisible_CheckedChanged(sender As Object, e As EventArgs) Handles PalTLPCheckVisible.CheckedChanged
        UpdateDialog()
    End Sub

End Class
