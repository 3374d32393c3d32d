Imports Galvator.DecisionTools.Core

''' <summary>
''' Ties the shared host context to this product. The base class does the common work, and each
''' override here adds its own product-specific notification.
''' </summary>
Public Class RiskAppContext
    Inherits DecisionToolsContext

    ''' <summary>
    ''' Constructor for the @RISK application context.
    ''' </summary>
    ''' <param name="p_Language">Language ID</param>
    ''' <param name="p_ExcelApplication"><b>Microsoft.Office.Interop.Excel.Application</b> object returned from the automation</param>
    ''' <param name="p_OLProcessID">Process ID for Excel.</param>
    Public Sub New(ByVal p_Language As PalLanguageID, ByVal p_ExcelApplication As Microsoft.Office.Interop.Excel.Application, ByVal p_OLProcessID As Integer)
        MyBase.New(GalvatorProduct.Risk, p_Language, p_ExcelApplication, p_OLProcessID, _
          True, Root.Risk.Internal.GraphWatermarkText)
    End Sub


    ''' <summary>
    ''' The base class prepares the form first. Only then is the automation layer told that a modal
    ''' dialog is about to show.
    ''' </summary>
    Public Overrides Sub PrepareToDisplayModalForm(ByVal p_Form As System.Windows.Forms.Form, ByRef p_FormComponents As System.ComponentModel.IContainer)
        MyBase.PrepareToDisplayModalForm(p_Form, p_FormComponents)
        Root.Risk.Internal.ModalDotNetDialogPrepareToDisplay()
    End Sub

    ''' <summary>
    ''' Indicate to the automation layer that a modal dialog has been closed.
    ''' </summary>
    ''' <param name="p_Form">The form that was closed</param>
    Public Overrides Sub ModalFormClosed(ByVal p_Form As System.Windows.Forms.Form)
        MyBase.ModalFormClosed(p_Form)
        Root.Risk.Internal.ModalDialogClosed()
    End Sub

    ''' <summary>
    ''' Indicate to the automation layer that a modeless form is being displayed.
    ''' </summary>
    ''' <param name="p_Form">The form that was displayed</param>
    Public Overrides Sub ModelessFormShown(ByVal p_Form As System.Windows.Forms.Form)
        MyBase.ModelessFormShown(p_Form)
        ' The handle registered here is removed again in ModelessFormClosed, so both calls must
        ' receive the same form.
        Root.Risk.Internal.RegisteredWindows.Add(p_Form.Handle)
    End Sub

    ''' <summary>
    ''' Indicate to the automation layer that a modeless form has been closed.
    ''' </summary>
    ''' <param name="p_Form">The form that was closed</param>
    Public Overrides Sub ModelessFormClosed(ByVal p_Form As System.Windows.Forms.Form)
        MyBase.ModelessFormClosed(p_Form)
        Root.Risk.Internal.RegisteredWindows.Remove(p_Form.Handle)
    End Sub


    ''' <summary>
    ''' Retrieves our report workbook
    ''' </summary>
    Public Overrides Function GetReportWorkbook() As ExcelReportWorkbook
        ' Any placement other than the two handled below throws, so wkbk is never Nothing once the
        ' Select ends.
        Dim wkbk As ExcelReportWorkbook = Nothing
        Select Case Root.Risk.ApplicationSettings.ReportPlacement
            Case AtRiskOL7.RiskReportPlacement.RiskActiveWorkbook
                wkbk = New ExcelReportWorkbook(Me.ExcelApplication, "Risk", Me.ExcelApplication.ActiveWorkbook, Root.Risk.ApplicationSettings.ReportReuseNewWorkbook, Me.Language)
            Case AtRiskOL7.RiskReportPlacement.RiskNewWorkbook
                ' No existing workbook is passed here, unlike the active-workbook case above.
                wkbk = New ExcelReportWorkbook(Me.ExcelApplication, "Risk", Nothing, Root.Risk.ApplicationSettings.ReportReuseNewWorkbook, Me.Language)
            Case Else
                Throw New ArgumentOutOfRangeException("ReportPlacement")
        End Select
        ' Old report sheets are cleared only after the target workbook is chosen, so the clearing
        ' applies to whichever workbook was picked.
        If Root.Risk.ApplicationSettings.ReportOverwriteExisting Then
            wkbk.DeleteReportWorksheets(False)
        End If

        Return wkbk
    End Function

    Public Overrides Sub ChartInExcel(p_Graph As Object)
        Root.Risk.Internal.ChartInExcelNET(p_Graph, Nothing, Nothing)
    End Sub


End Class
