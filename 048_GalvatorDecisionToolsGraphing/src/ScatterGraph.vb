Imports Galvator.DecisionTools.Core

''' <summary>
'''  A type of <see cref="Galvator.DecisionTools.Graphing.Graph">Graph</see> object that allows you to see the
''' relationship between two datasets.  The ScatterGraph can also standardize the data, which puts the data
''' into units of standard deviation from their respective means.  This can be useful if you are trying to
'''  compare the behavior of datasets on different scales.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
 Public Class ScatterGraph
    Inherits Graph


#Region " Graphlet and Control Interface "
#Region " Graphlet APIs "

    ' Only added here class specific methods

#Region " Graphlet Properties "

#Region " Class Constants "

    Private Const MAGIC_NUMBER As Integer = 774361678

    ''' <summary>
    '''  Maximum number of curves.  
    ''' </summary>
    ''' <remarks>
    '''  Must be less than or equal to 153, the largest number of colors that can be drawn without
    ''' overlap.
    ''' </remarks>
    Private Const MAX_NUM_CURVES As Integer = 10

#End Region  'Class Constants 

#Region " Appearance Properties "

    Private m_ConfidenceEllipsesAllowed As Boolean = True

#End Region  'Appearance Properties 

#Region " Curves and Data Points "

    Private m_StandardizationAllowed As Boolean = True

#End Region  'Curves and Data Points 

#End Region  'Graphlet Properties 

#Region " Graphlet API Methods "

    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_DeserializationString As String, _
                   ByVal p_AppContext As DecisionToolsContext)
        MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub

    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_Language As LanguageID, _
                   ByVal p_DeserializationString As String)
        MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)
    End Sub

    ''' <summary>
    ''' Only GraphUsage.Unspecified is accepted; every other usage returns False.
    ''' </summary>
    Friend Overrides Function GraphUsageIsCompatible(ByVal p_GraphUsage As GraphUsage) As Boolean
        Select Case p_GraphUsage
            Case GraphUsage.Unspecified
                Return True
        End Select
        Return False
    End Function

    Friend Overrides Function CreateNumberFormatter(ByVal gr As GraphReader) As GraphNumberFormatter
        Return New GraphNumberFormatter( _
                New NumberFormat(True, GetString("ScatterGraph_NumberFormatLabel_StatisticsXUnits"), False),  'X.  Not time.
                   New NumberFormat(True, GetString("ScatterGraph_NumberFormatLabel_StatisitcsYUnits"), False),  'Y.  Not time.
             New NumberFormat(True, GetString("ScatterGraph_NumberFormatLabel_StatisitcsWithoutUnits"), False),
                  New NumberFormat(False, GetString("ScatterGraph_NumberFormatLabel_StatisticsDates"), True), gr)   'Dates
    End Function

    ''' <summary>
    ''' Both axes are numeric, with X as the domain and Y as the range. Any other position returns
    ''' Nothing.
    ''' </summary>
    Friend Overrides Function CreateAxis(ByVal p_AxisPosition As AxisPosition, _
          ByVal gr As GraphReader) As GraphAxis
        Select Case p_AxisPosition
            Case AxisPosition.XAxis
                Return New NumericAxis(Me, AxisType.Domain, AxisPosition.XAxis, True, True, gr)
            Case AxisPosition.YAxis
                Return New NumericAxis(Me, AxisType.Range, AxisPosition.YAxis, True, True, gr)
            Case Else
                Return Nothing
        End Select
    End Function

    Friend Overrides Function CreateCurveCollection(ByVal gr As GraphReader) As CurveCollection
        ' At most MAX_NUM_CURVES curves. Raising it past 153 breaks the rule given on the
        ' constant.
        Return New CurveCollection(Me, MAX_NUM_CURVES, False, gr)
    End Function

    Friend Overrides Function CreateDelimiters(ByVal gr As GraphReader) As DelimiterCollection
        Return New ScatterDelimiters(Me, gr)
    End Function

    ''' <summary>
    ''' The panel views take indexes 0 and 1 and are keyed by InternalName. A VB Collection throws
    ''' on a duplicate key, so the two names must differ.
    ''' </summary>
    Friend Overrides Function CreateLegend(ByVal gr As GraphReader) As Legend
        Dim infoPanelCollection As New Collection
        Dim ipv As InfoPanelView
        ipv = New ScatterStatsInfoPanelView(Me, 0)
        infoPanelCollection.Add(ipv, ipv.InternalName)
        ipv = New ScatterDataInfoPanelView(Me, 1)
        infoPanelCollection.Add(ipv, ipv.InternalName)
        Return New StandardLegend(Me, ConstructDefaultLegendStatisticCollection, infoPanelCollection, gr)
    End Function

    ''' <summary>
    ''' All six statistics start selected. The string keys are what tell them apart in the
    ''' collection.
    ''' </summary>
    Friend Overrides Function ConstructDefaultLegendStatisticCollection() As SelectableStatCollection
        Dim ssc As New SelectableStatCollection(Me)
        ssc.Add(New ScatterStatistic(ScatterStatisticType.ScatterXMean), True, "XMean")
        ssc.Add(New ScatterStatistic(ScatterStatisticType.ScatterXStandardDeviation), True, "XSD")
        ssc.Add(New ScatterStatistic(ScatterStatisticType.ScatterYMean), True, "YMean")
        ssc.Add(New ScatterStatistic(ScatterStatisticType.ScatterYStandardDeviation), True, "YSD")
        ssc.Add(New ScatterStatistic(ScatterStatisticType.ScatterPearson), True, "PearsonCorr")
        ssc.Add(New ScatterStatistic(ScatterStatisticType.ScatterSpearman), True, "SpearmanCorr")
        Return ssc
    End Function

    Public Overrides ReadOnly Property GraphType() As Graphing.GraphType
        Get
            Return GraphType.ScatterGraph
        End Get
    End Property


#Region " Curves and Data Points "

    ''' <summary>
    '''  Indicates whether a specified type of <see cref="Curve">Curve</see> can be added.
    ''' </summary>
    ''' <param name="p_CurveType">Type of Curve (Data or Text) to check.</param>
    ''' <value>
    '''  This property is read-only.
    ''' </value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property SupportsCurveType(ByVal p_CurveType As Graphing.CurveType) As Boolean
        Get
            ' Only scatter curves can be added; every other curve type is refused.
            Return p_CurveType = CurveType.ScatterCurve
        End Get
    End Property

#End Region  'Curves and Data Points 

#Region " Appearance Properties "

    ''' <summary>
    '''  Indicates whether <see cref="ConfidenceEllipseDisplayMode">confidence
    ''' ellipses</see> are displayed.
    ''' </summary>
    ''' <value>
    '''  Default: True.
    ''' </value>
    ''' <remarks></remarks>
    Public Property ConfidenceEllipsesAllowed() As Boolean
        Get
            Return m_ConfidenceEllipsesAllowed
        End Get
        Set(ByVal Value As Boolean)
            m_ConfidenceEllipsesAllowed = Value
            ' Switching this off forces the mode to Off. Switching it back on leaves the mode at
            ' Off. The field is written directly, so no calculation dirt is added here.
            If Not m_ConfidenceEllipsesAllowed Then m_ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.Off
        End Set
    End Property

#End Region  'Appearance Properties 

#Region " Curves and Data Points "

    ''' <summary>
    '''  Indicates whether the points can be standardized.
    ''' </summary>
    ''' <value>
    '''  Default: True.
    ''' </value>
    ''' <remarks></remarks>
    Public Property StandardizationAllowed() As Boolean
        Get
            Return m_StandardizationAllowed
        End Get
        Set(ByVal Value As Boolean)
            m_StandardizationAllowed = Value
            ' Both flags are cleared through the fields, not the setters. Axis scaling and dirt
            ' are therefore left untouched.
            If Not m_StandardizationAllowed Then
                m_StandardizeXValues = False
                m_StandardizeYValues = False
            End If
        End Set
    End Property

#End Region  'Curves and Data Points 

    Public Overrides Sub RestoreDefaults()
        MyBase.RestoreDefaults()
        ' Passing Nothing applies only the defaults: no standardization, ellipses on if allowed,
        ' and a confidence level of 0.99.
        InitializeStandardProperties(Nothing)
    End Sub

#End Region  'Graphlet API Methods 

#End Region  'Graphlet APIs 

#End Region  'Graphlet and Control Interface 

#Region " Window "

#Region " Standard Properties "

    Friend Overrides ReadOnly Property MagicNumber() As Integer
        Get
            Return MAGIC_NUMBER
        End Get
    End Property

    ''' <summary>
    ''' Defaults are set first and are then overwritten from the reader when its data holds this
    ''' graph's section.
    ''' </summary>
    Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader)
        MyBase.InitializeStandardProperties(gr)
        m_StandardizeXValues = False
        m_StandardizeYValues = False
        If m_ConfidenceEllipsesAllowed Then
            m_ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.DataAndEllipse
        Else
            m_ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.Off
        End If
        m_ConfidenceLevel = 0.99
        If gr Is Nothing Then Return
        ' If the derived section is absent, the defaults above stay in effect.
        If Not gr.SeekOffset(OffsetTableItem.DerivedGraphStandardProperties) Then Return
        ' The read order must match SerializeStandardProperties: Boolean, Boolean, Byte, Double.
        m_StandardizeXValues = gr.ReadBoolean
        m_StandardizeYValues = gr.ReadBoolean
        m_ConfidenceEllipseDisplayMode = CType(gr.ReadByte, ConfidenceEllipseDisplayMode)
        m_ConfidenceLevel = gr.ReadDouble
    End Sub

    Friend Overrides Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        MyBase.SerializeStandardProperties(gw)
        ' The offset is recorded before the first write, so SeekOffset in the reader lands on the
        ' X flag.
        gw.WriteCurrentOffset(OffsetTableItem.DerivedGraphStandardProperties)
        gw.Write(m_StandardizeXValues)
        gw.Write(m_StandardizeYValues)
        ' The mode is stored as one byte, so its enum values must fit in 0 to 255.
        gw.Write(CByte(m_ConfidenceEllipseDisplayMode))
        gw.Write(m_ConfidenceLevel)
    End Sub

#End Region  'Standard Properties 

#Region " Data Points "

    Private m_StandardizeXValues As Boolean
    ''' <summary>
    '''  Indicates whether the X values are standardized.
    ''' </summary>
    ''' <value>
    '''  Default: False.
    ''' </value>
    ''' <remarks></remarks>
    Public Property StandardizeXValues() As Boolean
        Get
            Return m_StandardizeXValues
        End Get
        Set(ByVal Value As Boolean)
            ' Only turning standardization on is refused when it is disallowed; setting False
            ' always succeeds.
            If Value And Not m_StandardizationAllowed Then
                Throw New InvalidOperationException("Standarization is not allowed for this graph.")
            End If
            ' Setting the current value is a no-op, and no recalculation is requested.
            If Value <> m_StandardizeXValues Then
                m_StandardizeXValues = Value
                ' The X values change units, so a manual scale set for the old values is dropped
                ' in favour of automatic scaling.
                XAxis.ScalingIsAutomatic = True
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Private m_StandardizeYValues As Boolean
    ''' <summary>
    '''  Indicates whether the Y values are standardized.
    ''' </summary>
    ''' <value>
    '''  Default: False.
    ''' </value>
    ''' <remarks></remarks>
    Public Property StandardizeYValues() As Boolean
        Get
            Return m_StandardizeYValues
        End Get
        Set(ByVal Value As Boolean)
            If Value And Not m_StandardizationAllowed Then
                Throw New InvalidOperationException("Standarization is not allowed for this graph.")
            End If
            If Value <> m_StandardizeYValues Then
                m_StandardizeYValues = Value
                ' The Y axis is rescaled for the same reason as X.
                YAxis.ScalingIsAutomatic = True
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

#End Region  'Data Points 

#Region " Confidence Ellipses "

    Private m_ConfidenceEllipseDisplayMode As ConfidenceEllipseDisplayMode
    ''' <summary>
    '''  Indicates whether <see cref="ConfidenceEllipseDisplayMode">confidence
    ''' ellipses</see> are displayed.
    ''' </summary>
    ''' <value>
    '''  Default: ConfidenceEllipseDisplayMode.DataAndEllipse.
    ''' </value>
    ''' <remarks>
    ''' This can be set to ConfidenceEllipseDisplayMode.Off and the data points displayed by
    ''' setting DeltaLabel.curve[0].ScatterDisplayMode.
    ''' </remarks>
    Public Property ConfidenceEllipseDisplayMode() As ConfidenceEllipseDisplayMode
        Get
            Return m_ConfidenceEllipseDisplayMode
        End Get
        Set(ByVal Value As ConfidenceEllipseDisplayMode)
            ' Off is always accepted. This check runs before IsDefined, so an undefined value
            ' throws InvalidOperationException when ellipses are disallowed.
            If Value <> ConfidenceEllipseDisplayMode.Off And Not m_ConfidenceEllipsesAllowed Then
                Throw New InvalidOperationException("Confidence Ellipses are not allowed for this graph.")
            End If
            If Not [Enum].IsDefined(GetType(ConfidenceEllipseDisplayMode), Value) Then
                Throw New ArgumentException("ConfidenceEllipseDisplayMode")
            End If
            If Value <> m_ConfidenceEllipseDisplayMode Then
                m_ConfidenceEllipseDisplayMode = Value
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Private m_ConfidenceLevel As Double
    ''' <summary>
    '''  Indicates the confidence level to use in constructing the confidence ellipse.
    ''' </summary>
    ''' <value><b>Double</b>. Level (probability) associate with confidence ellipse.
    '''  Default: 0.99.
    ''' </value>
    ''' <remarks></remarks>
    Public Property ConfidenceLevel() As Double
        Get
            Return m_ConfidenceLevel
        End Get
        Set(ByVal Value As Double)
            ' The range is open: 0 and 1 themselves are rejected.
            If Value <= 0 Or Value >= 1 Then
                Throw New ArgumentOutOfRangeException("ConfidenceLevel")
            End If
            If Value <> m_ConfidenceLevel Then
                m_ConfidenceLevel = Value
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

#End Region  'Confidence Ellipses 

#End Region  'Window 

#Region " Window Context Menu and Options Dialog "

    Protected Overrides Sub ConstructContextMenu_FormattingSection(ByVal parentMenu As ContextMenuItem)
        MyBase.ConstructContextMenu_FormattingSection(parentMenu)
        ' The submenu exists only while standardization is allowed. The last argument, 0 to 3, is
        ' the index that Command_Standardization switches on.
        If m_StandardizationAllowed Then
            'Add a standardization submenu.  Also, could be under Selection submenu.  [4/1/2005]
            Dim standardizationMenu As ContextMenuItem = parentMenu.AddMenu(Me, "Standardization", True)
            With standardizationMenu
                ' At most one of the four items is checked, because the conditions are mutually
                ' exclusive.
                .AddMenuItem(Me, "Standardization_None", AddressOf Command_Standardization, _
                    Not (m_StandardizeXValues Or StandardizeYValues), True, 0)
                .AddMenuItem(Me, "Standardization_XValuesOnly", _
                  AddressOf Command_Standardization, m_StandardizeXValues And Not StandardizeYValues, True, 1)
                .AddMenuItem(Me, "Standardization_YValuesOnly", _
                  AddressOf Command_Standardization, m_StandardizeYValues And Not m_StandardizeXValues, True, 2)
                .AddMenuItem(Me, "Standardization_Both", _
                  AddressOf Command_Standardization, m_StandardizeXValues And m_StandardizeYValues, True, 3)
            End With
        End If
    End Sub

    Protected Overrides Sub ConstructContextMenu_DisplaySubMenu(ByVal parentMenu As ContextMenuItem)
        If m_ConfidenceEllipsesAllowed Then
            ' The associated object is the enum value, which Command_Display_ConfidenceEllipses
            ' reads back through CByte. Data-only stays enabled even on log axes.
            parentMenu.AddMenuItem(Me, "ConfidenceEllipseDisplayMode_DataOnly", _
              AddressOf Command_Display_ConfidenceEllipses, m_ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.Off, True, ConfidenceEllipseDisplayMode.Off)

            ' Disabled while either axis is log scaled, to match CalculateGraph_DerivedClass.
            parentMenu.AddMenuItem(Me, "ConfidenceEllipseDisplayMode_DataAndEllipse", _
              AddressOf Command_Display_ConfidenceEllipses, m_ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.DataAndEllipse, _
              Not (XAxis.LogScale Or YAxis.LogScale), ConfidenceEllipseDisplayMode.DataAndEllipse)

            parentMenu.AddMenuItem(Me, "ConfidenceEllipseDisplayMode_EllipseOnly", _
              AddressOf Command_Display_ConfidenceEllipses, m_ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.EllipseOnly, _
              Not (XAxis.LogScale Or YAxis.LogScale), ConfidenceEllipseDisplayMode.EllipseOnly)

            ' The divider is added only with the ellipse items; the base menu entries follow it.
            parentMenu.AddDivider(Me)
        End If
        MyBase.ConstructContextMenu_DisplaySubMenu(parentMenu)
    End Sub


#Region " Ellipses "

    Private Sub Command_Display_ConfidenceEllipses(ByVal sourceMenuItem As ContextMenuItem)
        ' Goes through the property, so the allowed and IsDefined checks and the dirt marking all
        ' apply.
        ConfidenceEllipseDisplayMode = CType(CByte(sourceMenuItem.AssociatedObject), ConfidenceEllipseDisplayMode)
    End Sub

#End Region  'Ellipses 

#Region " Standardization "

    Private Sub Command_Standardization(ByVal sourceMenuItem As ContextMenuItem)
        ' An index outside 0 to 3 changes nothing. Each setter adds its own dirt when its value
        ' changes.
        Select Case CInt(sourceMenuItem.AssociatedObject)
            Case 0  'no standardization
                StandardizeXValues = False
                StandardizeYValues = False
            Case 1  'standardize x values only
                StandardizeXValues = True
                StandardizeYValues = False
            Case 2  'standardize y values only
                StandardizeXValues = False
                StandardizeYValues = True
            Case 3  'standardize both
                StandardizeXValues = True
                StandardizeYValues = True
        End Select
    End Sub

#End Region  'Standardization 

    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As Dialog.OptionsDialog)
        ' The Scatter tab appears only if at least one of its options is allowed. It is added
        ' before the base tabs.
        If m_ConfidenceEllipsesAllowed Or m_StandardizationAllowed Then theDialog.AddDialogTab(GetString("OptionsDialog_TabName_Scatter"), New Dialog.ScatterOptionsControl(Me))
        MyBase.ConstructOptionsDialog(theDialog)
    End Sub

#End Region  'Window Context Menu and Options Dialog 

#Region " Calculation "

    ''' <summary>
    ''' Runs on every calculation. Turning log scale off later does not bring back the earlier
    ''' ellipse mode.
    ''' </summary>
    Protected Overrides Sub CalculateGraph_DerivedClass()
        'log-scaled axes and confidence ellipses don't mix
        If XAxis.LogScale Or YAxis.LogScale Then Me.ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.Off
    End Sub

#End Region  'Calculation 

End Class  'ScatterGraph
