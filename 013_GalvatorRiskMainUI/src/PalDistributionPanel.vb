' Lets the user view and edit up to ten distribution definitions in a DevExpress vertical grid:
' slot 0 is the main distribution and slots 1 to 9 are overlays. Assigning a slot, clearing, or
' changing a parameterization through a menu or dialog rebuilds the grid in UpdateControl. The
' rebuild recreates every row and a keyed table of display items, such as "Param2(1)",
' "Function(0)" and "Name". Grid edits flow the other way: the unbound-data handler writes into a
' display item, and UpdateDistributionArguments copies all of that slot's items back into its
' definition, checks it for errors and raises DistributionChanged. Editor buttons record the slot
' of the focused row in m_DistributionBeingEdited, and menu and range-selector callbacks act on
' that slot later. Initialize must run first, because it creates the localizer, default options
' and repository items, and only at its end does it allow redraws.
Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors
Imports DevExpress.XtraVerticalGrid.Events
Imports DevExpress.XtraVerticalGrid.Rows
Imports DevExpress.XtraVerticalGrid
Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing.Wizard
Imports Galvator.DT.Native
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.TimeSeries
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Public Partial Class PalDistributionPanel
    Implements IDistributionPanel

    ''' <summary>
    ''' Sizes both slot arrays, so valid slot indexes are 0 to 9; index 0 is shown under the
    ''' "Distribution" header and every other index under an "Overlay(n)" header.
    ''' </summary>
    Public Const MAX_NUM_DISTRIBUTIONS = 10

    ''' <summary>
    ''' Bare function name compared, ignoring case, against the text returned by the function
    ''' selector dialog.
    ''' </summary>
    Public Const RISKMAKEINPUT_FUNCTION_NAME As String = "MakeInput"
    ''' <summary>
    ''' Prefixed form used when building formula text, giving "RiskMakeInput(0)" for a fresh input
    ''' or "RiskMakeInput(F)" when an existing formula text F is wrapped.
    ''' </summary>
    Private Shared ReadOnly s_RiskMakeInput_Function As String = $"Risk{RISKMAKEINPUT_FUNCTION_NAME}"

#Region "Private Data"
    ''' <summary>
    ''' Set once by Initialize and passed into every display item, dialog and error report.
    ''' </summary>
    Private m_Context As RiskContext
    ''' <summary>
    ''' Supplies every caption, tooltip, menu text and message, so it must exist before any button
    ''' or combo entry is created.
    ''' </summary>
    Private m_Localizer As FormLocalizer
    ''' <summary>
    ''' Used only to strip icons from the context menus of text editors when an editor is shown.
    ''' </summary>
    Private m_BarManager As BarManager
    ''' <summary>
    ''' Truncation and shift-factor defaults applied to every definition assigned through the
    ''' Distribution setter, and reapplied to all slots when the defaults dialog is confirmed.
    ''' </summary>
    Private m_DefaultParameterOptions As DefaultParameterOptions

    ' Definitional Data
    Private m_Distributions(0 To MAX_NUM_DISTRIBUTIONS - 1) As RiskDistributionDefinition
    ''' <summary>
    ''' Header images, indexed the same way as the distribution slots above; an image is read only
    ''' while a slot's rows are rebuilt.
    ''' </summary>
    Private m_DistributionImages(0 To MAX_NUM_DISTRIBUTIONS - 1) As Bitmap
    ''' <summary>
    ''' False until Initialize finishes, so any UpdateControl call made before then does nothing.
    ''' </summary>
    Private m_Redraw As Boolean = False

    ' Display information
    Private m_DisplayItems As New SortedList(Of String, DistPanelGridItem)

    ''' <summary>
    ''' Slot index captured from the focused row when the function or parameterization button is
    ''' clicked; popup menu handlers and the range-selector completion callback run later and
    ''' operate on this slot.
    ''' </summary>
    Private m_DistributionBeingEdited As Integer
    ''' <summary>
    ''' Set when a rebuild actually happens. RemoveOverlay clears it before raising OverlayRemoved,
    ''' so it can tell whether a handler already caused a rebuild.
    ''' </summary>
    Private m_UpdateOccurred As Boolean
    ''' <summary>
    ''' When True, the unbound-data handler and both combo handlers return at once without touching
    ''' any data.
    ''' </summary>
    Private m_PreventEvents As Boolean = False

    ''' <summary>
    ''' These flags are read only while rows are being created, and their setters do not redraw, so
    ''' a change takes effect at the next rebuild.
    ''' </summary>
    Private m_IsReadOnly As Boolean = False
    Private m_AllowLockIfReadOnly As Boolean = False
    Private m_AllowCollectIfReadOnly As Boolean = False
    Private m_AllowMultiWay As Boolean = False
    Private m_IsRiskMakeInput As Boolean = False

    ''' <summary>
    ''' Maps each editor style to the repository item that renders it; filled once during grid
    ''' initialization and read by DetermineRepositoryItem.
    ''' </summary>
    Private m_RepositoryItems As Dictionary(Of RowEditorStyle, RepositoryItem)
    ''' <summary>
    ''' The Excel selector button is shared by the ExcelSelector, NumericParameter and TableEdit
    ''' repository items. Its Click handler therefore works out the target from the focused row, not
    ''' from the item that owns the button.
    ''' </summary>
    Private WithEvents m_ExcelSelector As EditorButton
    Private WithEvents m_DistributionTypeSelector As EditorButton
    Private WithEvents m_ParameterizationSelector As EditorButton
    Private WithEvents m_SeedSelector As EditorButton
    Private WithEvents m_TableEditButton As EditorButton
    ''' <summary>
    ''' Spin buttons appear only inside the NumericParameter editor; their clicks are routed through
    ''' DoSpinnerChange to the focused value item.
    ''' </summary>
    Private WithEvents m_SpinButtonUp As EditorButton
    Private WithEvents m_SpinButtonDown As EditorButton
    ''' <summary>
    ''' A single check editor serves the Lock, Collect and MultiWay rows; each change is posted at
    ''' once so the value reaches the definition.
    ''' </summary>
    Private WithEvents m_CheckItem As RepositoryItemCheckEdit
    ''' <summary>
    ''' Range-type entries are localized texts, and the same texts become the allowed values of the
    ''' Vary range-type row.
    ''' </summary>
    Private WithEvents m_VaryRangeTypeComboItem As RepositoryItemComboBox
    Private WithEvents m_VaryFunctionComboItem As RepositoryItemComboBox

    'Workaround for a DevEx bug
    Private m_HiddenButtonsDisabled_EndTime As Date?

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Order matters here: the localizer and default options must exist before
    ''' DXGridMain_Initialize builds buttons whose tooltips come from the localizer. Redraw is
    ''' enabled last, so nothing is rebuilt during setup. The grid stays empty until a distribution
    ''' is assigned.
    ''' </summary>
    Public Sub Initialize(
        p_Context As RiskContext,
        p_BarManager As BarManager)

        ' Save our settings
        m_Context = p_Context
        m_BarManager = p_BarManager
        m_Localizer = New FormLocalizer(m_Context, Me, Nothing)

        ' Get our parameter options
        m_DefaultParameterOptions = New DefaultParameterOptions(m_Context, False)

        ' Grid stuff
        DXGridMain_Initialize()

        ' Free to redraw
        m_Redraw = True
    End Sub

#End Region

#Region "Exposed Properties"

    ''' <summary>
    ''' The getter returns the stored slot as it is. The setter first reparameterizes a non-null
    ''' value with the current default truncation and shift factor, so the stored object may not be
    ''' the one passed in. Assigning Nothing empties the slot. Every assignment rebuilds the whole
    ''' grid, and an index outside 0 to 9 fails on the array access.
    ''' </summary>
    Public Property Distribution(p_Index As Integer) As RiskDistributionDefinition Implements IDistributionPanel.Distribution
        Get
            Return m_Distributions(p_Index)
        End Get
        Set(value As RiskDistributionDefinition)

            ' Make sure the distribution gets a complete definition
            If value IsNot Nothing Then
                value = value.ReparameterizeForAutoParameters(m_DefaultParameterOptions.Truncation, m_DefaultParameterOptions.ShiftFactor)
            End If

            ' Set distribution
            m_Distributions(p_Index) = value

            ' Update display
            UpdateControl()

        End Set
    End Property

    ''' <summary>
    ''' Stores the header image only; nothing is redrawn, so an image set after its distribution
    ''' appears only at the next rebuild.
    ''' </summary>
    Public Property DistributionImage(p_Index As Integer) As Bitmap Implements IDistributionPanel.DistributionImage
        Get
            Return m_DistributionImages(p_Index)
        End Get
        Set(value As Bitmap)
            m_DistributionImages(p_Index) = value
        End Set
    End Property

    ''' <summary>
    ''' Setting False suspends rebuilds, and setting True rebuilds at once. For example, set False,
    ''' assign three slots, then set True to get a single rebuild instead of three. Setting the
    ''' current value does nothing.
    ''' </summary>
    <Browsable(False)>
    Public Property Redraw As Boolean Implements IDistributionPanel.Redraw
        Get
            Return m_Redraw
        End Get
        Set(value As Boolean)
            If value = m_Redraw Then Exit Property

            m_Redraw = value

            If m_Redraw Then
                UpdateControl()
            End If
        End Set
    End Property

    ''' <summary>
    ''' When True at rebuild time, data rows are not editable, and the Function, Parameters, Seed
    ''' and Vary rows get no selector editor.
    ''' </summary>
    <Browsable(False)>
    Public Property IsReadOnly As Boolean Implements IDistributionPanel.IsReadOnly
        Get
            Return m_IsReadOnly
        End Get
        Set(value As Boolean)
            If value = m_IsReadOnly Then Exit Property

            m_IsReadOnly = value
        End Set
    End Property


    ''' <summary>
    ''' Lets the Lock row stay editable while read-only is set, except in RiskMakeInput mode, where
    ''' Lock is never editable.
    ''' </summary>
    <Browsable(False)>
    Public Property AllowLockIfReadOnly As Boolean Implements IDistributionPanel.AllowLockIfReadOnly
        Get
            Return m_AllowLockIfReadOnly
        End Get
        Set(value As Boolean)
            If value = m_AllowLockIfReadOnly Then Exit Property

            m_AllowLockIfReadOnly = value
        End Set
    End Property


    ''' <summary>
    ''' Lets the Collect row stay editable while read-only is set; RiskMakeInput mode does not
    ''' affect Collect.
    ''' </summary>
    <Browsable(False)>
    Public Property AllowCollectIfReadOnly As Boolean Implements IDistributionPanel.AllowCollectIfReadOnly
        Get
            Return m_AllowCollectIfReadOnly
        End Get
        Set(value As Boolean)
            If value = m_AllowCollectIfReadOnly Then Exit Property

            m_AllowCollectIfReadOnly = value
        End Set
    End Property


    ''' <summary>
    ''' MultiWay is editable only when the panel is not read-only, this flag is True and
    ''' RiskMakeInput mode is off, so it is stricter than Lock or Collect.
    ''' </summary>
    <Browsable(False)>
    Public Property AllowMultiWay As Boolean Implements IDistributionPanel.AllowMultiWay
        Get
            Return m_AllowMultiWay
        End Get
        Set(value As Boolean)
            If value = m_AllowMultiWay Then Exit Property

            m_AllowMultiWay = value
        End Set
    End Property

    ''' <summary>
    ''' At rebuild time this mode shows the standard seed text instead of the definition's seed,
    ''' forces the main definition's Lock to False, and disables the Seed, Lock and MultiWay rows.
    ''' </summary>
    <Browsable(False)>
    Public Property IsRiskMakeInput As Boolean Implements IDistributionPanel.IsRiskMakeInput
        Get
            Return m_IsRiskMakeInput
        End Get
        Set(value As Boolean)
            If value = m_IsRiskMakeInput Then Exit Property

            m_IsRiskMakeInput = value
        End Set
    End Property

#End Region

#Region "Exposed Functions"

    ''' <summary>
    ''' Focuses the slot's last parameter row, then its Function row, then clears focus, so no row
    ''' stays highlighted. It returns quietly if either row is absent, and any exception, such as an
    ''' empty slot or a slot with no parameters, is swallowed.
    ''' </summary>
    Public Sub SelectDistribution(p_Index As Integer) Implements IDistributionPanel.SelectDistribution
        Try

            ' Select the first row in the displays
            Dim l_LastParameterIndex As Integer = m_Distributions(p_Index).Parameters.Last.ParameterDefinition.Position

            Dim l_GridItem As DistPanelGridItem = Nothing
            ' Keys follow the rebuild format; for example, slot 2 whose last parameter has
            ' position 3 is looked up as "Param3(2)".
            If Not m_DisplayItems.TryGetValue($"Param{l_LastParameterIndex}({p_Index})", l_GridItem) Then Exit Sub
            DXGridMain.FocusedRow = l_GridItem.GridRow
            If Not m_DisplayItems.TryGetValue($"Function({p_Index})", l_GridItem) Then Exit Sub
            DXGridMain.FocusedRow = l_GridItem.GridRow

            ' Hack the highlight off...
            DXGridMain.FocusedRow = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Empties every slot and image and then rebuilds once, which leaves the grid with no rows.
    ''' </summary>
    Public Sub ClearDistributions() Implements IDistributionPanel.ClearDistributions

        ' Clear distribution data
        For l_Index As Integer = 0 To MAX_NUM_DISTRIBUTIONS - 1
            m_Distributions(l_Index) = Nothing
            m_DistributionImages(l_Index) = Nothing
        Next

        ' Update display
        UpdateControl()
    End Sub


    ''' <summary>
    ''' This is the only path that rebuilds the grid, and it marks m_UpdateOccurred only when a
    ''' rebuild really happened, which RemoveOverlay relies on.
    ''' </summary>
    Private Sub UpdateControl()
        If Not Redraw Then Exit Sub

        ConfigureGridDisplayItems()
        m_UpdateOccurred = True
    End Sub

#End Region

#Region "DistributionFields"

    ''' <summary>
    ''' Called after a definition object has been replaced. The editor is hidden so the rows can be
    ''' rebuilt without an active editor. DistributionChanged is always raised, with both flags
    ''' False, and the editor is then reopened on whatever row has focus.
    ''' </summary>
    Public Sub DistributionObjectChanged(p_DistIndex As Integer, p_RaiseEvent As Boolean)

        DXGridMain.HideEditor()

        UpdateControl()

        RaiseEvent DistributionChanged(p_DistIndex, False, False)

        DXGridMain.ShowEditor()

    End Sub


    ''' <summary>
    ''' The reverse of the rebuild: it reads every parameter row of the slot back into the
    ''' definition's parameter objects, and for slot 0 also the description and advanced rows. It
    ''' then refreshes error tooltips and raises DistributionChanged. A missing row key throws, and
    ''' the caller receives the exception.
    ''' </summary>
    Private Sub UpdateDistributionArguments(
        p_DistIndex As Integer,
        p_RaiseEvent As Boolean,
        p_ChangeAsPartofButtonHandler As Boolean)
        Try
            ' Button handlers change values while an editor is open, so the editor is closed here
            ' and reopened in Finally to show the new value.
            If p_ChangeAsPartofButtonHandler Then DXGridMain.HideEditor()

            ' For example, slot 1 gives "(1)", which combines with a position to form keys such as
            ' "Param0(1)".
            Dim l_SuffixString As String = "(" & p_DistIndex & ")"
            Dim l_DistDefinition As RiskDistributionDefinition = m_Distributions(p_DistIndex)

            ' Update parameters
            For Each l_Parameter As RiskDistributionParameter In l_DistDefinition.Parameters
                ' This key must match the one built in ConfigureGridDisplayItems_Distribution, or
                ' the indexer throws KeyNotFoundException.
                Dim l_DisplayItem As DistPanelGridItem = m_DisplayItems($"Param{l_Parameter.ParameterDefinition.Position}{l_SuffixString}")
                l_Parameter.Value = l_DisplayItem.FlexValue
            Next

            ' Update details in the distribution
            If p_DistIndex = 0 Then
                ' Only slot 0 has Name, Category, Units, StaticValue and check rows. The seed is
                ' not copied because the seed dialog edits the definition directly.
                l_DistDefinition.Name = m_DisplayItems("Name").FlexValue
                l_DistDefinition.Category = m_DisplayItems("Category").FlexValue
                l_DistDefinition.Units = m_DisplayItems("Units").FlexValue
                l_DistDefinition.StaticValue = m_DisplayItems("StaticValue").FlexValue
                l_DistDefinition.Lock = CType(m_DisplayItems("Lock"), DistPanelCheckItem).CheckValue
                l_DistDefinition.Collect = CType(m_DisplayItems("Collect"), DistPanelCheckItem).CheckValue
                l_DistDefinition.IsMultiWay = CType(m_DisplayItems("MultiWay"), DistPanelCheckItem).CheckValue
            End If

            ' Check distribution for errors
            CheckDistributionForErrors(m_Distributions(p_DistIndex), p_DistIndex)

            ' The definition no longer is current
            l_DistDefinition = Nothing

            ' Fire event
            RaiseEvent DistributionChanged(p_DistIndex, False, False)
        Finally
            ' Runs even when copying values throws, so a button handler never leaves the editor
            ' closed.
            If p_ChangeAsPartofButtonHandler Then DXGridMain.ShowEditor()
        End Try
    End Sub

#End Region

#Region "Function Argument Grid Code"

#Region "Intitialization"

    ''' <summary>
    ''' The vertical grid is bound to an UnboundSource holding one record, and each row is an
    ''' unbound field. The CustomUnboundData handler supplies and receives the row values through
    ''' the display items. Repository items are created before any options are set.
    ''' </summary>
    Private Sub DXGridMain_Initialize()

        'Our workaround is actually part of the fix...
        Dim l_UnboundSource As New UnboundSource
        ' A single record is enough, because every distribution property is a row of the grid
        ' rather than a record.
        l_UnboundSource.SetRowCount(1)
        DXGridMain.DataSource = l_UnboundSource

        ConfigureRepositoryItemsAndButons()

        With DXGridMain
            .OptionsFilter.AllowFilter = False

            .OptionsMenu.EnableContextMenu = False
            .LayoutStyle = LayoutViewStyle.SingleRecordView
            .OptionsView.AutoScaleBands = True

            .OptionsView.FixRowHeaderPanelWidth = True
            .OptionsView.ShowRootLevelIndent = False
            .OptionsBehavior.ResizeRowValues = False
            .OptionsBehavior.ResizeRowHeaders = False
            .OptionsBehavior.ShowEditorOnMouseUp = False
            .OptionsBehavior.AutoSelectAllInEditor = True
            ' With these options, Enter moves between rows the way Tab would, and the grid does
            ' not handle the Tab key itself.
            .OptionsBehavior.UseEnterAsTab = True
            .OptionsBehavior.UseTabKey = False

            .Appearance.RowHeaderPanel.BackColor = Color.Beige
            ' The beige header colour is used only when Windows is not in high-contrast mode.
            .Appearance.RowHeaderPanel.Options.UseBackColor = Not SystemInformation.HighContrast
            .OptionsView.MinRowAutoHeight = 22

            ' Buttons are allowed on every row, but DetermineRepositoryItem gives unfocused rows
            ' no editor when their buttons are not meant to stay visible.
            .ShowButtonMode = ShowButtonModeEnum.ShowAlways

            .ToolTipController = DXTooltipController
        End With
    End Sub

    ''' <summary>
    ''' Builds the shared buttons, records in each button's Tag whether it stays visible when its
    ''' row is unfocused, and registers one repository item per editor style with both the grid and
    ''' m_RepositoryItems. The dictionary is recreated here, so each style key is added exactly
    ''' once.
    ''' </summary>
    Private Sub ConfigureRepositoryItemsAndButons()

        m_RepositoryItems = New Dictionary(Of RowEditorStyle, RepositoryItem)

        m_ExcelSelector = CreateCustomEditorButton(SVGButtonImage.Excel, "ExcelSelector")
        m_DistributionTypeSelector = CreateStandardEllipsisButton("DistributionTypeSelector")
        m_ParameterizationSelector = CreateStandardEllipsisButton("ParameterizationSelector")
        m_SeedSelector = CreateStandardEllipsisButton("SeedSelector")
        m_TableEditButton = CreateStandardEllipsisButton("TableEditButton")

        m_SpinButtonDown = New EditorButton(ButtonPredefines.Down)
        m_SpinButtonUp = New EditorButton(ButtonPredefines.Up)

        ' These flags match RepositoryButtonsAlwaysVisible; ButtonPressed reads them back through
        ' the button's Tag.
        SetEditorButtonAlwaysVisible(False, m_ExcelSelector)
        SetEditorButtonAlwaysVisible(True, m_DistributionTypeSelector)
        SetEditorButtonAlwaysVisible(True, m_ParameterizationSelector)
        SetEditorButtonAlwaysVisible(True, m_SeedSelector)
        SetEditorButtonAlwaysVisible(True, m_TableEditButton)
        SetEditorButtonAlwaysVisible(False, m_SpinButtonDown)
        SetEditorButtonAlwaysVisible(False, m_SpinButtonUp)

        CreateButtonRepositoryItem(RowEditorStyle.ExcelSelector, False, m_ExcelSelector)
        ' Function, parameterization and seed editors disable typing, so their values change only
        ' through the button dialogs and menus.
        CreateButtonRepositoryItem(RowEditorStyle.FunctionSelector, True, m_DistributionTypeSelector)
        CreateButtonRepositoryItem(RowEditorStyle.ParameterizationSelector, True, m_ParameterizationSelector)
        CreateButtonRepositoryItem(RowEditorStyle.SeedSelector, True, m_SeedSelector)
        ' Button order follows the arguments: down, up, then the Excel selector.
        CreateButtonRepositoryItem(RowEditorStyle.NumericParameter, False, m_SpinButtonDown, m_SpinButtonUp, m_ExcelSelector)
        CreateButtonRepositoryItem(RowEditorStyle.TableEdit, False, m_ExcelSelector, m_TableEditButton)
        ' Used in place of TableEdit when a table row is not focused, so only the table button is
        ' shown there.
        CreateButtonRepositoryItem(RowEditorStyle.TableEditNotFocused, False, m_TableEditButton)

        ' The empty caption and near glyph alignment put the check box at the left edge of the
        ' value cell.
        m_CheckItem = New RepositoryItemCheckEdit With {
                .GlyphAlignment = DevExpress.Utils.HorzAlignment.Near,
                .Caption = ""}
        DXGridMain.RepositoryItems.Add(m_CheckItem)
        m_RepositoryItems.Add(RowEditorStyle.CheckEdit, m_CheckItem)

        m_VaryRangeTypeComboItem = New RepositoryItemComboBox()
        ' Each key is turned into a localized entry, in this order; row building later copies
        ' these entries as the allowed values of the Vary range-type row.
        m_VaryRangeTypeComboItem.Items.AddRange(
            (From l_Key In {"PlusMinusPercent", "PlusMinusActual", "ActualLimits"}
             Select m_Localizer.ComboBoxItem("DXGridMainComboVaryRangeType", l_Key)) _
            .ToArray)
        DXGridMain.RepositoryItems.Add(m_VaryRangeTypeComboItem)
        m_RepositoryItems.Add(RowEditorStyle.VaryRangeType, m_VaryRangeTypeComboItem)

        m_VaryFunctionComboItem = New RepositoryItemComboBox()
        ' Function names are listed literally and are not localized.
        m_VaryFunctionComboItem.Items.AddRange({"Triang", "Uniform", "Trigen", "Normal", "Pert"})
        DXGridMain.RepositoryItems.Add(m_VaryFunctionComboItem)
        m_RepositoryItems.Add(RowEditorStyle.VaryFunctionType, m_VaryFunctionComboItem)

    End Sub

#End Region

#Region "Repository Items and Editor Buttons"

    ''' <summary>
    ''' The flag is boxed into Tag because EditorButton has no field of its own for it.
    ''' </summary>
    Private Sub SetEditorButtonAlwaysVisible(p_AlwaysVisible As Boolean, p_Button As EditorButton)
        p_Button.Tag = p_AlwaysVisible
    End Sub

    ''' <summary>
    ''' A Tag of Nothing converts to False, and a Tag that cannot convert throws and also yields
    ''' False.
    ''' </summary>
    Private Function GetEditorButtonAlwaysVisible(p_Button As EditorButton) As Boolean
        Try
            Return p_Button.Tag
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Removes any buttons the new item starts with, adds the given shared buttons, registers the
    ''' item under the style, and routes its ButtonPressed event to the shared handler. Because
    ''' buttons are shared, one button can belong to several items.
    ''' </summary>
    Private Function CreateButtonRepositoryItem(
        p_Style As RowEditorStyle, p_DisableText As Boolean, ParamArray p_ButtonsToAdd() As EditorButton) _
        As RepositoryItemButtonEdit

        Dim l_RepositoryItem As New RepositoryItemButtonEdit
        If p_DisableText Then
            l_RepositoryItem.TextEditStyle = TextEditStyles.DisableTextEditor
        End If
        l_RepositoryItem.Buttons.Clear()
        l_RepositoryItem.Buttons.AddRange(p_ButtonsToAdd)
        DXGridMain.RepositoryItems.Add(l_RepositoryItem)
        m_RepositoryItems.Add(p_Style, l_RepositoryItem)

        AddHandler l_RepositoryItem.ButtonPressed,
            AddressOf RepositoryItemButtonEdit_ButtonPressed

        Return l_RepositoryItem
    End Function

    ''' <summary>
    ''' Glyph button showing a 16-pixel SVG image, with a localized tooltip looked up by button id.
    ''' </summary>
    Private Function CreateCustomEditorButton(p_SVGImage As SVGButtonImage, p_ButtonId As String) As EditorButton
        Dim l_EditorButton As New EditorButton(ButtonPredefines.Glyph) With {
            .ToolTip = m_Localizer.RepositoryButtonToolTip(p_ButtonId)}
        SVGImages.ApplySVGButtonImage(l_EditorButton.ImageOptions, p_SVGImage, 16)
        Return l_EditorButton
    End Function

    ''' <summary>
    ''' Ellipsis button with a localized tooltip looked up by button id.
    ''' </summary>
    Private Function CreateStandardEllipsisButton(p_ButtonId As String) As EditorButton
        Return New EditorButton(ButtonPredefines.Ellipsis) With {
            .ToolTip = m_Localizer.RepositoryButtonToolTip(p_ButtonId)}
    End Function

#End Region

#Region "Grid Control Support"

    ''' <summary>
    ''' BestFit sizes the columns to their content. The header is then widened by 16 pixels to make
    ''' room for the ellipsis and warning icons that CustomDrawRowHeaderCell places at the right end
    ''' of header cells.
    ''' </summary>
    Private Sub AutoSizeGridColumns()

        'Adjust the column widths to accomodate their content.
        DXGridMain.BestFit()
        DXGridMain.RowHeaderWidth += 16
    End Sub

#End Region

#Region "Configure Grid Display Items"

    ''' <summary>
    ''' Discards every row and display item, then recreates them slot by slot, skipping empty slots,
    ''' so empty slots have no keys. Slot 0's section is followed by the Description and Advanced
    ''' sections, and then come overlays 1 to 9. EndUpdate and RefreshDataSource run in Finally, so
    ''' the grid is never left locked, and they make it re-read every value through
    ''' CustomUnboundData.
    ''' </summary>
    Private Sub ConfigureGridDisplayItems()
        Try
            m_DisplayItems.Clear()
            DXGridMain.Rows.Clear()
            DXGridMain.BeginUpdate()
            For l_DistIndex As Integer = 0 To MAX_NUM_DISTRIBUTIONS - 1

                ' Skip if undefined
                Dim l_DistDefinition As RiskDistributionDefinition = m_Distributions(l_DistIndex)
                If l_DistDefinition Is Nothing Then Continue For

                ConfigureGridDisplayItems_Distribution(l_DistDefinition, l_DistIndex)

                If l_DistIndex = 0 Then
                    ' Description and Advanced rows are tied to the main definition's cell.
                    Dim l_Alt As Microsoft.Office.Interop.Excel.Range = l_DistDefinition.Cell
                    ConfigureGridDisplayItems_AddCategoryRow(m_Localizer.GridRowHeader(DXGridMain, "Description"), "Description")
                    ConfigureGridDisplayItems_AddOneRow(New DistPanelTextItem(m_Context, l_Alt, DXGridMain, RowEditorStyle.ExcelSelector, "Name", m_Localizer.GridRowHeader(DXGridMain, "Name"), Nothing, l_DistDefinition.Name, l_DistDefinition.DefaultName))
                    ConfigureGridDisplayItems_AddOneRow(New DistPanelTextItem(m_Context, l_Alt, DXGridMain, RowEditorStyle.ExcelSelector, "Category", m_Localizer.GridRowHeader(DXGridMain, "Category"), Nothing, l_DistDefinition.Category))
                    ConfigureGridDisplayItems_AddOneRow(New DistPanelTextItem(m_Context, l_Alt, DXGridMain, RowEditorStyle.ExcelSelector, "Units", m_Localizer.GridRowHeader(DXGridMain, "Units"), Nothing, l_DistDefinition.Units))

                    ConfigureGridDisplayItems_AddCategoryRow(m_Localizer.GridRowHeader(DXGridMain, "Advanced"), "Advanced")
                    ConfigureGridDisplayItems_AddOneRow(New DistPanelValueItem(m_Context, l_Alt, DXGridMain, "StaticValue", m_Localizer.GridRowHeader(DXGridMain, "StaticValue"), Nothing, If(l_DistDefinition.Parameterization.DateMode, DistPanelValueItem.ValueType.DateValue, DistPanelValueItem.ValueType.DoubleValue), l_DistDefinition.StaticValue))
                    ' In RiskMakeInput mode the seed is treated as absent, so the row shows the
                    ' standard seed text.
                    Dim l_SeedDefition = If(m_IsRiskMakeInput, Nothing, l_DistDefinition.Seed)
                    ConfigureGridDisplayItems_AddOneRow(New DistPanelSimpleItem(m_Context, l_Alt, DXGridMain, "Seed", m_Localizer.GridRowHeader(DXGridMain, "Seed"), Nothing, SeedDisplayText(l_SeedDefition), If(IsReadOnly, RowEditorStyle.None, RowEditorStyle.SeedSelector)))
                    ' This rebuild step changes the stored main definition itself, not just its
                    ' display.
                    If m_IsRiskMakeInput Then l_DistDefinition.Lock = False
                    ConfigureGridDisplayItems_AddOneRow(New DistPanelCheckItem(m_Context, l_Alt, DXGridMain, "Lock", m_Localizer.GridRowHeader(DXGridMain, "Lock"), Nothing, l_DistDefinition.Lock))
                    ConfigureGridDisplayItems_AddOneRow(New DistPanelCheckItem(m_Context, l_Alt, DXGridMain, "Collect", m_Localizer.GridRowHeader(DXGridMain, "Collect"), Nothing, l_DistDefinition.Collect))
                    ConfigureGridDisplayItems_AddOneRow(New DistPanelCheckItem(m_Context, l_Alt, DXGridMain, "MultiWay", m_Localizer.GridRowHeader(DXGridMain, "MultiWay"), Nothing, l_DistDefinition.IsMultiWay))
                End If
            Next
        Finally
            DXGridMain.EndUpdate()
            DXGridMain.RefreshDataSource()
        End Try


        ' Sizing runs after the refresh so BestFit measures the new row contents.
        AutoSizeGridColumns()
    End Sub

    ''' <summary>
    ''' Adds one slot's header, its Function and Parameters rows and one row per parameter, choosing
    ''' the row type from the parameter definition. The error check runs last because it writes
    ''' tooltips onto items that must already be in m_DisplayItems.
    ''' </summary>
    Private Sub ConfigureGridDisplayItems_Distribution(
        p_DistDefinition As RiskDistributionDefinition, p_DistIndex As Integer)

        Dim l_SuffixString As String = "(" & p_DistIndex & ")"
        Dim l_Image As Bitmap = m_DistributionImages(p_DistIndex)

        Dim l_HeaderText As String = m_Localizer.GridRowHeader(DXGridMain, If(p_DistIndex = 0, "Distribution", "Overlay"))
        ' Slot 0 is tagged "Distribution" and slot 3, for example, "Overlay(3)". Overlay detection
        ' and IdentifyOverlayCategoryRow parse this tag, and a leading space is added to the
        ' caption when an image is shown.
        Dim l_Key As String = If(p_DistIndex = 0, "Distribution", $"Overlay{l_SuffixString}")
        If l_Image IsNot Nothing Then l_HeaderText = $" {l_HeaderText}"

        ConfigureGridDisplayItems_AddCategoryRow(l_HeaderText, l_Key, l_Image)

        Dim l_Parameterization As RiskDistributionParameterization = p_DistDefinition.Parameterization

        ' Function row text comes from ExcelFunctionName(False, False, False); in read-only mode
        ' the row gets no selector editor.
        ConfigureGridDisplayItems_AddOneRow(New DistPanelSimpleItem(m_Context, p_DistDefinition.Cell, DXGridMain, $"Function{l_SuffixString}", m_Localizer.GridRowHeader(DXGridMain, "Function"), m_Localizer.ControlToolTip(DXGridMain, "Function"), l_Parameterization.ExcelFunctionName(False, False, False), If(IsReadOnly, RowEditorStyle.None, RowEditorStyle.FunctionSelector)))
        ConfigureGridDisplayItems_AddOneRow(New DistPanelSimpleItem(m_Context, p_DistDefinition.Cell, DXGridMain, $"Parameters{l_SuffixString}", m_Localizer.GridRowHeader(DXGridMain, "Parameters"), m_Localizer.ControlToolTip(DXGridMain, "Parameters"), DetermineParameterizationText(l_Parameterization), If(IsReadOnly, RowEditorStyle.None, RowEditorStyle.ParameterizationSelector)))

        For Each l_Parameter As RiskDistributionParameter In p_DistDefinition.Parameters

            Dim l_ParamDefinition As RiskDistributionParameterDefinition = l_Parameter.ParameterDefinition
            Dim l_ParameterKey As String = $"Param{l_Parameter.ParameterDefinition.Position}{l_SuffixString}"
            Dim l_DisplayText As String = l_Parameter.ParameterDefinition.DisplayText

            ' Date-value parameters get a date suffix and duration parameters a days suffix in
            ' their caption.
            Select Case l_ParamDefinition.DateUsage
                Case ArgumentDateUsage.DateValue
                    l_DisplayText &= $" ({m_Localizer.MiscText("ParameterSuffixDate")})"
                Case ArgumentDateUsage.Duration
                    l_DisplayText &= $" ({m_Localizer.MiscText("ParameterSuffixDays")})"
                Case ArgumentDateUsage.Numeric
                    ' No indication of date usage needed
                Case ArgumentDateUsage.Numeric
                    ' Can't really happen... just ignore it in the display.
            End Select

            ' Row types are chosen in this order: table parameter, then Vary position 3
            ' (range-type combo), then Vary position 5 (function-name text with the function
            ' combo), and otherwise a value row.
            If TypeOf l_Parameter.ParameterDefinition Is RiskDistributionTableParameterDefinition Then
                Dim l_Item As New DistPanelTableItem(m_Context, p_DistDefinition.Cell, DXGridMain,
                    l_ParameterKey, l_DisplayText, l_ParamDefinition.Description, l_ParamDefinition.DateUsage =
                        ArgumentDateUsage.DateValue, l_Parameter.Value)
                ConfigureGridDisplayItems_AddOneRow(l_Item)
            ElseIf l_Parameter.ParameterDefinition.DistributionType = DistributionType.Vary _
                And l_Parameter.ParameterDefinition.Position = 3 Then ' Vary range type
                ' Copies the combo's current entries as strings, so the range-type row's allowed
                ' values are exactly the localized texts shown.
                Dim l_KeysArray(m_VaryRangeTypeComboItem.Items.Count - 1) As String
                For l_KeyIndex As Integer = 0 To m_VaryRangeTypeComboItem.Items.Count - 1
                    l_KeysArray(l_KeyIndex) = CType(m_VaryRangeTypeComboItem.Items(l_KeyIndex), String)
                Next
                Dim l_Item As New DistPanelComboValueItem(m_Context, p_DistDefinition.Cell, DXGridMain,
                    l_ParameterKey, l_DisplayText, l_ParamDefinition.Description,
                    If(IsReadOnly, RowEditorStyle.None, RowEditorStyle.VaryRangeType), l_KeysArray, l_Parameter.Value)
                ConfigureGridDisplayItems_AddOneRow(l_Item)
            ElseIf l_Parameter.ParameterDefinition.DistributionType = DistributionType.Vary _
                And l_Parameter.ParameterDefinition.Position = 5 Then ' Vary function type
                Dim l_Item As New DistPanelTextItem(m_Context, p_DistDefinition.Cell, DXGridMain,
                    If(IsReadOnly, RowEditorStyle.None, RowEditorStyle.VaryFunctionType), l_ParameterKey, l_DisplayText, l_ParamDefinition.Description,
                    l_Parameter.Value)
                ConfigureGridDisplayItems_AddOneRow(l_Item)
            Else
                ' For example, a date-usage parameter is a DateValue only when the
                ' parameterization is in date mode. Otherwise it becomes IntegerValue if only
                ' integers are allowed, or DoubleValue.
                Dim l_ValueType As DistPanelValueItem.ValueType
                If p_DistDefinition.Parameterization.DateMode AndAlso
                    l_ParamDefinition.DateUsage = ArgumentDateUsage.DateValue Then
                    l_ValueType = DistPanelValueItem.ValueType.DateValue
                ElseIf l_Parameter.ParameterDefinition.IntegerValuesOnly Then
                    l_ValueType = DistPanelValueItem.ValueType.IntegerValue
                Else
                    l_ValueType = DistPanelValueItem.ValueType.DoubleValue
                End If

                ' Domain limits are attached only to value rows; table, combo and text rows get
                ' none.
                Dim l_Item As New DistPanelValueItem(m_Context, p_DistDefinition.Cell, DXGridMain,
                    l_ParameterKey, l_DisplayText, l_ParamDefinition.Description, l_ValueType, l_Parameter.Value) With {
                    .MinimumAllowedValue = l_ParamDefinition.DomainMinimum,
                    .MaximumAllowedValue = l_ParamDefinition.DomainMaximum}
                ConfigureGridDisplayItems_AddOneRow(l_Item)
            End If

        Next

        CheckDistributionForErrors(p_DistDefinition, p_DistIndex)

    End Sub

    ''' <summary>
    ''' Header rows cannot take focus and are not put in m_DisplayItems, so IdentifyDisplayItem
    ''' returns Nothing for them; their Tag is used only for overlay detection.
    ''' </summary>
    Private Sub ConfigureGridDisplayItems_AddCategoryRow(
        p_Caption As String, p_Tag As String, Optional p_Image As Bitmap = Nothing)
        Dim l_CategoryRow As New CategoryRow(p_Caption)
        l_CategoryRow.OptionsRow.AllowFocus = False
        l_CategoryRow.Tag = p_Tag

        If p_Image IsNot Nothing Then l_CategoryRow.Properties.ImageOptions.Image = p_Image

        DXGridMain.Rows.Add(l_CategoryRow)
    End Sub

    ''' <summary>
    ''' Sets the row's edit flag, registers the item under its internal name, where a duplicate name
    ''' throws, and appends the row, so the call order sets the row order.
    ''' </summary>
    Private Sub ConfigureGridDisplayItems_AddOneRow(p_Item As DistPanelGridItem)

        p_Item.GridRow.Properties.AllowEdit = Not m_IsReadOnly
        ' The Seed row's edit flag depends only on RiskMakeInput mode; in read-only mode it still
        ' has no selector, because its style is None.
        If p_Item.InternalName = "Seed" Then p_Item.GridRow.Properties.AllowEdit = Not m_IsRiskMakeInput
        ' For example, read-only with AllowLockIfReadOnly set leaves Lock editable unless
        ' RiskMakeInput mode is on.
        If p_Item.InternalName = "Lock" Then p_Item.GridRow.Properties.AllowEdit = (Not m_IsReadOnly OrElse m_AllowLockIfReadOnly) AndAlso Not m_IsRiskMakeInput
        If p_Item.InternalName = "Collect" Then p_Item.GridRow.Properties.AllowEdit = (Not m_IsReadOnly OrElse m_AllowCollectIfReadOnly)
        If p_Item.InternalName = "MultiWay" Then p_Item.GridRow.Properties.AllowEdit = (Not m_IsReadOnly AndAlso m_AllowMultiWay) AndAlso Not m_IsRiskMakeInput

        m_DisplayItems.Add(p_Item.InternalName, p_Item)
        DXGridMain.Rows.Add(p_Item.GridRow)
    End Sub

#End Region

#Region "Grid Behaviours"

    ''' <summary>
    ''' Value cells of rows that cannot be edited are painted in the parent form's background
    ''' colour, so they look inactive.
    ''' </summary>
    Private Sub DXGridMain_CustomDrawRowValueCell(sender As Object, e As CustomDrawRowValueCellEventArgs) Handles DXGridMain.CustomDrawRowValueCell
        If Not CType(e, CustomDrawRowEventArgs).Row.Properties.AllowEdit Then
            e.Appearance.BackColor = Me.ParentForm.BackColor
            e.Appearance.Options.UseBackColor = True
        End If
    End Sub

    'Handle the updating of parameter and type values
    Private Sub DXGridViewMain_CustomUnboundColumnData(sender As Object, e As CustomDataEventArgs) Handles DXGridMain.CustomUnboundData
        ' The grid calls this both to read a row value (IsGetData) and to store an edited one
        ' (IsSetData), and the row's field name is the display-item key. A store immediately
        ' pushes the whole slot back to its definition. Exceptions, such as a field with no item,
        ' are swallowed.
        If m_PreventEvents Then Exit Sub

        Try
            Dim l_DisplayItem As DistPanelGridItem = m_DisplayItems(e.RowProperties.FieldName)
            Dim l_DistIndex As Integer = l_DisplayItem.DistributionIndex

            If e.IsGetData Then

                ' Read the value from the row
                e.Value = l_DisplayItem.GridValue

            ElseIf e.IsSetData Then

                ' Write the value into the row
                l_DisplayItem.GridValue = e.Value
                UpdateDistributionArguments(l_DistIndex, True, False)

            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Combines the alternate-parameter mode with a date suffix; for example, descending
    ''' percentiles in date mode gives the descending text followed by the date suffix in
    ''' parentheses. An unknown mode throws, and the rebuild does not catch it, so it reaches
    ''' whoever triggered the refresh.
    ''' </summary>
    Private Function DetermineParameterizationText(p_Parameterization As RiskDistributionParameterization) As String

        Dim l_Result As String
        Select Case p_Parameterization.AlternateParameterMode
            Case AlternateParameterMode.NotUsed
                l_Result = m_Localizer.MiscText("ParameterizationStandard")
            Case AlternateParameterMode.CumAscPercentiles
                l_Result = m_Localizer.MiscText("ParameterizationAlternate")
            Case AlternateParameterMode.CumDesPercentiles
                l_Result = m_Localizer.MiscText("ParameterizationAlternateDescending")
            Case Else
                Throw New ArgumentOutOfRangeException("AlternateParameterMode")
        End Select
        If p_Parameterization.DateMode Then l_Result &= $" ({m_Localizer.MiscText("ParameterizationSuffixDate")})"
        Return l_Result
    End Function

    ''' <summary>
    ''' Returns Nothing for a null row or for a row whose Tag is not a display-item key, such as a
    ''' header row.
    ''' </summary>
    Private Function IdentifyDisplayItem(p_Row As BaseRow) As DistPanelGridItem
        If p_Row Is Nothing Then Return Nothing

        Try
            Return m_DisplayItems(p_Row.Tag)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the number between the first "(" and the first ")" of the row tag, so "Overlay(3)"
    ''' gives 3 and "Distribution" gives -1. Any tag containing a parenthesised number yields it, so
    ''' callers also check IsOverlayHeaderRow. Non-numeric text or a non-string tag also gives -1.
    ''' </summary>
    Private Function IdentifyOverlayCategoryRow(p_Row As BaseRow) As Integer
        Try
            Dim l_Tag As String = p_Row.Tag

            Dim l_Index1 As Integer = l_Tag.IndexOf("("c)
            Dim l_Index2 As Integer = l_Tag.IndexOf(")"c)

            If l_Index1 < 0 Or l_Index2 < 0 Then Return -1

            Return CInt(l_Tag.Substring(l_Index1 + 1, l_Index2 - l_Index1 - 1))
        Catch
            Return -1
        End Try
    End Function

#End Region

#Region "Helper Code for Button Clicks"

#Region "HelperCode Button Clicks"

    ''' <summary>
    ''' Captures the focused row's slot and opens a popup menu whose handlers act on that slot.
    ''' Excel references are offered only without table parameters, and truncation choices are
    ''' disabled for Pert. "No truncation" is enabled only when the default truncation is None, and
    ''' the shift factor only when the default shift is off and no shift is required.
    ''' </summary>
    Private Sub ParameterizationSelector_Click(sender As Object, e As EventArgs) Handles m_ParameterizationSelector.Click

        Dim l_GridItem As DistPanelGridItem = IdentifyDisplayItem(DXGridMain.FocusedRow)

        'Identify the definition (source)
        'Identify the item to be changed (target)
        m_DistributionBeingEdited = l_GridItem.DistributionIndex

        'Prepare for obtaining the user's input
        Dim l_Parameterization As RiskDistributionParameterization =
            m_Distributions(m_DistributionBeingEdited).Parameterization

        ' Alternate parameters are allowed only for distribution types that PDFAltParamsAllowed
        ' accepts.
        Dim l_AltParametersAllowed As Boolean =
            PDFAltParamsAllowed(l_Parameterization.DistributionType)
        Dim l_TruncationAllowed As Boolean =
            (l_Parameterization.DistributionType <> DistributionType.Pert)

        'Reset the tooltip when the user clicks on the button
        Dim l_Tooltip As String = m_ParameterizationSelector.ToolTip
        m_ParameterizationSelector.ToolTip = Nothing
        m_ParameterizationSelector.ToolTip = l_Tooltip

        Dim l_Menu As New DXPopupMenu
        DXPopupMenuUtil.AddMenuItem(l_Menu, m_Localizer.MenuItemText("DXGridMainParameterizationSelector", "SpecifyExcelReferences"), AddressOf ParameterizationSelector_SpecifyExcelReferences, Not l_Parameterization.HasTableParameter)
        DXPopupMenuUtil.AddMenuItem(l_Menu, m_Localizer.MenuItemText("DXGridMainParameterizationSelector", "ConfigureAlternateParameters"), AddressOf ParameterizationSelector_ConfigureAlternateParameterization, l_AltParametersAllowed)
        DXPopupMenuUtil.AddMenuItem(l_Menu, m_Localizer.MenuItemText("DXGridMainParameterizationSelector", "DefaultParameterOptions"), AddressOf ParameterizationSelector_DefaultParameterOptions, True)
        ' The final argument is stored as the menu item's Tag, and ChangeTruncationType reads it
        ' back as the requested truncation.
        DXPopupMenuUtil.AddCheckMenuItem(l_Menu, m_Localizer.MenuItemText("DXGridMainParameterizationSelector", "ValueTruncationAppliedBeforeShift"), AddressOf ParameterizationSelector_ChangeTruncationType, l_Parameterization.TruncationType = DistributionTruncation.Value, l_TruncationAllowed, True, DistributionTruncation.Value)
        DXPopupMenuUtil.AddCheckMenuItem(l_Menu, m_Localizer.MenuItemText("DXGridMainParameterizationSelector", "ValueTruncationAppliedAfterShift"), AddressOf ParameterizationSelector_ChangeTruncationType, l_Parameterization.TruncationType = DistributionTruncation.ValuePS, l_TruncationAllowed, False, DistributionTruncation.ValuePS)
        DXPopupMenuUtil.AddCheckMenuItem(l_Menu, m_Localizer.MenuItemText("DXGridMainParameterizationSelector", "PercentileTruncation"), AddressOf ParameterizationSelector_ChangeTruncationType, l_Parameterization.TruncationType = DistributionTruncation.Percentile, l_TruncationAllowed, False, DistributionTruncation.Percentile)
        DXPopupMenuUtil.AddCheckMenuItem(l_Menu, m_Localizer.MenuItemText("DXGridMainParameterizationSelector", "NoTruncation"), AddressOf ParameterizationSelector_ChangeTruncationType, l_Parameterization.TruncationType = DistributionTruncation.None, m_DefaultParameterOptions.Truncation = DistributionTruncation.None, False, DistributionTruncation.None)
        DXPopupMenuUtil.AddCheckMenuItem(l_Menu, m_Localizer.MenuItemText("DXGridMainParameterizationSelector", "ShiftFactor"), AddressOf ParameterizationSelector_AddOrRemoveShiftFactor, l_Parameterization.ShiftExists, Not m_DefaultParameterOptions.ShiftFactor AndAlso Not l_Parameterization.ShiftRequired, True)
        DXPopupMenuUtil.AddCheckMenuItem(l_Menu, m_Localizer.MenuItemText("DXGridMainParameterizationSelector", "DateFormatting"), AddressOf ParameterizationSelector_ChangeDateFormatting, l_Parameterization.DateMode, True, True)

        ' Display the menu
        Dim l_CursorPosition As Point = Cursor.Position
        ' Converts the screen cursor position to grid coordinates; for example, cursor (500,300)
        ' with the grid origin at (420,250) opens the menu at (80,50).
        Dim l_Controlposition As Point = DXGridMain.PointToScreen(New Point(0, 0))
        l_Menu.ShowPopup(DXGridMain, New Point(l_CursorPosition.X - l_Controlposition.X, l_CursorPosition.Y - l_Controlposition.Y))
    End Sub

    ''' <summary>
    ''' Hands a completion callback to the host through DisplayExcelRangeSelector; the host shows
    ''' the range picker and calls the callback with the chosen range.
    ''' </summary>
    Private Sub ParameterizationSelector_SpecifyExcelReferences(sender As Object, e As EventArgs)
        'Added delegates as an alternative solution to solve the problem of losing content for declaration range.

        Dim l_Message As String = m_Localizer.Message("SelectDistributionParameterReferences")
        RaiseEvent DisplayExcelRangeSelector(
            New ExcelRangeSelectorEventArgs(
            m_Context,
            AddressOf ParameterizationSelector_SpecifyExcelReferences_Completed,
            "",
            l_Message))

    End Sub
    ''' <summary>
    ''' Pairs the selected cells, in order, with parameter rows Param0, Param1 and so on of the
    ''' edited slot. Each address, relative to the definition's worksheet, is written as a formula,
    ''' and then the slot is pushed back. Selecting fewer cells than parameters updates only the
    ''' first rows, and failures are reported to the user.
    ''' </summary>
    Private Sub ParameterizationSelector_SpecifyExcelReferences_Completed(p_Info As RangeQueryResult)
        Try
            Dim l_DistDef As RiskDistributionDefinition = m_Distributions(m_DistributionBeingEdited)
            Dim l_ParameterRanges = ParameterizationSelector_ConverSelectedRangeIntoParameterRanges(p_Info.Range, l_DistDef)
            Dim l_ParentWorksheet As Microsoft.Office.Interop.Excel.Worksheet = XLRange.ParentWorksheet(l_DistDef.Cell)
            For l_ParameterIndex As Integer = 0 To l_ParameterRanges.Count - 1
                Dim l_GridItem = m_DisplayItems($"Param{l_ParameterIndex}({m_DistributionBeingEdited})")
                Dim l_Formula As String = $"={XLRange.DequalifiedAddress(l_ParameterRanges(l_ParameterIndex), l_ParentWorksheet, True, False, False)}"
                l_GridItem.GridValue = l_Formula
            Next

            ' Extract the distribution
            UpdateDistributionArguments(m_DistributionBeingEdited, True, False)

        Catch ex As Exception
            m_Context.DisplayAppException(ex,
                m_Localizer.Message("UnableToSetExcelReferences"))
        End Try
    End Sub
    ''' <summary>
    ''' Takes cells in Excel's own Cells enumeration order and stops once there is one per
    ''' parameter; for example, five cells for three parameters keeps only the first three.
    ''' </summary>
    Private Function ParameterizationSelector_ConverSelectedRangeIntoParameterRanges(
        p_SelectedRange As Microsoft.Office.Interop.Excel.Range, p_DistDef As RiskDistributionDefinition) _
        As IEnumerable(Of Microsoft.Office.Interop.Excel.Range)

        Dim l_Result As New List(Of Microsoft.Office.Interop.Excel.Range)
        Dim l_SelectedCellsCount As Integer = p_SelectedRange.Cells.Count
        Dim l_ParameterCount As Integer = p_DistDef.Parameters.Count
        For Each l_Cell As Microsoft.Office.Interop.Excel.Range In p_SelectedRange.Cells
            l_Result.Add(l_Cell)
            If l_Result.Count = l_ParameterCount Then
                Exit For
            End If
        Next
        Return l_Result
    End Function
    ''' <summary>
    ''' ReparameterizeDateMode returns a replacement definition with date mode toggled; the slot is
    ''' overwritten and the grid rebuilt.
    ''' </summary>
    Private Sub ParameterizationSelector_ChangeDateFormatting(sender As Object, e As EventArgs)

        Try

            ' Change the parameterization
            m_Distributions(m_DistributionBeingEdited) =
                m_Distributions(m_DistributionBeingEdited).ReparameterizeDateMode(
                Not m_Distributions(m_DistributionBeingEdited).Parameterization.DateMode)

            ' Tell the world
            DistributionObjectChanged(m_DistributionBeingEdited, True)

        Catch ex As Exception
            m_Context.DisplayAppException(ex,
                m_Localizer.Message("UnableToChangeDistributionDateFormatting"))
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the shift factor by replacing the slot's definition with a reparameterized copy,
    ''' then rebuilds.
    ''' </summary>
    Private Sub ParameterizationSelector_AddOrRemoveShiftFactor(sender As Object, e As EventArgs)

        Try

            ' Change the parameterization
            m_Distributions(m_DistributionBeingEdited) =
                m_Distributions(m_DistributionBeingEdited).ReparameterizeShiftFactor(
                Not m_Distributions(m_DistributionBeingEdited).Parameterization.ShiftExists)

            ' Tell the world
            DistributionObjectChanged(m_DistributionBeingEdited, True)

        Catch ex As Exception
            m_Context.DisplayAppException(ex,
                m_Localizer.Message("UnableToChangeDistributionShiftFactor"))
        End Try
    End Sub

    ''' <summary>
    ''' The requested truncation comes from the clicked menu item's Tag; choosing the current
    ''' truncation returns without any rebuild or event.
    ''' </summary>
    Private Sub ParameterizationSelector_ChangeTruncationType(sender As Object, e As EventArgs)

        Try

            ' Change the parameterization
            Dim l_NewTruncationType As DistributionTruncation =
                DirectCast(DirectCast(sender, DXMenuCheckItem).Tag, DistributionTruncation)

            ' If no change occured, exit
            If l_NewTruncationType =
                m_Distributions(m_DistributionBeingEdited).Parameterization.TruncationType Then Exit Sub

            ' Otherwise, perform the update
            m_Distributions(m_DistributionBeingEdited) =
                m_Distributions(m_DistributionBeingEdited).ReparameterizeTruncation(l_NewTruncationType)

            ' Tell the world
            DistributionObjectChanged(m_DistributionBeingEdited, True)

        Catch ex As Exception
            m_Context.DisplayAppException(ex,
                m_Localizer.Message("UnableToChangeDistributionTruncationLimits"))
        End Try
    End Sub

    ''' <summary>
    ''' The dialog works on a variable holding the current parameterization. Only a different object
    ''' in that variable counts as a change, because the check is a reference comparison.
    ''' </summary>
    Private Sub ParameterizationSelector_ConfigureAlternateParameterization(sender As Object, e As EventArgs)

        Try

            ' Fetch the parameterization
            Dim l_Parameterization As RiskDistributionParameterization =
                m_Distributions(m_DistributionBeingEdited).Parameterization
            Dim l_NewParamterization As RiskDistributionParameterization = l_Parameterization

            ' Ask user for the new parameterization; return if user cancels
            If Not AltParameterizationDialog.Display(
                m_Context, Me.ParentForm, l_NewParamterization,
                m_Distributions(m_DistributionBeingEdited).PDF) Then Exit Sub

            ' If no change occured, exit
            If l_Parameterization Is l_NewParamterization Then Exit Sub

            ' Change the parameterization
            m_Distributions(m_DistributionBeingEdited) =
                m_Distributions(m_DistributionBeingEdited).ReparameterizeAltParameters(l_NewParamterization)

            DistributionObjectChanged(m_DistributionBeingEdited, True)

        Catch ex As Exception
            m_Context.DisplayAppException(ex,
                m_Localizer.Message("UnableToChangeAlternateParameterOptions"))
        End Try
    End Sub

    ''' <summary>
    ''' Tells the dialog whether any slot is Pert. On confirmation it saves the options as defaults,
    ''' reapplies truncation and shift to every non-empty slot, and rebuilds once; no
    ''' DistributionChanged event is raised here.
    ''' </summary>
    Private Sub ParameterizationSelector_DefaultParameterOptions(sender As Object, e As EventArgs)

        Try

            ' Do the user thing
            If DefaultParameterOptionsDialog.Display(
                m_Context, Me.ParentForm, m_DefaultParameterOptions,
                m_Distributions.Any(Function(d) d IsNot Nothing AndAlso d.Parameterization.DistributionType = DistributionType.Pert)) Then

                ' Save the settings
                m_DefaultParameterOptions.SaveAsDefaults()

                ' Change all the distribution to reflect new preferences
                For l_Index As Integer = 0 To m_Distributions.Count - 1
                    If m_Distributions(l_Index) IsNot Nothing Then
                        m_Distributions(l_Index) =
                            m_Distributions(l_Index).ReparameterizeForAutoParameters(
                            m_DefaultParameterOptions.Truncation, m_DefaultParameterOptions.ShiftFactor)
                    End If
                Next

                ' Update the display
                UpdateControl()
            End If


        Catch ex As Exception
            m_Context.DisplayAppException(ex,
                m_Localizer.Message("UnableToConfigureParameterDefaults"))
        End Try

    End Sub

    ''' <summary>
    ''' Refits the columns whenever the panel is shown or hidden, so the widths match the current
    ''' contents.
    ''' </summary>
    Private Sub PalDistributionPanel_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        AutoSizeGridColumns()
    End Sub

    ''' <summary>
    ''' The button is shared by several editors, so the target is the focused row's item. The
    ''' callback stores the selected range text with a leading "=", posts the editor value and
    ''' pushes the slot back. For the Name row the picker is labelled with the common range string,
    ''' and any exception is swallowed.
    ''' </summary>
    Private Sub ExcelSelector_Click(sender As Object, e As EventArgs) Handles m_ExcelSelector.Click
        Try
            'Identify the definition (source)
            'Identify the item to be changed (target)
            Dim l_GridItem As DistPanelGridItem = IdentifyDisplayItem(DXGridMain.FocusedRow)
            If l_GridItem Is Nothing Then Exit Sub

            Dim l_SelectFunc As ExcelRangeSelectorAdvancedCallback =
                Sub(p_Info As RangeQueryResult)
                    Dim l_ImportString As String =
                        StringUtil.AddLeadingString(XLRange.ToDialogDisplayString(p_Info.Range), "=")

                    ' Transfer the result into the target
                    l_GridItem.GridValue = l_ImportString

                    ' If the cell doesn't lose focus, the new value won't take effect until the cell
                    ' is selected twice in total (instead of just twice in focus) <grr>
                    DXGridMain.PostEditor()

                    ' Do it
                    UpdateDistributionArguments(l_GridItem.DistributionIndex, True, True)
                End Sub


            Dim l_Label As String = Nothing
            If l_GridItem.InternalName = "Name" Then l_Label = m_Context.CommonString(CommonString.CSRange)
            RaiseEvent DisplayExcelRangeSelector(
                New ExcelRangeSelectorEventArgs(
                m_Context,
                l_SelectFunc,
                "",
                l_Label))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a new function for the focused row's slot, replaces the definition,
    ''' clears Lock, Seed and MultiWay when the result is Pert, and raises DistributionChanged. Its
    ''' second flag is set when the old or the new distribution is Pert, and its third when the user
    ''' accepted the fresh RiskMakeInput prompt.
    ''' </summary>
    Private Sub DistributionTypeSelector_Click(sender As Object, e As EventArgs) Handles m_DistributionTypeSelector.Click
        Dim l_GridItem As DistPanelGridItem = IdentifyDisplayItem(DXGridMain.FocusedRow)

        Dim l_DistTypeChanged As Boolean = False
        Dim l_ChangedToBetaPertFunctions As Boolean = False
        Dim l_IsTrunc As Boolean = False

        'Identify the definition (source)
        'Identify the item to be changed (target)
        m_DistributionBeingEdited = l_GridItem.DistributionIndex
        Dim l_Definition As RiskDistributionDefinition = m_Distributions(m_DistributionBeingEdited)

        ' True when the existing distribution is Pert; it does not compare the old type with the
        ' new one.
        l_DistTypeChanged = (l_Definition.Parameterization.DistributionType = DistributionType.Pert)

        'Prepare for obtaining the user's input
        Dim l_ExcelFunction As String = l_Definition.Parameterization.ExcelFunctionName(False, True, False)

        ' The dialog may replace l_ExcelFunction with the chosen name, and a False result leaves
        ' everything unchanged.
        If SelectFunctionDialog.Display(m_Context,
                                       Me.ParentForm,
                                       l_ExcelFunction,
                                       Nothing, False, PalDistributionSelector.DisplayMode.UnivariateDistributions) Then
            Try


                ' The RiskMakeInput path applies only to slot 0 and only when the current
                ' distribution is not Pert; overlays fall through to the predefined or matching
                ' paths.
                If (l_ExcelFunction.Equals(RISKMAKEINPUT_FUNCTION_NAME, StringComparison.InvariantCultureIgnoreCase) AndAlso Not l_DistTypeChanged AndAlso m_DistributionBeingEdited = 0) Then
                    Dim l_Prompt As String = m_Localizer.Message("WrapWithRiskMakeInputPrompt")
                    l_IsTrunc = m_Context.DisplayFormYesNoQuery(Me.ParentForm, l_Prompt, Nothing, Nothing)
                    If l_IsTrunc Then
                        Dim l_Cell As Microsoft.Office.Interop.Excel.Range = l_Definition.Cell
                        ' Clearing removes every overlay as well, and the cell is saved beforehand
                        ' so the new definition stays on the same cell.
                        ClearDistributions()
                        m_DistributionBeingEdited = 0
                        Distribution(m_DistributionBeingEdited) = New RiskDistributionDefinition(m_Context, l_Cell, $"{s_RiskMakeInput_Function}(0)", False)
                    Else
                        Dim l_ExcelFunctionName As String = l_Definition.ExcelFunction
                        ' For an existing formula text F, this builds "RiskMakeInput(F)" and
                        ' passes the old definition along with it.
                        Dim l_NewExcelFunctionName As String = String.Format("{0}({1})", s_RiskMakeInput_Function, l_ExcelFunctionName)
                        Distribution(m_DistributionBeingEdited) = New RiskDistributionDefinition(m_Context, l_Definition.Cell, l_NewExcelFunctionName, False, l_Definition)
                    End If
                ElseIf m_Context.PredefinedDistributions.ContainsItem(l_ExcelFunction) Then
                    ' Predefined distributions are rebuilt from their stored definition text on
                    ' the current cell, with the old definition passed along.
                    Distribution(m_DistributionBeingEdited) = New RiskDistributionDefinition(m_Context, l_Definition.Cell, m_Context.PredefinedDistributions.Item(l_ExcelFunction).Definition(True), False, l_Definition)
                Else
                    'Copy selected distribution definition back into the distribution
                    Distribution(m_DistributionBeingEdited) = l_Definition.Match(l_ExcelFunction)

                End If

                ' Reads back the stored slot, which the setter has already reparameterized and
                ' redrawn.
                l_ChangedToBetaPertFunctions = (Distribution(m_DistributionBeingEdited).Parameterization.DistributionType = DistributionType.Pert)

                ' These changes are made on the stored definition after the setter's rebuild.
                If l_ChangedToBetaPertFunctions Then
                    Dim l_DistributionDef As RiskDistributionDefinition = m_Distributions(m_DistributionBeingEdited)
                    l_DistributionDef.Lock = False
                    l_DistributionDef.Seed = Nothing
                    l_DistributionDef.IsMultiWay = False
                End If


                RaiseEvent DistributionChanged(m_DistributionBeingEdited, l_DistTypeChanged Or l_ChangedToBetaPertFunctions, l_IsTrunc)


                DXGridMain.ShowEditor()

            Catch ex As Exception
                m_Context.DisplayAppException(ex,
                                             m_Localizer.Message("UnableToChangeDistributionType"))
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The seed dialog edits the definition's seed directly. The row's displayed text is then
    ''' refreshed and DistributionChanged raised, with no rebuild. The editor is closed and reopened
    ''' around the change so it shows the new text.
    ''' </summary>
    Private Sub SeedSelector_Click(sender As Object, e As EventArgs) Handles m_SeedSelector.Click

        Try

            'Identify the definition (source)
            'Identify the item to be changed (target)
            Dim l_GridItem As DistPanelGridItem = IdentifyDisplayItem(DXGridMain.FocusedRow)
            Dim l_DistIndex As Integer = l_GridItem.DistributionIndex
            Dim l_Definition As RiskDistributionDefinition =
                m_Distributions(l_DistIndex)

            'Prepare for obtaining the user's input
            If Not RandomSeedDialog.Display(m_Context, Me.ParentForm, l_Definition) Then Exit Sub

            DXGridMain.HideEditor()

            l_GridItem.GridValue = SeedDisplayText(l_Definition.Seed)

            'Wrapper for DistributionController.DistributionObjectChanged
            RaiseEvent DistributionChanged(l_DistIndex, False, False)

            DXGridMain.ShowEditor()

        Catch ex As Exception
            m_Context.DisplayAppException(ex,
                m_Localizer.Message("UnableToDefineDistributionSeed"))
        End Try
    End Sub

    ''' <summary>
    ''' Up is passed as 0 and down as 1, and the focused value item interprets these codes.
    ''' </summary>
    Private Sub SpinButtonUp_Click(sender As Object, e As EventArgs) Handles m_SpinButtonUp.Click
        DoSpinnerChange(0)
    End Sub

    Private Sub SpinButtonDown_Click(sender As Object, e As EventArgs) Handles m_SpinButtonDown.Click
        DoSpinnerChange(1)
    End Sub

    ''' <summary>
    ''' Only value rows support spinning; for any other focused row the cast fails and the error is
    ''' swallowed.
    ''' </summary>
    Private Sub DoSpinnerChange(p_UpOrDown As Integer)
        Try
            Dim l_DisplayItem As DistPanelValueItem = CType(IdentifyDisplayItem(DXGridMain.FocusedRow), DistPanelValueItem)
            l_DisplayItem.ApplySpinnerIncrement(p_UpOrDown)
            UpdateDistributionArguments(l_DisplayItem.DistributionIndex, True, True)

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Collects every table row of the clicked slot and turns them into columns of one table
    ''' editor. On confirmation it writes each edited column back and pushes the slot. Exceptions
    ''' anywhere are swallowed.
    ''' </summary>
    Private Sub TableEditButton_Click(sender As Object, e As EventArgs) Handles m_TableEditButton.Click
        Try

            ' Find the distribution that was clicked
            Dim l_GridItem As DistPanelTableItem = IdentifyDisplayItem(DXGridMain.FocusedRow)
            Dim l_DistIndex As Integer = l_GridItem.DistributionIndex

            ' Build a list of items
            Dim l_TableItems As New List(Of DistPanelTableItem)
            Dim l_TableItemData As New List(Of Double())
            Dim l_InfoCollection As New PalFieldInfoCollection("TableEditor", m_Localizer.MiscText("TableEditor_WindowCaption"))
            ' Columns follow SortedList key order, so "Param10(0)" comes before "Param2(0)".
            ' Because the same list is used to write back, the columns always return to the right
            ' rows.
            For Each l_TableGridItem As DistPanelGridItem In m_DisplayItems.Values

                ' Look at each table that belongs to the selected distribution
                If l_TableGridItem.DistributionIndex = l_DistIndex AndAlso
                    TypeOf l_TableGridItem Is DistPanelTableItem Then

                    Dim l_TableField As DistPanelTableItem = CType(l_TableGridItem, DistPanelTableItem)
                    Dim l_FieldData As Double() = l_TableField.FlexValue.Resolve(True).ValueAsArray
                    Dim l_DataType As PalFieldDataType = If(l_TableField.DateMode, PalFieldDataType.PalDate, PalFieldDataType.PalDouble)
                    Dim l_FieldDefinition As New RiskFieldInfo(
                        l_TableField.InternalName, l_TableField.Caption, -1) With {
                        .AllowEdit = True,
                        .DataType = l_DataType}

                    l_TableItems.Add(l_TableField)
                    l_TableItemData.Add(l_FieldData)
                    l_InfoCollection.Add(l_FieldDefinition)
                End If
            Next

            ' Build the grid contents
            Dim l_ColumnCount As Integer = l_TableItems.Count
            ' The clicked row is itself a table item, so there is at least one column and Max has
            ' values to work on.
            Dim l_RowCount As Integer = l_TableItemData.Select(Function(x) x.Count).Max
            Dim l_Data As New List(Of Double())
            For l_RowIndex As Integer = 0 To l_RowCount - 1
                Dim l_Row As Double() = New Double(l_ColumnCount - 1) {}
                For l_ColumnIndex As Integer = 0 To l_ColumnCount - 1
                    If l_RowIndex < l_TableItemData(l_ColumnIndex).Count Then
                        l_Row(l_ColumnIndex) = l_TableItemData(l_ColumnIndex)(l_RowIndex)
                    Else
                        ' Shorter columns are padded with zeros; for example, with column lengths
                        ' 3 and 5, rows 3 and 4 of the first column hold 0.0.
                        l_Row(l_ColumnIndex) = 0.0
                    End If
                Next
                l_Data.Add(l_Row)
            Next

            ' Invoke the control
            Dim l_Dialog As IEditTableDialog = m_Context.CreateTableEditor(l_InfoCollection, l_Data, False, Nothing, Me.ParentForm, Nothing)

            ' Add an eventhandler supplying default row data
            AddHandler l_Dialog.RowAdded,
                Sub(p_GridData As List(Of Double()), p_Index As Integer)
                    ' Flooring the OLE Automation date gives today's midnight serial, which new
                    ' rows use in date columns.
                    Dim l_Now As Double = Math.Floor(DateTime.Now.ToOADate)
                    Dim l_NewRow As Double() = p_GridData(p_Index)
                    For l_ColumnIndex As Integer = 0 To l_InfoCollection.Count - 1
                        l_NewRow(l_ColumnIndex) = If(l_InfoCollection.Item(l_ColumnIndex).DataType = PalFieldDataType.PalDate, l_Now, 0.0)
                    Next
                End Sub

            ' Add an eventhandler for showing help
            AddHandler l_Dialog.DisplayHelp,
                Sub()
                    ' When no function-specific help is found, help falls back to the distribution
                    ' selection window.
                    Dim l_HelpID As HelpContext = FunctionHelp(m_Context, m_Distributions(l_DistIndex).Parameterization.ExcelFunctionName(False, True, False), False)
                    ' If no obvious help for this distribution, punt to the alphabetical index
                    If l_HelpID = HelpContext.None Then l_HelpID = HelpContext.SelectDistributionWindow
                    m_Context.DisplayHelp(l_HelpID)
                End Sub

            ' Display the table
            If Not l_Dialog.DisplayEditor() Then Exit Sub

            ' Slot table contents back into individual fields (!)
            For l_ColumnIndex As Integer = 0 To l_ColumnCount - 1
                ' Each column receives one value per row of the edited table, including any zeros
                ' that padded it.
                Dim l_FlexData As Double() = (From d As Double() In l_Dialog.Data Select d(l_ColumnIndex)).ToArray
                l_TableItems(l_ColumnIndex).FlexValue = New FlexibleValue(m_Context, l_FlexData, Nothing)
            Next

            UpdateDistributionArguments(l_DistIndex, True, True)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Support for Button Handling"

    ''' <summary>
    ''' Chooses the editor used to draw each row's value (not the active editor). For a row that
    ''' cannot be edited and uses the check editor, the check editor is set to read-only with no
    ''' caption.
    ''' </summary>
    Private Sub DXGridMain_CustomRecordCellEdit(sender As Object, e As GetCustomRowCellEditEventArgs) Handles DXGridMain.CustomRecordCellEdit
        Try
            e.RepositoryItem = DetermineRepositoryItem(e.Row, False)

            If Not e.Row.Properties.AllowEdit _
                AndAlso TypeOf e.RepositoryItem Is RepositoryItemCheckEdit Then
                Dim l_RepositoryItem As RepositoryItemCheckEdit = TryCast(e.RepositoryItem, RepositoryItemCheckEdit)
                l_RepositoryItem.Caption = ""
                l_RepositoryItem.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
                l_RepositoryItem.ReadOnly = True
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Chooses the active editor with the focused-row rules, so hidden buttons now appear, and
    ''' opens a 25 ms window that ButtonPressed checks.
    ''' </summary>
    Private Sub DXGridMain_CustomRecordCellEditForEditing(sender As Object, e As GetCustomRowCellEditEventArgs) Handles DXGridMain.CustomRecordCellEditForEditing
        Try
            e.RepositoryItem = DetermineRepositoryItem(e.Row, True)

            'Workaround for a DevEx bug
            m_HiddenButtonsDisabled_EndTime = Date.Now.AddMilliseconds(25)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rows that cannot be edited get no custom editor. When only drawing, styles whose buttons
    ''' hide on unfocused rows also get none, so the row shows plain text, and TableEdit becomes
    ''' TableEditNotFocused. For example, a numeric row shows plain text until it is focused, then
    ''' gets spinners and the Excel button.
    ''' </summary>
    Private Function DetermineRepositoryItem(
        p_Row As BaseRow, p_ForActiveEditor As Boolean) As RepositoryItem
        Try

            Dim l_Item As DistPanelGridItem = IdentifyDisplayItem(p_Row)

            Dim l_Style As RowEditorStyle = If(l_Item.GridRow.Properties.AllowEdit, l_Item.RowEditorStyle, RowEditorStyle.None)
            ' Tracing an unfocused ExcelSelector row: the style is not None and this is not the
            ' active editor, and the style is not always visible, so the result is None.
            If (l_Style <> RowEditorStyle.None AndAlso Not p_ForActiveEditor) And Not RepositoryButtonsAlwaysVisible(l_Style) Then l_Style = RowEditorStyle.None
            If Not p_ForActiveEditor AndAlso l_Style = RowEditorStyle.TableEdit Then l_Style = RowEditorStyle.TableEditNotFocused

            Return If(l_Style = RowEditorStyle.None, Nothing, m_RepositoryItems(l_Style))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posting at once makes the grid store the new check state through CustomUnboundData without
    ''' the user leaving the row.
    ''' </summary>
    Private Sub m_CheckItem_CheckedStateChanged(sender As Object, e As EventArgs) Handles m_CheckItem.EditValueChanged
        Try
            'raises editvalue event
            DXGridMain.PostEditor()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether a style's editor is shown on unfocused rows. TableEditNotFocused has no case
    ''' and would throw, but DetermineRepositoryItem maps to it only after calling this.
    ''' </summary>
    Private Function RepositoryButtonsAlwaysVisible(p_RowEditorStyle As RowEditorStyle) As Boolean
        Select Case p_RowEditorStyle
            Case RowEditorStyle.None
                Return False
            Case RowEditorStyle.ExcelSelector
                Return False
            Case RowEditorStyle.NumericParameter
                Return False
            Case RowEditorStyle.FunctionSelector
                Return True
            Case RowEditorStyle.ParameterizationSelector
                Return True
            Case RowEditorStyle.SeedSelector
                Return True
            Case RowEditorStyle.CheckEdit
                Return True
            Case RowEditorStyle.VaryRangeType
                Return True
            Case RowEditorStyle.VaryFunctionType
                Return True
            Case RowEditorStyle.ComboEdit
                Return True
            Case RowEditorStyle.TableEdit
                Return True
            Case Else
                Throw New ArgumentOutOfRangeException("RowEditorStyle")
        End Select

    End Function

    ''' <summary>
    ''' For a button that is not flagged always-visible, a press within 25 ms of the active editor
    ''' being chosen makes the editor close and reopen. Before any editor has opened the end time is
    ''' Nothing, and the comparison counts as false.
    ''' </summary>
    Private Sub RepositoryItemButtonEdit_ButtonPressed(sender As Object, e As ButtonPressedEventArgs)

        'Workaround for a DevEx bug
        Dim l_Now As DateTime = DateTime.Now
        If Not GetEditorButtonAlwaysVisible(e.Button) AndAlso l_Now <= m_HiddenButtonsDisabled_EndTime Then
            DXGridMain.HideEditor()
            DXGridMain.ShowEditor()
        End If

    End Sub

    ''' <summary>
    ''' Strips the icons from the context menu of each newly shown editor.
    ''' </summary>
    Private Sub DXGridMain_ShownEditor(sender As Object, e As EventArgs) Handles DXGridMain.ShownEditor
        Dim l_Editor As BaseEdit = DXGridMain.ActiveEditor
        If l_Editor IsNot Nothing Then WinFormUtil.RemoveIconsFromTextEditContextMenu(l_Editor, m_BarManager)
    End Sub

    ''' <summary>
    ''' Opens the overlay menu only when the click lands on an overlay header's ellipsis icon. The
    ''' hit rectangle uses the same scaled size and placement as the drawn icon, so a click
    ''' elsewhere on the header is ignored. Any exception is swallowed.
    ''' </summary>
    Private Sub DXGridMain_MouseClick(sender As Object, e As MouseEventArgs) Handles DXGridMain.MouseClick

        Try

            Dim l_HitInfo As VGridHitInfo = DXGridMain.CalcHitInfo(e.Location)
            Dim l_DistIndex As Integer = IdentifyOverlayCategoryRow(l_HitInfo.Row)

            If l_DistIndex < 0 Then Exit Sub

            If Not IsOverlayHeaderRow(l_HitInfo.Row) Then Exit Sub

            ' The 16-pixel icon follows the grid's scale factor; for example, at 1.5 it becomes 24
            ' by 24.
            Dim l_EditorScaleSizeF As SizeF = l_HitInfo.Row.Grid.ScaleFactor
            Dim l_ScaledSize As New Size(
                    CInt(16 * l_EditorScaleSizeF.Width),
                    CInt(16 * l_EditorScaleSizeF.Height))
            Dim calcRowInconSizeRect As Rectangle = CreateRowIconRect(DXGridMain.ViewInfo(e.Location).HeaderInfo.HeaderRect, l_ScaledSize)

            If Not calcRowInconSizeRect.Contains(e.Location) Then Exit Sub

            Dim l_Menu As New DXPopupMenu

            ' Each menu action captures the slot index, so it acts on the overlay that was
            ' clicked.
            DXPopupMenuUtil.AddMenuItem(l_Menu, m_Localizer.MenuItemText("DXGridMainOverlayOptions", "ClearOverlay"), Sub() RemoveOverlay(l_DistIndex))
            DXPopupMenuUtil.AddMenuItem(l_Menu, m_Localizer.MenuItemText("DXGridMainOverlayOptions", "SetMainDistribution"), Sub() SetMainDistribution(l_DistIndex))

            ' Display the menu
            Dim l_CursorPosition As Point = Cursor.Position
            Dim l_Controlposition As Point = DXGridMain.PointToScreen(New Point(0, 0))
            l_Menu.ShowPopup(DXGridMain, New Point(l_CursorPosition.X - l_Controlposition.X, l_CursorPosition.Y - l_Controlposition.Y))


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Posting on selection stores the chosen function name without waiting for the row to lose
    ''' focus.
    ''' </summary>
    Private Sub m_VaryFunctionComboItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_VaryFunctionComboItem.SelectedIndexChanged
        If m_PreventEvents Then Exit Sub

        DXGridMain.PostEditor()
    End Sub

    ''' <summary>
    ''' Posting on selection stores the chosen range type without waiting for the row to lose focus.
    ''' </summary>
    Private Sub m_VaryRangeTypeComboItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_VaryRangeTypeComboItem.SelectedIndexChanged
        If m_PreventEvents Then Exit Sub

        DXGridMain.PostEditor()
    End Sub

    ''' <summary>
    ''' Tells the newly focused row's item that its editor is active; header rows and failures are
    ''' ignored.
    ''' </summary>
    Private Sub DXGridMain_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles DXGridMain.FocusedRowChanged

        Try
            Dim l_DisplayItem As DistPanelGridItem = IdentifyDisplayItem(e.Row)
            If l_DisplayItem Is Nothing Then Exit Sub

            l_DisplayItem.EditorActivated()
        Catch
        End Try

    End Sub
    ''' <summary>
    ''' Overlay headers get the default drawing plus an ellipsis icon at the right. Data rows with
    ''' an error tooltip get a warning icon in the same place. If drawing fails, Handled is reset so
    ''' the grid draws the cell normally.
    ''' </summary>
    Private Sub DXGridMain_CustomDrawRowHeaderCell(sender As Object, e As CustomDrawRowHeaderCellEventArgs) Handles DXGridMain.CustomDrawRowHeaderCell
        Try
            If IsOverlayHeaderRow(e.Row) Then
                'Draw an ellipsis that when clicked provides "remove" and "change" functionality
                Dim l_EditorScaleSizeF As SizeF = e.Row.Grid.ScaleFactor
                Dim l_ScaledSize As New Size(
                    CInt(16 * l_EditorScaleSizeF.Width),
                    CInt(16 * l_EditorScaleSizeF.Height))
                e.DefaultDraw()
                e.Graphics.DrawIcon(My.Resources.Resources.Ellipsis,
                    CreateRowIconRect(e.Bounds, l_ScaledSize))
                e.Handled = True
            Else
                Dim l_DisplayItem As DistPanelGridItem = IdentifyDisplayItem(e.Row)
                If l_DisplayItem Is Nothing Then Exit Sub

                If Not l_DisplayItem.HasErrorTooltip Then Exit Sub

                Dim l_EditorScaleSizeF As SizeF = e.Row.Grid.ScaleFactor
                Dim l_ScaledSize As New Size(
                    CInt(16 * l_EditorScaleSizeF.Width),
                    CInt(16 * l_EditorScaleSizeF.Height))
                ' The SVG warning image is rendered at the scaled size on each paint and disposed
                ' right after drawing.
                Dim l_WarningImage As System.Drawing.Image = SvgImageExtension.Render(SVGImages.GetButtonImage(SVGButtonImage.Warning), l_ScaledSize, Nothing, DevExpress.Utils.DefaultBoolean.Default, DevExpress.Utils.DefaultBoolean.Default)
                e.DefaultDraw()
                e.Graphics.DrawImage(l_WarningImage, CreateRowIconRect(e.Bounds, l_ScaledSize))
                l_WarningImage.Dispose()
                e.Handled = True

            End If
        Catch ex As Exception
            e.Handled = False
        End Try

    End Sub

#End Region

#Region "Overlay Support"

    ''' <summary>
    ''' A null or non-string tag throws inside the Try and gives False.
    ''' </summary>
    Private Function IsOverlayHeaderRow(p_Row As BaseRow) As Boolean
        Try
            Return DirectCast(p_Row.Tag, String).StartsWith("Overlay")
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Places a square at the right of the bounds, centred vertically. For example, bounds with
    ''' left 0, width 200, top 10, height 22 and a 16-pixel icon give x = 200 - CInt(16.8) = 183 and
    ''' y = 10 + 6 \ 2 = 13.
    ''' </summary>
    Private Function CreateRowIconRect(p_BoundRect As Rectangle, p_IconSize As Size) As Rectangle
        Return New Rectangle(
            p_BoundRect.Right - CInt(1.05 * p_IconSize.Width),
            p_BoundRect.Top + (p_BoundRect.Height - p_IconSize.Height) \ 2,
            p_IconSize.Width, p_IconSize.Height)
    End Function

#End Region

#End Region

#End Region

#Region "Checking and Error Displays"

    ''' <summary>
    ''' Asks the simulation library to check the slot's formula text on its cell. It first clears
    ''' the tooltips of the Parameters row and every parameter row, then places new ones.
    ''' Bad-argument errors go on the matching parameter rows, and any other error goes on the
    ''' Parameters row. Exceptions, such as a missing row key, are swallowed and may leave tooltips
    ''' only partly updated.
    ''' </summary>
    Private Sub CheckDistributionForErrors(
        p_Definition As RiskDistributionDefinition, p_DistIndex As Integer)

        Try
            Dim l_ErrInfo As RunningExcelSimLibContext.DistributionErrInfo =
                RunningExcelSimLibContext.CheckDistributionForErrors(p_Definition.Cell, p_Definition.ExcelFunction, True)

            Dim l_SuffixString As String = "(" & p_DistIndex & ")"

            m_DisplayItems.Item("Parameters" & l_SuffixString).ErrorTooltip = Nothing
            For Each l_Parameter As RiskDistributionParameter In p_Definition.Parameters
                m_DisplayItems.Item(
                    $"Param{l_Parameter.ParameterDefinition.Position}{l_SuffixString}").ErrorTooltip = Nothing
            Next

            If l_ErrInfo IsNot Nothing Then
                If l_ErrInfo.ErrType = RunningExcelSimLibContext.DistributionErrInfo.ErrorType.BadArgs Then
                    For Each l_ArgInfo As RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo In l_ErrInfo.BadArgsInfo

                        'Map argument number to parameter number
                        Dim l_IsStandard As Boolean = p_Definition.Parameterization.AlternateParameterMode _
                            = AlternateParameterMode.NotUsed
                        Dim l_ParameterNumber As Integer
                        If l_IsStandard Then
                            l_ParameterNumber = l_ArgInfo.ArgNum
                        Else
                            ' With alternate parameters, argument numbers are halved and rounded
                            ' down; for example, argument 5 maps to parameter row 2, while in
                            ' standard mode argument 5 maps to row 5.
                            l_ParameterNumber = CInt(Math.Floor(l_ArgInfo.ArgNum / 2))
                        End If

                        Dim l_ParameterError As String
                        Select Case l_ArgInfo.ErrType
                            Case RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo.ArgErrorType.Missing
                                l_ParameterError = m_Localizer.MiscText("ParameterIsMissing")
                            Case RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo.ArgErrorType.InvalidType
                                l_ParameterError = m_Localizer.MiscText("ParameterIsInvalidType")
                            Case RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo.ArgErrorType.InvalidValue
                                l_ParameterError = m_Localizer.MiscText("ParameterIsInvalidValue")
                            Case Else
                                Throw New ArgumentOutOfRangeException("ErrType")
                        End Select

                        ' The tooltip text uses a bold label tag ahead of the localized problem
                        ' text.
                        m_DisplayItems.Item(
                            $"Param{l_ParameterNumber}{l_SuffixString}").ErrorTooltip =
                                $"<b>{m_Localizer.MiscText("ErrorLabel")}</b> {l_ParameterError}"
                    Next
                Else
                    m_DisplayItems.Item(
                        "Parameters" & l_SuffixString).ErrorTooltip =
                            $"<b>{m_Localizer.MiscText("ErrorLabel")}</b> {l_ErrInfo.ErrorMessage}"
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A missing seed shows the localized standard-seed text; otherwise the seed's own display text
    ''' is used.
    ''' </summary>
    Private Function SeedDisplayText(
        p_SeedDefinition As RiskSeedDefinition) As String

        If p_SeedDefinition Is Nothing Then
            Return m_Localizer.MiscText("SeedDefinitionStandard")
        Else
            Return p_SeedDefinition.DisplayText
        End If


    End Function

#End Region

#Region "Tooltip support"

    ''' <summary>
    ''' Provides tooltips only for grid value cells that belong to a display item, and only when no
    ''' other source has already set e.Info.
    ''' </summary>
    Private Sub DXToolTipController_GetActiveObjectInfo(
        sender As Object,
        e As ToolTipControllerGetActiveObjectInfoEventArgs) _
        Handles DXTooltipController.GetActiveObjectInfo

        Try
            If e.SelectedControl IsNot DXGridMain Then Exit Sub
            If e.Info IsNot Nothing Then Exit Sub

            Dim l_HitInfo As VGridHitInfo = DXGridMain.CalcHitInfo(e.ControlMousePosition)

            If l_HitInfo.HitInfoType <> HitInfoTypeEnum.ValueCell Then Exit Sub
            Dim l_DisplayItem As DistPanelGridItem = IdentifyDisplayItem(l_HitInfo.Row)
            If l_DisplayItem Is Nothing Then Exit Sub

            e.Info = l_DisplayItem.CreateTooltip()
        Catch
        End Try
    End Sub

#End Region

#Region "Overlay Support"

    ''' <summary>
    ''' Empties the slot and raises OverlayRemoved. If a handler already caused a rebuild, for
    ''' example by assigning a slot, m_UpdateOccurred is True and no second rebuild happens;
    ''' otherwise one happens here.
    ''' </summary>
    Private Sub RemoveOverlay(p_DistIndex As Integer)

        m_Distributions(p_DistIndex) = Nothing
        m_UpdateOccurred = False
        RaiseEvent OverlayRemoved(p_DistIndex)
        If Not m_UpdateOccurred Then UpdateControl()

    End Sub

    ''' <summary>
    ''' Builds a new main definition from the overlay's formula text on the main cell, passing the
    ''' old main along with it. For Pert it drops Lock, Seed and MultiWay. It swaps the old main
    ''' into the overlay's slot, raises MainDistributionReplaced with the new formula text, and
    ''' rebuilds.
    ''' </summary>
    Private Sub SetMainDistribution(p_DistIndex As Integer)

        ' Save a copy of the main and override distribution
        Dim l_MainDistribution As RiskDistributionDefinition = m_Distributions(0)
        Dim l_OverrideDistribution As RiskDistributionDefinition = m_Distributions(p_DistIndex)

        ' Create a copy of the popped distribution
        Dim l_NewDist As New RiskDistributionDefinition(
            m_Context, l_MainDistribution.Cell, l_OverrideDistribution.ExcelFunction, True, m_Distributions(0))

        'Lose the locks and seeds, if any
        If l_OverrideDistribution.Parameterization.DistributionType = DistributionType.Pert Then
            l_NewDist.Lock = False
            l_NewDist.Seed = Nothing
            l_NewDist.IsMultiWay = False
        End If

        ' Punt in the atual swap
        m_Distributions(0) = l_NewDist
        m_Distributions(p_DistIndex) = l_MainDistribution
        m_UpdateOccurred = True

        'Raise the distribution changed event
        RaiseEvent MainDistributionReplaced(p_DistIndex, l_NewDist.ExcelFunction)

        'This is an UpdateAllButMain
        UpdateControl()

    End Sub

#End Region

#Region "Public Events"

    ''' <summary>
    ''' Raised with the slot index and two flags; within this panel only the function selector sets
    ''' them, and every other path passes False for both.
    ''' </summary>
    Public Event DistributionChanged As IDistributionPanel.DistributionChangedEventHandler Implements IDistributionPanel.DistributionChanged
    ''' <summary>
    ''' Asks the host to show an Excel range picker and call the supplied callback with the chosen
    ''' range.
    ''' </summary>
    Public Event DisplayExcelRangeSelector As IDistributionPanel.DisplayExcelRangeSelectorEventHandler Implements IDistributionPanel.DisplayExcelRangeSelector
    ''' <summary>
    ''' Raised after an overlay slot has been emptied, before the panel decides whether it still
    ''' needs to rebuild.
    ''' </summary>
    Public Event OverlayRemoved As IDistributionPanel.OverlayRemovedEventHandler Implements IDistributionPanel.OverlayRemoved
    Public Event DistributionHelpRequest As IDistributionPanel.DistributionHelpRequestEventHandler Implements IDistributionPanel.DistributionHelpRequest
    ''' <summary>
    ''' Raised after a swap, with the former overlay slot and the new main formula text.
    ''' </summary>
    Public Event MainDistributionReplaced As IDistributionPanel.MainDistributionReplacedEventHandler Implements IDistributionPanel.MainDistributionReplaced

#End Region

    ''' <summary>
    ''' Selects which repository item renders a row; None means the grid's default editor, and
    ''' TableEditNotFocused is used only for table rows that do not have focus.
    ''' </summary>
    Friend Enum RowEditorStyle
        None

        ExcelSelector

        NumericParameter

        FunctionSelector
        ParameterizationSelector
        SeedSelector
        CheckEdit
        VaryRangeType
        VaryFunctionType
        ComboEdit

        TableEdit
        TableEditNotFocused
    End Enum

End Class
