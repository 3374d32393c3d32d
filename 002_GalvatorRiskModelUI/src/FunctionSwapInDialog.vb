' Runs the dialog that picks which changes to preview when functions are swapped in, and passes
' saved defaults to and from the caller. The constructor localizes the controls, maps the radio
' items to FunctionSwapPreviewChanges values and builds the defaults drop-down menu.
' SetDialogState and GetDialogState carry the choice between FunctionSwapInSettings and the radio
' group's selected index. The two defaults menu items only raise events; whatever handles them
' applies or stores the settings.
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Localization

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI


Partial Public Class FunctionSwapInDialog
    Inherits GalvatorDialog
    Implements IFunctionSwapInDialog

    Public Event SetAsDefaults() Implements IFunctionSwapInDialog.SetAsDefaults
    Public Event ResetToDefaults() Implements IFunctionSwapInDialog.ResetToDefaults

    Public Sub New(p_Context As RiskContext)
        MyBase.New(p_Context)
        ' This call is required by the designer.
        InitializeComponent()

        _Context = p_Context


        DXLabelPrompt.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical

        ' Items are assigned in the same order as the keys passed to SetRadioButtonItems below.
        ' SetDialogState and GetDialogState use the selected index as the enum value, so item
        ' positions must match the enum's numeric values.
        With DXRadioGroupSwapPreviewChanges
            .Properties.Items(0).Value = FunctionSwapPreviewChanges.All
            .Properties.Items(1).Value = FunctionSwapPreviewChanges.ModifiedFormulasAndStaticValues
            .Properties.Items(2).Value = FunctionSwapPreviewChanges.ModifiedFormulas
            .Properties.Items(3).Value = FunctionSwapPreviewChanges.None
        End With

        Dim l_DXMenu As New DXPopupMenu
        ' DXPopupMenu is a DXSubMenuItem, so the cast exposes Items for building the menu.
        With CType(l_DXMenu, DXSubMenuItem)
            .Items.Clear()
            .Items.Add(New DXMenuItem(Context.CommonString(CommonString.SetAsDefaults), AddressOf DXMenuItemSetDefaults_Click))
            .Items.Add(New DXMenuItem(Context.CommonString(CommonString.ResetToDefaults), AddressOf DXMenuItemResetDefaults_Click))
        End With

        InitializeStandardDropDownButton(DXDropDownButtonDefaults, StandardDropDownButton.Settings, l_DXMenu)

        Text = Localizer.WindowCaption()

        Localizer.SetControlText(DXLabelPrompt)
        Localizer.SetControlText(PalGroupSwapPreviewChanges)

        Localizer.SetRadioButtonItems(DXRadioGroupSwapPreviewChanges, {"All",
                                                   "ModifiedFormulasAndStaticValues",
                                                   "ModifiedFormulas",
                                                   "None"})

    End Sub

    Public ReadOnly Property Context As RiskContext
        Get
            Return _Context
        End Get
    End Property
    Private _Context As RiskContext

    Public Sub SetDialogState(p_Settings As FunctionSwapInSettings) Implements IFunctionSwapInDialog.SetDialogState
        ' The enum is used directly as an index, so a PreviewChanges value with no matching radio
        ' item would select nothing.
        DXRadioGroupSwapPreviewChanges.SelectedIndex = p_Settings.PreviewChanges
    End Sub

    Public Sub GetDialogState(ByRef p_Settings As FunctionSwapInSettings) Implements IFunctionSwapInDialog.GetDialogState
        p_Settings.PreviewChanges = CType(DXRadioGroupSwapPreviewChanges.SelectedIndex, FunctionSwapPreviewChanges)
    End Sub


    Private Function Validate() As Boolean
        Return True
    End Function

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Context.DisplayHelp(HelpContext.SwapPluggingInData)
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' A failed validation sets the result to None, which keeps the dialog open instead of
        ' closing with OK.
        DialogResult = If(Validate(), DialogResult.OK, System.Windows.Forms.DialogResult.None)
    End Sub

    Private Sub DXMenuItemSetDefaults_Click(sender As Object, e As EventArgs)

        ' Defaults are only published when the current state validates; resetting below needs no
        ' check.
        If Validate() Then
            RaiseEvent SetAsDefaults()
        End If

    End Sub

    Private Sub DXMenuItemResetDefaults_Click(sender As Object, e As EventArgs)

        RaiseEvent ResetToDefaults()

    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' The prompt label grows vertically with its localized text. The form height is adjusted
        ' by the gap between the panel's preferred and actual height, so the form can grow or
        ' shrink, e.g. preferred 180 and actual 150 adds 30.
        Dim l_DeltaHeight As Integer = DXPanelMain.PreferredSize.Height - DXPanelMain.Height
        Height += l_DeltaHeight
    End Sub
End Class
