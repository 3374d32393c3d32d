' Group box control that can flag a warning by putting a warning icon in its caption, and that
' shows a tooltip while the mouse is over that icon. Setting ShowWarning swaps the caption image,
' and the MouseMove handler checks that flag to decide whether to show or hide the hint, using the
' tooltip info built in the constructor. Callers fill ShowWarningTooltip's text and title, and can
' add caption buttons placed after the caption text.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars.Docking2010
Imports System.Reflection


<ToolboxItem(True)>
Public Class PalGroupControl : Inherits GroupControl

    Private m_ShowWarning As Boolean = False
    Private _ShowWarningTooltip As ToolTipControlInfo

    Public Sub New()
        Me.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText

        ' The tooltip info is only built at run time; a fresh Guid serves as its object key, and
        ' ImmediateToolTip removes the hover delay.
        If LicenseManager.UsageMode <> LicenseUsageMode.Designtime And Me.DesignMode = False Then
            _ShowWarningTooltip = New ToolTipControlInfo With {.Object = Guid.NewGuid, .ImmediateToolTip = True}
        End If
    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ShowWarning As Boolean
        Get
            Return Me.m_ShowWarning
        End Get
        Set(value As Boolean)
            ' The image is applied before the field is stored; False puts the empty image in place
            ' of the warning at 16 pixels.
            SVGImages.ApplySVGGroupCaptionImage(Me.CaptionImageOptions, If(value, SVGButtonImage.Warning, SVGButtonImage.Empty), 16)
            Me.m_ShowWarning = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ShowWarningTooltip As ToolTipControlInfo
        Get
            Return Me._ShowWarningTooltip
        End Get
    End Property

    Public Function AddCustomHeaderButton(ByVal p_Caption As String, Optional p_UseCaption As Boolean = True, Optional p_Tooltip As String = Nothing, Optional p_Image As Image = Nothing, Optional p_ButtonStyle As ButtonStyle = ButtonStyle.Default, Optional p_Visible As Boolean = True) As DevExpress.XtraEditors.ButtonPanel.IBaseButton

        Dim l_ImageOptions As New ButtonsPanelControl.ButtonImageOptions With {.Image = p_Image}

        Dim l_GroupBoxButton As New ButtonsPanelControl.GroupBoxButton(p_Caption, p_UseCaption, l_ImageOptions, p_ButtonStyle,
                                                                       p_Tooltip, -1,
                                                                       True, Nothing, True, False,
                                                                       p_Visible, Nothing, -1)


        ' Returns the button just appended, taken as the last item of the collection, when Add
        ' reports success, and Nothing otherwise.
        Return If(Me.CustomHeaderButtons.Add(l_GroupBoxButton), Me.CustomHeaderButtons.Item(Me.CustomHeaderButtons.Count - 1), Nothing)
    End Function

    Private Sub PalGroupControl_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        If Me.ShowWarning Then
            Dim viewinfoType As Type = GetType(PanelControl)
            Dim paSender = DirectCast(sender, GroupControl)

            ' The caption image bounds are not exposed publicly, so the non-public viewInfo field
            ' declared on PanelControl is read by reflection; the hint shows only while the cursor
            ' is inside those bounds.
            If TryCast(viewinfoType.GetField("viewInfo", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(paSender), DevExpress.Utils.Drawing.GroupObjectInfoArgs).CaptionImageBounds.Contains(e.Location) Then
                ToolTipController.DefaultController.ShowHint(ShowWarningTooltip.Text, ShowWarningTooltip.Title, ShowWarningTooltip.ToolTipLocation)
            Else
                ToolTipController.DefaultController.HideHint()
            End If
        End If
    End Sub
End Class
