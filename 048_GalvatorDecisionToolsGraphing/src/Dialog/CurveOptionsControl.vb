' Lets the user edit the formatting of a graph's data curves, and remove curves, on one tab of an
' options dialog. PutValuesIntoControl copies each listed curve into a private CurveInfo working
' copy and fills ListBoxCurves with those copies. When the selection changes, the dialog is
' written back into the previously shown copy (DialogToCurveInfo) and the new copy is loaded
' (CurveInfoToDialog). This control writes to the real curves only from GetValuesFromControl,
' which saves the shown copy and then applies every copy. PreventRecursion is raised around
' programmatic control changes so the event handlers neither save nor reconfigure halfway through
' a load, and ConfigureControl derives which controls are enabled and visible.
Namespace Dialog

Friend Class CurveOptionsControl
    Inherits OptionsControl

    ''' <summary>
    ''' Designer constructor: it skips the graph-based base constructor, the localization and the
    ''' layout adjustments done by the other overload.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Working constructor; the base receives the owning graph, and p_FirstCurveIndexToDisplay
    ''' limits which curves PutValuesIntoControl lists.
    ''' </summary>
    Public Sub New(ByVal p_Curves As CurveCollection, _
    Optional ByVal p_FirstCurveIndexToDisplay As Integer = 0)
        MyBase.New(p_Curves.Graph)

        m_FirstCurveIndexToDisplay = p_FirstCurveIndexToDisplay

        ' Raised while the designer and localization set control values, so StateChangeEvent does
        ' not run ConfigureControl, which reads m_CurveInfo, before any curves are loaded.
        Me.PreventRecursion = True

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        LocalizeControl()

        Me.PreventRecursion = False

        'Make sure the Location of each point-style item is correct
        Me.LabelPointStyle.Location = Me.LabelFillStyle.Location
        Me.ComboBoxPointStyle.Location = Me.FillStyleComboCurve.Location
        Me.LabelLineStyle.Location = Me.LabelFillStyle.Location
        Me.LineStyleComboCurve.Location = Me.FillStyleComboCurve.Location

        'Store the current value of the Location for CheckBoxCurveColorSemitransparent
        m_OriginalCheckBoxCurveColorSemitransparentLocation = CheckBoxCurveColorSemitransparent.Location

    End Sub

    ''' <summary>
    ''' Captions come from the graph's string table; the interpolation entries must stay in None,
    ''' Midpoints, SplineFit order because the combo index is converted straight to and from
    ''' HistogramInterpolationMethod.
    ''' </summary>
    Private Sub LocalizeControl()
        AssignControlText(Me.LabelDescription)
        AssignControlText(Me.CheckBoxAutomaticFormatting)
        AssignControlText(Me.LabelFillStyle)
        AssignControlText(Me.LabelLineStyle)
        AssignControlText(Me.LabelColor)
        AssignControlText(Me.LabelCurveStyle)
        AssignControlText(Me.CheckBoxCurveColorSemitransparent)
        AssignControlText(Me.LabelPointStyle)
        AssignControlText(Me.LabelCurves)
        AssignControlText(Me.LabelFormatting)
        AssignControlText(Me.CommandRemove)
        AssignControlText(Me.LabelInterpolation)

        With Me.ComboBoxInterpolation.Items
            .Clear()
            .Add(Me.Graph.GetString("OptionsDialog_CurvesTab_ComboList_ComboBoxInterpolation_None"))
            .Add(Me.Graph.GetString("OptionsDialog_CurvesTab_ComboList_ComboBoxInterpolation_Midpoints"))
            .Add(Me.Graph.GetString("OptionsDialog_CurvesTab_ComboList_ComboBoxInterpolation_SplineFit"))
        End With
    End Sub

    ''' <summary>
    ''' The resource key is built from the control's name, e.g. LabelColor looks up
    ''' "OptionsDialog_CurvesTab_ControlCaption_LabelColor".
    ''' </summary>
    Private Sub AssignControlText(ByVal p_Control As Control)
        p_Control.Text = Me.Graph.GetString("OptionsDialog_CurvesTab_ControlCaption_" & p_Control.Name)
    End Sub

    ''' <summary>
    ''' Editable snapshot of one curve's formatting, so that dialog edits can be kept or dropped
    ''' without touching the curve; ToString supplies the list box row text.
    ''' </summary>
    Private Class CurveInfo
        Public SourceCurve As GraphCurve
        Public Description As String
        Public UserRemovable As Boolean
        Public HasBeenRemoved As Boolean
        Public FormattingIsAutomatic As Boolean
        Public Color As System.Drawing.Color
        Public DrawingStyle As DrawingStyle
        Public PointStyle As PointStyle
        Public LineStyle As LineStyle
        Public LineWidth As LineWidth
        Public FillStyle As FillStyle
        Public HatchStyle As System.Drawing.Drawing2D.HatchStyle
        Public HistogramInterpolation As HistogramInterpolationMethod

        Public Sub New(ByVal p_SourceCurve As GraphCurve)
            Me.SourceCurve = p_SourceCurve
            ' Multi-line descriptions are flattened to fit one list row, e.g. "A" CrLf "B" becomes
            ' "A - B".
            Me.Description = p_SourceCurve.Description.Replace(vbCrLf, " - ")
            Me.UserRemovable = p_SourceCurve.UserRemovable
            Me.FormattingIsAutomatic = p_SourceCurve.FormattingIsAutomatic
            Me.Color = p_SourceCurve.Color
            ' If the preferred style is unsupported, the style actually drawn is used instead, so
            ' that the style combo, which lists only supported styles, can select it.
            Me.DrawingStyle = p_SourceCurve.PreferredDrawingStyle
            If p_SourceCurve.SupportsDrawingStyle(Me.DrawingStyle) = False Then Me.DrawingStyle = p_SourceCurve.ActualDrawingStyle
            Me.PointStyle = p_SourceCurve.PointStyle
            Me.LineStyle = p_SourceCurve.LineStyle
            Me.LineWidth = p_SourceCurve.LineWidth
            Me.FillStyle = p_SourceCurve.FillStyle
            Me.HatchStyle = p_SourceCurve.HatchStyle

            ' Only simulation result curves carry an interpolation method; other curves record
            ' None so the combo can still be given a valid index.
            If TypeOf p_SourceCurve Is SimResultCurve Then
                Me.HistogramInterpolation = CType(p_SourceCurve, SimResultCurve).HistogramInterpolation
            Else
                Me.HistogramInterpolation = HistogramInterpolationMethod.None
            End If

            Me.HasBeenRemoved = False
        End Sub

        ''' <summary>
        ''' Pushes the copy back to its curve: it removes the curve if the user asked to, otherwise
        ''' it writes the automatic flag and, only when formatting is not automatic, all the stored
        ''' formatting values.
        ''' </summary>
        Public Sub UpdateCurve()
            If HasBeenRemoved Then
                ' Removal goes through the owning collection at the curve's current Index, which
                ' is why GetValuesFromControl applies the copies from last to first.
                Me.SourceCurve.Curves.RemoveAt(Me.SourceCurve.Index)
            Else
                Me.SourceCurve.FormattingIsAutomatic = Me.FormattingIsAutomatic
                If Me.SourceCurve.FormattingIsAutomatic = False Then
                    Me.SourceCurve.Color = Me.Color
                    Me.SourceCurve.PreferredDrawingStyle = Me.DrawingStyle
                    Me.SourceCurve.PointStyle = Me.PointStyle
                    Me.SourceCurve.LineStyle = Me.LineStyle
                    Me.SourceCurve.LineWidth = Me.LineWidth
                    Me.SourceCurve.FillStyle = Me.FillStyle
                    Me.SourceCurve.HatchStyle = Me.HatchStyle

                    If TypeOf Me.SourceCurve Is SimResultCurve Then
                        CType(Me.SourceCurve, SimResultCurve).HistogramInterpolation = Me.HistogramInterpolation
                    End If
                End If
            End If
        End Sub

        Public Overrides Function ToString() As String
            Return Description
        End Function
    End Class

    ''' <summary>
    ''' One copy per listed curve, in collection order; rows removed from the list box stay here,
    ''' flagged by HasBeenRemoved, so list rows and array positions can differ.
    ''' </summary>
    Private m_CurveInfo() As CurveInfo
    ''' <summary>
    ''' Copy currently shown in the controls; the controls' values are saved into it before the
    ''' selection changes or values are collected.
    ''' </summary>
    Private m_SelectedCurveInfo As CurveInfo
    ''' <summary>
    ''' Maps each style combo row to its DrawingStyle, because the combo shows only the styles the
    ''' selected curve supports.
    ''' </summary>
    Private m_DrawingStyleMapping() As DrawingStyle
    Private m_OriginalCheckBoxCurveColorSemitransparentLocation As System.Drawing.Point
    ''' <summary>
    ''' Curves with a lower Index are left out of the list.
    ''' </summary>
    Private m_FirstCurveIndexToDisplay As Integer
    Private m_TornadoShadingOptionAllowed As Boolean

    'If p_FirstCurveIndexToDisplay then it will display only data curves with index >= p_FirstCurveIndexToDisplay
    Friend Overrides Sub PutValuesIntoControl()
        ' Handlers stay silent while the list and selection are rebuilt; the first curve is then
        ' loaded explicitly below.
        Me.PreventRecursion = True

        ' Sized for every curve, then trimmed at the end, e.g. 5 curves with 3 qualifying ends as
        ' 3 elements; with none qualifying, ReDim to -1 leaves an empty array that the Length = 0
        ' checks rely on.
        ReDim m_CurveInfo(Me.Graph.Curves.Count - 1)

        Dim infoIndex As Integer
        Dim curve As GraphCurve
        For Each curve In Me.Graph.Curves
            ' Curves without a data source are never listed or edited here.
            If Not curve.DataSource Is Nothing And curve.Index >= m_FirstCurveIndexToDisplay Then
                m_CurveInfo(infoIndex) = New CurveInfo(curve)
                infoIndex += 1
            End If
        Next

        ReDim Preserve m_CurveInfo(infoIndex - 1)

        ListBoxCurves_FillList()
        ComboBoxPointStyle_FillList()

        m_SelectedCurveInfo = Nothing

        ' With no curves the list holds only placeholder text, so the selection is cleared and the
        ' controls are reset to their empty defaults.
        If infoIndex > 0 Then
            Me.ListBoxCurves.SelectedIndex = 0
            CurveInfoToDialog(m_CurveInfo(0))
        Else
            Me.ListBoxCurves.SelectedIndex = -1
            CurveInfoToDialog(Nothing)
        End If

        Me.PreventRecursion = False

    End Sub

    ''' <summary>
    ''' Edits to the displayed curve live only in the controls until they are saved here, before any
    ''' copy is applied.
    ''' </summary>
    Friend Overrides Sub GetValuesFromControl()
        If Not m_SelectedCurveInfo Is Nothing Then
            DialogToCurveInfo(m_SelectedCurveInfo)
        End If

        Dim infoIndex As Integer
        ' Walking backwards removes later curves first, so the Index of curves still to be
        ' processed is not shifted by earlier removals.
        For infoIndex = m_CurveInfo.Length - 1 To 0 Step -1
            m_CurveInfo(infoIndex).UpdateCurve()
        Next

    End Sub

    ''' <summary>
    ''' Automatic formatting, semitransparency and colour all affect what is enabled or previewed,
    ''' so each change re-runs ConfigureControl.
    ''' </summary>
    Private Sub StateChangeEvent(ByVal sender As Object, ByVal e As System.EventArgs) _
      Handles CheckBoxCurveColorSemitransparent.CheckedChanged, CheckBoxAutomaticFormatting.CheckedChanged, _
      ColorComboCurve.SelectedColorChanged

        If Me.PreventRecursion Then Exit Sub

        ConfigureControl()
    End Sub

    Public Overrides Sub ConfigureControl()
        ' With no curves the list shows only its placeholder and stays disabled.
        Me.ListBoxCurves.Enabled = (m_CurveInfo.Length > 0)
        Dim selectedInfo As CurveInfo = ListBoxCurves_SelectedCurveInfo()
        ' Remove is enabled only for a selected, removable curve, and shown at all only if some
        ' copy is removable.
        Me.CommandRemove.Enabled = Not (selectedInfo Is Nothing OrElse Not selectedInfo.UserRemovable)

        'Show the Remove button if there are any UserRemovable items
        Dim removable As Boolean = False
        For Each info As CurveInfo In m_CurveInfo
            If info.UserRemovable Then
                removable = True
                Exit For
            End If
        Next

        Me.CommandRemove.Visible = removable

        Dim customize As Boolean

        customize = Not (m_SelectedCurveInfo Is Nothing)
        Me.LabelDescription.Enabled = customize

        ' Formatting controls need both a selected curve and automatic formatting turned off;
        ' clicking one while it is disabled turns automatic off through DisabledControlClicked.
        customize = (Not (m_SelectedCurveInfo Is Nothing)) And Not Me.CheckBoxAutomaticFormatting.Checked
        Me.LabelColor.Enabled = customize
        Me.ColorComboCurve.Enabled = customize
        Me.CheckBoxCurveColorSemitransparent.Enabled = customize
        Me.LabelCurveStyle.Enabled = customize
        Me.ComboBoxCurveStyle.Enabled = customize
        Me.LabelPointStyle.Enabled = customize
        Me.ComboBoxPointStyle.Enabled = customize
        Me.LabelLineStyle.Enabled = customize
        Me.LineStyleComboCurve.Enabled = customize
        Me.LabelFillStyle.Enabled = customize
        Me.FillStyleComboCurve.Enabled = customize

        ' With no style selected, the returned value matches none of the styles below, so all
        ' three style-specific groups are hidden.
        Dim style As DrawingStyle = ComboBoxCurveStyle_GetSelection()

        Me.LabelPointStyle.Visible = (style = DrawingStyle.Points)
        Me.ComboBoxPointStyle.Visible = (style = DrawingStyle.Points)
        Me.LabelLineStyle.Visible = (style = DrawingStyle.Line)
        Me.LineStyleComboCurve.Visible = (style = DrawingStyle.Line)
        ' Bars and Solid both use the fill style control.
        Me.LabelFillStyle.Visible = (style = DrawingStyle.Bars Or style = DrawingStyle.Solid)
        Me.FillStyleComboCurve.Visible = (style = DrawingStyle.Bars Or style = DrawingStyle.Solid)

        Me.ColorComboCurve.SemitransparentDisplay = Me.CheckBoxCurveColorSemitransparent.Checked

        ' The fill preview is drawn in the current curve colour against the dialog's graph
        ' colours, then refreshed so it repaints.
        With Me.FillStyleComboCurve
            .CurveColor = Me.ColorComboCurve.SelectedColor
            .FadeColor = Me.Dialog.GraphForegroundColor
            .BackgroundColor = Me.Dialog.GraphPlotAreaColor
        End With

        Me.FillStyleComboCurve.Refresh()

        ' The interpolation row is shown only for simulation result curves; when it is hidden, the
        ' semitransparent checkbox moves into its spot, otherwise it moves to the helper control's
        ' spot.
        If (selectedInfo Is Nothing OrElse Not (TypeOf selectedInfo.SourceCurve Is SimResultCurve)) Then
            Me.LabelInterpolation.Visible = False
            Me.ComboBoxInterpolation.Visible = False
            Me.CheckBoxCurveColorSemitransparent.Location = Me.ComboBoxInterpolation.Location
        Else
            Me.LabelInterpolation.Visible = True
            Me.ComboBoxInterpolation.Visible = True
            customize = InterpolationOptionShouldBeEnabled()
            Me.LabelInterpolation.Enabled = customize
            Me.ComboBoxInterpolation.Enabled = customize
            Me.CheckBoxCurveColorSemitransparent.Location = Me.CheckBoxLocationHelper.Location
        End If

    End Sub

    Private Function InterpolationOptionShouldBeEnabled() As Boolean
        'Interpolation option is enabled only if: at least one curve exists, formatting is not automatic,
        'the style is Line or Solid, the currently selected curve is a simulation result,
        'AND the distribution is shown as density or relative frequency
        If m_CurveInfo.Length = 0 Then Return False
        If Me.CheckBoxAutomaticFormatting.Checked = True Then Return False
        If Not (Me.ComboBoxCurveStyle_GetSelection = DrawingStyle.Line Or _
        Me.ComboBoxCurveStyle_GetSelection = DrawingStyle.Solid) Then Return False
        ' Reached only when ConfigureControl has found a selected simulation result curve, so the
        ' selection is not Nothing here.
        If Not TypeOf ListBoxCurves_SelectedCurveInfo().SourceCurve Is SimResultCurve Then Return False

        ' The cast requires the graph to be a DistributionGraph, and an Automatic display format
        ' is resolved by the graph before it is tested.
        Dim theGraph As DistributionGraph = CType(Me.Graph, DistributionGraph)
        Dim ddf As DistributionDisplayFormat = Me.Dialog.DistributionDisplayFormat
        If ddf = DistributionDisplayFormat.Automatic _
        Then ddf = theGraph.ResolveAutomaticDistributionDisplayFormat()

        If Not (ddf = DistributionDisplayFormat.ProbabilityDensity Or _
        ddf = DistributionDisplayFormat.RelativeFrequency) Then Return False

        Return True
    End Function

    '----------------------- This block handles the "AutomaticFormatting" logic -----------------------

    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As System.Windows.Forms.Control)
        ' Clicking any disabled formatting control switches automatic formatting off; through
        ' StateChangeEvent this enables those controls, so the user can edit them at once.
        If p_Control Is Me.ColorComboCurve Or _
        p_Control Is Me.ComboBoxCurveStyle Or _
        p_Control Is Me.FillStyleComboCurve Or _
        p_Control Is Me.CheckBoxCurveColorSemitransparent Or _
        p_Control Is Me.ComboBoxPointStyle Or _
        p_Control Is Me.LineStyleComboCurve Or _
        p_Control Is Me.ComboBoxInterpolation Then
            If Me.CheckBoxAutomaticFormatting.Enabled Then
                Me.CheckBoxAutomaticFormatting.Checked = False
            End If
        End If
    End Sub

    '----------------------- This block is for other GraphOptions-subclass methods and properties -----------------------

    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        ' Returns True when this tab handles the context: the whole curve collection selects the
        ' tab, and one of this graph's curves also selects its row if it is listed.
        If contextObject Is Me.Graph.Curves Then
            Me.Dialog.TabControlMain.SelectedTab = Me.TabPage
            Return True
        ElseIf TypeOf contextObject Is GraphCurve Then
            Dim whichCurve As GraphCurve = CType(contextObject, GraphCurve)
            If whichCurve.Curves Is Me.Graph.Curves Then
                Me.Dialog.TabControlMain.SelectedTab = Me.TabPage
                For row As Integer = 0 To Me.ListBoxCurves.Items.Count - 1
                    Dim ci As CurveInfo = TryCast(Me.ListBoxCurves.Items(row), CurveInfo)
                    If ci IsNot Nothing AndAlso ci.SourceCurve Is whichCurve Then
                        ' Setting the index raises SelectedIndexChanged, which saves the previous
                        ' curve and loads this one.
                        Me.ListBoxCurves.SelectedIndex = row
                        Exit For
                    End If
                Next
                Return True
            End If
        End If

        Return False
    End Function

    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            Return "Curves"
        End Get
    End Property

    '----------------------- This block supports the Curves - General tab -----------------------

    Private Sub CurveInfoToDialog(ByVal ci As CurveInfo)
        Me.PreventRecursion = True

        Try
            If ci Is Nothing Then
                Me.TextBoxDescription.Text = ""
                Me.CheckBoxAutomaticFormatting.Checked = True
                Me.ColorComboCurve.SelectedIndex = -1
                Me.CheckBoxCurveColorSemitransparent.Checked = False
                ComboBoxCurveStyle_FillList(Nothing)
                Me.ComboBoxCurveStyle.SelectedIndex = -1
                Me.ComboBoxPointStyle.SelectedIndex = -1
                Me.LineStyleComboCurve.SelectedIndex = -1
                Me.FillStyleComboCurve.SelectedIndex = -1
            Else
                Me.TextBoxDescription.Text = ci.Description
                Me.CheckBoxAutomaticFormatting.Checked = ci.FormattingIsAutomatic
                ' An alpha of 195 marks a semitransparent colour, e.g. ARGB(195,255,0,0) shows as
                ' opaque (255,255,0,0) with the checkbox checked; DialogToCurveInfo writes 195 or
                ' 255 back, so any other alpha comes out as 255.
                If ci.Color.A = 195 Then
                    Me.ColorComboCurve.SelectedColor = System.Drawing.Color.FromArgb(255, ci.Color)
                    Me.CheckBoxCurveColorSemitransparent.Checked = True
                    Me.ColorComboCurve.SemitransparentDisplay = True
                Else
                    Me.ColorComboCurve.SelectedColor = ci.Color
                    Me.CheckBoxCurveColorSemitransparent.Checked = False
                    Me.ColorComboCurve.SemitransparentDisplay = False
                End If
                ' The style list is rebuilt for each curve before selecting, since the
                ' row-to-style mapping depends on the styles that curve supports.
                ComboBoxCurveStyle_FillList(ci.SourceCurve)
                ComboBoxCurveStyle_SetSelection(ci.DrawingStyle)
                Me.ComboBoxPointStyle.SelectedItem = CObj(ci.PointStyle)
                Me.LineStyleComboCurve.SelectedStyle = ci.LineStyle
                Me.LineStyleComboCurve.SelectedWidth = ci.LineWidth
                Me.FillStyleComboCurve.SetState(ci.FillStyle, ci.HatchStyle)
                ' The enum value is used directly as the combo index, matching the item order set
                ' in LocalizeControl.
                Me.ComboBoxInterpolation.SelectedIndex = CInt(ci.HistogramInterpolation)
            End If
        Finally
            ' Done in Finally so the shown copy and the recursion flag stay consistent even if a
            ' control setter throws.
            m_SelectedCurveInfo = ci
            Me.PreventRecursion = False
        End Try

        ConfigureControl()

    End Sub

    ''' <summary>
    ''' Copies every control value, even when formatting is automatic; UpdateCurve then ignores
    ''' them.
    ''' </summary>
    Private Sub DialogToCurveInfo(ByRef ci As CurveInfo)
        ci.FormattingIsAutomatic = Me.CheckBoxAutomaticFormatting.Checked

        If Me.CheckBoxCurveColorSemitransparent.Checked Then
            ci.Color = System.Drawing.Color.FromArgb(195, Me.ColorComboCurve.SelectedColor)
        Else
            ci.Color = System.Drawing.Color.FromArgb(255, Me.ColorComboCurve.SelectedColor)
        End If
        ci.DrawingStyle = ComboBoxCurveStyle_GetSelection()
        ci.PointStyle = CType(Me.ComboBoxPointStyle.SelectedItem, Galvator.DecisionTools.Core.PointStyle)
        ci.LineStyle = Me.LineStyleComboCurve.SelectedStyle
        ci.LineWidth = Me.LineStyleComboCurve.SelectedWidth
        Me.FillStyleComboCurve.GetState(ci.FillStyle, ci.HatchStyle)
        ci.HistogramInterpolation = CType(Me.ComboBoxInterpolation.SelectedIndex, Galvator.DecisionTools.Core.HistogramInterpolationMethod)
    End Sub

    ''' <summary>
    ''' Rows are the CurveInfo objects themselves, so their ToString gives the text and SelectedItem
    ''' and ActivateContext can read them back.
    ''' </summary>
    Private Sub ListBoxCurves_FillList()
        With Me.ListBoxCurves
            .Items.Clear()
            If m_CurveInfo.Length = 0 Then
                .Items.Add(Me.Graph.GetString("OptionsDialog_NoCurvesText"))
            Else
                Dim index As Integer
                For index = 0 To m_CurveInfo.Length - 1
                    .Items.Add(m_CurveInfo(index))
                Next
            End If
        End With

        ' Clearing both stops a later selection change from saving the controls into a copy that
        ' is no longer shown.
        Me.ListBoxCurves.SelectedIndex = -1
        m_SelectedCurveInfo = Nothing

    End Sub

    ''' <summary>
    ''' Reads the row's object instead of indexing m_CurveInfo, since removed rows stay in the
    ''' array.
    ''' </summary>
    Private Function ListBoxCurves_SelectedCurveInfo() As CurveInfo
        If Me.ListBoxCurves.SelectedIndex = -1 Then Return Nothing
        Return CType(Me.ListBoxCurves.SelectedItem, CurveInfo)
    End Function

    ''' <summary>
    ''' The outgoing copy must be saved before the incoming one is loaded, or loading would
    ''' overwrite the controls and lose the edits.
    ''' </summary>
    Private Sub ListBoxCurves_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBoxCurves.SelectedIndexChanged
        If Me.PreventRecursion Then Exit Sub

        If Not m_SelectedCurveInfo Is Nothing Then
            DialogToCurveInfo(m_SelectedCurveInfo)
        End If

        Dim ci As CurveInfo = ListBoxCurves_SelectedCurveInfo()

        CurveInfoToDialog(ci)

        m_SelectedCurveInfo = ci
    End Sub

    '----------------------- This block supports the Curves - General - Remove button -----------------------

    Private Sub CommandRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommandRemove.Click
        ' The copy is only flagged; the curve itself is removed later, in GetValuesFromControl.
        Dim selectedRow As Integer = Me.ListBoxCurves.SelectedIndex

        Dim ci As CurveInfo = ListBoxCurves_SelectedCurveInfo()

        If ci Is Nothing Then Exit Sub
        If Not ci.UserRemovable Then Exit Sub

        ci.HasBeenRemoved = True

        ' Suppressed so that removing the row does not save the controls into the removed copy;
        ' with m_SelectedCurveInfo cleared, the next selection only loads.
        Me.PreventRecursion = True
        Me.ListBoxCurves.Items.RemoveAt(selectedRow)
        Me.PreventRecursion = False
        m_SelectedCurveInfo = Nothing

        ' Keeps the same row position when possible, e.g. removing row 1 of 4 selects new row 1,
        ' and removing row 3 of 4 selects row 2; removing the only row selects -1 and resets the
        ' controls.
        If selectedRow < (Me.ListBoxCurves.Items.Count - 1) Then
            Me.ListBoxCurves.SelectedIndex = selectedRow
        Else
            Me.ListBoxCurves.SelectedIndex = Me.ListBoxCurves.Items.Count - 1
        End If

        ' The dialog is told the list row position, which can differ from the curve's Index.
        Me.Dialog.OnCurveDeleted(selectedRow)

    End Sub

    '----------------------- This block supports the Curves - General - Style combobox -----------------------

    Private Sub ComboBoxCurveStyle_FillList(ByVal whichCurve As GraphCurve)
        ' Adds Points, Line, Bars and Solid in that order, each only if the curve supports it;
        ' with Nothing the list stays empty.
        With Me.ComboBoxCurveStyle
            .Items.Clear()

            If whichCurve IsNot Nothing Then

                If whichCurve.SupportsDrawingStyle(DrawingStyle.Points) Then
                    ComboBoxCurveStyle_FillList_AddOneItem(DrawingStyle.Points, "CurveStyleText_Points")
                End If

                If whichCurve.SupportsDrawingStyle(DrawingStyle.Line) Then
                    ComboBoxCurveStyle_FillList_AddOneItem(DrawingStyle.Line, "CurveStyleText_Line")
                End If

                If whichCurve.SupportsDrawingStyle(DrawingStyle.Bars) Then
                    ComboBoxCurveStyle_FillList_AddOneItem(DrawingStyle.Bars, "CurveStyleText_Bars")
                End If

                If whichCurve.SupportsDrawingStyle(DrawingStyle.Solid) Then
                    ComboBoxCurveStyle_FillList_AddOneItem(DrawingStyle.Solid, "CurveStyleText_Solid")
                End If
            End If
        End With
    End Sub

    Private Sub ComboBoxCurveStyle_FillList_AddOneItem(ByVal whichDrawingStyle As DrawingStyle, ByVal resourceString As String)
        Me.ComboBoxCurveStyle.Items.Add(Me.Graph.GetString(resourceString))
        ' The mapping grows in step with the items, so entry i names the style shown at row i,
        ' e.g. Line and Solid supported gives (Line, Solid), and row 1 means Solid.
        ReDim Preserve m_DrawingStyleMapping(Me.ComboBoxCurveStyle.Items.Count - 1)
        m_DrawingStyleMapping(Me.ComboBoxCurveStyle.Items.Count - 1) = whichDrawingStyle
    End Sub

    ''' <summary>
    ''' Selects the row mapped to the style, or clears the selection if the current curve's list
    ''' lacks it.
    ''' </summary>
    Private Sub ComboBoxCurveStyle_SetSelection(ByVal theStyle As DrawingStyle)
        Dim index As Integer
        For index = 0 To m_DrawingStyleMapping.Length - 1
            If theStyle = m_DrawingStyleMapping(index) Then
                Me.ComboBoxCurveStyle.SelectedIndex = index
                Exit Sub
            End If
        Next
        Me.ComboBoxCurveStyle.SelectedIndex = -1
    End Sub

    Private Function ComboBoxCurveStyle_GetSelection() As DrawingStyle
        ' Returned when nothing is selected; callers only compare it against specific styles.
        If Me.ComboBoxCurveStyle.SelectedIndex = -1 Then Return CType(255, DrawingStyle)

        Return m_DrawingStyleMapping(Me.ComboBoxCurveStyle.SelectedIndex)
    End Function

    ''' <summary>
    ''' A style change changes which style group and interpolation state apply.
    ''' </summary>
    Private Sub ComboBoxCurveStyle_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxCurveStyle.SelectedIndexChanged
        If Me.PreventRecursion Then Exit Sub

        ConfigureControl()
    End Sub

    '----------------------- This block supports the Curves - General - PointStyle combobox -----------------------

    Private Sub ComboBoxPointStyle_FillList()
        ' Items are the PointStyle values themselves, one per enum member, so SelectedItem casts
        ' straight back and DrawItem can render each symbol.
        Dim pointStyleItems() As PointStyle = CType( _
          System.Enum.GetValues(GetType(PointStyle)), _
          PointStyle() _
        )

        With Me.ComboBoxPointStyle.Items
            .Clear()

            Dim symbol As PointStyle
            For Each symbol In pointStyleItems
                .Add(symbol)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Owner-drawn rows: the background is drawn only when the item is enabled, and an index of -1
    ''' (nothing to show) draws just the focus rectangle.
    ''' </summary>
    Private Sub ComboBoxPointStyle_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ComboBoxPointStyle.DrawItem
        Dim gr As System.Drawing.Graphics = e.Graphics

        If (e.State And DrawItemState.Disabled) = 0 Then
            e.DrawBackground()
        End If
        e.DrawFocusRectangle()

        If e.Index = -1 Then Exit Sub

        ' The pen and brush use the item's fore colour and are disposed after the symbol is drawn
        ' within the item's bounds.
        Dim pen As New Pen(e.ForeColor)
        Dim brush As New SolidBrush(e.ForeColor)

        DrawingSupport.DrawSymbol(e.Graphics, CType(Me.ComboBoxPointStyle.Items(e.Index), PointStyle), _
            5, e.Bounds, brush, pen, pen)

        pen.Dispose()
        brush.Dispose()
    End Sub

End Class

End Namespace
