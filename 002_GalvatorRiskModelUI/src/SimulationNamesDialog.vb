' Lets the user edit a list of simulation names in a grid bound to a BindingList, keeping at least
' the number of simulations already specified and at most 1000 names. SetDialogState loads that
' minimum and the list, then builds the grid; GetDialogState copies the names back into the
' settings. Names change through the context menu, the Delete and Backspace keys, or an Excel
' range pasted through the DisplayExcelRangeSelector event, whose callback feeds LoadExcelRange.
' Most paths that change the row count end in UpdateEditOptions, which recomputes the add and
' remove flags. On OK, Validate rejects a bad count and trims trailing blank names.
Imports System.ComponentModel
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Public Class SimulationNamesDialog
    Inherits GalvatorDialog
    Implements ISimulationNamesDialog

    ''' <summary>
    ''' Construct the dialog by calling its InitializeComponent routine
    ''' </summary>
    ''' <param name="p_Context">Risk context</param>
    Public Sub New(ByVal p_Context As RiskContext)

        MyBase.New(p_Context)

        ' NOTE: The Form.InitializeComponent call must appear AFTER any current culture is set
        '   This ensures that the window caption and control texts get translated properly at runtime
        Call Me.InitializeComponent()

        ' Created once here; the readonly field supplies the column definitions that
        ' SetDialogState passes to the grid.
        Me.m_DialogConfiguration = New SimulationNamesDialogConfiguration()

        Me.Localizer.SetWindowCaption() 'Sets the window caption from 'Text'
        Me.Localizer.SetControlText(Me.DXButtonCopyFromRange)

    End Sub

    ''' <summary>
    ''' Get Context with correct Type to avoid explicit casting
    ''' </summary>
    Public Shadows ReadOnly Property Context As RiskContext
        Get
            ' The cast cannot fail for this dialog because the constructor only accepts a
            ' RiskContext.
            Return DirectCast(MyBase.Context, RiskContext)
        End Get
    End Property

#Region "ISimulationNamesDialog Implementation"

    Public ReadOnly Property DialogConfiguration As SimulationNamesDialogConfiguration Implements ISimulationNamesDialog.DialogConfiguration
        Get
            Return Me.m_DialogConfiguration
        End Get
    End Property
    Private ReadOnly m_DialogConfiguration As SimulationNamesDialogConfiguration

    ''' <summary>
    ''' Stays Nothing until SetDialogState runs, and every grid handler, Validate and
    ''' UpdateEditOptions dereference it, so SetDialogState must come first.
    ''' </summary>
    Private m_SimulationNames As BindingList(Of SimulationName)
    ''' <summary>
    ''' Minimum list length: deletion stops at this count, Validate trims no lower than this index,
    ''' and the paint handler draws a separator under the last required row.
    ''' </summary>
    Private m_NoSimulationsSpecified As Integer

    ''' <summary>
    ''' The minimum is stored before the grid is built because ApplyCustomizationsToGridView ends in
    ''' UpdateEditOptions, which compares the list count against it.
    ''' </summary>
    Public Sub SetDialogState(p_SimulationNamesSettings As SimulationNamesSettings) Implements ISimulationNamesDialog.SetDialogState

        Me.m_NoSimulationsSpecified = p_SimulationNamesSettings.NoSimulationsSpecified
        Me.m_SimulationNames = p_SimulationNamesSettings.CreateBindingList()

        Call ApplyCustomizationsToGridView(Me.DXGridViewSimNames, Me.DialogConfiguration.Fields, Me.m_SimulationNames)

    End Sub

    ''' <summary>
    ''' Names are copied in list order into a new array, so later grid edits do not reach the
    ''' settings; blank names are included unless Validate has already trimmed them.
    ''' </summary>
    Public Sub GetDialogState(p_SimulationNamesSettings As SimulationNamesSettings) Implements ISimulationNamesDialog.GetDialogState

        p_SimulationNamesSettings.SimulationNames = (
            From x In Me.m_SimulationNames
            Select x.Name
            ).ToArray()

    End Sub

    ''' <summary>
    ''' Besides checking, this trims the list: it walks back from the last entry to the minimum
    ''' index, removing blank names until it meets a non-blank one. With a minimum of 5 and 8 names
    ''' where the last three are blank, indices 7, 6 and 5 go and 5 names remain. If index 6 holds a
    ''' name, only index 7 is removed.
    ''' </summary>
    Private Function Validate() As Boolean

        If (Me.m_SimulationNames.Count > 1000 Or Me.m_SimulationNames.Count < Me.m_NoSimulationsSpecified) Then

            ' Both limits are formatted with N0, so 1000 appears with a group separator such as
            ' "1,000".
            Call Me.Context.DisplayFormError(Me, Me.Localizer.Message("InvalidNumSimulationNames", Me.m_NoSimulationsSpecified.ToString("N0"), 1000.ToString("N0")))

            Return False

        End If

        Dim l_End = Me.m_SimulationNames.Count - 1
        For l_index = l_End To Me.m_NoSimulationsSpecified Step -1
            If Not String.IsNullOrEmpty(Me.m_SimulationNames(l_index).Name) Then Exit For
            Me.m_SimulationNames.RemoveAt(l_index)
        Next

        Return True

    End Function

    ''' <summary>
    ''' Raised by the copy button; the handler is expected to let the user pick a range and invoke
    ''' the callback carried in the event arguments.
    ''' </summary>
    Public Event DisplayExcelRangeSelector(p_EventArgs As ExcelRangeSelectorEventArgs) Implements ISimulationNamesDialog.DisplayExcelRangeSelector

    ''' <summary>
    ''' Applies shared grid defaults, enables adding and deleting with the new-item row at the
    ''' bottom, rebuilds the columns from the field definitions, and only then binds the list, so
    ''' the grid uses these columns rather than generating its own.
    ''' </summary>
    Private Sub ApplyCustomizationsToGridView(ByRef p_GridView As GridView, p_Fields As RiskFieldInfoCollection, p_DataSource As BindingList(Of SimulationName))

        With p_GridView

            Call MainUI.Utilities.ApplyGridViewDefaults(Me.Context, p_GridView, True, True, True, True, True, True)

            .OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.True
            .OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.True
            .OptionsBehavior.EditingMode = DevExpress.XtraGrid.Views.Grid.GridEditingMode.Default
            .OptionsEditForm.ActionOnModifiedRowChange = EditFormModifiedAction.[Nothing]
            .OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom

            ' Forcing initialization before clearing removes any columns the grid created on its
            ' own, leaving only those added in the loop below.
            .GridControl.ForceInitialize()

            .Columns.Clear()

            For Each l_Field In p_Fields
                Dim l_Column = DXGridUtil.AddUnboundGridColumn(p_GridView, l_Field, True)

                ' The "Index" column gets its values from CustomUnboundColumnData and is formatted
                ' as a number.
                Select Case l_Column.FieldName
                    Case "Index"
                        l_Column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                End Select

            Next

            .GridControl.DataSource = p_DataSource

            Call UpdateEditOptions()

        End With

    End Sub

    Protected Overrides Sub OnHelpClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Call Me.Context.DisplayHelp(HelpContext.MSO_MLO_DT_RT_SampleKleijnenTests)

    End Sub

    ''' <summary>
    ''' Validate runs after the base handler so its result decides the outcome; DialogResult.None
    ''' keeps the modal form open so the user can correct the list.
    ''' </summary>
    Protected Overrides Sub OnOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Call MyBase.OnOKClick(sender, e)

        ' Set the Dialog result based on the validation checks
        Me.DialogResult = If(Me.Validate(), DialogResult.OK, DialogResult.None)

    End Sub

#End Region

#Region "SimulationNamesGridView Methods"

    Private Sub DXButtonCopyFromRange_Click(sender As Object, e As EventArgs) Handles DXButtonCopyFromRange.Click

        ' The callback passed here is DXButtonCopyFromRange_Callback; the empty strings and
        ' Nothing values fill the remaining constructor arguments.
        Dim l_EventArgs As New ExcelRangeSelectorEventArgs(Me.Context, AddressOf DXButtonCopyFromRange_Callback, "", "", Nothing, Nothing)

        RaiseEvent DisplayExcelRangeSelector(l_EventArgs)

    End Sub

    ''' <summary>
    ''' A Nothing range is ignored; otherwise pasting starts at the focused row, so focusing the
    ''' new-item row appends rather than overwrites.
    ''' </summary>
    Private Sub DXButtonCopyFromRange_Callback(ByVal p_Range As Microsoft.Office.Interop.Excel.Range)

        If p_Range IsNot Nothing Then
            Me.LoadExcelRange(p_Range, Me.DXGridViewSimNames.FocusedRowHandle)
        End If

    End Sub

    Private Sub DXGridViewSimNames_KeyDown(sender As Object, e As KeyEventArgs) Handles DXGridViewSimNames.KeyDown

        ' Delete and Backspace blank the selected names instead of removing rows, so the row count
        ' stays the same.
        If (e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back) Then
            Call Me.ClearContents(sender, e)
        End If

        ' If we're on the new row and there is no data to commit then allow the focus to move onto the buttons
        If Me.DXGridViewSimNames.FocusedRowHandle = GridControl.NewItemRowHandle And String.IsNullOrEmpty(DirectCast(Me.DXGridViewSimNames.EditingValue, String)) And e.KeyCode = Keys.Tab Then
            ' Marking the key handled stops the grid's own Tab handling, and focus moves to the
            ' dialog's help button.
            e.Handled = True
            Call MyBase.ButtonHelp_Select()
        End If

    End Sub

    Private Sub DXGridViewSimNames_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewSimNames.CustomUnboundColumnData

        ' Rows whose source index lies outside the list get no value; inside it, "Index" shows the
        ' 1-based position, so source row 0 displays 1.
        If e.ListSourceRowIndex < Me.m_SimulationNames.Count Then
            If e.IsGetData Then
                Select Case e.Column.FieldName
                    Case "Index"
                        e.Value = e.ListSourceRowIndex + 1
                End Select
            End If
        End If

    End Sub

    Private Sub DXGridViewSimNames_RowUpdated(sender As Object, e As RowObjectEventArgs) Handles DXGridViewSimNames.RowUpdated

        ' Recomputed after each committed row, so adding the 1000th name hides the new-item row.
        Call UpdateEditOptions()

    End Sub

    Private Sub DXGridViewSimNames_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles DXGridViewSimNames.PopupMenuShowing

        If e.Menu IsNot Nothing Then

            ' Four items are inserted ahead of the grid's own menu items; their enabled state
            ' follows the BindingList flags set by UpdateEditOptions.
            With CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items
                .Insert(0, New DevExpress.Utils.Menu.DXMenuItem(MyBase.Localizer.MenuItemText("DXGridSimNames_PopUpMenu", "AddRow"), AddressOf AddRow) With {
                            .Enabled = Me.m_SimulationNames.AllowNew
                        })
                .Insert(1, New DevExpress.Utils.Menu.DXMenuItem(MyBase.Localizer.MenuItemText("DXGridSimNames_PopUpMenu", "InsertRow"), AddressOf InsertRow) With {
                            .Enabled = Me.m_SimulationNames.AllowNew
                        })
                .Insert(2, New DevExpress.Utils.Menu.DXMenuItem(MyBase.Localizer.MenuItemText("DXGridSimNames_PopUpMenu", "DeleteRows"), AddressOf DeleteRows) With {
                            .Enabled = Me.m_SimulationNames.AllowRemove
                        })
                .Insert(3, New DevExpress.Utils.Menu.DXMenuItem(MyBase.Localizer.MenuItemText("DXGridSimNames_PopUpMenu", "ClearContents"), AddressOf ClearContents) With {
                            .Enabled = Me.m_SimulationNames.AllowEdit
                        })

                ' Begin a new group on the first of what we have just added
                If .VisibleItemCount > 4 Then .Item(4).BeginGroup = True

            End With

        End If

    End Sub

    Private Sub DXGridSimNames_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles DXGridSimNames.Paint

        ' The separator sits under the last required row, so a minimum of 10 draws it below source
        ' index 9; it is capped at 999, the last row the list can hold.
        Dim l_maxSimIndex = Me.m_NoSimulationsSpecified - 1
        If l_maxSimIndex >= 1000 Then l_maxSimIndex = 999

        ' Any exception from the drawing call is swallowed so that painting the grid carries on.
        Try
            DXGridUtil.DrawRowSeparator(DirectCast(DirectCast(sender, DevExpress.XtraGrid.GridControl).MainView, DevExpress.XtraGrid.Views.Grid.GridView), e.Graphics, New Integer() {l_maxSimIndex}, True)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub AddRow(s As System.Object, e As System.EventArgs)

        With Me.DXGridViewSimNames

            .AddNewRow()
            .ShowEditor()
            Call Me.UpdateEditOptions()

        End With

    End Sub

    ''' <summary>
    ''' On the new-item row this acts like AddRow. On a data row a blank name is inserted at that
    ''' source index, pushing the current entry down, and focus moves up one row to edit it; any
    ''' other row handle does nothing.
    ''' </summary>
    Private Sub InsertRow(s As System.Object, e As System.EventArgs)

        With Me.DXGridViewSimNames

            If .IsNewItemRow(.FocusedRowHandle) Then
                Call .AddNewRow()
                Call .ShowEditor()
            Else
                If .IsDataRow(.FocusedRowHandle) Then
                    Dim l_SimulationNameIndex = .GetFocusedDataSourceRowIndex()
                    Call Me.m_SimulationNames.Insert(l_SimulationNameIndex, New SimulationName)
                    Call .MovePrev()
                    Call .ShowEditor()
                Else
                    Return
                End If
            End If

            Call Me.UpdateEditOptions()

        End With

    End Sub

    Private Sub DeleteRows(s As System.Object, e As System.EventArgs)

        With Me.DXGridViewSimNames

            If .IsNewItemRow(.FocusedRowHandle) Then
                Call .CancelUpdateCurrentRow()
            Else
                ' Want to delete in reverse order, starting with the last selected row
                For Each l_GridRowIndex In .GetSelectedRows().Reverse()
                    ' Check that the required number of simulations is kept
                    If Me.m_SimulationNames.Count <= Me.m_NoSimulationsSpecified Then
                        Exit For
                    End If
                    If .IsDataRow(l_GridRowIndex) Then
                        Dim l_SimulationNameIndex = .GetDataSourceRowIndex(l_GridRowIndex)
                        Me.m_SimulationNames.RemoveAt(l_SimulationNameIndex)
                    End If
                Next
            End If

            Call Me.UpdateEditOptions()

        End With

    End Sub

    ''' <summary>
    ''' Each selected data row gets a fresh empty SimulationName; the count is unchanged, so the
    ''' edit options are not recomputed.
    ''' </summary>
    Private Sub ClearContents(s As System.Object, e As System.EventArgs)

        With Me.DXGridViewSimNames
            For Each l_GridRowIndex In .GetSelectedRows()
                If .IsDataRow(l_GridRowIndex) Then
                    Dim l_SimulationNameIndex = .GetDataSourceRowIndex(l_GridRowIndex)
                    Me.m_SimulationNames(l_SimulationNameIndex) = New SimulationName()
                End If
            Next
        End With

    End Sub


    ''' <summary>
    ''' Cells are written in range order from the start row, overwriting existing names and then
    ''' appending once past the original count. With 5 names, a start at index 2 and 6 cells,
    ''' indices 2 to 4 are overwritten and 3 names appended, giving 8. Copying stops once index 1000
    ''' is reached, so 998 names plus a longer range ends with 1000.
    ''' </summary>
    Public Sub LoadExcelRange(p_Range As Microsoft.Office.Interop.Excel.Range, Optional p_StartIndex As Integer = 0) Implements ISimulationNamesDialog.LoadExcelRange

        With Me.DXGridViewSimNames

            ' A row handle that is not valid in the grid makes the paste do nothing.
            If Not .IsValidRowHandle(p_StartIndex) Then Return

            Dim l_FirstSimIndex = If(.IsNewItemRow(p_StartIndex), Me.m_SimulationNames.Count, .GetDataSourceRowIndex(p_StartIndex))
            Dim l_CountOfSimNames = Me.m_SimulationNames.Count

            ' Prevent the user from specifying too many simulation names
            Const l_MaxSimNames = 1000

            For Each l_Cell As Microsoft.Office.Interop.Excel.Range In p_Range.Cells

                ' Show the names to be pasted as provided in the range (i.e. do not parse for valid values until the range is applied)
                Dim l_SimulationName = New SimulationName(l_Cell.Text)

                If l_FirstSimIndex < l_CountOfSimNames Then
                    Me.m_SimulationNames(l_FirstSimIndex) = l_SimulationName
                Else
                    Me.m_SimulationNames.Add(l_SimulationName)
                End If
                l_FirstSimIndex = l_FirstSimIndex + 1

                If l_FirstSimIndex >= l_MaxSimNames Then Exit For
            Next

            Call Me.UpdateEditOptions()

        End With

    End Sub

    ''' <summary>
    ''' At 1000 names the new-item row is hidden and additions are refused; at or below the minimum,
    ''' removal is refused. The popup menu reads these flags to enable its items.
    ''' </summary>
    Private Sub UpdateEditOptions()

        If Me.m_SimulationNames.Count >= 1000 Then
            Me.DXGridViewSimNames.OptionsView.NewItemRowPosition = NewItemRowPosition.None
            Me.m_SimulationNames.AllowNew = False
        Else
            Me.DXGridViewSimNames.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
            Me.m_SimulationNames.AllowNew = True
        End If

        If Me.m_SimulationNames.Count <= Me.m_NoSimulationsSpecified Then
            Me.m_SimulationNames.AllowRemove = False
        Else
            Me.m_SimulationNames.AllowRemove = True
        End If

    End Sub

#End Region

End Class
