Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

''' <summary>
''' Lists the distribution fits of the open workbooks; selecting one shows its data, and the buttons start a new fit,
''' go to a fit or delete it (the controller does the work).
''' </summary>
Public Class FitManagerDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IFitManagerDialog

    Private m_Context As RiskContext
    Private m_Fits As New List(Of FitDefinition)

    Public Event SelectedFitChanged() Implements IFitManagerDialog.SelectedFitChanged
    Public Event CreateNewFit(ByVal p_BatchFit As Boolean) Implements IFitManagerDialog.CreateNewFit
    Public Event DeleteFit(ByVal p_FitDefinition As FitDefinition) Implements IFitManagerDialog.DeleteFit
    Public Event GotoFit(ByVal p_FitDefinition As FitDefinition) Implements IFitManagerDialog.GotoFit

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        InitializeComponent()
        OKButtonVisible = False
        CancelButtonText = m_Context.CommonString(DT.Core.CommonString.Close)
    End Sub

    ''' <summary>Fills the list; the fit selected before stays selected when it is still there.</summary>
    Public Sub ConfigureFits(ByVal p_Fits As IEnumerable(Of FitDefinition)) Implements IFitManagerDialog.ConfigureFits
        Dim l_Selected = SelectedFit
        m_Fits = p_Fits.ToList()
        ListViewFits.BeginUpdate()
        ListViewFits.Items.Clear()
        For Each l_Fit In m_Fits
            Dim l_Data As String = ""
            Dim l_Workbook As String = ""
            Try
                l_Data = XLRange.ToDialogDisplayString(l_Fit.DataRange)
                l_Workbook = l_Fit.ExcelWorkbook.Name
            Catch ex As Exception
                ' A fit whose data range was deleted is listed by name only.
            End Try
            ListViewFits.Items.Add(New ListViewItem({l_Fit.Name, l_Data, l_Workbook}))
        Next
        ListViewFits.EndUpdate()
        Dim l_Index = m_Fits.IndexOf(l_Selected)
        If l_Index < 0 AndAlso m_Fits.Count > 0 Then l_Index = 0
        If l_Index >= 0 Then ListViewFits.Items(l_Index).Selected = True
        UpdateDialog()
    End Sub

    Public ReadOnly Property SelectedFit As FitDefinition Implements IFitManagerDialog.SelectedFit
        Get
            If ListViewFits.SelectedIndices.Count = 0 Then Return Nothing
            Return m_Fits(ListViewFits.SelectedIndices(0))
        End Get
    End Property

    Private Sub UpdateDialog()
        DXButtonGoto.Enabled = SelectedFit IsNot Nothing
        DXButtonDelete.Enabled = SelectedFit IsNot Nothing
    End Sub

    Private Sub ListViewFits_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewFits.SelectedIndexChanged
        UpdateDialog()
        If SelectedFit IsNot Nothing Then RaiseEvent SelectedFitChanged()
    End Sub

    Private Sub DXButtonNewFit_Click(sender As Object, e As EventArgs) Handles DXButtonNewFit.Click, DXButtonNewBatchFit.Click
        RaiseEvent CreateNewFit(sender Is DXButtonNewBatchFit)
    End Sub

    Private Sub DXButtonGoto_Click(sender As Object, e As EventArgs) Handles DXButtonGoto.Click, ListViewFits.DoubleClick
        If SelectedFit IsNot Nothing Then RaiseEvent GotoFit(SelectedFit)
    End Sub

    ''' <summary>A fit is deleted only once the user confirms.</summary>
    Private Sub DXButtonDelete_Click(sender As Object, e As EventArgs) Handles DXButtonDelete.Click
        Dim l_Fit = SelectedFit
        If l_Fit IsNot Nothing AndAlso m_Context.DisplayFormYesNoQuery(Me, Localizer.Message("ConfirmDeleteFit", l_Fit.Name)) Then RaiseEvent DeleteFit(l_Fit)
    End Sub

End Class
