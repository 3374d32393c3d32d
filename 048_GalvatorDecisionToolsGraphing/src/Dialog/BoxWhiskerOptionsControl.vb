' Provides the options tab for a box-and-whisker summary graph. Captions and list items come from
' the graph's string table, and each combo's selected index is cast straight to a statistic or
' percentile-range enum. ConfigureControl enables the custom fill controls only when automatic
' formatting is off. DoControlValidation rejects a whisker range that is not wider than the box
' range. GetValuesFromControl writes the settings to the graph and to its first curve.
' PreventRecursion is raised while the designer controls are built so their change events do not
' reconfigure the tab.
Imports System.Drawing.Drawing2D

Namespace Dialog
Partial Public Class BoxWhiskerOptionsControl
    Inherits OptionsControl

    Public Sub New(ByVal p_Graph As SummaryBoxWhiskerGraph)

        MyBase.New(p_Graph)

        ' While this flag is set, StateChangeEvent exits early, so ConfigureControl is not run
        ' against controls that InitializeComponent has not finished setting up.
        Me.PreventRecursion = True

        Me.InitializeComponent()
        Me.LocalizeControl()

        Me.PreventRecursion = False

        ' Can't do this in the designer...
        Me.ComboPercentileRange_Initialize(True)
        ' Both range combos get the same item order, so index i maps to the same
        ' SummaryPercentileRange value for the box and for the whisker.
        Me.ComboPercentileRange_Initialize(False)

    End Sub

#Region " Control localization "

    Private Sub LocalizeControl()

        Me.AssignControlText(Me.LabelCenterlineStatistic)
        Me.AssignControlText(Me.LabelStatistics)
        Me.AssignControlText(Me.LabelFillColor)
        Me.AssignControlText(Me.LabelBoxRange)
        Me.AssignControlText(Me.LabelFormatting)
        Me.AssignControlText(Me.LabelWhiskerRange)
        Me.AssignControlText(Me.CheckAutomaticFormatting)
        Me.AssignControlText(Me.LabelFillStyle)
        Me.AssignControlText(Me.CheckDisplayCenterlineValues)
        Me.AssignControlText(Me.LabelDisplay)

        ' The order of these items defines the mapping. The item at index 0 (the Mean key) becomes
        ' SummaryCenterlineStatistic value 0 through ComboCenterLineStatistic_TypedValue, index 1
        ' becomes 1, and index 2 becomes 2.
        With Me.ComboCenterLineStatistic.Items
            .Clear()
            .Add(Me.Graph.GetString("OptionsDialog_BoxWhiskerTab_ComboList_ComboCenterLineStatistic_Mean"))
            .Add(Me.Graph.GetString("OptionsDialog_BoxWhiskerTab_ComboList_ComboCenterLineStatistic_Median"))
            .Add(Me.Graph.GetString("OptionsDialog_BoxWhiskerTab_ComboList_ComboCenterLineStatistic_Mode"))
        End With

    End Sub

    Private Sub AssignControlText(ByVal p_Control As Control)

        ' The resource key is built from the control's name, for example
        ' "OptionsDialog_BoxWhiskerTab_ControlCaption_LabelFillColor". Renaming a control
        ' therefore changes which string is looked up.
        p_Control.Text = Me.Graph.GetString("OptionsDialog_BoxWhiskerTab_ControlCaption_" & p_Control.Name)

    End Sub

#End Region

    Friend Overrides Sub GetValuesFromControl()
        Dim sbwg As SummaryBoxWhiskerGraph = DirectCast(Me.Graph, SummaryBoxWhiskerGraph)

        With sbwg
            .CenterlineStatistic = Me.ComboCenterLineStatistic_TypedValue
            .BoxRange = Me.ComboPercentileRange_TypedValue(True) ' This one uses an Indexer
            .WhiskerRange = Me.ComboPercentileRange_TypedValue(False) ' This one also uses an Indexer
            .DisplayCenterlineValues = Me.CheckDisplayCenterlineValues.Checked
        End With

        ' Formatting is written only to the first curve. When automatic formatting is checked,
        ' that curve's color and fill settings are left as they were.
        With sbwg.Curves(0)
            .FormattingIsAutomatic = Me.CheckAutomaticFormatting.Checked
            If Not .FormattingIsAutomatic Then
                .Color = Me.CComboFillColor.SelectedColor
                ' The curve's current fill and hatch styles seed the locals handed to GetState,
                ' and the results are then assigned back to the curve.
                Dim curveFillStyle As FillStyle = .FillStyle
                Dim curveHatchStyle As HatchStyle = .HatchStyle
                Me.FSComboFillStyle.GetState(curveFillStyle, curveHatchStyle)
                .HatchStyle = curveHatchStyle
                .FillStyle = curveFillStyle
            End If
        End With

    End Sub

    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        ' Accepts the graph's curve collection itself or a GraphCurve whose Graph is this graph.
        ' Any other object returns False.
        If contextObject Is Me.Graph.Curves Then Return True

        Dim curve As GraphCurve = TryCast(contextObject, GraphCurve)
        If curve Is Nothing Then Return False
        If curve.Graph IsNot Me.Graph Then Return False

        Return True

    End Function

    Private Sub StateChangeEvent(ByVal sender As Object, ByVal e As EventArgs) Handles _
        CheckAutomaticFormatting.CheckedChanged, _
        CComboFillColor.SelectedColorChanged

        If Me.PreventRecursion Then Exit Sub
        Me.ConfigureControl()

    End Sub

    Public Overrides Sub ConfigureControl()

        ' The color and fill-style controls and their labels follow the inverse of the
        ' automatic-formatting checkbox.
        Dim enableCustomFormatting = Not Me.CheckAutomaticFormatting.Checked

        Me.LabelFillColor.Enabled = enableCustomFormatting
        Me.CComboFillColor.Enabled = enableCustomFormatting
        Me.LabelFillStyle.Enabled = enableCustomFormatting
        Me.FSComboFillStyle.Enabled = enableCustomFormatting
        'FillStyleCombo needs to know/be reminded of these properties each time it is  
        'used to select an indexed hatch style or grayscale value...
        '(1) Need to know the 'base' grayscale setting - plot area color. 
        '(2) Need to know the 'fading' grayscale setting - foreground color.  
        With Me.FSComboFillStyle
            .CurveColor = Me.CComboFillColor.SelectedColor
            .BackgroundColor = Me.Dialog.GraphPlotAreaColor
            .FadeColor = Me.Dialog.GraphForegroundColor
            .Refresh()
        End With

    End Sub

    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As System.Windows.Forms.Control)

        ' Clicking either disabled combo unchecks automatic formatting, provided that checkbox is
        ' enabled. The change raises CheckedChanged, and StateChangeEvent then re-enables both
        ' combos.
        If (p_Control Is Me.CComboFillColor) Or (p_Control Is Me.FSComboFillStyle) Then
            If Me.CheckAutomaticFormatting.Enabled Then Me.CheckAutomaticFormatting.Checked = False
        End If

    End Sub

    Protected Overrides Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, ByRef errMsg As String) As Boolean

        ' These checks rely on the enum following the combo order, where a larger value means a
        ' wider range. For example, box index 2 (95%-5%) with whisker index 1 (90%-10%) fails as
        ' narrower, while box 0 with whisker 4 (full range) passes.
        Dim boxRange As SummaryPercentileRange = Me.ComboPercentileRange_TypedValue(True)
        Dim whiskerRange As SummaryPercentileRange = Me.ComboPercentileRange_TypedValue(False)

        ' Range cannot be the same
        If boxRange = whiskerRange Then
            errControl = Me.ComboWhiskerRange
            errMsg = Me.Graph.GetString("OptionsDialog_BoxWhiskerTab_ValidationMessage_WhiskerDefinitionCannotBeSameAsBoxDefinition")
            Return False
        End If

        ' Whisker range cannot be narrower
        If boxRange > whiskerRange Then
            errControl = Me.ComboWhiskerRange
            errMsg = Me.Graph.GetString("OptionsDialog_BoxWhiskerTab_ValidationMessage_WhiskerRangeCannotBeNarrowerThanTheBoxRange")
            Return False
        End If

        Return True

    End Function

#Region " Control Data Get/Set "

    Private Property ComboCenterLineStatistic_TypedValue() As SummaryCenterlineStatistic
        Get
            ' With no selection, SelectedIndex is -1, and CType passes that through as the enum
            ' value -1.
            Return CType(Me.ComboCenterLineStatistic.SelectedIndex, SummaryCenterlineStatistic)
        End Get
        Set(ByVal value As SummaryCenterlineStatistic)
            Me.ComboCenterLineStatistic.SelectedIndex = value
        End Set
    End Property


    Private Sub ComboPercentileRange_Initialize(ByVal p_Box As Boolean)

        Dim combo As ComboBox
        If p_Box Then
            combo = Me.ComboBoxRange
        Else
            combo = Me.ComboWhiskerRange
        End If

        With combo.Items
            .Clear()
            ' The descending labels list the high percentile first, but both lists run from
            ' narrowest to widest, so the indices mean the same ranges either way.
            If Me.Graph.CumulativeDescendingPercentiles Then
                .Add("75% - 25%")
                .Add("90% - 10%")
                .Add("95% - 5%")
                .Add("99% - 1%")
            Else
                .Add("25% - 75%")
                .Add("10% - 90%")
                .Add("5% - 95%")
                .Add("1% - 99%")
            End If
            ' The full min-max entry is last (index 4), making it the widest range in the
            ' validation comparisons.
            .Add(Me.Graph.GetString("OptionsDialog_BoxWhiskerTab_ComboList_ComboPercentileRange_FullMinMaxRange"))
        End With

    End Sub


    Private Property ComboPercentileRange_TypedValue(ByVal p_Box As Boolean) As SummaryPercentileRange
        Get

            Dim combo As ComboBox
            If p_Box Then
                combo = Me.ComboBoxRange
            Else
                combo = Me.ComboWhiskerRange
            End If

            Return CType(combo.SelectedIndex, SummaryPercentileRange)

        End Get

        Set(ByVal value As SummaryPercentileRange)

            Dim combo As ComboBox
            If p_Box Then
                combo = Me.ComboBoxRange
            Else
                combo = Me.ComboWhiskerRange
            End If

            ' The enum value is used directly as the item index, which is the reverse of the cast
            ' in the getter.
            combo.SelectedIndex = value

        End Set

    End Property

#End Region

    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            ' Constant help topic identifier for this tab.
            Return "Box-Whisker"
        End Get
    End Property

End Class
End Namespace
