' A Windows Forms dialog that shows the general user preferences and copies them to and from a
' Preferences object. SetDialogState loads the controls while selection-change handlers are muted,
' then calls UpdateDialog to set the group warnings. GetDialogState writes the control values
' back. The private *_Value properties translate between control indices and enum or Boolean
' values, so the item order added in the constructor must match their Select Case indices. The
' Define Percentiles button only raises an interface event, leaving it to a subscriber to open
' that dialog.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Public Class GeneralPreferencesDialog
    Implements IGeneralPreferencesDialog

    Private m_Context As Main.RiskContext

    ''' <summary>
    ''' The context goes both to the base constructor and to m_Context, which UpdateDialog, the
    ''' handlers and help use. Localized text is applied after InitializeComponent because the
    ''' controls do not exist before it.
    ''' </summary>
    Public Sub New(ByVal p_Context As Galvator.Risk.Main.RiskContext)
        MyBase.New(p_Context)
        m_Context = p_Context

        'This call is required by the Windows Forms Designer
        InitializeComponent()

        'Set the title
        Me.Text = Localizer.WindowCaption()

        'Language
        Localizer.SetControlText(PalGroupLanguage)
        Localizer.SetGroupWarningToolTip(PalGroupLanguage)
        ' The order English then Spanish gives indices 0 and 1, which DXRadioGroupLanguage_Value
        ' relies on.
        Localizer.SetRadioButtonItems(DXRadioGroupLanguage, New String() {"English", "Spanish"})

        'Results
        Localizer.SetControlText(PalGroupResults)
        Localizer.SetGroupWarningToolTip(PalGroupResults)

        Localizer.SetControlText(PalTLPLabelSaveResults)
        ' These four items map to indices 0 to 3 in PalComboSaveResults_Value, so reordering them
        ' changes which storage mode is saved.
        Localizer.AddComboBoxItems(PalComboSaveResults, _
                               New String() {"Prompt", "SaveInWorkbook", "SaveToExternalFile", "NeverSave"})
        Localizer.SetControlText(PalTLPLabelPercentiles)
        ' CumAscending at index 0 reads as False and CumDescending at index 1 reads as True in
        ' PalComboPercentiles_UsingCumulativeDescending.
        Localizer.AddComboBoxItems(PalComboPercentiles, _
                               New String() {"CumAscending", "CumDescending"})
        Localizer.SetControlText(DXButtonDefinePercentiles)

        'Other Options
        Localizer.SetControlText(PalGroupOtherOptions)
        Localizer.SetGroupWarningToolTip(PalGroupOtherOptions)

        Localizer.SetControlText(PalTLPLabelDefaultWindowSize)
        ' Fills the combo with three WindowSize values through the base class's Context, so
        ' SelectedEnum can be read and written in GetDialogState and SetDialogState.
        PalEnumComboDefaultWindowSize.ConfigureLocalizedEnumItems(Me.Context, WindowSize.Small, WindowSize.Large, WindowSize.Medium)

        Localizer.SetControlText(PalTLPCheckShowWelcomeScreen)
        Localizer.SetControlText(PalTLPCheckInsertRiskStatic)
        Localizer.SetControlText(PalTLPCheckEnableAtRiskAgentUsage)
    End Sub

#Region "IGeneralPreferencesDialog"

    Private Sub SetDialogState(ByVal p_Preferences As Preferences) Implements IGeneralPreferencesDialog.SetDialogState
        Try
            ' Setting SelectedIndex fires the selection handlers, which would call UpdateDialog
            ' and could pop up messages while loading. The Finally block clears the flag even if
            ' an assignment throws.
            m_PreventEvents = True

            With p_Preferences
                DXRadioGroupLanguage_Value = .LanguageOnNextBootup
                PalComboSaveResults_Value = .ResultsStorage
                PalComboPercentiles_UsingCumulativeDescending = .CumulativeDescendingPercentilesOnNextBootup


                Me.PalEnumComboDefaultWindowSize.SelectedEnum = .WindowDefaultSize
                Me.PalTLPCheckShowWelcomeScreen.Checked = .ShowWelcomeScreenAtStartup
                Me.PalTLPCheckInsertRiskStatic.Checked = .InsertRiskStaticValues
                Me.PalTLPCheckEnableAtRiskAgentUsage.Checked = .EnableAtRiskAgentUsage
            End With
        Finally
            m_PreventEvents = False
        End Try

        ' Runs once after every control is set, since the muted handlers skipped it.
        Me.UpdateDialog()
    End Sub

    ''' <summary>
    ''' Copies control values into the Preferences object the caller passes in, overwriting these
    ''' eight fields.
    ''' </summary>
    Private Sub GetDialogState(ByVal p_Preferences As Preferences) Implements IGeneralPreferencesDialog.GetDialogState
        With p_Preferences
            .LanguageOnNextBootup = Me.DXRadioGroupLanguage_Value
            .ResultsStorage = Me.PalComboSaveResults_Value
            .CumulativeDescendingPercentilesOnNextBootup = Me.PalComboPercentiles_UsingCumulativeDescending


            .WindowDefaultSize = Me.PalEnumComboDefaultWindowSize.SelectedEnum
            .ShowWelcomeScreenAtStartup = Me.PalTLPCheckShowWelcomeScreen.Checked
            .InsertRiskStaticValues = Me.PalTLPCheckInsertRiskStatic.Checked
            .EnableAtRiskAgentUsage = Me.PalTLPCheckEnableAtRiskAgentUsage.Checked
        End With
    End Sub

#End Region

#Region "Event Handling"
    ''' <summary>
    ''' Always true, so OK always closes the dialog with DialogResult.OK.
    ''' </summary>
    Private Function ValidateDialog() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Warnings compare the selection with the values currently in force, not with the next-bootup
    ''' values. For example, if CumulativeDescendingPercentiles is True and the combo is at index 0
    ''' (False), the results group shows its warning.
    ''' </summary>
    Private Sub UpdateDialog()
        'Language
        PalGroupLanguage.ShowWarning = (m_Context.Language <> DXRadioGroupLanguage_Value)

        PalGroupResults.ShowWarning = (PalComboPercentiles_UsingCumulativeDescending <> m_Context.Preferences.CumulativeDescendingPercentiles)

    End Sub


    Protected Overrides Sub OnOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MyBase.OnOKClick(sender, e)

        ' DialogResult.None would keep the form open if validation failed.
        Me.DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    Protected Overrides Sub OnHelpClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MyBase.OnHelpClick(sender, e)
        m_Context.DisplayHelp(Main.HelpContext.DialogGeneralUserPreferences)
    End Sub

    ''' <summary>
    ''' Shared by SetDialogState and both selection handlers to suppress reactions during
    ''' programmatic loads.
    ''' </summary>
    Private m_PreventEvents As Boolean = False

    Private Sub DXRadioGroupLanguage_SelectedIndexChanged(sender As Object, e As EventArgs) _
                Handles DXRadioGroupLanguage.SelectedIndexChanged
        If m_PreventEvents Then
            Exit Sub
        End If
        UpdateDialog()

        'Notify the user that a restart is needed if the language was changed
        Static PrevLanguageChanged As Boolean = False
        If Not PrevLanguageChanged _
            AndAlso m_Context.Language <> Me.DXRadioGroupLanguage_Value Then
            m_Context.DisplayFormMessage(Me, Me.PalGroupLanguage.ShowWarningTooltip.Text)
            PrevLanguageChanged = True
        End If
    End Sub

    Private Sub PalComboPercentiles_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles PalComboPercentiles.SelectedIndexChanged
        If m_PreventEvents Then
            Exit Sub
        End If
        UpdateDialog()

        ' Same once-only rule as the language message, tracked separately.
        Static PreviousPercentilesChanged As Boolean = False
        If Not PreviousPercentilesChanged _
            AndAlso Me.m_Context.Preferences.CumulativeDescendingPercentiles <> Me.PalComboPercentiles_UsingCumulativeDescending Then
            m_Context.DisplayFormMessage(Me, Me.PalGroupResults.ShowWarningTooltip.Text)
            PreviousPercentilesChanged = True
        End If
    End Sub

    ''' <summary>
    ''' Private, so outside code can subscribe only through the IGeneralPreferencesDialog interface.
    ''' </summary>
    Private Event ShowPercentilePreferencesDialog() Implements IGeneralPreferencesDialog.ShowPercentilePreferencesDialog

    Private Sub DXButtonDefinePercentiles_Click(sender As Object, e As EventArgs) _
        Handles DXButtonDefinePercentiles.Click
        RaiseEvent ShowPercentilePreferencesDialog()
    End Sub
#End Region

#Region "PalControl <-> Preferences Value translations"

    ''' <summary>
    ''' An unselected group (index -1) reads as English, and any unknown Language value selects
    ''' index 0.
    ''' </summary>
    Private Overloads Property DXRadioGroupLanguage_Value() As Language
        Get
            Select Case Me.DXRadioGroupLanguage.SelectedIndex
                Case 0 : Return DT.Core.Language.English
                Case 1 : Return DT.Core.Language.Spanish
                Case Else : Return DT.Core.Language.English
            End Select
        End Get
        Set(ByVal value As Language)
            Select Case value
                Case DT.Core.Language.English : Me.DXRadioGroupLanguage.SelectedIndex = 0
                Case DT.Core.Language.Spanish : Me.DXRadioGroupLanguage.SelectedIndex = 1
                Case Else : Me.DXRadioGroupLanguage.SelectedIndex = 0
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Any index outside 0 to 3, such as -1 when nothing is selected, reads as PromptOnSave.
    ''' </summary>
    Private Overloads Property PalComboSaveResults_Value() As Main.ResultsStorage
        Get
            Select Case PalComboSaveResults.SelectedIndex
                Case 0 : Return Main.ResultsStorage.PromptOnSave
                Case 1 : Return Main.ResultsStorage.SaveInWorkbook
                Case 2 : Return Main.ResultsStorage.SaveToExternalFile
                Case 3 : Return Main.ResultsStorage.NeverSave
                Case Else : Return Main.ResultsStorage.PromptOnSave
            End Select
        End Get
        Set(ByVal value As Main.ResultsStorage)
            Dim Index As Integer
            Select Case value
                Case Main.ResultsStorage.PromptOnSave : Index = 0
                Case Main.ResultsStorage.SaveInWorkbook : Index = 1
                Case Main.ResultsStorage.SaveToExternalFile : Index = 2
                Case Main.ResultsStorage.NeverSave : Index = 3
                Case Else : Index = 0
            End Select
            Me.PalComboSaveResults.SelectedIndex = Index
        End Set
    End Property

    ''' <summary>
    ''' Only index 1 gives True. Index 0, -1 or anything else gives False.
    ''' </summary>
    Private Overloads Property PalComboPercentiles_UsingCumulativeDescending() As Boolean
        Get
            Select Case PalComboPercentiles.SelectedIndex
                Case 0 : Return False
                Case 1 : Return True
                Case Else : Return False
            End Select
        End Get
        Set(Value As Boolean)
            Me.PalComboPercentiles.SelectedIndex = If(Value, 1, 0)
        End Set
    End Property

#End Region

End Class
