' Shows a modal dialog over a data viewer window that lists thirteen summary columns as checkable
' entries, each starting with the enabled state and the P1/P2 percentile values held in a settings
' object. ShowWindow stores the parent, context and settings, localizes and scales the form, fills
' the list and shows it; the settings are passed to GetValuesFromDialog only when the dialog
' closes with OK. Only the two percentile entries can be redefined, through a prompt that parses a
' percentage. A separate command applies the dialog to a clone of the settings and hands its
' serialized form to the parent as new application defaults.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel
Imports Galvator.DecisionTools.Core
Imports Microsoft.VisualBasic.CompilerServices

''' <summary>
''' A modal dialog that lets the user configure the contents of the
''' columns in the DataViewer summary grid.
''' </summary>
Partial Friend Class DataViewerSummaryColumnConfigurationDialog

#Region "Display logic"
    ''' <summary>
    ''' Fields are assigned before LocalizeDialog because it reads the language from m_AppContext.
    ''' The Finally block disposes the form whatever the outcome, so each instance can be shown only
    ''' once. The return value is True only for OK, the same case in which p_Settings is written.
    ''' </summary>
    Public Function ShowWindow(ByVal p_Parent As DataViewerWindow, ByVal p_AppContext As DecisionToolsContext, ByVal p_Settings As DataViewerSettings, ByVal p_UseCumulativeDescendingPercentiles As Boolean) As Boolean
        Try
            m_Parent = p_Parent
            m_AppContext = p_AppContext
            m_Settings = p_Settings
            m_UseCumulativeDescendingPercentiles = p_UseCumulativeDescendingPercentiles
            Me.LocalizeDialog()
            WinFormUtil.ScaleControlsForHighDPI(Me)
            PutValuesIntoDialog(p_Settings)
            UpdateDialog()
            Me.ShowDialog(New WinWrapperX(p_Parent.Handle))
            If (Me.DialogResult = System.Windows.Forms.DialogResult.OK) Then Me.GetValuesFromDialog(p_Settings)
            Return Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Finally
            m_Parent = Nothing
            m_Settings = Nothing
            MyBase.Dispose()
        End Try
    End Function

    Private Sub DialogBeingShown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        m_AppContext.PrepareToDisplayModalForm(Me, Me.Container)
    End Sub

    Private Sub DialogClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        m_AppContext.ModalFormClosed(Me)
    End Sub

    ''' <summary>
    ''' The list index equals the column's enum value for indices 0 to 12, which
    ''' CheckedListColumns_SelectedColumn relies on when it converts SelectedIndex back to a column.
    ''' Only P1 and P2 carry a percentile, and every other entry gets 0.
    ''' </summary>
    Private Sub PutValuesIntoDialog(ByVal p_Settings As DataViewerSettings)
        With Me.CheckedListColumns
            .Items.Clear()
            For Index As Integer = 0 To 12
                Dim Column As DataViewerSummaryColumn = CType(Index, DataViewerSummaryColumn)
                Dim P As Double
                Select Case Column
                    Case DataViewerSummaryColumn.P1 : P = p_Settings.SummaryViewP1
                    Case DataViewerSummaryColumn.P2 : P = p_Settings.SummaryViewP2
                    Case Else : P = 0
                End Select
                .Items.Add(New ListDisplayItem(Column, m_UseCumulativeDescendingPercentiles, P, m_AppContext.Language), p_Settings.SummaryViewColumn(Column))
            Next Index
        End With
    End Sub

    ''' <summary>
    ''' The Redefine button is enabled only while P1 or P2 is selected, because those are the only
    ''' entries with a percentile to change.
    ''' </summary>
    Private Sub UpdateDialog()
        Dim Column As DataViewerSummaryColumn = Me.CheckedListColumns_SelectedColumn
        Me.ButtonRedefine.Enabled = (Column = DataViewerSummaryColumn.P1 Or Column = DataViewerSummaryColumn.P2)
    End Sub

    ''' <summary>
    ''' At least one column must stay checked, and the error is shown against the list control.
    ''' </summary>
    Private Function ValidateDialog() As Boolean
        If Me.CheckedListColumns.CheckedItems.Count < 1 Then
            m_AppContext.DisplayDialogError(Me, m_StringServer.GetResourceString("*ValidationMessage_SelectAtLeastOneColumn"), Me.CheckedListColumns)
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub LocalizeDialog()
        m_StringServer = Localization.CreateStringServer("Galvator.DecisionTools.Graphing.StringResources", m_AppContext.Language, GetType(DataViewerSummaryColumnConfigurationDialog).Assembly, "DataViewerSummaryColumnConfigurationDialog_")
        Me.Text = m_StringServer.GetResourceString("*WindowCaption")

        Me.ToolTips.SetToolTip(Me.CommandApplicationDefaults, m_StringServer.GetCommonString(CommonString.ToolTip_SetThisDialogAsDefault))

        Me.ButtonOK.Text = m_StringServer.GetCommonString(CommonString.Button_OK)
        Me.ButtonCancel.Text = m_StringServer.GetCommonString(CommonString.Button_Cancel)
        Me.ButtonRedefine.Text = m_StringServer.GetResourceString("*ButtonText_Redefine")

        m_AppContext.ApplyRecommendedFontToFormControls(Me)
    End Sub


#End Region

#Region "Control event handlers"
    Private Sub CheckedListColumns_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles CheckedListColumns.SelectedIndexChanged
        Me.UpdateDialog()
    End Sub

#End Region

#Region "Additional properties and methods"
    ''' <summary>
    ''' This assumes the list order set up in PutValuesIntoDialog. A list with no selection yields
    ''' the cast of -1.
    ''' </summary>
    Private ReadOnly Property CheckedListColumns_SelectedColumn() As DataViewerSummaryColumn
        Get
            Return CType(Me.CheckedListColumns.SelectedIndex, DataViewerSummaryColumn)
        End Get
    End Property

    ''' <summary>
    ''' Setting DialogResult back to None stops a modal form from closing, so the user stays in the
    ''' dialog after a validation error.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As System.EventArgs) Handles ButtonOK.Click
        ' Do validation
        If Not Me.ValidateDialog() Then Me.DialogResult = System.Windows.Forms.DialogResult.None
    End Sub

    ''' <summary>
    ''' The prompt repeats until the value lies strictly between 0 and 100 percent, and an empty
    ''' answer leaves the entry unchanged. For example, "95%" becomes "95" and then 0.95.
    ''' </summary>
    Private Sub ButtonRedefine_Click(sender As Object, e As System.EventArgs) Handles ButtonRedefine.Click
        Dim Column As DataViewerSummaryColumn = Me.CheckedListColumns_SelectedColumn
        Dim s As String = Me.CheckedListColumns.SelectedItem.ToString

        Dim P As Double
        Do
            Dim NumberAsString As String = WindowsUtil.InputBox(m_AppContext, m_StringServer.GetResourceString("*PromptMessage_SpecifyPercentile"), s)
            If NumberAsString = "" Then Exit Sub
            NumberAsString = StringUtil.RemoveTrailingString(NumberAsString, "%")
            NumberAsString = Trim(NumberAsString)
            If IsNumeric(NumberAsString) Then
                P = CDbl(NumberAsString) / 100
                If (P > 0.0) And (P < 1.0) Then Exit Do
            End If
        Loop

        ' In descending mode the typed value is stored as its complement, so 95 becomes 0.05. Only
        ' the list item changes here, and the settings are updated only when the dialog is
        ' accepted.
        If m_UseCumulativeDescendingPercentiles Then P = 1.0 - P
        CType(Me.CheckedListColumns.SelectedItem, ListDisplayItem).P = P
        ' Refresh redraws the entries, which calls ToString again so the new percentile shows in
        ' the label.
        Me.CheckedListColumns.Refresh()
    End Sub

    ''' <summary>
    ''' Each list entry keeps its column and percentile so that its label can be rebuilt whenever P
    ''' changes.
    ''' </summary>
    Private Class ListDisplayItem
        Public Sub New(ByVal p_Column As DataViewerSummaryColumn, ByVal p_UseCumulativeDescendingPercentiles As Boolean, ByVal p_P As Double, ByVal p_Language As PalLanguageID)
            m_Column = p_Column
            m_UseCumulativeDescendingPercentiles = p_UseCumulativeDescendingPercentiles
            m_P = p_P
            m_Language = p_Language
        End Sub
        Public Property P() As Double
            Get
                Return m_P
            End Get
            Set(ByVal value As Double)
                m_P = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return DataViewerSettings.ColumnDisplayText(m_Column, m_UseCumulativeDescendingPercentiles, m_P, m_Language)
        End Function

        Private m_Column As DataViewerSummaryColumn
        Private m_UseCumulativeDescendingPercentiles As Boolean
        Private m_P As Double
        Private m_Language As PalLanguageID
    End Class


#End Region

#Region "Application defaults stuff"
    ''' <summary>
    ''' The check and the confirmation happen before anything is changed. Cloning leaves m_Settings
    ''' untouched, so this command does not affect what OK or Cancel later return.
    ''' </summary>
    Private Sub CommandApplicationDefaults_Click(sender As Object, e As System.EventArgs) Handles CommandApplicationDefaults.Click
        If Not ValidateDialog() Then Exit Sub
        If Not m_AppContext.DisplayDialogYesNoQuery(Me, m_StringServer.GetResourceString("*ConfirmationMessage_MakeSettingsDefaults")) Then Return
        Dim NewSettings As DataViewerSettings = m_Settings.Clone
        GetValuesFromDialog(NewSettings)
        m_Parent.RaiseApplicationDefaultsChangedEvent(NewSettings.ApplicationDefaultsSerializationBlob)
    End Sub

#End Region

#Region "Member variables"
    ''' <summary>
    ''' These fields are valid only while ShowWindow is running, and its Finally block clears
    ''' m_Parent and m_Settings.
    ''' </summary>
    Private m_Parent As DataViewerWindow
    Private m_Settings As DataViewerSettings
    Private m_UseCumulativeDescendingPercentiles As Boolean

    Private m_StringServer As StringServer
#End Region
End Class
