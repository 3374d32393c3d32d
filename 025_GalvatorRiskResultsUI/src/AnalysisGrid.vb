Imports System.Data
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main

''' <summary>
''' The input-by-output grid the sensitivity and scenario windows share: one row per input with
''' saved samples, ranked by the absolute value the window computes for the selected output, and
''' one value column per output of the shown simulation(s).
''' </summary>
Friend Class AnalysisGrid

    ''' <summary>
    ''' Every event except DragStarted is suppressed while m_PreventEvents is True.
    ''' </summary>
    Public Event OutputPicked(p_Output As SimulatedResult)
    Public Event InputFocused(p_Ref As SimulatedResultReference)
    Public Event OutputFocused(p_Ref As SimulatedResultReference)
    Public Event ScatterMatrixChecked(p_Checked As Boolean)
    Public Event DragStarted()

    ''' <summary>
    ''' The owning window supplies the Context that Update and AddReportItems read.
    ''' </summary>
    Private ReadOnly m_Window As ResultGridWindow
    Private WithEvents m_Grid As GridControl
    Private WithEvents m_View As GridView
    Private WithEvents m_ComboOutput As ComboBoxEdit
    Private WithEvents m_CheckScatter As CheckEdit
    ''' <summary>
    ''' Returns one value per input, indexed by input index. A Nothing array or one that is too
    ''' short leaves empty cells, and NaN values rank last.
    ''' </summary>
    Private ReadOnly m_Values As Func(Of SimulatedResult, Double())
    Private ReadOnly m_Table As New DataTable("Analysis")
    ''' <summary>
    ''' The outputs in column order: combo item N and grid column "ColN" both refer to m_Outputs(N).
    ''' </summary>
    Private ReadOnly m_Outputs As New List(Of SimulatedResult)
    ''' <summary>
    ''' Update re-selects this output by ItemIndex and SimulationIndex, not by reference, so the
    ''' choice survives rebuilt results.
    ''' </summary>
    Private m_SelectedOutput As SimulatedResult
    Private m_FocusedInput As SimulatedResultReference
    Private m_FocusedOutput As SimulatedResultReference
    Private m_PreventEvents As Boolean
    ''' <summary>
    ''' Point.Empty means no left-button press is waiting to become a drag.
    ''' </summary>
    Private m_DragStart As Point = Point.Empty

    ''' <summary>Creates the grid, the output choice and the scatter-matrix check, laid out in the window's main panel.</summary>
    Public Shared Sub CreateControls(p_Window As Form, p_Panel As Control, ByRef p_Grid As GridControl, ByRef p_View As GridView, ByRef p_Combo As ComboBoxEdit, ByRef p_Check As CheckEdit, ByRef p_Top As PanelControl)
        ' The new controls are returned ByRef so the caller can keep them and hand them on.
        p_Grid = New GridControl With {.Name = "DXGridMain", .Dock = DockStyle.Fill}
        p_View = New GridView With {.Name = "DXGridViewMain", .GridControl = p_Grid}
        p_View.OptionsView.ShowGroupPanel = False
        p_Grid.MainView = p_View
        p_Top = New PanelControl With {.Name = "DXPanelTop", .Dock = DockStyle.Top, .Height = 30}
        p_Combo = New ComboBoxEdit With {.Name = "DXComboOutput"}
        p_Combo.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        p_Combo.SetBounds(4, 4, 250, 20)
        p_Check = New CheckEdit With {.Name = "DXCheckScatterMatrix", .Text = "Scatter plot matrix"}
        p_Check.SetBounds(490, 4, 180, 20)
        p_Top.Controls.AddRange({p_Combo, p_Check})
        ' The fill grid is added before the top panel. Docking lays out the later-added panel
        ' first, so the panel takes the top strip and the grid fills the rest.
        p_Panel.Controls.Add(p_Grid)
        p_Panel.Controls.Add(p_Top)
        p_Window.ClientSize = New Size(800, 500)
    End Sub

    Public Sub New(p_Window As ResultGridWindow, p_Grid As GridControl, p_View As GridView, p_ComboOutput As ComboBoxEdit, p_CheckScatter As CheckEdit, p_Values As Func(Of SimulatedResult, Double()))
        m_Window = p_Window
        ' Assigning the WithEvents fields attaches the Handles methods below to these controls.
        m_Grid = p_Grid
        m_View = p_View
        m_ComboOutput = p_ComboOutput
        m_CheckScatter = p_CheckScatter
        m_Values = p_Values
    End Sub

    Public Property SelectedOutput As SimulatedResult
        Get
            Return m_SelectedOutput
        End Get
        Set(value As SimulatedResult)
            ' The setter only stores the value; the combo and the ranking follow it on the next
            ' Update.
            m_SelectedOutput = value
        End Set
    End Property

    Public Property FocusedInput As SimulatedResultReference
        Get
            Return m_FocusedInput
        End Get
        Set(value As SimulatedResultReference)
            m_FocusedInput = value
        End Set
    End Property

    Public Property FocusedOutput As SimulatedResultReference
        Get
            Return m_FocusedOutput
        End Get
        Set(value As SimulatedResultReference)
            m_FocusedOutput = value
        End Set
    End Property

    ''' <summary>
    ''' The guard keeps a programmatic change from raising ScatterMatrixChecked.
    ''' </summary>
    Public Sub SetScatterMatrix(p_Checked As Boolean)
        m_PreventEvents = True
        m_CheckScatter.Checked = p_Checked
        m_PreventEvents = False
    End Sub

    ''' <summary>Rebuilds the rows and columns for the chosen simulation (all when -1).</summary>
    Public Sub Update(p_SimIndex As Integer, p_MaxRows As Integer, p_Note As String)
        ' With no results, nothing is rebuilt and the grid keeps its old contents. Exiting here
        ' happens before the guard is set, so the guard cannot stay stuck on.
        Dim l_Results As SimulationResults = m_Window.Context?.SimulationResults
        If l_Results Is Nothing Then Exit Sub
        m_PreventEvents = True
        m_Outputs.Clear()
        ' -1 shows every completed simulation, and at least simulation 0; 3 completed simulations
        ' give 0, 1, 2. Any other value shows only that simulation.
        Dim l_Sims As IEnumerable(Of Integer) = If(p_SimIndex < 0, Enumerable.Range(0, Math.Max(1, l_Results.NumCompletedSimulations)), {p_SimIndex})
        For Each l_Sim In l_Sims
            For l_Idx As Integer = 0 To l_Results.NumOutputs - 1
                ' Columns are all outputs of the first shown simulation, then all of the next one.
                ' For example, 2 outputs over 3 simulations give Col0 to Col5.
                m_Outputs.Add(l_Results.SimulatedOutputResult(l_Idx, l_Sim))
            Next
        Next
        m_ComboOutput.Properties.Items.Clear()
        For Each l_Output In m_Outputs
            m_ComboOutput.Properties.Items.Add(l_Output.DescriptionForGraph(p_SimIndex < 0))
        Next
        ' -1 when no output is selected or the selected one is not shown. The combo then shows
        ' nothing and rows keep input-index order.
        Dim l_Selected As Integer = m_Outputs.FindIndex(Function(o) m_SelectedOutput IsNot Nothing AndAlso o.ItemIndex = m_SelectedOutput.ItemIndex AndAlso o.SimulationIndex = m_SelectedOutput.SimulationIndex)
        m_ComboOutput.SelectedIndex = l_Selected

        Dim l_Columns As List(Of Double()) = m_Outputs.Select(Function(o) m_Values(o)).ToList()
        Dim l_Key As Double() = If(l_Selected >= 0, l_Columns(l_Selected), Nothing)
        ' A p_MaxRows of 0 or less means no limit. The limit cuts by input index before ranking:
        ' with 40 inputs and a limit of 10, inputs 0 to 9 are ranked, not the 10 largest.
        Dim l_NumInputs As Integer = Math.Min(l_Results.NumInputsWithSavedSamples, If(p_MaxRows > 0, p_MaxRows, Integer.MaxValue))
        Dim l_Order As IEnumerable(Of Integer) = Enumerable.Range(0, l_NumInputs)
        ' Sorts descending by absolute value. A NaN or missing value gets -1, which sorts below
        ' every real value. For example, a key of {0.2, -0.7, NaN} orders the inputs 1, 0, 2. The
        ' sort is stable, so ties keep index order.
        If l_Key IsNot Nothing Then l_Order = l_Order.OrderByDescending(Function(i) If(i < l_Key.Length AndAlso Not Double.IsNaN(l_Key(i)), Math.Abs(l_Key(i)), -1.0))
        m_Table.Clear()
        ' The columns are cleared too, because the number of shown outputs can change between
        ' calls.
        m_Table.Columns.Clear()
        m_Table.Columns.Add("Rank", GetType(Integer))
        m_Table.Columns.Add("Input", GetType(String))
        m_Table.Columns.Add("InputIndex", GetType(Integer))
        For l_Col As Integer = 0 To m_Outputs.Count - 1
            m_Table.Columns.Add($"Col{l_Col}", GetType(Double))
        Next
        Dim l_Rank As Integer = 1
        For Each l_Input In l_Order
            ' The input's description comes from the shown simulation, or from simulation 0 when
            ' all are shown. The values follow the column order: Rank, Input, InputIndex, then
            ' Col0 onward.
            Dim l_Row As New List(Of Object) From {l_Rank, l_Results.SimulatedInputResult(l_Input, Math.Max(0, p_SimIndex)).DescriptionForGraph(False), l_Input}
            For Each l_Values In l_Columns
                l_Row.Add(If(l_Values Is Nothing OrElse l_Input >= l_Values.Length, CObj(DBNull.Value), l_Values(l_Input)))
            Next
            m_Table.Rows.Add(l_Row.ToArray())
            l_Rank += 1
        Next
        ' The grid is unbound and its columns removed so the view builds fresh columns from the
        ' new table.
        m_Grid.DataSource = Nothing
        m_View.Columns.Clear()
        m_Grid.DataSource = m_Table
        For Each l_Column As GridColumn In m_View.Columns
            CustomizeColumn(l_Column)
        Next
        ' Any previous note label is disposed; a new one is added only when the note is non-empty.
        m_Grid.Parent.Controls.OfType(Of Control).FirstOrDefault(Function(c) c.Name = "DXLabelNote")?.Dispose()
        If Not String.IsNullOrEmpty(p_Note) Then m_Grid.Parent.Controls.Add(New Label With {.Name = "DXLabelNote", .Text = p_Note, .Dock = DockStyle.Bottom})
        m_PreventEvents = False
    End Sub

    Public Sub CustomizeColumn(p_Column As GridColumn)
        p_Column.OptionsColumn.AllowEdit = False
        ' Rank and Input stay visible. InputIndex is hidden, but the focus handler still reads it.
        If p_Column.FieldName = "InputIndex" Then p_Column.Visible = False
        ' For "Col12", Substring(3) gives 12, so the caption is m_Outputs(12)'s description.
        If p_Column.FieldName.StartsWith("Col") Then p_Column.Caption = m_Outputs(CInt(p_Column.FieldName.Substring(3))).DescriptionForGraph(False)
    End Sub

    ''' <summary>Report destinations offered in the export menu.</summary>
    Public Sub AddReportItems(p_Menu As BarItemLinkCollection, p_Request As Action(Of ReportDestinationType))
        For Each l_Type In {ReportDestinationType.Excel, ReportDestinationType.PDF, ReportDestinationType.Print}
            ' Copying the loop value gives each lambda its own destination.
            Dim l_Destination As ReportDestinationType = l_Type
            DXPopupMenuUtil.AddBarButtonItem(p_Menu, m_Window.Context.EnumString(l_Destination, False), Sub(s, e) p_Request(l_Destination))
        Next
    End Sub

    Private Sub m_ComboOutput_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_ComboOutput.SelectedIndexChanged
        ' -1 occurs when Update finds no match for the selection; it changes nothing.
        If m_PreventEvents OrElse m_ComboOutput.SelectedIndex < 0 Then Exit Sub
        m_SelectedOutput = m_Outputs(m_ComboOutput.SelectedIndex)
        RaiseEvent OutputPicked(m_SelectedOutput)
    End Sub

    Private Sub m_CheckScatter_CheckedChanged(sender As Object, e As EventArgs) Handles m_CheckScatter.CheckedChanged
        If Not m_PreventEvents Then RaiseEvent ScatterMatrixChecked(m_CheckScatter.Checked)
    End Sub

    Private Sub m_View_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles m_View.FocusedRowChanged
        ' Negative row handles are not data rows and are ignored.
        If m_PreventEvents OrElse e.FocusedRowHandle < 0 Then Exit Sub
        ' The reference takes its simulation from the selected output, or 0 when no output is
        ' selected.
        m_FocusedInput = New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, CInt(m_View.GetRowCellValue(e.FocusedRowHandle, "InputIndex")), If(m_SelectedOutput Is Nothing, 0, m_SelectedOutput.SimulationIndex))
        RaiseEvent InputFocused(m_FocusedInput)
    End Sub

    Private Sub m_View_FocusedColumnChanged(sender As Object, e As FocusedColumnChangedEventArgs) Handles m_View.FocusedColumnChanged
        ' Focusing the Rank or Input column leaves m_FocusedOutput unchanged.
        If m_PreventEvents OrElse e.FocusedColumn Is Nothing OrElse Not e.FocusedColumn.FieldName.StartsWith("Col") Then Exit Sub
        m_FocusedOutput = New SimulatedResultReference(m_Outputs(CInt(e.FocusedColumn.FieldName.Substring(3))))
        RaiseEvent OutputFocused(m_FocusedOutput)
    End Sub

    Private Sub m_Grid_MouseDown(sender As Object, e As MouseEventArgs) Handles m_Grid.MouseDown
        ' Only a left press arms a drag.
        m_DragStart = If(e.Button = MouseButtons.Left, e.Location, Point.Empty)
    End Sub

    Private Sub m_Grid_MouseMove(sender As Object, e As MouseEventArgs) Handles m_Grid.MouseMove
        If m_DragStart.IsEmpty OrElse e.Button <> MouseButtons.Left Then Exit Sub
        ' A drag starts once the pointer moves past the system drag size on either axis. Resetting
        ' the start point means one press raises DragStarted only once.
        If Math.Abs(e.X - m_DragStart.X) > SystemInformation.DragSize.Width OrElse Math.Abs(e.Y - m_DragStart.Y) > SystemInformation.DragSize.Height Then
            m_DragStart = Point.Empty
            RaiseEvent DragStarted()
        End If
    End Sub

End Class
