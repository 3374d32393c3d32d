' Shows what-if search ranges as a checkable tree in a DevExpress TreeList and lets the user
' re-pick the Excel range of any leaf through a button inside its Name cell. SetDialogState binds
' clones of the caller's ranges. Edits, checks and new ranges therefore live only in the bound
' array until GetDialogState hands that array back. The Excel button builds success and restore
' callbacks and raises DisplayExcelRangeSelector. The success callback writes the chosen range and
' search level into the focused item, then puts the worksheet visibility and Excel selection back.
Imports D = DevExpress
Imports DX = DevExpress.XtraGrid
Imports DXC = DevExpress.XtraEditors.Controls

Imports DT = Galvator.DT
Imports DTXL = Galvator.DT.XLUtil
Imports DTC = Galvator.DT.Core
Imports DXUT = Galvator.DT.CoreUI
Imports Excel = Microsoft.Office.Interop.Excel

Imports Galvator.Risk
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Imports R = Galvator.Risk
Imports RM = Galvator.Risk.Main
Imports RR = Galvator.Risk.MainUI
Imports RRMU = Galvator.Risk.ModelUI

Imports TVL = DevExpress.XtraTreeList

Partial Public Class WhatIfAnalysisSearchRangesDialog
    Inherits DXUT.GalvatorDialog
    Implements IWhatIfAnalysisSearchRangesDialog

#Region "Constructors"
    Private m_PreventEvents As Boolean
    Public Sub New(ByVal p_Context As RM.RiskContext)
        MyBase.New(p_Context)
        ' This call is required by the designer.
        InitializeComponent()
        ' The flag is raised for the whole of InitializeControls and cleared in Finally, so it is
        ' False after construction even if initialization throws.
        m_PreventEvents = True
        Try
            InitializeControls()
        Finally
            m_PreventEvents = False
        End Try
    End Sub
#End Region
    ' This pair of subroutines usually handle most control-related initializations
#Region "Initialize"
    Private Sub InitializeControls()
        m_PreventEvents = True
        Try
            LocalizeControls()
            PalTLPLabelHeader.AutoSizeMode = D.XtraEditors.LabelAutoSizeMode.Vertical
            PalTLPLabelFootNote.AutoSizeMode = D.XtraEditors.LabelAutoSizeMode.Vertical

            ' The button is created before the repository item so it can be placed in that
            ' editor's Buttons collection; assigning the WithEvents field also hooks
            ' ExcelSelector_Click.
            m_ExcelSelector = New D.XtraEditors.Controls.EditorButton(D.XtraEditors.Controls.ButtonPredefines.Glyph)
            m_ExcelSelector.ToolTip = Localizer.MiscText("ClickToChangeRange", Nothing, Nothing, Nothing)
            DXUT.SVGImages.ApplySVGButtonImage(m_ExcelSelector.ImageOptions, DXUT.SVGButtonImage.ExcelRangeSelector, 16)

            With DXTreeList
                DXUT.DXTreeListUtil.ApplyDefaults(DXTreeList, True, True, True, True)
                ' Columns are generated from the bound item's properties when data is assigned;
                ' SetDialogState then finds and configures them by field name.
                .OptionsBehavior.AutoPopulateColumns = True
                .OptionsBehavior.AllowIndeterminateCheckState = False
                ' Checking a parent checks its children, and with indeterminate state off a parent
                ' shows only checked or unchecked.
                .OptionsBehavior.AllowRecursiveNodeChecking = True
                .OptionsCustomization.AllowSort = False
                .OptionsView.ShowColumns = False
                .OptionsView.CheckBoxStyle = TVL.DefaultNodeCheckBoxStyle.Check
                ' The editor is named after the field so CustomNodeCellEdit can fetch it with
                ' RepositoryItems(e.Column.FieldName).
                Dim l_DXTreeListColumnNameEditor As New D.XtraEditors.Repository.RepositoryItemButtonEdit With {.Name = "Name"}
                With l_DXTreeListColumnNameEditor
                    .Buttons.Clear()
                    .Buttons.Add(m_ExcelSelector)
                End With
                .RepositoryItems.Add(l_DXTreeListColumnNameEditor)
            End With
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    Private Sub LocalizeControls()
        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelHeader, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelFootNote, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub
#End Region

    ''' <summary>
    ''' Narrows the base dialog's context to the RiskContext passed to the constructor.
    ''' </summary>
    Public Shadows ReadOnly Property Context As R.Main.RiskContext
        Get
            Return CType(MyBase.Context, R.Main.RiskContext)
        End Get
    End Property

    ''' <summary>
    ''' Its Fields are read in SetDialogState, so they must be filled before that call; fields
    ''' without a matching column are ignored.
    ''' </summary>
    Public ReadOnly Property DialogConfiguration As WhatIfAnalysisSearchRangesDialogConfiguration = New WhatIfAnalysisSearchRangesDialogConfiguration Implements IWhatIfAnalysisSearchRangesDialog.DialogConfiguration

    Public Sub SetDialogState(p_SearchRanges As IEnumerable(Of RR.WhatIfAnalysisSearchRange)) Implements RR.IWhatIfAnalysisSearchRangesDialog.SetDialogState
        ' Cloning keeps edits away from the caller's objects unless GetDialogState is used, so a
        ' cancelled dialog leaves them unchanged.
        Dim l_SearchRanges = p_SearchRanges.Select(Function(x) x.Clone()).ToArray

        With DXTreeList
            .DataSource = l_SearchRanges
            ' Id and ParentId build the hierarchy and Checked drives each node's check box.
            .KeyFieldName = "Id"
            .ParentFieldName = "ParentId"
            .CheckBoxFieldName = "Checked"

            For Each field In Me.DialogConfiguration.Fields
                Dim col = .Columns.ColumnByFieldName(field.Name)

                If col IsNot Nothing Then
                    col.Caption = field.Caption
                    col.Visible = field.Visible
                    col.OptionsColumn.AllowEdit = field.AllowEdit
                End If
            Next

            ' Builds the nodes now so ExpandAll has something to expand straight after binding.
            .ForceInitialize()

            .ExpandAll()
        End With
    End Sub

    Public Sub GetDialogState(ByRef p_SearchRanges As IEnumerable(Of RR.WhatIfAnalysisSearchRange)) Implements RR.IWhatIfAnalysisSearchRangesDialog.GetDialogState
        ' Returns the bound clone array, including check changes and ranges replaced by the
        ' selector.
        p_SearchRanges = CType(DXTreeList.DataSource, IEnumerable(Of RR.WhatIfAnalysisSearchRange))
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' When Validate returns False the result is None, which keeps the dialog open.
        DialogResult = If(Validate(), DialogResult.OK, DialogResult.None)
    End Sub
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Context.DisplayHelp(RM.HelpContext.RangeSearchSelector)
    End Sub

#Region "TreeList Events"

    Private Sub DXTreeList_ShowingEditor(sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles DXTreeList.ShowingEditor
        ' Only leaf nodes in the Name column may be edited; parent rows and other columns stay
        ' read-only.
        e.Cancel = DXTreeList.FocusedColumn.FieldName <> "Name" OrElse DXTreeList.FocusedNode.HasChildren
    End Sub

    Private Sub DXTreeList_CustomNodeCellEdit(sender As Object, e As TVL.GetCustomNodeCellEditEventArgs) Handles DXTreeList.CustomNodeCellEdit
        ' Leaf Name cells get the button editor, while parent rows keep the default editor.
        If e.Column.FieldName = "Name" AndAlso e.Node.HasChildren = False Then
            e.RepositoryItem = DXTreeList.RepositoryItems(e.Column.FieldName)
        End If
    End Sub

#End Region

#Region "Excel Selector Tool Events"
    Private m_ControlToReceiveCellAddress As Object
    Private WithEvents m_ExcelSelector As D.XtraEditors.Controls.EditorButton
    Public Event DisplayExcelRangeSelector As IWhatIfAnalysisSearchRangesDialog.DisplayExcelRangeSelectorEventHandler Implements IWhatIfAnalysisSearchRangesDialog.DisplayExcelRangeSelector

    Private Sub ExcelSelector_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ExcelSelector.Click
        Try
            ' Repeats the leaf/Name check from ShowingEditor so the selector only acts on an
            ' editable cell.
            If DXTreeList.FocusedColumn.FieldName <> "Name" OrElse DXTreeList.FocusedNode.HasChildren Then
                Return
            End If

            ' The focused node's Id is used as a position in the bound array.
            Dim l_SearchRange = CType(DXTreeList.DataSource, IEnumerable(Of RR.WhatIfAnalysisSearchRange)).ElementAtOrDefault(DXTreeList.FocusedNode.Id)
            Dim l_Range = l_SearchRange.ExcelRange
            ' Visibility and selection are captured first so a hidden sheet can be shown for
            ' picking and the user's Excel state put back afterwards.
            Dim l_WasVisible = l_Range.Worksheet.Visible
            Dim l_Selection = TryCast(Context.ExcelApplication.Selection, Excel.Range)

            If l_WasVisible <> Excel.XlSheetVisibility.xlSheetVisible Then
                l_Range.Worksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible
            End If

            ' An address of $A$1:$C$5 becomes "=$A$1:$C$5" and is passed to the selector as its
            ' starting text.
            Dim l_RangeName As String = "=" & l_Range.AddressLocal

            ' Passed to the selector args and also run at the end of a selection. A sheet that was
            ' hidden is hidden again, and the earlier selection is restored if there was one.
            Dim l_RestoreExcelState = Sub()
                                          ' Restore Visible state
                                          If l_WasVisible <> Excel.XlSheetVisibility.xlSheetVisible Then
                                              l_Range.Worksheet.Visible = l_WasVisible
                                          End If
                                          ' Restore selection in Excel to what it was
                                          If l_Selection IsNot Nothing Then
                                              DTXL.XLRange.SetAsSelection(l_Selection, False)
                                          End If
                                      End Sub

            Dim l_OnRangeSelected = Sub(p_Info As DTXL.RangeQueryResult)
                                        ' A null result or a range on another worksheet leaves the
                                        ' item unchanged, but Excel state is still restored.
                                        If p_Info.Range IsNot Nothing AndAlso DTXL.XLWorksheet.Equivalent(p_Info.Range.Worksheet, l_Range.Worksheet) Then
                                            ' Picking every cell of the sheet sets the Worksheet
                                            ' level. Any smaller block, such as A1:B2, sets Range.
                                            l_SearchRange.SearchLevel = If(DTXL.XLRange.Equivalent(p_Info.Range, l_Range.Worksheet.Cells), _
                                                WhatIfAnalysisSearchType.Worksheet, _
                                                WhatIfAnalysisSearchType.Range)
                                            l_SearchRange.ExcelRange = p_Info.Range
                                        End If
                                        l_RestoreExcelState()
                                    End Sub

            Dim l_SelectorParams = New DTXL.ExcelRangeSelectorEventArgs(Context, l_OnRangeSelected, l_RangeName, "", Nothing, l_RestoreExcelState)

            ' The dialog displays no selector itself; the event handler receives the args and the
            ' current range.
            RaiseEvent DisplayExcelRangeSelector(l_SelectorParams, l_Range)
        Catch ex As Exception
            ' Failures are logged and shown on this form rather than rethrown, so the dialog stays
            ' open.
            Context.DebugLog.WriteText("Range search selector: " & ex.Message)
            Context.DisplayFormError(Me, ex.Message)

        End Try
    End Sub

#End Region

End Class
