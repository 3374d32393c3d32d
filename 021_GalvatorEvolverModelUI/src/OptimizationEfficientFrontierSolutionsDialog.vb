' Shows the solutions recorded for an efficient-frontier optimization run and lets the user write
' any of them into the model's adjustable cells, or go back to the values the cells had when the
' dialog opened. On load, the dialog reads the run log to find which constraining values produced
' steps. It saves the current cell values and builds a list of solutions from the last log record
' of each constraining value. It then preselects the entry matching the current cells, if any.
' Picking an entry writes that entry's values at once, and Undo returns to the starting state.
Imports Galvator.Evolver.Main

Public Class OptimizationEfficientFrontierSolutionsDialog
    Inherits DT.CoreUI.GalvatorWindow

    Private Const SGVConstrainedValue As String = "SGVConstrainedValue"
    Private Const SGVBestValue As String = "SGVBestValue"
    Private m_Context As EvolverContext
    ''' <summary>
    ''' Stays -1 until load finds a constraining value whose log has at least one progress step; the
    ''' solution list starts from this index.
    ''' </summary>
    Private m_IndexOfFirstConstrainingValueWithValidSolutions As Integer = -1
    ''' <summary>
    ''' Set while the list is rebound or cleared in code, so SelectedIndexChanged does not write
    ''' values into the model.
    ''' </summary>
    Private m_DisableEvents As Boolean = False
    ''' <summary>
    ''' -2 means the starting cell values match no list entry, -1 means they match the model's
    ''' original values, and 0 or more is the index of the matching frontier solution.
    ''' </summary>
    Private m_InitialIndex As Integer = -2
    ''' <summary>
    ''' Snapshot of the adjustable cells at load, used by Undo when no list entry matches it.
    ''' </summary>
    Private m_OriginalValues As Double()

    Public Sub New(ByVal p_Context As EvolverContext, ByVal p_ModelWorkboo As OptModelInWorkbook)
        MyBase.New(p_Context)
        m_Context = p_Context
        'DO NOT REMOVE!
        InitializeComponent()
        'DO NOT REMOVE!
        Localizer.SetWindowCaption(vbNullString, Nothing, Nothing, vbNullString)
        Localizer.SetControlText(PalTLPLabelSetAdjustableCellValues, vbNullString, Nothing, Nothing, Nothing, Nothing)
        ' Undo starts disabled because nothing has been written yet; the first selection change
        ' turns it on.
        SimpleButtonUndo.Enabled = False
    End Sub

    Public ReadOnly Property Context() As EvolverContext
        Get
            ' Returns the base window's context cast to EvolverContext.
            Return CType(MyBase.Context, EvolverContext)
        End Get
    End Property

#Region " Control Events "

    Private Sub OptimizationEfficientFrontierSolutions_Load() Handles Me.Load
        Dim l_NoOfConstrainingValues As Integer = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count
        Dim l_InxFirst As Integer = 0
        For t_ConstrainingValueIndex As Integer = 0 To l_NoOfConstrainingValues - 1
            ' A step count of 0 means the log holds no record for this constraining value.
            Dim t_StepCount As Integer = OptUtilsGeneral.Log_EFGetProgressStepCount(m_Context, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, t_ConstrainingValueIndex)
            If t_StepCount > 0 Then
                If m_IndexOfFirstConstrainingValueWithValidSolutions = -1 Then m_IndexOfFirstConstrainingValueWithValidSolutions = t_ConstrainingValueIndex
                l_InxFirst += 1
            End If
        Next
        'store original values in a local array just in case user decides to revert to original solution
        m_Context.OptRunInfo.AdjustableCellWriterReader.ReadDoubleArray(m_OriginalValues)

        m_DisableEvents = True
        With DXListBoxSolutions
            .BeginUpdate()
            .Items.Clear()
            .DataSource = GetSolutions()
            .DisplayMember = "Name"
            .ValueMember = "Index"
            ' GetSolutions has just set m_InitialIndex, so this selects the entry that already
            ' matches the cells, or nothing when no entry matches.
            If m_InitialIndex <> -2 Then
                DXListBoxSolutions.SelectedValue = m_InitialIndex
            Else
                DXListBoxSolutions.SelectedIndex = -1
            End If
            .EndUpdate()
        End With
        m_DisableEvents = False
    End Sub


    Private Sub DXListBoxSolutions_SelectionChanged() Handles DXListBoxSolutions.SelectedIndexChanged
        If Not m_DisableEvents Then
            Dim l_Index As Integer = CInt(DXListBoxSolutions.SelectedValue)
            ' With m_InitialIndex = -2 any choice differs from the start, so Undo is always
            ' enabled; otherwise it is enabled only while the choice differs from the initial
            ' entry.
            SimpleButtonUndo.Enabled = m_InitialIndex = -2 Or l_Index <> m_InitialIndex
            PutValuesIntoModel_EfficientFrontierSolution(l_Index)
        End If
    End Sub

    Private Sub SimpleButtonUndo_Click(sender As Object, e As EventArgs) Handles SimpleButtonUndo.Click
        ' No list entry holds the starting values, so they are written directly and the selection
        ' is cleared with events suppressed to stop a second write.
        If m_InitialIndex = -2 Then
            PutValuesIntoAdjustableCells(m_OriginalValues)
            m_DisableEvents = True
            DXListBoxSolutions.SelectedIndex = -1
            m_DisableEvents = False
        Else
            ' Reselecting the initial entry raises SelectedIndexChanged, which writes that entry's
            ' values and disables Undo again.
            DXListBoxSolutions.SelectedValue = m_InitialIndex
        End If
    End Sub

    Private Function GetSolutions() As Object
        Dim l_SolutionsDataTable As New DataTable
        l_SolutionsDataTable.Columns.Add("Name", GetType(String))
        l_SolutionsDataTable.Columns.Add("Index", GetType(Integer))
        ' Reset on every call; the -1 match on the model's original values below can still be
        ' replaced by a frontier match.
        m_InitialIndex = -2
        If EqualDoubleArrays(m_Context.OptRunInfo.AllAdjustableCells_OriginalValues, m_OriginalValues) Then
            m_InitialIndex = -1
        End If
        l_SolutionsDataTable.Rows.Add(Localizer.MiscText("OriginalValues", Nothing, Nothing, Nothing), -1)
        Dim t_CNFormat As String = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellNumberFormatForReporting
        Dim t_EFConstrainedCellValuesTreatedAsDates As Boolean = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValuesTreatedAsDates
        For t_ConstrainingValueIndex As Integer = m_IndexOfFirstConstrainingValueWithValidSolutions To m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1
            Dim t_XLabel As String = ""
            Dim t_OperatorString As String = OptUtilsGeneral.ConstraintOperatorToString(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFOperator_Cached)
            Dim t_ConstrainedValue As String
            Dim t_NoOfSteps As Integer = OptUtilsGeneral.Log_EFGetProgressStepCount(m_Context, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, t_ConstrainingValueIndex)
            ' The last step's record (index t_NoOfSteps - 1) holds the best solution found for
            ' this constraining value.
            Dim t_LogRecord As OptTrialInfo = OptUtilsGeneral.Log_GetRecordFromIndex(m_Context, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, t_NoOfSteps - 1, t_ConstrainingValueIndex)
            Dim t_ConstrainingValueText As String = Galvator.DT.Core.FormatUtil.FormatSimpleValue(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final(t_ConstrainingValueIndex), t_EFConstrainedCellValuesTreatedAsDates, m_Context, t_CNFormat, False, False)
            ' For an operator string "<=" and a constraining value 10, this gives "X<=10".
            t_ConstrainedValue = String.Format("X{0}{1}", t_OperatorString, t_ConstrainingValueText)
            If (Not (t_LogRecord Is Nothing)) Then
                t_XLabel = Galvator.DT.Core.FormatUtil.FormatSimpleValue(t_LogRecord.ValueWithPenalties, t_EFConstrainedCellValuesTreatedAsDates, m_Context, t_CNFormat, False, False)
                ' The m_InitialIndex < 0 test lets the first matching frontier solution win over
                ' an earlier match on the original values.
                If EqualDoubleArrays(t_LogRecord.GeneValues, m_OriginalValues) And m_InitialIndex < 0 Then
                    m_InitialIndex = t_ConstrainingValueIndex
                End If
            End If
            ' The Index column carries the constraining value index, which SelectedValue returns
            ' to the handlers.
            l_SolutionsDataTable.Rows.Add(String.Format("{0}, {1}", t_ConstrainedValue, Localizer.MiscText("BestValue", t_XLabel, Nothing, Nothing)), t_ConstrainingValueIndex)
        Next
        Return l_SolutionsDataTable
    End Function

    Private Sub PutValuesIntoModel_EfficientFrontierSolution(ByVal p_SolutionIndex As Integer)
        ' -1 is the "Original values" row, so the model's original adjustable values are written
        ' rather than a log record.
        If p_SolutionIndex = -1 Then
            Dim t_CellValues As Double() = m_Context.OptRunInfo.AllAdjustableCells_OriginalValues
            Try
                Dim t_LogRecord As OptTrialInfo = OptUtilsGeneral.Log_GetRecordFromIndex(m_Context, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, 0, -1)
            Catch ex As Exception

            End Try
            m_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel2(t_CellValues)
        Else
            Dim l_NoOfSteps As Integer = OptUtilsGeneral.Log_EFGetProgressStepCount(m_Context, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, p_SolutionIndex)
            ' Uses the same last-step record that GetSolutions used for the entry's label, so the
            ' values written match the best value shown.
            Dim t_LogRecord As OptTrialInfo = OptUtilsGeneral.Log_GetRecordFromIndex(m_Context, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, l_NoOfSteps - 1, p_SolutionIndex)
            If t_LogRecord IsNot Nothing Then PutValuesIntoAdjustableCells(t_LogRecord.GeneValues)
        End If
    End Sub

    Private Sub PutValuesIntoAdjustableCells(ByVal p_GeneValues As Double())
        m_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel2(p_GeneValues)
    End Sub

    Private Function EqualDoubleArrays(p_Array1 As Double(), p_Array2 As Double()) As Boolean
        ' Counts positions where the elements are exactly equal and requires that count to equal
        ' the first array's length. For example, {1, 2} against {1, 3} gives a count of 1 out of
        ' 2, so the result is False. Only the first array's length is checked, so a longer second
        ' array can still compare equal.
        Return p_Array1.Select(Function(x, i) p_Array2(i) = x).Count(Function(x) x) = p_Array1.Count
    End Function

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        ' Opens the solution-manager help topic after the base handler has run.
        Me.Context.DisplayHelp(HelpContext.Optimization_EfficientFrontier_Advanced_SolutionManager)
    End Sub

#End Region

End Class
