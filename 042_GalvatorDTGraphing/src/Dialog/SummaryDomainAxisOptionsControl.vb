' Hosts an options page that loads the display, tick-labeling and formatting settings of one
' SummaryDomainAxis into controls, lets the user edit them, and writes them back. The constructor
' localizes captions and configures the numeric fields. PutValuesIntoControl fills the controls.
' Checkbox, combo and header-button events call ConfigureControl, which enables, shows and moves
' dependent fields. DoControlValidation checks the editable fields, and GetValuesFromControl
' copies values back, skipping any section whose automatic toggle is on. All of these share m_Axis
' and the PreventRecursion flag, which stops event handlers from reconfiguring while values are
' set in code.
#Region " Imports "
#End Region

Option Strict On
Option Explicit On

Namespace Dialog
Friend NotInheritable Class SummaryDomainAxisOptionsControl
    Inherits OptionsControl

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Designer-only path: m_Axis stays unset, so the methods that read the axis need the other
    ''' constructor.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal p_Axis As SummaryDomainAxis)
        ' The base receives the axis's Graph, so every Graph reference below resolves through this
        ' axis.
        MyBase.New(p_Axis.Graph)
        m_Axis = p_Axis
        ' Set before InitializeComponent so change events raised during designer setup reach
        ' StateChange with the flag on and skip ConfigureControl.
        Me.PreventRecursion = True

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Must follow InitializeComponent, which creates the controls. It also precedes the field
        ' configuration below, so the managers receive the localized label captions.
        LocalizeControl()

        'autocombo build
        AutoComboTitle.Manager().ConfigureTextField(Graph.WinFormsProductContext, Me.CheckBoxDisplayTitle.Text, False)

        ' Minimum 1 with no upper bound here. ConfigureControl later switches the maximum between
        ' 12 and Double.NaN depending on the unit.
        Me.TextBoxTickLabelingIncrement.Manager().ConfigureIntegerField(Graph.WinFormsProductContext, Me.LabelTickLabelingIncrement.Text, 1, Nothing)

        ' Starting year is limited to 1..9999.
        Me.TextBoxTickLabelingStartingYear.Manager().ConfigureIntegerField(Graph.WinFormsProductContext, Me.LabelTickLabelingStartingValue.Text, 1, 9999)
        Me.PreventRecursion = False

    End Sub

    '''' <summary>
    '''' Localize the strings needed to make the window correctly reflect the language used
    '''' </summary>
    Private Sub LocalizeControl()
        ' Each caption is looked up by control name through AssignControlText.
        AssignControlText(Me.LabelSimulationLabelFont)
        AssignControlText(Me.LabelTitleFont)
        AssignControlText(Me.LabelTickLabelFont)
        AssignControlText(Me.LabelAxisColor)
        AssignControlText(Me.CheckBoxDisplayTitle)
        AssignControlText(Me.CheckBoxDisplaySimulationLabels)
        AssignControlText(Me.CheckBoxDisplayGridLines)
        AssignControlText(Me.CheckBoxDisplayTickLabels)
        AssignControlText(Me.CheckBoxDisplayAxis)
        ' Group names are mapped to Label keys: PalGroupFormatting uses the key suffix
        ' LabelFormatting.
        AssignControlText(Me.PalGroupFormatting)
        AssignControlText(Me.PalGroupDisplay)
        AssignControlText(Me.PalGroupTickLabeling)
        AssignControlText(Me.LabelTickLabelingUnits)
        AssignControlText(Me.LabelTickLabelingStartingValue)
        AssignControlText(Me.LabelTickLabelingIncrement)
        AssignControlText(Me.LabelTickLabelOrientation)

        ' Header button 0 of each group is the automatic toggle that the load, save, configure and
        ' validate code all read.
        Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Caption = Graph.AppContext.CommonString(Core.CommonString.TLPG_Automatic, Nothing, Nothing, Nothing)
        Me.PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Caption = Graph.AppContext.CommonString(Core.CommonString.TLPG_Automatic, Nothing, Nothing, Nothing)

        'Reset combos to localized string values
        With Me.ComboBoxTickLabelingUnits.Properties.Items
            ' Item order matters: ComboBoxTickLabelingUnits_Value casts SelectedIndex straight to
            ' SummaryTickLabelUnit, so the order must follow the enum's numeric values.
            .Clear()
            .Add(Graph.GetString("OptionsDialog_SummaryDomainAxisTab_ComboList_ComboTickLabelingUnits_Month"))
            .Add(Graph.GetString("OptionsDialog_SummaryDomainAxisTab_ComboList_ComboTickLabelingUnits_Year"))
        End With

        With Me.ComboBoxTickLabelingStartingMonth.Properties.Items
            .Clear()
            ' Index 0 holds month 1. Load subtracts 1 and save adds 1, so month 3 sits at index 2.
            For loopMonth As Integer = 1 To 12
                .Add(DateSuppoort.MonthString(Graph, loopMonth))
            Next
        End With

        ' Index 0 means horizontal and 1 means vertical, matching
        ' ComboTickLabelOrientation_IsHorizontal.
        With Me.ComboTickLabelOrientation.Properties.Items
            .Clear()
            .Add(Graph.GetString("OptionsDialog_GenericAxisTab_ComboList_ComboTickLabelOrientation_Horizontal"))
            .Add(Graph.GetString("OptionsDialog_GenericAxisTab_ComboList_ComboTickLabelOrientation_Vertical"))
        End With
    End Sub

    ''' <summary>
    ''' Localize the strings needed to make the window correctly reflect the language used
    ''' </summary>
    Private Sub AssignControlText(ByVal p_Control As Control)
        ' The key is built from the control name. CheckBoxDisplayAxis becomes
        ' OptionsDialog_SummaryDomainAxisTab_ControlCaption_CheckBoxDisplayAxis.
        p_Control.Text = Graph.GetString("OptionsDialog_SummaryDomainAxisTab_ControlCaption_" & p_Control.Name.Replace("PalGroup", "Label"))
    End Sub

    ''' <summary>
    ''' Puts the values from the preferences object into the objects
    ''' </summary>
    Friend Overrides Sub PutValuesIntoControl()
        ' Suppresses StateChange and the header-button handlers while checkboxes and indices are
        ' set one at a time.
        Me.PreventRecursion = True

        ' The axis's default property, indexed with True, backs the display-axis checkbox and is
        ' written back under the same index on save.
        Me.CheckBoxDisplayAxis.Checked = m_Axis(True)
        Me.CheckBoxDisplayGridLines.Checked = m_Axis.DisplayGridLines
        Me.AutoComboTitle.SetState(Graph, m_Axis.TitleTextIsAutomatic, m_Axis.TitleText)

        ' The title checkbox is derived from whether the combo shows any text. The empty title
        ' stored on save when the box is unchecked makes it load unchecked again.
        Me.CheckBoxDisplayTitle.Checked = (Me.AutoComboTitle.Text <> "")
        Me.CheckBoxDisplayTickLabels.Checked = m_Axis.DisplayTickLabels
        Me.CheckBoxDisplaySimulationLabels.Checked = m_Axis.DisplayZoneLabels

        Me.PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Checked = m_Axis.TickLabelingIsAutomatic
        ' The enum value is narrowed to Byte, then widened to an Integer index.
        Me.ComboBoxTickLabelingUnits.SelectedIndex = CInt(CByte(m_Axis.TickLabelingUnitType))

        ' In month mode a stored year of 0 means no year and shows as a blank box. Month 3 with
        ' year 0 loads as index 2 and empty text.
        If m_Axis.TickLabelingUnitType = SummaryTickLabelUnit.Month Then
            Me.ComboBoxTickLabelingStartingMonth.SelectedIndex = m_Axis.TickLabelingStartingMonth - 1
            If m_Axis.TickLabelingStartingYear = 0 Then
                Me.TextBoxTickLabelingStartingYear.Text = ""
            Else
                Me.TextBoxTickLabelingStartingYear.Text = CStr(m_Axis.TickLabelingStartingYear)
            End If
        Else
            ' In year mode the month combo is reset to its first entry (ConfigureControl hides
            ' it), and the year is shown as stored, even 0.
            Me.ComboBoxTickLabelingStartingMonth.SelectedIndex = 0
            Me.TextBoxTickLabelingStartingYear.Text = CStr(m_Axis.TickLabelingStartingYear)
        End If

        Me.TextBoxTickLabelingIncrement.Text = CStr(m_Axis.TickLabelingIncrement)

        Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = m_Axis.FormattingIsAutomatic
        Me.ColorComboAxisColor.Color = m_Axis.Color
        Me.FontSelectorTickLabel.SelectedFont = m_Axis.TickLabelFont
        Me.FontSelectorTitle.SelectedFont = m_Axis.TitleFont
        Me.FontSelectorSimulationLabel.SelectedFont = m_Axis.ZoneLabelFont
        Me.ComboTickLabelOrientation_IsHorizontal = m_Axis.ForceHorizontalTickLabels

        Me.PreventRecursion = False
    End Sub

    ''' <summary>
    ''' Gets the values form the objects that represent the control
    ''' and puts them in the preferences object.
    ''' </summary>
    Friend Overrides Sub GetValuesFromControl()
        ' The display flag and grid lines are always saved. Tick-label display and title are saved
        ' only while the axis is displayed, so hiding the axis keeps their earlier values.
        m_Axis(True) = Me.CheckBoxDisplayAxis.Checked
        m_Axis.DisplayGridLines = Me.CheckBoxDisplayGridLines.Checked

        If m_Axis(True) Then   '[C13.0.5]
            m_Axis.DisplayTickLabels = Me.CheckBoxDisplayTickLabels.Checked
            If Me.CheckBoxDisplayTitle.Checked Then   '[C13.0.6]
                Me.AutoComboTitle.GetState(m_Axis.TitleTextIsAutomatic, m_Axis.TitleText)
            Else
                ' Clearing the text is how an unchecked title is stored; see PutValuesIntoControl.
                m_Axis.TitleText = ""
            End If
        End If

        ' Zone-label display is saved even when the axis is hidden, unlike tick labels.
        m_Axis.DisplayZoneLabels = Me.CheckBoxDisplaySimulationLabels.Checked

        m_Axis.TickLabelingIsAutomatic = Me.PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Checked
        ' While tick labeling is automatic, the unit, start and increment are left as previously
        ' stored.
        If Not m_Axis.TickLabelingIsAutomatic Then
            m_Axis.TickLabelingUnitType = Me.ComboBoxTickLabelingUnits_Value
            If m_Axis.TickLabelingUnitType = SummaryTickLabelUnit.Month Then
                ' Converts the zero-based combo index to month 1..12.
                m_Axis.TickLabelingStartingMonth = CByte(Me.ComboBoxTickLabelingStartingMonth.SelectedIndex + 1)
                ' In month mode ConfigureControl permits a blank year, which is saved as 0 to
                ' mirror the load.
                If Trim(Me.TextBoxTickLabelingStartingYear.Text) = "" Then
                    m_Axis.TickLabelingStartingYear = 0
                Else
                    m_Axis.TickLabelingStartingYear = CInt(Me.TextBoxTickLabelingStartingYear.Text)
                End If
            Else
                ' Year mode disallows blanks during validation, so CInt here depends on
                ' DoControlValidation having accepted the text.
                m_Axis.TickLabelingStartingYear = CInt(Me.TextBoxTickLabelingStartingYear.Text)
            End If
            m_Axis.TickLabelingIncrement = CInt(Me.TextBoxTickLabelingIncrement.Text)
        End If

        m_Axis.FormattingIsAutomatic = Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked
        ' Manual formatting values are stored only when automatic formatting is off.
        If Not m_Axis.FormattingIsAutomatic Then
            m_Axis.Color = Me.ColorComboAxisColor.Color
            m_Axis.TickLabelFont = Me.FontSelectorTickLabel.SelectedFont
            m_Axis.TitleFont = Me.FontSelectorTitle.SelectedFont
            m_Axis.ZoneLabelFont = Me.FontSelectorSimulationLabel.SelectedFont
        End If
        ' Orientation is saved even when its combo is hidden for a non-X axis.
        m_Axis.ForceHorizontalTickLabels = Me.ComboTickLabelOrientation_IsHorizontal

    End Sub

    Private Sub StateChange(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CheckBoxDisplayAxis.CheckedChanged, CheckBoxDisplayTitle.CheckedChanged, ComboBoxTickLabelingUnits.SelectedIndexChanged
        ' These three controls change which fields are enabled or visible. The flag skips
        ' reconfiguration during programmatic loads.
        If Not Me.PreventRecursion Then Me.ConfigureControl()
    End Sub

    Private Sub LabelTickLabeling_CustomButtonChecked(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) _
     Handles PalGroupTickLabeling.CustomButtonChecked, PalGroupTickLabeling.CustomButtonUnchecked
        If Me.PreventRecursion Then Return
        ' Toggling the tick-labeling automatic button enables or disables its fields.
        Me.ConfigureControl()
    End Sub

    Private Sub LabelFormatting_CustomButtonChecked(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) _
     Handles PalGroupFormatting.CustomButtonChecked, PalGroupFormatting.CustomButtonUnchecked
        If Me.PreventRecursion Then Return
        Me.ConfigureControl()
    End Sub

    ''' <summary>
    ''' For the given state, enable/disable the relevant controls
    ''' </summary>
    Public Overrides Sub ConfigureControl()
        ' Each section recomputes its enable state from the display-axis checkbox, at the top and
        ' again at the tick-labeling and formatting steps.
        Dim controlsEnabled As Boolean = Me.CheckBoxDisplayAxis.Checked

        Me.CheckBoxDisplayTitle.Enabled = controlsEnabled

        ' The title combo needs both a displayed axis and a checked title box.
        Me.AutoComboTitle.Enabled = controlsEnabled And Me.CheckBoxDisplayTitle.Checked
        Me.CheckBoxDisplayTickLabels.Enabled = controlsEnabled
        Me.CheckBoxDisplaySimulationLabels.Enabled = controlsEnabled

        controlsEnabled = Me.CheckBoxDisplayAxis.Checked
        Me.PalGroupTickLabeling.Enabled = controlsEnabled
        Me.PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Enabled = controlsEnabled
        ' Tick-labeling fields are editable only when the axis is shown and automatic is off.
        controlsEnabled = controlsEnabled And Not Me.PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Checked

        Me.LabelTickLabelingUnits.Enabled = controlsEnabled
        Me.ComboBoxTickLabelingUnits.Enabled = controlsEnabled

        Me.LabelTickLabelingStartingValue.Enabled = controlsEnabled

        Me.ComboBoxTickLabelingStartingMonth.Enabled = controlsEnabled
        Me.TextBoxTickLabelingStartingYear.Enabled = controlsEnabled

        Me.LabelTickLabelingIncrement.Enabled = controlsEnabled
        Me.TextBoxTickLabelingIncrement.Enabled = controlsEnabled

        ' The month combo appears only in month mode. The year box moves to x=307 beside it, or
        ' takes the month combo's slot when it is hidden.
        Me.ComboBoxTickLabelingStartingMonth.Visible = Me.ComboBoxTickLabelingUnits_Value = SummaryTickLabelUnit.Month
        If Me.ComboBoxTickLabelingUnits_Value = SummaryTickLabelUnit.Month Then
            Me.TextBoxTickLabelingStartingYear.Left = 307
            ' In month mode the increment is capped at 12 and a blank starting year is allowed.
            ' Year mode sets Double.NaN instead of 12 and requires the year.
            Me.TextBoxTickLabelingIncrement.Manager().MaximumNumericValue = 12
            Me.TextBoxTickLabelingStartingYear.Manager().PermitBlankFieldsDuringValidation = True
        Else
            Me.TextBoxTickLabelingStartingYear.Left = Me.ComboBoxTickLabelingStartingMonth.Left
            Me.TextBoxTickLabelingIncrement.Manager().MaximumNumericValue = Double.NaN
            Me.TextBoxTickLabelingStartingYear.Manager().PermitBlankFieldsDuringValidation = False
        End If

        controlsEnabled = Me.CheckBoxDisplayAxis.Checked
        Me.PalGroupFormatting.Enabled = controlsEnabled
        Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled = controlsEnabled
        ' Formatting fields follow the same rule, using the formatting group's automatic toggle.
        controlsEnabled = controlsEnabled And Not Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked

        Me.LabelAxisColor.Enabled = controlsEnabled
        Me.ColorComboAxisColor.Enabled = controlsEnabled
        Me.LabelTickLabelFont.Enabled = controlsEnabled
        Me.FontSelectorTickLabel.Enabled = controlsEnabled

        Me.LabelTitleFont.Enabled = controlsEnabled
        Me.FontSelectorTitle.Enabled = controlsEnabled

        Me.LabelSimulationLabelFont.Enabled = controlsEnabled   '  [C9.0.18]
        Me.FontSelectorSimulationLabel.Enabled = controlsEnabled

        ' Tick-label orientation is offered only when the axis sits in the XAxis position.
        Me.LabelTickLabelOrientation.Visible = m_Axis.AxisPosition = AxisPosition.XAxis
        Me.ComboTickLabelOrientation.Visible = m_Axis.AxisPosition = AxisPosition.XAxis

        ' The color combo's default tracks the axis's automatic color.
        Me.ColorComboAxisColor.DefaultColor = m_Axis.AutomaticColor
    End Sub

    ''' <summary>
    ''' Clicking a disabled formatting or tick-labeling field turns off that section's automatic
    ''' toggle so the field becomes editable. The toggle's Enabled check prevents this while the
    ''' axis is hidden.
    ''' </summary>
    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As Control)
        If p_Control Is Me.ColorComboAxisColor Or
           p_Control Is Me.FontSelectorTickLabel Or
           p_Control Is Me.FontSelectorTitle Or
           p_Control Is Me.FontSelectorSimulationLabel Then
            If Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled Then Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = False
        ElseIf p_Control Is Me.ComboBoxTickLabelingUnits Or
        p_Control Is Me.ComboBoxTickLabelingStartingMonth Or
        p_Control Is Me.TextBoxTickLabelingStartingYear Or
        p_Control Is Me.TextBoxTickLabelingIncrement Then
            If Me.PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Enabled Then Me.PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' errControl is reassigned before each check, so a False return leaves it on the field that
    ''' failed.
    ''' </summary>
    Protected Overrides Function DoControlValidation(ByRef errControl As Control, ByRef errMsg As String) As Boolean

        errControl = Me.AutoComboTitle
        ' The title is validated only when it is manual, displayed and enabled.
        If Not Me.AutoComboTitle.IsAutomatic And Me.CheckBoxDisplayTitle.Checked And Me.AutoComboTitle.Enabled Then
            If Not Me.AutoComboTitle.Manager().ValidateInteractive("", Nothing, CoreUI.TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then Return False
        End If

        ' Tick-labeling fields are validated only when their section is manual. The increment is
        ' also skipped while it reports automatic.
        If Me.PalGroupTickLabeling.CustomHeaderButtons(0).Properties.Checked = False Then
            errControl = Me.TextBoxTickLabelingStartingYear
            If Not Me.TextBoxTickLabelingStartingYear.Manager().ValidateInteractive("", Nothing, CoreUI.TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then Return False

            errControl = Me.TextBoxTickLabelingIncrement
            If Not Me.TextBoxTickLabelingIncrement.IsAutomatic AndAlso Not Me.TextBoxTickLabelingIncrement.Manager().ValidateInteractive("", Nothing, CoreUI.TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then Return False
        End If

        Return True
    End Function

    ''' <summary>Activates the tab relevant to a particular context.</summary>
    ''' <param name="contextObject">The object requesting the change.</param>
    ''' <returns>Boolean indicating whether a change occured.</returns>
    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        ' Matches by reference. Only this exact axis selects this page's tab.
        If contextObject Is m_Axis Then
            Me.Dialog.TabControlMain.SelectedTabPage = Me.TabPage
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region " Private Members "
    ''' <summary>
    ''' Set only by the axis constructor and read by every load, save, configure and activation
    ''' method.
    ''' </summary>
    Private m_Axis As SummaryDomainAxis

    ''' <summary>
    ''' Maps the two-item orientation combo to a flag: index 0 is horizontal, anything else reads as
    ''' vertical.
    ''' </summary>
    Private Property ComboTickLabelOrientation_IsHorizontal() As Boolean
        Get
            Return Me.ComboTickLabelOrientation.SelectedIndex = 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.ComboTickLabelOrientation.SelectedIndex = 0
            Else
                Me.ComboTickLabelOrientation.SelectedIndex = 1
            End If
        End Set
    End Property

#End Region

#Region " Properties "
    ''' <summary>
    ''' The combo index and the enum's numeric value are used interchangeably, relying on the item
    ''' order set in LocalizeControl.
    ''' </summary>
    Public Property ComboBoxTickLabelingUnits_Value() As SummaryTickLabelUnit
        Get
            Return CType(Me.ComboBoxTickLabelingUnits.SelectedIndex, SummaryTickLabelUnit)
        End Get
        Set(ByVal value As SummaryTickLabelUnit)
            Me.ComboBoxTickLabelingUnits.SelectedIndex = CByte(value)
        End Set
    End Property

    ''' <summary>
    ''' Returns the same help key for every axis shown on this page.
    ''' </summary>
    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            Return "X-Axis"
        End Get
    End Property
#End Region
End Class
End Namespace
