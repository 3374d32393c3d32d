' Shows the solutions an efficient-frontier optimization run found, one per constraining value,
' and writes the one the user picks into the model's adjustable cells. On Load, the handler scans
' the run log for constraining values that have logged steps and reads the current cell values. It
' then fills the list from the table GetSolutions builds. GetSolutions also works out which entry,
' if any, matches the current cell values and stores it in m_InitialIndex. Changing the selection
' writes that entry's values into the model, and Undo returns to the state found on opening.
' m_DisableEvents keeps selections made in code from writing anything.
Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports DevExpress.XtraEditors
Imports System.Data.DataTable
Imports System.Runtime.CompilerServices

Public Class OptimizationEfficientFrontierSolutionsDialog
    Inherits GalvatorWindow

    Private Const SGVConstrainedValue As String = "SGVConstrainedValue"
    Private Const SGVBestValue As String = "SGVBestValue"
    Private m_Context As RiskContext
    ''' <summary>
    ''' Stays -1 until Load finds a constraining value with logged steps; GetSolutions starts its
    ''' loop here.
    ''' </summary>
    Private m_IndexOfFirstConstrainingValueWithValidSolutions As Integer = -1

    Private m_DisableEvents As Boolean = False
    ''' <summary>
    ''' -2 means no listed entry matches the cell values read on Load, -1 means they equal the run's
    ''' original values, and zero or more is the matching constraining-value index.
    ''' </summary>
    Private m_InitialIndex As Integer = -2
    ''' <summary>
    ''' Filled on Load from the current cells; GetSolutions compares against it, and Undo writes it
    ''' back when no entry matched.
    ''' </summary>
    Private m_OriginalValues() As Double

    Public Sub New(p_Context As RiskContext, p_ModelWorkboo As OptModelInWorkbook)
        MyBase.New(p_Context)

        m_Context = p_Context

        ' This call is required by the designer.
        InitializeComponent()

        Localizer.SetWindowCaption()
        Localizer.SetControlText(PalTLPLabelSetAdjustableCellValues)
        SimpleButtonUndo.Enabled = False

    End Sub

    Private Sub OptimizationEfficientFrontierSolutions_Load() Handles Me.Load
        Dim l_ProductContext As ProductContext = m_Context
        Dim l_CountOfValidSolutions As Integer = 0
        ' A constraining value counts as solved when its logged progress step count is above zero;
        ' for counts 0, 0, 3, 5 the first solved index is 2.
        For i As Integer = 0 To m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1

            Dim l_ProgressCount As Integer = Log_EFGetProgressStepCount(l_ProductContext, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, i)
            If l_ProgressCount > 0 Then
                If m_IndexOfFirstConstrainingValueWithValidSolutions = -1 Then m_IndexOfFirstConstrainingValueWithValidSolutions = i
                l_CountOfValidSolutions += 1
            End If
        Next

        ' Must run before GetSolutions, which compares each best trial with these values.
        m_Context.OptRunInfo.AdjustableCellWriterReader.ReadDoubleArray(m_OriginalValues)

        ' Setting DataSource and the selection raises SelectedIndexChanged, and this flag stops
        ' those events from writing values into the model.
        m_DisableEvents = True
        Dim l_ListBoxControl As ListBoxControl = DXListBoxSolutions
        With l_ListBoxControl
            .BeginUpdate()
            .Items.Clear()
            .DataSource = GetSolutions()
            .DisplayMember = "Name"
            .ValueMember = "Index"
            ' GetSolutions has just set m_InitialIndex, so the entry matching the current cells is
            ' preselected; otherwise nothing is selected.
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
        If m_DisableEvents = True Then Exit Sub

        ' ValueMember is "Index", so this is -1 for the original values or a constraining-value
        ' index.
        Dim l_SolutionIndex As Integer = CInt(DXListBoxSolutions.SelectedValue)
        ' Undo is offered when no entry matched on opening, since it can then restore the values
        ' read on Load, or when the user has moved away from the matching entry.
        SimpleButtonUndo.Enabled = m_InitialIndex = -2 Or l_SolutionIndex <> m_InitialIndex
        PutValuesIntoModel_EfficientFrontierSolution(l_SolutionIndex)
    End Sub

    Private Sub SimpleButtonUndo_Click(sender As Object, e As EventArgs) Handles SimpleButtonUndo.Click
        ' With no matching entry, the cells get back the values read on Load and the selection is
        ' cleared silently; otherwise reselecting the initial entry lets the selection handler
        ' rewrite its values.
        If m_InitialIndex = -2 Then
            PutValuesIntoAdjustableCells(m_OriginalValues)
            m_DisableEvents = True
            DXListBoxSolutions.SelectedIndex = -1
            m_DisableEvents = False
        Else
            DXListBoxSolutions.SelectedValue = m_InitialIndex
        End If
    End Sub

    Private Function GetSolutions() As Object


        Dim l_SolutionsTable As New DataTable
        l_SolutionsTable.Columns.Add("Name", GetType(String))
        l_SolutionsTable.Columns.Add("Index", GetType(Integer))

        m_InitialIndex = -2

        ' A match with the run's original values gives -1, but the first solution whose genes also
        ' match replaces it, since that check only needs a value below zero.
        If EqualDoubleArrays(m_Context.OptRunInfo.AllAdjustableCells_OriginalValues, m_OriginalValues) Then m_InitialIndex = -1

        l_SolutionsTable.Rows.Add(Localizer.MiscText("OriginalValues"), -1)

        Dim l_NumberFormat As String = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellNumberFormatForReporting
        Dim l_ConstrainedValuesTreatedAsDates As Boolean = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValuesTreatedAsDates


        For i As Integer = m_IndexOfFirstConstrainingValueWithValidSolutions To m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1

            Dim l_BestValueString As String = ""
            Dim l_OperatorString As String = ConstraintOperatorToString(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFOperator_Cached)

            Dim l_ProductContext As ProductContext = m_Context
            Dim l_ProgressCount As Integer = Log_EFGetProgressStepCount(l_ProductContext, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, i)
            ' The best trial for constraining value i is the record at its last progress step, so
            ' a count of 4 reads record 3.
            Dim l_BestSolutionTrialInfo As OptTrialInfo = Log_GetRecordFromIndex(l_ProductContext, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, l_ProgressCount - 1, i)
            Dim s As String = FormatUtil.FormatSimpleValue(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final(i), l_ConstrainedValuesTreatedAsDates, m_Context, l_NumberFormat)
            s = $"X{l_OperatorString}{s}"
            ' Without a record the row is still listed, with an empty best value.
            If Not (l_BestSolutionTrialInfo Is Nothing) Then
                l_BestValueString = FormatUtil.FormatSimpleValue(l_BestSolutionTrialInfo.ValueWithPenalties, l_ConstrainedValuesTreatedAsDates, m_Context, l_NumberFormat)

                If EqualDoubleArrays(l_BestSolutionTrialInfo.GeneValues, m_OriginalValues) And m_InitialIndex < 0 Then m_InitialIndex = i

            End If
            l_SolutionsTable.Rows.Add($"{s}, {Localizer.MiscText("BestValue", l_BestValueString)}", i)
        Next

        Return l_SolutionsTable
    End Function

    Private Sub PutValuesIntoModel_EfficientFrontierSolution(p_SolutionIndex As Integer)


        'Give the "Originial Value" option
        If p_SolutionIndex = -1 Then
            Dim l_OriginalValues() As Double = m_Context.OptRunInfo.AllAdjustableCells_OriginalValues
            Try
                Dim l_ProductContext As ProductContext = m_Context
                Dim l_FirstSolutionTrialInfo As OptTrialInfo = Log_GetRecordFromIndex(l_ProductContext, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, 0, -1)
                ' Simulation values for trial 1 are restored only when record 0 of the log holds
                ' exactly the original values.
                If EqualDoubleArrays(l_FirstSolutionTrialInfo.GeneValues, l_OriginalValues) Then
                    If m_Context.OptRunInfo.MCoreOptimization Then
                        Dtools.RiskOptMultiCoreRestoreSimulationValuesVB(1)

                    Else
                        Dtools.RiskOptRestoreSimulationValuesVB(1)
                    End If
                End If
            Catch ex As Exception
                ' If the log path was CSV and our window changed the logpath then this will fail if using H2 database. Excpetion allows us to put original values into adjustable cells
            End Try
            ' Runs even when the Try block threw, so the cells always get the original values on
            ' this path.
            m_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel2(l_OriginalValues)
            Exit Sub
        End If

        Dim l_ProgressCount As Integer = Log_EFGetProgressStepCount(m_Context, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, p_SolutionIndex)
        Dim l_BestSolutionTrialInfo As OptTrialInfo = Log_GetRecordFromIndex(m_Context, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, l_ProgressCount - 1, p_SolutionIndex)
        ' With no logged record for that constraining value, the model is left as it is.
        If l_BestSolutionTrialInfo Is Nothing Then Exit Sub

        Try
            If m_Context.OptRunInfo.MCoreOptimization Then
                Dtools.RiskOptMultiCoreRestoreSimulationValuesVB(l_BestSolutionTrialInfo.Trial)

            Else
                Dtools.RiskOptRestoreSimulationValuesVB(l_BestSolutionTrialInfo.Trial)
            End If
        Catch ex As Exception
            ' If the log path was CSV and our window changed the logpath then this will fail if using H2 database. Excpetion allows us to put original values into adjustable cells
        End Try
        ' The best trial's gene values are written even if restoring its simulation values failed.
        PutValuesIntoAdjustableCells(l_BestSolutionTrialInfo.GeneValues)

    End Sub

    Private Sub PutValuesIntoAdjustableCells(p_GeneValues() As Double)
        m_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel2(p_GeneValues)
    End Sub


    Private Function EqualDoubleArrays(p_Array1() As Double, p_Array2() As Double) As Boolean
        ' Counts positions where both arrays agree, using exact Double equality, and compares that
        ' count with the first array's length; {1, 2} against {1, 3} gives 1 match of 2, so False.
        Return p_Array1.Select(Function(x, k) p_Array2(k) = x).Count(Function(x) x = True) = p_Array1.Count
    End Function

End Class
