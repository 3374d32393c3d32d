' Provides the options-dialog page for one tornado graph axis: whether the axis, gridlines, tick
' labels and title are shown, the title text, and automatic or manual formatting (color and two
' fonts). When the graph is a TornadoMultiGraph, the page also edits the graph-wide bar-value
' flag. PutValuesIntoControl copies axis state into the editors, ConfigureControl derives enabled
' and visible state from the checkboxes and the Automatic header button, and GetValuesFromControl
' writes the editors back. PreventRecursion is raised while values are loaded, so the change
' handlers do not reconfigure the page mid-load.
Imports DevExpress.XtraEditors.ButtonPanel
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.Utils
Imports Galvator.DT.CoreUI

Namespace Dialog
Partial Friend NotInheritable Class TornadoYAxisOptionsControl
    Inherits OptionsControl

#Region " Component Designer generated code "

   ''' <summary>
   ''' Builds only the designer controls; m_Axis stays unset and no localization is applied.
   ''' </summary>
   Public Sub New()
      MyBase.New()
      InitializeComponent()
   End Sub

#End Region

#Region " Class Declaration "
   ''' <summary>
   ''' The axis being edited, used for loading, saving, the automatic default color, tab activation
   ''' and help lookup.
   ''' </summary>
   Private m_Axis As TornadoYAxis
#End Region

#Region " Constructor "

   Public Sub New(ByVal p_Axis As TornadoYAxis)
      MyBase.New(p_Axis.Graph)

      m_Axis = p_Axis

      PreventRecursion = True

      InitializeComponent()

      Me.LocalizeControl()

      ' Runs after LocalizeControl, so the checkbox caption passed here is already the localized
      ' text.
      Me.AutoComboTitle.Manager.ConfigureTextField(Graph.WinFormsProductContext, Me.CheckBoxDisplayTitle.Text, False)

      PreventRecursion = False
   End Sub

   Private Sub LocalizeControl()
      AssignControlText(Me.PalGroupDisplay)
      AssignControlText(Me.CheckBoxDisplayAxis)
      AssignControlText(Me.CheckBoxDisplayTitle)
      AssignControlText(Me.CheckBoxDisplayGridLines)
      AssignControlText(Me.CheckBoxDisplayTickLabels)
      AssignControlText(Me.PalGroupFormatting)
      AssignControlText(Me.LabelAxisColor)
      AssignControlText(Me.LabelTickLabelFont)
      AssignControlText(Me.LabelTitleFont)
      AssignControlText(CheckBoxDisplayBarValues)
      ' Header button 0 of the formatting group acts as the Automatic toggle throughout this
      ' class; here it gets its shared caption.
      PalGroupFormatting.CustomHeaderButtons(0).Properties.Caption = Graph.AppContext.CommonString(DT.Core.CommonString.Automatic, Nothing, Nothing, Nothing)
   End Sub

    Private Sub AssignControlText(ByVal p_Control As System.Windows.Forms.Control)
        ' The lookup key is built from the control name, with "PalGroup" replaced by "Label". For
        ' example, PalGroupDisplay becomes "..._LabelDisplay", while CheckBoxDisplayAxis is used
        ' unchanged.
        p_Control.Text = Graph.GetString("OptionsDialog_GenericAxisTab_ControlCaption_" & p_Control.Name.Replace("PalGroup", "Label"))
    End Sub

#End Region

#Region " Control I/O "
   Friend Overrides Sub PutValuesIntoControl()
      PreventRecursion = True

      'Put control values here
      Me.CheckBoxDisplayAxis.Checked = m_Axis.DisplayAxis
      Me.CheckBoxDisplayGridLines.Checked = m_Axis.DisplayGridLines
      Me.AutoComboTitle.SetState(Graph, m_Axis.TitleTextIsAutomatic, m_Axis.TitleText)
      ' No separate show-title flag is read; the checkbox is checked only when the loaded title
      ' text is non-empty.
      Me.CheckBoxDisplayTitle.Checked = Me.AutoComboTitle.Text <> ""
      Me.CheckBoxDisplayTickLabels.Checked = m_Axis.DisplayTickLabels
      ' The bar-value flag belongs to the graph and exists only on multi-graphs; for other graphs
      ' ConfigureControl hides the checkbox.
      If TypeOf Graph Is TornadoMultiGraph Then
         Me.CheckBoxDisplayBarValues.Checked = CType(Graph, TornadoMultiGraph).DisplayBarValues
      End If
      Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = m_Axis.FormattingIsAutomatic

      Me.ColorComboAxisColor.Color = m_Axis.Color
      Me.FontSelectorTickLabel.SelectedFont = m_Axis.TickLabelFont
      Me.FontSelectorTitle.SelectedFont = m_Axis.TitleFont

      PreventRecursion = False
   End Sub

   Friend Overrides Sub GetValuesFromControl()
      m_Axis.DisplayAxis = Me.CheckBoxDisplayAxis.Checked
      m_Axis.DisplayGridLines = Me.CheckBoxDisplayGridLines.Checked
      ' When the axis is hidden, the tick-label and title settings on the axis are left at their
      ' previous values.
      If m_Axis.DisplayAxis Then
         m_Axis.DisplayTickLabels = Me.CheckBoxDisplayTickLabels.Checked
         If Me.CheckBoxDisplayTitle.Checked Then
            Me.AutoComboTitle.GetState(m_Axis.TitleTextIsAutomatic, m_Axis.TitleText)
         Else
            ' An unchecked title is stored as empty text, which PutValuesIntoControl later reads
            ' back as unchecked.
            m_Axis.TitleText = ""
         End If
      End If
      If TypeOf Graph Is TornadoMultiGraph Then
         CType(Graph, TornadoMultiGraph).DisplayBarValues = Me.CheckBoxDisplayBarValues.Checked
      End If

      m_Axis.FormattingIsAutomatic = Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked
      ' In automatic mode the manual color and fonts are not written, so the axis keeps whatever
      ' it held before.
      If Not m_Axis.FormattingIsAutomatic Then
         m_Axis.Color = Me.ColorComboAxisColor.Color
         m_Axis.TickLabelFont = Me.FontSelectorTickLabel.SelectedFont
         m_Axis.TitleFont = Me.FontSelectorTitle.SelectedFont
      End If
   End Sub
#End Region

#Region " Event Handlers "
   Private Sub StateChangeEvent(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxDisplayTitle.CheckedChanged,
                                                                                      CheckBoxDisplayAxis.CheckedChanged
      ' Only user changes reconfigure the page; loads run with PreventRecursion raised.
      If Not PreventRecursion Then
         ConfigureControl()
      End If
   End Sub

    Private Sub LabelFormatting_CustomButtonChecked(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles PalGroupFormatting.CustomButtonChecked,
                                                                                                                                                        PalGroupFormatting.CustomButtonUnchecked
        If Not PreventRecursion Then
            ConfigureControl()
        End If
    End Sub
#End Region

#Region " Control State "
   Public Overrides Sub ConfigureControl()
        ' The flag is reused in stages. Axis visibility first gates the display options and the
        ' formatting group; it is then ANDed with "not Automatic" for the color and font editors.
        ' For example, axis shown with Automatic checked leaves the group enabled but the three
        ' editors disabled.
        Dim l_DisplaySettingsEnabled As Boolean = CheckBoxDisplayAxis.Checked
        Me.CheckBoxDisplayTitle.Enabled = l_DisplaySettingsEnabled
        Me.AutoComboTitle.Enabled = l_DisplaySettingsEnabled And CheckBoxDisplayTitle.Checked
        Me.CheckBoxDisplayTickLabels.Enabled = l_DisplaySettingsEnabled

        l_DisplaySettingsEnabled = CheckBoxDisplayAxis.Checked
        Me.PalGroupFormatting.Enabled = l_DisplaySettingsEnabled
        Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled = l_DisplaySettingsEnabled
        l_DisplaySettingsEnabled = l_DisplaySettingsEnabled And Not Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked

        Me.LabelAxisColor.Enabled = l_DisplaySettingsEnabled
        Me.ColorComboAxisColor.Enabled = l_DisplaySettingsEnabled
        Me.LabelTickLabelFont.Enabled = l_DisplaySettingsEnabled
        Me.FontSelectorTickLabel.Enabled = l_DisplaySettingsEnabled
        Me.LabelTitleFont.Enabled = l_DisplaySettingsEnabled
        Me.FontSelectorTitle.Enabled = l_DisplaySettingsEnabled
        Me.CheckBoxDisplayBarValues.Visible = TypeOf Graph Is TornadoMultiGraph

        ' Refreshed on every call so the color editor's default follows the axis's current
        ' automatic color.
        ColorComboAxisColor.DefaultColor = m_Axis.AutomaticColor
    End Sub

    ''' <summary>
    ''' Clicking a disabled color or font editor turns Automatic off, so the user can switch to
    ''' manual formatting directly. When the axis is hidden the toggle is disabled and nothing
    ''' changes.
    ''' </summary>
    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As System.Windows.Forms.Control)
        If (p_Control Is ColorComboAxisColor) Or (p_Control Is FontSelectorTickLabel) Or (p_Control Is FontSelectorTitle) Then
         If Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled Then
            Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = False
         End If
        End If
    End Sub
#End Region

#Region " Validation "
    Protected Overrides Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, ByRef errMsg As String) As Boolean
        ' Assigned up front so any failure points at the title editor. True is returned whenever
        ' the title is automatic, unchecked or disabled.
        errControl = Me.AutoComboTitle

        If Not Me.AutoComboTitle.IsAutomatic() And CheckBoxDisplayTitle.Checked And AutoComboTitle.Enabled Then
            Return AutoComboTitle.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False)
        End If

        Return True
    End Function

#End Region

#Region " Dialog Interaction "
   Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
      ' Claims activation only for its own axis, bringing its tab forward; False lets other pages
      ' respond.
      If contextObject Is m_Axis Then
         Me.Dialog.TabControlMain.SelectedTabPage = Me.TabPage
         Return True
      End If
      Return False
   End Function

   Public Overrides ReadOnly Property HelpContextString() As String
      Get
         ' XAxis maps to the "X-Axis" help topic; every other position maps to "Y-Axis".
         If m_Axis.AxisPosition = AxisPosition.XAxis Then
            Return "X-Axis"
         Else
            Return "Y-Axis"
         End If
      End Get
   End Property
#End Region

End Class
End Namespace
