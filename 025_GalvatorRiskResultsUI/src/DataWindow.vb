Imports System.Data
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

''' <summary>
''' The iteration data of the simulated results: the general rows (name, function) come first, then
''' one row per iteration; one column per result (outputs, then inputs with saved samples) of the
''' chosen simulation, or of every simulation when the choice is "all" (-1).
''' </summary>
Public Class DataWindow
    Inherits ResultsUI.ResultGridWindow
    Implements MainUI.IDataWindow

#Region "Event Declarations"
    Private Event ActiveSimulationChanged(ByVal p_SimIndex As Integer) Implements MainUI.IDataWindow.ActiveSimulationChanged
    Private Event DisplayFilterDialog() Implements MainUI.IDataWindow.DisplayFilterDialog
    Private Event DisplayDistributionGraph(ByVal p_DistributionDisplayFormat As DistDisplayFormat, ByVal p_DistributionSecondaryOverlay As DistSecondaryAxisOverlay, ByVal p_IsOverlay As Boolean) Implements MainUI.IDataWindow.DisplayDistributionGraph
    Private Event DisplaySensitivityGraph(ByVal p_SensitivityGraphType As SensitivityGraphType, ByVal p_IsOverlay As Boolean) Implements MainUI.IDataWindow.DisplaySensitivityGraph
    Private Event DisplayScenarioGraph(ByVal p_ScenarioIndex As Integer) Implements MainUI.IDataWindow.DisplayScenarioGraph
    Private Event FocusedResultChanged(ByVal p_SimResultRef As SimulatedResultReference) Implements MainUI.IDataWindow.FocusedResultChanged
    Private Event FocusedIterationChanged(ByVal p_Iteration As Integer) Implements MainUI.IDataWindow.FocusedIterationChanged
    Private Event IterationStepModeChanged(ByVal p_IterationStepModeEnabled As Boolean) Implements MainUI.IDataWindow.IterationStepModeChanged
    Private Event GraphDragStart() Implements MainUI.IDataWindow.GraphDragStart
    Private Event CopyDataToClipboard(ByVal p_IncludeHeaders As Boolean, ByVal p_IncludeGeneralGroup As Boolean) Implements MainUI.IDataWindow.CopyDataToClipboard
    Private Event ExportDataToExcel() Implements MainUI.IDataWindow.ExportDataToExcel
    Private Event DefaultCategoriesOrRangesChanged(ByVal p_HeadingType As HeadingType) Implements MainUI.IDataWindow.DefaultCategoriesOrRangesChanged
#End Region

#Region "Member Data"
    ''' <summary>
    ''' Rebuilt on every UpdateWindowState: the "Iteration" column first, then one column per entry
    ''' of m_ColumnResults, named "Col" plus that entry's index, so a column's field name leads back
    ''' to its result.
    ''' </summary>
    Private ReadOnly m_Table As New DataTable("Data")
    ''' <summary>The result shown in each data column, in column order.</summary>
    Private ReadOnly m_ColumnResults As New List(Of SimulatedResultReference)
    ''' <summary>
    ''' Column focus is restored from this after each rebuild by matching type, item index and
    ''' simulation index, not by object identity.
    ''' </summary>
    Private m_FocusedResult As SimulatedResultReference
    ''' <summary>
    ''' Holds the grid row handle, which counts the general rows too, so with two general rows
    ''' handle 2 is iteration 1.
    ''' </summary>
    Private m_FocusedIteration As Integer
    ''' <summary>
    ''' Set while code changes the grid or the check box, so the change handlers below do not report
    ''' those changes as user actions.
    ''' </summary>
    Private m_PreventEvents As Boolean
    ''' <summary>
    ''' Point.Empty means no drag is pending, so a left press exactly at the grid's origin (0,0)
    ''' also arms nothing.
    ''' </summary>
    Private m_DragStart As Point = Point.Empty
#End Region

#Region "Construction"
    Public Sub New(ByVal p_Context As RiskContext)
        ' The base class keeps this configuration; WindowConfiguration reads it back as the
        ' derived type.
        MyBase.New(p_Context, New MainUI.DataWindowConfiguration)
        InitializeComponent()
    End Sub
#End Region

#Region "IDataWindow"
    Public Shadows ReadOnly Property WindowConfiguration As MainUI.DataWindowConfiguration Implements MainUI.IDataWindow.WindowConfiguration
        Get
            ' Shadows the base property with a typed one. The cast holds because the constructor
            ' always passes a DataWindowConfiguration.
            Return DirectCast(MyBase.WindowConfiguration, MainUI.DataWindowConfiguration)
        End Get
    End Property

    Public Property FocusedResult As SimulatedResultReference Implements MainUI.IDataWindow.FocusedResult
        Get
            Return m_FocusedResult
        End Get
        Set(value As SimulatedResultReference)
            ' Only stored here; the grid's focused column follows it at the next
            ' UpdateWindowState.
            m_FocusedResult = value
        End Set
    End Property

    Public Property FocusedIteration As Integer Implements MainUI.IDataWindow.FocusedIteration
        Get
            Return m_FocusedIteration
        End Get
        Set(value As Integer)
            ' Only stored here; the grid's focused row follows it, clamped to the row count, at
            ' the next UpdateWindowState.
            m_FocusedIteration = value
        End Set
    End Property

    Public Property IterationStepModeEnabled As Boolean Implements MainUI.IDataWindow.IterationStepModeEnabled
        Get
            Return DXCheckIterationStep.Checked
        End Get
        Set(value As Boolean)
            ' The guard keeps a change made through this property from raising
            ' IterationStepModeChanged back to the caller.
            m_PreventEvents = True
            DXCheckIterationStep.Checked = value
            m_PreventEvents = False
        End Set
    End Property

    ''' <summary>Rebuilds the grid from the simulation results, within the row and column limits of the configuration.</summary>
    Public Overrides Sub UpdateWindowState() Implements MainUI.IDataWindow.UpdateWindowState
        ' The base update runs even when there is nothing to show. Without results or group fields
        ' the grid keeps its previous contents.
        MyBase.UpdateWindowState()
        If Context Is Nothing OrElse Context.SimulationResults Is Nothing OrElse WindowConfiguration.GroupFields Is Nothing Then Exit Sub
        m_PreventEvents = True
        Dim l_Results As SimulationResults = Context.SimulationResults
        Dim l_Config As MainUI.DataWindowConfiguration = WindowConfiguration
        m_ColumnResults.Clear()
        ' A negative selection shows every simulation, and at least simulation 0 even with none
        ' completed. With 2 completed simulations, 3 outputs and 1 saved input this gives 8
        ' columns: sim 0 outputs 0 to 2, its input 0, then the same for sim 1.
        Dim l_Sims As IEnumerable(Of Integer) = If(l_Config.MultipleSimsSelectedIndex < 0, Enumerable.Range(0, Math.Max(1, l_Results.NumCompletedSimulations)), {l_Config.MultipleSimsSelectedIndex})
        For Each l_Sim In l_Sims
            For l_Idx As Integer = 0 To l_Results.NumOutputs - 1
                m_ColumnResults.Add(New SimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, l_Idx, l_Sim))
            Next
            For l_Idx As Integer = 0 To l_Results.NumInputsWithSavedSamples - 1
                m_ColumnResults.Add(New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, l_Idx, l_Sim))
            Next
        Next
        ' A positive NumGridColumns caps the column count and zero or less means no cap. A cap of
        ' 5 on those 8 keeps sim 0's four columns and sim 1's first output.
        If l_Config.NumGridColumns > 0 AndAlso m_ColumnResults.Count > l_Config.NumGridColumns Then m_ColumnResults.RemoveRange(l_Config.NumGridColumns, m_ColumnResults.Count - l_Config.NumGridColumns)

        m_Table.Clear()
        m_Table.Columns.Clear()
        ' String type lets this column hold both general-row captions and iteration numbers.
        m_Table.Columns.Add("Iteration", GetType(String))
        For l_Col As Integer = 0 To m_ColumnResults.Count - 1
            m_Table.Columns.Add($"Col{l_Col}", GetType(Object))
        Next
        ' Looked up once per column. A Nothing result leaves every cell of its column empty.
        Dim l_SimResults As List(Of SimulatedResult) = m_ColumnResults.Select(Function(r) l_Results.SimulatedResult(r)).ToList()
        Dim l_NumGeneral As Integer = l_Config.GeneralGroupFields.Count
        For l_Row As Integer = 0 To l_NumGeneral - 1
            Dim l_Values As New List(Of Object) From {l_Config.GeneralGroupFields(l_Row).Caption}
            For Each l_Result In l_SimResults
                ' Row 0 shows the result's name and every later general row shows its
                ' FormulaLocal, whatever the row's caption is.
                l_Values.Add(If(l_Result Is Nothing, Nothing, If(l_Row = 0, l_Result.Name, l_Result.FormulaLocal)))
            Next
            m_Table.Rows.Add(l_Values.ToArray())
        Next
        ' NumGridRows includes the general rows. With 100 rows and 2 general rows, iterations 1 to
        ' 98 are listed. If NumGridRows is not above the general count, no iteration rows are
        ' added.
        For l_Iter As Integer = 0 To l_Config.NumGridRows - l_NumGeneral - 1
            Dim l_Values As New List(Of Object) From {(l_Iter + 1).ToString()}
            For Each l_Result In l_SimResults
                ' Samples are fetched 1-based. A cell past the completed iterations of its own
                ' result's simulation stays empty, so shorter simulations end in blanks.
                l_Values.Add(If(l_Result Is Nothing OrElse l_Iter >= l_Results.NumCompletedIterations(l_Result.SimulationIndex), Nothing, CObj(l_Result.GetSampleValue(l_Iter + 1))))
            Next
            m_Table.Rows.Add(l_Values.ToArray())
        Next
        ' Unbinding and clearing the columns makes the grid create its columns again from the new
        ' table schema, so no old Col columns are left over.
        DXGridData.DataSource = Nothing
        DXGridViewData.Columns.Clear()
        DXGridData.DataSource = m_Table
        For Each l_Column As GridColumn In DXGridViewData.Columns
            ApplyCustomizationsToGridColumn(l_Column, Nothing)
        Next
        DXLabelNote.Text = l_Config.GroupFields.Note
        ' Clamps the stored row into range while the guard is set. A stored 150 with 100 rows
        ' focuses row 99.
        If DXGridViewData.RowCount > 0 Then DXGridViewData.FocusedRowHandle = Math.Min(Math.Max(0, m_FocusedIteration), DXGridViewData.RowCount - 1)
        ' If the focused result was cut by the column cap or is not shown, no index is found and
        ' the focused column is left as is.
        Dim l_FocusedColumn As Integer = m_ColumnResults.FindIndex(Function(r) r.Type = m_FocusedResult.Type AndAlso r.ItemIndex = m_FocusedResult.ItemIndex AndAlso r.SimIndex = m_FocusedResult.SimIndex)
        If l_FocusedColumn >= 0 Then DXGridViewData.FocusedColumn = DXGridViewData.Columns($"Col{l_FocusedColumn}")
        m_PreventEvents = False
    End Sub

    ''' <summary>Sorts and filters the rows through the sort dialog.</summary>
    Public Sub ShowDataSortDialog() Implements MainUI.IDataWindow.ShowDataSortDialog
        Using l_Dialog As New DataSortDialog(Context)
            l_Dialog.SetDialogState(DXGridViewData)
            ' Only an OK copies the dialog's sort and filter settings back to the grid. Cancel
            ' leaves the grid untouched.
            If l_Dialog.ShowDialog(Me) = DialogResult.OK Then l_Dialog.GetDialogState(DXGridViewData)
        End Using
    End Sub
#End Region

#Region "Grid"
    ''' <summary>A result column is captioned with its result's name (and simulation when several are shown).</summary>
    Friend Sub ApplyCustomizationsToGridColumn(ByRef p_GridColumn As GridColumn, Optional ByRef p_InfoArgs As DevExpress.XtraGrid.Drawing.GridColumnInfoArgs = Nothing)
        ' Only the Iteration column lacks the "Col" prefix. It gets a localized caption and is
        ' fixed at the left so it stays in view while scrolling.
        If Not p_GridColumn.FieldName.StartsWith("Col") Then
            p_GridColumn.Caption = Localizer.GridColumnHeader(DXGridData, p_GridColumn.FieldName)
            p_GridColumn.Fixed = DevExpress.XtraGrid.FixedStyle.Left
            Exit Sub
        End If
        ' "Col12" gives index 12 into m_ColumnResults. This relies on the naming used in
        ' UpdateWindowState.
        Dim l_Ref As SimulatedResultReference = m_ColumnResults(CInt(p_GridColumn.FieldName.Substring(3)))
        Dim l_Result As SimulatedResult = Context.SimulationResults.SimulatedResult(l_Ref)
        ' The simulation is added to the caption only when all simulations are shown.
        p_GridColumn.Caption = If(l_Result Is Nothing, p_GridColumn.FieldName, l_Result.DescriptionForGraph(WindowConfiguration.MultipleSimsSelectedIndex < 0))
        p_GridColumn.OptionsColumn.AllowEdit = False
    End Sub

    Private Sub DXGridViewData_FocusedColumnChanged(sender As Object, e As FocusedColumnChangedEventArgs) Handles DXGridViewData.FocusedColumnChanged
        ' The Iteration column has no result, so focusing it changes nothing.
        If m_PreventEvents OrElse e.FocusedColumn Is Nothing OrElse Not e.FocusedColumn.FieldName.StartsWith("Col") Then Exit Sub
        m_FocusedResult = m_ColumnResults(CInt(e.FocusedColumn.FieldName.Substring(3)))
        RaiseEvent FocusedResultChanged(m_FocusedResult)
    End Sub

    Private Sub DXGridViewData_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles DXGridViewData.FocusedRowChanged
        If m_PreventEvents OrElse e.FocusedRowHandle < 0 Then Exit Sub
        ' The row handle is stored as is, so general rows report small iteration values too.
        m_FocusedIteration = e.FocusedRowHandle
        RaiseEvent FocusedIterationChanged(m_FocusedIteration)
    End Sub

    Private Sub DXGridData_MouseDown(sender As Object, e As MouseEventArgs) Handles DXGridData.MouseDown
        ' Any button other than the left one cancels a pending drag.
        m_DragStart = If(e.Button = MouseButtons.Left, e.Location, Point.Empty)
    End Sub

    ''' <summary>A left-button drag out of the grid starts a graph drag of the focused result.</summary>
    Private Sub DXGridData_MouseMove(sender As Object, e As MouseEventArgs) Handles DXGridData.MouseMove
        If m_DragStart.IsEmpty OrElse e.Button <> MouseButtons.Left Then Exit Sub
        ' The move must exceed the system drag size on either axis. With a 4-pixel drag width, a
        ' 5-pixel horizontal move starts the drag.
        If Math.Abs(e.X - m_DragStart.X) > SystemInformation.DragSize.Width OrElse Math.Abs(e.Y - m_DragStart.Y) > SystemInformation.DragSize.Height Then
            ' Cleared first so GraphDragStart is raised once per press.
            m_DragStart = Point.Empty
            RaiseEvent GraphDragStart()
        End If
    End Sub

    Private Sub DXCheckIterationStep_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckIterationStep.CheckedChanged
        If Not m_PreventEvents Then RaiseEvent IterationStepModeChanged(DXCheckIterationStep.Checked)
    End Sub
#End Region

#Region "Toolbar"
    Protected Overrides Sub OnSimulationChanged(p_SimulationIndex As Integer)
        MyBase.OnSimulationChanged(p_SimulationIndex)
        ' The base handler runs first, then the host is told which simulation was chosen.
        RaiseEvent ActiveSimulationChanged(p_SimulationIndex)
    End Sub

    Protected Overrides Sub OnFilterClick(p_IsChecked As Boolean)
        MyBase.OnFilterClick(p_IsChecked)
        ' The host shows the filter dialog. This window only raises the request.
        RaiseEvent DisplayFilterDialog()
    End Sub

    Protected Overrides Sub OnExploreMenuShowing(p_Menu As BarItemLinkCollection)
        MyBase.OnExploreMenuShowing(p_Menu)
        ' Each item only raises a request. The enable flags for the sensitivity and scenario items
        ' come from the configuration's capabilities, and scenario 0 is always the one asked for.
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("ExploreDistribution"), Sub(s, e) RaiseEvent DisplayDistributionGraph(DistDisplayFormat.Automatic, DistSecondaryAxisOverlay.None, False))
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("ExploreSensitivity"), Sub(s, e) RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoRegressionCoefficients, False), WindowConfiguration.SupportsSpiderGraphs)
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("ExploreScenario"), Sub(s, e) RaiseEvent DisplayScenarioGraph(0), WindowConfiguration.SupportsScenarioGraphs)
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("SortData"), Sub(s, e) ShowDataSortDialog(), True, True)
    End Sub

    Protected Overrides Sub OnExportMenuShowing(p_Menu As BarItemLinkCollection)
        MyBase.OnExportMenuShowing(p_Menu)
        ' The plain copy leaves out both the headers and the general rows. The copy with headers
        ' includes both.
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("CopyData"), Sub(s, e) RaiseEvent CopyDataToClipboard(False, False))
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("CopyDataWithHeaders"), Sub(s, e) RaiseEvent CopyDataToClipboard(True, True))
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("ExportToExcel"), Sub(s, e) RaiseEvent ExportDataToExcel(), True, True)
    End Sub

    Protected Overrides Sub OnSettingsMenuShowing(p_Menu As DevExpress.Utils.Menu.DXPopupMenu)
        MyBase.OnSettingsMenuShowing(p_Menu)
        For Each l_Heading As HeadingType In {HeadingType.RowHeading, HeadingType.ColumnHeading}
            ' A fresh local for each pass is what the lambda captures, so each menu item raises
            ' its own heading type.
            Dim l_Type As HeadingType = l_Heading
            DXPopupMenuUtil.AddMenuItem(p_Menu.Items, Context.EnumString(l_Type, False), Sub(s, e) RaiseEvent DefaultCategoriesOrRangesChanged(l_Type))
        Next
    End Sub
#End Region

End Class
