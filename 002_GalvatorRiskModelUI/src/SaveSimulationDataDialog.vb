Imports DevExpress.XtraEditors.Controls
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

''' <summary>
''' Where a workbook's simulation results are kept when it is saved: in the workbook, in an
''' external results file, not at all, or asked each time.
''' </summary>
Public Class SaveSimulationDataDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements MainUI.ISaveSimulationDataDialog

    Private m_Context As RiskContext
    Private m_EstimatedFileSize As Long
    ''' <summary>
    ''' The radio items are added in this order, so item index i stands for element i.
    ''' </summary>
    Private Shared ReadOnly s_Locations As ResultsStorage() = {ResultsStorage.SaveInWorkbook, ResultsStorage.SaveToExternalFile, ResultsStorage.NeverSave, ResultsStorage.PromptOnSave}

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        InitializeComponent()
        For Each l_Location In s_Locations
            PalRadioGroupLocation.Properties.Items.Add(New RadioGroupItem(Nothing, p_Context.EnumString(l_Location)))
        Next
        PalFileSelectorExternalFile.FileDialogMode = PalFileSelector.DialogMode.SaveFile
    End Sub

    Public Sub SetDialogState(p_Settings As SimulationDataStorageSettings, p_EstimatedFileSize As Long) Implements MainUI.ISaveSimulationDataDialog.SetDialogState
        m_EstimatedFileSize = p_EstimatedFileSize
        ' A location not in the array gives -1, so no item is selected. GetDialogState,
        ' ValidateDialog and UpdateDialog then all treat it as the first location.
        PalRadioGroupLocation.SelectedIndex = Array.IndexOf(s_Locations, p_Settings.Location)
        PalFileSelectorExternalFile.Text = If(p_Settings.ExternalFileName, "")
        ' Bytes are shown in units of 1,048,576 (1024 × 1024) with one decimal, so 5,242,880 bytes
        ' shows as 5.0.
        PalTLPLabelFileSize.Text = Localizer.Message("EstimatedFileSize", (p_EstimatedFileSize / 1048576.0).ToString("N1"))
        UpdateDialog()
    End Sub

    Public Sub GetDialogState(p_Settings As SimulationDataStorageSettings) Implements MainUI.ISaveSimulationDataDialog.GetDialogState
        p_Settings.Location = s_Locations(Math.Max(0, PalRadioGroupLocation.SelectedIndex))
        ' The file name is written only for an external file, so choosing any other location
        ' leaves the stored name as it was.
        If p_Settings.Location = ResultsStorage.SaveToExternalFile Then p_Settings.ExternalFileName = PalFileSelectorExternalFile.Text.Trim
    End Sub

    ''' <summary>Results too large for a workbook must go elsewhere; an external file needs a usable path.</summary>
    Friend Function ValidateDialog() As Boolean
        ' Never saving and prompting on save always pass; only the two locations that write data
        ' are checked.
        Select Case s_Locations(Math.Max(0, PalRadioGroupLocation.SelectedIndex))
            Case ResultsStorage.SaveInWorkbook
                ' The workbook is refused only above the maximum size. Sizes between the warning
                ' size and the maximum are allowed, with a warning label shown.
                If m_EstimatedFileSize > SimulationDataStorageSettings.WRITE_TO_WORKBOOK_MAX_FILE_SIZE Then
                    m_Context.DisplayFormError(Me, Localizer.Message("TooLargeForWorkbook"), PalRadioGroupLocation)
                    Return False
                End If
            Case ResultsStorage.SaveToExternalFile
                ' Whether the path can be used is left to the file selector's own check, which
                ' reports its own error.
                Return PalFileSelectorExternalFile.Validate(m_Context)
        End Select
        Return True
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    Private Sub UpdateDialog()
        ' With no item selected, the first location, saving in the workbook, is assumed.
        Dim l_Location = s_Locations(Math.Max(0, PalRadioGroupLocation.SelectedIndex))
        PalFileSelectorExternalFile.Enabled = (l_Location = ResultsStorage.SaveToExternalFile)
        ' Past the warning size a workbook becomes slow to save and open.
        PalTLPLabelFileSizeWarning.Visible = (l_Location = ResultsStorage.SaveInWorkbook) AndAlso
                                             m_EstimatedFileSize > SimulationDataStorageSettings.WRITE_TO_WORKBOOK_WARNING_FILE_SIZE
    End Sub

    Private Sub PalRadioGroupLocation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalRadioGroupLocation.SelectedIndexChanged
        UpdateDialog()
    End Sub

End Class
