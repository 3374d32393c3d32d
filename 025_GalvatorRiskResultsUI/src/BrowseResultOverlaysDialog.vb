Imports Galvator.Risk.Main

''' <summary>
''' Manages the curves overlaid on the browse graph: the list is filled from SetDialogState, grows
''' through the Excel model picker (QueryModelReferences) up to the allowed number of curves, and is
''' handed back on OK.
''' </summary>
Public Class BrowseResultOverlaysDialog
    Inherits ResultsUI.BaseResultsDialog
    Implements MainUI.IBrowseResultsGraphOverlayDialog

    ''' <summary>
    ''' AddCurves raises this with an empty list variable, and the handler fills it ByRef. If it
    ''' stays Nothing, nothing was picked and nothing is added.
    ''' </summary>
    Private Event QueryModelReferences(p_Type As SimulatedResultReferenceType, ByRef p_References As List(Of SimulatedResultReference)) Implements MainUI.IBrowseResultsGraphOverlayDialog.QueryModelReferences

    ''' <summary>
    ''' Once the list holds this many curves, all three add buttons are disabled.
    ''' </summary>
    Private ReadOnly m_MaxNumCurves As Integer
    Private ReadOnly m_Curves As New List(Of SimulatedResultReference)

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_MaxNumCurves As Integer, ByVal p_InputsAllowed As Boolean, ByVal p_TheoInputsAllowed As Boolean)
        MyBase.New(p_Context)
        InitializeComponent()
        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        m_MaxNumCurves = p_MaxNumCurves
        DXButtonAddInput.Visible = p_InputsAllowed
        DXButtonAddTheoInput.Visible = p_TheoInputsAllowed
    End Sub

    Public Sub SetDialogState(ByRef p_CurveSources As List(Of SimulatedResultReference)) Implements MainUI.IBrowseResultsGraphOverlayDialog.SetDialogState
        m_Curves.Clear()
        ' The references are copied into the dialog's own list, so edits do not touch the caller's
        ' list until GetDialogState.
        If p_CurveSources IsNot Nothing Then m_Curves.AddRange(p_CurveSources)
        UpdateDialog()
    End Sub

    Public Sub GetDialogState(ByRef p_CurveSources As List(Of SimulatedResultReference)) Implements MainUI.IBrowseResultsGraphOverlayDialog.GetDialogState
        ' A new list is handed out each time, so the caller never holds m_Curves itself.
        p_CurveSources = New List(Of SimulatedResultReference)(m_Curves)
    End Sub

    ''' <summary>Lists one line per curve, the result's name where it can be resolved.</summary>
    Private Sub UpdateDialog()
        DXListCurves.Items.Clear()
        For Each l_Ref In m_Curves
            Dim l_Result As SimulatedResult = Nothing
            ' Only simulated outputs and inputs are looked up. Theoretical inputs and references
            ' that do not resolve show the fallback text; ItemIndex 2 in SimIndex 0 reads "<type>
            ' 3 (Sim#1)".
            If l_Ref.Type = SimulatedResultReferenceType.SimulatedOutput OrElse l_Ref.Type = SimulatedResultReferenceType.SimulatedInput Then
                l_Result = Context.SimulationResults?.SimulatedResult(l_Ref)
            End If
            DXListCurves.Items.Add(If(l_Result Is Nothing, $"{l_Ref.Type} {l_Ref.ItemIndex + 1} (Sim#{l_Ref.SimIndex + 1})", l_Result.DescriptionForGraph(True)))
        Next
        Dim l_Room As Boolean = m_Curves.Count < m_MaxNumCurves
        DXButtonAddOutput.Enabled = l_Room
        DXButtonAddInput.Enabled = l_Room
        DXButtonAddTheoInput.Enabled = l_Room
        ' The remove button follows whether a line is currently selected.
        DXButtonRemove.Enabled = DXListCurves.SelectedIndex >= 0
    End Sub

    ''' <summary>Adds the picked references, dropping those past the curve limit.</summary>
    Private Sub AddCurves(p_Type As SimulatedResultReferenceType)
        Dim l_Refs As List(Of SimulatedResultReference) = Nothing
        RaiseEvent QueryModelReferences(p_Type, l_Refs)
        If l_Refs Is Nothing Then Exit Sub
        ' Adds only as many references as there is room for. With a limit of 5, 3 curves and 4
        ' picked, the first 2 are added. Max(0, …) covers a list that SetDialogState filled beyond
        ' the limit.
        m_Curves.AddRange(l_Refs.Take(Math.Max(0, m_MaxNumCurves - m_Curves.Count)))
        UpdateDialog()
    End Sub

    Private Sub DXButtonAddOutput_Click(sender As Object, e As EventArgs) Handles DXButtonAddOutput.Click
        AddCurves(SimulatedResultReferenceType.SimulatedOutput)
    End Sub

    Private Sub DXButtonAddInput_Click(sender As Object, e As EventArgs) Handles DXButtonAddInput.Click
        AddCurves(SimulatedResultReferenceType.SimulatedInput)
    End Sub

    Private Sub DXButtonAddTheoInput_Click(sender As Object, e As EventArgs) Handles DXButtonAddTheoInput.Click
        AddCurves(SimulatedResultReferenceType.TheoreticalInput)
    End Sub

    Private Sub DXButtonRemove_Click(sender As Object, e As EventArgs) Handles DXButtonRemove.Click
        If DXListCurves.SelectedIndex < 0 Then Exit Sub
        ' List lines map one-to-one, in order, onto m_Curves, so the selected line index is the
        ' curve index.
        m_Curves.RemoveAt(DXListCurves.SelectedIndex)
        UpdateDialog()
    End Sub

    Private Sub DXListCurves_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXListCurves.SelectedIndexChanged
        DXButtonRemove.Enabled = DXListCurves.SelectedIndex >= 0
    End Sub

End Class
