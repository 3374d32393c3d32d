Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

''' <summary>
''' Defines the distributions in a cell's formula. The formula bar selects the part to edit; a distribution is chosen in
''' the selector, then edited in the distribution panel beside its graph. The controller keeps the formula and sets the
''' Configuration, which UpdateDialogState shows.
''' </summary>
Public Class DefineDistributionDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IDefineDistributionDialog

    ''' <summary>
    ''' Assigned in the constructor but not read by any member shown here.
    ''' </summary>
    Private m_Context As RiskContext
    ''' <summary>
    ''' Created once and never replaced. The controller reads it through Configuration, sets its
    ''' fields, then calls UpdateDialogState to show them.
    ''' </summary>
    Private m_Configuration As New DefineDistributionDialogConfiguration()
    ''' <summary>
    ''' True while the dialog itself changes the formula text, the selection or the combo boxes. The
    ''' handlers below check it so they don't raise events back to the controller for changes it
    ''' made.
    ''' </summary>
    Private m_Updating As Boolean
    ''' <summary>
    ''' The order here is the order of DXComboDisplayFormat's items. Item i stands for element i,
    ''' and DXComboDisplayFormat_SelectedIndexChanged maps the index straight back into this array,
    ''' so reordering it keeps the two in step.
    ''' </summary>
    Private Shared ReadOnly s_DisplayFormats As DistDisplayFormat() = {DistDisplayFormat.Automatic, DistDisplayFormat.Density, DistDisplayFormat.RelativeFrequency,
                                                                      DistDisplayFormat.DiscreteProbability, DistDisplayFormat.CumulativeAscending, DistDisplayFormat.CumulativeDescending}
    ''' <summary>
    ''' Every DistSecondaryAxisOverlay value, in Enum.GetValues order. DXComboCumulativeOverlay item
    ''' i stands for element i, both when the items are added and when a selection is mapped back.
    ''' </summary>
    Private Shared ReadOnly s_Overlays As DistSecondaryAxisOverlay() = CType([Enum].GetValues(GetType(DistSecondaryAxisOverlay)), DistSecondaryAxisOverlay())

    Public Event StartFreeEditing() Implements IDefineDistributionDialog.StartFreeEditing
    Public Event CancelFreeEditing() Implements IDefineDistributionDialog.CancelFreeEditing
    Public Event CommitFreeEditing(ByVal p_FunctionText As String) Implements IDefineDistributionDialog.CommitFreeEditing
    Public Event ReplaceFormulaSelection() Implements IDefineDistributionDialog.ReplaceFormulaSelection
    Public Event AppendDistribution() Implements IDefineDistributionDialog.AppendDistribution
    Public Event RemoveSelectedDistribution() Implements IDefineDistributionDialog.RemoveSelectedDistribution
    Public Event FormulaSelectionChanged(ByVal p_SelectedText As TextSegment) Implements IDefineDistributionDialog.FormulaSelectionChanged
    Public Event DistributionSelected(ByVal p_DistFunctionName As String) Implements IDefineDistributionDialog.DistributionSelected
    Public Event DisplayGraphFormattingOptions() Implements IDefineDistributionDialog.DisplayGraphFormattingOptions
    Public Event ResetSettingsToDefaults() Implements IDefineDistributionDialog.ResetSettingsToDefaults
    Public Event AddOverlay() Implements IDefineDistributionDialog.AddOverlay
    Public Event ClearOverlays() Implements IDefineDistributionDialog.ClearOverlays
    Public Event DistributionDisplayFormatSelected(ByVal p_DistributionDisplayFormat As DistDisplayFormat) Implements IDefineDistributionDialog.DistributionDisplayFormatSelected
    Public Event DistributionCumulativeOverlaySelected(ByVal p_Option As DistSecondaryAxisOverlay) Implements IDefineDistributionDialog.DistributionCumulativeOverlaySelected
    Public Event AddInputToLibrary() Implements IDefineDistributionDialog.AddInputToLibrary
    ''' <summary>
    ''' Handlers set the ByRef flag to False to keep the dialog open after OK.
    ''' </summary>
    Public Event HandleDialogOK(ByRef p_ActuallyCloseWindow As Boolean) Implements IDefineDistributionDialog.HandleDialogOK
    Public Event WrapWithMakeInput() Implements IDefineDistributionDialog.WrapWithMakeInput

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        InitializeComponent()
        ' The selector only offers univariate distributions.
        PalDistSelector.Initialize(p_Context, PalDistributionSelector.DisplayMode.UnivariateDistributions)
        PalDistPanel.Initialize(p_Context, BarManagerMain)
        ' Raised while the combos are filled and their first items selected, so their
        ' SelectedIndexChanged handlers don't send a display-format or overlay choice during
        ' construction.
        m_Updating = True
        For Each l_Format In s_DisplayFormats
            DXComboDisplayFormat.Properties.Items.Add(p_Context.EnumString(l_Format))
        Next
        For Each l_Overlay In s_Overlays
            DXComboCumulativeOverlay.Properties.Items.Add(p_Context.EnumString(l_Overlay))
        Next
        ' Index 0 is Automatic for the display format and the first enum value for the overlay.
        DXComboDisplayFormat.SelectedIndex = 0
        DXComboCumulativeOverlay.SelectedIndex = 0
        m_Updating = False
    End Sub

    Public ReadOnly Property Configuration As DefineDistributionDialogConfiguration Implements IDefineDistributionDialog.Configuration
        Get
            Return m_Configuration
        End Get
    End Property

    Public Property FormulaText As String Implements IDefineDistributionDialog.FormulaText
        Get
            Return DXTextFormula.Text
        End Get
        Set(value As String)
            ' The change is bracketed by m_Updating like the other setters, so handlers that check
            ' the flag ignore it.
            m_Updating = True
            DXTextFormula.Text = value
            m_Updating = False
        End Set
    End Property

    Public Property FormulaHighlightedSegment As TextSegment Implements IDefineDistributionDialog.FormulaHighlightedSegment
        Get
            ' Built from the editor's current caret selection, so a plain caret gives a
            ' zero-length segment at its position.
            Return New TextSegment(DXTextFormula.SelectionStart, DXTextFormula.SelectionLength)
        End Get
        Set(value As TextSegment)
            m_Updating = True
            ' Start is clamped to 0..Text.Length and length to 0..(Text.Length - start). With a
            ' 10-character formula, Start 12 and Length 5 give start 10 and length 0, a caret at
            ' the end. Start -3 and Length 4 give start 0 and length 4.
            Dim l_Start = Math.Min(Math.Max(0, value.Start), DXTextFormula.Text.Length)
            DXTextFormula.Select(l_Start, Math.Min(Math.Max(0, value.Length), DXTextFormula.Text.Length - l_Start))
            m_Updating = False
        End Set
    End Property

    Public ReadOnly Property GraphControl As DT.Graphing.GraphControl Implements IDefineDistributionDialog.GraphControl
        Get
            Return PalGraphControl
        End Get
    End Property

    Public ReadOnly Property DistributionPanel As IDistributionPanel Implements IDefineDistributionDialog.DistributionPanel
        Get
            Return PalDistPanel
        End Get
    End Property

    Public ReadOnly Property DistributionSelector As IPalDistributionSelector Implements IDefineDistributionDialog.DistributionSelector
        Get
            Return PalDistSelector
        End Get
    End Property

    ''' <summary>Shows the mode and the enabled actions the controller put in the Configuration.</summary>
    Public Sub UpdateDialogState() Implements IDefineDistributionDialog.UpdateDialogState
        With m_Configuration
            ' Free edit is the only mode in which the formula can be typed into, and then only
            ' when the cell isn't read-only.
            Dim l_FreeEdit = (.UIMode = DefineDistributionDialogConfiguration.InterfaceMode.FreeEdit)
            Dim l_Editable = Not .IsReadOnly
            ' The caption names the cell when the Configuration carries a location.
            Text = If(String.IsNullOrEmpty(.Location), Localizer.Message("Caption"), Localizer.Message("CaptionForCell", .Location))
            DXTextFormula.Properties.ReadOnly = Not (l_FreeEdit AndAlso l_Editable)
            ' The Edit button and the Commit/Cancel pair are never visible together.
            DXButtonEditFormula.Visible = Not l_FreeEdit
            DXButtonEditFormula.Enabled = l_Editable
            DXButtonCommitEdit.Visible = l_FreeEdit
            DXButtonCancelEdit.Visible = l_FreeEdit
            ' Each formula-changing action needs both an editable cell and the controller's flag
            ' for that action.
            DXButtonReplace.Enabled = l_Editable AndAlso .ReplaceFormulaSelectionEnabled
            DXButtonAppend.Enabled = l_Editable AndAlso .AppendDistributionEnabled
            DXButtonRemove.Enabled = l_Editable AndAlso .RemoveSelectedDistributionEnabled
            ' Make Input is gated by the same flag as Remove, so both follow whether a
            ' distribution is selected for removal.
            DXButtonMakeInput.Enabled = l_Editable AndAlso .RemoveSelectedDistributionEnabled
            ' The overlay buttons ignore IsReadOnly, because they change only the graph, not the
            ' formula.
            DXButtonAddOverlay.Enabled = .AddOverlayEnabled
            DXButtonClearOverlays.Enabled = .ClearOverlaysEnabled
            ' The selector and the edit area take turns: only one of them is visible at a time.
            PalDistSelector.Visible = (.UIMode = DefineDistributionDialogConfiguration.InterfaceMode.FunctionSelector)
            SplitEdit.Visible = Not PalDistSelector.Visible
            PalTLPLabelNote.Visible = .CellContainsUnlicensedDistributionFunction OrElse .IsReadOnly
            ' When the cell is both unlicensed and read-only, the unlicensed message is the one
            ' shown.
            PalTLPLabelNote.Text = Localizer.Message(If(.CellContainsUnlicensedDistributionFunction, "UnlicensedFunctionInCell", "CellIsReadOnly"))
            ' A free edit must be applied or undone before the dialog can close.
            OKButtonEnabled = Not l_FreeEdit
        End With
    End Sub

    Public Sub SetFocusToDistSelector() Implements IDefineDistributionDialog.SetFocusToDistSelector
        PalDistSelector.Focus()
    End Sub

    ''' <summary>The controller writes the formula; the window closes only when it says so.</summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' Starts as True, so with no handler attached the dialog closes. A handler that clears it
        ' leaves DialogResult at None, which keeps the form open.
        Dim l_Close As Boolean = True
        RaiseEvent HandleDialogOK(l_Close)
        DialogResult = If(l_Close, DialogResult.OK, DialogResult.None)
    End Sub

    Private Sub DXTextFormula_SelectionMoved(sender As Object, e As EventArgs) Handles DXTextFormula.MouseUp, DXTextFormula.KeyUp
        ' Selection changes are reported only on mouse or key release, never during programmatic
        ' updates and never in free-edit mode, where the text being typed isn't the controller's
        ' formula.
        If Not m_Updating AndAlso m_Configuration.UIMode <> DefineDistributionDialogConfiguration.InterfaceMode.FreeEdit Then RaiseEvent FormulaSelectionChanged(FormulaHighlightedSegment)
    End Sub

    Private Sub DXButtonEditFormula_Click(sender As Object, e As EventArgs) Handles DXButtonEditFormula.Click
        RaiseEvent StartFreeEditing()
    End Sub

    Private Sub DXButtonCommitEdit_Click(sender As Object, e As EventArgs) Handles DXButtonCommitEdit.Click
        RaiseEvent CommitFreeEditing(DXTextFormula.Text)
    End Sub

    Private Sub DXButtonCancelEdit_Click(sender As Object, e As EventArgs) Handles DXButtonCancelEdit.Click
        RaiseEvent CancelFreeEditing()
    End Sub

    ''' <summary>Replacing puts the distribution chosen in the selector over the selected part of the formula.</summary>
    Private Sub DXButtonReplace_Click(sender As Object, e As EventArgs) Handles DXButtonReplace.Click
        ' With the selector showing and a distribution chosen, the choice is sent by name.
        ' Otherwise, including an empty selector choice, the controller is asked to replace the
        ' formula selection itself.
        If PalDistSelector.Visible AndAlso Not String.IsNullOrEmpty(PalDistSelector.SelectedDistribution) Then
            RaiseEvent DistributionSelected(PalDistSelector.SelectedDistribution)
        Else
            RaiseEvent ReplaceFormulaSelection()
        End If
    End Sub

    Private Sub DXButtonAppend_Click(sender As Object, e As EventArgs) Handles DXButtonAppend.Click
        RaiseEvent AppendDistribution()
    End Sub

    Private Sub DXButtonRemove_Click(sender As Object, e As EventArgs) Handles DXButtonRemove.Click
        RaiseEvent RemoveSelectedDistribution()
    End Sub

    Private Sub DXButtonMakeInput_Click(sender As Object, e As EventArgs) Handles DXButtonMakeInput.Click
        RaiseEvent WrapWithMakeInput()
    End Sub

    Private Sub DXButtonAddOverlay_Click(sender As Object, e As EventArgs) Handles DXButtonAddOverlay.Click
        RaiseEvent AddOverlay()
    End Sub

    Private Sub DXButtonClearOverlays_Click(sender As Object, e As EventArgs) Handles DXButtonClearOverlays.Click
        RaiseEvent ClearOverlays()
    End Sub

    Private Sub DXButtonGraphOptions_Click(sender As Object, e As EventArgs) Handles DXButtonGraphOptions.Click
        RaiseEvent DisplayGraphFormattingOptions()
    End Sub

    Private Sub DXButtonResetGraph_Click(sender As Object, e As EventArgs) Handles DXButtonResetGraph.Click
        RaiseEvent ResetSettingsToDefaults()
    End Sub

    Private Sub DXButtonAddToLibrary_Click(sender As Object, e As EventArgs) Handles DXButtonAddToLibrary.Click
        RaiseEvent AddInputToLibrary()
    End Sub

    Private Sub DXComboDisplayFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboDisplayFormat.SelectedIndexChanged
        ' SelectedIndex is -1 when nothing is chosen; the guard keeps that out of the array
        ' lookup.
        If Not m_Updating AndAlso DXComboDisplayFormat.SelectedIndex >= 0 Then RaiseEvent DistributionDisplayFormatSelected(s_DisplayFormats(DXComboDisplayFormat.SelectedIndex))
    End Sub

    Private Sub DXComboCumulativeOverlay_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboCumulativeOverlay.SelectedIndexChanged
        ' Same index mapping and -1 guard as the display-format combo, against s_Overlays.
        If Not m_Updating AndAlso DXComboCumulativeOverlay.SelectedIndex >= 0 Then RaiseEvent DistributionCumulativeOverlaySelected(s_Overlays(DXComboCumulativeOverlay.SelectedIndex))
    End Sub

End Class
