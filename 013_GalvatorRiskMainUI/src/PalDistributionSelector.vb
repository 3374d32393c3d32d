' A WinForms user control for picking a univariate distribution or a time-series model. Categories
' are listed in a nav bar, and the functions of the selected category appear in a DevExpress
' WinExplorer gallery. Initialize must run first: it builds the category and view links and
' restores the last category and function from shared fields, plus the view from the registry. The
' first fill is left to Load or to a later UpdateControl. UpdateControl rebuilds the gallery's row
' records, reconciles the selected function with the category and records the category for the
' next time the selector opens. Double-click, Enter and the context menu all end in
' HandleDistributionChosen, which logs recent use and raises DistributionChoiceMade, while
' m_PreventEvents stops setters and grid focus events from refreshing each other in a loop.
Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.DPI
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.WinExplorer
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Public Class PalDistributionSelector
  Implements IPalDistributionSelector

  ''' <summary>
  ''' Chooses which category list, favorites list, recently-used list and shared memory fields the
  ''' selector works with.
  ''' </summary>
  Public Enum DisplayMode As Integer
    UnivariateDistributions = 0
    TimeSeries = 1
  End Enum

  ''' <summary>
  ''' Used directly as indexes into DXNavBarMenu.Groups, so Categories has to be the first group and
  ''' Views the second.
  ''' </summary>
  Private Enum MenuGroup As Integer
    Categories = 0
    Views = 1
  End Enum

  ''' <summary>
  ''' One gallery row, built in UpdateControl so the unbound column callback only has to index into
  ''' m_Distributions.
  ''' </summary>
  Private Structure DistributionDisplayRecord
    Public Property FunctionName As String
    Public Property Description As String
    Public Property DomainDescription As String
    Public Property Image As Bitmap
  End Structure

  Public Event SelectedCategoryChanged As IPalDistributionSelector.SelectedCategoryChangedEventHandler Implements IPalDistributionSelector.SelectedCategoryChanged
  Public Event SelectedDistributionChanged As IPalDistributionSelector.SelectedDistributionChangedEventHandler Implements IPalDistributionSelector.SelectedDistributionChanged
  Public Event DistributionChoiceMade As IPalDistributionSelector.DistributionChoiceMadeEventHandler Implements IPalDistributionSelector.DistributionChoiceMade

  ''' <summary>
  ''' Track the last selected category, so that it can be restored if the selector is re-opened
  ''' </summary>
  Private Shared s_RememberedDistributionCategory As RiskFunctions.Category
  ''' <summary>
  ''' Shared fields outlive each instance and are kept separately per mode. A category of zero means
  ''' nothing has been remembered yet, and Initialize tests for exactly that.
  ''' </summary>
  Private Shared s_RememberedTimeSeriesCategory As RiskFunctions.Category
  Private Shared s_RememberedDistributionFunction As String
  Private Shared s_RememberedTimeSeriesFunction As String
  ''' <summary>
  ''' Stays Nothing until Initialize runs; Initialized, Load and UpdateControl all test it before
  ''' doing any work.
  ''' </summary>
  Private m_Context As RiskContext
  Private m_Localizer As FormLocalizer
  Private m_DisplayMode As DisplayMode
  ''' <summary>
  ''' Registry store under the settings path; only the "View" value is read and written here.
  ''' </summary>
  Private m_PersistenceStore As PersistenceStore

  ''' <summary>List of categories displayed in the NavBar's Categories sublist</summary>
  Private m_Categories As List(Of RiskFunctions.Category)
  Private m_SelectedCategory As RiskFunctions.Category

  ''' <summary>List of views displayed in the NavBar's View sublist</summary>
  Private m_Views As New Dictionary(Of IPalDistributionSelector.DisplayView, String)
  ''' <summary>
  ''' Its numeric value is also used as the selected link index of the Views group, so the enum
  ''' values must match the order the view links are added: Grid, Details, List.
  ''' </summary>
  Private m_SelectedView As IPalDistributionSelector.DisplayView

  ''' <summary>List of distributions found for the selected category, in the same order as they appear in dxGC</summary>
  Private m_Distributions As New List(Of DistributionDisplayRecord)

  ''' <summary>
  ''' Name of the selected function, or Nothing. UpdateControl matches it against the category
  ''' case-insensitively.
  ''' </summary>
  Private m_SelectedDistribution As String
  ''' <summary>
  ''' Set when the context menu opens, so the menu handlers act on the item that was right-clicked
  ''' rather than on the current selection.
  ''' </summary>
  Private m_RightClickedDistributionFunction As String

  ''' <summary>
  ''' Reentrancy guard. While it is True, UpdateControl returns at once, and the double-click and
  ''' mouse-down handlers ignore input.
  ''' </summary>
  Private m_PreventEvents As Boolean = False

  ''' <summary>
  ''' Must be called before the control loads if it is to be filled on Load. Calling it again
  ''' rebuilds the fields but adds nav bar links to the existing ones.
  ''' </summary>
  Public Sub Initialize(p_Context As RiskContext,
                        p_DisplayMode As DisplayMode)

    m_Context = p_Context
    m_Localizer = New FormLocalizer(m_Context, Me, Nothing)

    m_DisplayMode = p_DisplayMode
    m_PersistenceStore = New PersistenceStore(PersistenceStore.StorageLocation.Registry,
                                              m_Context.SettingDefaults.RegistryPersistencePath(False) & "\Distribution Selector")
    ' Kept True until the end so nothing triggers UpdateControl while the lists and nav bar are
    ' half built.
    m_PreventEvents = True

    Me.Prompt = m_Localizer.MiscText(If(m_DisplayMode = DisplayMode.UnivariateDistributions, "MainPrompt_SelectDistribution", "MainPrompt_SelectTimeSeriesModel"), Nothing, Nothing, Nothing)

    Select Case m_DisplayMode
      Case DisplayMode.UnivariateDistributions
        m_Categories = New List(Of RiskFunctions.Category) From {RiskFunctions.Category.DistributionsContinuous,
                                                                 RiskFunctions.Category.DistributionsSpecial,
                                                                 RiskFunctions.Category.DistributionsCommon,
                                                                 RiskFunctions.Category.DistributionsDiscrete,
                                                                 RiskFunctions.Category.DistributionsPredefined,
                                                                 RiskFunctions.Category.DistributionsAlt,
                                                                 RiskFunctions.Category.DistributionsFavorites,
                                                                 RiskFunctions.Category.DistributionsAltD,
                                                                 RiskFunctions.Category.DistributionsRecent}
        m_SelectedCategory = s_RememberedDistributionCategory
        ' With no remembered category, start in Recent when there is at least one recently used
        ' distribution; otherwise start in Favorites.
        If s_RememberedDistributionCategory = CType(0, RiskFunctions.Category) Then
          m_SelectedCategory = If(m_Context.RecentlyUsedDistributions.Count = 0,
                                  RiskFunctions.Category.DistributionsFavorites, RiskFunctions.Category.DistributionsRecent)
        End If

      Case DisplayMode.TimeSeries
        m_Categories = New List(Of RiskFunctions.Category) From {RiskFunctions.Category.TimeSeriesAll, RiskFunctions.Category.TimeSeriesARMA,
            RiskFunctions.Category.TimeSeriesGBM, RiskFunctions.Category.TimeSeriesARCH, RiskFunctions.Category.TimeSeriesFavorites, RiskFunctions.Category.TimeSeriesRecent}
        m_SelectedCategory = s_RememberedTimeSeriesCategory
        ' Same rule for time series: TimeSeriesRecent if any model has been used recently,
        ' otherwise TimeSeriesFavorites.
        If s_RememberedTimeSeriesCategory = CType(0, RiskFunctions.Category) Then
          m_SelectedCategory = If(m_Context.RecentlyUsedTimeSeries.Count = 0,
                                  RiskFunctions.Category.TimeSeriesFavorites, RiskFunctions.Category.TimeSeriesRecent)
        End If

      Case Else
        Throw New ArgumentOutOfRangeException("DisplayMode")
    End Select

    With m_Views
      .Clear()
      .Add(IPalDistributionSelector.DisplayView.Grid, m_Localizer.MenuItemText("LeftPanelMenu", "Grid", Nothing, Nothing, Nothing))
      .Add(IPalDistributionSelector.DisplayView.Details, m_Localizer.MenuItemText("LeftPanelMenu", "Details", Nothing, Nothing, Nothing))
      .Add(IPalDistributionSelector.DisplayView.List, m_Localizer.MenuItemText("LeftPanelMenu", "List", Nothing, Nothing, Nothing))
    End With

    ' Falls back to Details when no view has been stored yet.
    m_SelectedView = m_PersistenceStore.ReadEnum(Of IPalDistributionSelector.DisplayView)("View", Nothing, IPalDistributionSelector.DisplayView.Details)

    '   Distribution functions
    Select Case m_DisplayMode
      Case DisplayMode.UnivariateDistributions
        ' Keeps the current value when nothing is remembered. On a first Initialize that is
        ' Nothing, and UpdateControl then picks the first function of the category.
        m_SelectedDistribution = If(s_RememberedDistributionFunction Is Nothing, m_SelectedDistribution, s_RememberedDistributionFunction)

      Case DisplayMode.TimeSeries
        m_SelectedDistribution = If(s_RememberedTimeSeriesFunction Is Nothing, m_SelectedDistribution, s_RememberedTimeSeriesFunction)

      Case Else
        Throw New ArgumentOutOfRangeException("DisplayMode")
    End Select

    ' Left panel width in pixels, scaled for DPI. For example, univariate mode at scale 1.5 gives
    ' 145 × 1.5 = 217.5, which CInt rounds to even, giving 218.
    Dim initialSplitterPosition As Integer = CInt((If(m_DisplayMode = DisplayMode.TimeSeries, 130, 145)) * WinFormUtil.DPIScaleFactor(ParentForm, False))
    With DXSplitContainerMain
      .Panel1.Padding = New Padding(.Panel1.Padding.Left, 5, .Panel1.Padding.Right, .Panel1.Padding.Bottom)
      .CollapsePanel = DevExpress.XtraEditors.SplitCollapsePanel.Panel1
      .SplitterPosition = initialSplitterPosition
      .IsSplitterFixed = True
    End With

    With DXNavBarMenu
      .BeginUpdate()

      ' Selected links are drawn bold and hovered links underlined, both based on the hot-tracked
      ' font.
      .Appearance.ItemPressed.Options.UseFont = True
      .Appearance.ItemPressed.Font = New System.Drawing.Font(.Appearance.ItemHotTracked.Font, FontStyle.Bold)
      .Appearance.ItemHotTracked.Options.UseFont = True
      .Appearance.ItemHotTracked.Font = New System.Drawing.Font(.Appearance.ItemHotTracked.Font, FontStyle.Underline)
      .AllowHorizontalResizing = DefaultBoolean.True
      ' One selected link per group, so the category choice and the view choice are highlighted
      ' independently.
      .LinkSelectionMode = DevExpress.XtraNavBar.LinkSelectionModeType.OneInGroup
      .ExplorerBarShowGroupButtons = False

      Dim categoriesNavBarGroup = .Groups.Item(MenuGroup.Categories)
      categoriesNavBarGroup.Caption = m_Localizer.SubmenuHeadingText("LeftPanelMenu", "Categories", Nothing, Nothing, Nothing)
      categoriesNavBarGroup.Expanded = True

      For Each currentCategory In m_Categories
        Dim categoryItemLink = .Items.Add
        categoryItemLink.Caption = RiskFunctions.CategoryName(m_Context, currentCategory)
        categoryItemLink.Hint = categoryItemLink.Caption
        ' Only the DistributionsAltD link can be disabled, and it is disabled whenever its pack
        ' feature is not licensed.
        categoryItemLink.Enabled = ((currentCategory <> RiskFunctions.Category.DistributionsAltD) OrElse
                                    (m_Context.PackFeatureIsLicensed(DT.Core.PackFeature.TrenderKnowledgeManagement)))

        ' A VB For Each variable is new on each pass, so each handler sets its own category. The
        ' setter refreshes and raises its event only when the category actually changes; focus
        ' then returns to the gallery.
        AddHandler categoryItemLink.LinkClicked, Sub()
                                                   SelectedCategory = currentCategory
                                                   ActiveControl = DXGridControlDistributionGallery
                                                 End Sub
        categoriesNavBarGroup.ItemLinks.Add(categoryItemLink)
      Next

      Dim viewNavBarGroup = .Groups.Item(MenuGroup.Views)
      viewNavBarGroup.Caption = m_Localizer.SubmenuHeadingText("LeftPanelMenu", "Views", Nothing, Nothing, Nothing)
      viewNavBarGroup.Expanded = True

      For Each currentView In m_Views
        Dim viewItemLink = .Items.Add
        ' A copy made per pass, so each lambda captures its own key/caption pair.
        Dim capturedVariable = currentView
        viewItemLink.Caption = capturedVariable.Value
        AddHandler viewItemLink.LinkClicked, Sub()
                                               View = capturedVariable.Key
                                               ActiveControl = DXGridControlDistributionGallery
                                             End Sub
        viewNavBarGroup.ItemLinks.Add(viewItemLink)
      Next

      .EndUpdate()
    End With

    ' The guard is cleared without calling UpdateControl; the gallery stays empty until Load or a
    ' later refresh.
    m_PreventEvents = False
  End Sub

  Public ReadOnly Property Initialized As Boolean
    Get
      ' True once Initialize has stored a context.
      Return m_Context IsNot Nothing
    End Get
  End Property

  Private Sub PalDistributionSelector_Load(sender As Object, e As EventArgs) Handles Me.Load
    ' When the control loads before Initialize, nothing is shown until UpdateControl is called
    ' later.
    If m_Context IsNot Nothing Then
      UpdateControl()
    End If
  End Sub

  Public Property Prompt As String Implements IPalDistributionSelector.Prompt
    Get
      ' The prompt is stored only as the caption of PalGroupMain.
      Return Me.PalGroupMain.Text
    End Get
    Set(value As String)
      Me.PalGroupMain.Text = value
    End Set
  End Property

  <Browsable(False)>
  Public Property SelectedCategory As RiskFunctions.Category Implements IPalDistributionSelector.SelectedCategory
    Get
      Return m_SelectedCategory
    End Get
    Set(value As RiskFunctions.Category)
      ' UpdateControl runs before the event, so handlers see the refreshed gallery. That refresh
      ' can itself change SelectedDistribution, for example to the first function of the new
      ' category.
      If value <> m_SelectedCategory Then
        m_SelectedCategory = value
        UpdateControl()
        RaiseEvent SelectedCategoryChanged(value)
      End If
    End Set
  End Property

  <Browsable(False)>
  Public Property SelectedDistribution As String Implements IPalDistributionSelector.SelectedDistribution
    Get
      Return m_SelectedDistribution
    End Get
    Set(value As String)
      ' VB string comparison treats Nothing and "" as equal, so switching between them does not
      ' count as a change and is not remembered.
      If value <> m_SelectedDistribution Then
        m_SelectedDistribution = value
        '   Distribution functions
        Select Case m_DisplayMode
          Case DisplayMode.UnivariateDistributions
            s_RememberedDistributionFunction = m_SelectedDistribution

          Case DisplayMode.TimeSeries
            s_RememberedTimeSeriesFunction = m_SelectedDistribution

          Case Else
            Throw New ArgumentOutOfRangeException("DisplayMode")
        End Select
      End If
      ' Unlike the remembering above, the refresh and the event happen even when the value is
      ' unchanged. Inside UpdateControl the guard turns this nested refresh into a no-op.
      UpdateControl()
      RaiseEvent SelectedDistributionChanged(value)
    End Set
  End Property

  Public Property View As IPalDistributionSelector.DisplayView Implements IPalDistributionSelector.View
    Get
      Return m_SelectedView
    End Get
    Set(value As IPalDistributionSelector.DisplayView)
      ' UpdateControl also writes the new view to the persistence store.
      If value <> m_SelectedView Then
        m_SelectedView = value
        UpdateControl()
      End If
    End Set
  End Property

  Public ReadOnly Property CurrentFavoritesAction As IPalDistributionSelector.FavoritesAction Implements IPalDistributionSelector.CurrentFavoritesAction
    Get
      ' Returns None when nothing is selected, Remove when the selection is already a favorite for
      ' this mode, and Add otherwise.
      If m_SelectedDistribution Is Nothing Then
        Return IPalDistributionSelector.FavoritesAction.None
      End If

      Dim favs As IEnumerable(Of String) = If(m_DisplayMode = DisplayMode.UnivariateDistributions, m_Context.FavoriteDistributions, m_Context.FavoriteTimeSeries)
      Return If(favs.Contains(m_SelectedDistribution), IPalDistributionSelector.FavoritesAction.Remove, IPalDistributionSelector.FavoritesAction.Add)
    End Get
  End Property

  Public Sub AddSelectionToFavorites() Implements IPalDistributionSelector.AddSelectionToFavorites
    If String.IsNullOrEmpty(m_SelectedDistribution) Then
      Return
    End If

    ' The explicit refresh covers the case where Favorites is already selected, because then the
    ' category setter below does nothing.
    If m_DisplayMode = DisplayMode.UnivariateDistributions Then
      m_Context.FavoriteDistributions.Add(m_SelectedDistribution)
      UpdateFavorites()
      Me.SelectedCategory = RiskFunctions.Category.DistributionsFavorites
    Else
      m_Context.FavoriteTimeSeries.Add(m_SelectedDistribution)
      UpdateFavorites()
      Me.SelectedCategory = RiskFunctions.Category.TimeSeriesFavorites
    End If
  End Sub

  Public Sub RemoveSelectionFromFavorites() Implements IPalDistributionSelector.RemoveSelectionFromFavorites
    If String.IsNullOrEmpty(m_SelectedDistribution) Then
      Return
    End If

    Select Case m_DisplayMode
      Case DisplayMode.UnivariateDistributions
        m_Context.FavoriteDistributions.Remove(m_SelectedDistribution)

      Case DisplayMode.TimeSeries
        m_Context.FavoriteTimeSeries.Remove(m_SelectedDistribution)

      Case Else
        Return
    End Select

    ' In a Favorites category the removed item leaves the list. Clearing the selection makes
    ' UpdateControl fall to its not-in-category branch, which selects the first remaining favorite
    ' or, when none are left, shows the empty gallery.
    If m_SelectedCategory = RiskFunctions.Category.DistributionsFavorites OrElse
       m_SelectedCategory = RiskFunctions.Category.TimeSeriesFavorites Then

      SelectedDistribution = Nothing
    End If
    UpdateFavorites()
  End Sub

  Public Sub PeformFavoritesAction(p_Action As IPalDistributionSelector.FavoritesAction) Implements IPalDistributionSelector.PeformFavoritesAction
    ' Default is resolved through CurrentFavoritesAction, which never returns Default, so the
    ' recursion ends after one level. None falls into Case Else and does nothing.
    Select Case p_Action
      Case IPalDistributionSelector.FavoritesAction.Add
        AddSelectionToFavorites()

      Case IPalDistributionSelector.FavoritesAction.Remove
        RemoveSelectionFromFavorites()

      Case IPalDistributionSelector.FavoritesAction.Default
        PeformFavoritesAction(CurrentFavoritesAction)

      Case Else
        Return
    End Select
  End Sub

  ''' <summary>
  ''' Public hook that callers use after changing favorites elsewhere; it is only a full refresh.
  ''' </summary>
  Public Sub UpdateFavorites()
    UpdateControl()
  End Sub

  Public Sub UpdateControl()
    ' Skipped while another refresh or the focus handler is running, and before Initialize.
    If m_PreventEvents OrElse m_Context Is Nothing Then
      Return
    End If
    Try
      ' Held True so that the setters called below do not start nested refreshes, except in the
      ' branch that deliberately clears it.
      m_PreventEvents = True

      Dim distributionIndex As Integer = -1
      Dim distributionsInCategory As IEnumerable(Of String) = RiskFunctions.List(m_Context, SelectedCategory)

      If distributionsInCategory.Count > 0 Then
        ' The selection is matched case-insensitively, and a Nothing selection never counts as in
        ' the category.
        Dim isSelectedDistributionInCategory As Boolean = (SelectedDistribution IsNot Nothing) AndAlso distributionsInCategory.Any(Function(x) x.ToUpperInvariant = SelectedDistribution.ToUpperInvariant)
        Dim isUnivariate As Boolean = m_DisplayMode = DisplayMode.UnivariateDistributions

        ' Rows are rebuilt only once the selection is known to be in the category. An unlicensed
        ' function gets the demo-version text appended to its description.
        If isSelectedDistributionInCategory Then
          m_Distributions.Clear()
          For Each currentFunction In distributionsInCategory
            Dim dispDistr As New DistributionDisplayRecord With {
              .FunctionName = currentFunction,
              .Description = RiskFunctions.FunctionDescription(m_Context, currentFunction, True, isUnivariate, CType(-1, RiskFunctions.Category)) & If(IsFunctionLicensed(currentFunction), "", m_Context.CommonString(CommonString.ProductDemoVersion, Nothing, Nothing, Nothing)),
              .DomainDescription = RiskFunctions.FunctionDomainDescription(m_Context, currentFunction, isUnivariate),
              .Image = RiskFunctions.FunctionImage(m_Context, currentFunction, isUnivariate)
            }
            m_Distributions.Add(dispDistr)
          Next
          ' m_Distributions follows the category list order, so this index is also the data-source
          ' row index in the gallery.
          distributionIndex = m_Distributions.FindIndex(Function(x) x.FunctionName.ToUpperInvariant = SelectedDistribution.ToUpperInvariant)

        Else
          ' Cleared so that the setter below runs a real nested UpdateControl, which does the
          ' rebuild. This outer call then returns early, and Finally clears the flag again.
          m_PreventEvents = False
          Dim simDistributionCategory = If(m_DisplayMode = DisplayMode.UnivariateDistributions, RiskFunctions.Category.DistributionsContinuous, RiskFunctions.Category.TimeSeriesAll)
          Dim lastDistributionCategory = If(m_DisplayMode = DisplayMode.UnivariateDistributions, s_RememberedDistributionCategory, s_RememberedTimeSeriesCategory)
          ' Picks the first function when there is no selection, when already in the catch-all
          ' category, or when the user has just moved away from the remembered category. Example:
          ' with a GBM model selected, clicking ARCH gives ARCH ≠ GBM, so the first ARCH model is
          ' selected. Otherwise it switches to Continuous or All and lets that refresh try again;
          ' there the first test matches, so this cannot loop.
          If String.IsNullOrEmpty(SelectedDistribution) Or (SelectedCategory = simDistributionCategory) Or (SelectedCategory <> lastDistributionCategory) Then
            ' When there is no knowledge of any other category, select the first item in the current category list as the default choice.
            Dim newSelectedFunction As String = distributionsInCategory.FirstOrDefault()
            SelectedDistribution = newSelectedFunction
          Else
            SelectedCategory = simDistributionCategory
          End If
          Return

        End If

      Else
        ' Empty category: no rows and no selection. The setter's nested refresh is suppressed by
        ' the guard, and the view draws the "no functions" message.
        m_Distributions.Clear()
        SelectedDistribution = Nothing

      End If

      With DXWEViewDistributionGallery
        ' The first refresh configures the view and attaches the UnboundSource that the next line
        ' casts to.
        If .DataSource Is Nothing Then
          ApplyCustomizationsToWEView(DXWEViewDistributionGallery)
        End If
        ' The row count decides how many rows the view requests values for through
        ' CustomUnboundColumnData.
        TryCast(.GridControl.DataSource, UnboundSource).SetRowCount(m_Distributions.Count)
        .BeginUpdate()
        Select Case View
          Case IPalDistributionSelector.DisplayView.Details
            .OptionsView.Style = WinExplorerViewStyle.Tiles
            ' Tiles fill the grid width less a scaled 35-pixel allowance. For example, a 400-pixel
            ' grid at scale 1 gives 365-pixel tiles. SizeChanged keeps this width up to date
            ' afterwards.
            .OptionsViewStyles.Tiles.ItemWidth = .GridControl.Width - CInt(35 * WinFormUtil.DPIScaleFactor(ParentForm, False))
          Case IPalDistributionSelector.DisplayView.Grid
            .OptionsView.Style = WinExplorerViewStyle.Medium
          Case IPalDistributionSelector.DisplayView.List
            .OptionsView.Style = WinExplorerViewStyle.List
        End Select
        .EndUpdate()

        ' An index of -1 (empty category) gives a row handle that focuses no item.
        Dim gridHandle As Integer = .GetRowHandle(distributionIndex)
        ' The focus handler is detached while focus is cleared, so clearing does not set
        ' SelectedDistribution to Nothing. Setting the handle afterwards fires it again for the
        ' chosen row, and an unlicensed row then clears the selection.
        RemoveHandler .FocusedRowChanged, AddressOf DXWEViewDistributionGallery_FocusedRowChanged
        .FocusInvalidRow()
        AddHandler .FocusedRowChanged, AddressOf DXWEViewDistributionGallery_FocusedRowChanged
        .FocusedRowHandle = gridHandle

        .RefreshData()
      End With

      With DXNavBarMenu
        ' Highlights the category link by its position in m_Categories, which matches the order
        ' the links were added.
        .Groups.Item(MenuGroup.Categories).SelectedLinkIndex = m_Categories.IndexOf(SelectedCategory)
        .Groups.Item(MenuGroup.Views).SelectedLinkIndex = View
      End With

      ' The view is saved on every completed refresh, not only when it changes.
      m_PersistenceStore.WriteValue("View", Nothing, CInt(m_SelectedView))

      Select Case m_DisplayMode
        Case DisplayMode.UnivariateDistributions
          ' The category is remembered only after a successful refresh, so the not-in-category
          ' branch still compares against the category shown before the switch.
          s_RememberedDistributionCategory = m_SelectedCategory

        Case DisplayMode.TimeSeries
          s_RememberedTimeSeriesCategory = m_SelectedCategory

        Case Else
          Throw New ArgumentOutOfRangeException("DisplayMode")
      End Select

    Catch ex As Exception
      ' Errors are reported through the context instead of propagating to the caller.
      m_Context.DisplayAppException(ex, "Unable to update PalDistributionSelector", True)

    Finally
      m_PreventEvents = False

    End Try
  End Sub

  ''' <summary>
  ''' One-time setup of the gallery view: behaviour and appearance options, an UnboundSource with
  ''' seven unbound columns, the roles those columns play in each item, and the tooltip controller.
  ''' </summary>
  Private Sub ApplyCustomizationsToWEView(ByRef p_WEView As WinExplorerView)
    With p_WEView
      .OptionsBehavior.Editable = False
      .OptionsBehavior.UseOptimizedScrolling = True
      .OptionsBehavior.AutoScrollItemOnMouseClick = True
      .OptionsSelection.ItemSelectionMode = DevExpress.XtraGrid.Views.WinExplorer.IconItemSelectionMode.Click
      .OptionsSelection.MultiSelect = False
      .OptionsView.ShowCheckBoxes = False
      .OptionsView.ShowExpandCollapseButtons = False
      .OptionsView.DrawCheckedItemsAsSelected = True
      .OptionsView.ContentHorizontalAlignment = HorzAlignment.Center
      .OptionsView.AnimationType = GridAnimationType.Default
      .OptionsView.ImageLayoutMode = DevExpress.Utils.Drawing.ImageLayoutMode.Stretch
      .OptionsView.ScrollVisibility = ScrollVisibility.Auto
      .OptionsView.AllowHtmlText = True
      .OptionsViewStyles.Medium.ItemWidth = 100
      .OptionsViewStyles.List.ImageToTextIndent = 10
      .OptionsViewStyles.List.ItemWidth = 120
      .OptionsViewStyles.Tiles.VerticalIndent = -3
      .OptionsViewStyles.Tiles.ContentMargins = New Padding(10, 20, 10, 20)
      .OptionsViewStyles.Tiles.SelectionDrawMode = SelectionDrawMode.Default

      .Appearance.ItemNormal.Options.UseTextOptions = True
      .Appearance.ItemNormal.TextOptions.VAlignment = VertAlignment.Center

      .Appearance.ItemHovered.Options.UseTextOptions = True
      .Appearance.ItemHovered.TextOptions.VAlignment = VertAlignment.Center

      .Appearance.ItemPressed.Options.UseTextOptions = True
      .Appearance.ItemPressed.TextOptions.VAlignment = VertAlignment.Center

      .Appearance.ItemDisabled.Options.UseTextOptions = True
      .Appearance.ItemDisabled.TextOptions.VAlignment = VertAlignment.Center

      .Appearance.ItemDescriptionNormal.Options.UseTextOptions = True
      .Appearance.ItemDescriptionNormal.TextOptions.VAlignment = VertAlignment.Center

      .Appearance.ItemDescriptionHovered.Options.UseTextOptions = True
      .Appearance.ItemDescriptionHovered.TextOptions.VAlignment = VertAlignment.Center

      .Appearance.ItemDescriptionPressed.Options.UseTextOptions = True
      .Appearance.ItemDescriptionPressed.TextOptions.VAlignment = VertAlignment.Center

      .Appearance.ItemDescriptionDisabled.Options.UseTextOptions = True
      .Appearance.ItemDescriptionDisabled.TextOptions.VAlignment = VertAlignment.Center

      ' In high-contrast mode selected items use the system highlight colour.
      If SystemInformation.HighContrast Then
        .Appearance.ItemSelected.BackColor = DrawingUtil.GetHighlightColor
      End If

      ' The source holds no data. Row values are supplied on request by CustomUnboundColumnData,
      ' and the row count is set in UpdateControl.
      Dim wesource = New UnboundSource
      .GridControl.DataSource = wesource
      .GridControl.ForceInitialize()

      ' Removes any columns the grid created during ForceInitialize before the unbound ones are
      ' added.
      .Columns.Clear()

      For Each field In {Tuple.Create("Enabled", "Enabled"), Tuple.Create("Selection", "Selection"),
          Tuple.Create("FunctionName", "FunctionName"), Tuple.Create("Description", "Description"), Tuple.Create("SmallImage", "SmallImage"),
          Tuple.Create("MediumImage", "MediumImage"), Tuple.Create("LargeImage", "LargeImage")}
        With .Columns.AddVisible(field.Item1, field.Item2)

          Select Case .FieldName
            ' Enabled and Selection are boolean columns; every other column is declared as a
            ' string.
            Case "Enabled", "Selection"
              .UnboundType = DevExpress.Data.UnboundColumnType.Boolean
            Case Else
              .UnboundType = DevExpress.Data.UnboundColumnType.String
          End Select
        End With
      Next

      ' Maps the columns to item parts. Enabled greys out unlicensed functions. Selection receives
      ' no value in CustomUnboundColumnData, and check boxes are hidden.
      .ColumnSet.EnabledColumn = .Columns.ColumnByFieldName("Enabled")
      .ColumnSet.CheckBoxColumn = .Columns.ColumnByFieldName("Selection")
      .ColumnSet.TextColumn = .Columns.ColumnByFieldName("FunctionName")
      .ColumnSet.DescriptionColumn = .Columns.ColumnByFieldName("Description")
      .ColumnSet.SmallImageColumn = .Columns.ColumnByFieldName("SmallImage")
      .ColumnSet.MediumImageColumn = .Columns.ColumnByFieldName("MediumImage")
      .ColumnSet.LargeImageColumn = .Columns.ColumnByFieldName("LargeImage")

      ' The gallery's own tooltip controller copies the look of the default controller so its tips
      ' match the rest of the UI.
      DXToolTipController.ToolTipStyle = ToolTipController.DefaultController.ToolTipStyle
      DXToolTipController.Appearance.BorderColor = ToolTipController.DefaultController.Appearance.BorderColor
      DXToolTipController.Appearance.Options.UseBorderColor = ToolTipController.DefaultController.Appearance.Options.UseBorderColor
      p_WEView.GridControl.ToolTipController = DXToolTipController
    End With
  End Sub

  ''' <summary>
  ''' Open a popup menu with options for working with the chosen distribution.
  ''' </summary>
  ''' <param name="p_Distribution">Distribution function</param>
  Private Sub DisplayRightClickMenu(p_Distribution As String)
    ' Context menu items: choose, add or remove from favorites depending on current membership,
    ' edit and remove for predefined distributions, and help.
    Dim popupMenu As New DXPopupMenu
    Dim localString As Func(Of String, String) = Function(p_Key As String) m_Localizer.MenuItemText("DXGridControlDistributionGalleryRightClickMenu", p_Key, Nothing, Nothing, Nothing)

    ' Remembered so each menu handler, which runs after the menu closes, knows which item was
    ' clicked.
    m_RightClickedDistributionFunction = p_Distribution
    ' Predefined distributions are offered only in univariate mode.
    Dim isPredefinedDistribution As Boolean = m_DisplayMode = DisplayMode.UnivariateDistributions AndAlso m_Context.PredefinedDistributions.ContainsItem(p_Distribution)
    Dim rightClickedIsFavorite As Boolean = (If(m_DisplayMode = DisplayMode.UnivariateDistributions,
                                    m_Context.FavoriteDistributions,
                                    m_Context.FavoriteTimeSeries)).Contains(p_Distribution)

    popupMenu.MenuViewType = MenuViewType.Menu
    With popupMenu

      DXPopupMenuUtil.AddMenuItem(popupMenu, localString(If(m_DisplayMode = DisplayMode.UnivariateDistributions, "SelectDistribution", "SelectTimeSeriesModel")),
                                  AddressOf RightClickMenu_ChooseDistribution, True, False, Nothing, Nothing)

      If rightClickedIsFavorite Then
        DXPopupMenuUtil.AddMenuItem(popupMenu, localString("RemoveFromFavorites"), AddressOf RightClickMenu_RemoveFromFavorites, True, True, Nothing, Nothing)
      Else
        DXPopupMenuUtil.AddMenuItem(popupMenu, localString("AddToFavorites"), AddressOf RightClickMenu_AddtoFavorites, True, True, Nothing, Nothing)
      End If

      If isPredefinedDistribution Then
        DXPopupMenuUtil.AddMenuItem(popupMenu, localString("EditDefinition"), AddressOf RightClickMenu_EditPredefinedDistribution, True, True, Nothing, Nothing)
        DXPopupMenuUtil.AddMenuItem(popupMenu, localString("Remove"), AddressOf RightClickMenu_RemovePredefinedDistribution, True, False, Nothing, Nothing)
      End If

      DXPopupMenuUtil.AddMenuItem(popupMenu, localString("HelpOnThisFunction"), AddressOf RightClickMenu_FunctionHelp, True, False, Nothing, Nothing)

      ' The menu opens at the mouse position, converted to this control's coordinates.
      .ShowPopup(Me, PointToClient(MousePosition))
    End With
  End Sub

  Private Sub RightClickMenu_ChooseDistribution(sender As Object, e As EventArgs)
    ' Goes through the same licensing check and recent-list update as a double-click.
    HandleDistributionChosen(m_RightClickedDistributionFunction)
  End Sub

  Private Sub RightClickMenu_AddtoFavorites(sender As Object, e As EventArgs)
    ' No explicit refresh is made here. If the Favorites category is already selected, the
    ' category setter does nothing.
    If m_DisplayMode = DisplayMode.UnivariateDistributions Then
      m_Context.FavoriteDistributions.Add(m_RightClickedDistributionFunction)
      Me.SelectedCategory = RiskFunctions.Category.DistributionsFavorites
    Else
      m_Context.FavoriteTimeSeries.Add(m_RightClickedDistributionFunction)
      Me.SelectedCategory = RiskFunctions.Category.TimeSeriesFavorites
    End If
  End Sub

  Private Sub RightClickMenu_RemoveFromFavorites(sender As Object, e As EventArgs)
    If m_DisplayMode = DisplayMode.UnivariateDistributions Then
      m_Context.FavoriteDistributions.Remove(m_RightClickedDistributionFunction)
    Else
      m_Context.FavoriteTimeSeries.Remove(m_RightClickedDistributionFunction)
    End If
    ' The field is cleared directly rather than through the setter, so no change event fires and
    ' the remembered function is not updated. The refresh then selects the first function of the
    ' category.
    m_SelectedDistribution = Nothing
    UpdateControl()
  End Sub

  Private Sub RightClickMenu_EditPredefinedDistribution(sender As Object, e As EventArgs)
    Dim predefinedDistribution = m_Context.PredefinedDistributions.Item(m_RightClickedDistributionFunction)
    Dim oldName As String = predefinedDistribution.Name
    ' Cancelling leaves the distribution and every list untouched. On OK, the edited state is read
    ' back before the dialog is disposed.
    Using predDistributionEditor As New PredefinedDistributionDialog(m_Context)
      predDistributionEditor.SetDialogState(predefinedDistribution)
      Dim result As DialogResult = m_Context.DisplayModalDialog(predDistributionEditor, ParentForm, Nothing)
      If result <> DialogResult.OK Then
        Return
      End If
      predDistributionEditor.GetDialogState(predefinedDistribution)
    End Using
    ' The selection follows the possibly renamed distribution, so the refresh below keeps it
    ' focused.
    m_SelectedDistribution = predefinedDistribution.Name
    m_Context.PredefinedDistributions.UpdateItem(predefinedDistribution)
    ' After a rename, the recent and favorites lists are rewritten so they point to the new name.
    If predefinedDistribution.Name <> oldName Then
      m_Context.RecentlyUsedDistributions.Replace(oldName, predefinedDistribution.Name)
      m_Context.FavoriteDistributions.Replace(oldName, predefinedDistribution.Name)
    End If

    UpdateControl()
  End Sub

  Private Sub RightClickMenu_RemovePredefinedDistribution(sender As Object, e As EventArgs)
    ' The name is also dropped from the recent and favorites lists. The refresh then picks another
    ' function if the removed one was selected.
    m_Context.PredefinedDistributions.RemoveItem(m_RightClickedDistributionFunction)
    m_Context.RecentlyUsedDistributions.Remove(m_RightClickedDistributionFunction)
    m_Context.FavoriteDistributions.Remove(m_RightClickedDistributionFunction)
    UpdateControl()
  End Sub

  Private Sub RightClickMenu_FunctionHelp(sender As Object, e As EventArgs)
    Dim helpContextID As HelpContext = RiskFunctions.FunctionHelp(m_Context, m_RightClickedDistributionFunction, m_DisplayMode = DisplayMode.UnivariateDistributions)
    ' A zero context means the function has no topic of its own, so the general distributions
    ' window topic is shown instead.
    If helpContextID = 0 Then
      helpContextID = HelpContext.DefineDistributionsWindow
    End If

    m_Context.DisplayHelp(helpContextID)
  End Sub

  Private Sub DXWEViewDistributionGallery_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXWEViewDistributionGallery.CustomUnboundColumnData
    ' Only value reads are served. ListSourceRowIndex indexes m_Distributions directly because the
    ' row count came from that list.
    If Not e.IsGetData Then
      Return
    End If
    Select Case e.Column.FieldName
      Case "Enabled"
        e.Value = IsFunctionLicensed(m_Distributions(e.ListSourceRowIndex).FunctionName)
        Return

      Case "FunctionName"
        ' In Details the text column carries the HTML name plus domain, which AllowHtmlText
        ' renders; the other views show the bare name.
        If View = IPalDistributionSelector.DisplayView.Details Then
          e.Value = GetFunctionNameWithDomain(e.ListSourceRowIndex)
        Else
          e.Value = m_Distributions(e.ListSourceRowIndex).FunctionName
        End If
        Return

      Case "Description"
        e.Value = m_Distributions(e.ListSourceRowIndex).Description
        Return

      Case "SmallImage"
        ' The same bitmap feeds all three image sizes, and the view scales it.
        e.Value = m_Distributions(e.ListSourceRowIndex).Image
        Return

      Case "MediumImage"
        e.Value = m_Distributions(e.ListSourceRowIndex).Image
        Return

      Case "LargeImage"
        e.Value = m_Distributions(e.ListSourceRowIndex).Image
    End Select
  End Sub

  Private Sub DXWEViewDistributionGallery_CustomDrawItem(sender As Object, e As WinExplorerViewCustomDrawItemEventArgs) Handles DXWEViewDistributionGallery.CustomDrawItem
    ' The designer gets the default drawing.
    If MyBase.DesignMode Then
      e.Handled = False
      Return
    End If
    ' Details only: draw the item normally, then add a light grey separator under unselected
    ' items, inset by a scaled 5 pixels at each end. Handled stops a second default draw.
    If View = IPalDistributionSelector.DisplayView.Details Then
      e.Draw()
      If Not e.IsSelected Then
        Dim XMargin As Integer = CInt(5 * WinFormUtil.DPIScaleFactor(ParentForm, False))
        e.Cache.DrawLine(e.SelectionBounds.X + XMargin, e.ItemSeparatorBounds.Y, e.SelectionBounds.X + e.SelectionBounds.Width - XMargin, e.ItemSeparatorBounds.Y, Color.LightGray, 1)
      End If
      e.Handled = True
    End If

  End Sub

  Private Sub DXWEViewDistributionGallery_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles DXWEViewDistributionGallery.FocusedRowChanged
    ' Set here so the setter's nested UpdateControl returns at once. A focus change alone updates
    ' the selection, remembers it and raises the event without rebuilding the gallery.
    m_PreventEvents = True

    Dim galleryView As WinExplorerView = CType(sender, WinExplorerView)
    If galleryView.IsValidRowHandle(e.FocusedRowHandle) Then
      Dim dataSourceIndex As Integer = galleryView.GetDataSourceRowIndex(e.FocusedRowHandle)
      ' An unlicensed item can be focused but never becomes the selection, so Enter, double-click
      ' or the favorites actions cannot act on it.
      If IsFunctionLicensed(m_Distributions(dataSourceIndex).FunctionName) Then
        SelectedDistribution = m_Distributions(dataSourceIndex).FunctionName
      Else
        SelectedDistribution = Nothing
      End If
    Else
      SelectedDistribution = Nothing
    End If

    m_PreventEvents = False
  End Sub

  Private Sub DXWEViewDistributionGallery_ItemDoubleClick(sender As Object, e As WinExplorerViewItemDoubleClickEventArgs) Handles DXWEViewDistributionGallery.ItemDoubleClick
    If m_PreventEvents Then
      Return
    End If
    ' Focus has already moved to the clicked item, so SelectedDistribution names it, or is Nothing
    ' when it is unlicensed.
    HandleDistributionChosen(SelectedDistribution)

  End Sub

  Private Sub DXWEViewDistributionGallery_MouseDown(sender As Object, e As MouseEventArgs) Handles DXWEViewDistributionGallery.MouseDown
    If m_PreventEvents Then
      Return
    End If
    ' A right-click on an item opens the menu for that item without changing the focus or the
    ' selection. Marking the event handled stops the grid's own mouse processing.
    If e.Button = MouseButtons.Right Then
      Dim gridView As WinExplorerView = CType(sender, WinExplorerView)
      Dim hitInfo As DevExpress.XtraGrid.Views.WinExplorer.ViewInfo.WinExplorerViewHitInfo = gridView.CalcHitInfo(e.Location)
      If hitInfo.InItem Then
        Dim dataSourceIndex As Integer = gridView.GetDataSourceRowIndex(hitInfo.RowHandle)
        Dim rightClickedDistribution As String = m_Distributions(dataSourceIndex).FunctionName
        DisplayRightClickMenu(rightClickedDistribution)
        DXMouseEventArgs.GetMouseArgs(e).Handled = True
      End If
    End If
  End Sub

  ''' <summary>
  ''' Handles rendering the message displayed when no distributions are available for the current folder.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e">Parameters for the event</param>
  ''' <remarks>This event handler takes place of having to derive from a custom View (DevEx discourages it anyway, as its expensive and complicated).  This alternative also removes complications with multilingual support.</remarks>
  Private Sub DXWEViewDistributionGallery_CustomDrawEmptyForeground(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs) Handles DXWEViewDistributionGallery.CustomDrawEmptyForeground
    ' The designer gets the default drawing.
    If MyBase.DesignMode Then
      e.Handled = False
      Return
    End If
    e.DefaultDraw()
    Dim noItemsLabel = m_Localizer.MiscText("NoFunctionsFound", Nothing, Nothing, Nothing)
    Dim labelSize = e.Appearance.CalcTextSize(e.Cache, noItemsLabel, e.Bounds.Width).ToSize()
    ' Centres the message by integer division. For example, a 300-pixel-wide area with a 120-pixel
    ' label gives (300 − 120) \ 2 = 90.
    Dim labelX = (e.Bounds.Width - labelSize.Width) \ 2
    Dim labelY = (e.Bounds.Height - labelSize.Height) \ 2
    Dim drawBounds As New Rectangle(New Point(labelX, labelY), labelSize)
    e.Appearance.DrawString(e.Cache, noItemsLabel, drawBounds)
  End Sub

  Private Sub DXWEViewDistributionGallery_ItemKeyDown(sender As Object, e As WinExplorerViewItemKeyEventArgs) Handles DXWEViewDistributionGallery.ItemKeyDown
    ' These are the Keys values A to Z. KeyData includes modifier bits, so Shift or Ctrl with a
    ' letter falls outside the range and is ignored.
    Const CHAR_RNG_LOWEST As Integer = 65
    Const CHAR_RNG_HIGHEST As Integer = 90

    If e.KeyInfo.KeyData = Keys.Enter Then
      HandleDistributionChosen(m_SelectedDistribution)
    ElseIf e.KeyInfo.KeyData >= CHAR_RNG_LOWEST And e.KeyInfo.KeyData <= CHAR_RNG_HIGHEST Then
      Dim galleryView As WinExplorerView = CType(sender, WinExplorerView)
      ' Keys.ToString gives the letter as an upper-case string such as "M". StartsWith is
      ' case-sensitive, so only names starting with the upper-case letter match.
      Dim charAsStr As String = e.KeyInfo.KeyData.ToString()
      Dim focusedRowIdx As Integer = galleryView.GetFocusedDataSourceRowIndex
      Dim dataSourceMax As Integer = m_Distributions.Count - 1
      ' The search starts after the focused item. When the last item is focused, or nothing is
      ' focused (−1), it starts at the first item. An empty list gives a loop from 0 to −1, which
      ' does not run.
      Dim dataSourceMin As Integer = If(focusedRowIdx < dataSourceMax, focusedRowIdx + 1, 0)
      For dataSourceCount As Integer = dataSourceMin To dataSourceMax '   Try for the best match, i.e. a function name beginning with the keystroke......
        If m_Distributions(dataSourceCount).FunctionName.StartsWith(charAsStr) Then
          Dim rowHandle As Integer = galleryView.GetRowHandle(dataSourceCount)
          If galleryView.IsValidRowHandle(rowHandle) Then
            galleryView.FocusedRowHandle = rowHandle
            galleryView.SelectRow(rowHandle)
            Exit For
          End If
        Else
          '   If there are no matches after the focused item, wrap the search around to the start of the list.
          If dataSourceMin > 0 And dataSourceCount = dataSourceMax Then
            dataSourceCount = -1
            dataSourceMin = 0
            dataSourceMax = focusedRowIdx
          End If
        End If
      Next
    End If
  End Sub

  Private Sub DXGridControlDistributionGallery_SizeChanged(sender As Object, e As EventArgs) Handles DXGridControlDistributionGallery.SizeChanged
    ' Skipped until the control sits on a form, because DPI scaling is read from ParentForm.
    If MyBase.ParentForm IsNot Nothing Then
      Dim dxGC As DevExpress.XtraGrid.GridControl = TryCast(sender, DevExpress.XtraGrid.GridControl)
      Dim iconNeutralWidth As Integer = CInt(35 * WinFormUtil.DPIScaleFactor(ParentForm, False))
      DXWEViewDistributionGallery.OptionsViewStyles.Tiles.ItemWidth = dxGC.Width - iconNeutralWidth

    End If


  End Sub

  Private Sub DXToolTipController_GetActiveObjectInfo(sender As Object, e As ToolTipControllerGetActiveObjectInfoEventArgs) Handles DXToolTipController.GetActiveObjectInfo
    ' Tooltips appear only in Grid and List, because Details already shows the description inside
    ' each tile.
    If View <> IPalDistributionSelector.DisplayView.Grid AndAlso View <> IPalDistributionSelector.DisplayView.List Then
      Return
    End If

    Dim gc = TryCast(e.SelectedControl, DevExpress.XtraGrid.GridControl)
    If gc Is Nothing Then
      Return
    End If

    Dim wev = TryCast(gc.GetViewAt(e.ControlMousePosition), WinExplorerView)
    If wev Is Nothing OrElse wev.ColumnSet.DescriptionColumn Is Nothing Then
      Return
    End If

    Dim hitInfo As DevExpress.XtraGrid.Views.WinExplorer.ViewInfo.WinExplorerViewHitInfo = wev.CalcHitInfo(e.ControlMousePosition)
    If hitInfo.InItem Then
      Dim dataSourceIndex As Integer = wev.GetDataSourceRowIndex(hitInfo.RowHandle)
      ' The heading reuses the HTML name-plus-domain text, and the body is the row's description
      ' as displayed.
      Dim tooltipHeading As String = GetFunctionNameWithDomain(dataSourceIndex)
      Dim tooltipBody As String = wev.GetRowCellDisplayText(hitInfo.RowHandle, wev.ColumnSet.DescriptionColumn)
      e.Info = New ToolTipControlInfo(hitInfo.RowHandle, tooltipBody, tooltipHeading, False, DevExpress.Utils.ToolTipIconType.WindLogo, DevExpress.Utils.DefaultBoolean.True)
    End If
  End Sub

  Private Sub DXNavBarMenu_CustomDrawLink(sender As Object, e As DevExpress.XtraNavBar.ViewInfo.CustomDrawNavBarElementEventArgs) Handles DXNavBarMenu.CustomDrawLink
  End Sub

  ''' <summary>
  ''' Invokes the event to notify that a distribution has been chosen and updates the list of recently-used distributions.
  ''' </summary>
  ''' <param name="p_FunctionName">The name of the distribution function.</param>
  Private Sub HandleDistributionChosen(p_FunctionName As String)
    ' Blank or unlicensed names are ignored. Otherwise the name is added to the mode's recent
    ' list, stored directly in the field (no refresh or change event) and reported through
    ' DistributionChoiceMade.
    If IsFunctionLicensed(p_FunctionName) Then
      Select Case m_DisplayMode
        Case DisplayMode.UnivariateDistributions
          m_Context.RecentlyUsedDistributions.Add(p_FunctionName)

        Case DisplayMode.TimeSeries
          m_Context.RecentlyUsedTimeSeries.Add(p_FunctionName)

        Case Else
          Throw New ArgumentOutOfRangeException("DisplayMode")
      End Select
      m_SelectedDistribution = p_FunctionName
      RaiseEvent DistributionChoiceMade(p_FunctionName)
    End If
  End Sub

  Private Function GetFunctionNameWithDomain(p_Index As Integer) As String
    ' Bold name, a spaced dash, then the domain one size smaller, with the size restored
    ' afterwards, as DevExpress HTML text markup.
    Return String.Format("<b>{0}</b>  -  <size=-1>{1}<size=+1>",
                         m_Distributions(p_Index).FunctionName,
                         m_Distributions(p_Index).DomainDescription)
  End Function

  ''' <summary>
  ''' Confirm whether or not the function named in p_FunctionName is licensed, used to filter display
  ''' </summary>
  ''' <param name="p_FunctionName"></param>
  ''' <returns></returns>
  Private Function IsFunctionLicensed(p_FunctionName As String) As Boolean
    ' Blank names count as unlicensed. Only Compound and Splice, matched case-insensitively,
    ' depend on pack features; every other name counts as licensed.
    If String.IsNullOrWhiteSpace(p_FunctionName) Then
      Return False
    ElseIf p_FunctionName.Equals("Compound", StringComparison.InvariantCultureIgnoreCase) Then
      Return m_Context.PackFeatureIsLicensed(DT.Core.PackFeature.CreateCompoundDistributions)
    ElseIf p_FunctionName.Equals("Splice", StringComparison.InvariantCultureIgnoreCase) Then
      Return m_Context.PackFeatureIsLicensed(DT.Core.PackFeature.CreateSplicedDistributions)
    End If
    Return True
  End Function

End Class
