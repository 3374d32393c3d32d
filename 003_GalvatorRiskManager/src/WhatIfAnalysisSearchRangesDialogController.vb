Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

Imports XL = Microsoft.Office.Interop.Excel

''' <summary>
''' Lets the user rename the what-if search ranges and select their Excel ranges.
''' </summary>
Friend Class WhatIfAnalysisSearchRangesDialogController
    Inherits DialogController

    Private WithEvents m_View As IWhatIfAnalysisSearchRangesDialog

    ' ctor
    Private Sub New(p_Form As WhatIfAnalysisSearchRangesDialog)
        MyBase.New(p_Form)
        ' Store references to our View 
        m_View = p_Form
        ' set the fields 
        Dim config As WhatIfAnalysisSearchRangesDialogConfiguration = m_View.DialogConfiguration
        config.Fields = New RiskFieldInfoCollection(Form.Name, Form.Text)

        With config.Fields
            ' The first five columns are hidden. They carry each row's data through the grid,
            ' and only Name is shown and can be edited.
            .Add(New RiskFieldInfo("Checked", "Checked", -1) With {.DataType = PalFieldDataType.Boolean, .Visible = False})
            .Add(New RiskFieldInfo("Id", "Id", -1) With {.DataType = PalFieldDataType.[Integer], .Visible = False})
            .Add(New RiskFieldInfo("ParentId", "ParentId", -1) With {.DataType = PalFieldDataType.[Integer], .Visible = False})
            .Add(New RiskFieldInfo("SearchLevel", "SearchLevel", -1) With {.DataType = PalFieldDataType.[Integer], .Visible = False})
            .Add(New RiskFieldInfo("ExcelRange", "ExcelRange", -1) With {.DataType = PalFieldDataType.XLRange, .Visible = False})
            .Add(New RiskFieldInfo("Name", "Name", -1) With {.DataType = PalFieldDataType.DisplayString, .AllowEdit = True})
        End With
    End Sub

    ''' <summary>
    ''' Display the dialog and get the results.
    ''' </summary>
    ''' <param name="p_SearchRanges">Set of search ranges in simulation that can be toggled on and off</param>
    ''' <param name="p_Parent">The parent form (may be Nothing)</param>
    ''' <returns>True if OK was pressed, false otherwise</returns>
    Public Shared Function Display(ByRef p_SearchRanges As IEnumerable(Of WhatIfAnalysisSearchRange), _
                                   Optional ByVal p_Parent As Form = Nothing) As Boolean
        Using theForm As New WhatIfAnalysisSearchRangesDialog(g_Context)
            Dim controller As New WhatIfAnalysisSearchRangesDialogController(theForm)
            Return controller.DisplayDialog(p_SearchRanges, p_Parent)
        End Using
    End Function

    ''' <summary>
    ''' Display the dialog and get the results.
    ''' </summary>
    ''' <param name="p_Parent">The parent form (may be Nothing)</param>
    ''' <param name="p_SearchRanges">Set of search ranges in simulation that can be toggled on and off</param>
    ''' <returns>True if OK was pressed, false otherwise</returns>
    Private Function DisplayDialog(ByRef p_SearchRanges As IEnumerable(Of WhatIfAnalysisSearchRange), ByVal p_Parent As Form) As Boolean
        ' Fill in the form's state
        m_View.SetDialogState(p_SearchRanges)
        ' Any result other than OK leaves p_SearchRanges exactly as the caller passed it.
        If g_Context.DisplayModalDialog(Me, p_Parent) <> Windows.Forms.DialogResult.OK Then
            Return False
        End If
        ' OK was pressed.  Save our state.
        m_View.GetDialogState(p_SearchRanges)
        Return True
    End Function


    Private Sub DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs,
                                          ByVal p_CurrentRange As XL.Range) Handles m_View.DisplayExcelRangeSelector

        Dim xlApp As XL.Application = g_Context.ExcelApplication
        Dim activeWorkbook As XL.Workbook = xlApp.ActiveWorkbook
        ' The range's own workbook is compared with the active one to choose how the selector
        ' is shown.
        Dim rangeWorkbook As XL.Workbook = XLRange.ParentWorkbook(p_CurrentRange)

        ' On Excel 2013 and later, when the current range lies in another workbook, the range
        ' is selected and the selector is invoked only while the dialog is temporarily closed.
        If XLApplication.VersionNaive(xlApp) >= XLMajorVersion.Excel2013 AndAlso _
           Not XLWorkbook.Equivalent(activeWorkbook, rangeWorkbook) Then
            ' case where we are at a later version and we are selecting a range
            ' from a workbook that is not our own.
            Me.CloseTemporarily(
                 Sub()
                     XLRange.SetAsSelection(p_CurrentRange)
                     p_Args.Invoke()
                 End Sub)
        Else
            ' Otherwise the range is selected while the dialog is still open, and the dialog
            ' is then closed to show the range selector.
            XLRange.SetAsSelection(p_CurrentRange)
            Me.CloseTemporarilyToDisplayRangeSelector(p_Args)
        End If
    End Sub
End Class
