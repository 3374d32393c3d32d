''' <summary>
''' A user control that edits the general options of a report: whether to include graphs, the
''' distribution display format, the cumulative overlay and the sensitivity calculation method. The
''' main constructor must run first. It localizes the captions, fills the three enum dropdowns,
''' stores the report type and the license flags, and then calls UpdateControl, which collapses the
''' table rows that this report type does not use. The host calls UpdateControlStatus whenever the
''' layout style or simulation count changes, and after the raised change events, to re-enable or
''' disable the editors and show the licensing warning. The interface properties read and write the
''' editor selections directly, and the handlers at the end forward each editor change as an
''' interface event.
''' </summary>
Public Class PalReportGeneralOptions
    Implements IReportGeneralOptions

#Region " Constructors"

    ''' <summary>
    ''' Fixed at construction. UpdateControl and the outer switch of UpdateControlStatus branch on
    ''' this value, not on the layout style passed to UpdateControlStatus.
    ''' </summary>
    Private m_ReportType As Main.ReportType
    Private m_Localizer As DT.CoreUI.FormLocalizer

    Private m_NumberOfSimulations As Integer
    ''' <summary>
    ''' The values offered in the distribution format dropdown. The DistributionFormat setter also
    ''' uses this list to decide whether a value can be selected.
    ''' </summary>
    Private m_DistributionFormat As List(Of Integer)
    ''' <summary>
    ''' Captured once in the constructor and read through the private licensing properties.
    ''' UpdateControlStatus uses them to decide whether the sensitivity warning shows.
    ''' </summary>
    Private m_SupportedSensitivityAnalysis_RegressionMappedValues As Boolean
    Private m_SupportedSensitivityAnalysis_ContributionToVariance As Boolean

    ''' <summary>
    ''' Builds only the designer controls. The report type, localizer, dropdown items and license
    ''' flags stay at their defaults, and no rows are hidden.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' The context supplies both the localized texts and the license checks. Assigning the report
    ''' type before the final UpdateControl call matters, because that call chooses which rows to
    ''' hide from it.
    ''' </summary>
    Public Sub New(ByVal p_ReportOptionsFor As Main.ReportType, ByVal p_Context As Main.RiskContext, p_NumberOfSimulations As Integer)
        InitializeComponent()
        m_ReportType = p_ReportOptionsFor
        m_Localizer = New DT.CoreUI.FormLocalizer(p_Context, Me, Nothing)
        m_NumberOfSimulations = p_NumberOfSimulations
        ' Any localization not handled automatically should go here
        m_Localizer.SetControlText(DXGroupOptionsDetailedStatisticsOptions, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The tooltip and title are set here, but the group shows its warning only when
        ' UpdateControlStatus sets ShowWarning.
        m_Localizer.SetGroupWarningToolTip(DXGroupOptionsDetailedStatisticsOptions, Nothing, Nothing, Nothing, Nothing)
        m_Localizer.SetGroupWarningToolTipTitle(DXGroupOptionsDetailedStatisticsOptions, Nothing, Nothing, Nothing, Nothing)
        m_Localizer.SetControlText(PalTLPCheckEditIncludeGraphs, Nothing, Nothing, Nothing, Nothing, Nothing)
        m_Localizer.SetControlText(PalTLPLabelDistributionFormat, Nothing, Nothing, Nothing, Nothing, Nothing)
        m_Localizer.SetControlText(PalTLPLabelCumulativeOverlay, Nothing, Nothing, Nothing, Nothing, Nothing)
        m_Localizer.SetControlText(PalTLPLabelSensitivityCalculationMethod, Nothing, Nothing, Nothing, Nothing, Nothing)

        'Setup content of enum list 
        m_DistributionFormat = New List(Of Integer)
        m_DistributionFormat.Add(Main.DistDisplayFormat.RelativeFrequency)
        m_DistributionFormat.Add(Main.DistDisplayFormat.RelativeFrequency)
        m_DistributionFormat.Add(Main.DistDisplayFormat.Density)
        m_DistributionFormat.Add(Main.DistDisplayFormat.DiscreteProbability)
        m_DistributionFormat.Add(Main.DistDisplayFormat.CumulativeAscending)
        m_DistributionFormat.Add(Main.DistDisplayFormat.CumulativeDescending)
        'Setup content of combobox
        PalEnumDistributionFormat.ConfigureEnumItems(
            Function(p_Value As Integer) Main.EnumText.DistDisplayFormat(p_Context, CType(p_Value, Main.DistDisplayFormat), False),
                                   m_DistributionFormat)
        ' RelativeFrequency is the default distribution format, ChangeInOutputStatistic the
        ' default sensitivity method and None the default overlay, so a fresh control reports
        ' these until changed.
        PalEnumDistributionFormat.SelectedEnum = Main.DistDisplayFormat.RelativeFrequency
        PalEnumCumulativeOverlayType.ConfigureEnumItems(
            Function(p_Value As Integer) Main.EnumText.DistSecondaryAxisOverlay(p_Context, CType(p_Value, Main.DistSecondaryAxisOverlay), False),
                                    {Main.DistSecondaryAxisOverlay.None, Main.DistSecondaryAxisOverlay.CumulativeDescending, Main.DistSecondaryAxisOverlay.CumulativeAscending})
        PalEnumCumulativeOverlayType.SelectedEnum = Main.DistSecondaryAxisOverlay.None
        PalEnumSensitivitiesSelection.ConfigureEnumItems(
            Function(p_Value As Integer) Main.EnumText.SensitivityTornadoFormat(p_Context, CType(p_Value, Main.SensitivityTornadoFormat), False),
                                    {Main.SensitivityTornadoFormat.ChangeInOutputStatistic, Main.SensitivityTornadoFormat.RegressionCoefficients, Main.SensitivityTornadoFormat.RegressionMappedValues,
                                     Main.SensitivityTornadoFormat.CorrelationCoefficients, Main.SensitivityTornadoFormat.ContributionToVariance})
        'Set default values
        PalEnumSensitivitiesSelection.SelectedEnum = Main.SensitivityTornadoFormat.ChangeInOutputStatistic
        'Set Button Image
        DT.CoreUI.SVGImages.ApplySVGButtonImage(SimpleButtonSensitivitiesDefinition.ImageOptions, DT.CoreUI.SVGButtonImage.Help, 16)
        ' DirectCast fails with InvalidCastException if the context is not an AddinContext, so the
        ' constructor needs that concrete context type.
        m_SupportedSensitivityAnalysis_RegressionMappedValues = DirectCast(p_Context, DT.XLUtil.AddinContext).PackFeatureIsLicensed(DT.Core.PackFeature.SensitivityAnalysis_RegressionMappedValues)
        m_SupportedSensitivityAnalysis_ContributionToVariance = DirectCast(p_Context, DT.XLUtil.AddinContext).PackFeatureIsLicensed(DT.Core.PackFeature.SensitivityAnalysis_ContributionToVariance)
        ' Lays out the rows for m_ReportType. It does not set Enabled states; those wait for the
        ' first UpdateControlStatus call.
        UpdateControl()
    End Sub


#End Region


#Region " Interface Definitions "

    Public Property DistributionFormat As Main.DistDisplayFormat Implements IReportGeneralOptions.DistributionFormat
        Get
            Return CType(PalEnumDistributionFormat.SelectedEnum, Main.DistDisplayFormat)
        End Get
        Set(value As Main.DistDisplayFormat)
            ' A value missing from m_DistributionFormat is not passed to the editor. Instead the
            ' first item is selected, and the constructor filled that from RelativeFrequency.
            If Array.IndexOf(m_DistributionFormat.ToArray(), CInt(value)) <> -1 Then
                PalEnumDistributionFormat.SelectedEnum = CInt(value)
            Else
                PalEnumDistributionFormat.SelectedIndex = 0
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike DistributionFormat, the value goes to the editor without a check against the three
    ''' overlay values configured in the constructor.
    ''' </summary>
    Public Property CumulativeOverlayType As Main.DistSecondaryAxisOverlay Implements IReportGeneralOptions.CumulativeOverlayType
        Get
            Return CType(PalEnumCumulativeOverlayType.SelectedEnum, Main.DistSecondaryAxisOverlay)
        End Get
        Set(value As Main.DistSecondaryAxisOverlay)
            PalEnumCumulativeOverlayType.SelectedEnum = value
        End Set
    End Property

    ''' <summary>
    ''' Besides being an option, this check box drives whether the distribution and overlay editors
    ''' are enabled for the statistics report types in UpdateControlStatus.
    ''' </summary>
    Public Property IncludeGraphs As Boolean Implements IReportGeneralOptions.IncludeGraphs
        Get
            Return PalTLPCheckEditIncludeGraphs.Checked
        End Get
        Set(value As Boolean)
            PalTLPCheckEditIncludeGraphs.Checked = value
        End Set
    End Property

    Public Property SensitivitiesSelection As Main.SensitivityTornadoFormat Implements IReportGeneralOptions.SensitivitiesSelection
        Get
            Return CType(PalEnumSensitivitiesSelection.SelectedEnum, Main.SensitivityTornadoFormat)
        End Get
        Set(value As Main.SensitivityTornadoFormat)
            PalEnumSensitivitiesSelection.SelectedEnum = value
        End Set
    End Property

#End Region

#Region " Event Definitions "

    ''' <summary>
    ''' Each event is raised only by the editor handlers at the end of the class. The four Change
    ''' events carry no arguments, so listeners read the properties to learn the new state.
    ''' </summary>
    Public Event SensitivitiesDefinition_Click As IReportGeneralOptions.SensitivitiesDefinition_ClickEventHandler Implements IReportGeneralOptions.SensitivitiesDefinition_Click
    Public Event ChangeReportLayout As IReportGeneralOptions.ChangeReportLayoutEventHandler Implements IReportGeneralOptions.ChangeReportLayout
    Public Event ChangeDistributionFormatSelection As IReportGeneralOptions.ChangeDistributionFormatSelectionEventHandler Implements IReportGeneralOptions.ChangeDistributionFormatSelection
    Public Event ChangeOverlayTypeSelection As IReportGeneralOptions.ChangeOverlayTypeSelectionEventHandler Implements IReportGeneralOptions.ChangeOverlayTypeSelection
    Public Event ChangeSensitivitiesSelection As IReportGeneralOptions.ChangeSensitivitiesSelectionEventHandler Implements IReportGeneralOptions.ChangeSensitivitiesSelection
    Public Event ChangeIncludeGraphState As IReportGeneralOptions.ChangeIncludeGraphStateEventHandler Implements IReportGeneralOptions.ChangeIncludeGraphState

#End Region

#Region " Update Control"


    ''' <summary>
    ''' Works in two passes. It restores every row, then collapses the rows listed for the report
    ''' type. For example, InputsV8 collapses the include-graphs row and the sensitivity row,
    ''' leaving the distribution format and overlay rows. A report type not listed hides nothing.
    ''' </summary>
    Public Sub UpdateControl() Implements IReportGeneralOptions.UpdateControl
        'Reset all component to original state
        ResetTableLayout()
        'Get the reportType
        'process the visibility of all control based on the selected item
        Dim hideOptionList As List(Of Integer) = New List(Of Integer)(4)

        Select Case m_ReportType
            Case Main.ReportType.OutputsV8
                ' GetRow turns a control into its row index, so hiding targets the whole row,
                ' including any label or editor that shares it with this control.
                hideOptionList.Add(TableLayoutPanelOptions.GetRow(PalTLPCheckEditIncludeGraphs))
            Case Main.ReportType.InputsV8
                hideOptionList.Add(TableLayoutPanelOptions.GetRow(PalTLPCheckEditIncludeGraphs))
                hideOptionList.Add(TableLayoutPanelOptions.GetRow(PalTLPLabelSensitivityCalculationMethod))
            Case Main.ReportType.DetailedStatisticsV8
                hideOptionList.Add(TableLayoutPanelOptions.GetRow(PalTLPLabelSensitivityCalculationMethod))
            Case Main.ReportType.SummaryStatisticsV8
                hideOptionList.Add(TableLayoutPanelOptions.GetRow(PalTLPLabelSensitivityCalculationMethod))
            Case Main.ReportType.SensitivitiesV8
                hideOptionList.Add(TableLayoutPanelOptions.GetRow(PalTLPCheckEditIncludeGraphs))
                hideOptionList.Add(TableLayoutPanelOptions.GetRow(PalTLPLabelDistributionFormat))
                hideOptionList.Add(TableLayoutPanelOptions.GetRow(PalTLPLabelCumulativeOverlay))
        End Select
        'Now for each control that should not be visible completely remove row from tablelayout list
        For Each currentitem In hideOptionList
            ' An absolute height of zero removes the row's space from the layout. ResetTableLayout
            ' switches it back to percent sizing on the next call, so calling this method again is
            ' safe.
            TableLayoutPanelOptions.RowStyles(currentitem).SizeType = Windows.Forms.SizeType.Absolute
            TableLayoutPanelOptions.RowStyles(currentitem).Height = 0
            DialogUtilities.HideRowControls(currentitem, TableLayoutPanelOptions, True)
        Next

        'Set the tablelayout height to auto so it depends on what items are visible
        TableLayoutPanelOptions.AutoSize = True
        ' With AutoSize on, the panel height follows only the rows still visible. Docking it to
        ' the top keeps the collapsed space from showing as a gap above the remaining options.
        TableLayoutPanelOptions.Dock = DockStyle.Top
    End Sub

    ''' <summary>
    ''' p_ReportType is a layout style, not a Main.ReportType. The outer switch still uses
    ''' m_ReportType, and the layout style only refines the result within each report type.
    ''' </summary>
    Public Sub UpdateControlStatus(p_ReportType As DT.Reporting.ReportUniversalLayoutStyle, p_NumberOfSimulations As Integer) Implements IReportGeneralOptions.UpdateControlStatus
        Dim loc_DistributionFormatEnabled As Boolean = True
        Dim loc_IncludeGraphEnabled As Boolean = True
        Dim loc_SensitivitiesSelection As Boolean = True
        Dim loc_CumulativeOverlayEnabled As Boolean = True
        'Enable all button as default
        'Now Based on report layout disable some buttons according to 
        ResetButtonEnableStatus()

        Select Case m_ReportType
            Case Main.ReportType.OutputsV8
                Select Case p_ReportType
                    Case DT.Reporting.ReportUniversalLayoutStyle.OutputsLargeTables, DT.Reporting.ReportUniversalLayoutStyle.OutputsLargeTables
                        'Only Selection-based report has no graphs
                        loc_DistributionFormatEnabled = False
                        loc_CumulativeOverlayEnabled = False
                    Case DT.Reporting.ReportUniversalLayoutStyle.OutputsLargeTables, DT.Reporting.ReportUniversalLayoutStyle.OutputsLargeTables
                        'Only Double-range report has no sensitivity options
                        loc_SensitivitiesSelection = False
                        loc_CumulativeOverlayEnabled = False
                End Select
                PalEnumDistributionFormat.Enabled = loc_DistributionFormatEnabled
                PalEnumCumulativeOverlayType.Enabled = loc_CumulativeOverlayEnabled
                PalEnumSensitivitiesSelection.Enabled = loc_SensitivitiesSelection
                SimpleButtonSensitivitiesDefinition.Enabled = loc_SensitivitiesSelection
            Case Main.ReportType.InputsV8
                'ReportGraphOptions doesn't detect whether each simulation result from Graph sheet is licensed or not.
                'Therefore included option for RM simulation itself. This should be redesigned with direct access to license information
                loc_IncludeGraphEnabled = p_NumberOfSimulations < 2
                PalTLPCheckEditIncludeGraphs.Enabled = loc_IncludeGraphEnabled
                If Not loc_IncludeGraphEnabled Then
                    PalTLPCheckEditIncludeGraphs.Checked = False
                End If
                Select Case p_ReportType
                    Case DT.Reporting.ReportUniversalLayoutStyle.OutputsLargeGraphs, DT.Reporting.ReportUniversalLayoutStyle.OutputsLargeGraphs
                        loc_CumulativeOverlayEnabled = False
                    Case DT.Reporting.ReportUniversalLayoutStyle.SensitivityGraphTable
                        'Only Tornado report has no Distribution options
                        loc_DistributionFormatEnabled = False
                        loc_CumulativeOverlayEnabled = False
                    ' Every other layout enables both distribution and overlay editors, restoring
                    ' anything turned off before.
                    Case Else
                        loc_DistributionFormatEnabled = True
                        loc_CumulativeOverlayEnabled = True
                End Select
                PalEnumDistributionFormat.Enabled = loc_DistributionFormatEnabled
                PalEnumCumulativeOverlayType.Enabled = loc_CumulativeOverlayEnabled
            ' For statistics reports, both editors follow the current check box state. After
            ' ChangeIncludeGraphState the host has to call this method again for the editors to
            ' follow the new value.
            Case Main.ReportType.DetailedStatisticsV8, Main.ReportType.SummaryStatisticsV8
                PalEnumDistributionFormat.Enabled = IncludeGraphs
                PalEnumCumulativeOverlayType.Enabled = IncludeGraphs
        End Select

        'This following section handles combination issue between Cumulative Ascending/Descending with Cumulative Overlays
        If (PalEnumCumulativeOverlayType.Enabled And (PalEnumDistributionFormat.SelectedEnum = Main.DistDisplayFormat.CumulativeAscending Or
            PalEnumDistributionFormat.SelectedEnum = Main.DistDisplayFormat.CumulativeDescending)) Then
            PalEnumCumulativeOverlayType.Enabled = False
            PalEnumCumulativeOverlayType.SelectedEnum = Main.DistSecondaryAxisOverlay.None
        End If
        'Determine Sensitivity Approach warning
        Dim loc_SensitivitiesWarningStatus As Boolean = False
        ' A warning applies only to the two methods that depend on a licensed feature.
        ' ChangeInOutputStatistic, RegressionCoefficients and CorrelationCoefficients never warn.
        Select Case PalEnumSensitivitiesSelection.SelectedEnum
            Case Main.SensitivityTornadoFormat.RegressionMappedValues
                loc_SensitivitiesWarningStatus = Not SupportedRegressionMappedValues
            Case Main.SensitivityTornadoFormat.ContributionToVariance
                loc_SensitivitiesWarningStatus = Not SupportedContributionToVariance
            Case Else
                loc_SensitivitiesWarningStatus = False
        End Select
        ' The warning is suppressed while the sensitivity dropdown is disabled. For example,
        ' ContributionToVariance without its license shows no warning for a layout that turned
        ' sensitivity selection off.
        DXGroupOptionsDetailedStatisticsOptions.ShowWarning = loc_SensitivitiesWarningStatus AndAlso PalEnumSensitivitiesSelection.Enabled
    End Sub

#End Region

#Region " Event Generation "
    Private Sub SimpleButtonSensitivitiesDefinition_Click(sender As Object, e As EventArgs) Handles SimpleButtonSensitivitiesDefinition.Click
        ' Passes the button's own sender and arguments through unchanged, unlike the Change events
        ' below.
        RaiseEvent SensitivitiesDefinition_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Raised on every index change, including those caused by the property setters and by
    ''' UpdateControlStatus resetting the overlay.
    ''' </summary>
    Private Sub PalEnumDistributionFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalEnumDistributionFormat.SelectedIndexChanged
        RaiseEvent ChangeDistributionFormatSelection()
    End Sub

    ''' <summary>
    ''' Forwards overlay changes. This also fires when UpdateControlStatus changes the overlay
    ''' selection.
    ''' </summary>
    Private Sub PalEnumCumulativeOverlayType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalEnumCumulativeOverlayType.SelectedIndexChanged
        RaiseEvent ChangeOverlayTypeSelection()
    End Sub

    ''' <summary>
    ''' Forwards sensitivity method changes. The host can then call UpdateControlStatus to refresh
    ''' the licensing warning.
    ''' </summary>
    Private Sub PalEnumSensitivitiesSelection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalEnumSensitivitiesSelection.SelectedIndexChanged
        RaiseEvent ChangeSensitivitiesSelection()
    End Sub

    ''' <summary>
    ''' Forwards check box changes. For statistics reports the host should follow with
    ''' UpdateControlStatus so the dependent editors track IncludeGraphs.
    ''' </summary>
    Private Sub PalTLPCheckEditIncludeGraphs_CheckedChanged(sender As Object, e As EventArgs) Handles PalTLPCheckEditIncludeGraphs.CheckedChanged
        RaiseEvent ChangeIncludeGraphState()
    End Sub

#End Region


    ''' <summary>
    ''' Undoes the previous UpdateControl pass. Every row returns to percent sizing and every
    ''' control in the panel becomes visible again, so hiding always starts from the full layout.
    ''' </summary>
    Private Sub ResetTableLayout()
        For rowindex As Integer = 0 To TableLayoutPanelOptions.RowCount - 1
            TableLayoutPanelOptions.RowStyles(rowindex).SizeType = Windows.Forms.SizeType.Percent
            TableLayoutPanelOptions.RowStyles(rowindex).Height = 0.25
        Next

        ' Collapsing a row does not hide its controls, so visibility has to be restored separately
        ' from the row styles.
        For Each loc_CurrentControl As Windows.Forms.Control In TableLayoutPanelOptions.Controls
            loc_CurrentControl.Visible = True
        Next
    End Sub

    ''' <summary>
    ''' Resets the three dropdowns and the options group. The include-graphs check box and the
    ''' sensitivities definition button are left as they are here.
    ''' </summary>
    Private Sub ResetButtonEnableStatus()
        'Enable all button as default
        PalEnumDistributionFormat.Enabled = True
        PalEnumCumulativeOverlayType.Enabled = True
        PalEnumSensitivitiesSelection.Enabled = True
        DXGroupOptionsDetailedStatisticsOptions.Enabled = True
    End Sub

#Region " Licensing Properties "

    ''' <summary>
    ''' Reflects the license state read at construction, so a license change after the control is
    ''' built is not picked up.
    ''' </summary>
    Private ReadOnly Property SupportedRegressionMappedValues As Boolean
        Get
            Return m_SupportedSensitivityAnalysis_RegressionMappedValues
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as above for the contribution-to-variance feature. A False value makes
    ''' UpdateControlStatus warn when that method is selected.
    ''' </summary>
    Private ReadOnly Property SupportedContributionToVariance As Boolean
        Get
            Return m_SupportedSensitivityAnalysis_ContributionToVariance
        End Get
    End Property

#End Region

End Class
