Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports XL = Microsoft.Office.Interop.Excel

''' <summary>
''' Shows the proposed function swaps in a grid so the user can choose which to apply, and can
''' report the preview.
''' </summary>
Friend Class FunctionSwapPreviewDialogController
    Inherits DialogController

    Private WithEvents m_View As MainUI.IFunctionSwapPreviewDialog

#Region "Initialization and disposal"

    ''' <summary>
    ''' Display the form and allow the user to edit parameters.
    ''' </summary>
    Public Shared Function Display(ByVal p_Workbook As String,
                                   ByRef p_Previews As IEnumerable(Of FunctionSwapPreview),
                                   Optional ByVal p_Parent As Form = Nothing) As Boolean

        Using theForm As New FunctionSwapPreviewDialog(g_Context)
            Dim controller As New FunctionSwapPreviewDialogController(theForm)

            Return controller.DisplayDialog(p_Parent, p_Workbook, p_Previews)
        End Using
    End Function

    ''' <summary>
    ''' Construct a modal form to preview function swaps
    ''' </summary>
    Private Sub New(ByVal p_Form As FunctionSwapPreviewDialog)
        MyBase.New(p_Form)
        ' Store references to our View 
        m_View = p_Form

        ' Set the Settings
        Dim config As FunctionSwapInPreviewDialogConfiguration = m_View.DialogConfiguration
        ' The field collection is named after the form, so every column added below belongs to
        ' this dialog's grid.
        config.Fields = New RiskFieldInfoCollection(Form.Name, Form.Text)

        With config.Fields
            ' Worksheet and Cell are the only columns that allow grouping.
            .Add(New RiskFieldInfo("Worksheet", Localizer.GridColumnHeader("DXGridPreview", "Worksheet"), 0) With {.GroupEnabled = True})
            .Add(New RiskFieldInfo("Cell", Localizer.GridColumnHeader("DXGridPreview", "Cell"), 1) With {.GroupEnabled = True})
            ' The preview type column is fixed and shaded so it stays apart from the editable
            ' columns.
            .Add(New RiskFieldInfo("PreviewType", "", -1) With {.IsFixed = True, .CellBackColor = Color.Beige})
            ' Apply is a centred check box column that cannot be resized or hidden. It and
            ' Formula are the only columns the user can edit.
            .Add(New RiskFieldInfo("Apply", "", -1) With {.AllowEdit = True, .AllowResize = False, .AllowShowHide = False, _
                                                          .DataType = PalFieldDataType.Boolean, .CellHorzAlignment = PalFieldHorzAlignment.Center})

            .Add(New RiskFieldInfo("Formula", Localizer.GridColumnHeader("DXGridPreview", "Formula"), -1) With { _
                                   .AllowEdit = True, _
                                   .DataType = PalFieldDataType.DisplayString, _
                                   .HeaderHorzAlignment = PalFieldHorzAlignment.Far, _
                                   .CellHorzAlignment = PalFieldHorzAlignment.Far})
        End With
    End Sub

    ''' <summary>
    ''' Display the dialog and get the results.
    ''' </summary>
    ''' <param name="p_Parent">The parent form (may be Nothing)</param>
    ''' <returns>True if OK was pressed, false otherwise</returns>
    Private Function DisplayDialog(ByVal p_Parent As Form, _
                                   ByVal p_Workbook As String, _
                                   ByRef p_Previews As IEnumerable(Of FunctionSwapPreview)) As Boolean

        ' Make sure the corresponding model is active and selected
        ' This prevents the problem of trying to view something from an inactive workbook
        Dim xlWorkbook As XL.Workbook = Galvator.DT.XLUtil.XLWorkbook.FromName(g_Context.ExcelApplication, p_Workbook)

        ' The workbook is looked up before the dialog opens so that the same workbook can be
        ' activated again after OK.
        m_View.SetDialogState(p_Workbook, p_Previews)

        ' On any result other than OK, p_Previews keeps the caller's value and the workbook is
        ' not activated.
        If g_Context.DisplayModalDialog(Me, p_Parent) <> Windows.Forms.DialogResult.OK Then
            Return False
        End If

        ' OK was pressed.  Save our state.
        m_View.GetDialogState(p_Previews)

        'branch focus to the active model 
        xlWorkbook.Activate()
        'update the UI
        g_ExcelInterface.Update(True, True, False)
        ' Previews are read back before the workbook is activated and the interface is
        ' updated.
        Return True
    End Function

    ''' <summary>
    ''' Report Menu was selected
    ''' </summary>
    Public Sub GenerateReportRequested(ByVal p_ReportType As ReportDestinationType) Handles m_View.GenerateReportRequested

        ' The report is titled with the dialog's caption.
        Dim report As New Report(New DXReportObject())
        report.DevExReport.ReportOutput = p_ReportType
        report.DevExReport.ReportName = Form.Text

        ' Only Excel output asks for a destination. Declining that query abandons the report
        ' before anything is changed.
        If report.DevExReport.ReportOutput = ReportDestinationType.Excel Then
            If Not ExcelReportDestinationQueryDialog.QueryUser(g_Context, _
                                                                Form, _
                                                                report.DevExReport.ColorScheme, _
                                                                report.DevExReport.ReportWhichExcelWorkbook, True) Then
                Return
            End If
            ' Otherwise, the report will erase some Excel data that was displayed
            g_ExcelInterface.StopBrowsingResults(False)
        End If


        ' The dialog is hidden while the report is generated. Errors are shown to the user
        ' instead of leaving this event handler.
        Me.CloseTemporarily(
            Sub()
                Try
                    m_View.GenerateReport(report)
                Catch ex As Exception
                    g_Context.DisplayAppException(ex)
                End Try
            End Sub)
    End Sub

#End Region


End Class
