' Shows a modal dialog that lets the user pick variables from a DataSet using a checkbox grid,
' with one row per DataSet item. ShowWindow stores its arguments, localizes the form, fills the
' grid with the caller's current selection checked, and then blocks on ShowDialog. When OK is
' pressed, ValidateDialog must accept the checked rows; otherwise the dialog stays open. After an
' OK result, the checked rows are read back by index into a new list that replaces the caller's
' ByRef list. The Finally block disposes the form, so each instance can be shown only once.
Option Strict On
Option Explicit On
Option Infer On

Imports System
Imports Galvator.DecisionTools
Imports Galvator.DecisionTools.Core

Public Class DataViewerSelectVariablesDialog

    ' Parent window
    Private m_Parent As DataViewerWindow
    Private m_DataSet As DataSet

    ''' <summary>
    ''' A negative value means there is no upper limit; the default of -1 skips the maximum check
    ''' entirely.
    ''' </summary>
    Private m_MaximumAllowed As Integer

    ' Application Context and localization
    Private m_AppContext As DecisionToolsContext
    Private m_StringServer As StringServer

#Region "Form Lifetime Management"


    ''' <summary>
    ''' Initialize a new instance
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' We are called to show our window
    ''' </summary>
    Public Function ShowWindow(ByVal p_Parent As DataViewerWindow, _
                               ByVal p_AppContext As DecisionToolsContext, _
                               ByVal p_DataSet As DataSet, _
                               ByRef p_SelectedList As List(Of DataVariable), _
                               Optional ByVal p_MaximumAllowed As Integer = -1 _
                               ) As Boolean

        Try
            Me.m_Parent = p_Parent
            Me.m_AppContext = p_AppContext
            Me.m_DataSet = p_DataSet
            Me.m_MaximumAllowed = p_MaximumAllowed

            ' This must run before the grid is initialized, because it creates m_StringServer,
            ' which supplies the grid's column headers.
            Me.LocalizeForm()
            WinFormUtil.ScaleControlsForHighDPI(Me)

            ' initialize controls
            Me.GridVariables_InitializeControl(p_DataSet, p_SelectedList)

            ' This blocks until the dialog closes; ButtonOK_Click decides whether an OK result is
            ' allowed to stand.
            Me.ShowDialog(New WinWrapperX(p_Parent.Handle))

            ' If OK is clicked then return true
            If (Me.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                ' The caller's list is replaced only on OK; after Cancel, the list passed in is
                ' left exactly as it was.
                p_SelectedList = Me.GridVariables_GetSelectedItems(Me.m_DataSet)
            End If

            Return Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Finally
            ' This runs even if an exception escapes, clearing references and disposing the form,
            ' so a new instance is needed for every showing.
            Me.m_Parent = Nothing
            Me.m_DataSet = Nothing
            Me.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Called when the window is displayed
    ''' </summary>
    Private Sub DataViewerSelectOverlayCurves_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.m_AppContext.PrepareToDisplayModalForm(Me, Me.Container)
    End Sub

    ''' <summary>
    ''' Called when the form is closing
    ''' </summary>
    Private Sub DataViewerSelectOverlayCurves_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.m_AppContext.ModalFormClosed(Me)
    End Sub

    ''' <summary>
    ''' Validate the dialog data
    ''' </summary>
    Private Function ValidateDialog() As Boolean
        Dim list As List(Of DataVariable)
        list = Me.GridVariables_GetSelectedItems(Me.m_DataSet)
        If (list.Count = 0) Then
            Me.m_AppContext.DisplayDialogError(Me, Me.m_StringServer.GetResourceString("*ValidationMessage_SelectAtLeastOneVariable", Nothing, Nothing, Nothing), Me.GridVariables, Nothing)
            Return False

        ElseIf (Me.m_MaximumAllowed >= 0) And (list.Count > Me.m_MaximumAllowed) Then
            ' The limit is passed as the message argument; for example, with a maximum of 2 and
            ' three checked rows, this error appears and the dialog stays open.
            Me.m_AppContext.DisplayDialogError(Me, Me.m_StringServer.GetResourceString("*ValidationMessage_SelectAtMostXVariables", Me.m_MaximumAllowed, Nothing, Nothing), Me.GridVariables, Nothing)
            Return False
        End If

        Return True
    End Function

#End Region

    Private Sub LocalizeForm()
        Me.m_StringServer = Localization.CreateStringServer( _
            "Galvator.DecisionTools.Graphing.StringResources", _
            Me.m_AppContext.Language, _
            GetType(DataViewerSummaryColumnConfigurationDialog).Assembly, _
            "DataViewerSelectVariablesDialog_")

        ' localize caption
        Me.Text = Me.m_StringServer.GetResourceString("*WindowCaption", Nothing, Nothing, Nothing)

        ' localize buttons
        Me.ButtonOK.Text = Me.m_StringServer.GetCommonString(CommonString.Button_OK, Nothing, Nothing, Nothing)
        Me.ButtonCancel.Text = Me.m_StringServer.GetCommonString(CommonString.Button_Cancel, Nothing, Nothing, Nothing)
        Me.m_AppContext.ApplyRecommendedFontToFormControls(Me)
    End Sub

#Region "GridVariables"


    Private Sub GridVariables_InitializeControl(ByVal p_DataSet As DataSet, ByVal p_SelectedList As List(Of DataVariable))
        Dim selected As Boolean
        Dim row As Integer
        Dim v As DataVariable

        With Me.GridVariables
            .SuspendLayout()
            DGVUtil.InitializeControl(Me.GridVariables, False)
            DGVUtil.AddCheckBoxColumn(Me.GridVariables, "Selector") ' no header
            DGVUtil.AddTextColumn(Me.GridVariables, "Variable", Me.m_StringServer.GetResourceString("*ColumnHeader_Variable", Nothing, Nothing, Nothing), -1, True, True)
            DGVUtil.AddTextColumn(Me.GridVariables, "Type", Me.m_StringServer.GetResourceString("*ColumnHeader_Type", Nothing, Nothing, Nothing), -1, True, False)

            ' Grid row i always maps to DataSet item i, and GridVariables_GetSelectedItems depends
            ' on this index alignment.
            .RowCount = p_DataSet.Count
            .RowHeadersVisible = False
            For row = 0 To p_DataSet.Count - 1
                v = p_DataSet.Item(row)
                ' A row starts checked when the caller's list contains the same DataVariable,
                ' using the list's equality comparison.
                selected = p_SelectedList.Contains(v)
                .Rows(row).Cells(0).Value = selected
                .Rows(row).Cells(1).Value = v.Name
                .Rows(row).Cells(2).Value = v.ParsedNumberFormat.CategoryText(Me.m_AppContext.Language)
            Next
            .ResumeLayout()
        End With
    End Sub

    ''' <summary>
    ''' Enumerates the selected items in the GridVariables
    ''' </summary>
    Private Function GridVariables_GetSelectedItems(ByVal p_DataSet As DataSet) As List(Of DataVariable)
        GridVariables_GetSelectedItems = New List(Of DataVariable)
        For i As Integer = 0 To p_DataSet.Count - 1
            ' DirectCast requires each checkbox cell to hold a Boolean, which
            ' GridVariables_InitializeControl sets for every row.
            If DirectCast(Me.GridVariables.Rows(i).Cells(0).Value, Boolean) = True Then
                GridVariables_GetSelectedItems.Add(p_DataSet.Item(i))
            End If
        Next
    End Function

    ''' <summary>
    ''' Handle a change in the way things are selected
    ''' </summary>
    Private Sub GridVariables_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridVariables.CellClick
        ' Clicks outside the checkbox column are ignored, and so are header clicks, whose row
        ' index is -1.
        If e.ColumnIndex <> 0 OrElse e.RowIndex < 0 Then Return
        Dim value As Boolean = Not DirectCast(Me.GridVariables.Rows(e.RowIndex).Cells(0).Value, Boolean)
        Me.GridVariables.Rows(e.RowIndex).Cells(0).Value = value
        ' Committing the edit right away makes the toggled value the one that
        ' GridVariables_GetSelectedItems reads when OK is pressed.
        Me.GridVariables.EndEdit()
    End Sub


#End Region

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        ' Validate the data in the dialog
        If Not Me.ValidateDialog() Then
            ' Setting the result back to None cancels the close, so the modal dialog stays up and
            ' the user can correct the selection.
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
    End Sub

End Class
