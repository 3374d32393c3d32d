''' <summary>
''' Shows the results of fitting several copulas to multivariate input data in a modeless window
''' owned by Excel. The window has a grid of candidate fits ranked by a chosen statistic, plus
''' either one scatter graph (two variables) or a grid of pairwise scatter thumbnails (three or
''' more), each overlaying samples drawn from the selected copula on the input data. Either
''' ShowWindow overload fills the shared state (input, results, ranking method, selected fit) and
''' then calls ShowWindow_Common, which builds the controls and runs the first UpdateWindow. Later,
''' grid clicks and the ranking menu change m_SelectedFit or m_CopulaFitRankingMethod and then call
''' UpdateWindow, directly or through a timer, to re-sort the grid, resample when the selected
''' copula changes, and redraw. m_PreventEvents is raised whenever the code itself writes to
''' controls, so the grid handlers ignore those writes.
''' </summary>
Friend Class FitCopulaResultWindow

    ''' <summary>
    ''' Number of points drawn from the selected copula for the overlay curve. They are drawn again
    ''' only when a different copula object becomes selected.
    ''' </summary>
    Private Const NUM_GENERATED_SAMPLES As Integer = 1000

#Region " Variables for everything "

    Private WithEvents m_Root As Root 'Object representing product-level info
    ''' <summary>
    ''' True while the code itself is changing controls, so CellClick and CellValueChanged leave
    ''' m_SelectedFit alone. Each place that sets it resets it to False before returning.
    ''' </summary>
    Private m_PreventEvents As Boolean
    Private m_FitInput As Core.CopulaFitInput
    Private m_FitResults As List(Of Core.CopulaFitResult)
    ''' <summary>
    ''' Set only when a fresh fit is flagged as slow, and cleared after a successful save. While
    ''' True, FormClosing asks the user whether to save before the window closes.
    ''' </summary>
    Private m_ShowLongFitTimeSavePrompt As Boolean
    'Display options
    Private m_CopulaFitRankingMethod As CopulaFitRankingMethod
    ''' <summary>
    ''' True when the input has exactly two variables. It chooses between the single graph and the
    ''' image grid, and it also changes the title text and the styling of the master graph.
    ''' </summary>
    Private m_BivariateMode As Boolean

#End Region

#Region " Construction "

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region " Show window "

    ''' <summary>
    ''' Reopens a saved fit: the ranking statistic and the selected fit come from the saved data.
    ''' Because the fit is already on disk, no save prompt is shown on close.
    ''' </summary>
    Public Sub ShowWindow(ByVal p_SavedCopulaFitInfo As SavedCopulaFitInformation)
        m_FitInput = p_SavedCopulaFitInfo.FitInput
        m_FitResults = p_SavedCopulaFitInfo.FitResults
        m_ShowLongFitTimeSavePrompt = False
        m_CopulaFitRankingMethod = p_SavedCopulaFitInfo.RankingStatistic
        m_SelectedFit = p_SavedCopulaFitInfo.SelectedFit
        ShowWindow_Common()
    End Sub

    ''' <summary>
    ''' Used for a fresh fit. The ranking starts at AIC, and the initial selection is the fit with
    ''' the lowest AIC.
    ''' </summary>
    Public Sub ShowWindow(ByVal p_FitInput As Core.CopulaFitInput, ByVal p_FitResults As List(Of Core.CopulaFitResult), ByVal p_FitTookLongTime As Boolean)
        m_FitInput = p_FitInput
        m_FitResults = p_FitResults
        m_ShowLongFitTimeSavePrompt = p_FitTookLongTime
        m_CopulaFitRankingMethod = CopulaFitRankingMethod.AIC

        'Best initial "selected fit" is the one with the lowest AIC - if all fits are undefined, the selected fit will be undefined
        Dim l_MinAIC As Double = Double.PositiveInfinity
        Dim l_AIC As Double
        ' The strict less-than keeps the first fit in list order on ties. A NaN AIC never compares
        ' less, so it is never chosen. Example: AICs 12.5, NaN, 10.1 select the third fit. If no
        ' AIC is below +Infinity, m_SelectedFit keeps whatever value it already had.
        For Each l_FitResult As Core.CopulaFitResult In m_FitResults
            l_AIC = l_FitResult.AIC
            If l_AIC < l_MinAIC Then
                l_MinAIC = l_AIC
                m_SelectedFit = l_FitResult
            End If
        Next

        ShowWindow_Common()
    End Sub

    ''' <summary>
    ''' Shared setup for both overloads, and the order of steps matters. The graphs are created
    ''' first because GraphControl_InitializeControl attaches m_MasterGraph. Events are suppressed
    ''' while the combo box and grid are filled, so populating the checkbox column cannot change the
    ''' selection.
    ''' </summary>
    Private Sub ShowWindow_Common()
        'Initialize stuff for this type of fit
        m_BivariateMode = (m_FitInput.NumVariables = 2)
        ' In bivariate mode this one graph is what GraphControl shows. Otherwise it is redrawn and
        ' rendered once for every off-diagonal thumbnail.
        m_MasterGraph = CreateBlankBaseGraph(True)
        If Not m_BivariateMode Then
            ' Only the image grid has diagonal cells, so the blank diagonal graph is created only
            ' in multivariate mode.
            m_DummyDiagonalGraph = CreateDummyDiagonalGraph()
        End If

        m_PreventEvents = True

        'Initialize the control that selects the criterion for "best fits first"
        ComboFitRanking_InitializeControl()

        'Initialize the grid control
        GridFits_InitializeControl()

        'Initialize appropriate graph or grid control
        GraphControl.Visible = m_BivariateMode
        ImageGridControl.Visible = Not m_BivariateMode
        TextMultivariateTitle.Visible = Not m_BivariateMode
        If m_BivariateMode Then
            ' The bivariate graph fills the right-hand split panel.
            GraphControl.Location = New Point(0, 0)
            GraphControl.Size = SplitContainer1.Panel2.ClientSize
            GraphControl_InitializeControl()
        Else
            ImageGridControl_InitializeControl()
        End If

        'Scale by DPI (just want 100% and 125% support right now - display is "legible" at 100% DPI, but controls are too small to be usable.  
        'Try and work around that - otherwise at least allow some access at a higher DPI)
        Using gr As Graphics = Me.CreateGraphics
            If gr.DpiX > 96 Then
                ' The splitter moves halfway between no scaling and full DPI scaling, using the
                ' factor (1 + dpi/96)/2. At 120 DPI the factor is (1 + 1.25)/2 = 1.125, so a
                ' distance of 400 becomes 450.
                SplitContainer1.SplitterDistance = CType(SplitContainer1.SplitterDistance * (1 + (gr.DpiX / 96)) / 2, Integer)
            End If
        End Using

        ' Events are re-enabled before localization and the first update; UpdateWindow raises its
        ' own guard while it runs.
        m_PreventEvents = False

        'Localize before showing
        LocalizeWindow()

        'Scale for high DPI, since we are changing the size of one of the SplitContainer panels
        Core.WinFormUtil.ScaleControlsForHighDPI(Me)

        'Update windows but don't update fit grid (we just initialized it)
        UpdateWindow(True, True)

        'Show the window
        Core.Dtools.RestoreExcelCOMMessageFilter()
        ' Shows the window modelessly, with Excel's main window as its owner, between the two
        ' message-filter calls.
        Show(Core.ExcelUtil.ApplicationWin32Window(Root.ExcelApplication))
        Core.Dtools.UndoRestoreExcelCOMMessageFilter()
    End Sub

    ''' <summary>
    ''' m_Root is connected only once the window is on screen. AppSettingsChanged is handled from
    ''' here until FormClosing sets m_Root back to Nothing.
    ''' </summary>
    Private Sub FitCopulaResultWindow_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        'Connect with root object
        m_Root = Root.SelfRef

        Root.AppContext.ModelessFormShown(Me)
    End Sub

    ''' <summary>
    ''' Yes saves the fit, and a cancelled or failed save cancels the close. No closes without
    ''' saving, and Cancel keeps the window open. The disconnect and cleanup below run only when the
    ''' close actually goes ahead.
    ''' </summary>
    Private Sub CopulaFitResultWindow_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim l_YesNoCancel As DialogResult

        If m_ShowLongFitTimeSavePrompt Then
            l_YesNoCancel = General.DisplayDialogYesNoCancelQuery(Me, GetWindowString("QueryMessage_SaveLongFit"))
            Select Case l_YesNoCancel
                Case Windows.Forms.DialogResult.Yes
                    If Not SaveFitToFile() Then
                        e.Cancel = True
                        Exit Sub
                    End If
                Case Windows.Forms.DialogResult.No
                    'Nop
                Case Windows.Forms.DialogResult.Cancel
                    e.Cancel = True
                    Exit Sub
            End Select
        End If

        'Disconnect from root object
        m_Root = Nothing

        Root.AppContext.ModelessFormClosed(Me)

        'Clean-up
        If m_FitRankingMenu IsNot Nothing Then
            m_FitRankingMenu.Dispose()
            m_FitRankingMenu = Nothing
        End If
        ' In bivariate mode this graph is also the one assigned to GraphControl.Graph.
        If m_MasterGraph IsNot Nothing Then
            m_MasterGraph.Dispose()
            m_MasterGraph = Nothing
        End If
        If m_DummyDiagonalGraph IsNot Nothing Then
            m_DummyDiagonalGraph.Dispose()
            m_DummyDiagonalGraph = Nothing
        End If
    End Sub

#End Region

#Region " Re-show window "

    'Use reshow to show window by "updating" the window instead of destroying and constructing it from scratch
    'If p_UpdateFitsGrid is set to False, then the calling code should have already manually updated the fit grid
    ' with any changes for m_Fit[] settings
    Private Sub UpdateWindowAsync()
        'Timer method shouldn't start time until this function ends, so won't really be async (this is important - don't redraw window when menu is still open)
        TimerUpdateDelay.Enabled = True
    End Sub

    ''' <summary>
    ''' The timer is disabled first so that each request gives exactly one tick. Because the tick
    ''' runs after the requesting handler has returned, an open menu or grid edit has finished
    ''' before the full redraw starts.
    ''' </summary>
    Private Sub TimerUpdateDelay_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerUpdateDelay.Tick
        TimerUpdateDelay.Enabled = False
        UpdateWindow(True, True)
    End Sub

    ''' <summary>
    ''' p_UpdateFitsGrid re-checks the select column and re-sorts the rows. p_UpdateGraphs resamples
    ''' if needed and redraws. The title and the enabled state of the write button are refreshed in
    ''' every case.
    ''' </summary>
    Private Sub UpdateWindow(ByVal p_UpdateFitsGrid As Boolean, ByVal p_UpdateGraphs As Boolean)
        m_PreventEvents = True

        'Re-order and update fit grid
        If p_UpdateFitsGrid Then
            GridFits_UpdateControl()
        End If
        If Not m_BivariateMode Then
            TextMultivariateTitle.Text = TitleMainText()
        End If

        'Update the graph/image grid
        If p_UpdateGraphs Then
            Dim l_GenSamples As Double(,)

            'If the selected fit is changed, generate an input for it
            If m_SelectedFit Is Nothing OrElse m_SelectedFit.Copula Is Nothing Then
                m_GeneratedCopula = Nothing
                m_GeneratedInput = Nothing
            ElseIf m_SelectedFit.Copula IsNot m_GeneratedCopula Then
                m_GeneratedCopula = m_SelectedFit.Copula
                Try
                    ' The samples are wrapped in a CopulaFitInput so that the same GetDataPair
                    ' call serves both the input data and the generated data. If generation fails,
                    ' the overlay simply disappears, but m_GeneratedCopula is already set, so that
                    ' copula is not retried.
                    l_GenSamples = m_GeneratedCopula.GenerateSamples(NUM_GENERATED_SAMPLES, Core.RandomNumberGenerator.RandMT, 1, True)
                    m_GeneratedInput = New Core.CopulaFitInput(l_GenSamples, Nothing, True)
                Catch ex As Exception
                    'If this fails, just move on ignoring the error
                    m_GeneratedInput = Nothing
                End Try
            End If

            'Update the graph or image grid
            If m_BivariateMode Then
                ' Redraws the pair (0,1) on the master graph.
                GraphControl_UpdateControl()
            Else
                ' In multivariate mode the thumbnails are built in ImageGridControl_ImageRequest,
                ' which reads the m_GeneratedInput and m_SelectedFit values set above.
                ImageGridControl.Refresh(True)
            End If
        End If

        'Enable/disable buttons
        ButtonWriteToSpreadsheet.Enabled = (m_SelectedFit IsNot Nothing AndAlso m_SelectedFit.Copula IsNot Nothing)

        m_PreventEvents = False
    End Sub

#End Region

#Region " General methods "

    'Helper function that provides an easy way of accessing localized strings
    ' The parameter is a relative RC name - given a relative RC string StringName, the corresponding
    '  absolute RC string is "FitCopulaResultWindow_" + p_RelativeIDString
    ' (see GetResourceString() for more details)
    Private Function GetWindowString(ByVal p_RelativeIDString As String, Optional ByVal p_Arg0 As Object = Nothing, Optional ByVal p_Arg1 As Object = Nothing, Optional ByVal p_Arg2 As Object = Nothing) As String
        ' Example: "WindowCaption" looks up the resource "FitCopulaResultWindow_WindowCaption"; up
        ' to three arguments are passed through for formatting.
        Return General.GetResourceString("FitCopulaResultWindow_" & p_RelativeIDString, p_Arg0, p_Arg1, p_Arg2)
    End Function

    Private Sub AssignControlText(ByVal p_Control As Control)
        ' The resource name comes from the control's Name. For example, ButtonSaveFit reads
        ' "FitCopulaResultWindow_ControlCaption_ButtonSaveFit".
        p_Control.Text = GetWindowString("ControlCaption_" & p_Control.Name)
    End Sub

    Private Sub LocalizeWindow()
        'Set caption
        Me.Text = GetWindowString("WindowCaption")

        'Set captions for help, ok, cancel, and apply buttons (handled by function - these buttons have standardized captions
        ToolTips.SetToolTip(ButtonHelp, General.GetCommonString(Core.CommonString.ToolTip_Help, Nothing, Nothing, Nothing))
        AssignControlText(ButtonSaveFit)
        AssignControlText(ButtonWriteToSpreadsheet)
        ButtonClose.Text = General.GetCommonString(Core.CommonString.Button_Close, Nothing, Nothing, Nothing)

        'Scale fonts based on user's language
        Root.AppContext.ApplyRecommendedFontToFormControls(Me)
    End Sub

#End Region

#Region " Best fits first combo box methods "

    ''' <summary>
    ''' The combo box holds a single fixed caption; the actual ranking is chosen from the popup menu
    ''' built in ComboFitRanking_DropDown.
    ''' </summary>
    Private Sub ComboFitRanking_InitializeControl()
        'Initialize fit method list
        ComboFitRanking.Items.Add(GetWindowString("DefaultItem_ComboFitRanking"))
        ComboFitRanking.SelectedIndex = 0
    End Sub

    Private m_FitRankingMenu As ContextMenuStrip
    Private Sub ComboFitRanking_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboFitRanking.DropDown
        ' A drop-down height of 1 hides the combo box's own list, so only the context menu appears
        ' below it.
        ComboFitRanking.DropDownHeight = 1

        ' The menu is rebuilt on every drop-down so that its check mark matches the current
        ' ranking. The previous menu is disposed first, and the last one is disposed in
        ' FormClosing.
        If m_FitRankingMenu IsNot Nothing Then
            m_FitRankingMenu.Dispose()
            m_FitRankingMenu = Nothing
        End If
        m_FitRankingMenu = New ContextMenuStrip

        ComboFitRanking_AddOneMenuItem(m_FitRankingMenu, CopulaFitRankingMethod.Name)
        m_FitRankingMenu.Items.Add("-")
        ComboFitRanking_AddOneMenuItem(m_FitRankingMenu, CopulaFitRankingMethod.AIC)
        ComboFitRanking_AddOneMenuItem(m_FitRankingMenu, CopulaFitRankingMethod.BIC)
        m_FitRankingMenu.Items.Add("-")
        ComboFitRanking_AddOneMenuItem(m_FitRankingMenu, CopulaFitRankingMethod.AvLogLikelihood)

        'Show menu below selected fit type combo box
        m_FitRankingMenu.Show(ComboFitRanking, New Point(0, ComboFitRanking.Height))
    End Sub

    ''' <summary>
    ''' Maps a ranking method to its localized label, checks the item if it is the current method,
    ''' and stores the method in Tag for the click handler. A method not listed here gets an empty
    ''' label.
    ''' </summary>
    Private Sub ComboFitRanking_AddOneMenuItem(ByVal p_Menu As ContextMenuStrip, ByVal p_CopulaFitRankingMethod As CopulaFitRankingMethod)
        Dim l_Text As String = ""
        Select Case p_CopulaFitRankingMethod
            Case CopulaFitRankingMethod.Name : l_Text = GetWindowString("ComboItem_Name")
            Case CopulaFitRankingMethod.AIC : l_Text = GetWindowString("ComboItem_AIC")
            Case CopulaFitRankingMethod.BIC : l_Text = GetWindowString("ComboItem_BIC")
            Case CopulaFitRankingMethod.AvLogLikelihood : l_Text = GetWindowString("ComboItem_LogL")
        End Select

        Dim l_MenuItem As New ToolStripMenuItem(l_Text)
        l_MenuItem.Checked = (p_CopulaFitRankingMethod = m_CopulaFitRankingMethod)
        l_MenuItem.Tag = p_CopulaFitRankingMethod
        p_Menu.Items.Add(l_MenuItem)
        AddHandler l_MenuItem.Click, AddressOf ComboFitRanking_MenuItemClicked
    End Sub

    Private Sub ComboFitRanking_MenuItemClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        'Force menu to close and select "Best Fits First"
        ComboFitRanking.DroppedDown = False
        ' Puts the combo box back on its single caption item.
        ComboFitRanking.SelectedIndex = 0

        'Update combo box based on menu selection
        Dim l_MenuItemMethod As CopulaFitRankingMethod = CType(CType(sender, ToolStripMenuItem).Tag, CopulaFitRankingMethod)
        ' Choosing the current method again does nothing. A change re-sorts the grid only, because
        ' the graphs do not depend on the ranking.
        If l_MenuItemMethod <> m_CopulaFitRankingMethod Then
            m_CopulaFitRankingMethod = l_MenuItemMethod
            UpdateWindow(True, False)
        End If
    End Sub

#End Region

#Region " Fit selection datagrid methods "

    ''' <summary>
    ''' Columns are 0 select checkbox, 1 name, 2 AvLogL, 3 AIC and 4 BIC. These indexes are
    ''' hard-coded in GridFits_RankingColumn, the selection handlers and GridFits_UpdateControl, so
    ''' the column order must stay. Each row keeps its fit result in Tag, which sorting and
    ''' selection read back, because rows stop matching m_FitResults positions after the first sort.
    ''' </summary>
    Private Sub GridFits_InitializeControl()
        With GridFits
            .SuspendLayout()

            'Initialize formatting
            .Font = New Font("Tahoma", 8.25!, FontStyle.Regular, GraphicsUnit.Point, 0)

            'Actual grid initialization
            .Columns.Clear()
            Core.DGVUtil.AddCheckBoxColumn(GridFits, "Select")
            .Columns.Add("Name", GetWindowString("ColumnName_Fit"))
            .Columns.Add("AvLogL", GetWindowString("ColumnName_AvLogL"))
            .Columns.Add("AIC", GetWindowString("ColumnName_AIC"))
            .Columns.Add("BIC", GetWindowString("ColumnName_BIC"))

            .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns(1).ReadOnly = True
            For i As Integer = 2 To .Columns.Count - 1
                With .Columns(i)
                    .ReadOnly = True
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    ' Programmatic sort mode stops header clicks from sorting. Rows are ordered
                    ' only by GridFitsSortComparer.
                    .SortMode = DataGridViewColumnSortMode.Programmatic
                End With
            Next

            .RowCount = m_FitResults.Count
            .RowHeadersVisible = False
            ' Before the first sort, row i holds m_FitResults(i).
            For i As Integer = 0 To m_FitResults.Count - 1
                .Rows(i).Tag = m_FitResults(i)
                .Rows(i).Cells(0).Value = False
                .Rows(i).Cells(1).Value = Core.CopulaUtil.CopulaName(m_FitResults(i).CopulaType)
                .Rows(i).Cells(2).Value = FormatResultStatistic(m_FitResults(i).AvLogLikelihood)
                .Rows(i).Cells(3).Value = FormatResultStatistic(m_FitResults(i).AIC)
                .Rows(i).Cells(4).Value = FormatResultStatistic(m_FitResults(i).BIC)
                ' Fits that produced no copula are shown in grey italic. They can still be
                ' checked, and then the title shows their error text.
                If m_FitResults(i).Copula Is Nothing Then
                    .Rows(i).DefaultCellStyle.ForeColor = Color.Gray
                    .Rows(i).DefaultCellStyle.Font = New Font("Tahoma", 8.25!, FontStyle.Italic)
                End If
            Next

            .ResumeLayout()
        End With
    End Sub

    ''' <summary>
    ''' Examples: 0 gives "0.0000"; 2.5E-7 and 2.0E6 use "E3"; 0.0012 uses "N8" so that its digits
    ''' stay visible; 123.456 uses "N4". Formatting follows Root.Language.
    ''' </summary>
    Private Function FormatResultStatistic(ByVal p_Value As Double) As String
        Dim l_NumberFormatString As String = ""

        If p_Value = 0 Then
            Return "0.0000"
        End If

        'Exponential format if value is so small that normal format would start looking like E-0
        If Math.Abs(p_Value) < 0.000001 Or Math.Abs(p_Value) > 1000000.0# Then
            l_NumberFormatString = "E3"
        ElseIf Math.Abs(p_Value) < 0.005 Then
            l_NumberFormatString = "N8"
        Else
            l_NumberFormatString = "N4"
        End If
        Return Core.FormatUtil.FormatSimpleValue(p_Value, False, Root.Language, l_NumberFormatString)
    End Function

    ''' <summary>
    ''' The checkbox column is rebuilt from m_SelectedFit by Tag reference, so at most one row is
    ''' checked. Only the statistic being ranked on is shown; ranking by Name shows none of the
    ''' statistics.
    ''' </summary>
    Private Sub GridFits_UpdateControl()
        With GridFits
            'Re-initialize "select" column
            Dim l_SelectIndex As Integer = m_FitResults.IndexOf(m_SelectedFit)
            For i As Integer = 0 To m_FitResults.Count - 1
                .Rows(i).Cells(0).Value = (CType(.Rows(i).Tag, Core.CopulaFitResult) Is m_SelectedFit)
            Next

            'Show correct ranking column
            Me(CopulaFitRankingMethod.AvLogLikelihood).Visible = (m_CopulaFitRankingMethod = CopulaFitRankingMethod.AvLogLikelihood)
            ' The default property Me(...) maps each ranking method to its column.
            Me(CopulaFitRankingMethod.AIC).Visible = (m_CopulaFitRankingMethod = CopulaFitRankingMethod.AIC)
            Me(CopulaFitRankingMethod.BIC).Visible = (m_CopulaFitRankingMethod = CopulaFitRankingMethod.BIC)

            'If sorting by Name, use "fill" column autosizing, otherwise use "auto-size" column autosizing
            If m_CopulaFitRankingMethod = CopulaFitRankingMethod.Name Then
                ' When the name column stands alone it fills the grid; otherwise it is sized to
                ' its content, leaving room for the statistic.
                .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Else
                .Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            End If

            'Handle sorting
            .Sort(New GridFitsSortComparer(m_CopulaFitRankingMethod))
        End With
    End Sub

    ''' <summary>
    ''' Default property that maps a ranking method to its grid column, so Me(method) is the column
    ''' for that method. Any other value throws ArgumentOutOfRangeException.
    ''' </summary>
    Default Private ReadOnly Property GridFits_RankingColumn(ByVal p_CopulaFitRankingMethod As CopulaFitRankingMethod) As DataGridViewColumn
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
    ''' Name ranking sorts alphabetically. AIC and BIC sort ascending, with lower values first.
    ''' Average log-likelihood sorts descending. NaN always goes after numbers, and equal values or
    ''' two NaNs fall back to case-insensitive name order. Example for AIC: 10, NaN, 5 sorts to 5,
    ''' 10, NaN.
    ''' </summary>
    Private Class GridFitsSortComparer
        Implements IComparer

        Private m_CopulaFitRankingMethod As CopulaFitRankingMethod

        Public Sub New(ByVal p_CopulaFitRankingMethod As CopulaFitRankingMethod)
            m_CopulaFitRankingMethod = p_CopulaFitRankingMethod
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            'Get fit information for each DataGridView row
            Dim l_FitX As Core.CopulaFitResult = CType(CType(x, DataGridViewRow).Tag, Core.CopulaFitResult)
            Dim l_FitY As Core.CopulaFitResult = CType(CType(y, DataGridViewRow).Tag, Core.CopulaFitResult)
            Dim l_ValX As Double, l_ValY As Double
            Dim l_AscendingValue As Integer

            'If sorting by Name, no special-case handling
            If m_CopulaFitRankingMethod = CopulaFitRankingMethod.Name Then GoTo DefaultSort

            Select Case m_CopulaFitRankingMethod
                Case CopulaFitRankingMethod.AIC : l_ValX = l_FitX.AIC : l_ValY = l_FitY.AIC
                Case CopulaFitRankingMethod.BIC : l_ValX = l_FitX.BIC : l_ValY = l_FitY.BIC
                Case CopulaFitRankingMethod.AvLogLikelihood : l_ValX = l_FitX.AvLogLikelihood : l_ValY = l_FitY.AvLogLikelihood
            End Select

            ' NaN is placed last before any direction is applied, so it stays at the bottom for
            ' every statistic.
            If Double.IsNaN(l_ValX) And Not Double.IsNaN(l_ValY) Then Return 1
            If Double.IsNaN(l_ValY) And Not Double.IsNaN(l_ValX) Then Return -1

            If Not Double.IsNaN(l_ValX) And Not Double.IsNaN(l_ValY) Then
                If m_CopulaFitRankingMethod = CopulaFitRankingMethod.AvLogLikelihood Then
                    ' Negating the result puts higher log-likelihoods first. Example: x = -1.2 and
                    ' y = -0.8 gives x < y, which returns 1, so the row with -0.8 sorts first.
                    l_AscendingValue = -1
                Else
                    l_AscendingValue = 1
                End If
                If l_ValX < l_ValY Then
                    Return -1 * l_AscendingValue
                ElseIf l_ValX > l_ValY Then
                    Return 1 * l_AscendingValue
                End If
            End If
' Also reached when the two values are equal or both NaN.
DefaultSort:
            'Default ordering is to sort by copula name
            Return StrComp(Core.CopulaUtil.CopulaName(l_FitX.CopulaType), Core.CopulaUtil.CopulaName(l_FitY.CopulaType), CompareMethod.Text)
        End Function
    End Class

    ''' <summary>
    ''' Commits checkbox edits at once, so the new value reaches the cell and CellValueChanged fires
    ''' without the user leaving the cell.
    ''' </summary>
    Public Sub GridFits_CurrentCellDirtyStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridFits.CurrentCellDirtyStateChanged
        If GridFits.IsCurrentCellDirty Then
            GridFits.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' A click on a column 0 checkbox toggles the selection. Checking a row selects its fit, and
    ''' unchecking clears the selection. Other rows are unchecked on the next UpdateWindow through
    ''' GridFits_UpdateControl. Header clicks (row -1) and clicks on other columns are ignored.
    ''' </summary>
    Private Sub GridFits_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridFits.CellClick
        If m_PreventEvents Then Exit Sub
        If e.RowIndex < 0 Then Exit Sub
        If e.ColumnIndex <> 0 Then Exit Sub

        ' The new state is the inverse of the value the cell holds when the click arrives.
        Dim l_Selected As Boolean = (Not CType(GridFits.Rows(e.RowIndex).Cells(0).Value, Boolean))
        If l_Selected Then
            m_SelectedFit = CType(GridFits.Rows(e.RowIndex).Tag, Core.CopulaFitResult)
        Else
            m_SelectedFit = Nothing
        End If

        ' The write happens under the guard so that CellValueChanged does not process this change
        ' a second time.
        m_PreventEvents = True
        GridFits.Rows(e.RowIndex).Cells(0).Value = l_Selected
        GridFits.EndEdit()
        m_PreventEvents = False

        UpdateWindowAsync()
    End Sub

    ''' <summary>
    ''' Handles committed checkbox changes that were not made under the guard. Unlike CellClick, it
    ''' reads the cell's value as it now stands rather than inverting it.
    ''' </summary>
    Private Sub GridFits_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridFits.CellValueChanged
        If m_PreventEvents Then Exit Sub
        If e.ColumnIndex <> 0 Then Exit Sub

        Dim l_Selected As Boolean = CType(GridFits.Rows(e.RowIndex).Cells(0).Value, Boolean)
        If l_Selected Then
            m_SelectedFit = CType(GridFits.Rows(e.RowIndex).Tag, Core.CopulaFitResult)
        Else
            m_SelectedFit = Nothing
        End If

        UpdateWindowAsync()
    End Sub

#End Region

#Region " Graphing methods "

    ''' <summary>
    ''' Scatter graph reused for the bivariate display and for every thumbnail render.
    ''' </summary>
    Private m_MasterGraph As Graphing.ScatterGraph
    Private m_DummyDiagonalGraph As Graphing.DistributionGraph
    Private m_SelectedFit As Core.CopulaFitResult
    ''' <summary>
    ''' Samples drawn from m_GeneratedCopula, or Nothing when there is no usable copula or
    ''' generation failed.
    ''' </summary>
    Private m_GeneratedInput As Core.CopulaFitInput
    ''' <summary>
    ''' Records which copula m_GeneratedInput was sampled from. UpdateWindow compares it by
    ''' reference to decide whether to resample.
    ''' </summary>
    Private m_GeneratedCopula As Core.Copula

    ''' <summary>
    ''' Curve 0 holds the fitted samples and curve 1 the input data; the two Attach methods rely on
    ''' these indexes. Standardization and confidence ellipses are turned off for these graphs.
    ''' </summary>
    Private Function CreateBlankBaseGraph(ByVal p_ForMasterGraph As Boolean) As Graphing.ScatterGraph
        Dim l_Graph As New Graphing.ScatterGraph(Graphing.GraphUsage.Standard, "", Root.AppContext)
        l_Graph.Curves.AddEx(Graphing.CurveType.Symbols, Graphing.CurveClassification.IndependentVariable, Nothing, GetWindowString("GraphCurveDescription_Fit"), -1)
        l_Graph.Curves.AddEx(Graphing.CurveType.Symbols, Graphing.CurveClassification.DependentVariable, Nothing, GetWindowString("GraphCurveDescription_Data"), -1)

        l_Graph.StandardizationAllowed = False
        l_Graph.ConfidenceEllipsesAllowed = False

        ApplyDefaultsToGraph(l_Graph, p_ForMasterGraph)

        Return l_Graph
    End Function

    ''' <summary>
    ''' For the master graph in multivariate mode, the delimiters, legend and axes are hidden after
    ''' the defaults are applied, leaving bare thumbnails. AppSettingsChanged calls this again, so
    ''' the stripping is repeated after every defaults refresh.
    ''' </summary>
    Private Sub ApplyDefaultsToGraph(ByVal g As Graphing.Graph, ByVal p_ForMasterGraph As Boolean)
        Root.ApplyDefaultSettingsToGraph(g, "CopulaFit")

        If p_ForMasterGraph And (Not m_BivariateMode) Then
            g.Delimiters.Visible = False
            g.Legend.Visible = False
            g.XAxis.DisplayAxis(True) = False
            g.YAxis.DisplayAxis(True) = False
        End If
    End Sub

    ''' <summary>
    ''' A blank graph with every decoration hidden, rendered in the diagonal cells where a variable
    ''' would meet itself.
    ''' </summary>
    Private Function CreateDummyDiagonalGraph() As Graphing.DistributionGraph
        Dim l_Graph As New Graphing.DistributionGraph(Graphing.GraphUsage.DistributionOnly, Graphing.LanguageID.English_Simple, "")
        Root.ApplyDefaultSettingsToGraph(l_Graph, "CopulaFit")
        CType(l_Graph.Legend, Graphing.StandardLegend).DisplayStatisticsTable = False
        l_Graph.Delimiters.Visible = False
        l_Graph.Legend.Visible = False
        l_Graph.XAxis.DisplayAxis(True) = False
        l_Graph.YAxis.DisplayAxis(True) = False
        Return l_Graph
    End Function

    ''' <summary>
    ''' Row and column indexes are variable indexes, and the bivariate display always uses (0,1).
    ''' For thumbnails of elliptical normal or t copulas, the title shows that pair's matrix entry
    ''' in N4, for example "0.7321"; other copulas get an empty title.
    ''' </summary>
    Private Sub UpdateGraph(ByVal p_Graph As Graphing.ScatterGraph, ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer, ByVal p_ForImageGrid As Boolean)
        AttachInputDataToGraph(p_Graph, p_RowIndex, p_ColumnIndex)
        AttachFitDataToGraph(p_Graph, p_RowIndex, p_ColumnIndex)

        If Not p_ForImageGrid Then
            If m_BivariateMode Then
                m_MasterGraph.Title.AutomaticMainText = TitleMainText()
            End If
        Else
            If m_SelectedFit IsNot Nothing AndAlso m_SelectedFit.Copula IsNot Nothing AndAlso (m_SelectedFit.CopulaType = Core.CopulaType.EllipticalNormal Or m_SelectedFit.CopulaType = Core.CopulaType.EllipticalT) Then
                p_Graph.Title.MainText = Format(m_SelectedFit.Copula.MatrixArgument(p_RowIndex, p_ColumnIndex), "N4")
            Else
                p_Graph.Title.MainText = ""
            End If
        End If
    End Sub

    Private Sub AttachInputDataToGraph(ByVal p_Graph As Graphing.ScatterGraph, ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer)
        Static sl_LastRowIndex As Integer = -1
        Static sl_LastColumnIndex As Integer = -1
        Dim l_Data As Double(,)
        Dim l_DataSource As Graphing.ScatterDataSource

        If sl_LastRowIndex = p_RowIndex And sl_LastColumnIndex = p_ColumnIndex Then Exit Sub

        'Attach new data
        l_Data = m_FitInput.GetDataPair(p_ColumnIndex, p_RowIndex)
        l_DataSource = New Graphing.ScatterDataSource(l_Data, Double.NaN, Double.NaN)
        p_Graph.Curves(1).ChangeDataSource(l_DataSource, "")
    End Sub

    Private Sub AttachFitDataToGraph(ByVal p_Graph As Graphing.ScatterGraph, ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer)
        Static sl_LastRowIndex As Integer = -1
        Static sl_LastColumnIndex As Integer = -1
        Static sl_LastGeneratedInput As Core.CopulaFitInput = Nothing
        Dim l_Data As Double(,)
        Dim l_DataSource As Graphing.ScatterDataSource

        'Attach new data (if generated input is not defined, no row or column selected, fit is not complete, or copula is incomplete, can't attach new data)
        If sl_LastRowIndex = p_RowIndex And sl_LastColumnIndex = p_ColumnIndex And sl_LastGeneratedInput Is m_GeneratedInput Then Exit Sub

        If m_GeneratedInput IsNot Nothing Then
            l_Data = m_GeneratedInput.GetDataPair(p_ColumnIndex, p_RowIndex)
            l_DataSource = New Graphing.ScatterDataSource(l_Data, Double.NaN, Double.NaN)
            p_Graph.Curves(0).ChangeDataSource(l_DataSource, "")
        Else
            p_Graph.Curves(0).ChangeDataSource(Nothing, "")
        End If
    End Sub

    ''' <summary>
    ''' No selection gives the input-only title, and a failed fit gives its name plus its error
    ''' text. A successful fit gives its description with parameters: θ for single-argument
    ''' Archimedean copulas (N5), ν for the t copula, and the (0,1) coefficient only in bivariate
    ''' mode. In multivariate mode a normal copula gets no parameter text.
    ''' </summary>
    Private Function TitleMainText() As String
        If m_SelectedFit Is Nothing Then
            Return GetWindowString("GraphTitle_FitInputDataOnly")
        ElseIf m_SelectedFit.Copula Is Nothing Then
            Return Core.CopulaUtil.CopulaName(m_SelectedFit.CopulaType) & ":" & m_SelectedFit.ErrorText
        Else
            Dim l_TitleText As String

            l_TitleText = GetWindowString("GraphTitle_CopulaDescription", Core.CopulaUtil.CopulaName(m_SelectedFit.CopulaType))
            Select Case m_SelectedFit.Copula.Classification
                Case Core.CopulaClassification.SingleArgumentArchimedean
                    l_TitleText = l_TitleText & "(θ=" & Format(m_SelectedFit.Copula.StandardArgument(0), "N5") & ")"
                Case Core.CopulaClassification.TwoArgumentEllipitical
                    If m_SelectedFit.CopulaType = Core.CopulaType.EllipticalT Then
                        ' ν is appended with CStr, without rounding.
                        l_TitleText = l_TitleText & "(ν=" & CStr(m_SelectedFit.Copula.StandardArgument(0))
                        If m_BivariateMode Then
                            l_TitleText = l_TitleText & ", " & GetWindowString("GraphTitle_CoefficientArgumentString", Format(m_SelectedFit.Copula.MatrixArgument(0, 1), "N5"))
                        End If
                        l_TitleText = l_TitleText & ")"
                    ElseIf m_SelectedFit.CopulaType = Core.CopulaType.EllipticalNormal AndAlso m_BivariateMode Then
                        l_TitleText = l_TitleText & "(" & GetWindowString("GraphTitle_CoefficientArgumentString", Format(m_SelectedFit.Copula.MatrixArgument(0, 1), "N5")) & ")"
                    End If
            End Select
            Return l_TitleText
        End If
    End Function

    Private Sub ImageGridControl_InitializeControl()
        ' The same names are used for rows and columns, so cell (r,c) plots variable r against
        ' variable c.
        Dim l_HeaderNames(m_FitInput.NumVariables - 1) As String
        For l_HeaderIndex As Integer = 0 To m_FitInput.NumVariables - 1
            l_HeaderNames(l_HeaderIndex) = m_FitInput.VariableName(l_HeaderIndex)
        Next
        ImageGridControl.ConfigureControl(l_HeaderNames, l_HeaderNames, 230, 170, -1, -1, True)
        ImageGridControl.ImageDragAndDropEnabled = True
    End Sub

    Private Sub ImageGridControl_ImageDragStarting(ByVal p_Sender As Object, ByVal p_EventArgs As Core.ImageGridImageDragEventArgs) Handles ImageGridControl.ImageDragStarting
        'Don't allow dragging of distribution-vs-itself grid images (they don't give any useful information - independence is assumed on diagonals)
        If p_EventArgs.RowIndex = p_EventArgs.ColumnIndex Then
            ' Diagonal cells hold only the blank dummy image, so they cannot be dragged off.
            p_EventArgs.Cancel = True
        End If
    End Sub

    Private Sub ImageGridControl_ImageRequest(ByVal p_Sender As Object, ByVal p_EventArgs As Core.ImageGridRequestEventArgs) Handles ImageGridControl.ImageRequest
        'If we got a request to show a distribution-vs-itself, show a dummy image
        If p_EventArgs.RowIndex = p_EventArgs.ColumnIndex Then
            ' The bitmap is a new image at the requested size, and the grid is told to dispose of
            ' it after use.
            p_EventArgs.Image = m_DummyDiagonalGraph.ConstructBitmap(New Size(p_EventArgs.Width, p_EventArgs.Height), False)
            p_EventArgs.ImageShouldBeDisposed = True
            GoTo Finish
        End If

        'Update master graph (but don't set main title - don't want to set main title for each small image)
        UpdateGraph(m_MasterGraph, p_EventArgs.RowIndex, p_EventArgs.ColumnIndex, True)
        p_EventArgs.Image = m_MasterGraph.ConstructBitmap(New Size(p_EventArgs.Width, p_EventArgs.Height), False)
        p_EventArgs.ImageShouldBeDisposed = True

Finish:
    End Sub

    Private Sub ImageGridControl_ImageDragCompleted(ByVal p_Sender As Object, ByVal p_EventArgs As Core.ImageGridImageDragEventArgs) Handles ImageGridControl.ImageDragCompleted
        'Create a new graph for this scatter plot
        Dim l_Graph As Graphing.ScatterGraph = CreateBlankBaseGraph(False)
        UpdateGraph(l_Graph, p_EventArgs.RowIndex, p_EventArgs.ColumnIndex, False)
        l_Graph.Title.AutomaticMainText = TitleMainText()

        'If a fit is selected, update the description
        If m_SelectedFit IsNot Nothing AndAlso m_SelectedFit.Copula IsNot Nothing Then
            Dim l_DescriptionText As String = GetWindowString("GraphDescription_ShowingXvsY", m_FitInput.VariableName(p_EventArgs.RowIndex), m_FitInput.VariableName(p_EventArgs.ColumnIndex))
            If m_SelectedFit.Copula.Classification = Core.CopulaClassification.TwoArgumentEllipitical Then
                ' Adds a line break, then the coefficient for this pair.
                l_DescriptionText = l_DescriptionText & Chr(13) & Chr(10) & GetWindowString("GraphTitle_CoefficientArgumentString", Format(m_SelectedFit.Copula.MatrixArgument(p_EventArgs.RowIndex, p_EventArgs.ColumnIndex), "N4"))
            End If
            l_Graph.Title.DescriptionText = l_DescriptionText
        End If

        'Update x- and y-axis titles
        l_Graph.XAxis.AutomaticTitleText = m_FitInput.VariableName(p_EventArgs.ColumnIndex)
        l_Graph.YAxis.AutomaticTitleText = m_FitInput.VariableName(p_EventArgs.RowIndex)

        'Create an off-window form and show it
        Dim l_Window As New RiskSimpleGraphWindow(l_Graph, True, GetWindowString("DragOffWindowCaption"), HelpContext.CopulaFitResults)
        l_Window.ShowWindow(Core.ExcelUtil.ApplicationWin32Window(Root.ExcelApplication), p_EventArgs.Location, True)
    End Sub

    '########################################

    Private Sub GraphControl_InitializeControl()
        ' In bivariate mode GraphControl shows the master graph, and later updates change that
        ' graph in place.
        GraphControl.Graph = m_MasterGraph
    End Sub

    Private Sub GraphControl_UpdateControl()
        ' With two variables, (0,1) is the only pair.
        UpdateGraph(m_MasterGraph, 0, 1, False)
    End Sub

#End Region

#Region " Button bar "

    Private Sub ButtonWriteToSpreadsheet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonWriteToSpreadsheet.Click
        ' The button is disabled without a usable copula; these checks repeat that rule.
        If m_SelectedFit Is Nothing Then Exit Sub
        Dim l_Copula As Core.Copula = m_SelectedFit.Copula
        If l_Copula Is Nothing Then Exit Sub

        Dim l_Dialog As New WriteToSpreadsheetDialog
        l_Dialog.ShowWindow(l_Copula)
    End Sub

    ''' <summary>
    ''' Keeps prompting until the user cancels, which returns Nothing, or until the chosen range can
    ''' be resized to the required size on the sheet and is either empty or confirmed for overwrite.
    ''' Cancelling the overwrite question prompts again rather than giving up.
    ''' </summary>
    Private Function WriteToSpreadsheet_QueryUserForRange(ByVal p_RequiredRangeSize As Core.ExcelUtil.RangeSize) As Microsoft.Office.Interop.Excel.Range
TryAgain:
        Dim l_Range As Microsoft.Office.Interop.Excel.Range = Core.ExcelUtil.RangeQueryUser(Root.ExcelApplication, _
            Me, _
            GetWindowString("RangePrompt_WriteToSpreadsheet"), _
            "@RISK", _
            "", _
            True)

        'User might have hit the button, but not actually selected a range
        If l_Range Is Nothing Then Return Nothing

        'Is chosen range big enough?
        If Not Core.ExcelUtil.RangeResizeFitsOnSpreadsheet(l_Range, p_RequiredRangeSize) Then
            GoTo TryAgain
        End If

        'Try to expand to correct size
        l_Range = Core.ExcelUtil.RangeResize(l_Range, p_RequiredRangeSize.NumRows, p_RequiredRangeSize.NumColumns)

        'Is existing range empty, or does user want to overwrite?
        If Not Core.ExcelUtil.RangeIsEmpty(l_Range) Then
            If Not General.DisplayDialogYesNoQuery(Me, GetWindowString("ConfirmationMessage_OverwriteContents")) Then
                GoTo TryAgain
            End If
        End If

        Return l_Range
    End Function

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Sub ButtonHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Root.DisplayHelp(HelpContext.CopulaFitResults, Nothing)
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Windows.Forms.Keys.F1 Then
            e.Handled = True
            Root.DisplayHelp(HelpContext.CopulaFitResults, Nothing)
        End If
    End Sub

    Private Sub ButtonSaveFit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSaveFit.Click
        SaveFitToFile()
    End Sub

    ''' <summary>
    ''' Returns True only after the file is written; a cancelled dialog or a failed save returns
    ''' False, which FormClosing uses to keep the window open. The dialog is disposed before saving,
    ''' and a successful save clears the long-fit prompt.
    ''' </summary>
    Private Function SaveFitToFile() As Boolean
        Dim l_FileName As String

        Dim l_Dialog As New SaveFileDialog
        With l_Dialog
            .Title = Root.AppContext.DefaultWindowCaption
            .AddExtension = True
            .Filter = General.GetResourceString("LoadOrSaveDialog_FileTypeDescription_CopulaFitFile", Nothing, Nothing, Nothing) & " (*.cft)|*.cft"
            .FileName = "CopulaFit.cft"

            Dim l_DialogResult As DialogResult = .ShowDialog(Me)
            If l_DialogResult = Windows.Forms.DialogResult.OK Then
                l_FileName = .FileName
            Else
                l_FileName = ""
            End If
            .Dispose()
        End With

        If l_FileName = "" Then Return False

        Dim l_SavedCopulaFitInfo As New SavedCopulaFitInformation
        l_SavedCopulaFitInfo.FitInput = m_FitInput
        l_SavedCopulaFitInfo.FitResults = m_FitResults
        l_SavedCopulaFitInfo.RankingStatistic = m_CopulaFitRankingMethod
        ' The ranking method and the selected fit are saved too, so the saved-info ShowWindow
        ' overload reopens the window in the same state.
        l_SavedCopulaFitInfo.SelectedFit = m_SelectedFit

        Try
            l_SavedCopulaFitInfo.SaveToFile(l_FileName)
            m_ShowLongFitTimeSavePrompt = False
            Return True
        Catch ex As Exception
            General.DisplayDialogError(Me, ex.Message, Nothing)
            Return False
        End Try
    End Function

#End Region

#Region " Root interaction "

    ''' <summary>
    ''' After a settings change, defaults are reapplied to the master graph and the graphs are
    ''' redrawn; the fit grid is left unchanged.
    ''' </summary>
    Private Sub m_Root_AppSettingsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Root.AppSettingsChanged
        'Adjust graph styling
        ApplyDefaultsToGraph(m_MasterGraph, True)

        'Redraw graph and image grid
        UpdateWindow(False, True)
    End Sub

#End Region

End Class
