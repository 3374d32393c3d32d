' A drop-down for choosing how a curve or pie area is filled: solid, gradient, or one of the hatch
' patterns. PopulateCombo fills the list with two strings and the HatchStyle values. DecodeItem
' turns any item back into a FillStyle and HatchStyle pair, and SetState, GetState and the
' painting code all depend on it. Text is hidden and editing is disabled; instead the Paint and
' DrawItem handlers call ApplyFillStyle to draw a sample of each item. The samples use the three
' colors held in the properties, so a color change shows on the next repaint.
Option Strict On
Option Explicit On

Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Namespace Dialog
    <DefaultProperty("SelectedStyle")>
    Friend Class FillStyleCombo
        Inherits PalComboEdit

        ' Public Pens
        Private m_CurveColor As Color = Color.Blue  ' Fill color for curves (or pie chart)
        Private m_FadeColor As Color = Color.Black ' Destination color for gradients
        Private m_BackgroundColor As Color = Color.Snow ' Second color for hatch brushes

        Public Sub New()
            MyBase.New()

            ' The list contents and editor settings are applied only at run time, not in the
            ' designer.
            If Not (LicenseManager.UsageMode = LicenseUsageMode.Designtime) And Not DesignMode Then
                ' don't initialize during design mode
                PopulateCombo()
                CType(Me.Properties, RepositoryItemButtonEdit).TextEditStyle =
                   TextEditStyles.DisableTextEditor
                Me.Properties.DropDownRows = 15
                ' Each drop-down row is 5 pixels taller than the closed editor, which leaves room
                ' for the bordered sample.
                Me.Properties.DropDownItemHeight = Me.Height + 5
            End If

            ' At run time index 0 is the "Gradient" item, so a new combo starts on the gradient
            ' sample.
            SelectedIndex = 0
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)

            Properties.Items.Clear()
        End Sub

        <DefaultValue(GetType(ColorUtil), "Blue")>
        Public Property CurveColor() As Color
            Get
                Return m_CurveColor
            End Get
            Set(value As Color)
                m_CurveColor = value
            End Set
        End Property

        Public Property FadeColor() As Color
            Get
                Return m_FadeColor
            End Get
            Set(value As Color)
                m_FadeColor = value
            End Set
        End Property

        Public Property BackgroundColor() As Color
            Get
                Return m_BackgroundColor
            End Get
            Set(value As Color)
                m_BackgroundColor = value
            End Set
        End Property

        ''' <summary>
        ''' Solid and gradient map to their string items. A hatched fill selects the HatchStyle
        ''' value itself, because PopulateCombo stores hatch items as enum values rather than text.
        ''' Any other FillStyle throws ArgumentOutOfRangeException, with the style's name as the
        ''' parameter name.
        ''' </summary>
        Public Sub SetState(p_FillStyle As FillStyle, p_HatchStyle As Drawing2D.HatchStyle)
            Select Case p_FillStyle
                Case FillStyle.SolidColor : SelectedItem = "Solid"
                Case FillStyle.GradientColor : SelectedItem = "Gradient"
                Case FillStyle.Hatched : SelectedItem = p_HatchStyle
                Case Else : Throw New ArgumentOutOfRangeException(p_FillStyle.ToString)
            End Select
        End Sub

        ''' <summary>
        ''' Reads the selection back through DecodeItem; for solid and gradient the hatch style
        ''' comes back as BackwardDiagonal and carries no meaning.
        ''' </summary>
        Public Sub GetState(ByRef p_FillStyle As FillStyle, ByRef p_HatchStyle As Drawing2D.HatchStyle)
            DecodeItem(Me.SelectedItem, p_FillStyle, p_HatchStyle)
        End Sub

        ' This code draws the filled sample in the combo-box
        Private Sub ApplyFillStyle(
                  p_Control As PalComboEdit,
                  p_ItemIndex As Integer,
                  p_Graphics As GraphicsCache,
                  p_ContentRect As Rectangle,
                  p_ForDropDownImage As Boolean
                  )
            ' Setup local variables
            Dim l_FillStyle As FillStyle
            Dim l_HatchStyle As Drawing2D.HatchStyle
            ' The item is looked up by position in the list, so p_ItemIndex must be a valid list
            ' index.
            DecodeItem(CType(p_Control, ComboBoxEdit).Properties.Items(p_ItemIndex),
                       l_FillStyle, l_HatchStyle)

            Dim l_Rect As Rectangle
            ' Drop-down samples are inset to leave a margin and room for the border. For example,
            ' a content rect at (0,0) sized 100x20 becomes (2,2) sized 95x15.
            If p_ForDropDownImage Then
                l_Rect = New Rectangle(p_ContentRect.Left + 2,
                                       p_ContentRect.Top + 2,
                                       p_ContentRect.Width - 5,
                                       p_ContentRect.Height - 5
                                       )
            Else
                l_Rect = p_ContentRect
            End If

            ' Create Pens and Brushes
            Dim l_Pen As New Pen(Color.FromKnownColor(KnownColor.WindowText))
            Dim l_Brush As Brush
            Select Case l_FillStyle
                Case FillStyle.SolidColor
                    l_Brush = New SolidBrush(m_CurveColor)

                Case FillStyle.GradientColor
                    ' The gradient runs from the curve color to the fade color across this
                    ' sample's rectangle, so each sample size gets its own brush.
                    l_Brush = DrawingSupport.CreateGradientBrush(l_Rect, 3, m_CurveColor, m_FadeColor)

                Case FillStyle.Hatched
                    ' The hatch lines use the curve color over the background color.
                    l_Brush = New HatchBrush(l_HatchStyle, m_CurveColor, m_BackgroundColor)

                Case Else : Throw New ArgumentOutOfRangeException(l_FillStyle.ToString)
            End Select

            ' Draw the sample
            p_Graphics.FillRectangle(l_Brush, l_Rect)
            ' The closed editor shows the fill only; the outline is drawn just in the list.
            If p_ForDropDownImage Then
                ' Also draw a black border around the sample
                p_Graphics.DrawRectangle(l_Pen, l_Rect)
            End If

            ' Clean up
            l_Pen.Dispose()
            l_Brush.Dispose()
        End Sub

        Private Sub PopulateCombo()
            Dim l_Items As ComboBoxItemCollection

            l_Items = Properties.Items
            With l_Items
                .Clear()

                .Add("Gradient")
                .Add("Solid")

                ' Hatch styles are added as boxed HatchStyle values, which DecodeItem later casts
                ' back.
                For Each tmpHatchStyle As HatchStyle In
                    CType(System.Enum.GetValues(GetType(HatchStyle)), HatchStyle())
                    ' The test compares numeric values, so any enum name that shares a value with
                    ' Cross or Horizontal is skipped as well.
                    If tmpHatchStyle = HatchStyle.Cross Or
                       tmpHatchStyle = HatchStyle.Horizontal Then
                        'ignore these
                    Else
                        .Add(tmpHatchStyle)
                    End If
                Next
            End With
            l_Items = Nothing
        End Sub

        ''' <summary>
        ''' These are designer serialization hooks. Each color is written only when it differs from
        ''' its initial value, and the matching Reset methods restore that value.
        ''' </summary>
        Private Function ShouldSerializeBackgroundColor() As Boolean
            Return (Me.BackgroundColor.Equals(Color.Snow) = False)
        End Function

        Private Function ShouldSerializeFadeColor() As Boolean
            Return (Me.FadeColor.Equals(Color.Black) = False)
        End Function

        Private Function ShouldSerializeCurveColor() As Boolean
            Return (Me.CurveColor.Equals(Color.Blue) = False)
        End Function

        Private Sub ResetBackgroundColor()
            Me.BackgroundColor = Color.Snow
        End Sub

        Private Sub ResetCurveColor()
            Me.CurveColor = Color.Blue
        End Sub

        Private Sub ResetFadeColor()
            Me.FadeColor = Color.Black
        End Sub

        ' Translates a combo-text item into a slightly more useful form
        Private Shadows Sub DecodeItem(theItem As Object, ByRef fStyle As FillStyle, ByRef hStyle As HatchStyle)
            ' Matching is on the item's text. No HatchStyle name reads "Solid" or "Gradient", so
            ' hatch items always reach Case Else.
            Select Case theItem.ToString
                Case "Solid"
                    fStyle = FillStyle.SolidColor
                    hStyle = HatchStyle.BackwardDiagonal ' Ignored

                Case "Gradient"
                    fStyle = FillStyle.GradientColor
                    hStyle = HatchStyle.BackwardDiagonal ' Ignored

                Case Else
                    fStyle = FillStyle.Hatched
                    ' DirectCast needs a boxed HatchStyle here; any other unmatched item type
                    ' throws InvalidCastException.
                    hStyle = DirectCast(theItem, HatchStyle)
            End Select
        End Sub

        ' EVENT HANDLERS
        Private Sub FillStyleCombo_KeyPress(
                       sender As Object,
                       e As KeyPressEventArgs) _
                       Handles Me.KeyPress
            ' If the space bar has been pressed, spring the popup.
            If CStr(e.KeyChar) = " " Then
                ' Because the text editor is disabled, the space bar opens the list instead of
                ' typing.
                Me.ShowPopup()
            End If
        End Sub

        Private Sub FillStyleCombo_CustomDisplayText(
                       sender As Object,
                       e As CustomDisplayTextEventArgs) _
                       Handles Me.CustomDisplayText
            ' Don't show any text after the combo has been selected.
            e.DisplayText = String.Empty
        End Sub

        Private Sub FillStyleCombo_Paint(
                       sender As Object,
                       e As PaintEventArgs) _
                       Handles Me.Paint
            ' Draws the selected item's sample across the editor's content area. The GraphicsInfo
            ' wraps the paint Graphics in a cache that ApplyFillStyle can draw through, and it is
            ' released afterwards.
            If Not Me.IsDesignMode Then
                Dim l_Ctrl As PalComboEdit
                l_Ctrl = DirectCast(sender, PalComboEdit)

                Dim l_ViewInfo As BaseControlViewInfo
                l_ViewInfo = l_Ctrl.GetViewInfo

                Dim l_GInfo As GraphicsInfo
                l_GInfo = New GraphicsInfo
                l_GInfo.AddGraphics(e.Graphics)

                ApplyFillStyle(l_Ctrl, l_Ctrl.SelectedIndex, l_GInfo.Cache,
                         l_ViewInfo.ContentRect, False)

                l_GInfo.ReleaseGraphics()
            End If
        End Sub

        Protected Sub FillStyleCombo_DrawItem(
                        sender As Object,
                        e As ListBoxDrawItemEventArgs
                        ) Handles MyBase.DrawItem
            ' Needed for gradient brush orientation???
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                ' Selected rows get a flat light-gray background, since both gradient colors are
                ' the same, and the sample is then drawn over it.
                Using l_SelBrush As New LinearGradientBrush(
                        e.Bounds, Color.LightGray, Color.LightGray,
                        LinearGradientMode.Horizontal)
                    e.Cache.FillRectangle(l_SelBrush, e.Bounds)
                End Using
            End If

            ' Draw the actual legend item
            If e.Index <> -1 Then
                Dim l_Ctrl As PalComboEdit
                l_Ctrl = DirectCast(sender, PalComboEdit)

                ApplyFillStyle(l_Ctrl, e.Index, e.Cache,
                     e.Bounds, True)

                ' Marking the event handled stops the default drawing of the item.
                e.Handled = True
            End If
        End Sub

    End Class

End Namespace
