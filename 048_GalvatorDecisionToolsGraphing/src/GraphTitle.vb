' Holds a graph's title, made of a main line and a description line; each line either follows an
' automatic text supplied from outside or is overridden by user text, and custom fonts and a color
' can be set. The constructor reads the state from a GraphReader, and Serialize writes it back in
' the same field order; property setters mark the owning Graph dirty at the layout, calculation or
' drawing level. Layout runs in two passes: PerformInitialLayout measures both texts and takes a
' strip off the top of the source rectangle, then PerformFinalLayout places the text in that
' strip. Edits and context-menu requests raised by the text regions come back through the handlers
' at the end, which feed the properties.
Option Explicit On
Option Strict On
Option Compare Binary
Imports Galvator.DecisionTools.Graphing.Layout
Imports Galvator.DecisionTools.Graphing.Dialog
Imports System.Drawing
Imports System.ComponentModel
Imports System.Runtime.InteropServices

''' <summary>
''' AutoDual exposes the public members to COM clients through a generated dual interface.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public NotInheritable Class GraphTitle
  Implements IDisposable
  Implements IFormatGraphLayoutText

#Region "Members"
  Private m_Disposed As Boolean
  Private m_Graph As Graph
  Private m_Visible As Boolean
  ''' <summary>
  ''' Text supplied from outside; it is copied into m_MainText whenever m_MainTextIsAutomatic is
  ''' True.
  ''' </summary>
  Private m_AutomaticMainText As String
  Private m_MainTextIsAutomatic As Boolean
  Private m_MainText As String
  Private m_AutomaticDescriptionText As String
  Private m_DescriptionIsAutomatic As Boolean
  Private m_DescriptionText As String
  ''' <summary>
  ''' When True, no custom fonts or color are stored in the stream.
  ''' </summary>
  Private m_FormattingIsAutomatic As Boolean
  Private m_MainFont As GraphFont
  Private m_DescriptionFont As GraphFont
  ''' <summary>
  ''' Color.Empty means the Color property falls back to Graph.ForegroundColor.
  ''' </summary>
  Private m_Color As Color
#End Region

#Region "Constructor - Initializer"

  ''' <summary>
  ''' gr is Nothing for a new title, which then keeps the defaults set by
  ''' InitializeStandardProperties.
  ''' </summary>
  Friend Sub New(ByVal p_Graph As Graph, ByVal gr As GraphReader)
    m_Graph = p_Graph
    If gr IsNot Nothing Then
      ' If the stream has no Title entry, defaults are used rather than reading from the wrong
      ' position.
      If Not gr.SeekOffset(OffsetTableItem.Title) Then gr = Nothing
    End If
    InitializeStandardProperties(gr, False)
    InitializeLayoutRegions()      ' Establish layout data structures
  End Sub

#End Region

#Region "Serialization"

  ''' <summary>
  ''' Records the stream position under the Title entry so the constructor's SeekOffset can find it
  ''' again.
  ''' </summary>
  Friend Sub Serialize(ByVal gw As GraphWriter)
    gw.WriteCurrentOffset(OffsetTableItem.Title)
    SerializeStandardProperties(gw)
  End Sub
#End Region

#Region "RestoreDefaults"
  ''' <summary>
  ''' Passing True keeps both automatic texts, which come from outside, and resets everything else.
  ''' </summary>
  Friend Sub RestoreDefaults()
    InitializeStandardProperties(Nothing, True)
  End Sub
#End Region

#Region "IDisposable.Dispose Implementation"
  ''' <summary>
  ''' m_Disposed makes repeated calls harmless.
  ''' </summary>
  Friend Sub Dispose() Implements IDisposable.Dispose
    If m_Disposed Then Return
    DisposeManagedResources()
    DisposeUnmanagedResources()
    m_Disposed = True

    ' Indicate to free up any finalization work.
    GC.SuppressFinalize(Me)
  End Sub
  Private Sub DisposeManagedResources()
    ' Errors are ignored so that a failure disposing one font does not stop the other from being
    ' released.
    On Error Resume Next
    If m_MainFont IsNot Nothing Then
      m_MainFont.Dispose()
      m_MainFont = Nothing
    End If
    If m_DescriptionFont IsNot Nothing Then
      m_DescriptionFont.Dispose()
      m_DescriptionFont = Nothing
    End If
    On Error GoTo 0
  End Sub
  Private Sub DisposeUnmanagedResources()
  End Sub
  ''' <summary>
  ''' Throws ObjectDisposedException, named after this class, once Dispose has run.
  ''' </summary>
  Friend Sub CheckDisposed()
    If m_Disposed Then Throw New ObjectDisposedException(Me.GetType().Name)
  End Sub
#End Region

#Region "Standard Properties"

  Public ReadOnly Property Graph() As Graph
    Get
      Return m_Graph
    End Get
  End Property

  ''' <summary>
  ''' Defaults are assigned first and then overwritten from the reader if one is given; each read
  ''' must match, in type and order, the write in SerializeStandardProperties.
  ''' </summary>
  Private Sub InitializeStandardProperties(ByVal gr As GraphReader, ByVal p_RestoreDefaultsOperation As Boolean)
    m_Visible = True
    If Not p_RestoreDefaultsOperation Then
      m_AutomaticMainText = ""
    End If
    m_MainTextIsAutomatic = True
    m_MainText = ""
    If Not p_RestoreDefaultsOperation Then
      m_AutomaticDescriptionText = ""
    End If
    m_DescriptionIsAutomatic = True
    m_DescriptionText = ""
    m_FormattingIsAutomatic = True
    ' RestoreDefaults runs on a live instance, so the old fonts are disposed before they are
    ' replaced.
    If m_MainFont IsNot Nothing Then m_MainFont.Dispose()
    m_MainFont = New GraphFont(12.0)
    If m_DescriptionFont IsNot Nothing Then m_DescriptionFont.Dispose()
    m_DescriptionFont = New GraphFont(8.25)
    m_Color = Color.Empty
    If gr IsNot Nothing Then
      m_Visible = gr.ReadBoolean()
      m_AutomaticMainText = gr.ReadString()
      m_MainTextIsAutomatic = gr.ReadBoolean()
      ' The override text is in the stream only when the flag just read is False; otherwise
      ' m_MainText stays "" until Calculate copies the automatic text into it.
      If Not m_MainTextIsAutomatic Then
        m_MainText = gr.ReadString()
      End If
      m_AutomaticDescriptionText = gr.ReadString()
      m_DescriptionIsAutomatic = gr.ReadBoolean()
      If Not m_DescriptionIsAutomatic Then
        m_DescriptionText = gr.ReadString()
      End If
      m_FormattingIsAutomatic = gr.ReadBoolean()
      If Not m_FormattingIsAutomatic Then
        ' Custom fonts and color are present only when automatic formatting was off at save time.
        m_MainFont.CustomFont = gr.ReadFont()
        m_DescriptionFont.CustomFont = gr.ReadFont()
        m_Color = gr.ReadColor()
      End If
    End If
  End Sub
  ''' <summary>
  ''' Conditional writes mirror the conditional reads in InitializeStandardProperties; changing
  ''' either side alone misaligns every later field.
  ''' </summary>
  Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
    gw.Write(m_Visible)
    gw.Write(m_AutomaticMainText)
    gw.Write(m_MainTextIsAutomatic)
    If Not m_MainTextIsAutomatic Then
      gw.Write(m_MainText)
    End If
    gw.Write(m_AutomaticDescriptionText)
    gw.Write(m_DescriptionIsAutomatic)
    If Not m_DescriptionIsAutomatic Then
      gw.Write(m_DescriptionText)
    End If
    gw.Write(m_FormattingIsAutomatic)
    If Not m_FormattingIsAutomatic Then
      gw.Write(m_MainFont.CustomFont)
      gw.Write(m_DescriptionFont.CustomFont)
      gw.Write(m_Color)
    End If
  End Sub

  Public Property Visible() As Boolean
    Get
      Return m_Visible
    End Get
    Set(ByVal Value As Boolean)
      m_Visible = Value
      ' Visibility changes how much space the title takes, so layout is marked dirty.
      Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
    End Set
  End Property
  Public Property AutomaticMainText() As String
    Get
      Return m_AutomaticMainText
    End Get
    Set(ByVal value As String)
      ' The text is capped at 256 characters. Calculation is marked dirty only while the automatic
      ' text is the one shown.
      m_AutomaticMainText = Left(value, 256)
      If m_MainTextIsAutomatic Then m_MainText = m_AutomaticMainText
      If m_MainTextIsAutomatic Then Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Set
  End Property
  Public Property MainTextIsAutomatic() As Boolean
    Get
      Return m_MainTextIsAutomatic
    End Get
    Set(ByVal value As Boolean)
      ' When automatic mode is turned off, m_MainText keeps its current value, so the user starts
      ' from the text already shown.
      If value <> m_MainTextIsAutomatic Then
        m_MainTextIsAutomatic = value
        If m_MainTextIsAutomatic Then m_MainText = m_AutomaticMainText
        Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
      End If
    End Set
  End Property
  Public Property MainText() As String
    Get
      Return m_MainText
    End Get
    Set(ByVal value As String)
      ' Any assignment made in automatic mode switches to manual, even with equal text. For
      ' example, if the automatic text is "Sales", setting MainText to "Sales" keeps it displayed
      ' but stops it following later AutomaticMainText changes.
      If (m_MainText <> value) OrElse m_MainTextIsAutomatic Then
        m_MainTextIsAutomatic = False
        m_MainText = Left(value, 256)
        Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
      End If
    End Set
  End Property
  Public Property AutomaticDescriptionText() As String
    Get
      Return m_AutomaticDescriptionText
    End Get
    Set(ByVal value As String)
      ' Same rules as AutomaticMainText, applied to the description line.
      m_AutomaticDescriptionText = Left(value, 256)
      If m_DescriptionIsAutomatic Then m_DescriptionText = m_AutomaticDescriptionText
      If m_DescriptionIsAutomatic Then Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Set
  End Property
  Public Property DescriptionIsAutomatic() As Boolean
    Get
      Return m_DescriptionIsAutomatic
    End Get
    Set(ByVal value As Boolean)
      ' Same rules as MainTextIsAutomatic, applied to the description line.
      If value <> m_DescriptionIsAutomatic Then
        m_DescriptionIsAutomatic = value
        If m_DescriptionIsAutomatic Then m_DescriptionText = m_AutomaticDescriptionText
        Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
      End If
    End Set
  End Property
  Public Property DescriptionText() As String
    Get
      Return m_DescriptionText
    End Get
    Set(ByVal value As String)
      ' Same rules as MainText: any assignment made in automatic mode switches the description to
      ' manual.
      If (m_DescriptionText <> value) OrElse m_DescriptionIsAutomatic Then
        m_DescriptionIsAutomatic = False
        m_DescriptionText = Left(value, 256)
        Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
      End If
    End Set
  End Property
  Public Property FormattingIsAutomatic() As Boolean
    Get
      Return m_FormattingIsAutomatic
    End Get
    Set(ByVal value As Boolean)
      ' Turning automatic formatting on clears the color and both custom fonts; turning it off
      ' leaves them unchanged until they are set.
      If m_FormattingIsAutomatic <> value Then
        m_FormattingIsAutomatic = value
        If m_FormattingIsAutomatic Then
          ' Goes through the Color property, so drawing dirt is also added.
          Color = Drawing.Color.Empty
          m_MainFont.CustomFont = Nothing
          m_DescriptionFont.CustomFont = Nothing
        End If
        Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
      End If
    End Set
  End Property
  Public Property MainFont() As Font
    Get
      ' GraphFont resolves the font in effect against the graph, whether custom or automatic.
      Return m_MainFont.Font(m_Graph, Double.PositiveInfinity)
    End Get
    Set(ByVal Value As Font)
      m_MainFont.CustomFont = Value
      ' A non-null font switches to custom formatting; assigning Nothing clears the custom font
      ' but leaves the flag as it is.
      If Value IsNot Nothing Then m_FormattingIsAutomatic = False
      Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
    End Set
  End Property
  Public Property DescriptionFont() As Font
    Get
      Return m_DescriptionFont.Font(m_Graph, Double.PositiveInfinity)
    End Get
    Set(ByVal Value As Font)
      m_DescriptionFont.CustomFont = Value
      If Value IsNot Nothing Then m_FormattingIsAutomatic = False
      Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
    End Set
  End Property
  Public Property Color() As Color
    Get
      If m_Color.IsEmpty Then Return Graph.ForegroundColor
      Return m_Color
    End Get
    Set(ByVal value As Color)
      ' Setting the same value again adds no dirt.
      If Object.Equals(value, m_Color) Then Return
      m_Color = value
      ' A real color turns off automatic formatting. Only drawing is marked dirty, because color
      ' does not change sizes.
      If Not m_Color.IsEmpty Then m_FormattingIsAutomatic = False
      Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
    End Set
  End Property

  Private Function GetFormattedTextColor(ByVal whichLayoutRegion As TextLayoutRegion) As Color Implements IFormatGraphLayoutText.GetFormattedTextColor
    Return Color
  End Function

  ''' <summary>
  ''' The two text regions are told apart by reference; any other region gets the main font.
  ''' </summary>
  Private Function GetFormattedTextFont(ByVal whichLayoutRegion As TextLayoutRegion) As Font Implements IFormatGraphLayoutText.GetFormattedTextFont
    If Object.ReferenceEquals(whichLayoutRegion, m_MainTextRegion) Then Return MainFont
    If Object.ReferenceEquals(whichLayoutRegion, m_DescriptionTextRegion) Then Return DescriptionFont
    Return MainFont
  End Function

#End Region

#Region "Major Model Processing Routines"

  ''' <summary>
  ''' Refreshes the displayed texts from their automatic sources; this is needed after loading,
  ''' because the stream leaves them empty in automatic mode.
  ''' </summary>
  Friend Sub Calculate()
    If m_MainTextIsAutomatic Then m_MainText = m_AutomaticMainText
    If m_DescriptionIsAutomatic Then m_DescriptionText = m_AutomaticDescriptionText

  End Sub

#End Region

#Region "Layout Substructures"

  Friend ReadOnly Property LayoutRect() As Rectangle
    Get
      Return m_LayoutRegion.Bounds
    End Get
  End Property

  ''' <summary>
  ''' Each text region is given this object as its IFormatGraphLayoutText, so it gets its fonts and
  ''' color through the functions above.
  ''' </summary>
  Private Sub InitializeLayoutRegions()
    m_LayoutRegion = New LayoutRegion
    m_MainLayoutRegion = New LayoutRegion
    m_DescriptionLayoutRegion = New LayoutRegion
    m_MainTextRegion = New TextLayoutRegion(Me, TextOrientation.Horizontal, StringAlignment.Center, False)
    m_DescriptionTextRegion = New TextLayoutRegion(Me, TextOrientation.Horizontal, StringAlignment.Center, False)
  End Sub
#End Region

#Region "Layout Execution"

  Private m_LayoutRegion As LayoutRegion
  Private m_MainLayoutRegion As LayoutRegion
  Private m_DescriptionLayoutRegion As LayoutRegion

  Private WithEvents m_MainTextRegion As TextLayoutRegion
  Private WithEvents m_DescriptionTextRegion As TextLayoutRegion

  Friend Sub ResetLayoutState()
    m_LayoutRegion.ResetLayout()
    m_MainLayoutRegion.ResetLayout()
    m_DescriptionLayoutRegion.ResetLayout()
    m_MainTextRegion.ResetLayout()
    m_DescriptionTextRegion.ResetLayout()
  End Sub
  ''' <summary>
  ''' Returns False only when sourceRect is too short for the title. Hidden, thumbnail and empty
  ''' cases return True without reserving space.
  ''' </summary>
  Friend Function PerformInitialLayout(ByVal g As Graphics, ByRef sourceRect As Rectangle, ByVal p_ThumbnailMode As Boolean) As Boolean
    If Not m_Visible Then Return True
    If p_ThumbnailMode Then
      Return True
    End If

    ' 1 - Perform precalculations: based upon text measurements, area occupied. Propose an initial height of the thing.
    Dim descriptionHeight, fullHeight, ht, mainTitleHeight As Integer
    ' Texts that are empty are not measured, so their height stays 0.
    If m_MainText <> "" Then
      Dim mainSize As Size = m_MainTextRegion.MeasureText(g, True, m_MainText, False)
      mainTitleHeight = mainSize.Height
    End If
    If m_DescriptionText <> "" Then
      Dim descriptionSize As Size = m_DescriptionTextRegion.MeasureText(g, True, m_DescriptionText, False)
      descriptionHeight = descriptionSize.Height
    End If
    fullHeight = mainTitleHeight + descriptionHeight
    ' Adds 4 pixels of spacing when no visible delimiters follow. For example, main 20 plus
    ' description 14 gives 38; if sourceRect is 30 high, the function returns False. With both
    ' texts empty the height is 4, so a 4-pixel strip is still reserved.
    If Graph.Delimiters Is Nothing OrElse Not (Graph.Delimiters.Visible) Then fullHeight += 4

    ' 2 - Check for size and abort if source area is not of sufficient size
    If fullHeight <= 0 Then Return True
    ht = sourceRect.Height
    If ht < fullHeight Then Return False

    ' 3 - Perform the layout
    m_LayoutRegion.LayoutFromSource(sourceRect, fullHeight, RectangleSupport.RectangleSide.Top)
    Dim layoutRect As Rectangle = m_LayoutRegion.Bounds
    ' The main strip is taken from the top of the title area and the description strip from what
    ' remains below it.
    RectangleSupport.PullOffRectangle(layoutRect, RectangleSupport.RectangleSide.Top, mainTitleHeight, m_MainLayoutRegion.Bounds)
    RectangleSupport.PullOffRectangle(layoutRect, RectangleSupport.RectangleSide.Top, descriptionHeight, m_DescriptionLayoutRegion.Bounds)

    Return True
  End Function

  ''' <summary>
  ''' Must follow PerformInitialLayout, because it lays the text into the strip bounds computed
  ''' there.
  ''' </summary>
  Friend Sub PerformFinalLayout(ByVal g As Graphics, ByVal plotAreaRect As Rectangle, ByVal p_ThumbnailMode As Boolean)
    If Not m_Visible Then Return
    If p_ThumbnailMode Then
      Return
    End If
    If m_MainText <> "" Then
      With m_MainTextRegion
        .LayoutText(g, m_MainText, m_MainLayoutRegion.Bounds)
        .AlignToRectangle(plotAreaRect, RectangleSupport.RectangleSide.Top, m_MainLayoutRegion.Bounds)
        ' Registering lets clicks and context menus on the text raise the events handled below.
        .RegisterForInteractivity(Graph, True, False)
      End With
    End If
    If m_DescriptionText <> "" Then
      With m_DescriptionTextRegion
        .LayoutText(g, m_DescriptionText, m_DescriptionLayoutRegion.Bounds)
        .AlignToRectangle(plotAreaRect, RectangleSupport.RectangleSide.Top, m_DescriptionLayoutRegion.Bounds)
        .RegisterForInteractivity(Graph, True, False)
      End With
    End If
  End Sub

#End Region

#Region "Drawing Routines"
  Friend Sub Draw(ByVal g As Graphics)
    If Not m_Visible Then Return
    ' In debug mode the outer, main and description regions are filled in distinct colors.
    If Graph.DebugLayout Then
      m_LayoutRegion.FillBoundsRectangle(g, Drawing.Color.Red)
      m_MainLayoutRegion.FillBoundsRectangle(g, Drawing.Color.DeepSkyBlue)
      m_DescriptionLayoutRegion.FillBoundsRectangle(g, Drawing.Color.Aqua)
    End If
    m_MainTextRegion.DrawText(g)
    m_DescriptionTextRegion.DrawText(g)
  End Sub
#End Region

#Region "Interactivity Routines"

  Friend Sub ConstructOptionsDialog(ByVal theDialog As OptionsDialog)
    ' The tab name is looked up through the graph's string resources.
    theDialog.AddDialogTab(m_Graph.GetString("OptionsDialog_TabName_Title"), New GraphTitleOptionsControl(Me))
  End Sub

  Private Sub MainTextChangedEventHandler(ByVal sender As Object, ByVal ea As TextChangedEventArgs) Handles m_MainTextRegion.TextChanged
    If ea.NewText <> MainText Then
      ' Clearing the main text while the description is also blank hides the whole title instead
      ' of storing an empty text. Otherwise the new text goes through MainText, which switches it
      ' to manual.
      If Trim(ea.NewText) = "" And Trim(m_DescriptionText) = "" Then
        Visible = False
      Else
        MainText = ea.NewText
      End If
    End If
  End Sub
  Private Sub MainTextContextMenuDisplayEventHandler(ByVal sender As Object, ByVal ea As DisplayContextMenuEventArgs) Handles m_MainTextRegion.DisplayContextMenu
    ' Both text regions offer the shared title options item, plus an edit item for that line.
    ea.Menu.AddMenuItem(Graph, "TitleOptions", AddressOf Command_TitleOptions)
    ea.Menu.AddMenuItem(Graph, "EditTitleText", AddressOf Command_EditMainTitleText)
  End Sub

  Private Sub DescriptionTextChangedEventHandler(ByVal sender As Object, ByVal ea As TextChangedEventArgs) Handles m_DescriptionTextRegion.TextChanged
    If ea.NewText <> DescriptionText Then
      ' Mirrors MainTextChangedEventHandler, with the two lines swapped.
      If Trim(ea.NewText) = "" And Trim(m_MainText) = "" Then
        Visible = False
      Else
        DescriptionText = ea.NewText
      End If

    End If
  End Sub

  Private Sub DescriptionTextContextMenuDisplayEventHandler(ByVal sender As Object, ByVal ea As DisplayContextMenuEventArgs) Handles m_DescriptionTextRegion.DisplayContextMenu
    ea.Menu.AddMenuItem(Graph, "TitleOptions", AddressOf Command_TitleOptions)
    ea.Menu.AddMenuItem(Graph, "EditDescriptionText", AddressOf Command_EditDescriptionText)
  End Sub
  Private Sub Command_EditMainTitleText(ByVal sourceMenuItem As ContextMenuItem)
    m_MainTextRegion.EditText(Graph)
  End Sub
  Private Sub Command_EditDescriptionText(ByVal sourceMenuItem As ContextMenuItem)
    m_DescriptionTextRegion.EditText(Graph)
  End Sub
  Private Sub Command_TitleOptions(ByVal sourceMenuItem As ContextMenuItem)
    ' Opens the options dialog scoped to this title.
    Graph.ShowOptionsDialogInContext(Me)
  End Sub
#End Region


End Class
