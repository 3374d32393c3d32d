' Asks the user where an Excel report should go and whether to export only the active table.
' QueryUser builds the dialog and seeds the radio group and checkbox from the caller's ByRef
' values. It shows the dialog through the add-in context and, unless the result is Cancel, writes
' the choices back. The two properties translate between control state and
' ReportExcelWorkbookType.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports DevExpress.XtraEditors
Imports Galvator.DT.CoreUI

Public Class ExcelReportDestinationQueryDialog
   Inherits GalvatorDialog

   Public Shared Function QueryUser( _
      p_Context As AddinContext, p_ParentForm As Windows.Forms.Form, ByRef p_ColorScheme As ReportColorScheme, _
      ByRef p_Selection As ReportExcelWorkbookType, ByRef p_ExportActiveTableOnly As Boolean, Optional p_KnownNumberOfWorksheets As Integer = -1) As Boolean
      ' Using disposes the form on both return paths.
      Using newForm As New ExcelReportDestinationQueryDialog(p_Context, p_KnownNumberOfWorksheets)
         newForm.ReportDestination = p_Selection
         newForm.ExportActiveTableOnly = p_ExportActiveTableOnly

         ' On Cancel the ByRef arguments keep their incoming values and False is returned.
         If (p_Context.DisplayModalDialog(newForm, p_ParentForm, Nothing) = DialogResult.Cancel) Then Return False

         ' The colour scheme is not offered in this dialog; whatever the caller passed is replaced
         ' by OfficeTheme.
         p_ColorScheme = ReportColorScheme.OfficeTheme
         p_Selection = newForm.ReportDestination
         p_ExportActiveTableOnly = newForm.ExportActiveTableOnly

         Return True
      End Using
   End Function

   Public Sub New(p_Context As AddinContext, p_KnownNumberOfWorksheets As Integer)
      MyBase.New(p_Context)

      InitializeComponent()
      HelpButtonVisible = False

      ' With the default of -1, or with 0 or 1 worksheets, the checkbox stays disabled, but its
      ' preset Checked value still flows back through QueryUser.
      DXCheckExportActiveTableOnly.Enabled = p_KnownNumberOfWorksheets > 1

      With DXRadioGroupPlacement
         .Properties.ItemVertAlignment = RadioItemVertAlignment.Center
         .Properties.ItemsLayout = RadioGroupItemsLayout.Columns
      End With

      Text = Localizer.WindowCaption(Nothing, Nothing, Nothing, Nothing)
      Localizer.SetControlText(PalGroupPlacement, Nothing, Nothing, Nothing, Nothing, Nothing)
      Localizer.SetControlText(DXCheckExportActiveTableOnly, Nothing, Nothing, Nothing, Nothing, Nothing)
      Localizer.SetRadioButtonItems(DXRadioGroupPlacement, {"NewWorkbook", "ActiveWorkbook"})
   End Sub

   Public Property ReportDestination As ReportExcelWorkbookType
      Get
         ' Index 0 and 1 follow the item order given to SetRadioButtonItems in the constructor; no
         ' selection (-1) throws.
         Select Case DXRadioGroupPlacement.SelectedIndex
            Case 0
               Return ReportExcelWorkbookType.NewWorkbook
            Case 1
               Return ReportExcelWorkbookType.ActiveWorkbook
            Case Else
               Throw New ArgumentOutOfRangeException("ReportDestination")
         End Select

      End Get
      Set(p_Value As ReportExcelWorkbookType)
         Dim selectedIndex As Integer
         Select Case p_Value
            Case ReportExcelWorkbookType.ActiveWorkbook
               selectedIndex = 1
            Case ReportExcelWorkbookType.NewWorkbook
               selectedIndex = 0
            ' Any other enum value falls back to a new workbook.
            Case Else
               selectedIndex = 0
         End Select
         DXRadioGroupPlacement.SelectedIndex = selectedIndex
      End Set
   End Property

   Public Property ExportActiveTableOnly As Boolean
      Get
         Return DXCheckExportActiveTableOnly.Checked
      End Get
      Set(value As Boolean)
         DXCheckExportActiveTableOnly.Checked = value
      End Set
   End Property

   Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As EventArgs)
      ' A result of OK is what lets QueryUser get past its Cancel check and copy the values out.
      DialogResult = DialogResult.OK
   End Sub

End Class
