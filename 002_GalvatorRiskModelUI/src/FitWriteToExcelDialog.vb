' Lets the user pick how a fitted distribution function is written: the fit is chosen either by a
' fit statistic or by name, and the function uses one of three formats. SetDialogState fills the
' controls from a FitResultCollection and a FitFunctionOptions. GetDialogState reads the controls
' back into an options object. UpdateDialog shows only the selector that matches the checked mode
' and rebuilds the preview by passing fresh options to the stored results. SetDialogState must run
' first, because the preview needs m_FitResults.
Imports Galvator.Risk.Main

Public Class FitWriteToExcelDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements MainUI.IFitWriteToExcelDialog

    'Class Members
    Private m_Context As RiskContext
    ''' <summary>
    ''' True while code sets controls itself, so that each change handler exits early instead of
    ''' rebuilding the preview partway through setup.
    ''' </summary>
    Private m_PreventEvents As Boolean
    ''' <summary>
    ''' Set by SetDialogState and read by UpdateDialog to build the preview; it is Nothing until
    ''' SetDialogState runs.
    ''' </summary>
    Private m_FitResults As FitResultCollection

    'Class Constructor
    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)

        m_Context = p_Context

        'Create the dialog
        InitializeComponent()

        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        Localizer.SetAlternateButtonOKText(Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalGroupSelectDistribution, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPCheckBestFit, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPCheckByName, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXGroupFunctionFormat, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The item order Standard, Linked, Live matters. Items are enabled by index, and
        ' PalRadioGroupFunctionFormat_Value converts the selected index straight to
        ' FitFunctionFormat.
        Localizer.SetRadioButtonItems(PalRadioGroupFunctionFormat, {"Standard", "Linked", "Live"})
        Localizer.SetControlText(PalGroupFunctionToAdd, Nothing, Nothing, Nothing, Nothing, Nothing)

    End Sub

    'Public Methods
    Public Sub SetDialogState(ByVal p_FitResults As FitResultCollection,
                              ByVal p_FunctionOptions As FitFunctionOptions) Implements MainUI.IFitWriteToExcelDialog.SetDialogState
        'Implementation of Interface Method
        'Initializes this dialog with fit information
        Try
            m_PreventEvents = True
            m_FitResults = p_FitResults

            'Fit Statistic
            Dim l_FitStatistics = p_FitResults.FitStatisticList
            ' Copies the statistics as integers, because ConfigureEnumItems takes an integer list
            ' and a function that turns each integer into its abbreviated text.
            Dim l_FitStatisticList As New List(Of Integer)
            For Each l_Statistic As FitStatistic In p_FitResults.FitStatisticList
                l_FitStatisticList.Add(l_Statistic)
            Next

            'Get display item from Enum
            Dim l_StatTextFunc = Function(p_Value As Integer) EnumText.FitStatistic(m_Context, p_Value, FitStatisticDescriptionFormat.Abbreviation, False)
            PalEnumComboFitStatistic.ConfigureEnumItems(l_StatTextFunc, l_FitStatisticList)

            'Initial fit statistic is given by the options, if available
            Dim l_FitStatistic As FitStatistic = p_FunctionOptions.SelectorStatistic
            ' If the requested statistic was not part of the fit, the first listed statistic is
            ' chosen instead. On an empty list First throws; the Finally block still clears
            ' m_PreventEvents, but UpdateDialog is not reached.
            If Not l_FitStatistics.Contains(p_FunctionOptions.SelectorStatistic) Then
                l_FitStatistic = l_FitStatistics.First
            End If
            PalEnumComboFitStatistic.SelectedEnum = l_FitStatistic

            'Fit Name
            '   Sort List
            Dim l_NameList As New List(Of String)
            ' Only valid fits are offered, sorted alphabetically. For example, valid fits "Normal"
            ' and "Beta" become {"Beta", "Normal"}, and a requested FitName of "Gamma" gives
            ' IndexOf -1, so index 0 ("Beta") is selected.
            For Each l_Result As FitResult In p_FitResults
                If l_Result.ValidFit Then
                    l_NameList.Add(l_Result.FitName)
                End If
            Next
            l_NameList.Sort()
            DXComboFitName.Properties.Items.Clear()
            DXComboFitName.Properties.Items.AddRange(l_NameList)
            Dim l_Index As Integer = l_NameList.IndexOf(p_FunctionOptions.FitName)
            If l_Index < 0 Then l_Index = 0
            DXComboFitName.SelectedIndex = l_Index

            'Statistic vs. Fit Name
            PalTLPCheckBestFit.Checked = p_FunctionOptions.SelectorStatistic <> FitStatistic.None
            PalTLPCheckByName.Checked = p_FunctionOptions.SelectorStatistic = FitStatistic.None

            'Function Types
            '   Enable/Disable function types based on simulation state
            PalRadioGroupFunctionFormat.Properties.Items(0).Enabled = True                         'Standard is always available
            PalRadioGroupFunctionFormat.Properties.Items(1).Enabled = p_FitResults.LinkedFunctionsAllowed
            PalRadioGroupFunctionFormat.Properties.Items(2).Enabled = p_FitResults.LiveFunctionsAllowed
            '   Set Radio Button
            Dim l_Format As FitFunctionFormat = p_FunctionOptions.Format
            ' A format the results do not allow falls back to Standard. For example, a requested
            ' Live with LiveFunctionsAllowed False selects index 0.
            If l_Format = FitFunctionFormat.Linked And Not p_FitResults.LinkedFunctionsAllowed Then
                l_Format = FitFunctionFormat.Standard
            End If
            If l_Format = FitFunctionFormat.Live And Not p_FitResults.LiveFunctionsAllowed Then
                l_Format = FitFunctionFormat.Standard
            End If
            PalRadioGroupFunctionFormat_Value = l_Format

        Finally
            m_PreventEvents = False
        End Try

        ' Runs after the Finally block, so the preview and visibility reflect the values just
        ' loaded.
        UpdateDialog()

    End Sub
    Public Sub GetDialogState(ByRef p_FunctionOptions As FitFunctionOptions) Implements MainUI.IFitWriteToExcelDialog.GetDialogState
        'Implementation of Interface Method
        With p_FunctionOptions
            ' With best fit unchecked this stores None, which SetDialogState reads back as by-name
            ' mode. FitName is always the combo text, even in statistic mode.
            .SelectorStatistic = If(PalTLPCheckBestFit.Checked,
                PalEnumComboFitStatistic.SelectedEnum,
                FitStatistic.None)
            .FitName = DXComboFitName.Text
            .Format = PalRadioGroupFunctionFormat_Value
        End With

    End Sub

    'Private Methods
    Private Function ValidateDialog() As Boolean
        'validate dialog contents
        Return True

    End Function
    Private Sub UpdateDialog()
        'control activation and preview are updated here

        Try
            'Prevent Event Updates
            m_PreventEvents = True

            'Control Activation
            PalEnumComboFitStatistic.Visible = PalTLPCheckBestFit.Checked
            ' Controls are hidden rather than disabled, and GetDialogState still reads both of
            ' them.
            DXComboFitName.Visible = PalTLPCheckByName.Checked

            'Preview
            Dim l_FunctionOptions As New FitFunctionOptions
            ' The preview is built from the current control values, not from the options passed to
            ' SetDialogState.
            GetDialogState(l_FunctionOptions)
            DXMemoFunctionPreview.Text = m_FitResults.ConstructLocalFitFunction(l_FunctionOptions)


        Finally
            m_PreventEvents = False
        End Try

    End Sub

    'Event Handlers
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        m_Context.DisplayHelp(HelpContext.e_FitButtonFunction)
    End Sub
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)

        ' ValidateDialog returns True here, so OK is always the result.
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.Cancel)

    End Sub
    ''' <summary>
    ''' Each change handler below rebuilds visibility and preview unless the change came from code.
    ''' </summary>
    Private Sub PalTLPCheckBestFit_CheckedChanged(sender As Object, e As EventArgs) Handles PalTLPCheckBestFit.CheckedChanged
        If m_PreventEvents Then Exit Sub
        UpdateDialog()
    End Sub
    Private Sub PalEnumComboFitStatistic_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalEnumComboFitStatistic.SelectedIndexChanged
        If m_PreventEvents Then Exit Sub
        UpdateDialog()

    End Sub
    Private Sub PalTLPCheckByName_CheckedChanged(sender As Object, e As EventArgs) Handles PalTLPCheckByName.CheckedChanged
        If m_PreventEvents Then Exit Sub
        UpdateDialog()
    End Sub
    Private Sub DXComboFitName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboFitName.SelectedIndexChanged
        If m_PreventEvents Then Exit Sub
        UpdateDialog()
    End Sub
    Private Sub PalRadioGroupFunctionFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalRadioGroupFunctionFormat.SelectedIndexChanged
        If m_PreventEvents Then Exit Sub
        UpdateDialog()
    End Sub

    'Other Properties
    Private Property PalRadioGroupFunctionFormat_Value As FitFunctionFormat
        Get
            ' The selected index is returned directly as the enum, so index 0, 1 and 2 must equal
            ' the numeric values of Standard, Linked and Live.
            Return PalRadioGroupFunctionFormat.SelectedIndex
        End Get
        Set(value As FitFunctionFormat)
            PalRadioGroupFunctionFormat.SelectedIndex = value
        End Set
    End Property

End Class
