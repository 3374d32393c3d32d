Imports DevExpress.XtraEditors.ColorPick.Picker
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.Utils.Drawing

''' <summary>
''' A colour editor whose alpha follows SemitransparentDisplay. Its dialog is localised through the
''' owning GalvatorForm's context.
''' </summary>
Public Class PalColorPicker
    Inherits ColorPickEdit

    ''' <summary>
    ''' 195 of 255, about 76% opaque.
    ''' </summary>
    Private Const SEMI_TRANSPARENT_ALPHA As Integer = 195

    Private m_SemitransparentDisplay As Boolean
    Public Property DefaultColor As Color
        Get
            Return Properties.AutomaticColor
        End Get
        Set(value As Color)
            ' Assigning only on change avoids a redundant property update in the editor.
            If (value <> Properties.AutomaticColor) Then
                Properties.AutomaticColor = value
            End If
        End Set
    End Property

    Public Property SemitransparentDisplay As Boolean
        Get
            Return m_SemitransparentDisplay
        End Get
        Set(value As Boolean)
            If (value <> m_SemitransparentDisplay) Then
                m_SemitransparentDisplay = value
                UpdateControl()
            End If
        End Set
    End Property

    Public Sub SetDefaultColorButtonCaption(p_Caption As String)
        If (p_Caption <> Properties.AutomaticColorButtonCaption) Then
            Properties.AutomaticColorButtonCaption = p_Caption
        End If
    End Sub

    Public Sub New()
        InitializeComponent()
        If (Not DesignMode) Then
            DefaultColor = Color.Black
            Color = DefaultColor
            ' The field already defaults to False, so this does not call UpdateControl. Black
            ' keeps alpha 255.
            SemitransparentDisplay = False
            'dev ex seems ignore the color name strings in various places, so seems silly not to suppress it now
            Properties.ShowSystemColors = False
            Properties.ShowWebColors = False
            'stops clicking and getting transparent color and having to open dialog to set with Edit
            Properties.ColorDialogOptions.AllowTransparency = False
            'usually these are displayed with a solid fill
            Properties.ColorAlignment = DevExpress.Utils.HorzAlignment.Center
        End If
    End Sub
    ''' <summary>
    ''' The content area is filled with the current colour, including its alpha, on top of what the
    ''' editor drew.
    ''' </summary>
    Private Sub PalColorPicker_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Dim t_ColorPickEdit As ColorPickEdit = DirectCast(sender, ColorPickEdit)
        Dim t_ColorPickEditViewInfo As BaseControlViewInfo = t_ColorPickEdit.GetViewInfo

        Dim t_GraphicsInfo As GraphicsInfo = New GraphicsInfo()
        t_GraphicsInfo.AddGraphics(e.Graphics)

        Using t_Brush As SolidBrush = New SolidBrush(t_ColorPickEdit.Color)
            t_GraphicsInfo.Cache.FillRectangle(t_Brush, t_ColorPickEditViewInfo.ContentRect)
        End Using

        t_GraphicsInfo.ReleaseGraphics()
    End Sub

    Private Sub PalColorPicker_ColorChanged(sender As Object, e As EventArgs) Handles Me.ColorChanged
        ' UpdateControl assigns Color and so raises this event again. That second pass assigns the
        ' same ARGB value.
        UpdateControl()
    End Sub

    Private Sub PalColorPicker_ColorPickDialogShowing(sender As Object, e As ColorPickDialogShowingEventArgs) Handles Me.ColorPickDialogShowing
        'set the captions
        Dim t_Form As Form = CType(sender, RepositoryItemColorPickEdit).OwnerEdit.FindForm()
        ' Without a GalvatorForm that has a context, the dialog keeps its default captions.
        If (t_Form IsNot Nothing) Then
            If (TypeOf (t_Form) Is GalvatorForm) Then
                'we know this form exists
                Dim t_Context As WinFormsProductContext = DirectCast(t_Form, GalvatorForm).Context
                If (t_Context IsNot Nothing) Then
                    ' DirectCast throws if the dialog is not a FrmColorPicker.
                    Dim t_ColorPickDialog As FrmColorPicker = DirectCast(e.Form, FrmColorPicker)
                    Dim t_Localizer As New FormLocalizer(t_Context, t_ColorPickDialog, Nothing)

                    ' The whole control tree is visited depth first. The form itself gets the
                    ' title "ProductName - caption".
                    Dim t_RecursiveControlSetLanguageStringsFunction As Action(Of Control) =
                        Sub(p_Control As Control)
                            If (TypeOf (p_Control) Is Form) Then
                                t_ColorPickDialog.Text = String.Format("{0} - {1}", t_Context.ProductName, t_Localizer.WindowCaption(Nothing, Nothing, Nothing, Nothing))
                            ElseIf (TypeOf (p_Control) Is SimpleButton) Or (TypeOf (p_Control) Is LabelControl) Then
                                'get tools to set alphabetically, labels also need this
                                t_Localizer.SetControlText(p_Control, Nothing, Nothing, Nothing, Nothing, Nothing)
                            ElseIf (TypeOf (p_Control) Is DevExpress.XtraTab.XtraTabControl) Then
                                t_Localizer.SetTabCaptions(DirectCast(p_Control, DevExpress.XtraTab.XtraTabControl), Nothing)
                            ElseIf (TypeOf (p_Control) Is DevExpress.XtraEditors.RadioGroup) Then
                                ' Fixed keys are passed for the three radio items.
                                t_Localizer.SetRadioButtonItems(DirectCast(p_Control, DevExpress.XtraEditors.RadioGroup), {"Hue", "Sat", "Bright"})
                            End If

                            For Each t_Child As Control In p_Control.Controls
                                t_RecursiveControlSetLanguageStringsFunction.Invoke(t_Child)
                            Next
                        End Sub

                    t_RecursiveControlSetLanguageStringsFunction.Invoke(t_ColorPickDialog)
                    'remove the icons to be consisitent
                    Dim t_BarManager As New DevExpress.XtraBars.BarManager() With {.Form = t_ColorPickDialog}
                    AddHandler t_ColorPickDialog.FormClosed, Sub(p_Sender As Object, p_Args As FormClosedEventArgs) t_BarManager.Dispose()
                    WinFormUtil.RemoveIconsFromTextEditContextMenu(t_ColorPickDialog, t_BarManager)
                End If
            End If
        End If
    End Sub

    Private Sub UpdateControl()
        If (m_SemitransparentDisplay) Then
            ' Example: opaque red (255,255,0,0) becomes (195,255,0,0), and turning the option off
            ' sets alpha back to 255.
            Color = Color.FromArgb(SEMI_TRANSPARENT_ALPHA, Color)
        Else
            Color = Color.FromArgb(255, Color)
        End If
    End Sub

    Public Overrides Sub ShowPopup()
        ' Retrieve the form to which the control belongs.
        Dim t_Form As Form = FindForm()
        ' If the form is a Galvator form, display a popup mask.
        If (t_Form IsNot Nothing) Then
            If (TypeOf (t_Form) Is GalvatorForm) Then
                Dim t_GalvatorForm As GalvatorForm = DirectCast(t_Form, GalvatorForm)
                ' The mask is shown before the popup opens. ClosePopup hides it, so the two must
                ' stay paired.
                t_GalvatorForm.DisplayPopupMask(Sub()
                                                End Sub)
            End If
        End If
        MyBase.ShowPopup()
    End Sub

    Public Overrides Sub ClosePopup()
        ' Retrieve the form to which the control belongs.
        Dim t_Form As Form = FindForm()
        ' Hide the popup mask if the form is a Galvator form.
        If (t_Form IsNot Nothing) Then
            If (TypeOf (t_Form) Is GalvatorForm) Then
                DirectCast(t_Form, GalvatorForm).HidePopupMask()
            End If
        End If
        MyBase.ClosePopup()
    End Sub
End Class
