' Extends the DevExpress tab control with a custom skin paint style and per-page warning tooltips
' shown over an icon area in each page header. At run time the constructor creates the tooltip map
' and, unless high contrast is on, registers PalSkinViewInfoRegistrator and selects its
' "GalvatorStyle" name. ControlAdded and ControlRemoved keep one disabled tooltip entry per tab
' page. Callers enable and fill that entry through WarningTooltips, and the mouse-move handler
' shows it only while the pointer is inside the icon area of an enabled page header.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraTab
Imports DevExpress.XtraTab.Drawing
Imports DevExpress.XtraTab.Registrator
Imports DevExpress.XtraTab.ViewInfo

''' <summary>
''' Modified Xtra tab control.
''' </summary>
<ToolboxItem(True)> _
Public Class PalTabControl

    Inherits XtraTabControl

    Private _HeaderText As String
    ''' <summary>
    ''' Stays Nothing in the designer, so every handler checks it before use.
    ''' </summary>
    Private _WarningTooltips As IDictionary(Of IXtraTabPage, PalToolTipControlInfo)

#Region "NEW Constructor"

    ''' <summary>
    ''' Registers the custom skin paint style and makes it the control's paint style.
    ''' </summary>
    Public Sub New()

        If Not System.ComponentModel.LicenseManager.UsageMode = System.ComponentModel.LicenseUsageMode.Designtime And Not DesignMode Then
            _WarningTooltips = New Dictionary(Of IXtraTabPage, PalToolTipControlInfo)()
            ' In high contrast the default paint style is kept and the custom painter is not used.
            If Not SystemInformation.HighContrast Then
                DevExpress.XtraTab.Registrator.PaintStyleCollection.DefaultPaintStyles.Add(New PalSkinViewInfoRegistrator())
                Me.PaintStyleName = "GalvatorStyle"
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Hidden from designer serialization, so the value is never written into designer code.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property HeaderText() As String
        Get
            Return _HeaderText
        End Get
        Set(ByVal value As String)
            _HeaderText = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property WarningTooltips() As IDictionary(Of IXtraTabPage, PalToolTipControlInfo)
        Get
            Return _WarningTooltips
        End Get
    End Property

    ''' <summary>
    ''' Although named for hover, this runs on every mouse move; every path that does not show the
    ''' hint hides it.
    ''' </summary>
    Private Sub PalTabControl_MouseHover(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        Dim viewInfo As BaseTabControlViewInfo = CType(CType(sender, XtraTabControl), IXtraTab).ViewInfo
        Dim hitInfo As BaseTabHitInfo = viewInfo.CalcHitInfo(e.Location)
        If hitInfo.HitTest = XtraTabHitTest.PageHeader AndAlso WarningTooltips IsNot Nothing Then
            Dim tooltipInfo As PalToolTipControlInfo = WarningTooltips(hitInfo.Page)
            If tooltipInfo.Enabled Then
                Dim pageInfo As BaseTabPageViewInfo = viewInfo.HeaderInfo.AllPages(hitInfo.Page)
                ' The 16-pixel icon and 4-pixel padding scale with ScaleDpi using integer
                ' division. At 144 this gives 24 and 6, so an 80-wide header at X 100 puts the
                ' icon at X 150, Y 6, 24 by 24.
                Dim iconSize As System.Drawing.Size = New System.Drawing.Size(16 * Me.ScaleDPI.ScaleDpi \ 96, 16 * Me.ScaleDPI.ScaleDpi \ 96)
                Dim iconPadding As System.Windows.Forms.Padding = New System.Windows.Forms.Padding(4 * Me.ScaleDPI.ScaleDpi \ 96)
                ' The icon sits at the header's right edge, inset by the padding. Its top is the
                ' padding measured from the header's top.
                Dim iconRect As Rectangle = New Rectangle(pageInfo.Bounds.X + pageInfo.Bounds.Width - iconSize.Width - iconPadding.Right, pageInfo.Bounds.Y + iconPadding.Top, iconSize.Width, iconSize.Height)
                If iconRect.Contains(hitInfo.HitPoint.X, hitInfo.HitPoint.Y) Then
                    ' Returning here keeps the hint visible and skips the HideHint call below.
                    ToolTipController.DefaultController.ShowHint(tooltipInfo.Text, tooltipInfo.Title, tooltipInfo.ToolTipLocation)
                    Return
                End If
            End If
        End If
        ToolTipController.DefaultController.HideHint()
    End Sub

    Private Sub PalTabControl_ControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs) Handles Me.ControlAdded
        Dim page As XtraTabPage = TryCast(e.Control, XtraTabPage)
        If page IsNot Nothing Then
            ' Each new page starts with a disabled tooltip that shows at once when enabled. A
            ' fresh Guid gives every entry a distinct Object.
            Dim tooltipInfo As New PalToolTipControlInfo() With {.Enabled = False, .[Object] = Guid.NewGuid(), .ImmediateToolTip = True}
            If WarningTooltips IsNot Nothing Then
                WarningTooltips.Add(page, tooltipInfo)
            End If
        End If
    End Sub

    Private Sub PalTabControl_ControlRemoved(ByVal sender As Object, ByVal e As ControlEventArgs) Handles Me.ControlRemoved
        Dim page As XtraTabPage = TryCast(e.Control, XtraTabPage)
        If page IsNot Nothing AndAlso WarningTooltips IsNot Nothing Then
            WarningTooltips.Remove(page)
        End If
    End Sub

End Class

#Region "PalTabInfoRegistrator"

''' <summary>
''' Supplies PalSkinTabPainter under the "GalvatorStyle" name.
''' </summary>
Friend Class PalSkinViewInfoRegistrator
    Inherits SkinViewInfoRegistrator
    ''' <summary>
    ''' Needs no setup; the name and painter come from the overrides.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Must match the PaintStyleName set in PalTabControl's constructor.
    ''' </summary>
    Public Overrides ReadOnly Property ViewName() As String
        Get
            Return "GalvatorStyle"
        End Get
    End Property

    ''' <summary>
    ''' Constructs a PalSkinTabPainter
    ''' </summary>
    Overloads Overrides Function CreatePainter(ByVal tabControl As IXtraTab) As BaseTabPainter
        Return New PalSkinTabPainter(tabControl)
    End Function
End Class

#End Region
