Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports Microsoft.Office.Interop
Imports System.Text.RegularExpressions
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI


''' <summary>
''' Composite range input. It combines an editor holding the range text, a button for selecting in
''' the workbook and, when multiple ranges are allowed, a button that opens a grid of ranges.
''' InitializeControl must run before use; until then the add-in context, popup control and
''' localizer are Nothing.
''' </summary>
Public Class ExcelRangeSelectorControl

    Public Sub New()

        InitializeComponent()

        ' DesignMode is not yet reliable inside a constructor, so LicenseManager also detects the
        ' designer. The SVG images are applied only at run time.
        If (LicenseManager.UsageMode <> LicenseUsageMode.Designtime) And Me.DesignMode = False Then
            Call SVGImages.ApplySVGButtonImage(DXDefaultExcelRangeSelector.ImageOptions, SVGButtonImage.XLSelect, 16)
            Call SVGImages.ApplySVGButtonImage(DXMultipleExcelRangeSelector.ImageOptions, SVGButtonImage.XLSelectPlus, 16)
        End If

        ' m_UpdateControlSize is False here, so this only applies the text editing style and the
        ' default button state.
        UpdateControl()
    End Sub
    ''' <summary>
    ''' Each call creates a new popup control and adds the popup and timer handlers again, so call
    ''' it once per control before the buttons are used.
    ''' </summary>
    Public Sub InitializeControl(ByVal p_AddinContext As AddinContext, _
                                 Optional p_ExcelRangeSelectorValidationCallback As ExcelRangeSelectorValidationCallback = Nothing, _
                                 Optional p_ContextWorksheet As Excel.Worksheet = Nothing)
        ' Must run before the tooltip properties below are set, because their setters do nothing
        ' while m_CustomPopupControl is Nothing. It takes p_AddinContext because m_AddinContext is
        ' assigned only afterwards.
        InitializePopup(p_AddinContext, p_ExcelRangeSelectorValidationCallback)
        m_AddinContext = p_AddinContext
        m_ContextWorksheet = p_ContextWorksheet
        If m_ContextWorksheet Is Nothing Then
            ' TryCast leaves m_ContextWorksheet Nothing when the active sheet is not a worksheet,
            ' such as a chart sheet.
            m_ContextWorksheet = TryCast(m_AddinContext.ExcelApplication.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
        End If

        m_ExcelRangeSelectorValidationCallback = p_ExcelRangeSelectorValidationCallback
        ' The selector is always validated through DefaultExcelSelectionValidationCallback, which
        ' applies the area and count limits and then defers to the caller's callback.
        m_ExceRangeSelectorControlValidationCallback = AddressOf DefaultExcelSelectionValidationCallback

        DXMainPopup.ShowToolTips = True

        m_Localizer = New FormLocalizer(m_AddinContext, Me, Nothing)
        ' Localize the tooltip of the single range selector button
        m_Localizer.SetControlTooltip(DXDefaultExcelRangeSelector, , , , )
        ' Localize the tooltip of the multi-ranges selector
        m_Localizer.SetControlTooltip(DXMultipleExcelRangeSelector, , , , )
        ' Localize the tooltip of the multi-ranges selector popup control buttons
        AddButton_Tooltip = m_Localizer.ControlToolTip("AddButton", , , , )
        RemoveButton_Tooltip = m_Localizer.ControlToolTip("RemoveButton", , , , )
        MoveUpButton_Tooltip = m_Localizer.ControlToolTip("MoveUp", , , , )
        MoveDownButton_Tooltip = m_Localizer.ControlToolTip("MoveDown", , , , )
        EditRange_Tooltip = m_Localizer.ControlToolTip("EditRange", , , , )
        ' Localize the local Range column header
        RangeColumnHeader_Text = m_Localizer.MiscText("RangeHeader", , , )
        ' Localize the message for the single range grid message
        RemoveRange_Message = m_Localizer.Message("RemoveRange", , , )
        SingleRangeSelectionMessage = m_Localizer.Message("SingleRange", , , )
        SingleRangeSelectionErrorMessage = m_Localizer.Message("SingleRangeError", , , )

        ' EditValueChanged restarts the timer, so the tick fires 250 ms after the last change.
        EditTimer.Interval = 250                                ' Set the timer interval duration
        EditTimer.Enabled = True                                ' Enable the timer
        AddHandler EditTimer.Tick, AddressOf EditorTimer_Tick   ' Handle the timer tick event

        UpdateControl()
    End Sub
    Private Sub InitializePopup(ByVal p_AddinContext As AddinContext, _
                                Optional p_ExcelRangeSelectorValidationCallback As ExcelRangeSelectorValidationCallback = Nothing)

        ' Create a new popup control
        m_CustomPopupControl = New PalExcelRangeSelectorPopupControl(p_AddinContext)

        ' Initialize the popup inside the main popup container
        m_PopupControl = DXMainPopup.Initialize(m_CustomPopupControl, DXMainPopup.PointToClient(DXMainPopup.Location))
        m_CustomPopupControl.Dock = DockStyle.Fill

        ' Set the popup properties
        With DXMainPopup.Properties
            ' Size parameters
            .PopupSizeable = True
            .ShowPopupCloseButton = False
            ' Main popup Aspect
            .ShowPopupShadow = True
        End With

        ' Wire up the callback function to return the main popup value
        AddHandler DXMainPopup.QueryResultValue, AddressOf DXMainPopup_QueryResultValue

        ' Handle the popup opening from the main popup
        AddHandler DXMainPopup.Popup, AddressOf DXMainPopup_Popup

        ' Handle the query event to open the popup 
        AddHandler DXMainPopup.QueryPopUp, AddressOf DXMainPopup_QueryPopup
        AddHandler m_CustomPopupControl.RangeRequest_Query, AddressOf CustomPopupControl_RangeRequest_Query

        ' Handle the query display text event
        AddHandler DXMainPopup.QueryDisplayText, AddressOf DXMainPopup_QueryDisplayText

        ' Handle the popup closure
        AddHandler DXMainPopup.CloseUp, AddressOf DXMainPopup_CloseUp

        ' Handle the query popup closure event
        AddHandler DXMainPopup.QueryCloseUp, AddressOf DXMainPopup_QueryCloseUp

    End Sub
    ''' <summary>
    ''' Layout changes are relative: the default button moves and the editor resizes by the width of
    ''' the multiple-range button. They must therefore run exactly once per change of
    ''' AllowMultipleRangesSelection, which is what m_UpdateControlSize guards. With the designer
    ''' sizes, turning multiple ranges off moves the default button from X 83 to 105 and widens the
    ''' editor from 82 to 104. Turning it back on restores 83 and 82 and puts the multiple button at
    ''' 83 + 22 + 1 + 1 = 107.
    ''' </summary>
    Public Sub UpdateControl()

        ' Check if the control size requires to be updated
        If m_UpdateControlSize Then
            ' Check if the control support multiple ranges selection
            If m_AllowMultipleRangesSelection Then
                ' Add the multiple ranges selector to the control
                Me.Controls.Add(Me.DXMultipleExcelRangeSelector)

                ' update the popup control references
                DXMainPopup.Properties.PopupControl = m_PopupControl

                ' Move the default selector 
                DXDefaultExcelRangeSelector.Location = New System.Drawing.Point(DXDefaultExcelRangeSelector.Location.X - DXMultipleExcelRangeSelector.Width, DXDefaultExcelRangeSelector.Location.Y)
                ' Shrink the size of the popup control
                DXMainPopup.Size = New System.Drawing.Size(DXMainPopup.Size.Width - DXMultipleExcelRangeSelector.Width, DXMainPopup.Size.Height)

                ' Move the multipler ranges selector
                DXMultipleExcelRangeSelector.Location = New System.Drawing.Point(DXDefaultExcelRangeSelector.Location.X + DXDefaultExcelRangeSelector.Width + DXDefaultExcelRangeSelector.Margin.Right + DXMultipleExcelRangeSelector.Margin.Left, DXMultipleExcelRangeSelector.Location.Y)
            Else
                ' Remove the multiple ranges selector to the control
                Me.Controls.Remove(Me.DXMultipleExcelRangeSelector)

                ' update the popup control references
                DXMainPopup.Properties.PopupControl = Nothing

                ' Move the default selector 
                DXDefaultExcelRangeSelector.Location = New System.Drawing.Point(DXDefaultExcelRangeSelector.Location.X + DXMultipleExcelRangeSelector.Width, DXDefaultExcelRangeSelector.Location.Y)
                ' Shrink the size of the popup control
                DXMainPopup.Size = New System.Drawing.Size(DXMainPopup.Size.Width + DXMultipleExcelRangeSelector.Width, DXMainPopup.Size.Height)
            End If

            ' Update boolean variable
            m_UpdateControlSize = False
        End If

        ' Set/Reset the Editing option
        If m_TextEditingAllowed Then
            DXMainPopup.Properties.TextEditStyle = TextEditStyles.Standard
        Else
            DXMainPopup.Properties.TextEditStyle = TextEditStyles.HideTextEditor
        End If

        ' Selecting in the workbook is disabled while the listed ranges span several worksheets.
        DXDefaultExcelRangeSelector.Enabled = Not m_RangesFromDifferentWorksheets
    End Sub
    'this event is raised when the edit value is modified so the timer can track the end of the
    'user's edition
    Private Sub DXMainPopup_EditValueChange(ByVal s As Object, ByVal e As System.EventArgs) _
        Handles DXMainPopup.EditValueChanged
        m_EditedText = True
        ' Restarting only while Enabled leaves the timer alone before InitializeControl and while
        ' the tick handler runs.
        If Not EditTimer Is Nothing AndAlso EditTimer.Enabled Then
            EditTimer.Stop()
            EditTimer.Start()
        End If

        RaiseEvent SelectorText_Changed()
    End Sub
    ' Single Ranges selector
    Private Sub DXDefaultExcelRangeSelector_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DXDefaultExcelRangeSelector.Click
        DefaultExcelSelection()
    End Sub

    ' Muliple Ranges Selector
    Private Sub DXMultipleExcelRangeSelector_MouseDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DXMultipleExcelRangeSelector.MouseDown
        '120606:Only display the popup if there is no ExcelRangeselector on
        If Not m_RangeDefinitionOn Then
            ' Arms QueryCloseUp to reject one close request once the popup is shown.
            m_PopupDisplayed = True
            ' Check if the pop up window is not currently open
            If Not DXMainPopup.IsPopupOpen Then
                ' Parse the current value of the control to the popup
                Dim l_CurrentValue As String = String.Empty
                If Not DXMainPopup.EditValue Is Nothing Then
                    l_CurrentValue = DXMainPopup.EditValue.ToString
                End If

                ' Add addresses to the Popup control
                m_CustomPopupControl.SetState(l_CurrentValue, MaximumAllowedRanges, m_ContextWorksheet)

                ' Display the popup
                DXMainPopup.ShowPopup()
            End If
        End If
    End Sub
    Private Sub DXMainPopup_QueryResultValue(ByVal sender As Object, ByVal e As QueryResultValueEventArgs)
        ' Call the popup control to return the corresponding value
        Dim l_CurrentValue As String = m_CustomPopupControl.GetState
        ' Closing the popup takes the editor value from the grid state, not from the text typed
        ' before opening.
        e.Value = l_CurrentValue
    End Sub
    ''' <summary>
    ''' Handles an add or edit request from the popup grid: the popup is cancelled, the range
    ''' selector runs, then the popup is shown again. m_RangeDefinitionOn is set before CancelPopup,
    ''' so CloseUp keeps the expanded image and the multiple-range button cannot reopen the popup
    ''' meanwhile. Both flags are reset only after Invoke returns.
    ''' </summary>
    Private Sub CustomPopupControl_RangeRequest_Query(ByVal e As ExcelRangeSelectorPopupEventArgs)
        ' Set up the callback delegate
        Dim responseDelegate As ExcelRangeSelectorCallback
        Dim strSheetNameRangeAddress As String = e.StringRange

        ' Process depending on request mode
        Select Case e.RequestMode
            Case ExcelRangeSelector.RangeRequestMode.AddRange
                responseDelegate = AddressOf AddRangeCallback
            Case ExcelRangeSelector.RangeRequestMode.EditRange
                responseDelegate = AddressOf EditRangeCallback
            Case Else
                ' An unknown mode throws before any flag changes, leaving the control state
                ' untouched.
                Throw New System.ComponentModel.InvalidEnumArgumentException
        End Select

        '120606:Turn flag which rajes if a range selection dialog is open 
        m_RangeDefinitionOn = True

        ' Prefixes "=" to a non-empty address, so Sheet1!A1 becomes =Sheet1!A1; an empty address
        ' stays empty.
        If strSheetNameRangeAddress <> String.Empty AndAlso Strings.Left(strSheetNameRangeAddress, 1) <> "=" Then strSheetNameRangeAddress = "=" & strSheetNameRangeAddress
        ' Invoke the ExcelRangeSelector
        Dim args As ExcelRangeSelectorEventArgs = New ExcelRangeSelectorEventArgs(m_AddinContext, responseDelegate, strSheetNameRangeAddress, , AddressOf DefaultExcelSelectionValidationCallback)

        ' Close the popup container 
        DXMainPopup.CancelPopup()
        ' Set the range request mode
        m_RangeRequestMode = e.RequestMode
        ' Fire the event
        args.Invoke()
        ' Showing the popup again raises Popup, which re-arms m_PopupDisplayed.
        DXMainPopup.ShowPopup()

        ' Reset so a later validation from the default button does not subtract an edited entry.
        m_RangeRequestMode = ExcelRangeSelector.RangeRequestMode.None

        '120606:Turn flag which rajes if a range selection dialog is open 
        m_RangeDefinitionOn = False
    End Sub
    Private Sub DXMainPopup_Popup(ByVal sender As Object, ByVal e As EventArgs)
        ' Apply the Expanded button image
        Call SVGImages.ApplySVGButtonImage(DXMultipleExcelRangeSelector.ImageOptions, SVGButtonImage.XLSelectPlusOpen, 16)

        m_PopupDisplayed = True
    End Sub
    Private Sub DXMainPopup_QueryDisplayText(s As Object, e As QueryDisplayTextEventArgs)
        ' Get the dequalified value data
        If e.EditValue IsNot Nothing Then
            ' Dequalify the address
            Dim strAddress As String = e.EditValue.ToString
            ' Only the display text and tooltip drop the context sheet; EditValue keeps the
            ' qualified address. Both quoted and unquoted forms are removed, so with context sheet
            ' My Sheet, 'My Sheet'!A1,Sheet2!B2 shows as A1,Sheet2!B2. Nothing is removed when
            ' m_ContextWorksheet is Nothing.
            If m_ContextWorksheet IsNot Nothing Then
                Dim strCurrentSheetName As String = m_ContextWorksheet.Name
                strAddress = strAddress.Replace("'" & strCurrentSheetName & "'!", "")
                strAddress = Regex.Replace(strAddress, "(?<![\w.])" & Regex.Escape(strCurrentSheetName & "!"), "")
            End If

            e.DisplayText = strAddress

            ' Udpdate the tooltip
            DXMainPopup.ToolTip = strAddress

        End If


    End Sub
    ''' <summary>
    ''' The mask is hidden on every close, including during range definition; only the button image
    ''' depends on m_RangeDefinitionOn.
    ''' </summary>
    Private Sub DXMainPopup_CloseUp(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.CloseUpEventArgs)
        '120601:Make sure this code executes only when QueryDefinition is False (that is, we are not in selection mode
        'from the RangeSelectorPopup grid)
        If Not m_RangeDefinitionOn Then
            ' Apply the default button image
            Call SVGImages.ApplySVGButtonImage(DXMultipleExcelRangeSelector.ImageOptions, SVGButtonImage.XLSelectPlus, 16)
        End If
        ' Hide Maskcontrol
        Dim oParentForm As System.Windows.Forms.Form = Me.FindForm()
        If Not oParentForm Is Nothing AndAlso TypeOf oParentForm Is GalvatorForm Then
            DirectCast(oParentForm, GalvatorForm).HidePopupMask()
        End If

    End Sub
    Private Sub DXMainPopup_QueryPopup(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' The popup spans the editor plus the single selector button; with the designer sizes that
        ' is 82 + 22 + 0 + 1 = 105.
        DXMainPopup.CustomWidth = DXMainPopup.Width + DXDefaultExcelRangeSelector.Width + DXMainPopup.Margin.Right + DXDefaultExcelRangeSelector.Margin.Left
        DXMainPopup.StartingPoint = DXMainPopup.PointToScreen(DXMainPopup.Location)
        ' Display Maskcontrol
        Dim oParentForm As System.Windows.Forms.Form = Me.FindForm()
        If Not oParentForm Is Nothing AndAlso TypeOf oParentForm Is GalvatorForm Then
            DirectCast(oParentForm, GalvatorForm).DisplayPopupMask(Sub()
                                                                   End Sub)
        End If
    End Sub
    ''' <summary>
    ''' Cancels the first close request after each opening. m_PopupDisplayed is set when the popup
    ''' opens and cleared here, so the next request closes it.
    ''' </summary>
    Private Sub DXMainPopup_QueryCloseUp(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If m_PopupDisplayed Then
            m_PopupDisplayed = False
            e.Cancel = True
        End If
    End Sub

    Private Sub EditorTimer_Tick(ByVal s As Object, ByVal e As System.EventArgs)

        ' Disabling during the handler also stops EditValueChanged from restarting the timer.
        ' Re-enabling at the end starts it again, so the tick repeats every 250 ms and typing only
        ' postpones it.
        EditTimer.Stop()
        EditTimer.Enabled = False


        ' This event catchs the start of the user pause and updates the location in the active
        ' selector popup control so the popup location can be pre-selected when the popup is displayed
        If Not DXMainPopup.EditValue Is Nothing Then
            m_EditedText = False
            DXMainPopup.ToolTip = DXMainPopup.EditValue.ToString()  ' get the string selected


            ' Change color of LinkedSelectorButton if single selector text is the same as in Range selector
            ' so the linking satus is shown
            UpdateSingleSelectorButtonStatus(DXMainPopup.EditValue.ToString())
        End If

        EditTimer.Enabled = True
    End Sub

#Region "Default Excel Range Selector Methods"
    ''' <summary>
    ''' In single-range mode only the first parsed range is offered as the starting address,
    ''' together with the single-range prompt. In multiple mode the whole text is converted to local
    ''' syntax with absolute references.
    ''' </summary>
    Private Sub DefaultExcelSelection()

        Dim l_ArrayOfComp() As String
        Dim l_ParsedAddress As String
        Dim strMessage As String = String.Empty

        ' Split by commas
        If Not DXMainPopup.EditValue Is Nothing Then
            l_ParsedAddress = DXMainPopup.EditValue.ToString()
        Else
            l_ParsedAddress = String.Empty
        End If
        l_ArrayOfComp = l_ParsedAddress.Split(CChar(","))

        Dim l_ArrayRanges() As Excel.Range = FormulaUtil.ParseStringToRangeOfArray(m_AddinContext, l_ParsedAddress)

        If Not m_AllowMultipleRangesSelection Then
            ' UBound > 0 means at least two ranges; with exactly one, the typed text is passed
            ' unchanged.
            If Not l_ArrayRanges Is Nothing AndAlso UBound(l_ArrayRanges) > 0 Then
                l_ParsedAddress = XLRange.GetWorkbookDequalifiedAddress(l_ArrayRanges(0), m_AddinContext.ExcelApplication.ActiveWorkbook, False, False, False)
            End If
            strMessage = m_SingleRangeSelectionMessage
        Else
            l_ParsedAddress = FormulaUtil.ParseRangeOfArrayToString(m_AddinContext, l_ArrayRanges, True, True)
        End If
        '120606:Turn flag which rajes if a range selection dialog is open 
        m_RangeDefinitionOn = True
        ' Tells the validation callback to ignore the grid count, since this selection replaces
        ' the whole value.
        m_SimpleSelectorCall = True

        ' Invoke the ExcelRangeSelector
        Dim args As ExcelRangeSelectorEventArgs = New ExcelRangeSelectorEventArgs(m_AddinContext, AddressOf DefaultExcelSelectionCallback, l_ParsedAddress, strMessage, m_ExceRangeSelectorControlValidationCallback)

        ' Fire the event
        args.Invoke()

        '120606:Turn flag which rajes if a range selection dialog is open 
        m_RangeDefinitionOn = False
        m_SimpleSelectorCall = False
    End Sub

    ''' <summary>
    ''' The return value decides whether the selection is accepted. The area and count checks run
    ''' first. The caller's callback is asked only once they pass, and without one the selection is
    ''' accepted.
    ''' </summary>
    Private Function DefaultExcelSelectionValidationCallback(ByVal p_Range As Microsoft.Office.Interop.Excel.Range) As Boolean

        ' The default Excel selector launched from the Default Selector button
        ' by the user marked the p_Range as valid. However this callback needs
        ' to verify if the current selector requires to validate teh range
        ' depending on other conditions besides the bool value. Therefore, this
        ' procedure verifies if the current selector allows multiple ranges
        ' selection and if the number of ranges selected in the default excel
        ' selector complies the maximum number of ranges admited

        If Not m_AllowMultipleRangesSelection Then
            ' If not multiple ranges are allowed, make sure that the range selected does not
            ' have multiple areas
            Dim bResult As Boolean = (p_Range.Areas.Count = 1)
            ' A selection such as A1:B2,D4 has two areas and is rejected here before the caller's
            ' callback runs.
            If Not bResult Then
                m_AddinContext.DisplayFormError(Me.ParentForm, m_SingleRangeSelectionErrorMessage)
                Return bResult
            Else
                ' This callback function (overriding the validation callback function in the caller)
                ' to verify more local condition
                If Not m_ExcelRangeSelectorValidationCallback Is Nothing Then
                    bResult = m_ExcelRangeSelectorValidationCallback.Invoke(p_Range)
                    Return bResult
                End If
            End If
        Else

            ' The total considered for the range count comprise the Grid Count 
            ' plus the number of ares in the selected range.
            Dim l_CountComponents As Integer = 0
            If Not m_SimpleSelectorCall Then
                l_CountComponents = m_CustomPopupControl.CountRanges
            End If
            ' Editing replaces one grid entry, so it is not counted twice.
            If m_RangeRequestMode = ExcelRangeSelector.RangeRequestMode.EditRange Then
                l_CountComponents -= 1
            End If

            ' Example: limit 5, four ranges in the grid, editing one of them. 4 - 1 + 2 areas = 5
            ' passes, while 3 areas gives 6 and is rejected.
            If l_CountComponents + p_Range.Areas.Count > m_MaximumAllowedRanges Then
                m_AddinContext.DisplayFormError(Me.ParentForm, m_Localizer.Message("RangesLimitError", m_MaximumAllowedRanges.ToString), , , )
                Return False
            End If


            If Not m_ExcelRangeSelectorValidationCallback Is Nothing Then
                Return m_ExcelRangeSelectorValidationCallback.Invoke(p_Range)
            End If

        End If

        ' The default checks for the calling control are checked
        Return True

    End Function

    ' This callback function strips the selected range string of all undesired 
    ' parameters such as sheet name and $ signs
    Private Sub DefaultExcelSelectionCallback(ByVal p_Range As Microsoft.Office.Interop.Excel.Range)

        ' Parse to its components
        Dim ArrayRanges() As Excel.Range = XLRange.ArrayOfRangesFromRange(m_AddinContext, p_Range)
        'Conditional to comply with multiple ranges consideration
        If Not ArrayRanges Is Nothing AndAlso UBound(ArrayRanges) > 0 Then
            ' Parse the address to a formula string with local commas
            Dim RangeReference As String = FormulaUtil.ParseRangeOfArrayToString(m_AddinContext, ArrayRanges, True, False)
            ' Remove the leading "=" sign, if any
            RangeReference = StringUtil.RemoveLeadingString(RangeReference, "=")
            ' Several areas are joined in relative local form without the leading "="; setting
            ' EditValue also raises SelectorText_Changed.
            Me.DXMainPopup.EditValue = RangeReference
        Else
            ' A single range is stored as its address dequalified against the active workbook.
            Me.DXMainPopup.EditValue = XLRange.GetWorkbookDequalifiedAddress(p_Range, m_AddinContext.ExcelApplication.ActiveWorkbook, True, False, False)
        End If


    End Sub

#End Region
#Region "Custom Popup Control"

    Private Sub AddRangeCallback(ByVal p_Range As Microsoft.Office.Interop.Excel.Range)
        ' Add Range
        m_CustomPopupControl.AddRangeGrid(p_Range)
    End Sub

    Private Sub EditRangeCallback(ByVal p_Range As Microsoft.Office.Interop.Excel.Range)
        ' Update the Range
        m_CustomPopupControl.EditRangeGrid(p_Range)

    End Sub

#End Region

#Region "Parse update values"
    ' Close the Excel Range Selector popup
    Private Sub ClosePopup()
        ' Close popup                
        DXMainPopup.ClosePopup()
        ' A bug in Devexpress 13.1 prevents tracking down the main container for a popup created on the fly
        DirectCast(DXMainPopup.GetPopupEditForm, System.Windows.Forms.Form).Close()
    End Sub

    ''' <summary>
    ''' Caches the parsed ranges in m_SelectedRanges. The array overload below leaves that field
    ''' alone, so its callers set the field themselves, as MaximumAllowedRanges does.
    ''' </summary>
    Private Function ParseUpdateEditorValue(ByVal p_value As String) As String

        ' Update the class level array
        Me.m_SelectedRanges = FormulaUtil.ParseStringToRangeOfArray(m_AddinContext, p_value)
        ' Call the procedure to update the values of the control
        Return ParseUpdateEditorValue(Me.m_SelectedRanges)

    End Function

    Private Function ParseUpdateEditorValue(ByVal p_ArrayRange() As Excel.Range) As String

        ' Protection against multiple values
        Dim strefs As String = FormulaUtil.ParseRangeOfArrayToString(m_AddinContext, p_ArrayRange, True, False)

        ' Get rid of any = sign
        strefs = StringUtil.RemoveLeadingString(strefs, "=")

        ' Set the value of the Editor control
        DXMainPopup.EditValue = strefs
        ' Update tooltip
        DXMainPopup.ToolTip = strefs

        ' Return the string value
        Return strefs
    End Function

    ''' <summary>
    ''' Re-parses the current text on each call and overwrites m_SelectedRanges; the arguments
    ''' choose local syntax and absolute references.
    ''' </summary>
    Public Function GetParsedStringOfSelectedRange(ByVal p_Local As Boolean, Optional p_AbsoluteRange As Boolean = False) As String
        Dim strSelectedString As String = Me.Value

        ' Since the string value stored in the edit control may have back slash features that do not require parsing again
        m_SelectedRanges = FormulaUtil.ParseStringToRangeOfArray(m_AddinContext, strSelectedString)

        ' Parse and return the array as a string using the main parameters
        Return FormulaUtil.ParseRangeOfArrayToString(m_AddinContext, m_SelectedRanges, p_Local, p_AbsoluteRange)

    End Function

    ''' <summary>
    ''' Blank or whitespace-only text becomes an empty value. Otherwise only the first parsed range
    ''' is kept, and if parsing yields nothing EditValue is left as typed.
    ''' </summary>
    Private Sub UpgradeToSingleRange()
        ' If multiple range selection is not supported, just select the first element
        If DXMainPopup.EditValue Is Nothing OrElse Trim(DXMainPopup.EditValue.ToString()) = String.Empty Then
            m_SelectedRanges = Nothing
            DXMainPopup.EditValue = String.Empty
            Exit Sub
        End If

        m_SelectedRanges = FormulaUtil.ParseStringToRangeOfArray(m_AddinContext, DXMainPopup.EditValue.ToString())
        If Not m_SelectedRanges Is Nothing AndAlso m_SelectedRanges.Length <> 0 Then
            Dim l_ArrayaSingleRange(0) As Excel.Range
            l_ArrayaSingleRange(0) = m_SelectedRanges(0)

            UpgradeControlValuesFromArray(l_ArrayaSingleRange)
        End If
    End Sub

    Private Sub UpgradeControlValuesFromArray(ByVal p_Array() As Excel.Range)
        Dim strRef As String = FormulaUtil.ParseRangeOfArrayToString(m_AddinContext, p_Array, True, False)
        m_SelectedRanges = p_Array
        DXMainPopup.EditValue = StringUtil.RemoveLeadingString(strRef, "=")
    End Sub

    Private Sub UpdateSingleSelectorButtonStatus(ByVal p_SelectedString As String)

        ' Check if the range is valid or enabled for validation
        Dim bOutOfRange As Boolean = False

        If Not m_AllowMultipleRangesSelection Then
            m_RangesFromDifferentWorksheets = False
            DXDefaultExcelRangeSelector.Enabled = True
            Exit Sub
        End If

        Dim oRangeList As List(Of Excel.Range)
        Try
            oRangeList = FormulaUtil.ParseStringToRangeOfArray(m_AddinContext, p_SelectedString).ToList
            ' Sheets are compared by Name only, so two sheets with the same name count as one.
            ' Sheet1!A1,Sheet2!B2 gives two names and disables the default button.
            bOutOfRange = oRangeList.Select(Function(x) XLRange.ParentWorksheet(x).Name).Distinct.Count > 1
        Catch
            ' Exit Sub still runs the Finally block. So text that cannot be parsed, including a
            ' Nothing result that makes ToList throw, clears the cross-sheet flag and re-enables
            ' the default button.
            Exit Sub
        Finally
            m_RangesFromDifferentWorksheets = bOutOfRange
            DXDefaultExcelRangeSelector.Enabled = Not m_RangesFromDifferentWorksheets
        End Try

    End Sub
#End Region


#Region "Citools Properties, Subroutines and functions"

    ''' <summary>
    ''' m_UpdateControlSize is set only when the value actually changes, because UpdateControl
    ''' shifts the layout by relative amounts. Turning multiple ranges off also trims the value to
    ''' its first range.
    ''' </summary>
    <Browsable(True),
     Description("Determines if the control supports multiple ranges selection.")>
    Public Property AllowMultipleRangesSelection() As Boolean
        Get
            Return m_AllowMultipleRangesSelection
        End Get
        Set(ByVal Value As Boolean)

            ' Check if the Value parameter is different to the current value of m_AllowMultipleRangesSelection
            ' variable to mark the flag to update the control size
            m_UpdateControlSize = (Value <> m_AllowMultipleRangesSelection)

            m_AllowMultipleRangesSelection = Value

            ' If multiple range selection is not supported with this control, you need to
            ' enforece only 1 range value
            If Not m_AllowMultipleRangesSelection Then
                m_AllowRangesFromDifferentWorksheets = False
                UpgradeToSingleRange()
            End If

            ' Update the internal controls according to the new value
            UpdateControl()
        End Set
    End Property


    <Browsable(False)>
    Public Property DefaultExcelSelector_Tooltip() As String
        Get
            Return Me.DXDefaultExcelRangeSelector.ToolTip
        End Get
        Set(ByVal value As String)
            Me.DXDefaultExcelRangeSelector.ToolTip = value
        End Set
    End Property

    <Browsable(False)>
    Public Property CompositeExcelSelector_Tooltip() As String
        Get
            Return Me.DXMultipleExcelRangeSelector.ToolTip
        End Get
        Set(ByVal value As String)
            Me.DXMultipleExcelRangeSelector.ToolTip = value
        End Set
    End Property

    Public Property TextEditingAllowed() As Boolean
        Get
            Return m_TextEditingAllowed
        End Get
        Set(ByVal Value As Boolean)
            m_TextEditingAllowed = Value
            If Value Then
                DXMainPopup.Properties.TextEditStyle = TextEditStyles.Standard
            Else
                DXMainPopup.Properties.TextEditStyle = TextEditStyles.HideTextEditor
            End If
        End Set
    End Property

    ''' <summary>
    ''' These popup texts live on the popup control. Before InitializeControl creates it, getters
    ''' return an empty string and setters are ignored.
    ''' </summary>
    <Browsable(False)>
    Public Property AddButton_Tooltip() As String
        Get
            If m_CustomPopupControl Is Nothing Then Return ""
            Return m_CustomPopupControl.AddButton_Tooltip
        End Get
        Set(ByVal Value As String)
            If Not m_CustomPopupControl Is Nothing Then m_CustomPopupControl.AddButton_Tooltip = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property RemoveButton_Tooltip() As String
        Get
            If m_CustomPopupControl Is Nothing Then Return ""
            Return m_CustomPopupControl.RemoveButton_Tooltip
        End Get
        Set(ByVal Value As String)
            If Not m_CustomPopupControl Is Nothing Then m_CustomPopupControl.RemoveButton_Tooltip = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property MoveUpButton_Tooltip() As String
        Get
            If m_CustomPopupControl Is Nothing Then Return ""
            Return m_CustomPopupControl.MoveUpButton_Tooltip
        End Get
        Set(ByVal Value As String)
            If Not m_CustomPopupControl Is Nothing Then m_CustomPopupControl.MoveUpButton_Tooltip = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property MoveDownButton_Tooltip() As String
        Get
            If m_CustomPopupControl Is Nothing Then Return ""
            Return m_CustomPopupControl.MoveDownButton_Tooltip
        End Get
        Set(ByVal Value As String)
            If Not m_CustomPopupControl Is Nothing Then m_CustomPopupControl.MoveDownButton_Tooltip = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property EditRange_Tooltip() As String
        Get
            If m_CustomPopupControl Is Nothing Then Return String.Empty
            Return m_CustomPopupControl.EditRange_Tooltip
        End Get
        Set(ByVal Value As String)
            If Not m_CustomPopupControl Is Nothing Then m_CustomPopupControl.EditRange_Tooltip = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property RemoveRange_Message() As String
        Get
            If m_CustomPopupControl Is Nothing Then Return String.Empty
            Return m_CustomPopupControl.DeleteRange_Message
        End Get
        Set(ByVal Value As String)
            If Not m_CustomPopupControl Is Nothing Then m_CustomPopupControl.DeleteRange_Message = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property RangeColumnHeader_Text() As String
        Get
            If m_CustomPopupControl Is Nothing Then Return String.Empty
            Return m_CustomPopupControl.RangeColumnHeader
        End Get
        Set(ByVal Value As String)
            If Not m_CustomPopupControl Is Nothing Then m_CustomPopupControl.RangeColumnHeader = Value
        End Set
    End Property

    ''' <summary>
    ''' Every read re-parses the editor text and overwrites m_SelectedRanges, so the result always
    ''' follows the current text.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property SelectedRanges() As Excel.Range()
        Get
            ' Get the string value
            Dim strSelectedString As String = Nothing
            If Not Me.DXMainPopup.EditValue Is Nothing Then strSelectedString = DXMainPopup.EditValue.ToString()
            ' Update the focal array values
            Me.m_SelectedRanges = FormulaUtil.ParseStringToRangeOfArray(m_AddinContext, strSelectedString)

            Return m_SelectedRanges
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the raw editor text. The setter normalises it through
    ''' ParseUpdateEditorValue, so the text read back can differ from the text set.
    ''' </summary>
    <Browsable(False)>
    Public Property Value() As String
        Get
            If Me.DXMainPopup.EditValue Is Nothing Then
                Return String.Empty
            Else
                Return Me.DXMainPopup.EditValue.ToString
            End If
        End Get
        Set(ByVal p_value As String)
            ParseUpdateEditorValue(p_value)
        End Set
    End Property

    <Browsable(False)>
    Public Property SingleRangeSelectionMessage() As String
        Get
            Return m_SingleRangeSelectionMessage
        End Get
        Set(ByVal Value As String)
            m_SingleRangeSelectionMessage = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property SingleRangeSelectionErrorMessage() As String
        Get
            Return m_SingleRangeSelectionErrorMessage
        End Get
        Set(ByVal Value As String)
            m_SingleRangeSelectionErrorMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Values below 2 throw; the default is 100. The new limit reaches the popup grid through
    ''' SetState the next time the popup opens.
    ''' </summary>
    <Browsable(False)>
    Public Property MaximumAllowedRanges() As Integer
        Get
            Return m_MaximumAllowedRanges
        End Get
        Set(ByVal Value As Integer)
            ' Protection against invalid values to prevent the disappearance of the
            ' Multiple ranges column in the grid
            If Value < 2 Then
                Throw New ArgumentOutOfRangeException("The value must be greater than " & (2).ToString)
            End If

            ' The maximum number of columns of this control resides on the containing popup control.
            m_MaximumAllowedRanges = Value

            ' Verify if the current related superior window has ranges assigned that exceed the mximum allowed
            If Not SelectedRanges Is Nothing AndAlso SelectedRanges.Length > Value Then
                ' Shrink the array to the maximum allowed
                Dim TruncatedRangeArray(Value - 1) As Excel.Range
                ' m_SelectedRanges was refreshed by the SelectedRanges read in the If above, so
                ' copying from it keeps the first Value ranges. With 5 ranges and Value 3, the
                ' editor keeps ranges 1 to 3.
                Array.Copy(m_SelectedRanges, 0, TruncatedRangeArray, 0, Value)
                ParseUpdateEditorValue(TruncatedRangeArray)


                ' Update the array
                m_SelectedRanges = TruncatedRangeArray
            End If
        End Set
    End Property

#End Region
#Region "Validation Methods"
    ''' <summary>
    ''' Nothing, or any Nothing entry, means part of the text did not resolve to a range; an empty
    ''' array passes.
    ''' </summary>
    Public Function ValidateSelectedRanges() As Boolean

        ' Read the values of the current selected ranges and verify no nulls are returned
        ' which defines the selected ranges are not valid
        Dim oSelectedRanges As Excel.Range() = Me.SelectedRanges
        If oSelectedRanges Is Nothing Then Return False

        For Each oRange As Excel.Range In oSelectedRanges
            If oRange Is Nothing Then Return False
        Next

        Return True
    End Function

#End Region
#Region "Private Members"
    Private m_PopupControl As DevExpress.XtraEditors.PopupContainerControl
    Private WithEvents m_CustomPopupControl As PalExcelRangeSelectorPopupControl
    ' Inherited properties from TextEditComponent
    ' Since this client control is a composite of other controls, enable these inherit properties to harbor the deprecating
    ' Citools properties 
    Private m_AllowMultipleRangesSelection As Boolean = True
    Private m_AllowRangesFromDifferentWorksheets As Boolean = True
    Private m_TextEditingAllowed As Boolean = True

    Private m_AddinContext As AddinContext

    Private m_UpdateControlSize As Boolean

    Private m_SelectedRanges() As Excel.Range
    Private m_ExcelRangeSelectorValidationCallback As ExcelRangeSelectorValidationCallback
    Private m_ExceRangeSelectorControlValidationCallback As ExcelRangeSelectorValidationCallback

    Private m_Localizer As FormLocalizer

    Private m_AllowRangesFromMultipleWorksheets As Boolean
    Private m_SingleRangeSelectionMessage As String
    Private m_SingleRangeSelectionErrorMessage As String
    Private m_PopupMaxWidth As Integer = -1
    Private m_ContextWorksheet As Excel.Worksheet
    ''' <summary>
    ''' True only while a range selection is being invoked from the default button or the popup
    ''' grid.
    ''' </summary>
    Private m_RangeDefinitionOn As Boolean = False

    Private m_MaximumAllowedRanges As Integer = 100

    Private m_SimpleSelectorCall As Boolean = False

    ''' <summary>
    ''' EditRange only while a grid edit is being selected, so validation subtracts the entry being
    ''' replaced.
    ''' </summary>
    Private m_RangeRequestMode As ExcelRangeSelector.RangeRequestMode

    Private m_PopupDisplayed As Boolean = False

    Private m_RangesFromDifferentWorksheets As Boolean = False

    Private m_EditedText As Boolean = False

#End Region
#Region " Events "

    ''' <summary>
    ''' Raised on every EditValue change, including values set in code.
    ''' </summary>
    Public Event SelectorText_Changed()

#End Region

End Class
