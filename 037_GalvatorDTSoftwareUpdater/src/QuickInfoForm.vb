Imports Galvator.DT.CoreUI

''' <summary>
''' Update notice: a small borderless window at the bottom right with a link to the update dialog.
''' QuickInfoFormController positions, animates and closes it.
''' </summary>
Friend Class QuickInfoForm
    Inherits GalvatorForm

#Region "Events"

    Public Event FormShown()
    Public Event MoreInfoLabelClicked(p_AllowPostpone As Boolean)
    Public Event AnimateForm(p_Handle As IntPtr, p_AnimationDirection As AnimationDirection)
    Public Event FormActivated(p_Active As Boolean)
    Public Event FormClosedByTimer()

#End Region

#Region "Construction"

    Public Sub New()
        MyBase.New(g_Context)

        InitializeComponent()

    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Fills the caption and texts from the startup configuration.
    ''' </summary>
    Public Sub ConfigureFormState()

        Text = Localizer.WindowCaption
        Localizer.SetControlText(DXLabelTitle, , g_Context.ProductName)
        Localizer.SetControlText(DXLabelMessage, , g_Configuration.UpdateVersion, g_Configuration.ReleaseDate.ToShortDateString())
        Localizer.SetControlText(DXLinkMoreInfo)

    End Sub

    ''' <summary>
    ''' A second start of the updater while the notice is up goes straight to the update dialog.
    ''' </summary>
    Public Sub QuickInfoForm_Direct(p_AllowPostpone As Boolean)

        RaiseEvent MoreInfoLabelClicked(p_AllowPostpone)

    End Sub

#End Region

#Region "Event Handlers - Form"

    Private Sub QuickInfoForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        g_ActiveForm = Me
        RaiseEvent FormActivated(True)
    End Sub

    Private Sub QuickInfoForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        RaiseEvent FormShown()
    End Sub

    Private Sub QuickInfoForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        g_DebugLog.WriteText("QuickInfoForm::QuickInfoForm_FormClosing")
        RaiseEvent FormActivated(False)
    End Sub

    Private Sub DXLinkMoreInfo_HyperlinkClick(sender As Object, e As DevExpress.XtraEditors.HyperlinkClickEventArgs) Handles DXLinkMoreInfo.HyperlinkClick
        RaiseEvent MoreInfoLabelClicked(g_Configuration.AllowPostpone)
    End Sub

#End Region

End Class
