' Shows one graph in a window and keeps the window's buttons in step with the graph's distribution
' settings. The constructor attaches the graph to GraphCtrl, sets up the buttons and calls
' UpdateWindow once. The format button's menu is rebuilt each time it opens, so its check marks
' follow the graph's current state. Each menu choice changes the DistributionGraph and then calls
' UpdateWindow, and GraphCtrl's GraphChange event also calls UpdateWindow, so the button icon is
' refreshed whichever side makes the change. A shared factory builds a distribution graph for a
' single variable, and help and chart-in-Excel requests are passed on as interface events.
Imports System.ComponentModel
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil


Public Class SingleGraphWindow
    Inherits GalvatorWindow
    Implements ISingleGraphWindow

    Public Sub New(ByVal p_Context As AddinContext, ByVal p_Graph As Graph, ByVal p_InfoPanelEnabled As Boolean)
        MyBase.New(p_Context)
        InitializeComponent()

        ' The graph must be assigned before the button setup below, because the visibility check
        ' and UpdateWindow both read GraphCtrl.Graph.
        GraphCtrl.Graph = p_Graph
        GraphCtrl.InfoPanelEnabled = p_InfoPanelEnabled
        GraphCtrl.ChartInExcelEnabled = True

        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)

        InitializeStandardDropDownButton(DXDropDownButtonSettings, StandardDropDownButton.Settings, Nothing)

        InitializeDropDownButton(
            DXDropButtonDistDisplayFormat,
            SVGButtonImage.DistDisplayFormat,
            Localizer.ControlToolTip(DXDropButtonDistDisplayFormat, Nothing, Nothing, Nothing, Nothing),
            Nothing
        )

        ' The format button only appears for distribution graphs. This matters because its menu
        ' handlers cast the graph to DistributionGraph with DirectCast, which would throw for any
        ' other graph type.
        DXDropButtonDistDisplayFormat.Visible = (p_Graph.GraphType = GraphType.DistributionGraph)

        InitializeStandardDropDownButton(DXDropDownButtonExport, StandardDropDownButton.Export, Nothing)

        UpdateWindow()
    End Sub

    Public Sub UpdateWindow()
        ' Non-distribution graphs are skipped because the image logic casts the graph to
        ' DistributionGraph. The final argument of 16 is passed as the icon size.
        If GraphCtrl.Graph.GraphType = GraphType.DistributionGraph Then
            'update control image
            ApplySVGButtonImage(DXDropButtonDistDisplayFormat.ImageOptions, DXDropButtonDistDisplayFormat_DetermineSVGButtonImage(), 16)
        End If
    End Sub

    ''' <summary>
    ''' Picks the button icon from the resolved display format and the overlay setting. An overlay
    ''' icon wins only when the format is not cumulative. For example, RelativeFrequency with an
    ''' ascending overlay gives CumulativeOverlayAscending, while CumulativeAscending with a
    ''' descending overlay ignores the overlay and gives CumulativeDefaultAscending.
    ''' </summary>
    Private Function DXDropButtonDistDisplayFormat_DetermineSVGButtonImage() As SVGButtonImage
        Dim DisplayFormat As DistributionDisplayFormat = CurrentDistDisplayFormat(p_Resolved:=True)
        Dim SecondaryAxisOverlay As DistributionSecondaryAxisDisplay = CurrentSecondaryAxisOverlay

        If DisplayFormat <> DistributionDisplayFormat.CumulativeAscending And
                DisplayFormat <> DistributionDisplayFormat.CumulativeDescending Then
            If SecondaryAxisOverlay = DistributionSecondaryAxisDisplay.CumulativeAscending Then
                Return SVGButtonImage.DistDisplayFormat_CumulativeOverlayAscending
            ElseIf SecondaryAxisOverlay = DistributionSecondaryAxisDisplay.CumulativeDescending Then
                Return SVGButtonImage.DistDisplayFormat_CumulativeOverlayDescending
            End If
        End If

        ' Any other value, including Automatic when no graph is attached, falls back to the
        ' probability density icon.
        Select Case DisplayFormat
            Case DistributionDisplayFormat.ProbabilityDensity : Return SVGButtonImage.DistDisplayFormat_ProbabilityDensity
            Case DistributionDisplayFormat.RelativeFrequency : Return SVGButtonImage.DistDisplayFormat_RelativeFrequency
            Case DistributionDisplayFormat.DiscreteProbability : Return SVGButtonImage.DistDisplayFormat_DiscreteProbability
            Case DistributionDisplayFormat.CumulativeAscending : Return SVGButtonImage.DistDisplayFormat_CumulativeDefaultAscending
            Case DistributionDisplayFormat.CumulativeDescending : Return SVGButtonImage.DistDisplayFormat_CumulativeDefaultDescending

            Case Else : Return SVGButtonImage.DistDisplayFormat_ProbabilityDensity
        End Select
    End Function

    Private Sub DXDropButtonDistDisplayFormat_ShowDropDown(ByVal sender As Object, ByVal e As EventArgs) _
            Handles DXDropButtonDistDisplayFormat.ShowDropDownControl
        Dim Items As DXMenuItemCollection = DirectCast(
            DXDropButtonDistDisplayFormat.DropDownControl, DXPopupMenu).Items
        ' The menu is rebuilt on every open, so the checked and enabled states reflect the graph
        ' as it is at that moment, not as it was when the window was built.
        Items.Clear()

        Items.Add(CreateDistributionFormatMenuItem(DistributionDisplayFormat.Automatic, "Automatic"))
        Items.Add(CreateDistributionFormatMenuItem(DistributionDisplayFormat.ProbabilityDensity,
            "ProbabilityDensity", p_BeginGroup:=True))
        Items.Add(CreateDistributionFormatMenuItem(DistributionDisplayFormat.RelativeFrequency,
            "RelativeFrequency"))
        Items.Add(CreateDistributionFormatMenuItem(DistributionDisplayFormat.DiscreteProbability,
            "DiscreteProbability"))
        Items.Add(CreateDistributionFormatMenuItem(DistributionDisplayFormat.CumulativeAscending,
            "CumulativeAscending"))
        Items.Add(CreateDistributionFormatMenuItem(DistributionDisplayFormat.CumulativeDescending,
            "CumulativeDescending"))

        ' The overlay choices sit in a submenu in their own group. Choosing one also switches a
        ' cumulative main format back to Automatic (see CreateSecondaryAxisOverlayMenuItem).
        Dim CumulativeOverlayMenuItem As New DXSubMenuItem(Localizer.MenuItemText(DXDropButtonDistDisplayFormat,
            "CumulativeOverlay", Nothing, Nothing, Nothing)) With {
            .BeginGroup = True
        }
        With CumulativeOverlayMenuItem.Items
            .Add(
                CreateSecondaryAxisOverlayMenuItem(
                    DistributionSecondaryAxisDisplay.CumulativeAscending, "CumulativeOverlayAscending"
                )
            )
            .Add(
                CreateSecondaryAxisOverlayMenuItem(
                    DistributionSecondaryAxisDisplay.CumulativeDescending, "CumulativeOverlayDescending"
                )
            )
            .Add(
                CreateSecondaryAxisOverlayMenuItem(DistributionSecondaryAxisDisplay.None, "CumulativeOverlayNone")
            )
        End With
        Items.Add(CumulativeOverlayMenuItem)
    End Sub

    ''' <summary>
    ''' This is the class's default property, so Me(p_Resolved:=False) elsewhere reads it. Pass True
    ''' to get the resolved format, which the icon uses. Pass False to get the stored setting, which
    ''' can be Automatic and is what the menu check marks compare against.
    ''' </summary>
    Default Friend ReadOnly Property CurrentDistDisplayFormat(ByVal p_Resolved As Boolean) As _
        DistributionDisplayFormat
        Get
            If GraphCtrl.Graph Is Nothing Then
                Return If(p_Resolved, DistributionDisplayFormat.Automatic,
                    DistributionDisplayFormat.ProbabilityDensity)
            Else
                ' DirectCast throws if the graph is not a DistributionGraph. Callers reach this
                ' only from distribution-specific paths.
                Dim DistGraph As DistributionGraph = DirectCast(GraphCtrl.Graph, DistributionGraph)
                Return If(p_Resolved, DistGraph.DistributionDisplayFormat_Resolved,
                    DistGraph.DistributionDisplayFormat)
            End If
        End Get
    End Property

    Private ReadOnly Property CurrentSecondaryAxisOverlay As DistributionSecondaryAxisDisplay
        Get
            If GraphCtrl.Graph Is Nothing Then Return DistributionSecondaryAxisDisplay.None

            Dim DistGraph As DistributionGraph = (CType(GraphCtrl.Graph, DistributionGraph))
            Return DistGraph.SecondaryAxisDisplay
        End Get
    End Property

    ''' <summary>
    ''' Builds a check item that is checked when p_Format equals the stored, unresolved format, and
    ''' disabled when the graph does not allow that format. Clicking it stores the format and
    ''' refreshes the button icon.
    ''' </summary>
    Private Function CreateDistributionFormatMenuItem(ByVal p_Format As DistributionDisplayFormat,
            ByVal p_CaptionKey As String,
            Optional ByVal p_BeginGroup As Boolean = False) As DXMenuItem
        ' The graph is captured once here, so the click lambda acts on the graph that was attached
        ' when the menu opened.
        Dim DistGraph As DistributionGraph = DirectCast(GraphCtrl.Graph, DistributionGraph)
        Return New DXMenuCheckItem(
            Localizer.MenuItemText(DXDropButtonDistDisplayFormat, p_CaptionKey, Nothing, Nothing, Nothing), p_Format = Me(p_Resolved:=False),
            Nothing, Sub(sender As Object, e As EventArgs)
                         DistGraph.DistributionDisplayFormat = p_Format
                         UpdateWindow()
                     End Sub
            ) With {
            .Enabled = DistGraph.DistributionDisplayFormatIsAllowed(p_Format), .BeginGroup = p_BeginGroup
        }
    End Function

    ''' <summary>
    ''' Builds a check item for one overlay mode, checked when it matches the current overlay.
    ''' Clicking it applies the overlay, with redraw turned off so the several property changes do
    ''' not each repaint the chart.
    ''' </summary>
    Private Function CreateSecondaryAxisOverlayMenuItem(
            p_CumulativeOverlay As DistributionSecondaryAxisDisplay,
            p_CaptionKey As String) As DXMenuItem
        Dim DistGraph As DistributionGraph = DirectCast(GraphCtrl.Graph, DistributionGraph)
        Return New DXMenuCheckItem(
            Localizer.MenuItemText(DXDropButtonDistDisplayFormat, p_CaptionKey, Nothing, Nothing, Nothing),
            p_CumulativeOverlay = CurrentSecondaryAxisOverlay, Nothing,
            Sub(sender As Object, e As EventArgs)
                DistGraph.SecondaryAxisDisplay = p_CumulativeOverlay

                Try
                    GraphCtrl.Redraw = False
                    ' A cumulative main format cannot show a cumulative overlay icon (see the
                    ' image function), so choosing an overlay resets such a format to Automatic.
                    ' Other formats are left as they are.
                    Select Case DistGraph.DistributionDisplayFormat
                        Case DistributionDisplayFormat.CumulativeAscending,
                                DistributionDisplayFormat.CumulativeDescending
                            DistGraph.DistributionDisplayFormat = DistributionDisplayFormat.Automatic
                    End Select
                    DistGraph.SecondaryAxisDisplay = p_CumulativeOverlay
                    UpdateWindow()

                Catch ex As Exception
                    ' A failure is reported through the context rather than thrown out of the menu
                    ' click handler. The last argument is False.
                    Context.DisplayAppException(ex, "Unable to set the cumulative overlay.", False)
                Finally
                    ' Redraw is turned back on in Finally, so the chart repaints even if a setter
                    ' above throws.
                    GraphCtrl.Redraw = True
                End Try
            End Sub)
    End Function

    ''' <summary>
    ''' Creates a distribution graph for one variable and configures it from that variable's data
    ''' snapshot. The caller is responsible for showing the graph, for example by passing it to this
    ''' window's constructor.
    ''' </summary>
    Public Shared Function MakeSingleVariableGraph(
            ByVal p_Variable As DataVariable,
            ByVal p_AppContext As AddinContext) As DistributionGraph
        Dim NewGraph As New DistributionGraph(GraphUsage.Normal, "", p_AppContext)

        MakeSingleVariableGraph_Configure(NewGraph, p_Variable)

        Return NewGraph
    End Function

    Private Shared Sub MakeSingleVariableGraph_Configure(p_Graph As DistributionGraph,
            ByVal p_Variable As DataVariable)
        Dim Snapshot As DataSnapshot = p_Variable.DataSnapshot

        ' The variable name becomes the automatic main title and also the curve name below.
        p_Graph.Title.AutomaticMainText = p_Variable.Name

        ' Adds a single standard distribution curve that reads its values from the variable's
        ' snapshot.
        p_Graph.Curves.AddEx(
            CurveType.DistributionCurve, CurveClassification.Standard,
            New SimResultDataSource(Snapshot), p_Variable.Name, -1)

        ' Date scaling on the X axis is turned on only when the snapshot holds date values.
        p_Graph.XAxis.DateScaling = Snapshot.ValuesAreDates

        ' Copies the variable's Excel number format for X-dimensioned statistics, so exported
        ' values are formatted like the source data.
        p_Graph.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = p_Variable.ExcelNumberFormat
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        ' Forces a garbage collection and runs pending finalizers before the base close logic, so
        ' resources held by the closed graph are released promptly.
        GCUtil.CollectAndRunFinalizers()

        MyBase.OnClosed(e)
    End Sub

    Protected Overrides Sub OnCloseClick(ByVal sender As Object, ByVal e As EventArgs)
        Close()
    End Sub

    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent DisplayHelp()
    End Sub

    Private Sub DXDropDownButtonSettings_ShowDropDownControl(ByVal sender As Object,
            ByVal e As ShowDropDownControlEventArgs) _
            Handles DXDropDownButtonSettings.ShowDropDownControl
        ' The settings menu is cleared and refilled each time it opens, so items are not added
        ' again on later opens.
        Dim PopupMenu = DirectCast(DXDropDownButtonSettings.DropDownControl, DXPopupMenu)
        PopupMenu.Items.Clear()

        DXPopupMenuUtil.AddMenuItem(
            PopupMenu,
            Localizer.MenuItemText(DXDropDownButtonSettings, "GraphFormattingOptions", Nothing, Nothing, Nothing),
            AddressOf DXDropButtonSettings_DisplayGraphFormattingOptions,
            True,
            False,
            Nothing,
            Nothing
        )
    End Sub

    Public Sub DXDropButtonSettings_DisplayGraphFormattingOptions(ByVal sender As Object, ByVal e As EventArgs)
        ' Opens the graph's own options dialog. The graph must be non-null here.
        GraphCtrl.Graph.ShowOptionsDialog()
    End Sub

    Private Sub DXDropDownButtonExport_ShowDropDownControl(
            sender As Object,
            e As ShowDropDownControlEventArgs) _
            Handles DXDropDownButtonExport.ShowDropDownControl
        Dim PopupMenu = DirectCast(DXDropDownButtonExport.DropDownControl, DXPopupMenu)
        PopupMenu.Items.Clear()
        ' Export entries come from GraphCtrl's standard export menu, rebuilt on each open. The
        ' False argument is passed through unchanged.
        GraphCtrl.ConstructStandardExportMenu(PopupMenu, False)
    End Sub

    Private Sub GraphCtrl_ChartInExcelRequest(sender As Object, e As EventArgs) Handles GraphCtrl.ChartInExcelRequest

        ' Chart-in-Excel requests from the control are passed on through the interface event, with
        ' the current graph as the argument.
        RaiseEvent ChartInExcel(GraphCtrl.Graph)
    End Sub

#Region "Events"
    ''' <summary>
    ''' Keeps the format icon in line when the graph is changed from inside the control rather than
    ''' from this window's menu.
    ''' </summary>
    Private Sub GraphCtrl_GraphChange(sender As Object, e As EventArgs) Handles GraphCtrl.GraphChange
        UpdateWindow()
    End Sub

    ''' <summary>
    ''' These events are private and can be handled only through ISingleGraphWindow.
    ''' </summary>
    Private Event DisplayHelp() Implements ISingleGraphWindow.DisplayHelp

    Private Event ChartInExcel(p_Graph As Graph) Implements ISingleGraphWindow.ChartInExcel

    Private Event ApplyPreferencesToGraph(p_Graph As Graph) Implements ISingleGraphWindow.ApplyPreferencesToGraph

#End Region
End Class
