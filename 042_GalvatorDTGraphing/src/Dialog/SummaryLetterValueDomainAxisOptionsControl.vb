' An options page that edits a summary letter-value domain axis through display, tick-labeling and
' formatting controls. PutValuesIntoControl copies the axis settings into the controls with
' PreventRecursion set, and GetValuesFromControl writes them back, skipping any group whose
' automatic header button is checked. The check boxes, the units combo and the header-button
' handlers call ConfigureControl, which enables, hides or moves dependent controls and switches
' the validation limits between month and year units. DoControlValidation checks the title,
' starting-year and increment fields that GetValuesFromControl converts with CInt.
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Namespace Dialog
Friend NotInheritable Class SummaryLetterValueDomainAxisOptionsControl
    Inherits OptionsControl

#Region " Windows Form Designer generated code "

   Public Sub New()
      MyBase.New()

      'This call is required by the Windows Form Designer.
      InitializeComponent()

   End Sub

#End Region

   ''' <summary>
   ''' The axis being edited; it is read on load, written on save, and compared by identity in
   ''' ActivateContext.
   ''' </summary>
   Private m_Axis As SummaryLetterValueDomainAxis

   ''' <summary>
   ''' The base receives the axis's graph, so Graph is usable for strings and field setup below.
   ''' </summary>
   Public Sub New(ByVal p_Axis As SummaryLetterValueDomainAxis)
      MyBase.New(p_Axis.Graph)

      m_Axis = p_Axis

      ' Keeps change events raised during designer setup and field configuration from reaching
      ' ConfigureControl before every control is ready.
      PreventRecursion = True
      InitializeComponent()
      LocalizeControl()

      AutoComboTitle.Manager.ConfigureTextField(Graph.WinFormsProductContext, CheckBoxDisplayTitle.Text, False)

      ' The increment has a lower bound of 1 here; ConfigureControl sets its upper limit to match
      ' the chosen units.
      TextBoxTickLabelingIncrement.Manager.ConfigureIntegerField(Graph.WinFormsProductContext, _
          LabelTickLabelingIncrement.Text, 1, Nothing)

      ' The starting year is bounded to 1 through 9999.
      TextBoxTickLabelingStartingYear.Manager.ConfigureIntegerField(Graph.WinFormsProductContext, _
          LabelTickLabelingStartingValue.Text, 1, 9999)

      PreventRecursion = False
   End Sub

   ''' <summary>
   ''' Sets captions from the strings table and refills every combo list; the item positions are
   ''' later used directly as stored values.
   ''' </summary>
   Private Sub LocalizeControl()
      ' Localize control text
      AssignControlText(LabelSimulationLabelFont)
      AssignControlText(LabelTitleFont)
      AssignControlText(LabelTickLabelFont)
      AssignControlText(LabelAxisColor)
      AssignControlText(CheckBoxDisplayTitle)
      AssignControlText(CheckBoxDisplaySimulationLabels)
      AssignControlText(CheckBoxDisplayGridLines)
      AssignControlText(CheckBoxDisplayTickLabels)
      AssignControlText(CheckBoxDisplayAxis)
      AssignControlText(PalGroupFormatting)
      AssignControlText(PalGroupDisplay)
      AssignControlText(PalGroupTickLabeling)
      AssignControlText(LabelTickLabelingUnits)
      AssignControlText(LabelTickLabelingStartingValue)
      AssignControlText(LabelTickLabelingIncrement)
      AssignControlText(LabelTickLabelOrientation)


        ' Header button 0 of each group is its Automatic toggle, and the rest of the class reads
        ' its Checked state.
        PalGroupFormatting.CustomHeaderButtons(0).Properties.Caption = Graph.AppContext.CommonString(CommonString.Options_Automatic, Nothing, Nothing, Nothing)
        PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Caption = Graph.AppContext.CommonString(CommonString.Options_Automatic, Nothing, Nothing, Nothing)

      ' Units
      With ComboBoxTickLabelingUnits.Properties.Items
         .Clear()
         ' Item positions are cast to and from SummaryTickLabelUnit, so this order must match that
         ' enum's numbering.
         .Add(Graph.GetString("OptionsDialog_SummaryDomainAxisTab_ComboList_ComboTickLabelingUnits_Month"))
         .Add(Graph.GetString("OptionsDialog_SummaryDomainAxisTab_ComboList_ComboTickLabelingUnits_Year"))
      End With

      ' Starting Month
      With ComboBoxTickLabelingStartingMonth.Properties.Items
         .Clear()
          ' Months are added 1 to 12, so index = month - 1; March is index 2.
          For i As Integer = 1 To 12
             .Add(Galvator.DT.Graphing.DateSuppoort.MonthString(Graph, i))
          Next
      End With

      With ComboTickLabelOrientation.Properties.Items
         .Clear()
         ' Index 0 means horizontal, as read by ComboTickLabelOrientation_IsHorizontal.
         .Add(Graph.GetString("OptionsDialog_GenericAxisTab_ComboList_ComboTickLabelOrientation_Horizontal"))
         .Add(Graph.GetString("OptionsDialog_GenericAxisTab_ComboList_ComboTickLabelOrientation_Vertical"))
      End With

   End Sub

   ''' <summary>
   ''' Group boxes share the Label key pattern, e.g. PalGroupDisplay looks up
   ''' "OptionsDialog_SummaryDomainAxisTab_ControlCaption_LabelDisplay".
   ''' </summary>
   Private Sub AssignControlText(ByVal p_Control As Control)
      ' Assign the control text from our strings table
      p_Control.Text = Graph.GetString(String.Concat("OptionsDialog_SummaryDomainAxisTab_ControlCaption_", _
        p_Control.Name.Replace("PalGroup", "Label")))
   End Sub

   ''' <summary>
   ''' PreventRecursion stays set throughout, so each assignment below raises no ConfigureControl
   ''' call.
   ''' </summary>
   Friend Overrides Sub PutValuesIntoControl()
      PreventRecursion = True

      CheckBoxDisplayAxis.Checked = m_Axis(True)

      CheckBoxDisplayGridLines.Checked = m_Axis.DisplayGridLines

      AutoComboTitle.SetState(Graph, m_Axis.TitleTextIsAutomatic, m_Axis.TitleText)
      ' The title box is checked only when the combo ends up with text, so an empty title loads as
      ' unchecked.
      CheckBoxDisplayTitle.Checked = Not (AutoComboTitle.Text = "")

      CheckBoxDisplayTickLabels.Checked = m_Axis.DisplayTickLabels
      CheckBoxDisplaySimulationLabels.Checked = m_Axis.DisplayZoneLabels

      PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Checked = m_Axis.TickLabelingIsAutomatic

      ComboBoxTickLabelingUnits.SelectedIndex = m_Axis.TickLabelingUnitType
      ' In month units, a stored year of 0 is shown as a blank field; the month is stored 1-based,
      ' so month 1 selects index 0.
      If m_Axis.TickLabelingUnitType = SummaryTickLabelUnit.Month Then
          ComboBoxTickLabelingStartingMonth.SelectedIndex = m_Axis.TickLabelingStartingMonth - 1
          If (m_Axis.TickLabelingStartingYear = 0) Then
              TextBoxTickLabelingStartingYear.Text = ""
          Else
              TextBoxTickLabelingStartingYear.Text = m_Axis.TickLabelingStartingYear
          End If
      Else
          ' In year units, the month combo is reset to its first entry, and the year is shown as
          ' stored, including 0.
          ComboBoxTickLabelingStartingMonth.SelectedIndex = 0
          TextBoxTickLabelingStartingYear.Text = m_Axis.TickLabelingStartingYear
      End If

      TextBoxTickLabelingIncrement.Text = m_Axis.TickLabelingIncrement

      PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = m_Axis.FormattingIsAutomatic

      ColorComboAxisColor.Color = m_Axis.Color

      FontSelectorTickLabel.SelectedFont = m_Axis.TickLabelFont
      FontSelectorTitle.SelectedFont = m_Axis.TitleFont
      FontSelectorSimulationLabel.SelectedFont = m_Axis.ZoneLabelFont

      ComboTickLabelOrientation_IsHorizontal = m_Axis.ForceHorizontalTickLabels

      PreventRecursion = False
   End Sub

    ''' <summary>
    ''' Tick-labeling and formatting values are written only when their group is not automatic, so
    ''' the axis keeps its previous values for automatic groups.
    ''' </summary>
    Friend Overrides Sub GetValuesFromControl()
        m_Axis(True) = CheckBoxDisplayAxis.Checked

        m_Axis.DisplayGridLines = CheckBoxDisplayGridLines.Checked

        ' Tick-label and title settings are saved only while the axis is displayed; otherwise
        ' their existing values stay.
        If m_Axis(True) Then
            m_Axis.DisplayTickLabels = CheckBoxDisplayTickLabels.Checked

            If (CheckBoxDisplayTitle.Checked) Then
                AutoComboTitle.GetState(m_Axis.TitleTextIsAutomatic, m_Axis.TitleText)
            Else
                ' Unchecking the title is stored as an empty title text, which
                ' PutValuesIntoControl reads back as unchecked.
                m_Axis.TitleText = ""
            End If
        End If

        m_Axis.DisplayZoneLabels = CheckBoxDisplaySimulationLabels.Checked

        m_Axis.TickLabelingIsAutomatic = PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Checked
        If Not (m_Axis.TickLabelingIsAutomatic) Then
            m_Axis.TickLabelingUnitType = ComboBoxTickLabelingUnits_Value
            If m_Axis.TickLabelingUnitType = SummaryTickLabelUnit.Month Then
                m_Axis.TickLabelingStartingMonth = ComboBoxTickLabelingStartingMonth.SelectedIndex + 1
                ' A blank year is saved as 0, the same value PutValuesIntoControl shows as blank.
                If (Trim(TextBoxTickLabelingStartingYear.Text) = "") Then
                    m_Axis.TickLabelingStartingYear = 0
                Else
                    m_Axis.TickLabelingStartingYear = CInt(TextBoxTickLabelingStartingYear.Text)
                End If
            Else
                ' In year units, ConfigureControl turns off blank fields for this box, so
                ' validation rejects an empty year.
                m_Axis.TickLabelingStartingYear = CInt(TextBoxTickLabelingStartingYear.Text)
            End If
            m_Axis.TickLabelingIncrement = CInt(TextBoxTickLabelingIncrement.Text)
        End If

        m_Axis.FormattingIsAutomatic = PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked
        If Not (m_Axis.FormattingIsAutomatic) Then
            m_Axis.Color = ColorComboAxisColor.Color
            m_Axis.TickLabelFont = FontSelectorTickLabel.SelectedFont
            m_Axis.TitleFont = FontSelectorTitle.SelectedFont
            m_Axis.ZoneLabelFont = FontSelectorSimulationLabel.SelectedFont
        End If

        ' Orientation is saved even when its combo is hidden for a non-X axis.
        m_Axis.ForceHorizontalTickLabels = ComboTickLabelOrientation_IsHorizontal

    End Sub

   ''' <summary>
   ''' Skips layout while PreventRecursion is set, as when PutValuesIntoControl changes these
   ''' controls.
   ''' </summary>
   Private Sub StateChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
      CheckBoxDisplayAxis.CheckedChanged, CheckBoxDisplayTitle.CheckedChanged, ComboBoxTickLabelingUnits.SelectedIndexChanged

      If (Not (PreventRecursion)) Then
         ConfigureControl()
      End If
   End Sub

   Private Sub LabelTickLabeling_CustomButtonChecked(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles _
      PalGroupTickLabeling.CustomButtonChecked, PalGroupTickLabeling.CustomButtonUnchecked

      If (Not (PreventRecursion)) Then
         ConfigureControl()
      End If
   End Sub

   Private Sub LabelFormatting_CustomButtonChecked(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles _
      PalGroupFormatting.CustomButtonChecked, PalGroupFormatting.CustomButtonUnchecked

      If (Not (PreventRecursion)) Then
         ConfigureControl()
      End If
   End Sub

   ''' <summary>
   ''' l_Disabled is True when controls should be enabled; it starts from the Display Axis check box
   ''' for each group.
   ''' </summary>
   Public Overrides Sub ConfigureControl()
      Dim l_Disabled As Boolean

      l_Disabled = CheckBoxDisplayAxis.Checked
      CheckBoxDisplayTitle.Enabled = l_Disabled
      AutoComboTitle.Enabled = l_Disabled And CheckBoxDisplayTitle.Checked
      CheckBoxDisplayTickLabels.Enabled = l_Disabled
      CheckBoxDisplaySimulationLabels.Enabled = l_Disabled

      l_Disabled = CheckBoxDisplayAxis.Checked
      PalGroupTickLabeling.Enabled = l_Disabled

      PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Enabled = l_Disabled

      ' Tick-labeling fields need the axis displayed and the Automatic button unchecked.
      l_Disabled = l_Disabled And Not (PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Checked)

      LabelTickLabelingUnits.Enabled = l_Disabled
      ComboBoxTickLabelingUnits.Enabled = l_Disabled

      LabelTickLabelingStartingValue.Enabled = l_Disabled
      ComboBoxTickLabelingStartingMonth.Enabled = l_Disabled
      TextBoxTickLabelingStartingYear.Enabled = l_Disabled

      LabelTickLabelingIncrement.Enabled = l_Disabled
      TextBoxTickLabelingIncrement.Enabled = l_Disabled

      ComboBoxTickLabelingStartingMonth.Visible = (ComboBoxTickLabelingUnits_Value = SummaryTickLabelUnit.Month)

      ' Month units show the month combo with the year box beside it at 307, cap the increment at
      ' 12 and allow a blank year. Year units move the year box into the month combo's place,
      ' remove the cap and require a year.
      If (ComboBoxTickLabelingUnits_Value = SummaryTickLabelUnit.Month) Then
          TextBoxTickLabelingStartingYear.Left = 307
          TextBoxTickLabelingIncrement.Manager.MaximumNumericValue = 12
          TextBoxTickLabelingStartingYear.Manager.PermitBlankFieldsDuringValidation = True
      Else
          TextBoxTickLabelingStartingYear.Left = ComboBoxTickLabelingStartingMonth.Left
          TextBoxTickLabelingIncrement.Manager.MaximumNumericValue = Double.NaN
          TextBoxTickLabelingStartingYear.Manager.PermitBlankFieldsDuringValidation = False
      End If

      l_Disabled = CheckBoxDisplayAxis.Checked
      PalGroupFormatting.Enabled = l_Disabled

      PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled = l_Disabled

      l_Disabled = l_Disabled And Not (PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked)
      LabelAxisColor.Enabled = l_Disabled
      ColorComboAxisColor.Enabled = l_Disabled
      LabelTickLabelFont.Enabled = l_Disabled
      FontSelectorTickLabel.Enabled = l_Disabled
      LabelTitleFont.Enabled = l_Disabled
      FontSelectorTitle.Enabled = l_Disabled
      LabelSimulationLabelFont.Enabled = l_Disabled
      FontSelectorSimulationLabel.Enabled = l_Disabled

      ' Orientation applies only when the axis is in the X position.
      LabelTickLabelOrientation.Visible = (m_Axis.AxisPosition = AxisPosition.XAxis)
      ComboTickLabelOrientation.Visible = (m_Axis.AxisPosition = AxisPosition.XAxis)

      ' The automatic color is offered as the color combo's default.
      ColorComboAxisColor.DefaultColor = m_Axis.AutomaticColor


   End Sub
   ''' <summary>
   ''' Clicking a disabled field unchecks its group's Automatic button, but only when that button is
   ''' enabled, which means the axis is displayed.
   ''' </summary>
   Friend Overrides Sub DisabledControlClicked(ByVal p_Control As Control)
      '  check for clicks on Formatting controls
      If (p_Control Is ColorComboAxisColor Or p_Control Is FontSelectorTickLabel Or _
         p_Control Is FontSelectorTitle Or p_Control Is FontSelectorSimulationLabel) Then
         If (PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled) Then
            PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = False
         End If

         ' check for clicks on Tick Labeling Controls
      ElseIf (p_Control Is ComboBoxTickLabelingUnits Or _
         p_Control Is ComboBoxTickLabelingStartingMonth Or _
         p_Control Is TextBoxTickLabelingStartingYear Or _
         p_Control Is TextBoxTickLabelingIncrement) Then
         If (PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Enabled) Then
            PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Checked = False
         End If
      End If
   End Sub
   ''' <summary>
   ''' errControl is set before each check, so on failure it names the field that failed.
   ''' </summary>
   Protected Overrides Function DoControlValidation(ByRef errControl As Control, ByRef errMsg As String) As Boolean

      ' Validate Axis Title if necessary
      errControl = AutoComboTitle
      ' The title is validated only when it is manual, shown and enabled.
      If Not AutoComboTitle.IsAutomatic() And _
         CheckBoxDisplayTitle.Checked And _
         AutoComboTitle.Enabled Then
         If Not AutoComboTitle.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then
            Return False
         End If
      End If

      ' Tick fields are checked only when tick labeling is manual; the starting year uses the
      ' blank permission set in ConfigureControl.
      If Not PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Checked Then
         errControl = TextBoxTickLabelingStartingYear
         If Not TextBoxTickLabelingStartingYear.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then
         Return False
      End If

         errControl = TextBoxTickLabelingIncrement
         If Not TextBoxTickLabelingIncrement.IsAutomatic AndAlso _
            Not TextBoxTickLabelingIncrement.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then
         Return False
      End If
      End If

      Return True
   End Function

    ''' <summary>
    ''' Only this page's own axis activates it, and it then selects this page's tab.
    ''' </summary>
    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        If (Not contextObject Is m_Axis) Then
            Return False
        End If

        Dialog.TabControlMain.SelectedTabPage = TabPage
        Return True
    End Function

#Region " Properties related to complex controls "
    Public Property ComboBoxTickLabelingUnits_Value() As SummaryTickLabelUnit
        Get
            ' The selected index is cast to the unit, so -1 with no selection is passed through
            ' unchanged.
            Return CType(ComboBoxTickLabelingUnits.SelectedIndex, SummaryTickLabelUnit)
        End Get
        Set(ByVal Value As SummaryTickLabelUnit)
            ComboBoxTickLabelingUnits.SelectedIndex = Value
        End Set
    End Property
#End Region

   Private Property ComboTickLabelOrientation_IsHorizontal() As Boolean
      Get
         ' Any index other than 0, including no selection, reads as vertical.
         Return (ComboTickLabelOrientation.SelectedIndex = 0)
      End Get
      Set(ByVal Value As Boolean)
         If Value Then
            ComboTickLabelOrientation.SelectedIndex = 0
         Else
            ComboTickLabelOrientation.SelectedIndex = 1
         End If
      End Set
   End Property

   Public Overrides ReadOnly Property HelpContextString() As String
      Get
         ' The same help string is returned for every axis position.
         Return "X-Axis"
      End Get
   End Property

End Class
End Namespace
