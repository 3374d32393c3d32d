' Shows an XtraReport in a modal preview dialog where the user sets paper size, orientation,
' margins and scale before it is printed or exported to PDF. QueryUser is the entry point: it
' loads saved page settings from a defined name in the active workbook and applies them to the
' report. It then runs the dialog, carries out the print or PDF export, and writes the final
' settings back to that defined name. Inside the dialog, every control change ends in
' UpdateDialog, which pushes all control values into the report and refreshes the viewer. Text-box
' edits reach UpdateDialog through a 250 ms timer that restarts on each change. Two guards, the
' m_IsInitializing flag and the handle-based IsInitializing property, stop handlers from reacting
' to values the code sets itself.
Option Strict On
Option Explicit On
Option Infer Off

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraReports.UI
Imports System.Drawing.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports Galvator.DT.Core.CustomTypes

Public Class ReportPreview
    Inherits GalvatorDialog

#Region " Fields "

    ''' <summary>
    ''' Report shown in the viewer; UpdateDialog writes every page setting straight into it, so the
    ''' caller's report object keeps the user's changes after the dialog closes.
    ''' </summary>
    Private m_Report As XtraReport
    ''' <summary>
    ''' Raised around any block that sets control values in code, so the change handlers skip
    ''' queuing another update for those values.
    ''' </summary>
    Private m_IsInitializing As Boolean
    ''' <summary>
    ''' Tick is handled on the UI thread; each edit stops and restarts it, so UpdateDialog runs only
    ''' once, 250 ms after the last keystroke.
    ''' </summary>
    Private m_UpdateTimer As Timer
    ''' <summary>
    ''' Set when a paper width or height box is edited; UpdateDialog then rebinds the viewer,
    ''' because the document must be rebuilt for the new page size.
    ''' </summary>
    Private m_PaperSizeUpdated As Boolean

    ''' <summary>True while the dialog is still being built, before its window exists.</summary>
    Private ReadOnly Property IsInitializing As Boolean
        Get
            ' A handle exists only once the window has been created, so this stays True for
            ' everything done inside the constructor.
            Return Not IsHandleCreated
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Returns False only when the dialog is cancelled, and then no page settings are stored. Any
    ''' other close returns True, even if the later save-file or print dialog is dismissed.
    ''' </summary>
    Public Shared Function QueryUser(ByVal p_AddinContext As AddinContext,
                                         ByVal p_Report As XtraReport,
                                         ByVal p_OwnerForm As Form,
                                         ByVal p_ReportDestination As ReportDestinationType) As Boolean

        Dim l_RetVal As Boolean = False

        Dim l_Owner As System.Windows.Forms.Form = p_OwnerForm

        'Remember the last settings used
        Dim l_PageSettings As New ReportPreviewPageSettings
        ' The settings are stored per workbook under this defined name in the active workbook, so
        ' each workbook remembers its own last paper setup.
        Dim l_NameDefinedName As String = "_Galvator_ReportPreview_PageSettings"
        Dim l_SerializedSettings As String = _
            XLWorkbook.DefinedNameGetStringValue(p_AddinContext.ExcelApplication.ActiveWorkbook, l_NameDefinedName, Nothing)
        ReportPreviewPageSettings.RestoreStoredSettings(l_SerializedSettings, l_PageSettings)

        'Apply the settings
        With p_Report
            ' Only Custom paper needs an explicit size; a standard PaperKind sets its own
            ' dimensions.
            .PaperKind = l_PageSettings.PaperKind
            If .PaperKind = PaperKind.Custom Then
                .PageSize = New System.Drawing.Size(l_PageSettings.PageWidth, l_PageSettings.PageHeight)
            End If
            .Landscape = l_PageSettings.PageOrientationLandscape
        End With

        ' Returning from inside the Using block still disposes the dialog.
        Using p_ReportPreview As New ReportPreview(p_AddinContext, p_Report, p_ReportDestination)

            If p_ReportPreview.ShowDialog(l_Owner) = System.Windows.Forms.DialogResult.Cancel Then
                Return l_RetVal
            Else
                l_RetVal = True
                Dim l_Saver As SaveFileDialog

                'Export changes to PDF and save to client PC
                If p_ReportDestination = ReportDestinationType.PDF Then

                    l_Saver = New SaveFileDialog
                    ' The file dialog filter is the localized PDF label followed by the *.pdf
                    ' pattern, with an all-files entry after it.
                    l_Saver.FileName = p_Report.PrintingSystem.ExportOptions.PrintPreview.DefaultFileName
                    Dim l_ExportString As String = p_AddinContext.ResourceString(LocalizedStringCategory.General, _
                                                                                 "DT_Reporting_SavingFileDialog_MiscText_PDFExtension", Nothing, Nothing, Nothing, Nothing)

                    l_Saver.Title = p_AddinContext.ResourceString(LocalizedStringCategory.General, "DT_Reporting_SavingFileDialog_MiscText_SavePDFFile", Nothing, Nothing, Nothing, Nothing)
                    l_Saver.Filter = l_ExportString & "|*.pdf|All files (*.*)|*.*"
                    l_Saver.RestoreDirectory = True

                    If l_Saver.ShowDialog = Windows.Forms.DialogResult.OK Then
                        ' The export runs only when the user confirms a file name; the return
                        ' value is True either way.
                        p_Report.ExportToPdf(l_Saver.FileName, Nothing)
                    End If

                ElseIf p_ReportDestination = ReportDestinationType.Print Then  'Print changes and exit

                    ' PrintTool works on the report's existing printing system, so the margins and
                    ' scale chosen in the preview carry over to the printer.
                    Dim l_PrintTool As New PrintTool(p_Report.PrintingSystem)
                    l_PrintTool.PrintDialog(l_Owner)

                End If

                'Remember the page settings the user has chosen
                With p_Report
                    ' PaperKind is read from the printing system's page settings; UpdateDialog
                    ' always sets it to the same value as the report's PaperKind.
                    l_PageSettings.PaperKind = .PrintingSystem.PageSettings.PaperKind
                    l_PageSettings.PageOrientationLandscape = .Landscape
                    l_PageSettings.PageWidth = .PageWidth
                    l_PageSettings.PageHeight = .PageHeight
                End With
                ' Saved after both printing and export, so the next call to QueryUser starts from
                ' the page setup just used.
                l_SerializedSettings = ReportPreviewPageSettings.GenerateSerializedStringFromSettings(l_PageSettings)
                XLWorkbook.DefinedNameSetStringValue(p_AddinContext.ExcelApplication.ActiveWorkbook, l_NameDefinedName, l_SerializedSettings, False)

            End If
        End Using

        Return l_RetVal
    End Function

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Binds the report to the viewer before SetupControls, because SetupControls reads its initial
    ''' values from the report. The margins handler is attached only after the first preview command
    ''' has run.
    ''' </summary>
    Public Sub New(ByVal p_Context As AddinContext, ByRef p_Report As XtraReport, ByVal p_ReportDestination As ReportDestinationType)
        MyBase.New(p_Context)

        InitializeComponent()

        Select Case p_ReportDestination
            Case ReportDestinationType.Print
                Text = "Print preview"
            Case Else
                Text = "Export preview"
        End Select

        MaximizeBox = True
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable

        ApplySVGButtonImage(DXSimpleButton_NextPage.ImageOptions, SVGButtonImage.NextPage, 16)
        ApplySVGButtonImage(DXSimpleButton_PreviousPage.ImageOptions, SVGButtonImage.PreviousPage, 16)
        DXSimpleButton_NextPage.ToolTip = "Next page"
        DXSimpleButton_PreviousPage.ToolTip = "Previous page"

        HelpButtonVisible = False

        m_UpdateTimer = New Timer
        m_UpdateTimer.Interval = 250
        ' Text-box edits only restart this timer; the Tick handler then does the actual update.
        AddHandler m_UpdateTimer.Tick, AddressOf m_Updatetimer_Tick

        DXDocumentViewer.DocumentSource = p_Report
        m_Report = p_Report
        ExecutePreviewCommand(CType(50, PrintingSystemCommand))
        ' Margins dragged in the viewer come back through this event, so the margin text boxes
        ' stay in step with the preview.
        AddHandler m_Report.PrintingSystem.AfterMarginsChange, AddressOf Report_AfterMarginsChange

        ' Localization is optional; without a Localizer the default captions set above remain.
        If Localizer IsNot Nothing Then
            With Localizer
                Select Case p_ReportDestination
                    Case ReportDestinationType.Print
                        .SetWindowCaption("Print", Nothing, Nothing, Nothing)
                    Case Else
                        .SetWindowCaption("Export", Nothing, Nothing, Nothing)
                End Select
                .SetControlText(PalGroupControlPaper, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalTLPLabel_PaperSize, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalTLPLabel_PageOrientation, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalTLPCheckEditPortraitOrientation, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalTLPCheckEditLandscapeOrientation, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalTLPLabel_PaperWidth, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalTLPLabel_PaperHeight, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalGroupControlPageMargins, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalTLPLabel_MarginTop, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalTLPLabel_MarginBottom, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalTLPLabel_MarginLeft, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalTLPLabel_MarginRight, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalGroupControl_PageScale, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalTextEdit_PagesWide, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' The radio items are cleared first, because SetRadioButtonItems supplies the full
                ' list of scale modes. Index 0 is the zoom-percent mode and index 1 is
                ' fit-to-pages-wide, which matches how UpdateDialog reads SelectedIndex.
                PalRadioGroup_Scale.Properties.Items.Clear()
                .SetRadioButtonItems(PalRadioGroup_Scale, New String() {"Adjustto", "Fitto"})
                .SetControlText(PalTLPLabel_ScaleDescription, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlText(PalTLPLabel_PagesWideDescription, Nothing, Nothing, Nothing, Nothing, Nothing)
                .SetControlTooltip(DXSimpleButton_PreviousPage, Nothing, Nothing, Nothing, Nothing)
                .SetControlTooltip(DXSimpleButton_NextPage, Nothing, Nothing, Nothing, Nothing)
            End With
        End If

        SetupControls()
    End Sub

    Private Sub SetupControls()

        ' Every control value set below would otherwise fire its change handler; the flag makes
        ' them wait for the single UpdateDialog at the end.
        m_IsInitializing = True

        'PaperSizeEnum
        PalEnumCombo_PaperSize.ConfigureEnumItems(Function(p_Value As Integer)
                                                      Return EnumTextHelper.PaperSize(Context, CType(p_Value, PaperKind))
                                                  End Function,
            PaperKind.A2, PaperKind.A3, PaperKind.A4, PaperKind.Letter, PaperKind.Legal, PaperKind.Custom)
        PalEnumCombo_PaperSize.SelectedEnum = m_Report.PaperKind

        ' Report sizes are in hundredths of an inch and the boxes show whole units, so a PageWidth
        ' of 850 is displayed as 8.5.
        PalTextEdit_PaperWidth.EditValue = m_Report.PageWidth / 100
        PalTextEdit_PaperHeight.EditValue = m_Report.PageHeight / 100

        'Orientation
        If (m_Report.Landscape = True) Then
            PalTLPCheckEditLandscapeOrientation.Checked = True
        Else
            PalTLPCheckEditPortraitOrientation.Checked = True
        End If

        'PageMargins
        PalTextEdit_MarginBottom.EditValue = CInt(CDec(m_Report.Margins.Bottom)) / 100
        PalTextEdit_MarginTop.EditValue = CInt(CDec(m_Report.Margins.Top)) / 100
        PalTextEdit_MarginLeft.EditValue = CInt(CDec(m_Report.Margins.Left)) / 100
        PalTextEdit_MarginRight.EditValue = CInt(CDec(m_Report.Margins.Right)) / 100

        'Scale
        PalRadioGroup_Scale.SelectedIndex = 0
        PalTextEdit_PagesWide.EditValue = 1
        PalTextEdit_ZoomScale.EditValue = 100

        m_IsInitializing = False

        ' UpdateDialog does nothing while the window handle is missing, so when this runs from the
        ' constructor it may leave the report unchanged.
        UpdateDialog()
    End Sub
#End Region

#Region " Overrides "

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Protected Overrides Sub OnCancelClick(sender As Object, e As EventArgs)
        MyBase.OnCancelClick(sender, e)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

#End Region

#Region " Public Update "
    ''' <summary>
    ''' Pushes every control value into the report in a fixed order: orientation, paper kind and
    ''' size, margins, then scale. It reloads the viewer only if the paper size was edited, and
    ''' refreshes it last. It returns without doing anything while either guard is set or while the
    ''' viewer is still creating the document.
    ''' </summary>
    Public Sub UpdateDialog()
        If Not (m_IsInitializing _
                Or IsInitializing _
                Or DXDocumentViewer.DocumentIsCreating) Then


            With m_Report
                'Orientation
                .Landscape = PalTLPCheckEditLandscapeOrientation.Checked
                .PrintingSystem.PageSettings.Landscape = PalTLPCheckEditLandscapeOrientation.Checked

                'PaperSizeEnum
                .PaperKind = CType(PalEnumCombo_PaperSize.SelectedEnum, PaperKind)
                .PrintingSystem.PageSettings.PaperKind = .PaperKind

                If .PaperKind = PaperKind.Custom Then

                    ' Box values are rounded to integers before scaling, so a width box of 9
                    ' becomes 900 hundredths.
                    .PageSize = New System.Drawing.Size(CInt(PalTextEdit_PaperWidth.EditValue) * 100, CInt(PalTextEdit_PaperHeight.EditValue) * 100)

                    'Workaround for known DevExpress bug - when custom paper size selected still can't set margins >5/100ths on report preview
                    Dim l_PageSettings As New PageSettings
                    l_PageSettings.PaperSize = New PaperSize("Custom", .PageSize.Width, .PageSize.Height)
                    ' The printing system gets a fresh PageSettings whose paper size matches the
                    ' report, with small fixed margins. The real margins are applied afterwards by
                    ' the PageMargins command below.
                    .PrintingSystem.PageSettings.Assign(l_PageSettings, New Margins(5, 5, 5, 5))


                Else

                    ' For standard paper the boxes just mirror the paper's dimensions, so the
                    ' guard keeps those writes from setting m_PaperSizeUpdated.
                    m_IsInitializing = True
                    PalTextEdit_PaperWidth.EditValue = .PageWidth / 100
                    PalTextEdit_PaperHeight.EditValue = .PageHeight / 100
                    m_IsInitializing = False

                End If

                PalTextEdit_PaperHeight.Enabled = (.PaperKind = PaperKind.Custom)
                PalTextEdit_PaperWidth.Enabled = (.PaperKind = PaperKind.Custom)

                'PageMargins
                Dim l_MarginLeft As Single = CSng(CDbl(PalTextEdit_MarginLeft.EditValue) * 300)
                Dim l_MarginRight As Single = CSng(CDbl(PalTextEdit_MarginRight.EditValue) * 300)
                Dim l_MarginTop As Single = CSng(CDbl(PalTextEdit_MarginTop.EditValue) * 300)
                Dim l_MarginBottom As Single = CSng(CDbl(PalTextEdit_MarginBottom.EditValue) * 300)
                ExecutePreviewCommand(PrintingSystemCommand.PageMargins, New MarginsF(l_MarginLeft, l_MarginRight, l_MarginTop, l_MarginBottom))

                'Scale
                If (PalRadioGroup_Scale.SelectedIndex = 0) Then

                    ' Percent becomes a factor, e.g. 250 gives 2.5. A value of 0 falls back to 1
                    ' (100%) and anything above 3 is capped at 3 (300%). The clamped value is
                    ' written back to the box.
                    Dim l_Factor As Single = CSng(CInt(PalTextEdit_ZoomScale.EditValue) / 100)
                    If l_Factor = 0 Then
                        l_Factor = 1
                    ElseIf (l_Factor > 3) Then  'Max 300% scale
                        l_Factor = 3
                    End If

                    PalTextEdit_ZoomScale.EditValue = l_Factor * 100
                    .PrintingSystem.Document.ScaleFactor = l_Factor

                Else

                    ' In fit mode the printing system picks the scale itself; its resulting factor
                    ' is shown back as a percent, e.g. 0.75 appears as 75.
                    .PrintingSystem.Document.AutoFitToPagesWidth = CInt(PalTextEdit_PagesWide.EditValue)
                    PalTextEdit_ZoomScale.EditValue = CInt(.PrintingSystem.Document.ScaleFactor * 100)

                End If

                PalTextEdit_PagesWide.Enabled = (PalRadioGroup_Scale.SelectedIndex <> 0)
                PalTextEdit_ZoomScale.Enabled = (PalRadioGroup_Scale.SelectedIndex = 0)

            End With

            'If paper size changed, reload the document
            If m_PaperSizeUpdated Then
                ' All top-level controls are disabled while the document source is cleared and set
                ' again, which makes the viewer rebuild the document. Finally re-enables them even
                ' if the rebind throws, but the flag is cleared only when the rebind succeeds.
                Try
                    ToggleControls(False)
                    DXDocumentViewer.DocumentSource = Nothing
                    DXDocumentViewer.DocumentSource = m_Report
                    m_PaperSizeUpdated = False
                Finally
                    ToggleControls(True)
                End Try
            End If

            'Refresh the document viewer
            DXDocumentViewer.Update()
            DXDocumentViewer.Refresh()

        End If
    End Sub

    Private Sub PalEnumCombo_PaperSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalEnumCombo_PaperSize.SelectedIndexChanged
        UpdateDialog()
    End Sub

    Private Sub PalRadioGroup_PageOrientation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalTLPCheckEditPortraitOrientation.CheckedChanged, PalTLPCheckEditLandscapeOrientation.CheckedChanged
        ' Both check boxes raise CheckedChanged on a switch; reacting only to the newly checked
        ' one runs the swap and the update once.
        If CType(sender, CheckEdit).Checked Then
            If Not IsInitializing And Not m_IsInitializing Then
                ' With custom paper, a change of orientation swaps the width and height boxes,
                ' e.g. 8 by 11 becomes 11 by 8. The guard stops that swap from flagging a
                ' paper-size reload.
                If m_Report.PaperKind = PaperKind.Custom Then
                    m_IsInitializing = True
                    Dim l_Height As Integer = CInt(PalTextEdit_PaperHeight.EditValue)
                    PalTextEdit_PaperHeight.EditValue = CInt(PalTextEdit_PaperWidth.EditValue)
                    PalTextEdit_PaperWidth.EditValue = l_Height
                    m_IsInitializing = False
                End If
                UpdateDialog()
            End If
        End If
    End Sub

    Private Sub PalTextEdit_Margin_EditValueChanged(sender As Object, e As EventArgs) Handles PalTextEdit_MarginBottom.EditValueChanged, PalTextEdit_MarginLeft.EditValueChanged, PalTextEdit_MarginRight.EditValueChanged, PalTextEdit_MarginTop.EditValueChanged
        ' Margin, zoom and pages-wide edits all feed the same debounce timer, so typing several
        ' characters causes one update.
        If Not m_IsInitializing And Not IsInitializing Then
            m_UpdateTimer.Stop()
            m_UpdateTimer.Start()
        End If
    End Sub


    Private Sub PalTextEdit_ZoomScale_EditValueChanged(sender As Object, e As EventArgs) Handles PalTextEdit_ZoomScale.EditValueChanged
        If Not m_IsInitializing And Not IsInitializing Then
            m_UpdateTimer.Stop()
            m_UpdateTimer.Start()
        End If
    End Sub

    Private Sub PalTextEdit_PagesWide_EditValueChanged(sender As Object, e As EventArgs) Handles PalTextEdit_PagesWide.EditValueChanged
        If Not m_IsInitializing And Not IsInitializing Then
            m_UpdateTimer.Stop()
            m_UpdateTimer.Start()
        End If
    End Sub


    Private Sub PalTextEdit_PaperSize_EditValueChanged(sender As Object, e As EventArgs) Handles PalTextEdit_PaperWidth.EditValueChanged, PalTextEdit_PaperHeight.EditValueChanged
        ' Unlike the other edit handlers this one checks only m_IsInitializing, so it also marks a
        ' paper-size change while the window handle does not yet exist.
        If Not m_IsInitializing Then
            m_PaperSizeUpdated = True
            m_UpdateTimer.Stop()
            m_UpdateTimer.Start()
        End If
    End Sub

    Private Sub Report_AfterMarginsChange(s As Object, e As MarginsChangeEventArgs)
        ' Viewer margins are divided by 100 for display. A change reported for all sides at once
        ' is ignored, and writing a box value restarts the timer, which applies the margins back
        ' through UpdateDialog.
        Dim l_MarginValue As Integer = CInt(e.Value)
        If Not m_IsInitializing Then
            Select Case e.Side
                Case MarginSide.All
                Case MarginSide.Bottom
                    PalTextEdit_MarginBottom.EditValue = e.Value / 100
                Case MarginSide.Top
                    PalTextEdit_MarginTop.EditValue = e.Value / 100
                Case MarginSide.Left
                    PalTextEdit_MarginLeft.EditValue = e.Value / 100
                Case MarginSide.Right
                    PalTextEdit_MarginRight.EditValue = e.Value / 100
            End Select
        End If
    End Sub


#End Region


    Private Sub PalRadioGroup_Scale_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalRadioGroup_Scale.SelectedIndexChanged
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' The timer is stopped first so it fires only once per burst of edits.
    ''' </summary>
    Private Sub m_Updatetimer_Tick(sender As Object, e As EventArgs)
        m_UpdateTimer.Stop()
        UpdateDialog()
    End Sub

    Private Sub DXSimpleButton_PreviousPage_Click(sender As Object, e As EventArgs) Handles DXSimpleButton_PreviousPage.Click
        ExecutePreviewCommand(DevExpress.XtraPrinting.PrintingSystemCommand.ShowPrevPage)
    End Sub

    Private Sub DXSimpleButton_NextPage_Click(sender As Object, e As EventArgs) Handles DXSimpleButton_NextPage.Click
        ExecutePreviewCommand(DevExpress.XtraPrinting.PrintingSystemCommand.ShowNextPage)
    End Sub

#Region " Re-factor "

    Private Sub ExecutePreviewCommand _
            (ByVal p_Command As PrintingSystemCommand, ByVal ParamArray p_Parameters() As Object)

        ' Commands the viewer cannot run right now, such as moving to a page that does not exist,
        ' are skipped without error.
        If DXDocumentViewer.CanExecCommand(p_Command) Then
            DXDocumentViewer.ExecCommand(p_Command, p_Parameters)
        End If

    End Sub

    ''' <summary>
    ''' Only the form's direct child controls are toggled; nested controls follow their parent's
    ''' Enabled state.
    ''' </summary>
    Private Sub ToggleControls(ByVal p_IsEnabled As Boolean)

        For Each l_Ctrl As Control In Controls
            l_Ctrl.Enabled = p_IsEnabled
        Next

    End Sub


    Private Sub ReportPreview_Load(sender As Object, e As EventArgs) Handles Me.Load
    End Sub

#End Region

End Class
