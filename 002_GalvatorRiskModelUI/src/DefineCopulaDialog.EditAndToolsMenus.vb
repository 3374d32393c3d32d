' Builds the Edit and Tools drop-down menus of the correlation dialog and handles the Edit
' commands. These commands append inputs or empty rows, remove inputs or rows, replace inputs or
' fill empty slots, reorder rows and start a new instance. Both menus are cleared and rebuilt on
' every popup, so labels and enabled states follow the current grid selection, the instance count,
' m_NumDimensions and whether regular distributions or time series are correlated. Handlers read
' the selection, change m_AttachmentInstances, m_NumDimensions or the matrix arrays, then call
' UpdateWindow with a DirtyState so the grids redraw. Row-count changes go through
' ChangeDimensionality and are gated by DimensionalityChangeIsOK.
Option Explicit On
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

Partial Public Class DefineCopulaDialog
    Inherits GalvatorDialog
    Implements IDefineCopulaDialog

    ' This is just for this dialog, this could never be auto or iman
    'View mode


    'Matrix cells in grid

    'Temporarily stored matrix values from grid for help 

    ' Semaphor for whether we are currently a level 1 event that can directly trigger the firing of level 2 events

    'Semaphores for whether or not single line or multiline grid column heads

#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles

#Region "Context Menu"
    ''' <summary>
    ''' Recomputed before every popup rather than built once, because several labels embed the
    ''' selected input or instance name and several enabled flags depend on counts that change while
    ''' the dialog is open.
    ''' </summary>
    Private Sub m_EditMenu_BeforePopup(sender As Object, e As EventArgs) Handles m_EditMenu.BeforePopup
        'Since used by several items
        Dim selectedRowsInGrid As List(Of Integer)
        Dim selectedInputs As List(Of CorrelationAttachmentInput)

        ' Without this clear, each popup would add another full copy of every item to the menu.
        m_EditMenu.Items.Clear()

        'New section for appending inputs/rows
        Dim mAppendSubMenu As DevExpress.Utils.Menu.DXSubMenuItem
        ' The whole Append submenu is disabled when DimensionalityChangeIsOK is false, because
        ' both of its items add rows.
        mAppendSubMenu = DXPopupMenuUtil.AddSubMenu(m_EditMenu, Localizer.SubmenuHeadingText(Me.DXDropDownButtonEdit, "Append", Nothing, Nothing, Nothing), DimensionalityChangeIsOK(), False, Nothing)

        ' Each append item is enabled only while m_NumDimensions is below
        ' MaxNumAttachmentsInInterface for the dialog's correlation method. Once the grid is full,
        ' nothing can be appended.
        DXPopupMenuUtil.AddMenuItem(mAppendSubMenu,
            If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
            Localizer.MenuItemText(Me.DXDropDownButtonEdit, "AppendInputs", Nothing, Nothing, Nothing),
            Localizer.MenuItemText(Me.DXDropDownButtonEdit, "AppendTimeSeries", Nothing, Nothing, Nothing)),
            AddressOf DXMenuItemAppendInputs_Click, (m_NumDimensions < CorrelationDefinition.MaxNumAttachmentsInInterface(m_DialogCorrelationMethod)), False, Nothing, Nothing)
        DXPopupMenuUtil.AddMenuItem(mAppendSubMenu,
            Localizer.MenuItemText(Me.DXDropDownButtonEdit, "AppendRows", Nothing, Nothing, Nothing),
            AddressOf DXMenuItemAppendRows_Click, (m_NumDimensions < CorrelationDefinition.MaxNumAttachmentsInInterface(m_DialogCorrelationMethod)), False, Nothing, Nothing)

        'New section for removing inputs/rows
        Dim mRemoveSubMenu As DevExpress.Utils.Menu.DXSubMenuItem
        mRemoveSubMenu = DXPopupMenuUtil.AddSubMenu(m_EditMenu, Localizer.SubmenuHeadingText(Me.DXDropDownButtonEdit, "Remove", Nothing, Nothing, Nothing), True, False, Nothing)

        Dim removeInputsString As String
        removeInputsString = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                    Localizer.MenuItemText(Me.DXDropDownButtonEdit, "RemoveInputs", Nothing, Nothing, Nothing),
                    Localizer.MenuItemText(Me.DXDropDownButtonEdit, "RemoveTimeSeries", Nothing, Nothing, Nothing))
        ' The remove label starts generic and is refined by the selection. With one input it names
        ' that input's display text; with several it uses the "selected" wording. The item is
        ' enabled only when at least one input is selected.
        selectedInputs = GetSelectedInputs()

        If selectedInputs.Count = 1 Then
            Dim nameOfSelectedInput As String = selectedInputs(0).DisplayText((CType(m_RiskContext, RiskContext)).ExcelApplication, True, False)
            removeInputsString = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                Localizer.MenuItemText(Me.DXDropDownButtonEdit, "RemoveInputX", nameOfSelectedInput, Nothing, Nothing),
                Localizer.MenuItemText(Me.DXDropDownButtonEdit, "RemoveTimeSeriesX", nameOfSelectedInput, Nothing, Nothing))
        ElseIf selectedInputs.Count > 1 Then
            removeInputsString = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                Localizer.MenuItemText(Me.DXDropDownButtonEdit, "RemoveSelectedInputs", Nothing, Nothing, Nothing),
                Localizer.MenuItemText(Me.DXDropDownButtonEdit, "RemoveSelectedTimeSeries", Nothing, Nothing, Nothing))
        End If

        DXPopupMenuUtil.AddMenuItem(mRemoveSubMenu, removeInputsString,
            AddressOf DXMenuItemRemoveInputs_Click, (selectedInputs.Count > 0), False, Nothing, Nothing)

        ' This row selection is used only for labels here: the row-removal wording and, when no
        ' input is selected, the fill-slot wording below.
        selectedRowsInGrid = GetSelectedCorrelationPositions(False, True, False)

        Dim removeRowsString As String
        removeRowsString = If(selectedRowsInGrid.Count = 1, Localizer.MenuItemText(DXDropDownButtonEdit, "RemoveSelectedRow", Nothing, Nothing, Nothing), Localizer.MenuItemText(Me.DXDropDownButtonEdit, "RemoveSelectedRows", Nothing, Nothing, Nothing))

        ' Enabled only above two dimensions and when the row count may change.
        ' DXMenuItemRemoveRows_Click also refuses to leave fewer than two rows.
        DXPopupMenuUtil.AddMenuItem(mRemoveSubMenu, removeRowsString,
            AddressOf DXMenuItemRemoveRows_Click, (m_NumDimensions > 2 And DimensionalityChangeIsOK()), False, Nothing, Nothing)

        ' Selected inputs take precedence and give the replace wording. With no selected input but
        ' one or more selected rows, the item becomes "fill in slot(s)". It is always enabled;
        ' DXMenuItemReplaceInputs_Click returns without action when no row is selected.
        Dim replaceInputsString As String
        replaceInputsString = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                    Localizer.MenuItemText(Me.DXDropDownButtonEdit, "ReplaceInputs", Nothing, Nothing, Nothing),
                    Localizer.MenuItemText(Me.DXDropDownButtonEdit, "ReplaceTimeSeries", Nothing, Nothing, Nothing))
        If selectedInputs.Count > 0 Then
            If selectedInputs.Count = 1 Then
                Dim nameOfSelectedInput As String = selectedInputs(0).DisplayText((CType(m_RiskContext, RiskContext)).ExcelApplication, True, False)
                replaceInputsString = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                    Localizer.MenuItemText(Me.DXDropDownButtonEdit, "ReplaceInputX", nameOfSelectedInput, Nothing, Nothing),
                    Localizer.MenuItemText(Me.DXDropDownButtonEdit, "ReplaceTimeSeriesX", nameOfSelectedInput, Nothing, Nothing))
            ElseIf selectedInputs.Count > 1 Then
                replaceInputsString = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                    Localizer.MenuItemText(Me.DXDropDownButtonEdit, "ReplaceSelectedInputs", Nothing, Nothing, Nothing),
                    Localizer.MenuItemText(Me.DXDropDownButtonEdit, "ReplaceSelectedTimeSeries", Nothing, Nothing, Nothing))
            End If
        ElseIf selectedRowsInGrid.Count = 1 Then
            replaceInputsString = Localizer.MenuItemText(DXDropDownButtonEdit, "FillInSlot", Nothing, Nothing, Nothing)
        ElseIf selectedRowsInGrid.Count > 1 Then
            replaceInputsString = Localizer.MenuItemText(DXDropDownButtonEdit, "FillInSlots", Nothing, Nothing, Nothing)
        End If

        DXPopupMenuUtil.AddMenuItem(m_EditMenu, replaceInputsString, AddressOf DXMenuItemReplaceInputs_Click, True, False, Nothing, Nothing)

        ' Reordering is enabled only when m_AttachmentInstances reports an attachment beyond
        ' position 0.
        DXPopupMenuUtil.AddMenuItem(m_EditMenu, Localizer.MenuItemText(DXDropDownButtonEdit, "ReorderRows", Nothing, Nothing, Nothing),
            AddressOf DXMenuItemReorderInputs_Click, m_AttachmentInstances.HasAttachmentAtBiggerThanSpecifiedPosition(0), False, Nothing, Nothing)

        'New section for adding/removing/renaming instances
        Dim mInstancesSubMenu As DevExpress.Utils.Menu.DXSubMenuItem
        mInstancesSubMenu = DXPopupMenuUtil.AddSubMenu(m_EditMenu, Localizer.SubmenuHeadingText(Me.DXDropDownButtonEdit, "Instances", Nothing, Nothing, Nothing), True, True, Nothing)

        DXPopupMenuUtil.AddMenuItem(mInstancesSubMenu, Localizer.MenuItemText(Me.DXDropDownButtonEdit, "AddSingleInstance", Nothing, Nothing, Nothing),
            AddressOf DXMenuItemAddInstance_Click, True, False, Nothing, Nothing)
        ' Repeated-correlation instances are offered only for regular distributions, not for time
        ' series.
        If m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution Then
            DXPopupMenuUtil.AddMenuItem(mInstancesSubMenu, Localizer.MenuItemText(DXDropDownButtonEdit, "AddRepeatedCorrelation", Nothing, Nothing, Nothing),
                AddressOf DXMenuItemAddMultipleInstances_Click, True, False, Nothing, Nothing)
        End If

        ' An instance with an empty Name is the default instance and gets its own wording.
        ' Otherwise the instance's DisplayName is embedded. With a single instance the generic
        ' label stays and the item is disabled.
        Dim replaceInstanceString As String = Localizer.MenuItemText(DXDropDownButtonEdit, "RenameInstance", Nothing, Nothing, Nothing)
        If (m_AttachmentInstances.Count > 1) Then
            Dim selectedIndex As Integer
            Dim selectedInstance As CorrelationAttachmentInstance = GetSelectedInstance(False, selectedIndex)
            If selectedInstance.Name.Length = 0 Then
                replaceInstanceString = Localizer.MenuItemText(Me.DXDropDownButtonEdit, "RenameDefaultInstance", Nothing, Nothing, Nothing)
            Else
                replaceInstanceString = Localizer.MenuItemText(Me.DXDropDownButtonEdit, "RenameInstanceX", selectedInstance.DisplayName, Nothing, Nothing)
            End If
        End If
        DXPopupMenuUtil.AddMenuItem(mInstancesSubMenu, replaceInstanceString, AddressOf DXButtonMenuItemInstanceRename_Click, (m_AttachmentInstances.Count > 1), True, Nothing, Nothing)

        Dim deleteInstanceString As String = Localizer.MenuItemText(DXDropDownButtonEdit, "DeleteInstance", Nothing, Nothing, Nothing)
        If (m_AttachmentInstances.Count > 1) Then
            ' In instance view, a selection spanning more than one column of GridInstances
            ' switches to the plural delete wording; otherwise the single selected instance
            ' decides the label.
            If m_ActiveView = DialogView.InstanceView AndAlso DGVUtil.IndicesOfColumnsOverlappingSelection(Me.GridInstances).Count > 1 Then
                deleteInstanceString = Localizer.MenuItemText(Me.DXDropDownButtonEdit, "DeleteSelectedInstances", Nothing, Nothing, Nothing)
            Else
                Dim selectedIndex As Integer
                Dim selectedInstance As CorrelationAttachmentInstance = GetSelectedInstance(False, selectedIndex)
                If selectedInstance.Name.Length = 0 Then
                    deleteInstanceString = Localizer.MenuItemText(Me.DXDropDownButtonEdit, "DeleteDefaultInstance", Nothing, Nothing, Nothing)
                Else
                    deleteInstanceString = Localizer.MenuItemText(Me.DXDropDownButtonEdit, "DeleteInstanceX", selectedInstance.DisplayName, Nothing, Nothing)
                End If
            End If
        End If

        ' Rename and delete are both enabled only while more than one instance exists, so the last
        ' instance can never be removed from this menu.
        DXPopupMenuUtil.AddMenuItem(mInstancesSubMenu, deleteInstanceString, AddressOf DXMenuItemInstanceDelete_Click, (m_AttachmentInstances.Count > 1), False, Nothing, Nothing)

        ' In development mode, holding Shift and Ctrl together while opening the menu also calls
        ' ExtractMenuStrings on the Edit button.
        If m_RiskContext.InDevelopmentMode AndAlso (Control.ModifierKeys And Keys.Shift) <> 0 AndAlso (Control.ModifierKeys And Keys.Control) <> 0 Then
            ExtractMenuStrings(Me.DXDropDownButtonEdit, True)
        End If
    End Sub
    Private Sub m_ToolsMenu_BeforePopup(sender As Object, e As EventArgs) Handles m_ToolsMenu.BeforePopup
        ' Rebuilt on every popup, as the Edit menu is, so the weights check follows m_UseWeights.
        m_ToolsMenu.Items.Clear()
        ' The consistency check is added on every popup, whatever the correlation method.
        DXPopupMenuUtil.AddMenuItem(m_ToolsMenu, Localizer.MenuItemText(Me.DXDropDownButtonTools, "CheckMatrixConsistency", Nothing, Nothing, Nothing), AddressOf CheckMatrixConsistency_MenuItemClicked)
        ' Adjustment weights belong to correlation matrices only; the item's CheckedChanged runs UseWeights_MenuItemClicked.
        If m_DialogCorrelationMethod = CorrelationMethod.Matrix Then
            ' The field is reassigned on each popup, so it always refers to the item in the
            ' current menu; the check mark starts from m_UseWeights.
            m_MenuItemUseWeights = DXPopupMenuUtil.AddCheckMenuItem(m_ToolsMenu, Localizer.MenuItemText(Me.DXDropDownButtonTools, "UseWeights", Nothing, Nothing, Nothing), AddressOf UseWeights_MenuItemClicked, m_UseWeights)
        End If
    End Sub
    ''' <summary>
    ''' Appends to the instance currently selected in the dialog. When more than one instance
    ''' exists, the user must first confirm which instance, default or named, will change; Cancel
    ''' ends the handler with nothing changed.
    ''' </summary>
    Private Sub DXMenuItemAppendInputs_Click(sender As Object, e As EventArgs)
        Dim currInstanceAtIndex As Integer
        Dim currInstance As CorrelationAttachmentInstance = GetSelectedInstance(False, currInstanceAtIndex)
        If m_AttachmentInstances.Count > 1 Then
            ' Potentially changing non-default instance
            Dim confirmationQuery As String
            If currInstance.Name = "" Then
                confirmationQuery = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                Localizer.Message("ConfirmAppendInputsToDefaultInstance", Nothing, Nothing, Nothing),
                Localizer.Message("ConfirmAppendTimeSeriesToDefaultInstance", Nothing, Nothing, Nothing))
            Else
                confirmationQuery = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                Localizer.Message("ConfirmAppendInputsToXInstance", currInstance.DisplayName, Nothing, Nothing),
                Localizer.Message("ConfirmAppendTimeSeriesToXInstance", currInstance.DisplayName, Nothing, Nothing))
            End If
            If Not m_RiskContext.DisplayAppOKCancelQuery(confirmationQuery, DisplayAlertsOffQueryAction.ReturnTrue, Nothing) Then Exit Sub
        End If

        Dim maxNewUncorrelatedAttachments As Integer
        ' The upper bound for new inputs is the capacity (NUM_DISPLAY_SAMPLES for copulas, 2000
        ' otherwise) minus the rows already present. For example, a matrix dialog with 10
        ' dimensions allows up to 1990 new inputs.
        maxNewUncorrelatedAttachments = If(m_DialogCorrelationMethod = CorrelationMethod.Copula, NUM_DISPLAY_SAMPLES, 2000) - m_NumDimensions

        Dim maxExistingCorrelatedAttachments As Integer
        maxExistingCorrelatedAttachments = 0
        Dim highestExistingCorrelationPosition As Integer
        highestExistingCorrelationPosition = 0
        ' The start position passed to the prompt is 1 for an empty instance, otherwise one past
        ' the highest occupied position. For example, inputs at positions 1, 2 and 5 give 6.
        ' maxExistingCorrelatedAttachments stays 0 for an empty instance.
        If currInstance.AttachedInputs.Count = 0 Then
            highestExistingCorrelationPosition = 1
        Else
            For Each attInputs As CorrelationAttachmentInput In currInstance.AttachedInputs
                If attInputs.CorrelationPosition > maxExistingCorrelatedAttachments Then
                    maxExistingCorrelatedAttachments = attInputs.CorrelationPosition
                End If
            Next
            ' Need a blank slot for appending to instance, if there are existing inputs there
            highestExistingCorrelationPosition = maxExistingCorrelatedAttachments + 1
        End If
        Dim uncorrelatedInputs As List(Of CorrelationAttachmentInput)
        ' At least one and at most maxNewUncorrelatedAttachments inputs are accepted from the
        ' user's range.
        uncorrelatedInputs = PromptUserForSomeUncorrelatedInputs(m_TypeOfCorrelatedFunctions, If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
            Localizer.Message("SelectRangeWithInputs", Nothing, Nothing, Nothing), Localizer.Message("SelectRangeWithTimeSeries", Nothing, Nothing, Nothing)), 1, maxNewUncorrelatedAttachments, highestExistingCorrelationPosition)

        ' A Nothing result means the prompt was cancelled, so the instance and dimensions are left
        ' untouched.
        If uncorrelatedInputs Is Nothing Then Exit Sub
        currInstance.MergeNewAttachments(uncorrelatedInputs)
        ' The needed row count is the highest existing position plus the new inputs: highest
        ' position 5 with 3 new inputs gives 8. Math.Max keeps the grid from shrinking when other
        ' instances already use more rows; an empty instance with 3 new inputs asks for 3.
        maxExistingCorrelatedAttachments += uncorrelatedInputs.Count
        ChangeDimensionality(Math.Max(m_NumDimensions, maxExistingCorrelatedAttachments))
        ' Reported as a configuration change, not a cell change, because the row count may have
        ' grown.
        UpdateWindow(DirtyState.AttachmentConfigurationChanged)
    End Sub
    ''' <summary>
    ''' Removes the selected inputs after an OK/Cancel confirmation. Rows and the matrix stay as
    ''' they are, so the dirty state is AttachmentCellsChanged rather than a configuration change.
    ''' </summary>
    Private Sub DXMenuItemRemoveInputs_Click(sender As Object, e As EventArgs)
        Dim selectedInputs As List(Of CorrelationAttachmentInput)
        selectedInputs = GetSelectedInputs()
        Dim optionalMessageBoxMessage As String = ""
        ' With nothing selected, the user is only told to select inputs first.
        If selectedInputs.Count = 0 Then
            CType(m_RiskContext, WinFormsProductContext).DisplayFormMessage(Me, If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                Localizer.Message("SelectInputsToRemove", Nothing, Nothing, Nothing),
                Localizer.Message("SelectTimeSeriesToRemove", Nothing, Nothing, Nothing)), Nothing)
            Exit Sub
        End If
        If selectedInputs.Count = 1 Then
            Dim nameOfSelectedInput As String = selectedInputs(0).DisplayText((CType(m_RiskContext, RiskContext)).ExcelApplication, True, False)
            optionalMessageBoxMessage = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                Localizer.Message("ConfirmRemoveInputX", nameOfSelectedInput, Nothing, Nothing),
                Localizer.Message("ConfirmRemoveTimeSeriesX", nameOfSelectedInput, Nothing, Nothing))
        Else
            ' The count is formatted with "N0", which adds group separators for large selections.
            Dim numInputs As String = selectedInputs.Count.ToString("N0")
            optionalMessageBoxMessage = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                Localizer.Message("ConfirmRemoveXInputs", numInputs, Nothing, Nothing),
                Localizer.Message("ConfirmRemoveXTimeSeries", numInputs, Nothing, Nothing))
        End If

        If (CType(m_RiskContext, WinFormsProductContext)).DisplayFormOKCancelQuery(Me, optionalMessageBoxMessage, Nothing, Nothing) Then
            Dim currFunc As CorrelationAttachmentInput
            For Each currFunc In selectedInputs
                ' Each input is removed from its own Instance, so a selection spanning several
                ' instances is handled correctly.
                currFunc.Instance.AttachedInputs.Remove(currFunc)
            Next
            UpdateWindow(DirtyState.AttachmentCellsChanged)
        End If
    End Sub
    ''' <summary>
    ''' Adds empty rows after asking how many. The menu disables this item when dimensionality
    ''' cannot change, so the exception covers calls that bypass that check.
    ''' </summary>
    Private Sub DXMenuItemAppendRows_Click(sender As Object, e As EventArgs)
        If Not DimensionalityChangeIsOK() Then Throw New PalException(Localizer.Message("CannotAppendRowsForCopula", Nothing, Nothing, Nothing))
        Dim numRowsToAdd As Integer
' Jump target for re-prompting: every invalid entry shows an error and returns here until a valid
' number is entered or the prompt is left empty.
GetNumRowsToAdd:
        Dim promptResult As String
        promptResult = CType(m_RiskContext, WinFormsProductContext).DisplayFormInputBox(Me, Localizer.Message("SpecifyNumberOfRowsToAdd", Nothing, Nothing, Nothing), "1", Nothing)
        ' An empty answer, including cancelling the input box, ends the handler with no change.
        If promptResult = "" Then Exit Sub
        Dim maxAttachments As Integer
        ' The remaining capacity is the interface maximum minus the current rows. For example, a
        ' maximum of 100 with 98 rows allows at most 2 more.
        maxAttachments = CorrelationDefinition.MaxNumAttachmentsInInterface(m_DialogCorrelationMethod) - m_NumDimensions
        If Integer.TryParse(promptResult, numRowsToAdd) Then
            If numRowsToAdd < 1 Then
                CType(m_RiskContext, WinFormsProductContext).DisplayFormError(Me, Localizer.Message("EnterPositiveNumber", Nothing, Nothing, Nothing), Nothing, Nothing, Nothing, -1)
                GoTo GetNumRowsToAdd
            End If
            If numRowsToAdd > maxAttachments Then
                ' The message shows the total maximum, not the remaining room, because the limit
                ' is on the total row count.
                CType(m_RiskContext, WinFormsProductContext).DisplayFormError(Me, Localizer.Message("TotalRowsCannotExceedX", CorrelationDefinition.MaxNumAttachmentsInInterface(m_DialogCorrelationMethod).ToString("N0"), Nothing, Nothing), Nothing, Nothing, Nothing, -1)
                GoTo GetNumRowsToAdd
            End If
        Else
            CType(m_RiskContext, WinFormsProductContext).DisplayFormError(Me, Localizer.Message("InvalidNumberOfRows", Nothing, Nothing, Nothing), Nothing, Nothing, Nothing, -1)
            GoTo GetNumRowsToAdd
        End If
        ChangeDimensionality(m_NumDimensions + numRowsToAdd)
        UpdateWindow(DirtyState.AttachmentConfigurationChanged)
    End Sub
    ''' <summary>
    ''' Removes the selected row positions from every instance, from the correlation matrix and,
    ''' when weights are used, from the weight matrix, then shrinks m_NumDimensions by the number
    ''' removed.
    ''' </summary>
    Private Sub DXMenuItemRemoveRows_Click(sender As Object, e As EventArgs)
        Dim selectedRows As List(Of Integer) = GetSelectedCorrelationPositions(True, False, False)

        If selectedRows.Count < 1 Then
            CType(m_RiskContext, WinFormsProductContext).DisplayFormMessage(Me, Localizer.Message("SelectRowsToRemove", Nothing, Nothing, Nothing), Nothing)
            Exit Sub
        End If
        ' At least two rows must remain. For example, with 5 dimensions at most 3 rows may be
        ' selected.
        If selectedRows.Count > (m_NumDimensions - 2) Then
            CType(m_RiskContext, WinFormsProductContext).DisplayFormMessage(Me, Localizer.Message("TooManyRowsSelected", Nothing, Nothing, Nothing), Nothing)
            Exit Sub
        End If
        Dim strOptionalCautionMsg As String
        strOptionalCautionMsg = If(selectedRows.Count = 1, Localizer.Message("ConfirmRemoveSelectedRow", Nothing, Nothing, Nothing), Localizer.Message("ConfirmRemoveSelectedRows", Nothing, Nothing, Nothing))

        If (CType(m_RiskContext, WinFormsProductContext)).DisplayFormOKCancelQuery(Me, strOptionalCautionMsg, Nothing, Nothing) Then
            'remove
            selectedRows.Sort()
            Dim currInstance As CorrelationAttachmentInstance
            For Each currInstance In m_AttachmentInstances
                ' Each instance works on its own copy of the sorted positions, because the copy is
                ' consumed. Removing a position shifts later ones down by one. For example,
                ' selecting 2 and 4 removes 2, then 4 becomes 3, and removing 3 takes the row that
                ' was originally 4.
                Dim shiftedDownSelectedPositions As List(Of Integer) = selectedRows.ToList()
                While shiftedDownSelectedPositions.Count > 0
                    currInstance.RemovePosition(shiftedDownSelectedPositions(0))
                    shiftedDownSelectedPositions.RemoveAt(0)
                    'Now must adjust the rest since two rows just got swapped
                    'NOTE:  This does assume that selectedRows was normalized, being sorted in ascending order (which it is)
                    shiftedDownSelectedPositions = shiftedDownSelectedPositions.Select(Function(x) (x - 1)).ToList()
                    shiftedDownSelectedPositions.Sort()
                End While
            Next


            ' Matrix indices are zero-based while correlation positions start at 1, hence x - 1.
            ' All selected positions are passed together in their original numbering, so no
            ' shifting is applied here.
            m_MatrixValues = RemovePositionsFromMatrix(m_MatrixValues, selectedRows.Select(Function(x) (x - 1)))
            If (m_UseWeights) Then
                m_AdjustmentWeightValues = RemovePositionsFromMatrix(m_AdjustmentWeightValues, selectedRows.Select(Function(x) (x - 1)))
            End If

            ' The count is reduced directly instead of through ChangeDimensionality, because the
            ' matrices were already trimmed above; the grid headers are then rebuilt for the new
            ' count.
            m_NumDimensions -= selectedRows.Count
            UpdateGridHeaders()

            ' m_PreventEvents is raised only for this reassignment of the copula type selection
            ' and lowered right after it.
            m_PreventEvents = True
            ComboCopulaType_SelectedItem = m_CopulaType
            m_PreventEvents = False

            UpdateWindow(DirtyState.AttachmentConfigurationChanged)
        End If
    End Sub
    ''' <summary>
    ''' Replaces the selected inputs, or fills the selected empty slots, with exactly as many inputs
    ''' as were selected. The new inputs are picked from a range after confirmation.
    ''' </summary>
    Private Sub DXMenuItemReplaceInputs_Click(sender As Object, e As EventArgs)
        Dim selectedInputs As List(Of CorrelationAttachmentInput) = GetSelectedInputs()
        Dim selectedRows As List(Of Integer) = GetSelectedCorrelationPositions(False, True, False)

        ' With no selected row there is nothing to replace or fill. This also guarantees that
        ' selectedRows.Min below has an element.
        If selectedRows.Count = 0 Then Exit Sub

        Dim strOptionalCautionMsg As String = ""
        If selectedInputs.Count > 0 Then
            If selectedInputs.Count = 1 Then
                Dim inputName As String = selectedInputs(0).DisplayText((CType(m_RiskContext, RiskContext)).ExcelApplication, True, False)
                strOptionalCautionMsg = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                Localizer.Message("ConfirmReplaceInput", inputName, Nothing, Nothing),
                Localizer.Message("ConfirmReplaceTimeSeries", inputName, Nothing, Nothing))
            ElseIf selectedInputs.Count > 1 Then
                Dim numInputs As String = selectedInputs.Count.ToString("N0")
                strOptionalCautionMsg = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                Localizer.Message("ConfirmReplaceXSelectedInputs", numInputs, Nothing, Nothing),
                Localizer.Message("ConfirmReplaceXSelectedTimeSeries", numInputs, Nothing, Nothing))
            End If
        ElseIf selectedRows.Count = 1 Then
            strOptionalCautionMsg = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                Localizer.Message("ConfirmFillSlotWithInput", Nothing, Nothing, Nothing),
                Localizer.Message("ConfirmFillSlotWithTimeSeries", Nothing, Nothing, Nothing))
        ElseIf selectedRows.Count > 1 Then
            Dim numRows As String = selectedRows.Count.ToString("N0")
            strOptionalCautionMsg = If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                Localizer.Message("ConfirmFillXSlotsWithInputs", numRows, Nothing, Nothing),
                Localizer.Message("ConfirmFillXSlotsWithTimeSeries", numRows, Nothing, Nothing))
        End If

        If (CType(m_RiskContext, WinFormsProductContext)).DisplayFormOKCancelQuery(Me, strOptionalCautionMsg, Nothing, Nothing) Then
            ' Minimum and maximum passed to the prompt are the same number, so the user's range
            ' must hold exactly that many inputs. For example, inputs at positions 3 and 6 require
            ' 2 inputs, and the lowest of those positions, 3, is passed as the start position.
            Dim numNewUncorrelatedAttachments As Integer = If(selectedInputs.Count > 0, selectedInputs.Count, selectedRows.Count)
            Dim highestExistingCorrelationPosition As Integer = If(selectedInputs.Count <= 0, selectedRows.Min(), selectedInputs.Min(Function(x) x.CorrelationPosition))

            Dim uncorrelatedInputs As List(Of CorrelationAttachmentInput)
            ' For time series the "X" wording is used even when only one is needed; only regular
            ' inputs have a singular message.
            uncorrelatedInputs = PromptUserForSomeUncorrelatedInputs(m_TypeOfCorrelatedFunctions, If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                If(numNewUncorrelatedAttachments = 1, Localizer.Message("SelectRangeWithOneInput", Nothing, Nothing, Nothing), Localizer.Message("SelectRangeWithXInputs", numNewUncorrelatedAttachments.ToString("N0"), Nothing, Nothing)),
                Localizer.Message("SelectRangeWithXTimeSeries", numNewUncorrelatedAttachments.ToString("N0"), Nothing, Nothing)),
                numNewUncorrelatedAttachments, numNewUncorrelatedAttachments, highestExistingCorrelationPosition)

            If uncorrelatedInputs IsNot Nothing Then
                Dim selectIdx As Integer
                ' Each input is removed from its own instance. The merge goes to the instance of the
                ' replaced inputs, or to the currently selected instance when slots are filled.
                Dim selected As CorrelationAttachmentInstance = If(selectedInputs.Count > 0, selectedInputs(0).Instance, GetSelectedInstance(False, selectIdx))

                ' The old inputs are removed before the merge, so the new inputs can take their
                ' positions.
                If selectedInputs.Count > 0 Then
                    Dim currInput As CorrelationAttachmentInput
                    For Each currInput In selectedInputs
                        currInput.Instance.AttachedInputs.Remove(currInput)
                    Next
                End If
                selected.MergeNewAttachments(uncorrelatedInputs)
                ' The row count is unchanged by a one-for-one replacement, so only a cell change
                ' is reported.
                UpdateWindow(DirtyState.AttachmentCellsChanged)
            End If
        End If
    End Sub
    Private Sub DXMenuItemReorderInputs_Click(sender As Object, e As EventArgs)
        ' The reorder dialog is given the current single-line grid headers as the list of items to
        ' arrange.
        Dim iGetOrderOfInputsDialog As IReorderItemsDialog = (CType(m_RiskContext, WinFormsProductContext)).CreateDialogForReorderingItems(
            m_GridHeaders_SingleLine.ToList(),
            If(m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.RegularDistribution,
                Localizer.MiscText("CaptionOfReorderDialog_Inputs", Nothing, Nothing, Nothing),
                Localizer.MiscText("CaptionOfReorderDialog_TimeSeries", Nothing, Nothing, Nothing)),
            Me, Nothing)
        Dim newOrderOfAttachments As List(Of Integer) = Nothing
        ' The new order comes back through the DisplayDialog argument and is applied only when the
        ' dialog returns True.
        If iGetOrderOfInputsDialog.DisplayDialog(newOrderOfAttachments) Then
            ReorderBasedOnNewOrder(newOrderOfAttachments)
        End If
    End Sub
    ''' <summary>
    ''' Asks for a name for the new instance, rejects names already in use, and raises
    ''' DisplayCopulaOptionsDialog with a sample count. The instance itself is not created in this
    ''' handler.
    ''' </summary>
    Private Sub DXMenuItemAddInstance_Click(sender As Object, e As EventArgs)
        ' The name is kept in a field rather than a local; an empty input leaves it empty and ends
        ' the handler with no change.
        m_NameOfNewInstance = ""

        m_NameOfNewInstance = CType(m_RiskContext, WinFormsProductContext).DisplayFormInputBox(Me, Localizer.Message("SpecifyNewInstanceName", Nothing, Nothing, Nothing), "", Nothing)

        If m_NameOfNewInstance <> "" Then
            ' The name is converted to its instance-name formula form first, so the duplicate
            ' check compares converted names.
            m_NameOfNewInstance = CorrelationDefinition.StringToInstanceNameFormula(m_NameOfNewInstance)
            If m_AttachmentInstances.HasItem(m_NameOfNewInstance) Then
                CType(m_RiskContext, WinFormsProductContext).DisplayFormError(Me, Localizer.Message("NameAlreadyInUse", Nothing, Nothing, Nothing), Nothing, Nothing, Nothing, -1)
                Exit Sub
            End If

            ' The sample count follows the same rule as the append capacity: NUM_DISPLAY_SAMPLES
            ' for copulas, 2000 otherwise. When the row count cannot change, it is pinned to the
            ' current m_NumDimensions.
            Dim optimalSamples As Integer = If(m_DialogCorrelationMethod = CorrelationMethod.Copula, NUM_DISPLAY_SAMPLES, 2000)
            If Not DimensionalityChangeIsOK() Then optimalSamples = m_NumDimensions
            RaiseEvent DisplayCopulaOptionsDialog(m_AttachmentInstances, optimalSamples)

        End If
    End Sub

#End Region

End Class
