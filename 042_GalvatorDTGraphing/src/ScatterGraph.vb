' Defines the scatter graph type on top of the shared Graph framework. It supplies the pieces the
' base class builds: number formats, two numeric axes, a curve collection of up to ten curves,
' scatter delimiters, and a legend with two info panels and six default statistics. It keeps four
' settings: X and Y standardization, confidence ellipse display mode and confidence level. These
' are read and written in a fixed order through the derived-properties offset. Two allowance flags
' can force these settings off, and they also hide the matching context menu entries and options
' tab. Setters that change a setting mark the graph dirty for recalculation.
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core

<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class ScatterGraph
    Inherits Graph
    ''' <summary>
    ''' Reported through the MagicNumber override.
    ''' </summary>
    Private Const MAGIC_NUMBER As Integer = 774361678
    ''' <summary>
    ''' Capacity passed to the curve collection in CreateCurveCollection.
    ''' </summary>
    Private Const MAX_NUM_CURVES As Integer = 10
#Region "Initialization"

    ''' <summary>
    ''' Passes all arguments straight to the base Graph constructor.
    ''' </summary>
    Public Sub New( _
    ByVal p_GraphUsage As GraphUsage, _
    ByVal p_DeserializationString As String, _
    ByVal p_AppContext As ProductContext)

        MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub

    Public Sub New( _
    ByVal p_GraphUsage As GraphUsage, _
    ByVal p_Language As LanguageID, _
    ByVal p_DeserializationString As String)

        ' Use this for GraphReader.Read.
        MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)
    End Sub

    ''' <summary>
    ''' Accepts only GraphUsage.Normal; every other usage is reported as incompatible.
    ''' </summary>
    Friend Overrides Function GraphUsageIsCompatible(ByVal p_GraphUsage As GraphUsage) As Boolean
        Select Case p_GraphUsage
            Case GraphUsage.Normal : Return True
            Case Else : Return False
        End Select
    End Function
#End Region

#Region "Graph Member Overrides"

    Friend Overrides ReadOnly Property MagicNumber() As Integer
        Get
            Return MAGIC_NUMBER
        End Get
    End Property

    ''' <summary>
    ''' Builds four number formats, for X units, Y units, unitless statistics and dates, from
    ''' localized strings. The resource keys must match the resource names exactly as spelled.
    ''' </summary>
    Friend Overrides Function CreateNumberFormatter(ByVal gr As GraphReader) As GraphNumberFormatter
        Return New GraphNumberFormatter( _
            New NumberFormat(True, GetString("ScatterGraph_NumberFormatLabel_StatisticsXUnits"), False), _
            New NumberFormat(True, GetString("ScatterGraph_NumberFormatLabel_StatisitcsYUnits"), False), _
            New NumberFormat(True, GetString("ScatterGraph_NumberFormatLabel_StatisitcsWithoutUnits"), False), _
            New NumberFormat(False, GetString("ScatterGraph_NumberFormatLabel_StatisticsDates"), True), _
            gr)
    End Function

    'Standard axes.
    Friend Overrides Function CreateAxis( _
        ByVal p_AxisPosition As AxisPosition, _
        ByVal gr As GraphReader) As GraphAxis
        ' X is the domain axis and Y the range axis. Any other position gets no axis.
        Select Case p_AxisPosition
            Case AxisPosition.XAxis : Return New NumericAxis(Me, AxisType.Domain, AxisPosition.XAxis, True, True, gr)
            Case AxisPosition.YAxis : Return New NumericAxis(Me, AxisType.Range, AxisPosition.YAxis, True, True, gr)
            Case Else : Return Nothing
        End Select
    End Function

    Friend Overrides Function CreateCurveCollection(ByVal gr As GraphReader) As CurveCollection
        Return New CurveCollection(Me, MAX_NUM_CURVES, False, gr)
    End Function

    Friend Overrides Function CreateDelimiters(gr As GraphReader) As DelimiterCollection
        Return New ScatterDelimiters(Me, gr)
    End Function

    ''' <summary>
    ''' Each panel is added to the Collection under its InternalName, so two panels with the same
    ''' name would make Add fail. The second constructor argument is the panel's index, 0 and then
    ''' 1.
    ''' </summary>
    Friend Overrides Function CreateLegend(ByVal gr As GraphReader) As Legend
        Dim newInfoPanels As New Collection()
        Dim NewPanel As InfoPanelView = New ScatterStatsInfoPanelView(Me, 0)
        newInfoPanels.Add(NewPanel, NewPanel.InternalName)
        NewPanel = New ScatterDataInfoPanelView(Me, 1)
        newInfoPanels.Add(NewPanel, NewPanel.InternalName)
        Return New StandardLegend( _
            Me, _
            Me.ConstructDefaultLegendStatisticCollection, _
            newInfoPanels, _
            gr, _
            True)
    End Function

    ''' <summary>
    ''' Six statistics, all selected by default. Each one's string key is its identifier within the
    ''' collection.
    ''' </summary>
    Friend Overrides Function ConstructDefaultLegendStatisticCollection() As SelectableStatCollection
        Return New SelectableStatCollection(Me) From { _
                {New ScatterStatistic(ScatterStatisticType.XMean), True, "XMean"}, _
                {New ScatterStatistic(ScatterStatisticType.XStdDeviation), True, "XSD"}, _
                {New ScatterStatistic(ScatterStatisticType.YMean), True, "YMean"}, _
                {New ScatterStatistic(ScatterStatisticType.YStdDeviation), True, "YSD"}, _
                {New ScatterStatistic(ScatterStatisticType.PearsonCorrelationCoefficient), True, "PearsonCorr"}, _
                {New ScatterStatistic(ScatterStatisticType.RankCorrelationCoefficient), True, "SpearmanCorr"}}
    End Function

    Public Overrides ReadOnly Property GraphType() As GraphType
        Get
            Return GraphType.ScatterGraph
        End Get
    End Property

    ' Lets you know what curve types can be added.
    Public Overrides ReadOnly Property SupportsCurveType(ByVal p_CurveType As CurveType) As Boolean
        Get
            Return p_CurveType = CurveType.ScatterCurve
        End Get
    End Property

#End Region

    ''' <summary>
    ''' True by default. Turning it off forces the display mode to Off.
    ''' </summary>
    Private m_ConfidenceEllipsesAllowed As Boolean = True
    Public Property ConfidenceEllipsesAllowed() As Boolean
        Get
            Return m_ConfidenceEllipsesAllowed
        End Get
        Set(ByVal value As Boolean)
            ' Writes the field directly, so turning the flag off skips the setter's checks and
            ' adds no dirt. Turning it back on does not restore the earlier mode.
            m_ConfidenceEllipsesAllowed = value
            If Not m_ConfidenceEllipsesAllowed Then
                m_ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.Off
            End If
        End Set
    End Property

    ''' <summary>
    ''' True by default. Turning it off clears both standardization flags through their fields,
    ''' which skips the axis scaling reset and the dirt that the property setters would apply.
    ''' </summary>
    Private m_StandardizationAllowed As Boolean = True
    Public Property StandardizationAllowed() As Boolean
        Get
            Return m_StandardizationAllowed
        End Get
        Set(ByVal value As Boolean)
            m_StandardizationAllowed = value
            If Not m_StandardizationAllowed Then
                m_StandardizeXValues = False
                m_StandardizeYValues = False
            End If
        End Set
    End Property

#Region "Standard Properties"

    ''' <summary>
    ''' Passes Nothing as the reader, so only the built-in defaults are applied.
    ''' </summary>
    Public Overrides Sub RestoreDefaults()
        MyBase.RestoreDefaults()
        InitializeStandardProperties(Nothing)
    End Sub

    ''' <summary>
    ''' Sets defaults first, then overwrites them from the reader when one is given and the
    ''' derived-properties offset exists. Older data without that offset keeps the defaults.
    ''' </summary>
    Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader)
        MyBase.InitializeStandardProperties(gr)

        'Pre-set defaults.
        m_StandardizeXValues = False
        m_StandardizeYValues = False
        ' The default ellipse mode depends on the allowance flag, so a graph with ellipses
        ' disallowed starts with them Off.
        If m_ConfidenceEllipsesAllowed Then
            m_ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.DataAndEllipse
        Else
            m_ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.Off
        End If
        m_ConfidenceLevel = 0.99

        'Read if we have a Reader.
        If Not gr Is Nothing Then
            ' The reads must match SerializeStandardProperties exactly: Boolean, Boolean, Byte,
            ' Double.
            If gr.SeekOffset(OffsetTableItem.DerivedGraphStandardProperties) = True Then
                m_StandardizeXValues = gr.ReadBoolean
                m_StandardizeYValues = gr.ReadBoolean
                m_ConfidenceEllipseDisplayMode = CType(gr.ReadByte, ConfidenceEllipseDisplayMode)
                m_ConfidenceLevel = gr.ReadDouble
            End If
        End If

    End Sub

    ''' <summary>
    ''' Records the offset before writing, so InitializeStandardProperties can seek straight to
    ''' these four values.
    ''' </summary>
    Friend Overrides Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        MyBase.SerializeStandardProperties(gw)
        gw.WriteCurrentOffset(OffsetTableItem.DerivedGraphStandardProperties)
        gw.Write(m_StandardizeXValues)
        gw.Write(m_StandardizeYValues)
        ' The display mode is stored as one Byte, so its enum values must fit in 0 to 255.
        gw.Write(CByte(m_ConfidenceEllipseDisplayMode))
        gw.Write(m_ConfidenceLevel)
    End Sub

#End Region

#Region "Scatter Properties"

    Private m_StandardizeXValues As Boolean
    Public Property StandardizeXValues() As Boolean
        Get
            Return m_StandardizeXValues
        End Get
        Set(ByVal p_StandardizeXValues As Boolean)
            ' Only enabling is refused when standardization is disallowed; setting False always
            ' works.
            If p_StandardizeXValues And Not m_StandardizationAllowed Then
                Throw New InvalidOperationException("Standarization is not allowed for this graph.")
            End If
            ' Assigning the current value does nothing: no scaling reset and no dirt.
            If p_StandardizeXValues <> m_StandardizeXValues Then
                m_StandardizeXValues = p_StandardizeXValues
                'Needed to change scaling in case standardizing values causes range scale to go from 0.
                XAxis.ScalingIsAutomatic = True
                ' Standardized values live on a different scale, so the graph must recalculate
                ' before the new data positions are used.
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Private m_StandardizeYValues As Boolean
    Public Property StandardizeYValues() As Boolean
        Get
            Return m_StandardizeYValues
        End Get
        Set(ByVal p_StandardizeYValues As Boolean)
            If p_StandardizeYValues And Not m_StandardizationAllowed Then
                Throw New InvalidOperationException("Standarization is not allowed for this graph.")
            End If
            If p_StandardizeYValues <> m_StandardizeYValues Then
                m_StandardizeYValues = p_StandardizeYValues
                ' Same reason as for X: standardized Y values need automatic scaling.
                YAxis.ScalingIsAutomatic = True
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Private m_ConfidenceEllipseDisplayMode As ConfidenceEllipseDisplayMode
    Public Property ConfidenceEllipseDisplayMode() As ConfidenceEllipseDisplayMode
        Get
            Return m_ConfidenceEllipseDisplayMode
        End Get
        Set(ByVal p_ConfidenceEllipseDisplayMode As ConfidenceEllipseDisplayMode)
            ' The allowance check runs first. With ellipses disallowed, an undefined value is
            ' reported as not allowed rather than as an invalid argument.
            If p_ConfidenceEllipseDisplayMode <> ConfidenceEllipseDisplayMode.Off And _
                Not m_ConfidenceEllipsesAllowed Then
                Throw New InvalidOperationException("Confidence Ellipses are not allowed for this graph.")
            End If
            If Not [Enum].IsDefined(GetType(ConfidenceEllipseDisplayMode), p_ConfidenceEllipseDisplayMode) Then _
                Throw New ArgumentException("ConfidenceEllipseDisplayMode")
            If p_ConfidenceEllipseDisplayMode <> m_ConfidenceEllipseDisplayMode Then
                m_ConfidenceEllipseDisplayMode = p_ConfidenceEllipseDisplayMode
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Private m_ConfidenceLevel As Double
    Public Property ConfidenceLevel() As Double
        Get
            Return m_ConfidenceLevel
        End Get
        Set(ByVal p_ConfidenceLevel As Double)
            ' The open interval (0, 1) is enforced. For example 0.95 is accepted, while 0 and 1
            ' both throw.
            If p_ConfidenceLevel <= 0 Or p_ConfidenceLevel >= 1 Then _
                Throw New ArgumentOutOfRangeException("ConfidenceLevel")
            If p_ConfidenceLevel <> m_ConfidenceLevel Then
                m_ConfidenceLevel = p_ConfidenceLevel
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

#End Region

#Region "Menus"

    ''' <summary>
    ''' Adds a four-way standardization submenu after the base formatting items, only when
    ''' standardization is allowed. The last argument of each item, 0 to 3, is the code that
    ''' Command_Standardization switches on.
    ''' </summary>
    Protected Overrides Sub ConstructContextMenu_FormattingSection(ByVal parentMenu As ContextMenuItem)
        MyBase.ConstructContextMenu_FormattingSection(parentMenu)
        If m_StandardizationAllowed Then
            Dim tempMenu As ContextMenuItem = parentMenu.AddMenu(Me, "Standardization", True)
            ' The check state comes from the current flags, so exactly one of the four items shows
            ' as checked.
            tempMenu.AddMenuItem(Me, "Standardization_None", _
                            AddressOf Command_Standardization, _
                (Not (m_StandardizeXValues Or StandardizeYValues)), True, 0)
            tempMenu.AddMenuItem(Me, "Standardization_XValuesOnly", _
                            AddressOf Command_Standardization, _
                (m_StandardizeXValues And Not StandardizeYValues), True, 1)
            tempMenu.AddMenuItem(Me, "Standardization_YValuesOnly", _
                            AddressOf Command_Standardization, _
                (m_StandardizeYValues And Not m_StandardizeXValues), True, 2)
            tempMenu.AddMenuItem(Me, "Standardization_Both", _
                            AddressOf Command_Standardization, _
                (m_StandardizeXValues And m_StandardizeYValues), True, 3)
        End If
    End Sub

    ''' <summary>
    ''' Ellipse items come before the base display items, followed by a divider. Each item carries
    ''' its enum value as the associated object.
    ''' </summary>
    Protected Overrides Sub ConstructContextMenu_DisplaySubMenu(ByVal parentMenu As ContextMenuItem)
        If m_ConfidenceEllipsesAllowed Then
            parentMenu.AddMenuItem(Me, "ConfidenceEllipseDisplayMode_DataOnly", _
                            AddressOf Command_Display_ConfidenceEllipses, _
                (m_ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.Off), _
                True, _
                ConfidenceEllipseDisplayMode.Off)
            ' Ellipse modes are enabled only when neither axis uses a log scale. This matches
            ' CalculateGraph_DerivedClass, which forces Off under log scaling.
            parentMenu.AddMenuItem(Me, "ConfidenceEllipseDisplayMode_DataAndEllipse", _
                            AddressOf Command_Display_ConfidenceEllipses, _
                (m_ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.DataAndEllipse), _
                (Not (Me.XAxis.LogScale Or Me.YAxis.LogScale)), _
                ConfidenceEllipseDisplayMode.DataAndEllipse)
            parentMenu.AddMenuItem(Me, "ConfidenceEllipseDisplayMode_EllipseOnly", _
                            AddressOf Command_Display_ConfidenceEllipses, _
                (m_ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.EllipseOnly), _
                (Not (Me.XAxis.LogScale Or Me.YAxis.LogScale)), _
                ConfidenceEllipseDisplayMode.EllipseOnly)
            parentMenu.AddDivider(Me)
        End If
        MyBase.ConstructContextMenu_DisplaySubMenu(parentMenu)
    End Sub
    Private Sub Command_Display_ConfidenceEllipses(ByVal sourceMenuItem As ContextMenuItem)
        ' Converts the associated object through Byte to the enum, then goes through the property
        ' setter so its validation and dirt marking apply.
        Me.ConfidenceEllipseDisplayMode = CType(CByte(sourceMenuItem.AssociatedObject), ConfidenceEllipseDisplayMode)
    End Sub

    Private Sub Command_Standardization(ByVal sourceMenuItem As ContextMenuItem)
        ' Sets both flags through their properties, so each change validates and resets axis
        ' scaling. A code outside 0 to 3 changes nothing.
        Select Case CInt(sourceMenuItem.AssociatedObject)
            Case 0 'Standardize neither:
                StandardizeXValues = False
                StandardizeYValues = False
            Case 1 'Standardize only X:
                StandardizeXValues = True
                StandardizeYValues = False
            Case 2 'Standardize only Y:
                StandardizeXValues = False
                StandardizeYValues = True
            Case 3 'Standardize both:
                StandardizeXValues = True
                StandardizeYValues = True
        End Select
    End Sub

    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As Dialog.OptionsDialog)
        ' The scatter tab is added before the base tabs, and only if at least one of its two
        ' features is allowed.
        If m_ConfidenceEllipsesAllowed Or m_StandardizationAllowed Then
            theDialog.AddDialogTab(
                GetString("OptionsDialog_TabName_Scatter"),
                New Dialog.ScatterOptionsControl(Me))
        End If
        MyBase.ConstructOptionsDialog(theDialog)
    End Sub

#End Region

    'Override the graph-level dirty state calculating routine to 
    'make sure that the ConfidenceEllipseDisplayMode is set to Off if either axis has log scale.
    Protected Overrides Sub CalculateGraph_DerivedClass()
        ' Goes through the property setter, so dirt is added only when the mode actually changes.
        ' Setting Off never throws.
        If Me.XAxis.LogScale Or Me.YAxis.LogScale Then Me.ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.Off
    End Sub

End Class
