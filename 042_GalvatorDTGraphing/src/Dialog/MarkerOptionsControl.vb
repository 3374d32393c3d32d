' Provides the markers page of an options dialog. It copies a MarkerCollection's visibility,
' marker list, marked-curve count and formatting into controls, lets the user edit them, and
' writes them back. PutValuesIntoControl binds the list to only the markers with VisibleInDialog,
' in collection order, and every later mapping from list position to collection index relies on
' that same filter. The PreventRecursion flag is raised while values are loaded so that change
' events skip ConfigureControl, which enables controls from the display check box and the
' automatic-formatting header button. Parameterized markers prompt for parameters when first
' checked, or through a per-item context button.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports System.Drawing

Namespace Dialog
Friend Class MarkerOptionsControl
    Inherits OptionsControl
    ''' <summary>
    ''' Collection edited by this page; its Graph is also what the base class receives.
    ''' </summary>
    Private m_Markers As MarkerCollection

    '--------------------------------------------
    '               CONSTRUCTOR
    '--------------------------------------------
    Friend Sub New(ByVal p_Markers As MarkerCollection)
        MyBase.New(p_Markers.Graph)

        'This call is required by the Windows Form Designer.
        m_Markers = p_Markers
        ' Raised until setup ends, so events fired by designer initialization and list
        ' configuration do not reach ConfigureControl before the controls hold values.
        PreventRecursion = True

        InitializeComponent()
        ' Must run before ConfigureIntegerField below, which reads the localized label text.
        LocalizeControl()

        'set up controls
        With MarkerList
            ' One click would toggle an item, but MarkerList_ItemChecking cancels the toggle
            ' unless the pointer is inside the check box itself.
            .CheckOnClick = True
            .HorizontalScrollbar = False
            .Appearance.TextOptions.Trimming = Trimming.EllipsisCharacter
            .ShowToolTipForTrimmedText = DefaultBoolean.True

            'modify context button
            Dim cb As SimpleContextButton = New SimpleContextButton
            ' The button sits at the far right of each item; MarkerList_CustomizeContextItem hides
            ' it except on the selected parameterized marker, and clicking it reruns the parameter
            ' prompt.
            cb.AlignmentOptions.Panel = ContextItemPanel.Right
            cb.AlignmentOptions.Position = ContextItemPosition.Far
            cb.Id = System.Guid.NewGuid
            cb.ImageOptionsCollection.ItemNormal.SvgImage = SVGImages.GetButtonImage(SVGButtonImage.Dropdown)
            cb.Name = "DXCButtonEdit"
            .ContextButtons.Add(cb)
        End With

        'set marker # correctly
        TextNumMarkedCurves.Manager.ConfigureIntegerField(Graph.WinFormsProductContext, LabelNumMarkedCurves.Text, 1, 255)
        PreventRecursion = False
    End Sub

    Private Sub LocalizeControl()
        PalGroupMarkers.Text = Graph.GetString("OptionsDialog_TabName_Markers")
        AssignControlText(PalGroupFormatting)
        AssignControlText(LabelTextColor)
        AssignControlText(LabelFont)
        AssignControlText(CheckDisplayMarkers)
        AssignControlText(LabelBackgroundColor)
        AssignControlText(LabelNumMarkedCurves)
        ' Header button 0 of the formatting group is the automatic-formatting toggle everywhere in
        ' this class; checked means automatic.
        PalGroupFormatting.CustomHeaderButtons(0).Properties.Caption = Graph.AppContext.CommonString(CommonString.Automatic, Nothing, Nothing, Nothing)
    End Sub

    Private Sub AssignControlText(ByVal p_Control As Control)
        ' The resource key is a fixed prefix plus the control name with PalGroup turned into
        ' Label. For example, PalGroupFormatting gives
        ' OptionsDialog_MarkersTab_ControlCaption_LabelFormatting, and LabelFont gives
        ' OptionsDialog_MarkersTab_ControlCaption_LabelFont.
        p_Control.Text = Graph.GetString("OptionsDialog_MarkersTab_ControlCaption_" & _
        p_Control.Name.Replace("PalGroup", "Label"))
    End Sub

    '--------------------------------------------
    '               PUT VALUES INTO CONTROL
    '--------------------------------------------
    Friend Overrides Sub PutValuesIntoControl()
        ' Blocks the change handlers while values are loaded, so ConfigureControl is not run once
        ' per changed control.
        PreventRecursion = True

        'should markers be displayed?
        CheckDisplayMarkers.Checked = m_Markers.Visible

        'put the markers into the list
        With MarkerList
            .Items.Clear()
            ' Items show DialogDisplayText, and their check boxes are bound to each marker's
            ' Enabled property.
            .DisplayMember = "DialogDisplayText"
            .CheckMember = "Enabled"

            'add all of the markers to the list
            Dim myMarkerAdditionList As Generic.List(Of MarkerDefinition) = _
            New Generic.List(Of MarkerDefinition)

            Dim mark As MarkerDefinition
            For Each mark In m_Markers
                ' Only markers flagged VisibleInDialog are listed, in collection order, so list
                ' positions differ from collection indices whenever a hidden marker comes before
                ' them.
                If mark.VisibleInDialog = True Then
                    'initialize the parameterization buffer
                    mark.ResetDialogParameterizationBuffer()
                    myMarkerAdditionList.Add(mark)
                End If
            Next

            'add them
            .DataSource = myMarkerAdditionList
        End With

        'number of marked curves
        TextNumMarkedCurves.Text = m_Markers.NumMarkedCurves.ToString

        'automatic formatting?
        PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = m_Markers.FormattingIsAutomatic

        'if formatting isn't automatic, display the values
        'regardless of how they are used. THere were complaints that the
        'values would disappear.
        ColorComboBackground.Color = m_Markers.BackgroundColor
        ColorComboText.Color = m_Markers.TextColor
        FontSelectorMarker.SelectedFont = m_Markers.Font


        PreventRecursion = False
    End Sub


    '--------------------------------------------
    '               GET VALUES FROM CONTROL
    '--------------------------------------------
    Friend Overrides Sub GetValuesFromControl()
        Dim i As Integer
        ' j advances only on listed markers, so it tracks the list position of m_Markers(i). For
        ' example, with markers A (listed), B (hidden), C (listed), i = 2 reads list item 1.
        Dim j As Integer = 0

        'see if they should be displayed
        m_Markers.Visible = CheckDisplayMarkers.Checked

        'if markers should be displayed
        If m_Markers.Visible = True Then
            ' Runs only when markers are displayed; otherwise the buffered parameter edits,
            ' Enabled states and curve count are left as they were, and only Visible changes.
            For i = 0 To m_Markers.Count - 1
                If m_Markers(i).VisibleInDialog = True Then
                    ' Commits the parameters buffered during the dialog, which
                    ' PutValuesIntoControl reset, to the marker.
                    m_Markers(i).ApplyDialogParameterizationBuffer()
                    m_Markers(i).Enabled = MarkerList.GetItemChecked(j)
                    j += 1
                End If
            Next

            'number of marked curves
            m_Markers.NumMarkedCurves = CInt(TextNumMarkedCurves.Text)
        End If

        'if formatting is automatic
        m_Markers.FormattingIsAutomatic = PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked

        ' Colors and font are written only when automatic formatting is off, so the stored manual
        ' values survive while it is on; the controls still display them.
        If PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = False Then
            'set the values ONLY if formatting is not automatic
            m_Markers.BackgroundColor = ColorComboBackground.Color
            m_Markers.TextColor = ColorComboText.Color
            m_Markers.Font = FontSelectorMarker.SelectedFont
        End If
    End Sub

    ''' <summary>
    ''' Changes to the display check box and to the list selection both rerun ConfigureControl,
    ''' unless values are being loaded.
    ''' </summary>
    Private Sub ChangeStateEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckDisplayMarkers.CheckedChanged, MarkerList.SelectedIndexChanged
        If PreventRecursion = True Then Exit Sub
        ConfigureControl()
    End Sub

    '--------------------------------------------
    '               STATE CHANGED EVENT
    '--------------------------------------------
    Private Sub LabelFormatting_CustomButtonChecked(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles PalGroupFormatting.CustomButtonChecked, PalGroupFormatting.CustomButtonUnchecked
        If PreventRecursion = True Then Exit Sub
        ConfigureControl()
    End Sub

    '--------------------------------------------
    '               ENABLE CONTROLS
    '--------------------------------------------
    Public Overrides Sub ConfigureControl()
        'base on display markers checkbox
        Dim mybool As Boolean = CheckDisplayMarkers.Checked

        ' The rest of the page follows the display check box; disabling the formatting group as a
        ' whole also disables the controls inside it, whatever the rule below sets.
        TextNumMarkedCurves.Enabled = mybool
        LabelNumMarkedCurves.Enabled = mybool
        PalGroupFormatting.Enabled = mybool
        PalGroupMarkers.Enabled = mybool

        'logic for automatic formatting
        mybool = Not CBool(PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked)
        ' Manual color and font controls are usable only while the automatic toggle is unchecked.
        LabelBackgroundColor.Enabled = mybool
        ColorComboBackground.Enabled = mybool
        LabelTextColor.Enabled = mybool
        ColorComboText.Enabled = mybool
        LabelFont.Enabled = mybool
        FontSelectorMarker.Enabled = mybool

        'set automatic color values
        ColorComboText.DefaultColor = Graph.Markers.AutomaticTextColor
        ' Default colors come from Graph.Markers' automatic colors, not from m_Markers.
        ColorComboBackground.DefaultColor = Graph.Markers.AutomaticBackgroundColor
    End Sub

    '-------------------------------------------
    '          USER CONTROL CLICKED
    '-------------------------------------------
    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As System.Windows.Forms.Control)
        ' Clicking a disabled control turns on the setting that would enable it: the list or the
        ' count field checks the display box, and a color or font control clears automatic
        ' formatting.
        If p_Control Is MarkerList Or p_Control Is TextNumMarkedCurves Then
            CheckDisplayMarkers.Checked = True
        ElseIf p_Control Is ColorComboBackground Or p_Control Is ColorComboText Or p_Control Is FontSelectorMarker Then
            PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = False
        End If
    End Sub

    '-------------------------------------------
    '                   SELECTED ITEM
    '-------------------------------------------
    'Condition: the selected item should not be nothing
    Private ReadOnly Property SelectedMarker() As MarkerDefinition
        Get
            ' Returns Nothing when no item is selected; otherwise the list position is mapped to
            ' its collection index.
            If MarkerList.SelectedIndex < 0 Then
                Return Nothing
            End If

            Return m_Markers(CollectionIndexOf(MarkerList.SelectedIndex))
        End Get
    End Property

    ' The list holds only markers with VisibleInDialog, in collection order, so the n-th list
    ' item is the n-th such marker of m_Markers.
    Private Function CollectionIndexOf(ByVal p_ListIndex As Integer) As Integer
        Dim j As Integer = 0
        For i As Integer = 0 To m_Markers.Count - 1
            If m_Markers(i).VisibleInDialog = True Then
                If j = p_ListIndex Then Return i
                j += 1
            End If
        Next
        ' -1 means no listed marker has that list position, for example an index past the end.
        Return -1
    End Function


    '---------------------------------------------------
    '               ACTIVATE CONTEXT FROM CONTEXT STRING
    '---------------------------------------------------
    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        ' Returns False for every context object.
        Return False
    End Function


    '-------------------------------------------------------------------
    '               GET HELP CONTEXT STRING
    '-------------------------------------------------------------------
    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            Return "Markers"
        End Get
    End Property

    '-------------------------------------------
    '          VALIDATE CONTROLS
    '-------------------------------------------
    Protected Overrides Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, ByRef errMsg As String) As Boolean
        ' Checked only while the field is enabled, that is, while markers are displayed;
        ' errControl is set first so it names this field when False is returned.
        If TextNumMarkedCurves.Enabled = True Then
            errControl = TextNumMarkedCurves
            If Not TextNumMarkedCurves.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then
                Return False
            End If
        End If
        Return True
    End Function

    '--------------------------------------------
    '           MARKER LIST ITEM CHECKED
    '--------------------------------------------
    Private Sub MarkerList_ItemCheck(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ItemCheckEventArgs) Handles MarkerList.ItemCheck
        ' Prompting happens only when an item becomes checked; unchecking never prompts.
        If e.State = System.Windows.Forms.CheckState.Checked Then

            'when clicked, prompt for values if necessary

            Dim marker As MarkerDefinition = SelectedMarker()

            ' The prompt runs only for a parameterized marker whose DialogDisplayText still equals
            ' its InternalName, meaning one not yet given parameters.
            If Not marker Is Nothing Then
                'if the marker has parameterized expression and has never been previously parameterized
                If Not (marker.Parameterized = False Or marker.DialogDisplayText <> marker.InternalName) Then
                    'redefine parameters
                    'if they are NOT redefined, set state to unchecked
                    If marker.RedefineParametersInteractively(True, ParentForm) = False Then
                        ' Declining the prompt leaves the item unchecked.
                        MarkerList.SetItemCheckState(e.Index, System.Windows.Forms.CheckState.Unchecked)
                    Else
                        'refresh the list to show the new value
                        MarkerList.Refresh()

                    End If
                End If
            End If
        End If
    End Sub

    Private Sub MarkerList_ContextButtonClick(sender As Object, e As ContextItemClickEventArgs) Handles MarkerList.ContextButtonClick

        Dim marker As MarkerDefinition = SelectedMarker()

        If Not marker Is Nothing Then
            'if the marker has parameterized expression and has never been previously parameterized
            If marker.Parameterized Then
                ' Unlike the check handler, this prompts for any parameterized marker, even one
                ' already parameterized; the refresh shows the new display text.
                If marker.RedefineParametersInteractively(True, ParentForm) Then
                    MarkerList.Refresh()
                End If
            End If
        End If

    End Sub

    'hide context button unless the item is selected
    Private Sub MarkerList_CustomizeContextItem(sender As Object, e As ListBoxControlContextButtonCustomizeEventArgs) Handles MarkerList.CustomizeContextItem

        ' e.Item is the bound MarkerDefinition, so reference identity with SelectedItem picks out
        ' the selected row.
        Dim marker As MarkerDefinition = e.Item

        e.ContextItem.Visibility = If(MarkerList.SelectedItem Is marker AndAlso marker.Parameterized,
            ContextItemVisibility.Visible,
            ContextItemVisibility.Hidden)

    End Sub

    Private Sub MarkerList_DrawItem(sender As Object, e As ListBoxDrawItemEventArgs) Handles MarkerList.DrawItem

        ' e.Index is a list position, so it is mapped back to a collection index before the marker
        ' is read.
        Dim l_Index As Integer = CollectionIndexOf(e.Index)

        If l_Index >= 0 Then
            Dim marker As MarkerDefinition = m_Markers(l_Index)
            If marker.Parameterized Then
                'and make its font bold
                e.Appearance.FontStyleDelta = FontStyle.Bold

                'if the parameterization has been redefined in the dialog, display it
                Dim graphMarker As MarkerDefinition = Graph.Markers(l_Index)

                ' Compared against the marker at the same collection index in Graph.Markers; a
                ' difference adds italic to the bold.
                If marker.DialogDisplayText <> graphMarker.DialogDisplayText Then
                    e.Appearance.FontStyleDelta = FontStyle.Bold Or FontStyle.Italic
                End If
            End If
        End If
    End Sub

    Private Sub MarkerList_ItemChecking(sender As Object, e As Controls.ItemCheckingEventArgs) Handles MarkerList.ItemChecking
        Dim miCheckedList As CheckedListBoxControl = DirectCast(sender, CheckedListBoxControl)
        Dim viewInfo As CheckedListBoxViewInfo = miCheckedList.GetViewInfo()
        ' Uses the current mouse position, whatever raised the check change.
        Dim p = miCheckedList.PointToClient(MousePosition)
        Dim check = CType(viewInfo.GetItemInfoByPoint(p), CheckedListBoxViewInfo.CheckedItemInfo)
        ' Cancels the change when the pointer is over an item but outside its check box, so
        ' clicking the text does not toggle it; with no item under the pointer, the change goes
        ' ahead.
        If check IsNot Nothing Then e.Cancel = Not check.CheckArgs.Bounds.Contains(p)
    End Sub

End Class
End Namespace
