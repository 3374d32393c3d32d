' Holds the graph's title: a main line and a description line. Each line either follows automatic
' text set from outside or shows a manual override, and the fonts and color stay automatic unless
' customised. Properties are read and written in one fixed stream order, and each setter marks the
' graph dirty at the level the change needs. PerformInitialLayout reserves a strip at the top of
' the available area. PerformFinalLayout then places and registers the two text regions, and Draw
' paints them. In-place edits come back through region events and pass through the public
' properties.
Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.UserInteraction
Imports Galvator.DT.Graphing.Dialog
Imports Galvator.DT.Graphing.Layout
Imports Galvator.DT.Graphing.LayoutSupport

'*******************************************************************************
'
'                               CLASS GraphTitle
'
'*******************************************************************************
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public NotInheritable Class GraphTitle
    Implements IDisposable
    Implements IFormatGraphLayoutText

    ''' <summary>
    ''' Set once by Dispose; after that, CheckDisposed throws.
    ''' </summary>
    Private m_Disposed As Boolean

    'Constructor values
    Private m_Graph As Graph

    'Standard serialized GraphTitle properties.  All changes
    'to these properties are undoable
    Private m_Visible As Boolean
    ''' <summary>
    ''' Each of the two texts keeps an automatic value, a flag and the shown value; while the flag
    ''' is True, the shown text is set from the automatic one.
    ''' </summary>
    Private m_AutomaticMainText As String
    Private m_MainTextIsAutomatic As Boolean
    Private m_MainText As String
    Private m_AutomaticDescriptionText As String
    Private m_DescriptionIsAutomatic As Boolean
    Private m_DescriptionText As String
    ''' <summary>
    ''' Setting this back to True clears the custom fonts and color; custom values are serialized
    ''' only while it is False.
    ''' </summary>
    Private m_FormattingIsAutomatic As Boolean
    Private m_MainFont As GraphFont
    Private m_DescriptionFont As GraphFont
    ''' <summary>
    ''' Color.Empty here means the automatic color, which is the graph's foreground color.
    ''' </summary>
    Private m_Color As Color

    ''' <summary>
    ''' The whole title strip, with the main and description parts carved from it in
    ''' PerformInitialLayout.
    ''' </summary>
    Private m_LayoutRegion As LayoutRegion
    Private m_MainLayoutRegion As LayoutRegion
    Private m_DescriptionLayoutRegion As LayoutRegion

    ''' <summary>
    ''' Declared WithEvents so the text-changed and context-menu events of each region reach the
    ''' handlers in the interactivity region.
    ''' </summary>
    Private WithEvents m_MainTextRegion As TextLayoutRegion
    Private WithEvents m_DescriptionTextRegion As TextLayoutRegion

#Region "Shared/Global Stuff"

    Public Sub Reserved()
    End Sub

#End Region

#Region "Construction"

    Friend Sub New(p_Graph As Graph, gr As GraphReader)
        m_Graph = p_Graph

        ' A reader that has no stored title section is dropped, so the properties start from their
        ' defaults instead.
        If gr IsNot Nothing Then
            If Not gr.SeekOffset(OffsetTableItem.Title) Then
                gr = Nothing
            End If
        End If

        'Initialize all serialized properties
        InitializeStandardProperties(gr, False)

        'Create the LayoutRegion objects
        InitializeLayoutRegions()
    End Sub

    ''' <summary>
    ''' Records the stream offset of the title data before writing it, so a later read can seek to
    ''' OffsetTableItem.Title.
    ''' </summary>
    Friend Sub Serialize(gw As GraphWriter)
        'Store where we're storing the information controlled by
        'this object so that we can figure out where it lives in
        'the event of a RestoreDefaults call
        gw.WriteCurrentOffset(OffsetTableItem.Title)

        'Call the normal serialization 
        SerializeStandardProperties(gw)
    End Sub

    ''' <summary>
    ''' Passing True keeps the current automatic texts, which are supplied from outside, while
    ''' everything else goes back to its default.
    ''' </summary>
    Friend Sub RestoreDefaults()
        'Re-initialize all serialized properties to their default
        'values
        InitializeStandardProperties(Nothing, True)
    End Sub

    ''' <summary>
    ''' Later calls do nothing because of the flag.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        If m_Disposed = False Then
            DisposeManagedResources()
            DisposeUnmanagedResources()
            m_Disposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    Friend Sub CheckDisposed()
        If m_Disposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If
    End Sub

    Private Sub DisposeManagedResources()
        ' Errors while disposing fonts are ignored, so the second font is still released if the
        ' first one fails.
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

#End Region

#Region "Standard Properties"

    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property

    ''' <summary>
    ''' Sets the defaults first, then overwrites them from the reader if there is one; the read
    ''' order must match SerializeStandardProperties field for field.
    ''' </summary>
    Private Sub InitializeStandardProperties(gr As GraphReader, p_RestoreDefaultsOperation As Boolean)
        m_Visible = True

        If Not p_RestoreDefaultsOperation Then m_AutomaticMainText = ""
        m_MainTextIsAutomatic = True
        m_MainText = ""
        If Not p_RestoreDefaultsOperation Then m_AutomaticDescriptionText = ""
        m_DescriptionIsAutomatic = True
        m_DescriptionText = ""

        m_FormattingIsAutomatic = True
        ' The old fonts are disposed before being replaced, because this also runs from
        ' RestoreDefaults on a live title.
        If m_MainFont IsNot Nothing Then m_MainFont.Dispose()
        m_MainFont = New GraphFont(12.0)
        If m_DescriptionFont IsNot Nothing Then m_DescriptionFont.Dispose()
        m_DescriptionFont = New GraphFont(8.25)

        m_Color = Color.Empty

        If gr IsNot Nothing Then
            m_Visible = gr.ReadBoolean()

            m_AutomaticMainText = gr.ReadString()
            m_MainTextIsAutomatic = gr.ReadBoolean()
            ' Manual text is stored only when it is not automatic; automatic text is copied back
            ' in by Calculate or by the setters.
            If m_MainTextIsAutomatic = False Then
                m_MainText = gr.ReadString()
            End If

            m_AutomaticDescriptionText = gr.ReadString()
            m_DescriptionIsAutomatic = gr.ReadBoolean()
            If m_DescriptionIsAutomatic = False Then
                m_DescriptionText = gr.ReadString()
            End If

            m_FormattingIsAutomatic = gr.ReadBoolean()

            ' Custom fonts and color appear in the stream only when formatting is not automatic.
            If m_FormattingIsAutomatic = False Then
                m_MainFont.CustomFont = gr.ReadFont()
                m_DescriptionFont.CustomFont = gr.ReadFont()
                m_Color = gr.ReadColor()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The conditional writes mirror the reads in InitializeStandardProperties; changing one side
    ''' without the other misreads every later value in the stream.
    ''' </summary>
    Private Sub SerializeStandardProperties(gw As GraphWriter)
        gw.Write(m_Visible)

        gw.Write(m_AutomaticMainText)
        gw.Write(m_MainTextIsAutomatic)
        If m_MainTextIsAutomatic = False Then
            gw.Write(m_MainText)
        End If

        gw.Write(m_AutomaticDescriptionText)
        gw.Write(m_DescriptionIsAutomatic)
        If m_DescriptionIsAutomatic = False Then
            gw.Write(m_DescriptionText)
        End If

        gw.Write(m_FormattingIsAutomatic)

        If m_FormattingIsAutomatic = False Then
            gw.Write(m_MainFont.CustomFont)
            gw.Write(m_DescriptionFont.CustomFont)
            gw.Write(m_Color)
        End If
    End Sub

    Public Property Visible() As Boolean
        Get
            Return m_Visible
        End Get
        Set(value As Boolean)
            m_Visible = value
            Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property

    Public Property AutomaticMainText() As String
        Get
            Return m_AutomaticMainText
        End Get
        Set(value As String)
            ' Nothing becomes an empty string, and text is cut to 256 characters.
            If value Is Nothing Then value = ""
            m_AutomaticMainText = Left(value, 256)
            If m_MainTextIsAutomatic = True Then
                m_MainText = m_AutomaticMainText
            End If
            ' Only an automatic title changes what is shown, so only then is recalculation
            ' requested.
            If m_MainTextIsAutomatic = True Then Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    Public Property MainTextIsAutomatic() As Boolean
        Get
            Return m_MainTextIsAutomatic
        End Get
        Set(value As Boolean)
            If value <> m_MainTextIsAutomatic Then
                m_MainTextIsAutomatic = value
                ' Turning automatic back on restores the automatic text at once; turning it off
                ' keeps the current text as the manual text.
                If m_MainTextIsAutomatic = True Then
                    m_MainText = m_AutomaticMainText
                End If
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property MainText() As String
        Get
            Return m_MainText
        End Get
        Set(value As String)
            If value Is Nothing Then value = ""
            ' The text {DEFAULT}, in any letter case, switches back to automatic text instead of
            ' being shown.
            If StrComp(value, "{DEFAULT}", CompareMethod.Text) = 0 Then
                MainTextIsAutomatic = True
                Exit Property
            End If
            ' Assigning the same text while automatic still pins it as manual text; this setter
            ' requests only a layout pass.
            If m_MainText <> value OrElse m_MainTextIsAutomatic = True Then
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
        Set(value As String)
            If value Is Nothing Then value = ""
            m_AutomaticDescriptionText = Left(value, 256)
            If m_DescriptionIsAutomatic = True Then
                m_DescriptionText = m_AutomaticDescriptionText
            End If
            If m_DescriptionIsAutomatic = True Then
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property DescriptionIsAutomatic() As Boolean
        Get
            Return m_DescriptionIsAutomatic
        End Get
        Set(value As Boolean)
            If value <> m_DescriptionIsAutomatic Then
                m_DescriptionIsAutomatic = value
                If m_DescriptionIsAutomatic = True Then m_DescriptionText = m_AutomaticDescriptionText
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property DescriptionText() As String
        Get
            Return m_DescriptionText
        End Get
        Set(value As String)
            If value Is Nothing Then value = ""
            ' Same rules as MainText: {DEFAULT} resets to automatic, and any other text is stored
            ' as manual and cut to 256 characters.
            If StrComp(value, "{DEFAULT}", CompareMethod.Text) = 0 Then
                DescriptionIsAutomatic = True
                Exit Property
            End If
            If m_DescriptionText <> value OrElse m_DescriptionIsAutomatic = True Then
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
        Set(value As Boolean)
            If m_FormattingIsAutomatic <> value Then
                m_FormattingIsAutomatic = value
                ' Returning to automatic formatting drops the custom color and both custom fonts.
                If m_FormattingIsAutomatic = True Then
                    Me.Color = Color.Empty

                    m_MainFont.CustomFont = Nothing
                    m_DescriptionFont.CustomFont = Nothing
                End If

                Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property MainFont() As Font
        Get
            Return m_MainFont.EffectiveFont(m_Graph)
        End Get
        Set(value As Font)
            m_MainFont.CustomFont = value
            ' A font that is not Nothing turns automatic formatting off; assigning Nothing clears
            ' the custom font but leaves the flag unchanged.
            If value Is Nothing = False Then m_FormattingIsAutomatic = False
            Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property

    Public Property DescriptionFont() As Font
        Get
            Return m_DescriptionFont.EffectiveFont(m_Graph)
        End Get
        Set(value As Font)
            m_DescriptionFont.CustomFont = value
            If value Is Nothing = False Then m_FormattingIsAutomatic = False
            Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property

    Public Property Color() As Color
        Get
            ' An empty stored color reads back as AutomaticColor.
            If m_Color.IsEmpty Then Return AutomaticColor
            Return m_Color
        End Get
        Set(value As Color)
            If Not value.Equals(m_Color) Then
                m_Color = value
                ' Setting Color.Empty goes back to the automatic color without changing the
                ' formatting flag.
                If Not m_Color.IsEmpty Then m_FormattingIsAutomatic = False
                Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Friend ReadOnly Property AutomaticColor() As Color
        Get
            Return Graph.ForegroundColor
        End Get
    End Property

    Private Function IFormatGraphLayoutText_GetFormattedTextColor(whichLayoutRegion As TextLayoutRegion) As Color Implements IFormatGraphLayoutText.GetFormattedTextColor
        Return Color
    End Function

    Private Function IFormatGraphLayoutText_GetFormattedTextFont(whichLayoutRegion As TextLayoutRegion) As Font Implements IFormatGraphLayoutText.GetFormattedTextFont
        ' Any region other than the two held here falls back to the main font.
        If whichLayoutRegion Is m_MainTextRegion Then
            Return MainFont
        ElseIf whichLayoutRegion Is m_DescriptionTextRegion Then
            Return DescriptionFont
        Else
            Return MainFont
        End If
    End Function

    ''' <summary>
    ''' For each part that is automatic, copies the automatic text into the shown text, picking up
    ''' automatic text set since the last pass.
    ''' </summary>
    Friend Sub Calculate()
        'Automatic text is sometimes calculated during the draw operation.

        If m_MainTextIsAutomatic = True Then m_MainText = m_AutomaticMainText
        If m_DescriptionIsAutomatic = True Then m_DescriptionText = m_AutomaticDescriptionText
    End Sub
#End Region


#Region "Layout"
    Friend ReadOnly Property LayoutRect() As Rectangle
        Get
            Return m_LayoutRegion.Bounds
        End Get
    End Property

    Private Sub InitializeLayoutRegions()
        m_LayoutRegion = New LayoutRegion()
        m_MainLayoutRegion = New LayoutRegion()
        m_DescriptionLayoutRegion = New LayoutRegion()
        m_MainTextRegion = New TextLayoutRegion(Me, TextOrientation.Horizontal, StringAlignment.Center, False)
        m_DescriptionTextRegion = New TextLayoutRegion(Me, TextOrientation.Horizontal, StringAlignment.Center, False)
    End Sub

    Friend Sub ResetLayoutState()
        m_LayoutRegion.ResetLayout()
        m_MainLayoutRegion.ResetLayout()
        m_DescriptionLayoutRegion.ResetLayout()
        m_MainTextRegion.ResetLayout()
        m_DescriptionTextRegion.ResetLayout()
    End Sub

    Friend Function PerformInitialLayout(g As Graphics, ByRef sourceRect As Rectangle, p_ThumbnailMode As Boolean) As Boolean
        Dim totalHeight As Integer
        Dim mainTextHeight As Integer
        Dim descriptionTextHeight As Integer

        ' A hidden title or thumbnail mode reserves no space and still reports success.
        If m_Visible = False Then Return True

        If p_ThumbnailMode Then Return True

        If m_MainText <> "" Then
            mainTextHeight = m_MainTextRegion.MeasureText(g, True, m_MainText, False).Height
        Else
            mainTextHeight = 0
        End If
        If m_DescriptionText <> "" Then
            descriptionTextHeight = m_DescriptionTextRegion.MeasureText(g, True, m_DescriptionText, False).Height
        Else
            descriptionTextHeight = 0
        End If

        totalHeight = mainTextHeight + descriptionTextHeight
        ' Four extra pixels are added when the graph has no delimiters or they are hidden.
        If totalHeight > 0 AndAlso (Graph.Delimiters Is Nothing OrElse Graph.Delimiters.Visible = False) Then
            totalHeight += 4
        End If

        ' Both texts are empty, so there is nothing to place.
        If totalHeight <= 0 Then Return True

        ' False tells the caller that the title does not fit in the space given.
        If sourceRect.Height < totalHeight Then Return False

        ' Example: main text 20 px and description 13 px give 33 + 4 = 37 px. The strip is 37 px
        ' high at the top; the main part takes its top 20 px and the description the next 13 px,
        ' leaving 4 px of padding below.
        m_LayoutRegion.LayoutFromSource(sourceRect, totalHeight, RectangleSupport.RectangleSide.Top)
        Dim remainingRect = m_LayoutRegion.Bounds
        RectangleSupport.PullOffRectangle(remainingRect, RectangleSupport.RectangleSide.Top, mainTextHeight, m_MainLayoutRegion.Bounds)
        RectangleSupport.PullOffRectangle(remainingRect, RectangleSupport.RectangleSide.Top, descriptionTextHeight, m_DescriptionLayoutRegion.Bounds)

        Return True
    End Function

    ''' <summary>
    ''' Lays each non-empty text into the bounds from PerformInitialLayout, lines it up with the top
    ''' side of the plot area, and registers it with the graph for interactivity.
    ''' </summary>
    Friend Sub PerformFinalLayout(g As Graphics, plotAreaRect As Rectangle, p_ThumbnailMode As Boolean)
        If m_Visible = False Then Return
        If p_ThumbnailMode = True Then Return
        If m_MainText <> "" Then
            Dim mainTextRegion = m_MainTextRegion

            mainTextRegion.LayoutText(g, m_MainText, m_MainLayoutRegion.Bounds)
            mainTextRegion.AlignToRectangle(plotAreaRect, RectangleSupport.RectangleSide.Top, m_MainLayoutRegion.Bounds)
            mainTextRegion.RegisterForInteractivity(Graph, True, False)
        End If
        If m_DescriptionText <> "" Then
            Dim descriptionTextRegion = m_DescriptionTextRegion

            descriptionTextRegion.LayoutText(g, m_DescriptionText, m_DescriptionLayoutRegion.Bounds)
            descriptionTextRegion.AlignToRectangle(plotAreaRect, RectangleSupport.RectangleSide.Top, m_DescriptionLayoutRegion.Bounds)
            descriptionTextRegion.RegisterForInteractivity(Graph, True, False)
        End If
    End Sub

    Friend Sub Draw(g As Graphics)
        If m_Visible = False Then Return

        ' In layout debug mode, the strip and its two parts are filled red, deep sky blue and aqua
        ' before the text is drawn.
        If Graph.DebugLayout Then
            m_LayoutRegion.FillBoundsRectangle(g, Color.Red)
            m_MainLayoutRegion.FillBoundsRectangle(g, Color.DeepSkyBlue)
            m_DescriptionLayoutRegion.FillBoundsRectangle(g, Color.Aqua)
        End If
        m_MainTextRegion.DrawText(g)
        m_DescriptionTextRegion.DrawText(g)
    End Sub
#End Region


#Region "Options Dialog Support"
    Friend Sub ConstructOptionsDialog(theDialog As OptionsDialog)
        theDialog.AddDialogTab(m_Graph.GetString("OptionsDialog_TabName_Title"), New GraphTitleOptionsControl(Me))
    End Sub
#End Region

#Region "Interactivity Support"

    ''' <summary>
    ''' When an in-place edit would leave both texts blank, the whole title is hidden instead.
    ''' Otherwise the text goes through MainText, so the {DEFAULT} and 256-character rules apply.
    ''' </summary>
    Private Sub MainTextChangedEventHandler(sender As Object, ea As TextChangedEventArgs) Handles m_MainTextRegion.TextChanged
        If ea.NewText <> MainText Then
            'If both the real titles are going to be empty then 
            'shutdown the whole title bar
            If Trim(ea.NewText) = "" And Trim(m_DescriptionText) = "" Then
                Visible = False
            Else

                'Otherwise, assign the new "real title" text
                MainText = ea.NewText
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the title options entry and an entry that starts in-place editing of the main text.
    ''' </summary>
    Private Sub MainTextContextMenuDisplayEventHandler(sender As Object, ea As DisplayContextMenuEventArgs) Handles m_MainTextRegion.DisplayContextMenu
        ea.Menu.AddMenuItem(Graph, "TitleOptions", AddressOf Command_TitleOptions)
        ea.Menu.AddMenuItem(Graph, "EditTitleText", AddressOf Command_EditMainTitleText)
    End Sub

    ''' <summary>
    ''' Mirrors the main text handler for the description line, checking the main text for
    ''' blankness.
    ''' </summary>
    Private Sub DescriptionTextChangedEventHandler(sender As Object, ea As TextChangedEventArgs) Handles m_DescriptionTextRegion.TextChanged
        If ea.NewText <> DescriptionText Then
            'If both the real titles are going to be empty then 
            'shutdown the whole title bar
            If Trim(ea.NewText) = "" And Trim(m_MainText) = "" Then
                Visible = False
            Else

                'Otherwise, assign the new "real title" text
                DescriptionText = ea.NewText
            End If
        End If
    End Sub

    Private Sub DescriptionTextContextMenuDisplayEventHandler(sender As Object, ea As DisplayContextMenuEventArgs) Handles m_DescriptionTextRegion.DisplayContextMenu
        ea.Menu.AddMenuItem(Graph, "TitleOptions", AddressOf Command_TitleOptions)
        ea.Menu.AddMenuItem(Graph, "EditDescriptionText", AddressOf Command_EditDescriptionText)
    End Sub

    Private Sub Command_EditMainTitleText(ByVal sourceMenuItem As ContextMenuItem)
        m_MainTextRegion.EditText(Graph)
    End Sub

    Private Sub Command_EditDescriptionText(ByVal sourceMenuItem As ContextMenuItem)
        m_DescriptionTextRegion.EditText(Graph)
    End Sub

    ''' <summary>
    ''' Opens the options dialog in the context of this title, whose tab ConstructOptionsDialog
    ''' adds.
    ''' </summary>
    Private Sub Command_TitleOptions(ByVal sourceMenuItem As ContextMenuItem)
        Graph.ShowOptionsDialogInContext(Me)
    End Sub


#End Region
End Class
