' Shows the outcome of a copula fit. A grid lists every fitted copula with its statistics and lets
' the user pick one, and the graphs compare the input data with 1000 samples drawn from that
' copula. With exactly two variables, one scatter graph in GraphControl shows the pair (0, 1).
' With more variables, an image grid draws each off-diagonal pair by re-pointing one shared master
' graph and taking a bitmap of it. One of the two Pass methods must run first, since it supplies
' the data and calls InitializeWindow. Every later change goes through UpdateWindow, which sets
' m_PreventEvents while it writes to controls so that their change events are ignored.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.Risk.Main
Imports Galvator.DT.TimeSeries
Imports Galvator.DT.XLUtil
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports Galvator.Risk.MainUI
Imports System.Math
''' <summary>
''' Set up in two steps: the constructor builds the menus, then PassFitInput or PassSavedFitInfo
''' loads the data. Results leave the window only through the events at the end of the class.
''' </summary>
Public Class FitCopulaResultWindow
    Inherits GalvatorWindow
    Implements IFitCopulaResultWindow


#Region "Members"

    ''' <summary>
    ''' Number of points drawn from the selected copula for the fit curve, so each pair graph shows
    ''' this many generated points.
    ''' </summary>
    Private Const NUM_GENERATED_SAMPLES As Integer = 1000
    Private Const LOCALIZATION_PREFIX As String = "FitCopulaResultWindow_"

    Private m_RiskContext As RiskContext ' Risk's context
    Private m_PreventEvents As Boolean ' True indicates controls should NOT be updated

    'values determined by the copula fit dialog
    Private m_FitInput As CopulaFitInput ' Bivariate correlation input
    ''' <summary>
    ''' Same list object as the grid rows' Tag values. Selection and sorting compare entries by
    ''' reference, so it must not be swapped for copies while the window is open.
    ''' </summary>
    Private m_FitResults As List(Of CopulaFitResult)
    ''' <summary>
    ''' While True, closing the window asks whether to save. It is cleared only by a successful
    ''' SaveFitToFile or when the fit was loaded from a file.
    ''' </summary>
    Private m_ShowLongFitTimeSavePrompt As Boolean
    ''' <summary>
    ''' Decides which statistic column is visible, how the grid is sorted and which ranking menu
    ''' item is checked.
    ''' </summary>
    Private m_CopulaFitRankingMethod As CopulaFitRankingMethod
    ''' <summary>
    ''' True when the input has exactly two variables. Chooses between the single GraphControl
    ''' layout and the image-grid layout, and also changes how graphs and titles are configured.
    ''' </summary>
    Private m_BivariateMode As Boolean

    'Graphing
    Private m_MasterGraph As ScatterGraph 'Master Graph is the main graph, only one instance it is never displayed to the control.
    Private m_DummyDiagonalGraph As DistributionGraph 'Dummy Diagonal Graph is used to create the image of the main diagonal in the image grid.

    'status values updated as the window runs
    Private m_SelectedFit As CopulaFitResult
    ''' <summary>
    ''' Generated samples of m_GeneratedCopula in CopulaFitInput form, so pairs can be read with
    ''' GetDataPair like the real input. Nothing when no fit is selected, the fit failed, or sample
    ''' generation threw.
    ''' </summary>
    Private m_GeneratedInput As CopulaFitInput
    ''' <summary>
    ''' Copula that m_GeneratedInput was drawn from. UpdateWindow compares it by reference to the
    ''' selected copula to decide whether new samples are needed.
    ''' </summary>
    Private m_GeneratedCopula As Copula

    ''' <summary>
    ''' Kept as a field because RankingMenu_UpdateCheckedState walks its items on every
    ''' UpdateWindow.
    ''' </summary>
    Private m_RankingMenu As DXPopupMenu

#End Region

#Region "Constructor, Destructor"


    ''' <summary>
    ''' The menus are built here, before any Pass method runs, because InitializeWindow ends in
    ''' UpdateWindow, which reads m_RankingMenu.
    ''' </summary>
    Public Sub New(p_Context As RiskContext)
        MyBase.New(p_Context)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_RiskContext = p_Context

        PalTLPLabelMultivariateTitle.Text = ""

        Localizer.SetWindowCaption()
        Localizer.SetControlText(DXDropDownButtonFitRanking)
        Localizer.SetControlText(DXButtonWriteToExcel)
        Localizer.SetControlText(DXButtonBack)

        DXDropDownButtonFitRanking_InitializeControl()
        DXDropDownButtonExport_InitializeControl()
    End Sub

    ''' <summary>
    ''' The export drop-down has a single item, which saves the current fit through SaveFitToFile.
    ''' </summary>
    Private Sub DXDropDownButtonExport_InitializeControl()
        Dim l_PopUpMenu As New DXPopupMenu
        DXPopupMenuUtil.AddMenuItem(l_PopUpMenu, Localizer.MenuItemText(DXDropDownButtonExport, "SaveFitToFile"), AddressOf SaveFit_Click)

        InitializeStandardDropDownButton(DXDropDownButtonExport, StandardDropDownButton.Export, l_PopUpMenu)

    End Sub

#End Region

#Region "Window Configuration and State Management"
    ''' <summary>
    ''' Restores a fit previously written by SaveFitToFile, including its ranking and selected row.
    ''' No save prompt is shown on close, since the fit already exists on disk.
    ''' </summary>
    Public Sub PassSavedFitInfo(p_SavedCopulaFitInfo As SavedCopulaFitInformation) Implements IFitCopulaResultWindow.PassSavedFitInfo
        'Logic
        m_FitInput = p_SavedCopulaFitInfo.FitInput
        m_FitResults = p_SavedCopulaFitInfo.FitResults
        m_ShowLongFitTimeSavePrompt = False
        m_CopulaFitRankingMethod = p_SavedCopulaFitInfo.RankingStatistic
        m_SelectedFit = p_SavedCopulaFitInfo.SelectedFit

        'Window 
        InitializeWindow()
    End Sub


    ''' <summary>
    ''' Used for a fresh fit. The ranking starts at AIC and the fit with the lowest AIC is
    ''' preselected.
    ''' </summary>
    Public Sub PassFitInput(p_FitInput As CopulaFitInput,
                             p_FitResults As List(Of CopulaFitResult),
                             p_FitTookLongTime As Boolean) Implements IFitCopulaResultWindow.PassFitInput
        'Logic
        m_FitInput = p_FitInput
        m_FitResults = p_FitResults
        m_ShowLongFitTimeSavePrompt = p_FitTookLongTime
        ' A fit took long enough that losing it matters, so the caller can ask for a save prompt
        ' on close.
        m_CopulaFitRankingMethod = CopulaFitRankingMethod.AIC

        'Pick the lowest AIC
        Dim lBestValue As Double = Double.PositiveInfinity
        ' The strict "<" keeps the first of equal values: with AIC values 12.3, -4.1 and -4.1, the
        ' second fit is chosen. A NaN AIC never compares lower, so it is skipped. If the list is
        ' empty or every AIC is NaN or +Infinity, m_SelectedFit keeps its earlier value.
        For Each lFitResult As CopulaFitResult In m_FitResults
            Dim lCurrentValue As Double = lFitResult.AIC
            If lCurrentValue < lBestValue Then
                lBestValue = lCurrentValue
                m_SelectedFit = lFitResult
            End If
        Next

        'Window
        InitializeWindow()
    End Sub


    ''' <summary>
    ''' Runs once per Pass call. m_BivariateMode is set first because CreateBlankBaseGraph and
    ''' ApplyDefaultsToGraph read it. Events stay suppressed while the controls are rebuilt, then a
    ''' full update fills the grid, picks the samples and draws the graphs.
    ''' </summary>
    Private Sub InitializeWindow()
        m_BivariateMode = m_FitInput.NumVariables = 2
        m_MasterGraph = CreateBlankBaseGraph(True)
        ' The diagonal graph is only needed by the image grid, so in bivariate mode it stays
        ' Nothing.
        If Not m_BivariateMode Then m_DummyDiagonalGraph = CreateDummyDiagonalGraph()
        m_PreventEvents = True
        GridFits_InitializeControl()
        GraphControl.Visible = m_BivariateMode
        PalImageGridResults.Visible = Not m_BivariateMode
        PalTLPLabelMultivariateTitle.Visible = Not m_BivariateMode

        If m_BivariateMode Then
            GraphControl.Dock = DockStyle.Fill
            TLPanelRightMultivariate.Visible = False
            GraphControl_InitializeControl()
        Else
            GraphControl.Visible = False
            TLPanelRightMultivariate.Dock = DockStyle.Fill
            PalImageGridResults_InitializeControl()
        End If

        m_PreventEvents = False
        UpdateWindow(True, True)

    End Sub

    ''' <summary>
    ''' If the fit is flagged as slow to recompute, the close is offered a save first. Cancel, or a
    ''' save that fails or whose dialog is dismissed, keeps the window open.
    ''' </summary>
    Private Sub CopulaFitResultWindow_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If m_ShowLongFitTimeSavePrompt Then
            Select Case m_RiskContext.DisplayAppYesNoCancelQuery(Localizer.Message("SaveLongFit"))
                Case DialogResult.No
                    'Do nothing
                Case DialogResult.Yes
                    If Not SaveFitToFile() Then e.Cancel = True : Return
                Case DialogResult.Cancel
                    e.Cancel = True : Return
            End Select
        End If

        ' The graphs are disposed only once the close is going ahead, because a cancelled
        ' close returns above.
        If m_MasterGraph IsNot Nothing Then
            m_MasterGraph.Dispose()
            m_MasterGraph = Nothing
        End If
        If m_DummyDiagonalGraph IsNot Nothing Then
            m_DummyDiagonalGraph.Dispose()
            m_DummyDiagonalGraph = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Starts the timer instead of updating at once. The full update then runs after the current
    ''' grid event returns, not while the grid is still inside its cell-edit handling. Several calls
    ''' before the tick lead to a single update.
    ''' </summary>
    Private Sub UpdateWindowAsync()
        TimerUpdateDelay.Enabled = True
    End Sub
    ''' <summary>
    ''' The timer is switched off first so that each request causes only one update.
    ''' </summary>
    Private Sub TimerUpdateDelay_Tick(sender As Object, e As EventArgs) Handles TimerUpdateDelay.Tick
        TimerUpdateDelay.Enabled = False
        UpdateWindow(True, True)
    End Sub

    ''' <summary>
    ''' The flags let callers skip work. A ranking change passes (True, False): the grid is
    ''' re-sorted, but no samples are drawn and no graphs are redrawn.
    ''' </summary>
    Private Sub UpdateWindow(p_UpdateFitsGrid As Boolean, p_UpdateGraphs As Boolean)
        m_PreventEvents = True
        If p_UpdateFitsGrid Then GridFits_UpdateControl()

        If Not m_BivariateMode Then
            PalTLPLabelMultivariateTitle.Text = TitleMainText()
        End If

        If p_UpdateGraphs Then

            'Determine whether we need to generate new data (because the copula or flag has changed)

            If m_SelectedFit Is Nothing OrElse
                m_SelectedFit.Copula Is Nothing Then

                m_GeneratedCopula = Nothing
                m_GeneratedInput = Nothing

            ElseIf Not ReferenceEquals(m_SelectedFit.Copula, m_GeneratedCopula) Then
                ' m_GeneratedCopula is stored before the attempt. If GenerateSamples throws, the
                ' same copula is not tried again until a different fit is selected, and its graphs
                ' show the input data only.
                m_GeneratedCopula = m_SelectedFit.Copula

                'Build the new CopulaInputs
                Try
                    Dim lGeneratedData(,) As Double = m_GeneratedCopula.GenerateSamples(NUM_GENERATED_SAMPLES, RandomNumberGenerator.MersenneTwister, 1, True)
                    m_GeneratedInput = New CopulaFitInput(lGeneratedData, Nothing, True)
                Catch lEx As Exception
                    m_GeneratedInput = Nothing
                End Try

            End If

            If m_BivariateMode Then
                GraphControl_UpdateControl()
            Else
                ' Refresh makes the image grid request its images again, which leads to
                ' PalImageGridResults_ImageRequest for each cell.
                PalImageGridResults.Refresh(True)
            End If
        End If


        ' Export to Excel needs a copula, so a selected fit that failed (Copula Nothing) leaves
        ' the button disabled, the same as no selection.
        DXButtonWriteToExcel.Enabled = (m_SelectedFit IsNot Nothing) AndAlso (m_SelectedFit.Copula IsNot Nothing)
        RankingMenu_UpdateCheckedState()


        m_PreventEvents = False
    End Sub

#End Region

#Region "Handle Ranking Menu Actions"
    ''' <summary>
    ''' Items are added in the order Name, AIC, BIC, AvLogLikelihood. RankingMenu_UpdateCheckedState
    ''' depends on this order, because it matches each item's index against the enum value.
    ''' </summary>
    Private Sub DXDropDownButtonFitRanking_InitializeControl()
        m_RankingMenu = New DXPopupMenu

        DXDropDownButtonFitRanking_AddOneMenuItem(m_RankingMenu, CopulaFitRankingMethod.Name)
        DXDropDownButtonFitRanking_AddOneMenuItem(m_RankingMenu, CopulaFitRankingMethod.AIC)
        DXDropDownButtonFitRanking_AddOneMenuItem(m_RankingMenu, CopulaFitRankingMethod.BIC)
        DXDropDownButtonFitRanking_AddOneMenuItem(m_RankingMenu, CopulaFitRankingMethod.AvLogLikelihood)
        DXDropDownButtonFitRanking.DropDownControl = m_RankingMenu

        AddHandler m_RankingMenu.ItemClick, AddressOf HandleRankingMenuClick
    End Sub

    Private Sub DXDropDownButtonFitRanking_AddOneMenuItem(p_Menu As DXPopupMenu,
                                                          p_CopulaFitRankingMethod As CopulaFitRankingMethod)

        Dim lCaption As String = ""
        Select Case p_CopulaFitRankingMethod
            Case CopulaFitRankingMethod.Name
                lCaption = Localizer.MenuItemText(DXDropDownButtonFitRanking, "Name")
            Case CopulaFitRankingMethod.AIC
                lCaption = Localizer.MenuItemText(DXDropDownButtonFitRanking, "AIC")
            Case CopulaFitRankingMethod.BIC
                lCaption = Localizer.MenuItemText(DXDropDownButtonFitRanking, "BIC")
            Case CopulaFitRankingMethod.AvLogLikelihood
                lCaption = Localizer.MenuItemText(DXDropDownButtonFitRanking, "LogL")
        End Select
        Dim lMenuItem As New DXMenuCheckItem
        lMenuItem.Tag = p_CopulaFitRankingMethod
        lMenuItem.Caption = lCaption
        ' Starts a new menu group at AIC and at AvLogLikelihood, so Name, then AIC/BIC, then the
        ' likelihood item form three groups.
        lMenuItem.BeginGroup = (p_CopulaFitRankingMethod = CopulaFitRankingMethod.AIC) Or (p_CopulaFitRankingMethod = CopulaFitRankingMethod.AvLogLikelihood)

        p_Menu.Items.Add(lMenuItem)
    End Sub
    ''' <summary>
    ''' Checks the item whose index equals the numeric value of m_CopulaFitRankingMethod. This only
    ''' matches the right item while the enum values follow the order in which
    ''' DXDropDownButtonFitRanking_InitializeControl added the items.
    ''' </summary>
    Private Sub RankingMenu_UpdateCheckedState()
        Dim i As Integer
        For i = 0 To m_RankingMenu.Items.Count - 1
            DirectCast(m_RankingMenu.Items(i), DXMenuCheckItem).Checked = (m_CopulaFitRankingMethod = i)
        Next
    End Sub

    ''' <summary>
    ''' The Tag set when the item was created carries the ranking method.
    ''' </summary>
    Private Sub HandleRankingMenuClick(sender As Object, e As DevExpress.Utils.Menu.DXMenuItemEventArgs)
        If m_PreventEvents Then Return

        Dim lNewMethod As CopulaFitRankingMethod = CType(e.Item.Tag, CopulaFitRankingMethod)
        ' Re-picking the active method changes nothing. The checked state is reapplied so the
        ' clicked item still shows the current method.
        If lNewMethod = m_CopulaFitRankingMethod Then
            m_PreventEvents = True
            RankingMenu_UpdateCheckedState()
            m_PreventEvents = False
            Return
        End If
        m_CopulaFitRankingMethod = lNewMethod

        UpdateWindow(True, False)
    End Sub

#End Region


#Region "Grid of Fits"

    ''' <summary>
    ''' Column layout is fixed: 0 is the selection checkbox, 1 the copula name, 2 AvLogL, 3 AIC and
    ''' 4 BIC. GridFits_RankingColumn and the Cells(n) writes depend on these indices.
    ''' </summary>
    Private Sub GridFits_InitializeControl()
        With GridFits
            .SuspendLayout()
            .Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            .Columns.Clear()

            'Name the column
            DGVUtil.AddCheckBoxColumn(GridFits, "Select")
            .Columns.Add("Name", Localizer.GridColumnHeader(GridFits, "Fit"))
            .Columns.Add("AvLogL", Localizer.GridColumnHeader(GridFits, "AvLogL"))
            .Columns.Add("AIC", Localizer.GridColumnHeader(GridFits, "AIC"))
            .Columns.Add("BIC", Localizer.GridColumnHeader(GridFits, "BIC"))

            'Formatting
            .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns(1).ReadOnly = True
            ' The statistic columns are read-only, right-aligned and programmatically sortable.
            ' Column 1 gets only its fill and read-only settings, above.
            For i As Integer = 2 To .Columns.Count - 1
                With .Columns(i)
                    .ReadOnly = True
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    .SortMode = DataGridViewColumnSortMode.Programmatic
                End With
            Next


            'Populate the grid
            .RowCount = m_FitResults.Count
            .RowHeadersVisible = False
            For i As Integer = 0 To m_FitResults.Count - 1
                ' Each row's Tag holds its CopulaFitResult. After sorting, selection and
                ' comparison read the Tag rather than the row position or the formatted text.
                .Rows(i).Tag = m_FitResults(i)
                .Rows(i).Cells(0).Value = False
                .Rows(i).Cells(1).Value = CopulaCoreUtil.CopulaName(m_FitResults(i).CopulaType)
                .Rows(i).Cells(2).Value = FormatResultStatistic(m_FitResults(i).AvLogLikelihood)
                .Rows(i).Cells(3).Value = FormatResultStatistic(m_FitResults(i).AIC)
                .Rows(i).Cells(4).Value = FormatResultStatistic(m_FitResults(i).BIC)
                ' A fit with no copula failed. Its row is shown grey and italic, but it can still
                ' be selected so that its error text appears in the title.
                If m_FitResults(i).Copula Is Nothing Then
                    .Rows(i).DefaultCellStyle.ForeColor = Color.Gray
                    .Rows(i).DefaultCellStyle.Font = New Font("Tahoma", 8.25!, FontStyle.Italic)
                End If
            Next

            .ResumeLayout()
        End With
    End Sub

    ''' <summary>
    ''' Picks a format by magnitude. For example 0 gives "0.0000", 0.0000005 and 2,500,000 use E3,
    ''' 0.003 uses N8 (eight decimals), and 1234.5 uses N4. A NaN fails every comparison and falls
    ''' through to N4.
    ''' </summary>
    Private Function FormatResultStatistic(p_Value As Double) As String
        If p_Value = 0.0# Then Return "0.0000"

        Dim lFormatStr As String
        If (Abs(p_Value) < 0.000001) Or (Abs(p_Value) > 1000000.0#) Then
            lFormatStr = "E3"
        ElseIf (Abs(p_Value) < 0.005) Then
            lFormatStr = "N8"
        Else
            lFormatStr = "N4"
        End If

        Return FormatUtil.FormatSimpleValue(p_Value, False, Context.Language, lFormatStr)
    End Function
    ''' <summary>
    ''' Checkboxes are set by reference comparison with m_SelectedFit, so at most the selected fit's
    ''' row is checked and every other row, including one just unchecked, is cleared.
    ''' </summary>
    Private Sub GridFits_UpdateControl()
        With GridFits

            'select the one selected, if Selected Fit = Nothing then all get unchecked
            Dim lSelectedFitIndex As Integer = m_FitResults.IndexOf(m_SelectedFit)
            For i As Integer = 0 To m_FitResults.Count - 1
                .Rows(i).Cells(0).Value = DirectCast(.Rows(i).Tag, CopulaFitResult) Is m_SelectedFit
            Next

            'sort the rows
            GridFits_RankingColumn(CopulaFitRankingMethod.AvLogLikelihood).Visible = (m_CopulaFitRankingMethod = CopulaFitRankingMethod.AvLogLikelihood)
            GridFits_RankingColumn(CopulaFitRankingMethod.AIC).Visible = (m_CopulaFitRankingMethod = CopulaFitRankingMethod.AIC)
            GridFits_RankingColumn(CopulaFitRankingMethod.BIC).Visible = (m_CopulaFitRankingMethod = CopulaFitRankingMethod.BIC)

            If m_CopulaFitRankingMethod = CopulaFitRankingMethod.Name Then
                .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                'calls before this might have set it to NONE, we need to set it to Fill
            Else
                .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                'allcells sizes the column to fit its largest element (name fits small elements)
            End If

            ' Sorting uses the Tag objects through GridFitsSortComparer, so the order depends on
            ' the raw statistics, not on the formatted cell strings.
            .Sort(New GridFitsSortComparer(m_CopulaFitRankingMethod))

        End With
    End Sub

    ''' <summary>
    ''' Maps a ranking method to its grid column, using the indices fixed in
    ''' GridFits_InitializeControl.
    ''' </summary>
    Private ReadOnly Property GridFits_RankingColumn(ByVal p_CopulaFitRankingMethod As CopulaFitRankingMethod) As DataGridViewColumn
        Get
            Select Case p_CopulaFitRankingMethod
                Case CopulaFitRankingMethod.Name : Return GridFits.Columns(1)
                Case CopulaFitRankingMethod.AvLogLikelihood : Return GridFits.Columns(2)
                Case CopulaFitRankingMethod.AIC : Return GridFits.Columns(3)
                Case CopulaFitRankingMethod.BIC : Return GridFits.Columns(4)
                Case Else : Throw New ArgumentOutOfRangeException("CopulaFitRankingMethod")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Committing on the dirty-state change makes a checkbox toggle raise CellValueChanged at once,
    ''' not only when the cell loses focus.
    ''' </summary>
    Public Sub GridFits_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles GridFits.CurrentCellDirtyStateChanged
        'We want the checkbox value to be committed before CellValueChanged event is triggered
        If GridFits.IsCurrentCellDirty Then GridFits.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ''' <summary>
    ''' Treats the checkbox column like a radio button. A click on an unchecked row selects its fit,
    ''' and a click on the checked row clears the selection. The header row (-1) and other columns
    ''' are ignored.
    ''' </summary>
    Private Sub GridFits_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles GridFits.CellClick
        If m_PreventEvents Then Return
        If e.ColumnIndex <> 0 Or e.RowIndex = -1 Then Return
        'click on the checkbox

        'RadioButton Selection
        Dim lNewChecked As Boolean = Not CType(GridFits.Rows(e.RowIndex).Cells(0).Value, Boolean)
        If lNewChecked Then
            m_SelectedFit = DirectCast(GridFits.Rows(e.RowIndex).Tag, CopulaFitResult)
        Else
            m_SelectedFit = Nothing
        End If

        ' Writing the cell under suppression stops GridFits_CellValueChanged from handling the
        ' same change a second time. The other rows are unchecked later, when the deferred
        ' UpdateWindow runs GridFits_UpdateControl.
        m_PreventEvents = True
        GridFits.Rows(e.RowIndex).Cells(0).Value = lNewChecked
        GridFits.EndEdit()
        m_PreventEvents = False

        UpdateWindowAsync()
    End Sub

    ''' <summary>
    ''' Handles checkbox values committed through GridFits_CurrentCellDirtyStateChanged while events
    ''' are not suppressed, using the same select-or-clear rule as GridFits_CellClick.
    ''' </summary>
    Private Sub GridFits_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles GridFits.CellValueChanged
        If m_PreventEvents Then Return
        If e.ColumnIndex = 0 Then
            'RadioButton Selection
            If CType(GridFits.Rows(e.RowIndex).Cells(0).Value, Boolean) Then
                m_SelectedFit = DirectCast(GridFits.Rows(e.RowIndex).Tag, CopulaFitResult)
            Else
                m_SelectedFit = Nothing
            End If
            UpdateWindowAsync()
        End If
    End Sub

#End Region

#Region "Graphing Code"

    ''' <summary>Configurations for the Master Graph used from the image grid for individual bivariate comparisions
    ''' and for graph control in the 2 variable case (where only one bivariate graph is used).</summary>
    Private Function CreateBlankBaseGraph(p_ForMasterGraph As Boolean) As ScatterGraph
        'Start with a regular ScatterGraph so that the graph is optimal for bivariate fits
        Dim lScatterGraph As New ScatterGraph(GraphUsage.Unspecified, "", m_RiskContext)

        'Add Curves 
        lScatterGraph.Curves.AddEx(CurveType.ScatterCurve, CurveClassification.Output, Nothing, Localizer.MiscText("GraphCurveDescriptionFit")).AutomaticColor = m_RiskContext.Preferences.Graphing.GraphOutputColor
        ' Curve order is fixed here. Curve 0 holds the generated fit samples and curve 1 the input
        ' data, the indices used by AttachFitDataToGraph and AttachInputDataToGraph.
        lScatterGraph.Curves.AddEx(CurveType.ScatterCurve, CurveClassification.Input, Nothing, Localizer.MiscText("GraphCurveDescriptionData")).AutomaticColor = m_RiskContext.Preferences.Graphing.GraphInputColor

        ' Standardization and confidence ellipses are switched off, so those options are not
        ' available on these graphs.
        lScatterGraph.StandardizationAllowed = False
        lScatterGraph.ConfidenceEllipsesAllowed = False

        ApplyDefaultsToGraph(lScatterGraph, p_ForMasterGraph)

        Return lScatterGraph
    End Function

    ''' <summary>
    ''' In bivariate mode the legend opens on its statistics view. The multivariate master graph
    ''' hides its legend and delimiters for the small grid images. Dragged-out graphs keep the
    ''' remaining defaults.
    ''' </summary>
    Private Sub ApplyDefaultsToGraph(g As Graph, p_ForMasterGraph As Boolean)


        If m_BivariateMode Then
            'Add Info Panel
            g.Legend.InfoPanelActiveView = "Statistics"
        End If

        If p_ForMasterGraph And Not m_BivariateMode Then
            'Override any default part visibility
            g.Delimiters.Visible = False
            g.Legend.Visible = False

            g.XAxis.DisplayAxis = True
            g.YAxis.DisplayAxis = True
        End If

    End Sub

    ''' <summary>
    ''' The distribution graph is never given data. It only supplies the image for the image grid's
    ''' diagonal cells, where a variable would be paired with itself.
    ''' </summary>
    Private Function CreateDummyDiagonalGraph() As DistributionGraph
        Dim g As New DistributionGraph(GraphUsage.Normal, LanguageID.English, "")

        CType(g.Legend, StandardLegend).DisplayStatisticsTable = False
        g.Delimiters.Visible = False
        g.Legend.Visible = False

        g.XAxis.DisplayAxis = True
        g.YAxis.DisplayAxis = True
        Return g
    End Function

    ''' <summary>
    ''' Loads the data and fit samples for one variable pair into p_Graph. Grid images get a short
    ''' title holding that pair's matrix argument. The full-size bivariate graph instead gets the
    ''' full title from TitleMainText.
    ''' </summary>
    Private Sub UpdateGraph(p_Graph As ScatterGraph,
                            p_RowIndex As Integer,
                            p_ColumnIndex As Integer,
                            p_ForImageGrid As Boolean)

        'Pair to show
        AttachInputDataToGraph(p_Graph, p_RowIndex, p_ColumnIndex)
        AttachFitDataToGraph(p_Graph, p_RowIndex, p_ColumnIndex)


        If p_ForImageGrid Then
            'show the matrix argument in graph title for normal and t, clear it otherwise
            If (m_SelectedFit IsNot Nothing) AndAlso (m_SelectedFit.Copula IsNot Nothing) AndAlso
                ((m_SelectedFit.CopulaType = CopulaType.Gaussian) Or
                 (m_SelectedFit.CopulaType = CopulaType.t)) Then
                ' Only Gaussian and t fits show a per-pair matrix entry, formatted with four
                ' decimals. Other copula types get an empty title, so no title from a previous
                ' cell is left on the shared master graph.
                p_Graph.Title.MainText = Format(m_SelectedFit.Copula.MatrixArgument(p_RowIndex, p_ColumnIndex), "N4")
            Else
                p_Graph.Title.MainText = ""
            End If
            Return
        Else
            If m_BivariateMode Then
                'Update Title
                m_MasterGraph.Title.AutomaticMainText = TitleMainText()

                'Set the splitter width
                GraphControl.SplitterWidth(True) = 285
            End If
        End If
    End Sub

    Private Sub AttachInputDataToGraph(p_Graph As ScatterGraph,
                                       p_RowIndex As Integer,
                                       p_ColumnIndex As Integer)

        Static lStoredRowIndex As Integer = -1
        Static lStoredColumnIndex As Integer = -1


        'Only generate new data if the row or column index has changed
        If (lStoredRowIndex = p_RowIndex) And (lStoredColumnIndex = p_ColumnIndex) Then Return


        'Generate new data
        Dim lData(,) As Double = m_FitInput.GetDataPair(p_ColumnIndex, p_RowIndex)
        Dim lCoordinatesSource As New ScatterDataSource(lData, Double.NaN, Double.NaN)
        p_Graph.Curves(1).ChangeDataSource(lCoordinatesSource)


    End Sub

    ''' <summary>
    ''' Fills curve 0 with the same pair taken from the generated samples, so fit and data can be
    ''' compared point cloud to point cloud.
    ''' </summary>
    Private Sub AttachFitDataToGraph(p_Graph As ScatterGraph,
                                  p_RowIndex As Integer,
                                  p_ColumnIndex As Integer)

        'This method is intended to be called after AttachInputDataToGraph.

        Static lStoredRowIndex As Integer = -1
        Static lStoredColumnIndex As Integer = -1
        Static lGeneratedInput As CopulaFitInput = Nothing

        'Only generate new data if the row or column index or their copula has changed
        Dim lResultsAreCurrent As Boolean = (lStoredRowIndex = p_RowIndex) And
                                                (lStoredColumnIndex = p_ColumnIndex) And
                                                ReferenceEquals(m_GeneratedInput, lGeneratedInput)
        If lResultsAreCurrent Then Return

        'Generate new data
        If m_GeneratedInput IsNot Nothing Then
            Dim lDataList(,) As Double = m_GeneratedInput.GetDataPair(p_ColumnIndex, p_RowIndex)
            Dim lCoordinatesSource As New ScatterDataSource(lDataList, Double.NaN, Double.NaN)
            p_Graph.Curves(0).ChangeDataSource(lCoordinatesSource)
        Else
            ' With no generated samples, the fit curve is cleared so that samples from an earlier
            ' copula are not left on the graph.
            p_Graph.Curves(0).ChangeDataSource(Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Gives three kinds of title: a data-only text when nothing is selected, the copula name plus
    ''' its error text for a failed fit, or a description of the copula with its parameters.
    ''' </summary>
    Private Function TitleMainText() As String

        If m_SelectedFit Is Nothing Then
            Return Localizer.MiscText("GraphTitleFitInputDataOnly")
        End If


        If m_SelectedFit.Copula Is Nothing Then
            Return CopulaCoreUtil.CopulaName(m_SelectedFit.CopulaType) & ":" & m_SelectedFit.ErrorText
        End If

        Dim lResult As String = Localizer.MiscText("GraphTitleCopulaDescription", CopulaCoreUtil.CopulaName(m_SelectedFit.CopulaType))

        'Append the argument, if any, like "(θ=0.4518)"
        Select Case m_SelectedFit.Copula.Classification
            Case CopulaClassification.Archimedean1ParamOnly
                ' The single parameter is formatted with five decimals, for example a value of
                ' 0.451812 appends "(θ=0.45181)".
                lResult &= "(θ=" & Format(m_SelectedFit.Copula.StandardArgument(0), "N5") & ")"

            Case CopulaClassification.Elliptical

                If m_SelectedFit.CopulaType = CopulaType.t Then
                    ' The t parameter is joined to the string without a format, so it appears in
                    ' the default Double text form.
                    lResult &= "(ν=" & m_SelectedFit.Copula.StandardArgument(0)

                    ' In bivariate mode the only off-diagonal matrix entry (0, 1) is appended.
                    ' With more variables the matrix is shown per pair in the image grid.
                    If m_BivariateMode Then
                        'Add Matrix (just r,) in bivariate case
                        lResult &= ", " & Localizer.MiscText("GraphTitleCoefficientArgumentString",
                                                   Format(m_SelectedFit.Copula.MatrixArgument(0, 1), "N5"))
                    End If

                    lResult &= ")"
                ElseIf m_SelectedFit.CopulaType = CopulaType.Gaussian AndAlso m_BivariateMode Then
                    lResult &= "(" & Localizer.MiscText("GraphTitleCoefficientArgumentString",
                                                           Format(m_SelectedFit.Copula.MatrixArgument(0, 1), "N5")) & ")"
                End If
        End Select

        Return lResult
    End Function

    ''' <summary>
    ''' The row and column headers use the same variable names, giving an n by n grid whose cell (i,
    ''' j) shows variable i against variable j.
    ''' </summary>
    Private Sub PalImageGridResults_InitializeControl()
        'Build a list of variable names 
        Dim lVariableNames(m_FitInput.NumVariables - 1) As String
        For i As Integer = 0 To m_FitInput.NumVariables - 1
            lVariableNames(i) = m_FitInput.VariableName(i)
        Next

        PalImageGridResults.ConfigureControl(lVariableNames, lVariableNames, 230, 170)
        PalImageGridResults.ImageDragAndDropEnabled = True
    End Sub


    ''' <summary>
    ''' Diagonal cells only show the placeholder graph, so they cannot be dragged out.
    ''' </summary>
    Private Sub PalImageGridResults_ImageDragStarting(p_Sender As Object, p_EventArgs As ImageGridImageDragEventArgs) Handles PalImageGridResults.ImageDragStarting
        If p_EventArgs.RowIndex = p_EventArgs.ColumnIndex Then p_EventArgs.Cancel = True
    End Sub

    ''' <summary>
    ''' Every off-diagonal cell is drawn with the one master graph. Its data is switched to the
    ''' requested pair just before the bitmap is taken, so the graph's contents only match the most
    ''' recent cell drawn.
    ''' </summary>
    Private Sub PalImageGridResults_ImageRequest(p_Sender As Object, p_EventArgs As ImageGridRequestEventArgs) Handles PalImageGridResults.ImageRequest
        If p_EventArgs.RowIndex = p_EventArgs.ColumnIndex Then
            p_EventArgs.Image = m_DummyDiagonalGraph.ConstructBitmap(New Size(p_EventArgs.Width, p_EventArgs.Height), True)
            p_EventArgs.ImageShouldBeDisposed = True
        Else
            UpdateGraph(m_MasterGraph, p_EventArgs.RowIndex, p_EventArgs.ColumnIndex, True)
            p_EventArgs.Image = m_MasterGraph.ConstructBitmap(New Size(p_EventArgs.Width, p_EventArgs.Height), True)
            p_EventArgs.ImageShouldBeDisposed = True
        End If
    End Sub

    Private Sub PalImageGridResults_ImageDragCompleted(p_Sender As Object, p_EventArgs As ImageGridImageDragEventArgs) Handles PalImageGridResults.ImageDragCompleted
        ' A fresh graph is built because the master graph is reused for every cell. Handing it out
        ' would let later grid redraws change the dragged graph.
        Dim g As ScatterGraph = CreateBlankBaseGraph(False)

        UpdateGraph(g, p_EventArgs.RowIndex, p_EventArgs.ColumnIndex, False)
        g.Title.AutomaticMainText = TitleMainText()


        If m_SelectedFit IsNot Nothing AndAlso m_SelectedFit.Copula IsNot Nothing Then
            Dim lDescription As String = Localizer.MiscText("GraphDescriptionShowingXvsY", m_FitInput.VariableName(p_EventArgs.RowIndex), m_FitInput.VariableName(p_EventArgs.ColumnIndex))

            ' Elliptical fits also show the matrix entry for the dragged pair in the description.
            If m_SelectedFit.Copula.Classification = CopulaClassification.Elliptical Then
                lDescription &= vbCrLf & Localizer.MiscText("GraphTitleCoefficientArgumentString", Format(m_SelectedFit.Copula.MatrixArgument(p_EventArgs.RowIndex, p_EventArgs.ColumnIndex), "N4"))
            End If
            g.Title.DescriptionText = lDescription
        End If
        g.XAxis.AutomaticTitleText = m_FitInput.VariableName(p_EventArgs.ColumnIndex)
        g.YAxis.AutomaticTitleText = m_FitInput.VariableName(p_EventArgs.RowIndex)

        'Raise Event
        RaiseEvent GraphDragOccurred(g, Localizer.MiscText("DragOffWindowCaption"), p_EventArgs.Location)
    End Sub

#End Region

#Region "Single Bivariate Graph Control"

    Private Sub GraphControl_InitializeControl()
        GraphControl.Graph = m_MasterGraph
    End Sub

    Private Sub GraphControl_UpdateControl()
        ' In bivariate mode the only pair is variables 0 and 1.
        UpdateGraph(m_MasterGraph, 0, 1, False)
    End Sub

    Private Sub GraphControl_ChartInExcelRequest(sender As Object, e As EventArgs) Handles GraphControl.ChartInExcelRequest
        RaiseEvent ChartInExcel(GraphControl.Graph)
    End Sub

#End Region

#Region "Button Handlers"

    ''' <summary>
    ''' Sends only the copula, and only when the fit succeeded, the same rule UpdateWindow uses to
    ''' enable this button.
    ''' </summary>
    Private Sub DXButtonWriteToExcel_Click(sender As Object, e As EventArgs) Handles DXButtonWriteToExcel.Click
        If m_SelectedFit Is Nothing Then Return
        Dim lCopula As Copula = m_SelectedFit.Copula
        If lCopula Is Nothing Then Return

        RaiseEvent WriteToSpreadsheet(lCopula)
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        m_RiskContext.DisplayHelp(HelpContext.CopulaResultWindow)
    End Sub

    ''' <summary>
    ''' The result is ignored here. Only the close check in FormClosing depends on whether the save
    ''' succeeded.
    ''' </summary>
    Private Sub SaveFit_Click(sender As Object, e As EventArgs)
        SaveFitToFile()
    End Sub

    ''' <summary>Offers a save dialog if needed.  Returns True if a file has been saved, if the save dialog is cancelled returns False.</summary>
    Private Function SaveFitToFile() As Boolean
        ' Returns False both when the dialog is dismissed and when writing fails. FormClosing
        ' relies on this to keep the window open.
        Dim lFilename As String = ""
        Dim lFileDialog As New Windows.Forms.SaveFileDialog
        lFileDialog.Title = m_RiskContext.ProductName
        lFileDialog.AddExtension = True
        lFileDialog.Filter = m_RiskContext.ResourceString(LocalizedStringCategory.Correlation, "Correlation_DescriptionOfCopulaFitFile") & " (*.cft)|*.cft"
        lFileDialog.FileName = "CopulaFit.cft"
        If lFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            lFilename = lFileDialog.FileName
        Else
            lFilename = ""

        End If
        lFileDialog.Dispose()
        lFileDialog = Nothing

        If lFilename = "" Then Return False

        ' Saves the current ranking and selection with the fit, so PassSavedFitInfo can restore
        ' the window as the user left it.
        Dim lSavedFitInfo As New SavedCopulaFitInformation(m_RiskContext)
        lSavedFitInfo.FitInput = m_FitInput
        lSavedFitInfo.FitResults = m_FitResults
        lSavedFitInfo.RankingStatistic = m_CopulaFitRankingMethod
        lSavedFitInfo.SelectedFit = m_SelectedFit

        Try
            lSavedFitInfo.SaveToFile(lFilename)
            m_ShowLongFitTimeSavePrompt = False 'We just saved it
            Return True
        Catch ex As Exception
            ' On failure the flag stays set, so the user is prompted again when trying to close.
            CType(m_RiskContext, WinFormsProductContext).DisplayFormError(Me, ex.Message)
            'Do not close window, do not set m_ShowLongFitTimeSavePrompt = False
            Return False
        End Try
    End Function


    Private Sub DXButtonBack_Click(sender As Object, e As EventArgs) Handles DXButtonBack.Click
        RaiseEvent GoBackToFitCopulaDialog()
    End Sub

#End Region

#Region "Events that we raise"
    ''' <summary>
    ''' Raised with a newly built graph when an image-grid cell is dropped, along with a caption and
    ''' the drop location.
    ''' </summary>
    Private Event GraphDragOccurred(p_Graph As Galvator.DT.Graphing.Graph, p_Title As String, p_Location As System.Drawing.Point) Implements IFitCopulaResultWindow.GraphDragOccurred
    Public Event WriteToSpreadsheet(p_Copula As Copula) Implements IFitCopulaResultWindow.WriteToSpreadsheet
    Public Event ChartInExcel(p_Graph As Graph) Implements IFitCopulaResultWindow.ChartInExcel
    Public Event GoBackToFitCopulaDialog() Implements IFitCopulaResultWindow.GoBackToFitCopulaDialog

#End Region

#Region "Grid Fit Comparer"

    ''' <summary>
    ''' Orders grid rows by the active ranking statistic: ascending for AIC and BIC, where lower is
    ''' better, and descending for average log-likelihood, where higher is better. NaN values always
    ''' sort last. Equal or NaN values, and Name ranking, fall back to the copula name.
    ''' </summary>
    Private Class GridFitsSortComparer
        Implements System.Collections.IComparer


        Private m_CopulaFitRankingMethod As CopulaFitRankingMethod
        ''' <summary>For sorting CopulaFitResult strings see CopulaFitDialog.GridFits_CellValueChanged</summary>
        Public Sub New(p_CopulaFitRankingMethod As CopulaFitRankingMethod)
            m_CopulaFitRankingMethod = p_CopulaFitRankingMethod
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim lRow1 As DataGridViewRow = DirectCast(x, DataGridViewRow)
            Dim lRow2 As DataGridViewRow = DirectCast(y, DataGridViewRow)
            Dim lFit1 As CopulaFitResult = DirectCast(lRow1.Tag, CopulaFitResult)
            Dim lFit2 As CopulaFitResult = DirectCast(lRow2.Tag, CopulaFitResult)

            If m_CopulaFitRankingMethod <> CopulaFitRankingMethod.Name Then

                Dim lValue1 As Double
                Dim lValue2 As Double

                Select Case m_CopulaFitRankingMethod
                    Case CopulaFitRankingMethod.AIC
                        lValue1 = lFit1.AIC
                        lValue2 = lFit2.AIC
                    Case CopulaFitRankingMethod.BIC
                        lValue1 = lFit1.BIC
                        lValue2 = lFit2.BIC
                    Case CopulaFitRankingMethod.AvLogLikelihood
                        lValue1 = lFit1.AvLogLikelihood
                        lValue2 = lFit2.AvLogLikelihood
                End Select

                ' A NaN sorts after any number whatever the direction. For example, AIC values 10,
                ' NaN and 5 sort as 5, 10, NaN.
                If Double.IsNaN(lValue1) And Not Double.IsNaN(lValue2) Then Return 1
                If Double.IsNaN(lValue2) And Not Double.IsNaN(lValue1) Then Return -1

                If Not Double.IsNaN(lValue1) And Not Double.IsNaN(lValue2) Then

                    Dim lFlip As Integer
                    ' lFlip reverses the order for likelihood. With AvLogLikelihood values -1.2
                    ' and -0.8, the -0.8 row comes first.
                    If m_CopulaFitRankingMethod = CopulaFitRankingMethod.AvLogLikelihood Then
                        lFlip = -1
                    Else
                        lFlip = 1
                    End If

                    If lValue1 < lValue2 Then Return -1 * lFlip
                    If lValue1 > lValue2 Then Return 1 * lFlip
                End If

            End If

            ' Reached for Name ranking, for ties, and when both values are NaN. The names are
            ' compared without regard to case.
            Return StrComp(CopulaCoreUtil.CopulaName(lFit1.CopulaType), CopulaCoreUtil.CopulaName(lFit2.CopulaType), CompareMethod.Text)
        End Function

    End Class

#End Region

End Class
