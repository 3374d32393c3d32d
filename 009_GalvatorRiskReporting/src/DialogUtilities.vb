' Maps positions in the report-destination combo box to localized labels, destination types and
' Excel workbook kinds, and maps them back; it also formats percentiles, shows or hides a
' table-layout row, and asks the user for a report file path. The index functions share one order:
' 0 is PDF, 1 is Excel active workbook, 2 is Excel new workbook, 3 is printer. The
' ReportDestination enum follows the same order. Each string server is a Static local, so it is
' built from the context of the first call and reused on every later call.
#Region " Imports "

Imports System.IO
Imports System.Windows.Forms

Imports Galvator.Risk.Main

#End Region

Friend Class DialogUtilities

#Region " Public Type Definition "

    ''' <summary>
    ''' Keep the member order in step with combo indexes 0 to 3, since ComboPlacementValueToString
    ''' and the index functions describe the same four entries.
    ''' </summary>
    Enum ReportDestination
        ReportDestinationPDF
        ReportDestinationExcelActiveWorkbook
        ReportDestinationExcelNewWorkbook
        ReportDestinationPrinter
    End Enum

#End Region

    Public Shared Function ComboPlacementIndexToString(ByVal p_Context As Galvator.DT.Core.ProductContext, ByVal p_Index As Integer) As String
        ' The Static initializer runs only once, so a different p_Context on later calls has no
        ' effect on the strings returned.
        Static sm_StringServer As Galvator.DT.Core.StringServer = p_Context.CreateStringServer(Galvator.DT.Core.LocalizedStringCategory.UI, "Reports_ReportDestination_ComboItem")
        Select Case p_Index
            Case 0 : Return sm_StringServer.ResourceString("PDFFile")
            Case 1 : Return sm_StringServer.ResourceString("ExcelActiveWorkbook")
            Case 2 : Return sm_StringServer.ResourceString("ExcelNewWorkbook")
            Case 3 : Return sm_StringServer.ResourceString("Printer")
            Case Else
                ' Any index outside 0 to 3 is rejected, so the combo must hold exactly these four
                ' entries in this order.
                Throw New System.ArgumentException("Invalid destination type " & p_Index, "p_Index")
        End Select

    End Function

    ''' <summary>
    ''' Indexes 1 and 2 both give Excel; which workbook to use comes from
    ''' ComboPlacementIndexToWorkbookType.
    ''' </summary>
    Public Shared Function ComboPlacementIndexToApplicationType(ByVal p_Index As Integer) As DT.Reporting.ReportDestinationType
        Select Case p_Index
            Case 0 : Return DT.Reporting.ReportDestinationType.PDF
            Case 1 : Return DT.Reporting.ReportDestinationType.Excel
            Case 2 : Return DT.Reporting.ReportDestinationType.Excel
            Case 3 : Return DT.Reporting.ReportDestinationType.Print
        End Select
    End Function

    ''' <summary>
    ''' Only the Excel indexes give a real workbook kind; PDF (0) and printer (3) get None.
    ''' </summary>
    Public Shared Function ComboPlacementIndexToWorkbookType(ByVal p_Index As Integer) As DT.Reporting.ReportExcelWorkbookType
        Select Case p_Index
            Case 0
                Return DT.Reporting.ReportExcelWorkbookType.None
            Case 1
                Return DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook
            Case 2
                Return DT.Reporting.ReportExcelWorkbookType.NewWorkbook
            Case 3
                Return DT.Reporting.ReportExcelWorkbookType.None
            Case 4
                Return DT.Reporting.ReportExcelWorkbookType.None
        End Select
    End Function

    ''' <summary>
    ''' Reverses the two functions above. For example, Excel with ActiveWorkbook gives 1, while
    ''' Excel with NewWorkbook or None gives 2.
    ''' </summary>
    Public Shared Function ComboPlacementApplicationAndWorkbooToIndex(p_ReportApplicationType As DT.Reporting.ReportDestinationType, p_ReportExcelWorkbookType As DT.Reporting.ReportExcelWorkbookType) As Integer
        Select Case p_ReportApplicationType
            Case DT.Reporting.ReportDestinationType.PDF
                Return 0
            Case DT.Reporting.ReportDestinationType.Excel
                If p_ReportExcelWorkbookType = DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook Then
                    Return 1
                Else
                    Return 2
                End If
            Case DT.Reporting.ReportDestinationType.Print
                Return 3
        End Select
    End Function

    ''' <summary>
    ''' The "P" format multiplies by 100 and adds the current culture's percent sign, so 0.05 is
    ''' shown as five percent.
    ''' </summary>
    Public Shared Function GetFormattedPercentile(ByVal p_Percentile As Double) As String
        Return p_Percentile.ToString("P", System.Globalization.CultureInfo.CurrentCulture.NumberFormat)
    End Function

    ''' <summary>
    ''' Every control placed in the given row is hidden when p_MustHide is True and made visible
    ''' when it is False.
    ''' </summary>
    Public Shared Sub HideRowControls(ByVal row As Integer, ByVal p_TableLayout As TableLayoutPanel, Optional ByVal p_MustHide As Boolean = True)

        For Each control As Control In p_TableLayout.Controls
            If p_TableLayout.GetRow(control) = row Then
                control.Visible = Not p_MustHide
            End If
        Next control

    End Sub

    ''' <summary>
    ''' Returns the path the user confirmed, or Nothing on cancel. For printer destinations no
    ''' dialog is shown.
    ''' </summary>
    Public Shared Function DefineReportDestination(ByVal p_ReportApplicationType As DT.Reporting.ReportDestinationType, p_RiskContext As Galvator.Risk.Main.RiskContext, p_WorkbookName As String) As String

        Static sm_StringServer As Galvator.DT.Core.StringServer = p_RiskContext.CreateStringServer(Galvator.DT.Core.LocalizedStringCategory.UI, "Reports")
        Using sm_SaveFileDialog As New SaveFileDialog

        Dim aFileName As String
        Dim aDefaultFileNameExtension As String = "xlsx"
        Dim aFileFilter As String = sm_StringServer.ResourceString("FileType_ExcelFiles") & "|*.xlsx"

        aFileName = Galvator.DT.Reporting.Utilities.GetDefaultReportFileName(p_RiskContext, p_ReportApplicationType, p_WorkbookName)
        sm_SaveFileDialog.InitialDirectory = Galvator.DT.Reporting.Utilities.GetValidReportDirectory(p_RiskContext)

        If p_ReportApplicationType = DT.Reporting.ReportDestinationType.PDF Then
            aDefaultFileNameExtension = "pdf"
            aFileFilter = sm_StringServer.ResourceString("FileType_PDFFiles") & "|*.pdf"
        End If

        ' The default name is checked against the initial directory and extension before the
        ' dialog opens, so the suggested file name comes from this call.
        aFileName = Galvator.DT.Reporting.Utilities.CheckFileAvailability(sm_SaveFileDialog.InitialDirectory, aFileName, aDefaultFileNameExtension)
        sm_SaveFileDialog.FileName = aFileName
        sm_SaveFileDialog.Filter = aFileFilter

        ' A printer destination skips the dialog entirely and falls through to return Nothing.
        If p_ReportApplicationType <> DT.Reporting.ReportDestinationType.Print Then
            ' the opening of the actual printers dialog (outside of this code) does take care of this but here's the place to put the 
            ' similar check for PDF that the user is not trying to save it to a file that 
            ' was opened by some other application.
            Dim aFileISInUseByAnotherApplication As Boolean = True
            ' The dialog is shown again after each in-use warning, until the user cancels or picks
            ' a file that no other application has open.
            While aFileISInUseByAnotherApplication
                If sm_SaveFileDialog.ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                    Return Nothing
                Else
                    If Galvator.DT.Reporting.Utilities.IsFileUsed(New System.IO.FileInfo(sm_SaveFileDialog.FileName)) Then
                        aFileISInUseByAnotherApplication = True
                        p_RiskContext.DisplayAppMessage(sm_StringServer.ResourceString("Message_TheFileIsOpenedByAnotherApplication"), True)
                    Else
                        aFileISInUseByAnotherApplication = False
                        Return sm_SaveFileDialog.FileName
                    End If
                End If
            End While
        End If
        End Using

        ' Reached only when the destination is the printer.
        Return Nothing

    End Function

    ''' <summary>
    ''' Gives the same labels as ComboPlacementIndexToString, keyed by the enum value instead of the
    ''' combo index.
    ''' </summary>
    Public Shared Function ComboPlacementValueToString(ByVal p_Context As RiskContext, ByVal p_ReportDestination As ReportDestination) As String
        Static sm_StringServer As Galvator.DT.Core.StringServer = p_Context.CreateStringServer(Galvator.DT.Core.LocalizedStringCategory.UI, "Reports_ReportDestination_ComboItem")

        Select Case p_ReportDestination
            Case ReportDestination.ReportDestinationPDF : Return sm_StringServer.ResourceString("PDFFile")
            Case ReportDestination.ReportDestinationExcelActiveWorkbook : Return sm_StringServer.ResourceString("ExcelActiveWorkbook")
            Case ReportDestination.ReportDestinationExcelNewWorkbook : Return sm_StringServer.ResourceString("ExcelNewWorkbook")
            Case ReportDestination.ReportDestinationPrinter : Return sm_StringServer.ResourceString("Printer")
            Case Else
                Throw New ArgumentException("Invalid destination type")
        End Select

    End Function


End Class
