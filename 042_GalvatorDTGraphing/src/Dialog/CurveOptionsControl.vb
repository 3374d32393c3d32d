' Edits the formatting of a graph's curves on one options-dialog tab, working on copies rather
' than the live curves. PutValuesIntoControl builds one CurveInfo per listed curve. Picking a list
' entry saves the controls into the previous CurveInfo and loads the new one (DialogToCurveInfo,
' then CurveInfoToDialog). ConfigureControl then shows, hides and enables the controls to suit the
' selection. GetValuesFromControl writes every CurveInfo back to its curve or removes it. A shared
' PreventRecursion flag stops control events from re-entering this cycle while controls are filled
' in code.
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraBars.Docking2010
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing.Dialog

Namespace Dialog
Friend Class CurveOptionsControl
    Inherits OptionsControl

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Curves whose Index is below p_FirstCurveIndexToDisplay are left out of the list;
    ''' PutValuesIntoControl applies this filter.
    ''' </summary>
    Public Sub New(p_Curves As CurveCollection, Optional p_FirstCurveIndexToDisplay As Integer = 0)
        MyBase.New(p_Curves.Graph)

        m_FirstCurveIndexToDisplay = p_FirstCurveIndexToDisplay
        ' Keeps the change handlers from calling ConfigureControl while designer values are set,
        ' before m_CurveInfo exists; ConfigureControl reads m_CurveInfo.Length.
        PreventRecursion = True

        InitializeComponent()
        LocalizeControl()

        PreventRecursion = False

        '/ this is not very GUI, but it is easier this way
        LabelPointStyle.Location = LabelFillStyle.Location
        ' The point, line and fill style labels and combos share one position; ConfigureControl
        ' shows only the pair that fits the selected curve style.
        ComboBoxPointStyle.Location = FillStyleComboCurve.Location
        LabelLineStyle.Location = LabelFillStyle.Location
        LineStyleComboCurve.Location = FillStyleComboCurve.Location

        'Grab this for later reference
        m_OriginalCheckBoxCurveColorSemitransparentLocation = CheckBoxCurveColorSemitransparent.Location

        'Need to manually set the 'Remove' caption so that we don't show 'Automatic' on both buttons
        PalGroupCurves.CustomHeaderButtons.Item(0).Properties.UseCaption = False
        ' The first header button of the curves group removes the selected curve; it shows an
        ' image instead of a caption.
        PalGroupCurves.CustomHeaderButtons.Item(0).Properties.ImageOptions.SvgImage = SVGImages.GetButtonImage(SVGButtonImage.Bullet_Cross_23x23)

        With DXListBoxCurves
            .HorizontalScrollbar = False
            .Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
            .ShowToolTipForTrimmedText = DevExpress.Utils.DefaultBoolean.True
        End With

        'Start off hidden since we have not done IsAutomatic yet
        LabelInterpolation.Visible = False
        ' ConfigureControl shows the interpolation pair for SimResultCurve curves and the
        ' complementary pairs for TornadoMultiCurve curves.
        ComboBoxInterpolation.Visible = False
        LabelColorComplementary.Visible = False
        ColorComboComplementary.Visible = False
        LabelFillStyleComplementary.Visible = False
        FillStyleComboComplementary.Visible = False


    End Sub

    Private Sub LocalizeControl()

        AssignControlText(LabelFillStyle)
        AssignControlText(LabelLineStyle)
        AssignControlText(LabelColor)
        AssignControlText(LabelCurveStyle)
        AssignControlText(CheckBoxCurveColorSemitransparent)
        AssignControlText(LabelPointStyle)
        AssignControlText(PalGroupCurves)
        AssignControlText(PalGroupFormatting)
        AssignControlText(LabelInterpolation)

        ' The formatting group's first header button is the "automatic formatting" toggle; when it
        ' is checked, the formatting controls are disabled and the curve keeps automatic
        ' formatting.
        PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Caption = Graph.AppContext.CommonString(CommonString.MenuAuto, Nothing, Nothing, Nothing)

        'Interpolation combo, build it
        With ComboBoxInterpolation.Properties.Items
            .Clear()
            ' The item order here gives the index that CurveInfoToDialog and DialogToCurveInfo
            ' convert to and from HistogramInterpolationMethod, so it must match that enum's
            ' values.
            .Add(Graph.GetString("OptionsDialog_CurvesTab_ComboList_ComboBoxInterpolation_None"))
            .Add(Graph.GetString("OptionsDialog_CurvesTab_ComboList_ComboBoxInterpolation_Midpoints"))
            .Add(Graph.GetString("OptionsDialog_CurvesTab_ComboList_ComboBoxInterpolation_SplineFit"))
        End With
        'Color label for Complementary
        If TypeOf Graph Is TornadoBaseGraph Then
            With CType(Graph, TornadoBaseGraph)
                LabelColorComplementary.Text = LabelColor.Text
                LabelFillStyleComplementary.Text = LabelFillStyle.Text

                ' When tornado bars are split, each color or fill label gets the matching legend
                ' label in parentheses. For example, a legend Label of "Low" adds " (Low)" to
                ' LabelColor; an empty label adds nothing.
                If _
                    .BarSplittingAllowed And .BarSplittingEnabled Then
                    With CType(Graph.Legend, TornadoLegend)
                        Dim la As String = If(String.IsNullOrEmpty(.Label), "", String.Format(" ({0})", .Label))
                        Dim lc As String = If(String.IsNullOrEmpty(.ComplementaryLabel), "", String.Format(" ({0})", .ComplementaryLabel))
                        LabelColor.Text &= la
                        LabelFillStyle.Text &= la
                        LabelColorComplementary.Text &= lc
                        LabelFillStyleComplementary.Text &= lc
                    End With
                End If
            End With
        End If
    End Sub

    Private Sub AssignControlText(p_Control As Control)

        ' Builds the resource key from the control name, with PalGroup turned into Label. For
        ' example, PalGroupCurves looks up "OptionsDialog_CurvesTab_ControlCaption_LabelCurves".
        p_Control.Text = Graph.GetString("OptionsDialog_CurvesTab_ControlCaption_" & p_Control.Name.Replace("PalGroup", "Label"))

    End Sub

    Friend Overrides Sub PutValuesIntoControl()

        'Fill m_CurveInfo from the actual SimResults
        PreventRecursion = True

        ' Sizes the array for every curve, fills only curves that have a DataSource and an Index
        ' at or past the first index to show, and then trims it. Example: five curves, first index
        ' 2, and curve 3 without data gives curves 2 and 4, so i ends at 2.
        ReDim m_CurveInfo(Graph.Curves.Count - 1)

        Dim i As Integer

        Dim lCurve As GraphCurve
        For Each lCurve In Graph.Curves
            If lCurve.DataSource IsNot Nothing And lCurve.Index >= m_FirstCurveIndexToDisplay Then
                m_CurveInfo(i) = New CurveInfo(lCurve)
                i += 1
            End If
        Next

        ' When no curve qualifies, i is 0 and this makes a zero-length array rather than Nothing,
        ' so later Length checks and loops still work.
        ReDim Preserve m_CurveInfo(i - 1)

        ListBoxCurves_FillList()

        ' Clears the selection so that setting SelectedIndex below does not save control values
        ' into a stale entry.
        m_SelectedCurveInfo = Nothing

        If i > 0 Then
            DXListBoxCurves.SelectedIndex = 0
            CurveInfoToDialog(m_CurveInfo(0))
        Else
            'Make the dialog act like SelectedIndex went from 0 to -1
            'so the rest of the form gets the proper default values.
            DXListBoxCurves.SelectedIndex = -1
            ' With no curves, the list holds only a placeholder string; passing Nothing resets the
            ' formatting controls to blank defaults.
            CurveInfoToDialog(Nothing)
        End If

        PreventRecursion = False

    End Sub

    Friend Overrides Sub GetValuesFromControl()

        ' Saves pending edits of the shown curve first, because they only reach its CurveInfo when
        ' the selection changes.
        If m_SelectedCurveInfo IsNot Nothing Then DialogToCurveInfo(m_SelectedCurveInfo)

        ' Works from last to first so that removing a curve at its Index changes no position in
        ' the collection for curves not yet processed.
        For i As Integer = m_CurveInfo.Length - 1 To 0 Step -1
            m_CurveInfo(i).UpdateCurve()
        Next

    End Sub

    Private Sub StateChangeEvent(sender As Object, e As EventArgs) _
 Handles ColorComboCurve.ColorChanged, CheckBoxCurveColorSemitransparent.CheckedChanged, ColorComboComplementary.ColorChanged
        ' Any of these changes can alter which controls show and the colors the fill previews use.
        If PreventRecursion = False Then ConfigureControl()
    End Sub

    Private Sub LabelFormatting_CustomButtonChecked(sender As Object, e As BaseButtonEventArgs) Handles _
       PalGroupFormatting.CustomButtonChecked, PalGroupFormatting.CustomButtonUnchecked

        If PreventRecursion = False Then ConfigureControl()

    End Sub

    ''' <summary>
    ''' Recomputes the visibility and enabled state of every control from the current selection,
    ''' curve style and automatic toggle; it does not write values back to any CurveInfo.
    ''' </summary>
    Public Overrides Sub ConfigureControl()

        ' The list is disabled when only the "no curves" placeholder is shown, so that string
        ' cannot become the selection.
        DXListBoxCurves.Enabled = m_CurveInfo.Length > 0
        PalGroupCurves.CustomHeaderButtons.Item(0).Properties.Enabled = (DXListBoxCurves.SelectedIndex >= 0) AndAlso (ListBoxCurves_SelectedCurveInfo().UserRemovable)

        'determine whether any of the curves is removable
        Dim bAnyRemovable As Boolean = False
        For Each ci As CurveInfo In m_CurveInfo
            If ci.UserRemovable = True Then
                bAnyRemovable = True
                Exit For
            End If
        Next
        ' The remove button is hidden unless at least one listed curve can be removed, and enabled
        ' only while a removable curve is selected.
        PalGroupCurves.CustomHeaderButtons.Item(0).Properties.Visible = bAnyRemovable

        Dim bEnabled As Boolean
        Dim dStyle As DrawingStyle
        bEnabled = m_SelectedCurveInfo IsNot Nothing

        LabelDescription.Enabled = bEnabled

        bEnabled = (m_SelectedCurveInfo IsNot Nothing) And (PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked = False)

        LabelColor.Enabled = bEnabled
        ColorComboCurve.Enabled = bEnabled
        CheckBoxCurveColorSemitransparent.Enabled = bEnabled
        LabelCurveStyle.Enabled = bEnabled
        ComboBoxCurveStyle.Enabled = bEnabled
        LabelPointStyle.Enabled = bEnabled
        ComboBoxPointStyle.Enabled = bEnabled
        LabelLineStyle.Enabled = bEnabled
        LineStyleComboCurve.Enabled = bEnabled
        LabelFillStyle.Enabled = bEnabled
        FillStyleComboCurve.Enabled = bEnabled

        LabelColorComplementary.Enabled = bEnabled
        LabelFillStyleComplementary.Enabled = bEnabled
        ColorComboComplementary.Enabled = bEnabled
        FillStyleComboComplementary.Enabled = bEnabled

        ' A curve style of None (no selection) hides the point, line and fill pairs alike.
        dStyle = ComboBoxCurveStyle_GetSelection()

        LabelPointStyle.Visible = (dStyle = DrawingStyle.Points)
        ComboBoxPointStyle.Visible = (dStyle = DrawingStyle.Points)

        LabelLineStyle.Visible = (dStyle = DrawingStyle.Line)
        LineStyleComboCurve.Visible = (dStyle = DrawingStyle.Line)

        LabelFillStyle.Visible = (dStyle = DrawingStyle.Bars Or dStyle = DrawingStyle.Solid)
        FillStyleComboCurve.Visible = (dStyle = DrawingStyle.Bars Or dStyle = DrawingStyle.Solid)

        ColorComboCurve.SemitransparentDisplay = CheckBoxCurveColorSemitransparent.Checked
        ColorComboComplementary.SemitransparentDisplay = CheckBoxCurveColorSemitransparent.Checked

        ' Gives the fill-style previews the current curve color and the dialog's graph colors, so
        ' their samples match what will be drawn.
        With FillStyleComboCurve
            .CurveColor = ColorComboCurve.Color
            .FadeColor = Dialog.GraphForegroundColor
            .BackgroundColor = Dialog.GraphPlotAreaColor
            .Refresh()
        End With
        With FillStyleComboComplementary
            .CurveColor = ColorComboComplementary.Color
            .FadeColor = Dialog.GraphForegroundColor
            .BackgroundColor = Dialog.GraphPlotAreaColor
            .Refresh()
        End With
        Dim CB As GraphCurve
        If DXListBoxCurves.SelectedIndex >= 0 Then
            CB = ListBoxCurves_SelectedCurveInfo().SourceCurve
            ' The color combo's default is the curve's automatic color.
            ColorComboCurve.DefaultColor = CB.AutomaticColor
            If TypeOf CB Is SimResultCurve Then
                LabelInterpolation.Visible = True
                ComboBoxInterpolation.Visible = True
                bEnabled = InterpolationOptionShouldBeEnabled()
                LabelInterpolation.Enabled = bEnabled
                ComboBoxInterpolation.Enabled = bEnabled
                'and in case it's hidden, move it back
                'so that the values aren't confusing
                CheckBoxCurveColorSemitransparent.Location = CheckBoxCurveColorSemitransparent.Location
            ElseIf TypeOf CB Is TornadoMultiCurve Then
                With CType(Graph, TornadoBaseGraph)
                    Dim lTornadoCurve As TornadoMultiCurve = CType(CB, TornadoMultiCurve)

                    ' The complementary color and fill controls only show while the tornado graph
                    ' splits its bars.
                    LabelColorComplementary.Visible = .BarSplittingEnabled
                    ColorComboComplementary.Visible = .BarSplittingEnabled

                    LabelFillStyleComplementary.Visible = .BarSplittingEnabled
                    FillStyleComboComplementary.Visible = .BarSplittingEnabled

                    'for tornado bar series, don't have curvestyle shown
                    LabelCurveStyle.Visible = False
                    ComboBoxCurveStyle.Visible = False
                    ColorComboComplementary.DefaultColor = lTornadoCurve.AutomaticComplementaryColor
                End With
            End If
        End If

    End Sub

    ''' <summary>
    ''' Needs a selected list entry once the first checks pass, since it reads that entry's source
    ''' curve. It also requires the graph to be a DistributionGraph whenever that curve is a
    ''' SimResultCurve.
    ''' </summary>
    Private Function InterpolationOptionShouldBeEnabled() As Boolean
        'if True you can look at the curve currently selected in the listbox for direction

        If m_CurveInfo.Length = 0 Then
            Return False

            'Formatting is automatic
        ElseIf PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked Then
            Return False

            'Drawing style is not good
        ElseIf Not (ComboBoxCurveStyle_GetSelection() = DrawingStyle.Line Or ComboBoxCurveStyle_GetSelection() = DrawingStyle.Solid) Then
            Return False

            'Curve is not SimResultCurve
        ElseIf Not TypeOf ListBoxCurves_SelectedCurveInfo().SourceCurve Is SimResultCurve Then
            Return False

            'Display format is not good
        Else
            Dim dg As DistributionGraph = DirectCast(Graph, DistributionGraph)
            Dim ddf As DistributionDisplayFormat = Dialog.DistributionDisplayFormat
            ' An Automatic display format is resolved through the graph before it is tested.
            If ddf = DistributionDisplayFormat.Automatic Then ddf = dg.ResolveAutomaticDistributionDisplayFormat()
            ' Only probability density and relative frequency formats enable interpolation.
            If Not (ddf = DistributionDisplayFormat.ProbabilityDensity Or ddf = DistributionDisplayFormat.RelativeFrequency) Then
                Return False
            Else
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Clicking a disabled formatting control unchecks the automatic toggle, provided the toggle
    ''' itself is enabled. The unchecked event then runs ConfigureControl, which enables the
    ''' controls.
    ''' </summary>
    Friend Overrides Sub DisabledControlClicked(p_Control As Control)

        'if user clicks one of the formatting controls, set 'automatic' to False
        If (p_Control Is ColorComboCurve Or p_Control Is ComboBoxCurveStyle Or p_Control Is FillStyleComboCurve Or
            p_Control Is CheckBoxCurveColorSemitransparent Or p_Control Is ComboBoxPointStyle Or p_Control Is LineStyleComboCurve Or
            p_Control Is ComboBoxInterpolation) _
           Then
            If PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Enabled Then PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the context belongs to this tab. That happens when it is this graph's
    ''' curve collection, or one of its curves, which is then selected in the list.
    ''' </summary>
    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        If contextObject Is Graph.Curves Then
            Dialog.TabControlMain.SelectedTabPage = TabPage
            Return True
        ElseIf TypeOf contextObject Is GraphCurve Then
            Dim lGC As GraphCurve = DirectCast(contextObject, GraphCurve)
            If lGC.Curves Is Graph.Curves Then
                Dialog.TabControlMain.SelectedTabPage = TabPage
                For i As Integer = 0 To DXListBoxCurves.Items.Count - 1
                    ' TryCast skips the "no curves" placeholder string, which is not a CurveInfo.
                    Dim lci As CurveInfo = TryCast(DXListBoxCurves.Items(i), CurveInfo)
                    If lci IsNot Nothing AndAlso lci.SourceCurve Is lGC Then
                        ' Setting the index raises SelectedIndexChanged, which saves the previous
                        ' curve's edits and loads this one.
                        DXListBoxCurves.SelectedIndex = i
                        Exit For
                    End If
                Next
                Return True
            End If
        End If
        Return False
    End Function

    Public Overrides ReadOnly Property HelpContextString As String
        Get
            Return "Curves"
        End Get
    End Property

    ''' <summary>
    ''' Loads one CurveInfo, or blank defaults for Nothing, into the controls with change events
    ''' suppressed. It records ci as the entry that later edits belong to and runs ConfigureControl
    ''' once at the end.
    ''' </summary>
    Private Sub CurveInfoToDialog(ByVal ci As CurveInfo)

        PreventRecursion = True
        Try
            If ci Is Nothing Then
                LabelDescription.Text = ""
                PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked = True
                CheckBoxCurveColorSemitransparent.Checked = False
                ComboBoxCurveStyle_FillList(Nothing)
                ComboBoxCurveStyle.SelectedIndex = -1
                ComboBoxPointStyle.SelectedIndex = -1
                LineStyleComboCurve.SelectedIndex = -1
                FillStyleComboCurve.SelectedIndex = -1
                FillStyleComboComplementary.SelectedIndex = -1
                ColorComboCurve.Color = Color.Empty
                ColorComboComplementary.Color = Color.Empty
            Else
                LabelDescription.Text = ci.Description
                PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked = ci.FormattingIsAutomatic
                ' An alpha of exactly 195 marks a semitransparent color. The combos show it opaque
                ' with the checkbox checked. Any other alpha, such as 128, leaves the box
                ' unchecked, and DialogToCurveInfo saves it back as 255.
                If ci.Color.A = 195 Then
                    CheckBoxCurveColorSemitransparent.Checked = True
                    ColorComboCurve.SemitransparentDisplay = True
                    ColorComboComplementary.SemitransparentDisplay = True
                    ColorComboCurve.Color = Color.FromArgb(255, ci.Color)
                    ColorComboComplementary.Color = Color.FromArgb(255, ci.ComplementaryColor)
                Else
                    CheckBoxCurveColorSemitransparent.Checked = False
                    ColorComboCurve.SemitransparentDisplay = False
                    ColorComboComplementary.SemitransparentDisplay = False
                    ColorComboCurve.Color = ci.Color
                    ColorComboComplementary.Color = ci.ComplementaryColor
                End If
                ' The style list must be rebuilt for this curve before the selection is set,
                ' because the mapping array is rebuilt along with it.
                ComboBoxCurveStyle_FillList(ci.SourceCurve)
                ComboBoxCurveStyle_SetSelection(ci.DrawingStyle)
                ComboBoxPointStyle.SelectedItem = ci.PointStyle
                LineStyleComboCurve.SelectedStyle = ci.LineStyle
                LineStyleComboCurve.SelectedWidth = ci.LineWidth
                ComboBoxInterpolation.SelectedIndex = CInt(ci.HistogramInterpolation)
                FillStyleComboCurve.SetState(ci.FillStyle, ci.HatchStyle)
                FillStyleComboComplementary.SetState(ci.ComplementaryFillStyle, ci.ComplementaryHatchStyle)
            End If
        Finally
            ' Runs in Finally so that the selection and the flag are restored even if loading a
            ' value throws.
            m_SelectedCurveInfo = ci
            PreventRecursion = False
        End Try

        ConfigureControl()

    End Sub

    Private Sub DialogToCurveInfo(ByRef ci As CurveInfo)

        ' Copies every control value into ci, even when formatting is automatic; UpdateCurve skips
        ' the formatting values in that case.
        ci.FormattingIsAutomatic = PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked
        If CheckBoxCurveColorSemitransparent.Checked Then
            ' A checked semitransparent box stores alpha 195 and an unchecked box stores 255;
            ' these are the values CurveInfoToDialog tests for.
            ci.Color = Color.FromArgb(195, ColorComboCurve.Color)
            ci.ComplementaryColor = Color.FromArgb(195, ColorComboComplementary.Color)
        Else
            ci.Color = Color.FromArgb(255, ColorComboCurve.Color)
            ci.ComplementaryColor = Color.FromArgb(255, ColorComboComplementary.Color)
        End If
        ci.DrawingStyle = ComboBoxCurveStyle_GetSelection()
        ci.PointStyle = CType(ComboBoxPointStyle.SelectedItem, PointStyle)
        ci.LineStyle = LineStyleComboCurve.SelectedStyle
        ci.LineWidth = LineStyleComboCurve.SelectedWidth
        ci.HistogramInterpolation = CType(ComboBoxInterpolation.SelectedIndex, HistogramInterpolationMethod)
        FillStyleComboCurve.GetState(ci.FillStyle, ci.HatchStyle)
        FillStyleComboComplementary.GetState(ci.ComplementaryFillStyle, ci.ComplementaryHatchStyle)

    End Sub

    ''' <summary>
    ''' Working copies of the listed curves, in collection order; curves change only when
    ''' GetValuesFromControl calls UpdateCurve.
    ''' </summary>
    Private m_CurveInfo() As CurveInfo
    ''' <summary>
    ''' The entry whose values are currently in the controls; Nothing means there is nothing to save
    ''' when the selection changes.
    ''' </summary>
    Private m_SelectedCurveInfo As CurveInfo
    ''' <summary>
    ''' Holds the DrawingStyle of each curve-style combo item at the same position.
    ''' </summary>
    Private m_DrawingStyleMapping() As DrawingStyle
    Private m_OriginalCheckBoxCurveColorSemitransparentLocation As System.Drawing.Point
    Private m_FirstCurveIndexToDisplay As Integer
    Private m_TornadoShadingOptionAllowed As Boolean

    ''' <summary>
    ''' Holds one curve's editable settings, detached from the curve until UpdateCurve writes them
    ''' back.
    ''' </summary>
    Private Class CurveInfo

        Public Sub New(ByVal p_SourceCurve As GraphCurve)
            SourceCurve = p_SourceCurve
            'Find _Description replacing "\r\n" with " - "
            Description = p_SourceCurve.Description.Replace(vbCrLf, " - ")
            UserRemovable = p_SourceCurve.UserRemovable

            FormattingIsAutomatic = p_SourceCurve.FormattingIsAutomatic
            Color = p_SourceCurve.Color
            DrawingStyle = p_SourceCurve.PreferredDrawingStyle
            ' Falls back to the curve's actual style when the preferred one is unsupported, so the
            ' style combo can select it.
            If Not p_SourceCurve.SupportsDrawingStyle(DrawingStyle) Then
                DrawingStyle = p_SourceCurve.ActualDrawingStyle
            End If
            PointStyle = p_SourceCurve.PointStyle
            LineStyle = p_SourceCurve.LineStyle
            LineWidth = p_SourceCurve.LineWidth
            FillStyle = p_SourceCurve.FillStyle
            HatchStyle = p_SourceCurve.HatchStyle
            If TypeOf p_SourceCurve Is SimResultCurve Then
                HistogramInterpolation = DirectCast(p_SourceCurve, SimResultCurve).HistogramInterpolation
            ElseIf TypeOf p_SourceCurve Is TornadoMultiCurve Then
                With DirectCast(p_SourceCurve, TornadoMultiCurve)
                    ComplementaryColor = .ComplementaryColor
                    ComplementaryFillStyle = .ComplementaryFillStyle
                    ComplementaryHatchStyle = .ComplementaryHatchStyle
                End With
            Else
                HistogramInterpolation = HistogramInterpolationMethod.None
            End If

            HasBeenRemoved = False

        End Sub

        ''' <summary>
        ''' Removes the curve when the user marked it removed. Otherwise it writes the automatic
        ''' flag, and writes the formatting values only when formatting is not automatic, so
        ''' automatic curves keep their current values.
        ''' </summary>
        Public Sub UpdateCurve()

            If HasBeenRemoved Then
                SourceCurve.Curves.RemoveAt(SourceCurve.Index)
            Else
                SourceCurve.FormattingIsAutomatic = FormattingIsAutomatic
                If Not SourceCurve.FormattingIsAutomatic Then
                    SourceCurve.Color = Color
                    SourceCurve.PreferredDrawingStyle = DrawingStyle
                    SourceCurve.PointStyle = PointStyle
                    SourceCurve.LineStyle = LineStyle
                    SourceCurve.LineWidth = LineWidth
                    SourceCurve.FillStyle = FillStyle
                    SourceCurve.HatchStyle = HatchStyle
                    If TypeOf SourceCurve Is SimResultCurve Then
                        DirectCast(SourceCurve, SimResultCurve).HistogramInterpolation = HistogramInterpolation
                    ElseIf TypeOf SourceCurve Is TornadoMultiCurve Then
                        With DirectCast(SourceCurve, TornadoMultiCurve)
                            ' Telemetry is recorded only when the complementary color actually
                            ' changes.
                            If .ComplementaryColor <> ComplementaryColor Then
                                SourceCurve.Graph.AppContext?.Telemetry?.RecordEvent_GraphingOptionsWindow_ComplementaryColor()
                            End If
                            .ComplementaryColor = ComplementaryColor
                            .ComplementaryFillStyle = ComplementaryFillStyle
                            .ComplementaryHatchStyle = ComplementaryHatchStyle
                        End With
                    End If
                End If
            End If

        End Sub

        Public Overrides Function ToString() As String
            ' The list box shows this text for each entry.
            Return Description
        End Function

        Public SourceCurve As GraphCurve
        Public Description As String
        Public UserRemovable As Boolean
        Public HasBeenRemoved As Boolean
        Public FormattingIsAutomatic As Boolean
        Public Color As Color
        Public DrawingStyle As DrawingStyle
        Public PointStyle As PointStyle
        Public LineStyle As LineStyle
        Public LineWidth As LineWidth
        Public FillStyle As FillStyle
        Public HatchStyle As HatchStyle
        Public HistogramInterpolation As HistogramInterpolationMethod
        Public ComplementaryColor As Color
        Public ComplementaryFillStyle As FillStyle
        Public ComplementaryHatchStyle As HatchStyle

    End Class

#Region "ListBoxCurves"

    Private Sub ListBoxCurves_FillList()

        Dim i As Integer
        Dim ci As CurveInfo

        With DXListBoxCurves

            .Items.Clear()
            If m_CurveInfo.Length = 0 Then
                ' An empty list gets a placeholder string instead of CurveInfo entries.
                .Items.Add(Graph.GetString("OptionsDialog_NoCurvesText"))
            Else
                For i = 0 To m_CurveInfo.Length - 1
                    ci = m_CurveInfo(i)
                    .Items.Add(ci)
                Next
            End If

        End With

        DXListBoxCurves.SelectedIndex = -1
        m_SelectedCurveInfo = Nothing

    End Sub

    Private Function ListBoxCurves_SelectedCurveInfo() As CurveInfo

        If DXListBoxCurves.SelectedIndex = -1 Then
            ListBoxCurves_SelectedCurveInfo = Nothing
        Else
            ' Throws if the selected item is the placeholder string; ConfigureControl keeps the
            ' list disabled in that case.
            ListBoxCurves_SelectedCurveInfo = DirectCast(DXListBoxCurves.SelectedItem, CurveInfo)
        End If

    End Function

    Private Sub ListBoxCurves_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXListBoxCurves.SelectedIndexChanged

        If Not PreventRecursion Then

            Dim lCurveInfoToDisplay As CurveInfo

            ' Saves edits into the previous entry before loading the new one; reversing this order
            ' would lose the user's changes.
            If m_SelectedCurveInfo IsNot Nothing Then DialogToCurveInfo(m_SelectedCurveInfo)

            lCurveInfoToDisplay = ListBoxCurves_SelectedCurveInfo()

            CurveInfoToDialog(lCurveInfoToDisplay)

            m_SelectedCurveInfo = lCurveInfoToDisplay
        End If

    End Sub

    ''' <summary>
    ''' Only marks the entry removed; the curve is removed from the graph in GetValuesFromControl.
    ''' </summary>
    Private Sub LabelCurves_CustomButtonClick(ByVal sender As Object, ByVal e As BaseButtonEventArgs) _
       Handles PalGroupCurves.CustomButtonClick
        Dim lCurveId As Integer = DXListBoxCurves.SelectedIndex
        Dim lci As CurveInfo = ListBoxCurves_SelectedCurveInfo()
        If lci Is Nothing Then Exit Sub

        If lci.UserRemovable Then
            lci.HasBeenRemoved = True
            PreventRecursion = True
            DXListBoxCurves.Items.RemoveAt(lCurveId)
            PreventRecursion = False
            ' Clearing the selection first keeps the new SelectedIndex from saving control values
            ' into the removed entry.
            m_SelectedCurveInfo = Nothing

            ' Selects the entry now at the same position, or the last one. Example: removing index
            ' 4 of five leaves four items and selects index 3; removing the only item selects -1.
            If lCurveId < DXListBoxCurves.Items.Count - 1 Then
                DXListBoxCurves.SelectedIndex = lCurveId
            Else
                DXListBoxCurves.SelectedIndex = DXListBoxCurves.Items.Count - 1
            End If

            Dialog.OnCurveDeleted(lCurveId)
        End If

    End Sub

#End Region

#Region "ComboBoxCurveStyle"

    ''' <summary>
    ''' Lists only the styles the curve supports, in the order Points, Line, Bars, Solid; Nothing
    ''' leaves the list empty.
    ''' </summary>
    Private Sub ComboBoxCurveStyle_FillList(ByVal whichCurve As GraphCurve)

        ComboBoxCurveStyle.Properties.Items.Clear()
        If Not IsNothing(whichCurve) Then
            If whichCurve.SupportsDrawingStyle(DrawingStyle.Points) Then _
               ComboBoxCurveStyle_FillList_AddOneItem(DrawingStyle.Points, "CurveStyleText_Points")
            If whichCurve.SupportsDrawingStyle(DrawingStyle.Line) Then _
               ComboBoxCurveStyle_FillList_AddOneItem(DrawingStyle.Line, "CurveStyleText_Line")
            If whichCurve.SupportsDrawingStyle(DrawingStyle.Bars) Then _
               ComboBoxCurveStyle_FillList_AddOneItem(DrawingStyle.Bars, "CurveStyleText_Bars")
            If whichCurve.SupportsDrawingStyle(DrawingStyle.Solid) Then _
               ComboBoxCurveStyle_FillList_AddOneItem(DrawingStyle.Solid, "CurveStyleText_Solid")
        End If

    End Sub

    Private Sub ComboBoxCurveStyle_FillList_AddOneItem(ByVal whichDrawingStyle As DrawingStyle, ByVal resourceString As String)

        ComboBoxCurveStyle.Properties.Items.Add(Graph.GetString(resourceString))
        ' Grows the mapping with each item, so that item i maps to m_DrawingStyleMapping(i).
        ' Example: a curve supporting Line and Solid gets items 0 and 1 mapped to Line and Solid.
        ReDim Preserve m_DrawingStyleMapping(ComboBoxCurveStyle.Properties.Items.Count - 1)
        m_DrawingStyleMapping(ComboBoxCurveStyle.Properties.Items.Count - 1) = whichDrawingStyle

    End Sub

    Private Sub ComboBoxCurveStyle_SetSelection(ByVal theStyle As DrawingStyle)

        Dim i As Integer

        For i = 0 To m_DrawingStyleMapping.Length - 1
            If theStyle = m_DrawingStyleMapping(i) Then
                ComboBoxCurveStyle.SelectedIndex = i
                Exit Sub
            End If
        Next i

        ' A style that is not in the list leaves no selection, which
        ' ComboBoxCurveStyle_GetSelection reports as None.
        ComboBoxCurveStyle.SelectedIndex = -1

    End Sub

    Private Function ComboBoxCurveStyle_GetSelection() As DrawingStyle

        If ComboBoxCurveStyle.SelectedIndex = -1 Then
            ComboBoxCurveStyle_GetSelection = DrawingStyle.None
        Else
            ComboBoxCurveStyle_GetSelection = m_DrawingStyleMapping(ComboBoxCurveStyle.SelectedIndex)
        End If

    End Function

    Private Sub ComboBoxCurveStyle_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
 Handles ComboBoxCurveStyle.SelectedIndexChanged
        ' A new style changes which sub-style controls are shown and whether interpolation is
        ' enabled.
        If PreventRecursion = False Then ConfigureControl()
    End Sub

#End Region

End Class
End Namespace
