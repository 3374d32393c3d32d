' Adds an "Explore" drop-down button to the base results window. Each time UpdateWindowState runs,
' the button and its separator are updated from the grid window configuration. Each time the
' button opens, its popup menu is emptied and passed to an overridable hook, so subclasses rebuild
' the menu's items on every opening.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTabbedMdi
Imports Galvator.DT.CoreUI
Imports DevExpress.XtraBars
Imports Galvator.Risk.MainUI

Public Class ResultGridWindow
    Inherits BaseResultsWindow

    'We are in WinForm so there is a localizer
    Private _Localizer As FormLocalizer


    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' With this constructor no localizer is created, so the button tooltip falls back to the
        ' literal "Explore".
        InitializeControls()
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="p_Context"></param>
    ''' <param name="p_ResultWindowConfiguration"></param>
    Public Sub New(p_Context As Galvator.Risk.Main.RiskContext, p_ResultWindowConfiguration As ResultGridWindowConfiguration)
        MyBase.New(p_Context, p_ResultWindowConfiguration)
        ' The localizer must exist before InitializeControls runs, because that method reads it
        ' for the button tooltip.
        _Localizer = New FormLocalizer(p_Context, Me, GetType(ResultGridWindow))
        InitializeControls()
    End Sub

    Private Sub InitializeControls()
        InitializeComponent()
        InitializeDropDownButton(DXDropDownButtonExplore, SVGButtonImage.DropdownExplore, If(Localizer Is Nothing, "Explore", Localizer.ControlToolTip(DXDropDownButtonExplore)), New PopupMenu(BarManager))
    End Sub

    ''' <summary>
    ''' This cast relies on the base holding the ResultGridWindowConfiguration that the constructor
    ''' passed in.
    ''' </summary>
    Protected Shadows ReadOnly Property WindowConfiguration() As ResultGridWindowConfiguration
        Get
            Return DirectCast(MyBase.WindowConfiguration, ResultGridWindowConfiguration)
        End Get
    End Property

    Private ReadOnly Property Localizer() As FormLocalizer
        Get
            Return _Localizer
        End Get
    End Property

    Public Overrides Sub UpdateWindowState()
        MyBase.UpdateWindowState()
        With WindowConfiguration
            DXDropDownButtonExplore.Enabled = .ExploreEnabled
            DXDropDownButtonExplore.Visible = .ExploreButtonVisible
            DXPanelSeparatorExplore.Visible = .ExploreButtonVisible
        End With
    End Sub

    ''' <summary>
    ''' The default adds nothing, so the menu stays empty unless a subclass overrides this.
    ''' </summary>
    Protected Overridable Sub OnExploreMenuShowing(p_Menu As BarItemLinkCollection)
    End Sub


    Private Sub DXDropDownButtonExplore_ShowDropDownControl(sender As Object, e As ShowDropDownControlEventArgs) _
        Handles DXDropDownButtonExplore.ShowDropDownControl
        Dim aPopupMenu As PopupMenu = DirectCast(e.DropDownControl, PopupMenu)
        ' Clearing first stops items from the previous opening from being added again.
        aPopupMenu.ItemLinks.Clear()
        OnExploreMenuShowing(aPopupMenu.ItemLinks)
    End Sub


End Class
