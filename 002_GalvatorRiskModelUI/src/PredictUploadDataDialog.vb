' Shows a cost analysis's current and target confidence figures in a read-only grid and collects a
' required comment before an upload. SetDialogState fills the folder label and the comment box,
' rebuilds the grid columns, binds two rows, and then applies captions and number formats in that
' order. The OK button validates the comment and keeps the dialog open when the check fails.
' GetDialogState copies the edited comment back into the analysis data. Labels and messages come
' from the base dialog's Localizer and from the RiskContext resource strings.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.Core
Imports Galvator.Risk.Main.PredictJSON
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Main
Public Class PredictUploadDataDialog
    Inherits GalvatorDialog
    Implements IPredictUploadDataDialog
    ''' <summary>
    ''' InitializeComponent must run before InitializeControls, because the localizer sets text on
    ''' controls that the designer code creates.
    ''' </summary>
    Sub New(p_Context As RiskContext)
        MyBase.New(p_Context)
        InitializeComponent()

        InitializeControls()
    End Sub

    ''' <summary>
    ''' Narrows the base dialog's context to RiskContext, which gives access to resource strings,
    ''' form messages and help; DirectCast throws if the stored context is another type.
    ''' </summary>
    Public Shadows ReadOnly Property Context As RiskContext
        Get
            Return DirectCast(MyBase.Context, RiskContext)
        End Get
    End Property

    Private Sub InitializeControls()
        MyBase.Localizer.SetWindowCaption()
        MyBase.Localizer.SetControlText(PalGroupUpload)
        MyBase.Localizer.SetControlText(PalTLPLabelInfo)
        MyBase.Localizer.SetControlText(PalLabelComment)
        MyBase.Localizer.SetControlText(PalLabelFolder)
    End Sub

    Public Function GetComments() As String
        Return MemoEditComment.Text
    End Function

    ''' <summary>
    ''' A whitespace-only comment counts as blank, and the length limit is inclusive: 4000
    ''' characters pass and 4001 fail. Each failure shows a message on this form and returns False.
    ''' </summary>
    Public Function ValidateDialog() As Boolean
        If String.IsNullOrWhiteSpace(MemoEditComment.Text) Then
            Context.DisplayFormMessage(Me, MyBase.Localizer.Message("CommentCannotBeBlank"))
            Return False
        ElseIf MemoEditComment.Text.Length > 4000 Then
            Context.DisplayFormMessage(Me, MyBase.Localizer.Message("CommentCannotBeBlank"))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The base handler runs first. Setting DialogResult to None after a failed validation keeps
    ''' the modal dialog open so the user can correct the comment.
    ''' </summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    ''' <summary>
    ''' Sets the Cancel result and closes directly, without validating the comment.
    ''' </summary>
    Protected Overrides Sub OnCancelClick(sender As Object, e As EventArgs)
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Context.DisplayHelp(HelpContext.HCPredictUploadDialog)
    End Sub

    ''' <summary>
    ''' Clears and re-adds the columns on each call, so repeated SetDialogState calls do not stack
    ''' duplicates. Field names must match the CostAnalysisConfidence property names to bind, and
    ''' VisibleIndex fixes the left-to-right order. The options below lock the grid into a fixed,
    ''' read-only table.
    ''' </summary>
    Private Sub ConfigureGridControl()
        Dim view As GridView = CType(GridControlConfidence.MainView, GridView)
        view.Columns.Clear()

        Dim columnRowType As GridColumn = view.Columns.AddField("rowType")
        columnRowType.VisibleIndex = 0
        Dim columnOutput As GridColumn = view.Columns.AddField("output")
        columnOutput.VisibleIndex = 1
        Dim columnMean As GridColumn = view.Columns.AddField("mean")
        columnMean.VisibleIndex = 2
        Dim columnConfidence1 As GridColumn = view.Columns.AddField("confidence1")
        columnConfidence1.VisibleIndex = 3
        Dim columnConfidence2 As GridColumn = view.Columns.AddField("confidence2")
        columnConfidence2.VisibleIndex = 4
        Dim columnConfidence3 As GridColumn = view.Columns.AddField("confidence3")
        columnConfidence3.VisibleIndex = 5

        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowAutoFilterRow = False
        view.OptionsBehavior.Editable = False
        view.OptionsCustomization.AllowColumnMoving = False
        view.OptionsCustomization.AllowFilter = False
        view.OptionsCustomization.AllowSort = False
        view.OptionsView.AllowHtmlDrawGroups = False
        view.OptionsView.ShowIndicator = False
    End Sub

    ''' <summary>
    ''' Builds exactly two rows, current first and target second, copying the same six values.
    ''' Captions and formats are applied only after the DataSource is set, because they act on the
    ''' columns that ConfigureGridControl created.
    ''' </summary>
    Private Sub BindDataToGrid(p_AnalysisData As CostAnalysisData)
        Dim lst_data As List(Of CostAnalysisConfidence) = New List(Of CostAnalysisConfidence)()
        lst_data.Add(New CostAnalysisConfidence With {
                     .rowType = Context.ResourceString(LocalizedStringCategory.CommonDialog, "PredictUploadDataDialog_Current"),
                     .confidence1 = p_AnalysisData.current.confidence1,
                     .confidence2 = p_AnalysisData.current.confidence2,
                     .confidence3 = p_AnalysisData.current.confidence3,
                     .mean = p_AnalysisData.current.mean,
                     .output = p_AnalysisData.current.output
                    })
        lst_data.Add(New CostAnalysisConfidence With {
                     .rowType = Context.ResourceString(LocalizedStringCategory.CommonDialog, "PredictUploadDataDialog_Target"),
                     .confidence1 = p_AnalysisData.target.confidence1,
                     .confidence2 = p_AnalysisData.target.confidence2,
                     .confidence3 = p_AnalysisData.target.confidence3,
                     .mean = p_AnalysisData.target.mean,
                     .output = p_AnalysisData.target.output
                    })


        GridControlConfidence.DataSource = lst_data

        ApplyLocalizedColumnNames(p_AnalysisData)
        FormatGridColumns()
    End Sub

    ''' <summary>
    ''' Confidence captions come from the data, not from resources, so confidenceHeaders needs at
    ''' least three entries. Entries 0 to 2 label confidence1 to confidence3, and fewer entries
    ''' raise an index error.
    ''' </summary>
    Private Sub ApplyLocalizedColumnNames(analysisData As CostAnalysisData)
        Dim view As GridView = CType(GridControlConfidence.MainView, GridView)

        For Each column As GridColumn In view.Columns
            Select Case column.FieldName
                Case "rowType"
                    column.Caption = Context.ResourceString(LocalizedStringCategory.CommonDialog, "PredictUploadDataDialog_Name")
                Case "mean"
                    column.Caption = Context.ResourceString(LocalizedStringCategory.CommonDialog, "PredictUploadDataDialog_Mean")
                Case "confidence1"
                    column.Caption = analysisData.confidenceHeaders(0)
                Case "confidence2"
                    column.Caption = analysisData.confidenceHeaders(1)
                Case "confidence3"
                    column.Caption = analysisData.confidenceHeaders(2)
                Case "output"
                    column.Caption = Context.ResourceString(LocalizedStringCategory.CommonDialog, "PredictUploadDataDialog_Output")
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Every column except rowType and output shows two decimals, right-aligned. For example,
    ''' 1234.5 is shown as 1,234.50 under an English culture. All columns get a fixed width of 80.
    ''' </summary>
    Private Sub FormatGridColumns()
        Dim view As GridView = CType(GridControlConfidence.MainView, GridView)

        For Each column As GridColumn In view.Columns
            If column.FieldName <> "rowType" AndAlso column.FieldName <> "output" Then
                column.DisplayFormat.FormatType = FormatType.Numeric
                column.DisplayFormat.FormatString = "N2"
                column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
            End If
            column.Width = 80
        Next
    End Sub

    ''' <summary>
    ''' Forces the grid to finish initializing at runtime, and skips this in the designer.
    ''' </summary>
    Private Sub PredictUploadDataDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not MyBase.DesignMode Then
            GridControlConfidence.ForceInitialize()
        End If
    End Sub

    ''' <summary>
    ''' Columns must be configured before binding, because BindDataToGrid captions and formats the
    ''' columns that ConfigureGridControl adds.
    ''' </summary>
    Public Sub SetDialogState(p_AnalysisData As CostAnalysisData) Implements IPredictUploadDataDialog.SetDialogState
        PalLabelFolder.Text = Context.ResourceString(LocalizedStringCategory.CommonDialog, "PredictUploadDataDialog_Folder") + " " + p_AnalysisData.folderName
        MemoEditComment.Text = p_AnalysisData.comments

        ConfigureGridControl()
        BindDataToGrid(p_AnalysisData)
    End Sub

    ''' <summary>
    ''' Only the comment flows back, and every other field of the analysis data is left as it was.
    ''' </summary>
    Public Sub GetDialogState(ByRef p_AnalysisData As CostAnalysisData) Implements IPredictUploadDataDialog.GetDialogState
        p_AnalysisData.comments = MemoEditComment.Text
    End Sub


End Class
