' Provides the "Other" page of a graph options dialog, where the user picks graph colors and
' number and date formats or leaves them automatic. The graph-taking constructor localizes
' captions and hides the format rows that the graph's number formatter marks invisible. It moves
' the remaining rows up to close the gaps, then fills the date combo. PutValuesIntoControl copies
' graph settings into the controls, GetValuesFromControl writes them back, and ConfigureControl
' enables rows according to the two automatic checkboxes. PreventRecursion is raised while
' controls are being filled, so that the change handlers exit without reacting to the loading
' itself.
Imports System.Text

Imports Galvator.DecisionTools.Core

Imports System.ComponentModel


Namespace Dialog

Friend Class OtherOptionsControl
    ''' <summary>
    ''' Builds only the designer layout; with no graph attached, localization, row layout and the
    ''' date list are not set up.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Public Sub New(ByVal theGraph As Graph)
        MyBase.New(theGraph)

        ' Setting initial control values can raise CheckedChanged or SelectedColorChanged, so the
        ' flag makes those handlers exit before ConfigureControl or the dialog is touched.
        Me.PreventRecursion = True
        InitializeComponent()
        LocalizeComponent()
        Me.PreventRecursion = False

        Dim p_Index As Integer
        Dim p_Visible As Boolean
        ' Holds the designer's four row positions in order. Each visible row takes the next slot
        ' and p_Index counts the rows placed so far. For example, if only the dimensionless and
        ' date formats are visible, they get p_Tops(0) and p_Tops(1), and the hidden X and Y rows
        ' leave no gap.
        Dim p_Tops(3) As Integer

        p_Index = 0
        p_Tops(0) = Me.LabelDimensionlessNumFormat.Top
        p_Tops(1) = Me.LabelDimXNumFormat.Top
        p_Tops(2) = Me.LabelDimYNumFormat.Top
        p_Tops(3) = Me.LabelNumFormatDates.Top

        ' The section heading, divider and automatic checkbox appear only when the formatter
        ' reports at least one visible format.
        p_Visible = Me.Graph.NumberFormatter.HasVisibleFormats
        Me.LabelNumberFormats.Visible = p_Visible
        Me.DividerNumberFormats.Visible = p_Visible
        Me.CheckAutoNumberFormats.Visible = p_Visible

        With Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticDimensionless)
            Me.LabelDimensionlessNumFormat.Visible = .Visible
            Me.NumFormatDimensionless.Visible = .Visible
            ' This replaces the caption that LocalizeComponent gave the label with the usage's own
            ' InterfaceName.
            Me.LabelDimensionlessNumFormat.Text = .InterfaceName
            Me.NumFormatDimensionless.OnlyUseCurrencyWhenCompatibleWithExcelNumberFormatAllowed = False
            If .Visible Then
                Me.LabelDimensionlessNumFormat.Top = p_Tops(p_Index)
                ' The editor sits 3 pixels above its label's top so the two line up on one row;
                ' the other rows use the same offset.
                Me.NumFormatDimensionless.Top = p_Tops(p_Index) - 3
                p_Index = p_Index + 1
            End If
        End With

        With Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticXDimensioned)
            Me.LabelDimXNumFormat.Visible = .Visible
            Me.NumFormatDimX.Visible = .Visible
            Me.LabelDimXNumFormat.Text = .InterfaceName
            ' The currency restriction is switched on only when this usage has a non-empty Excel
            ' cell format. The next line tells the editor whether the usage's category is
            ' ExcelCell.
            Me.NumFormatDimX.OnlyUseCurrencyWhenCompatibleWithExcelNumberFormatAllowed = Not (.ExcelCellNumberFormat = "")
            Me.NumFormatDimX.CurrentExcelCellHasExcelNumberFormat = (.Category = NumberFormatCategory.ExcelCell)
            If .Visible Then
                Me.LabelDimXNumFormat.Top = p_Tops(p_Index)
                Me.NumFormatDimX.Top = p_Tops(p_Index) - 3
                p_Index = p_Index + 1
            End If
        End With

        With Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticYDimensioned)
            Me.LabelDimYNumFormat.Visible = .Visible
            Me.NumFormatDimY.Visible = .Visible
            Me.LabelDimYNumFormat.Text = .InterfaceName
            Me.NumFormatDimY.OnlyUseCurrencyWhenCompatibleWithExcelNumberFormatAllowed = Not (.ExcelCellNumberFormat = "")
            Me.NumFormatDimY.CurrentExcelCellHasExcelNumberFormat = (.Category = NumberFormatCategory.ExcelCell)
            If .Visible Then
                Me.LabelDimYNumFormat.Top = p_Tops(p_Index)
                Me.NumFormatDimY.Top = p_Tops(p_Index) - 3
                p_Index = p_Index + 1
            End If
        End With

        With Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticDate)
            Me.LabelNumFormatDates.Visible = .Visible
            Me.LabelNumFormatDates.Text = .InterfaceName
            Me.ComboDateFormat.Visible = .Visible
            If .Visible Then
                Me.LabelNumFormatDates.Top = p_Tops(p_Index)
                Me.ComboDateFormat.Top = p_Tops(p_Index) - 3
                p_Index = p_Index + 1
            End If

            ' Items are added in a fixed order that must match the indices 0 to 3 mapped by
            ' ComboDateFormat_Value, so reordering them changes which format string is stored.
            With Me.ComboDateFormat.Items
                .Clear()
                .Add(Me.Graph.GetString("OptionsDialog_OtherTab_ComboList_ComboDateFormat_General"))
                .Add(Me.Graph.GetString("OptionsDialog_OtherTab_ComboList_ComboDateFormat_Date"))
                .Add(Me.Graph.GetString("OptionsDialog_OtherTab_ComboList_ComboDateFormat_DateTimeMinutes"))
                .Add(Me.Graph.GetString("OptionsDialog_OtherTab_ComboList_ComboDateFormat_DateTimeSeconds"))
            End With
        End With

        ' Each editor receives the graph once layout and its Excel-related flags have been set.
        Me.NumFormatDimensionless.SetGraphContext(Me.Graph)
        Me.NumFormatDimX.SetGraphContext(Me.Graph)
        Me.NumFormatDimY.SetGraphContext(Me.Graph)
    End Sub

    '   + Control layout
    Private Sub LocalizeComponent()
        Me.AssignControlText(LabelPlotAreaColor)
        Me.AssignControlText(LabelBackgroundColor)
        Me.AssignControlText(LabelForegroundColor)
        Me.AssignControlText(LabelBasicColorScheme)
        Me.AssignControlText(CheckAutoColors)

        Me.AssignControlText(LabelDimensionlessNumFormat)
        Me.AssignControlText(LabelDimYNumFormat)
        Me.AssignControlText(LabelDimXNumFormat)
        Me.AssignControlText(CheckAutoNumberFormats)

        Me.AssignControlText(LabelNumberFormats)
    End Sub

    Private Sub AssignControlText(ByVal p_Control As Control)
        ' The resource key is the fixed prefix plus the control's Name, so renaming a control in
        ' the designer changes the string it looks up.
        p_Control.Text = Me.Graph.GetString("OptionsDialog_OtherTab_ControlCaption_" & p_Control.Name)
    End Sub

    '   + Form values
    Friend Overrides Sub PutValuesIntoControl()
        ' Handlers stay silent while the graph's values are loaded. The auto-colors box is checked
        ' only when the background, foreground and plot-area colors are all automatic, so any mix
        ' of the three shows it unchecked.
        Me.PreventRecursion = True

        ' No dependencies:
        Me.CheckAutoColors.Checked = Me.Graph.BackgroundColorIsAutomatic And _
                                     Me.Graph.ForegroundColorIsAutomatic And _
                                     Me.Graph.PlotArea.ColorIsAutomatic

        Me.ColorComboForeground.SelectedColor = Me.Graph.ForegroundColor
        Me.ColorComboBackground.SelectedColor = Me.Graph.BackgroundColor
        Me.ColorComboPlotArea.SelectedColor = Me.Graph.PlotArea.Color

        ' No dependencies:
        Me.CheckAutoNumberFormats.Checked = Me.Graph.NumberFormatter.Automatic

        Me.NumFormatDimX.FormattingString = Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticXDimensioned).FormattingString
        Me.NumFormatDimY.FormattingString = Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticYDimensioned).FormattingString
        Me.NumFormatDimensionless.FormattingString = Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticDimensionless).FormattingString

        ' The date formatting string is turned into a combo index by the property setter; a string
        ' it does not recognize selects General.
        Me.ComboDateFormat_Value = Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticDate).FormattingString

        Me.PreventRecursion = False
    End Sub

    Friend Overrides Sub GetValuesFromControl()
        ' With automatic colors checked, the combo selections are discarded and all three colors
        ' are set to Color.Empty.
        If Me.CheckAutoColors.Checked Then
            Me.Graph.ForegroundColor = Color.Empty
            Me.Graph.BackgroundColor = Color.Empty
            Me.Graph.PlotArea.Color = Color.Empty
        Else
            Me.Graph.ForegroundColor = Me.ColorComboForeground.SelectedColor
            Me.Graph.BackgroundColor = Me.ColorComboBackground.SelectedColor
            Me.Graph.PlotArea.Color = Me.ColorComboPlotArea.SelectedColor
        End If

        ' With automatic formats checked, the stored formatting strings are left as they were; the
        ' four editor values are written only when the box is cleared.
        If Me.CheckAutoNumberFormats.Checked Then
            Me.Graph.NumberFormatter.Automatic = True
        Else
            Me.Graph.NumberFormatter.Automatic = False
            Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticXDimensioned).FormattingString = NumFormatDimX.FormattingString
            Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticYDimensioned).FormattingString = NumFormatDimY.FormattingString
            Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticDimensionless).FormattingString = NumFormatDimensionless.FormattingString

            ' Reading the property throws EnumerationException if the date combo has no selection.
            Me.Graph.NumberFormatter.Item(NumberFormatUsage.StatisticDate).FormattingString = Me.ComboDateFormat_Value
        End If
    End Sub

    '   + Control state updates
    Private Sub StateChangeEvent(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles CheckAutoColors.CheckedChanged, CheckAutoNumberFormats.CheckedChanged
        If Me.PreventRecursion Then Exit Sub
        ' Either checkbox toggling re-runs the full enable and disable pass.
        Me.ConfigureControl()
    End Sub
    Private Sub ColorStateChangeEvent(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ColorComboPlotArea.SelectedColorChanged, ColorComboBackground.SelectedColorChanged, ColorComboForeground.SelectedColorChanged
        If Me.PreventRecursion Then Exit Sub

        ' Dialog may be Nothing. When present, it receives all three current selections, not just
        ' the combo that changed, and is then told to reconfigure.
        If Not Me.Dialog Is Nothing Then
            With Me.Dialog
                .GraphForegroundColor = ColorComboForeground.SelectedColor
                .GraphBackgroundColor = ColorComboBackground.SelectedColor
                .GraphPlotAreaColor = ColorComboPlotArea.SelectedColor
            End With
            Me.Dialog.ConfigureDialog()
        End If
    End Sub

    Public Overrides Sub ConfigureControl()
        Dim p_Enable As Boolean

        'Automatic Colors Checkbox
        p_Enable = Not Me.CheckAutoColors.Checked

        Me.LabelBackgroundColor.Enabled = p_Enable
        Me.ColorComboBackground.Enabled = p_Enable

        Me.LabelForegroundColor.Enabled = p_Enable
        Me.ColorComboForeground.Enabled = p_Enable

        Me.LabelPlotAreaColor.Enabled = p_Enable
        Me.ColorComboPlotArea.Enabled = p_Enable

        If Not Me.Dialog Is Nothing Then
            With Me.Dialog
                .GraphForegroundColor = ColorComboForeground.SelectedColor
                .GraphBackgroundColor = ColorComboBackground.SelectedColor
                .GraphPlotAreaColor = ColorComboPlotArea.SelectedColor
            End With
        End If


        'Automatic Number Formats Checkbox
        p_Enable = Not Me.CheckAutoNumberFormats.Checked

        Me.LabelDimensionlessNumFormat.Enabled = p_Enable
        Me.NumFormatDimensionless.Enabled = p_Enable

        ' Not binds tighter than And, so the X row is enabled only when automatic formats is off
        ' and the X axis is not date scaled. For example, with automatic off and DateScaling True,
        ' the result is True And False, which gives False. The Y row follows the same rule with
        ' the Y axis.
        p_Enable = Not Me.CheckAutoNumberFormats.Checked And Not Me.Graph.XAxis.DateScaling
        Me.LabelDimXNumFormat.Enabled = p_Enable
        Me.NumFormatDimX.Enabled = p_Enable

        p_Enable = Not Me.CheckAutoNumberFormats.Checked And Not Me.Graph.YAxis.DateScaling
        Me.LabelDimYNumFormat.Enabled = p_Enable
        Me.NumFormatDimY.Enabled = p_Enable

        p_Enable = Not Me.CheckAutoNumberFormats.Checked
        Me.LabelNumFormatDates.Enabled = p_Enable
        Me.ComboDateFormat.Enabled = p_Enable

    End Sub

    ''' <summary>
    ''' Clicking a disabled color combo or numeric format editor clears the matching automatic
    ''' checkbox, if that box is enabled. The resulting CheckedChanged then runs ConfigureControl,
    ''' which enables the clicked control. The date combo is not handled here.
    ''' </summary>
    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As System.Windows.Forms.Control)
        If p_Control Is ColorComboForeground Or _
           p_Control Is ColorComboBackground Or _
           p_Control Is ColorComboPlotArea Then

            If Me.CheckAutoColors.Enabled Then
                Me.CheckAutoColors.Checked = False
            End If
        ElseIf p_Control Is NumFormatDimensionless Or _
               p_Control Is NumFormatDimX Or _
               p_Control Is NumFormatDimY Then

            If Me.CheckAutoNumberFormats.Enabled Then
                Me.CheckAutoNumberFormats.Checked = False
            End If
        End If
    End Sub

    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        ' Always returns False, whatever context object is passed.
        Return False
    End Function

    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            ' The key this page reports as its help context.
            Return "Other"
        End Get
    End Property


    ''' <summary>
    ''' Maps combo index 0 to 3 onto the date format strings "", "d", "g" and "G", in the order the
    ''' constructor adds the items.
    ''' </summary>
    Private Property ComboDateFormat_Value() As String
        Get
            Select Case Me.ComboDateFormat.SelectedIndex
                Case 0
                    Return ""

                Case 1
                    Return "d"

                Case 2
                    Return "g"

                Case 3
                    Return "G"

                Case Else
                    ' SelectedIndex is -1 when nothing is selected, which ends up here.
                    Throw New EnumerationException("ComboDateFormat")
            End Select
        End Get
        Set(ByVal Value As String)
            Dim p_Index As Integer

            Select Case Value
                Case ""
                    p_Index = 0

                Case "d"
                    p_Index = 1

                Case "g"
                    p_Index = 2

                Case "G"
                    p_Index = 3

                Case Else
                    ' Any other string, including Nothing, falls back to the General entry instead
                    ' of failing.
                    p_Index = 0
            End Select

            Me.ComboDateFormat.SelectedIndex = p_Index
        End Set
    End Property
End Class

End Namespace
