' A resizable window lets the user draw a distribution curve on a picture box. It does no drawing
' or math itself. Instead it forwards mouse, resize, button and menu actions as the events of
' IDistributionArtistWindow, and it exposes the picture box's image, size and cursor plus plain
' state properties for the listener to read and set. When first shown in the blank-drawing state,
' it raises the options-dialog event with its configuration object. After the listener changes
' InteractionState or the configuration's format, it must call UpdateDialogState, which re-enables
' buttons and swaps the graph-type icon.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

Public Class DistributionArtistWindow
    Inherits GalvatorWindow
    Implements Galvator.Risk.MainUI.IDistributionArtistWindow

#Region " Declarations and Constructors "

    ''' <summary>
    ''' These events are Private but implement the interface's events, so a listener can attach
    ''' handlers only through an IDistributionArtistWindow reference. Each one is raised by a
    ''' control handler further down.
    ''' </summary>
    Private Event DisplayArtistOptionsDialog(ByRef p_DialogConfig As Galvator.Risk.MainUI.DistributionArtistDialogConfiguration) Implements MainUI.IDistributionArtistWindow.DisplayArtistOptionsDialog
    Private Event UpdateArtistBackgroundImage(ByVal Width As Integer, ByVal Height As Integer) Implements MainUI.IDistributionArtistWindow.UpdateArtistBackgroundImage
    Private Event DrawPane_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Implements MainUI.IDistributionArtistWindow.DrawPane_MouseMove
    Private Event DrawPane_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Implements MainUI.IDistributionArtistWindow.DrawPane_MouseDown
    Private Event DrawPane_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Implements MainUI.IDistributionArtistWindow.DrawPane_MouseUp
    Private Event UpdateWindowRequest() Implements MainUI.IDistributionArtistWindow.UpdateWindowRequest
    Private Event ChangeDistributionFormat(ByVal p_Format As ArtistCurveFormat) Implements MainUI.IDistributionArtistWindow.ChangeDistributionFormat
    Private Event WriteDistributionToCell() Implements MainUI.IDistributionArtistWindow.WriteDistributionToCell
    Private Event DrawNewCurve() Implements MainUI.IDistributionArtistWindow.DrawNewCurve
    Private Event FitCurve() Implements MainUI.IDistributionArtistWindow.FitCurve
    Private Event CopyData() Implements MainUI.IDistributionArtistWindow.CopyData

    ''' <summary>
    ''' Both fields are set only by the context constructor; the parameterless constructor leaves
    ''' them Nothing.
    ''' </summary>
    Private m_Context As RiskContext
    Private m_DialogConfiguration As MainUI.DistributionArtistDialogConfiguration

    ''' <summary>
    ''' Builds the designer controls only: no context, configuration, caption, button images or
    ''' tooltips are set up.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        InitializeComponent()
        Me.FormBorderStyle = FormBorderStyle.Sizable
        m_Context = p_Context
        m_DialogConfiguration = New MainUI.DistributionArtistDialogConfiguration
        ' Starting in BlankDrawing is what makes the Shown handler raise
        ' DisplayArtistOptionsDialog.
        Me.InteractionState = Galvator.Risk.MainUI.DistributionArtistDialogConfiguration.InteractionState.BlankDrawing
        Me.Text = Me.Localizer.WindowCaption(Nothing, Nothing, Nothing, Nothing)
        Me.MinimizeBox = True
        Me.MaximizeBox = True
        ' The graph-type button starts with the generic Distributions image and no text.
        ' UpdateDialogState later replaces the image with one for the current format.
        Me.InitializeDropDownButton(Me.DXDropDownButtonGraphType, SVGButtonImage.Distributions, "", Nothing)
        Me.InitializeStandardDropDownButton(Me.DXDropDownButtonExportOptions, StandardDropDownButton.Export, Nothing)
        Me.InitializeSimpleButton(Me.DXButtonNewCurve, SVGButtonImage.Distributions, "")
        Me.Localizer.SetControlTooltip(Me.DXDropDownButtonGraphType, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlTooltip(Me.DXButtonNewCurve, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(Me.DXButtonWriteToCell, Nothing, Nothing, Nothing, Nothing, Nothing)


    End Sub

#End Region

#Region " Control Event Handlers "

    ''' <summary>
    ''' Runs once, when the form first becomes visible. If the listener has already moved
    ''' InteractionState past BlankDrawing, no options dialog is requested.
    ''' </summary>
    Private Sub DistributionArtistDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If Me.InteractionState = MainUI.DistributionArtistDialogConfiguration.InteractionState.BlankDrawing Then
            ' DialogConfiguration is read-only, so a listener that assigns a new object to the
            ' ByRef parameter does not replace m_DialogConfiguration. Only changes made to the
            ' passed object's members persist.
            RaiseEvent DisplayArtistOptionsDialog(Me.DialogConfiguration)
        End If
    End Sub

    Public Sub UpdateDialogState() Implements MainUI.IDistributionArtistWindow.UpdateDialogState
        ' For example, CompletedDrawing enables both drop-down buttons, while BlankDrawing or any
        ' other state disables them.
        Dim p_Enabled = (Me.InteractionState = MainUI.DistributionArtistDialogConfiguration.InteractionState.CompletedDrawing)
        Me.DXDropDownButtonExportOptions.Enabled = p_Enabled
        Me.DXDropDownButtonGraphType.Enabled = p_Enabled
        ' The icon follows DialogConfiguration.DistributionFormat at 16 pixels. A format outside
        ' the five handled by GraphTypeSVGImage throws here.
        Me.ApplySVGButtonImage(Me.DXDropDownButtonGraphType.ImageOptions, Me.GraphTypeSVGImage(Me.DialogConfiguration.DistributionFormat), 16)
    End Sub

#End Region

#Region " IDistributionArtistWindow implementation"

    Private Sub GraphBox_Invalidate() Implements MainUI.IDistributionArtistWindow.GraphBox_Invalidate
        BackgroundPictureBox.Invalidate()
    End Sub

    Private Sub CopyGraph() Implements MainUI.IDistributionArtistWindow.CopyGraph
        ' Copies whichever bitmap the listener last assigned through BackgroundGraph. It is
        ' reached from the export menu, which UpdateDialogState enables only for a completed
        ' drawing.
        Clipboard.SetImage(BackgroundPictureBox.Image)
    End Sub

    ReadOnly Property DialogConfiguration As MainUI.DistributionArtistDialogConfiguration Implements MainUI.IDistributionArtistWindow.DialogConfiguration
        Get
            Return m_DialogConfiguration
        End Get
    End Property
    ''' <summary>
    ''' The getter casts the picture box image to Bitmap. Images assigned through the setter are
    ''' Bitmaps, so the cast holds for them.
    ''' </summary>
    Property BackgroundGraph As System.Drawing.Bitmap Implements MainUI.IDistributionArtistWindow.BackgroundGraph
        Get
            Return CType(BackgroundPictureBox.Image, System.Drawing.Bitmap)
        End Get
        Set(value As System.Drawing.Bitmap)
            BackgroundPictureBox.Image = value
        End Set
    End Property

    Public Property GraphBox_Cursor As Cursor Implements MainUI.IDistributionArtistWindow.GraphBox_Cursor
        Get
            Return BackgroundPictureBox.Cursor
        End Get
        Set(p_Cursor As Cursor)
            BackgroundPictureBox.Cursor = p_Cursor
        End Set
    End Property


    ''' <summary>
    ''' Width and Height are in pixels of the picture box client control. The window raises
    ''' UpdateWindowRequest on resize without passing sizes, so a listener can read them here.
    ''' </summary>
    Public ReadOnly Property GraphBox_Width As Integer Implements MainUI.IDistributionArtistWindow.GraphBox_Width
        Get
            Return BackgroundPictureBox.Width
        End Get
    End Property

    Public ReadOnly Property GraphBox_Height As Integer Implements MainUI.IDistributionArtistWindow.GraphBox_Height
        Get
            Return BackgroundPictureBox.Height
        End Get
    End Property

    ''' <summary>
    ''' The window reads InteractionState only in the Shown handler and UpdateDialogState.
    ''' SelectionMode, SelectionIndex, GraphDescriptionText and DataIsDegenerate are merely stored
    ''' here for the listener.
    ''' </summary>
    Public Property InteractionState As MainUI.DistributionArtistDialogConfiguration.InteractionState Implements MainUI.IDistributionArtistWindow.InteractionState

    Public Property SelectionMode As MainUI.DistributionArtistDialogConfiguration.SelectionMode Implements MainUI.IDistributionArtistWindow.SelectionMode

    Public Property SelectionIndex As Integer Implements MainUI.IDistributionArtistWindow.SelectionIndex

    Public Property GraphDescriptionText As String Implements MainUI.IDistributionArtistWindow.GraphDescriptionText

    Public Property DataIsDegenerate As Boolean Implements MainUI.IDistributionArtistWindow.DataIsDegenerate

    ''' <summary>
    ''' The menu is rebuilt each time it opens; clearing first keeps repeated openings from adding
    ''' duplicate entries. DirectCast throws if DropDownControl is not a DXPopupMenu.
    ''' </summary>
    Private Sub DXDropDownButtonSettings_ShowDropDownControl(sender As Object, e As ShowDropDownControlEventArgs) Handles DXDropDownButtonExportOptions.ShowDropDownControl
        Dim p_PopupMenu = DirectCast(Me.DXDropDownButtonExportOptions.DropDownControl, DXPopupMenu)
        p_PopupMenu.Items.Clear()
        DXPopupMenuUtil.AddMenuItem(p_PopupMenu, Me.Localizer.MenuItemText(Me.DXDropDownButtonExportOptions, "Fit", Nothing, Nothing, Nothing), AddressOf GearMenu_Fit, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddMenuItem(p_PopupMenu, Me.Localizer.MenuItemText(Me.DXDropDownButtonExportOptions, "CopyGraph", Nothing, Nothing, Nothing), AddressOf GearMenu_CopyGraph, True, True, Nothing, Nothing)
        DXPopupMenuUtil.AddMenuItem(p_PopupMenu, Me.Localizer.MenuItemText(Me.DXDropDownButtonExportOptions, "CopyData", Nothing, Nothing, Nothing), AddressOf GearMenu_CopyData, True, False, Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Copying the graph is handled locally from the picture box image. Fit and CopyData are
    ''' instead raised for the listener to handle.
    ''' </summary>
    Private Sub GearMenu_CopyGraph(sender As Object, e As EventArgs)
        CopyGraph()
    End Sub

    Private Sub GearMenu_CopyData(sender As Object, e As EventArgs)
        RaiseEvent CopyData()
    End Sub

    Private Sub GearMenu_Fit(sender As Object, e As EventArgs)
        RaiseEvent FitCurve()
    End Sub

    Private Sub DXDropDownButtonGraphType_ShowDropDownControl(sender As Object, e As ShowDropDownControlEventArgs) Handles DXDropDownButtonGraphType.ShowDropDownControl
        Dim p_PopupMenu = DirectCast(Me.DXDropDownButtonGraphType.DropDownControl, DXPopupMenu)
        p_PopupMenu.Items.Clear()
        ' ChangeArtistCurveFormat reads the format back from the clicked item's Tag, so the
        ' p_Format argument passed here must end up as that Tag.
        Dim p_AddFormatMenuItem = Sub(p_Format As ArtistCurveFormat)
                                      DXPopupMenuUtil.AddMenuItem(p_PopupMenu, EnumText.ArtistCurveFormat(m_Context, p_Format, True), AddressOf ChangeArtistCurveFormat, True, False, p_Format, Nothing)
                                  End Sub
        ' These five formats match the five cases in GraphTypeSVGImage. A new format added here
        ' without a case there would make UpdateDialogState throw once it is selected.
        p_AddFormatMenuItem(ArtistCurveFormat.Histogram)
        p_AddFormatMenuItem(ArtistCurveFormat.Cumul)
        p_AddFormatMenuItem(ArtistCurveFormat.General)
        p_AddFormatMenuItem(ArtistCurveFormat.Discrete)
        p_AddFormatMenuItem(ArtistCurveFormat.CumulD)
    End Sub

    Private Sub ChangeArtistCurveFormat(sender As Object, e As System.EventArgs)
        ' Clicking the Cumul item, for example, raises ChangeDistributionFormat(Cumul). The window
        ' does not change DialogConfiguration.DistributionFormat or the icon itself; that waits
        ' for the listener and UpdateDialogState.
        Dim p_Format = DirectCast(CType(sender, DevExpress.Utils.Menu.DXMenuItem).Tag, Galvator.Risk.Main.ArtistCurveFormat)
        RaiseEvent ChangeDistributionFormat(p_Format)
    End Sub

    Private Function GraphTypeSVGImage(p_CurveFormat As ArtistCurveFormat) As SVGButtonImage
        Select Case p_CurveFormat
            Case ArtistCurveFormat.Histogram
                Return SVGButtonImage.ArtistHistogram
            Case ArtistCurveFormat.Cumul
                Return SVGButtonImage.ArtistCumul
            Case ArtistCurveFormat.General
                Return SVGButtonImage.ArtistGeneral
            Case ArtistCurveFormat.Discrete
                Return SVGButtonImage.ArtistDiscrete
            Case ArtistCurveFormat.CumulD
                Return SVGButtonImage.ArtistCumulD
            Case Else
                Throw New ArgumentOutOfRangeException("CurveFormat")
        End Select
    End Function


    ''' <summary>
    ''' The base handler runs first, then the context opens the distribution-artist help topic.
    ''' </summary>
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Me.m_Context.DisplayHelp(HelpContext.D_GEN_FeatureOverviewRISK_1664_distrib)
    End Sub


    Private Sub DXButtonWriteToCell_Click(sender As Object, e As EventArgs) Handles DXButtonWriteToCell.Click
        RaiseEvent WriteDistributionToCell()
    End Sub

    Private Sub DXButtonNewCurve_Click(sender As Object, e As EventArgs) Handles DXButtonNewCurve.Click
        RaiseEvent DrawNewCurve()
    End Sub

    ''' <summary>
    ''' The sender (the picture box) and its MouseEventArgs are forwarded unchanged, so coordinates
    ''' are relative to the picture box, not the form.
    ''' </summary>
    Private Sub BackgroundPictureBox_MouseDown(sender As Object, e As MouseEventArgs) Handles BackgroundPictureBox.MouseDown
        RaiseEvent DrawPane_MouseDown(sender, e)
    End Sub

    Private Sub BackgroundPictureBox_MouseMove(sender As Object, e As MouseEventArgs) Handles BackgroundPictureBox.MouseMove
        RaiseEvent DrawPane_MouseMove(sender, e)
    End Sub

    Private Sub BackgroundPictureBox_MouseUp(sender As Object, e As MouseEventArgs) Handles BackgroundPictureBox.MouseUp
        RaiseEvent DrawPane_MouseUp(sender, e)
    End Sub

    ''' <summary>
    ''' Raised on every size change of the form, including maximize. No size is passed; the listener
    ''' can query GraphBox_Width and GraphBox_Height.
    ''' </summary>
    Private Sub DistributionArtistDialog_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        RaiseEvent UpdateWindowRequest()
    End Sub

#End Region

End Class
