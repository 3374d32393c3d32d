Imports System.ComponentModel
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

''' <summary>
''' Shows, for each cell Function Swap is about to change, the formulas it could hold (before and after the swap,
''' the current one, the recommended one and one the user types) and lets the user choose which one is applied.
''' Cells locked in a project model sheet keep their choice.
''' </summary>
Public Class FunctionSwapPreviewDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IFunctionSwapPreviewDialog

    Private Shared ReadOnly s_Formulas As FunctionSwapPreviewFormula() = CType([Enum].GetValues(GetType(FunctionSwapPreviewFormula)), FunctionSwapPreviewFormula())

    ''' <summary>One formula of one cell: a grid row. Apply and Formula read and write the cell's preview.</summary>
    Friend Class PreviewRow
        Private ReadOnly m_Previews As FunctionSwapPreview()
        Private ReadOnly m_Index As Integer
        Friend ReadOnly Kind As FunctionSwapPreviewFormula

        Public Sub New(p_Previews As FunctionSwapPreview(), p_Index As Integer, p_Kind As FunctionSwapPreviewFormula, p_KindText As String)
            m_Previews = p_Previews
            m_Index = p_Index
            Kind = p_Kind
            PreviewType = p_KindText
        End Sub

        Public ReadOnly Property Worksheet As String
            Get
                Return m_Previews(m_Index).Worksheet
            End Get
        End Property
        Public ReadOnly Property Cell As String
            Get
                Return m_Previews(m_Index).Cell
            End Get
        End Property
        Public ReadOnly Property PreviewType As String
        Public ReadOnly Property IsLocked As Boolean
            Get
                Return m_Previews(m_Index).IsLocked
            End Get
        End Property

        ''' <summary>Checking a row chooses its formula for the cell (and so unchecks the cell's other rows).</summary>
        Public Property Apply As Boolean
            Get
                Return m_Previews(m_Index).Selection = Kind
            End Get
            Set(value As Boolean)
                If value Then m_Previews(m_Index).Selection = Kind
            End Set
        End Property

        Public Property Formula As String
            Get
                With m_Previews(m_Index)
                    Select Case Kind
                        Case FunctionSwapPreviewFormula.BeforeSwap : Return .BeforeSwap
                        Case FunctionSwapPreviewFormula.AfterSwap : Return .AfterSwap
                        Case FunctionSwapPreviewFormula.Current : Return .Current
                        Case FunctionSwapPreviewFormula.Recommended : Return .Recommended
                        Case Else : Return .Other
                    End Select
                End With
            End Get
            Set(value As String)
                If Kind = FunctionSwapPreviewFormula.Other Then m_Previews(m_Index).Other = value
            End Set
        End Property
    End Class

    Private m_Context As RiskContext
    Private ReadOnly m_Configuration As New FunctionSwapInPreviewDialogConfiguration()
    Private m_Previews As FunctionSwapPreview() = {}
    Private ReadOnly m_Rows As New BindingList(Of PreviewRow)()

    Public Event GenerateReportRequested(p_ReportType As ReportDestinationType) Implements IFunctionSwapPreviewDialog.GenerateReportRequested

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        InitializeComponent()
        Dim l_Menu As New DXPopupMenu()
        For Each l_Type In {ReportDestinationType.Excel, ReportDestinationType.PDF, ReportDestinationType.Print}
            Dim l_Destination = l_Type
            l_Menu.Items.Add(New DXMenuItem(p_Context.EnumString(l_Destination), Sub() RaiseEvent GenerateReportRequested(l_Destination)))
        Next
        InitializeStandardDropDownButton(DXDropDownButtonReport, StandardDropDownButton.Export, l_Menu)
    End Sub

    Public ReadOnly Property DialogConfiguration As FunctionSwapInPreviewDialogConfiguration Implements IFunctionSwapPreviewDialog.DialogConfiguration
        Get
            Return m_Configuration
        End Get
    End Property

    ''' <summary>
    ''' A cell nobody has chosen for yet (choice Other with no formula typed) starts on the recommended formula, or,
    ''' when locked, on its current one; its typed formula starts as the recommended one.
    ''' </summary>
    Public Sub SetDialogState(p_Workbook As String, p_Previews As IEnumerable(Of FunctionSwapPreview)) Implements IFunctionSwapPreviewDialog.SetDialogState
        If DXGridViewPreview.Columns.Count = 0 AndAlso m_Configuration.Fields IsNot Nothing Then ApplyCustomizationsToGridView()
        Text = String.Format("{0} - {1}", Text.Split({" - "}, StringSplitOptions.None)(0), p_Workbook)
        m_Previews = p_Previews.ToArray()
        m_Rows.Clear()
        For l_Index = 0 To m_Previews.Length - 1
            If m_Previews(l_Index).Selection = FunctionSwapPreviewFormula.Other AndAlso m_Previews(l_Index).Other Is Nothing Then
                m_Previews(l_Index).Other = m_Previews(l_Index).Recommended
                m_Previews(l_Index).Selection = If(m_Previews(l_Index).IsLocked, FunctionSwapPreviewFormula.Current, FunctionSwapPreviewFormula.Recommended)
            End If
            For Each l_Kind In s_Formulas
                m_Rows.Add(New PreviewRow(m_Previews, l_Index, l_Kind, m_Context.EnumString(l_Kind)))
            Next
        Next
        DXGridViewPreview.RefreshData()
        DXGridViewPreview.ExpandAllGroups()
    End Sub

    Public Sub GetDialogState(ByRef p_Previews As IEnumerable(Of FunctionSwapPreview)) Implements IFunctionSwapPreviewDialog.GetDialogState
        DXGridViewPreview.CloseEditor()
        p_Previews = m_Previews.ToArray()
    End Sub

    Public Sub GenerateReport(p_Report As Report) Implements IFunctionSwapPreviewDialog.GenerateReport
        p_Report.GenerateGridReport(m_Context, Me, DXGridViewPreview)
    End Sub

    ''' <summary>One bound column per configured field; Worksheet and Cell group the rows as the fields ask.</summary>
    Private Sub ApplyCustomizationsToGridView()
        With DXGridViewPreview
            MainUI.Utilities.ApplyGridViewDefaults(m_Context, DXGridViewPreview, True)
            .GridControl.ForceInitialize()
            .Columns.Clear()
            For Each l_Field As RiskFieldInfo In m_Configuration.Fields
                Dim l_Column = DXGridUtil.AddUnboundGridColumn(DXGridViewPreview, l_Field, True)
                l_Column.UnboundType = DevExpress.Data.UnboundColumnType.Bound
                If l_Field.GroupEnabled AndAlso l_Field.GroupIndex >= 0 Then l_Column.GroupIndex = l_Field.GroupIndex
            Next
            .GridControl.DataSource = m_Rows
        End With
    End Sub

    ''' <summary>A locked cell takes no edit; only the typed (Other) formula can be edited.</summary>
    Private Sub DXGridViewPreview_ShowingEditor(sender As Object, e As CancelEventArgs) Handles DXGridViewPreview.ShowingEditor
        Dim l_Row = TryCast(DXGridViewPreview.GetFocusedRow(), PreviewRow)
        If l_Row Is Nothing OrElse l_Row.IsLocked Then
            e.Cancel = True
        ElseIf DXGridViewPreview.FocusedColumn IsNot Nothing AndAlso DXGridViewPreview.FocusedColumn.FieldName = "Formula" Then
            e.Cancel = (l_Row.Kind <> FunctionSwapPreviewFormula.Other)
        End If
    End Sub

    ''' <summary>A change of choice shows in the cell's other rows too.</summary>
    Private Sub DXGridViewPreview_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles DXGridViewPreview.CellValueChanged
        If e.Column IsNot Nothing AndAlso e.Column.FieldName = "Apply" Then DXGridViewPreview.RefreshData()
    End Sub

End Class
