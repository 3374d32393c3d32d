' This is one tab of an options dialog for a distribution graph. It copies the graph's display
' format, cumulative-overlay setting and histogram binning into editors, keeps the enabled state
' of dependent editors consistent, validates the entries and writes them back.
' PutValuesIntoControl loads the graph and GetValuesFromControl saves to it. Between the two, the
' change handlers call ConfigureControl or Dialog.ConfigureDialog, and DoControlValidation checks
' the editors before saving. The PreventRecursion flag is shared by every step: while it is True
' the change handlers do nothing, so loading and setup can set editor values without reconfiguring
' the dialog halfway through. Radio and combo positions map directly onto enum values, so their
' item order is part of the contract.
Option Strict On

Imports DevExpress.Utils
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Namespace Dialog
Friend NotInheritable Class DistributionOptionsControl
	Inherits OptionsControl

#Region " Constructor "

	Public Sub New()
		' This call is required by the Windows Form Designer.
		InitializeComponent()

    End Sub

#End Region

#Region " Component Designer generated code "

	''' <summary>
	''' Field setup runs with PreventRecursion set, so any TextChanged or CheckedChanged events
	''' raised by InitializeComponent or the Manager configuration calls skip the handlers below.
	''' </summary>
	Public Sub New(ByVal p_DistributionGraph As DistributionGraph)
        MyBase.New(p_DistributionGraph)

        PreventRecursion = True

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		' Localization must come after InitializeComponent because it reads and replaces the text
		' of controls created there. It also comes before the field configuration, which uses the
		' localized label captions.
		LocalizeControl()

        'Add pre-configured numbers of bins.
        AutoComboHistogramNumBins.Manager.AddNumbersToList(False, 0, 5, 10, 20, 40, 80, 100, 200)

        ' On a date-scaled X axis both limit fields are edited as dates. Otherwise they are edited
        ' as doubles, which GetValuesFromControl later parses with CDbl.
        If p_DistributionGraph.XAxis.DateScaling Then
          AutoComboHistogramMinimum.Manager.ConfigureDateField(Graph.WinFormsProductContext, LabelHistogramMinimum.Text, Nothing, False, Nothing, False, Nothing, Nothing)
          AutoComboHistogramMaximum.Manager.ConfigureDateField(Graph.WinFormsProductContext, LabelHistogramMaximum.Text, Nothing, False, Nothing, False, Nothing, Nothing)
        Else
          ' A logarithmic axis sets the lower bound to 0, while a linear axis allows any value.
          ' The maximum field gets the same lower bound as the minimum.
          Dim minValue As Double = If(p_DistributionGraph.XAxis.LogScale, 0, Double.NegativeInfinity)
          AutoComboHistogramMinimum.Manager.ConfigureDoubleField(Graph.WinFormsProductContext, LabelHistogramMinimum.Text,
                                                                 TextManagerPercentSupport.DisallowPercent,
                                                                 minValue,
                                                                 Double.PositiveInfinity,
                                                                 True,
                                                                 True,
                                                                 Double.NaN,
                                                                 Double.NaN)
          AutoComboHistogramMaximum.Manager.ConfigureDoubleField(Graph.WinFormsProductContext, LabelHistogramMaximum.Text,
                                                                 TextManagerPercentSupport.DisallowPercent,
                                                                 minValue,
                                                                 Double.PositiveInfinity,
                                                                 True,
                                                                 True,
                                                                 Double.NaN,
                                                                 Double.NaN)
        End If
        PreventRecursion = False
    End Sub

#End Region

#Region " Localization "

	''' <summary>
	''' Resource keys for control captions are built by the AssignControlText overloads. The combo
	''' lists are rebuilt from scratch by Clear, so the method can be called again without
	''' duplicating items.
	''' </summary>
	Private Sub LocalizeControl()

      AssignControlText(LabelHistogramNumBins)
      AssignControlText(LabelHistogramMaximum)
      AssignControlText(LabelHistogramMinimum)

		AssignControlText(PalGroupHistogramBinning)
      AssignControlText(LabelHistogramOverlayMode)

		AssignControlText(CheckOverlayCumulative)

		AssignControlText(PalGroupDistributionFormat)

      ' Each radio item's caption key comes from its Value. Six items are assumed here and in
      ' PutValuesIntoControl; a different count raises an out-of-range error on the Items indexer.
      AssignControlText(PalRadioDistFormat.Properties.Items(0))
      AssignControlText(PalRadioDistFormat.Properties.Items(1))
      AssignControlText(PalRadioDistFormat.Properties.Items(2))
      AssignControlText(PalRadioDistFormat.Properties.Items(3))
      AssignControlText(PalRadioDistFormat.Properties.Items(4))
      AssignControlText(PalRadioDistFormat.Properties.Items(5))

      ' The list order defines the mapping to HistogramOverlayMode, because the selection is
      ' converted with CInt/CType on SelectedIndex. For example, index 3 is read back as the enum
      ' member with value 3.
      With ComboHistogramOverlayMode.Properties.Items
        .Clear()
        .Add(Graph.GetString("OptionsDialog_DistributionTab_ComboList_ComboHistogramOverlayMode_Automatic"))
        .Add(Graph.GetString("OptionsDialog_DistributionTab_ComboList_ComboHistogramOverlayMode_UseSingleHistogram"))
        .Add(Graph.GetString("OptionsDialog_DistributionTab_ComboList_ComboHistogramOverlayMode_UseSingleHistogramWithAdjustedLimits"))
        .Add(Graph.GetString("OptionsDialog_DistributionTab_ComboList_ComboHistogramOverlayMode_IndependentHistograms"))
      End With

      ' Index 0 must be ascending and index 1 descending, matching the fixed mapping in
      ' ComboSecondaryAxisOverlay_Value.
      With ComboSecondaryAxisOverlay.Properties.Items
        .Clear()
        .Add(Graph.GetString("OptionsDialog_DistributionTab_ComboList_ComboSecondaryAxisOverlay_Ascending"))
        .Add(Graph.GetString("OptionsDialog_DistributionTab_ComboList_ComboSecondaryAxisOverlay_Descending"))
      End With
    End Sub

	Private Sub AssignControlText(ByVal p_Control As System.Windows.Forms.Control)
		' Group boxes reuse the label key pattern. For example, PalGroupHistogramBinning looks up
		' "OptionsDialog_DistributionTab_ControlCaption_LabelHistogramBinning".
		p_Control.Text = Graph.GetString("OptionsDialog_DistributionTab_ControlCaption_" & p_Control.Name.Replace("PalGroup", "Label"))
	End Sub

    Private Sub AssignControlText(ByVal p_Control As DevExpress.XtraEditors.Controls.RadioGroupItem)
        ' The key suffix is the item's Value converted to text, so the caption depends on what
        ' each item stores as its value.
        p_Control.Description = Graph.GetString("OptionsDialog_DistributionTab_ControlCaption_" & p_Control.Value.ToString)
    End Sub

#End Region

#Region " Data Transfer "

	Private ReadOnly Property DistributionGraph() As DistributionGraph
		Get
			' A CType cast on a reference throws InvalidCastException if the base Graph is not a
			' DistributionGraph.
			Return CType(Graph, DistributionGraph)
		End Get
	End Property

	Friend Overrides Sub PutValuesIntoControl()
		Dim gr As DistributionGraph = DistributionGraph

		PreventRecursion = True

        ' Items are enabled per format in enum order, the same index-to-enum mapping used by
        ' DialogDistributionDisplayFormat.
        PalRadioDistFormat.Properties.Items(0).Enabled = gr.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.Automatic)
        PalRadioDistFormat.Properties.Items(1).Enabled = gr.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.ProbabilityDensity)
        PalRadioDistFormat.Properties.Items(2).Enabled = gr.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.RelativeFrequency)
        PalRadioDistFormat.Properties.Items(3).Enabled = gr.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.DiscreteProbability)
        PalRadioDistFormat.Properties.Items(4).Enabled = gr.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.CumulativeAscending)
        PalRadioDistFormat.Properties.Items(5).Enabled = gr.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.CumulativeDescending)

        DialogDistributionDisplayFormat = gr.DistributionDisplayFormat

        ' The dialog is told the loaded format directly, because setting the radio selection above
        ' does not reach DistributionFormatStateChangeEvent while PreventRecursion is True.
        Dialog.DistributionDisplayFormat = gr.DistributionDisplayFormat

		' The checkbox holds whether an overlay exists, and the combo holds its direction. The two
		' are combined again in GetValuesFromControl.
		CheckOverlayCumulative.Checked = (gr.SecondaryAxisDisplay <> DistributionSecondaryAxisDisplay.None)
		If gr.SecondaryAxisDisplay = DistributionSecondaryAxisDisplay.None Then
			' The combo setter throws for None, so a valid direction is shown instead. Ascending
			' is what the combo offers if the user later ticks the checkbox.
			ComboSecondaryAxisOverlay_Value = DistributionSecondaryAxisDisplay.CumulativeAscending
		Else
			ComboSecondaryAxisOverlay_Value = gr.SecondaryAxisDisplay
		End If

		With gr.HistogramOptions

			If Graph.XAxis.DateScaling Then
				' Date limits are shown as formatted date text, and numeric limits as plain CStr
				' text. The stored value is shown even when the field is automatic.
				AutoComboHistogramMinimum.SetState(Graph, .MinimumIsAutomatic, FormatUtil.FormatSimpleValue(.Minimum, True, gr.LanguageC, "", False, False))
				AutoComboHistogramMaximum.SetState(Graph, .MaximumIsAutomatic, FormatUtil.FormatSimpleValue(.Maximum, True, gr.LanguageC, "", False, False))
			Else
        AutoComboHistogramMinimum.SetState(Graph, .MinimumIsAutomatic, CStr(.Minimum))
        AutoComboHistogramMaximum.SetState(Graph, .MaximumIsAutomatic, CStr(.Maximum))
      End If

      AutoComboHistogramNumBins.SetState(Graph, .NumBinsIsAutomatic, CStr(.NumBins))

      ComboHistogramOverlayMode.SelectedIndex = CInt(.OverlayMode)

		End With

		PreventRecursion = False

	End Sub

	''' <summary>
	''' Nothing is written to the graph when the tab is disabled. For an automatic limit or bin
	''' count only the flag changes, and the previously stored number is left as it was.
	''' </summary>
	Friend Overrides Sub GetValuesFromControl()
		Dim gr As DistributionGraph = DistributionGraph
		Dim textValue As String = ""

		If TabPage.Enabled Then

            gr.DistributionDisplayFormat = DialogDistributionDisplayFormat

            If CheckOverlayCumulative.Checked = False Then
                gr.SecondaryAxisDisplay = DistributionSecondaryAxisDisplay.None
            Else
                gr.SecondaryAxisDisplay = ComboSecondaryAxisOverlay_Value
            End If

            With gr.HistogramOptions

                AutoComboHistogramMinimum.GetState(.MinimumIsAutomatic, textValue)
                If .MinimumIsAutomatic = False Then
                  If Graph.XAxis.DateScaling Then
                    .Minimum = DateSuppoort.DateStringToDouble(textValue)
                  Else
                    ' CDbl parses with the current culture and throws on text it cannot parse.
                    ' DoControlValidation checks these fields.
                    .Minimum = CDbl(textValue)
                  End If
                End If

                AutoComboHistogramMaximum.GetState(.MaximumIsAutomatic, textValue)
                If .MaximumIsAutomatic = False Then
                  If Graph.XAxis.DateScaling Then
                    .Maximum = DateSuppoort.DateStringToDouble(textValue)
                  Else
                    .Maximum = CDbl(textValue)
                  End If
                End If

                AutoComboHistogramNumBins.GetState(.NumBinsIsAutomatic, textValue)
                If .NumBinsIsAutomatic = False Then
                  ' CShort throws on values outside the Short range. DoControlValidation bounds
                  ' the bin count by the CurveHistogram minimum and maximum constants.
                  .NumBins = CShort(textValue)
                End If

                .OverlayMode = CType(ComboHistogramOverlayMode.SelectedIndex, HistogramOverlayMode)

            End With

        End If

  End Sub

  ''' <summary>
  ''' Changing the format or the overlay checkbox can affect other tabs, so the current selection is
  ''' passed to Dialog before the dialog as a whole is reconfigured.
  ''' </summary>
  Private Sub DistributionFormatStateChangeEvent(ByVal sender As Object, ByVal e As EventArgs) Handles CheckOverlayCumulative.CheckedChanged, PalRadioDistFormat.SelectedIndexChanged
    If Not PreventRecursion Then
      Dialog.DistributionDisplayFormat = DialogDistributionDisplayFormat
      Dialog.ConfigureDialog()
    End If
  End Sub

  ''' <summary>
  ''' Text changes in any of the three fields can change which fields are automatic, and that
  ''' controls whether overlay mode is editable.
  ''' </summary>
  Private Sub HistogramStateChangeEvent(ByVal sender As Object, ByVal e As EventArgs) Handles AutoComboHistogramMinimum.TextChanged, AutoComboHistogramMaximum.TextChanged, AutoComboHistogramNumBins.TextChanged
	If Not PreventRecursion Then ConfigureControl()
  End Sub

  ''' <summary>
  ''' Enablement depends on the effective format, with Automatic resolved by the graph. Overlay
  ''' controls are enabled for non-cumulative formats only. Binning is enabled for density or
  ''' relative frequency. Overlay mode is enabled only for density with both limits automatic. For
  ''' example, RelativeFrequency enables the overlay checkbox and binning but disables overlay mode.
  ''' </summary>
  Public Overrides Sub ConfigureControl()

    Dim distDisplayFormat As DistributionDisplayFormat = DialogDistributionDisplayFormat
    If distDisplayFormat = DistributionDisplayFormat.Automatic Then
      distDisplayFormat = DistributionGraph.ResolveAutomaticDistributionDisplayFormat()
    End If

    Dim isEnabled As Boolean = distDisplayFormat <> DistributionDisplayFormat.CumulativeAscending And distDisplayFormat <> DistributionDisplayFormat.CumulativeDescending
    CheckOverlayCumulative.Enabled = isEnabled
    ComboSecondaryAxisOverlay.Enabled = isEnabled And CheckOverlayCumulative.Checked

        isEnabled = (distDisplayFormat = DistributionDisplayFormat.ProbabilityDensity) Or (distDisplayFormat = DistributionDisplayFormat.RelativeFrequency)
        PalGroupHistogramBinning.Enabled = isEnabled
        LabelHistogramMinimum.Enabled = isEnabled
        AutoComboHistogramMinimum.Enabled = isEnabled
        LabelHistogramMaximum.Enabled = isEnabled
        AutoComboHistogramMaximum.Enabled = isEnabled
        LabelHistogramNumBins.Enabled = isEnabled
        AutoComboHistogramNumBins.Enabled = isEnabled

        isEnabled = isEnabled And (distDisplayFormat = DistributionDisplayFormat.ProbabilityDensity) And AutoComboHistogramMinimum.IsAutomatic() And AutoComboHistogramMaximum.IsAutomatic()
        LabelHistogramOverlayMode.Enabled = isEnabled
        ComboHistogramOverlayMode.Enabled = isEnabled

    End Sub

    ''' <summary>
    ''' Always returns False; contextObject is not examined.
    ''' </summary>
    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        Return False
    End Function

#End Region

    Public Overrides ReadOnly Property HelpContextString() As String
    Get
            Return "Distribution"
        End Get
    End Property

#Region " Validation "

    ''' <summary>
    ''' errControl is set before each check, so a failure leaves it pointing at the offending field.
    ''' The function exits on the first failure and returns False. A disabled tab passes without any
    ''' checks.
    ''' </summary>
    Protected Overrides Function DoControlValidation(ByRef errControl As Windows.Forms.Control, ByRef errMsg As String) As Boolean
        Dim hasValidated As Boolean
        Dim autoState As Boolean = Nothing
        Dim textValue As String = ""

        If Not TabPage.Enabled Then
            hasValidated = True
        Else
            errControl = AutoComboHistogramMinimum
            If AutoComboHistogramMinimum.IsAutomatic() = False _
              AndAlso AutoComboHistogramMinimum.Manager.ValidateInteractive = False Then
                hasValidated = False
                Exit Function
            End If

            errControl = AutoComboHistogramMaximum
            If AutoComboHistogramMaximum.IsAutomatic() = False _
              AndAlso AutoComboHistogramMaximum.Manager.ValidateInteractive = False Then
                hasValidated = False
                Exit Function
            End If

            ' The minimum is read as a date or a double to match the field type chosen in the
            ' constructor. It is used only when both limits are manual.
            Dim compareValue As String = If(Graph.XAxis.DateScaling,
                                            AutoComboHistogramMinimum.Manager.ReadDateFromControl.ToString,
                                            AutoComboHistogramMinimum.Manager.ReadDoubleFromControl.ToString)

            ' maximum and minimum value must not be the same.
            If AutoComboHistogramMaximum.IsAutomatic = False And AutoComboHistogramMinimum.IsAutomatic = False Then
                ' The minimum is passed as the comparison text so the maximum field can be checked
                ' against it, as the comment above requires.
                If AutoComboHistogramMaximum.Manager.ValidateInteractive("",
                  compareValue,
                  TextManagerComparisonCriteria.None,
                  Nothing,
                  Nothing,
                  False) = False Then
                    hasValidated = False
                    Exit Function
                End If
            End If

            errControl = AutoComboHistogramNumBins
            ' GetState returns the automatic flag and the text together. An automatic bin count
            ' skips the range check, and a manual one must lie between the CurveHistogram minimum
            ' and maximum bin constants.
            AutoComboHistogramNumBins.GetState(autoState, textValue)
            If Not autoState AndAlso Validation.ValidateValue(Graph, textValue, True, CurveHistogram.MIN_NUM_HISTOGRAM_BINS, CurveHistogram.MAX_NUM_HISTOGRAM_BINS, False, errMsg) = False Then
                hasValidated = False
                Exit Function
            End If

            hasValidated = True
        End If

        Return hasValidated
    End Function

#End Region

    ''' <summary>
    ''' The radio index is cast straight to the enum, so the item order must follow the enum values
    ''' Automatic through CumulativeDescending.
    ''' </summary>
    Private Property DialogDistributionDisplayFormat() As DistributionDisplayFormat
        Get
            Return CType(PalRadioDistFormat.SelectedIndex, DistributionDisplayFormat)
        End Get

        Set(ByVal Value As DistributionDisplayFormat)
            PalRadioDistFormat.SelectedIndex = CInt(Value)
        End Set
    End Property

    ''' <summary>
    ''' Only the two cumulative directions are mapped, and any other value or index throws
    ''' ArgumentOutOfRangeException. That is why callers substitute ascending for None on load and
    ''' read this only when the checkbox is ticked.
    ''' </summary>
    Private Property ComboSecondaryAxisOverlay_Value() As DistributionSecondaryAxisDisplay
        Get
            Select Case ComboSecondaryAxisOverlay.SelectedIndex
                Case 0 : Return DistributionSecondaryAxisDisplay.CumulativeAscending
                Case 1 : Return DistributionSecondaryAxisDisplay.CumulativeDescending
                Case Else : Throw New ArgumentOutOfRangeException("ComboSecondaryAxisOverlay")
            End Select
        End Get

        Set(ByVal value As DistributionSecondaryAxisDisplay)
            Dim val As Integer
            Select Case value
                Case DistributionSecondaryAxisDisplay.CumulativeAscending : val = 0
                Case DistributionSecondaryAxisDisplay.CumulativeDescending : val = 1
                Case Else : Throw New ArgumentOutOfRangeException("DistributionSecondaryAxisDisplay")
            End Select
            ComboSecondaryAxisOverlay.SelectedIndex = val
        End Set
    End Property
End Class
End Namespace
