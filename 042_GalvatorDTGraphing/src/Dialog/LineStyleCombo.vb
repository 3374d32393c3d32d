' A drop-down for picking a line style and a line width together, shown as drawn line samples
' instead of text. Each list item is an integer index that packs both choices as style times three
' plus width. EncodeIndex and DecodeIndex convert between the two forms, and the properties, the
' constructor and the drawing code all go through this encoding. At run time SelectedStyle and
' SelectedWidth read and write SelectedIndex, while in the designer they use the two fields
' instead.
Option Strict On
Option Explicit On

Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo
Imports Galvator.DT.CoreUI
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace Dialog
    <DefaultProperty("SelectedStyle")>
    Friend Class LineStyleCombo
        Inherits PalComboEdit

        ' State
        Private m_SelectedStyle As LineStyle = LineStyle.Solid
        ''' <summary>
        ''' These are design-time values; at run time they only seed the constructor's first
        ''' selection.
        ''' </summary>
        Private m_SelectedWidth As LineWidth = LineWidth.Thin

        Public Sub New()
            MyBase.New()

            If Not (LicenseManager.UsageMode = LicenseUsageMode.Designtime) And Not DesignMode Then
                ' don't initialize during design mode
                PopulateCombo()
                CType(Me.Properties, RepositoryItemButtonEdit).
                   TextEditStyle = TextEditStyles.DisableTextEditor
                Me.Properties.DropDownRows = 15
            End If

            ' Starts the list on the pair held in the fields, which is Solid and Thin unless they
            ' were changed.
            SelectedIndex = EncodeIndex(m_SelectedStyle, m_SelectedWidth)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)

            Properties.Items.Clear()
        End Sub

        <Category("Appearance")>
        <Description("The currently selected line style.")>
        Public Property SelectedStyle() As LineStyle
            Get
                If DesignMode Then
                    Return m_SelectedStyle
                Else
                    ' Decoding -1 would give -1 for both parts, so an empty selection reports
                    ' Solid instead.
                    If SelectedIndex = -1 Then Return LineStyle.Solid
                    Dim l_LineStyle As LineStyle
                    Dim l_LineWidth As LineWidth
                    DecodeIndex(SelectedIndex, l_LineStyle, l_LineWidth)
                    Return l_LineStyle
                End If
            End Get
            Set(value As LineStyle)
                If DesignMode Then
                    m_SelectedStyle = value
                Else
                    Dim l_LineStyle As LineStyle
                    Dim l_LineWidth As LineWidth
                    ' Keeps the current width (Thin when nothing is selected) and replaces only the style.
                    DecodeIndex(Math.Max(SelectedIndex, 0), l_LineStyle, l_LineWidth)
                    l_LineStyle = value
                    SelectedIndex = EncodeIndex(l_LineStyle, l_LineWidth)
                End If
            End Set
        End Property

        <Category("Appearance")>
        <Description("The currently selected line width.")>
        Public Property SelectedWidth() As LineWidth
            Get
                If DesignMode Then
                    Return m_SelectedWidth
                Else
                    ' As in SelectedStyle, an empty selection reports Thin rather than decoding
                    ' -1.
                    If SelectedIndex = -1 Then Return LineWidth.Thin
                    Dim l_LineStyle As LineStyle
                    Dim l_LineWidth As LineWidth
                    DecodeIndex(SelectedIndex, l_LineStyle, l_LineWidth)
                    Return l_LineWidth
                End If
            End Get
            Set(value As LineWidth)
                If DesignMode Then
                    m_SelectedWidth = value
                Else
                    Dim l_LineStyle As LineStyle
                    Dim l_LineWidth As LineWidth
                    ' Keeps the current style (Solid when nothing is selected) and replaces only the width.
                    DecodeIndex(Math.Max(SelectedIndex, 0), l_LineStyle, l_LineWidth)
                    l_LineWidth = value
                    SelectedIndex = EncodeIndex(l_LineStyle, l_LineWidth)
                End If
            End Set
        End Property

        ' This code draws the line sample in the combo-box
        Private Sub ApplyFillStyle(
                  p_Control As PalComboEdit,
                  p_ItemIndex As Integer,
                  p_Graphics As GraphicsCache,
                  p_ContentRect As Rectangle
                  )
            Dim l_LineWidth As LineWidth
            Dim l_LineStyle As LineStyle
            DecodeIndex(p_ItemIndex, l_LineStyle, l_LineWidth)

            Using l_Pen As Pen = DrawingSupport.CreateLineStylePen(
                        Color.Black, l_LineStyle, l_LineWidth, False)

                Dim l_Point1 As New Point(p_ContentRect.Left + 5, CInt((p_ContentRect.Top + p_ContentRect.Bottom) / 2))
                Dim l_Point2 As New Point(p_ContentRect.Right - 5, CInt((p_ContentRect.Top + p_ContentRect.Bottom) / 2))
                p_Graphics.DrawLine(l_Pen, l_Point1, l_Point2)
            End Using
        End Sub

        Private Sub PopulateCombo()
            Dim l_Items As ComboBoxItemCollection
            l_Items = Properties.Items
            With l_Items
                .Clear()

                ' Only indexes 0 to 11 exist, so decodable styles run from 0 to 3 and widths from
                ' 0 to 2. For example, index 7 means style 2, width 1.
                For tmpLineStyle As Integer = 0 To 11
                    .Add(tmpLineStyle)
                Next
            End With
            l_Items = Nothing
        End Sub

        ''' <summary>
        ''' The designer writes each field only when it is non-zero.
        ''' </summary>
        Private Function ShouldSerializeSelectedWidth() As Boolean
            Return m_SelectedWidth <> 0
        End Function

        Private Function ShouldSerializeSelectedStyle() As Boolean
            Return m_SelectedStyle <> 0
        End Function

        Private Sub DecodeIndex(
                       index As Integer,
                       ByRef lStyle As LineStyle,
                       ByRef lWidth As LineWidth
                       )
            ' Worked example: index 10 gives width 10 Mod 3 = 1 and style Floor(10/3) = 3.
            ' EncodeIndex(3, 1) returns 3*3+1 = 10.
            lWidth = CType(index Mod 3, LineWidth)
            lStyle = CType(Math.Floor(index / 3), LineStyle)
        End Sub

        Private Function EncodeIndex(lStyle As LineStyle, lWidth As LineWidth) As Integer
            ' This is the inverse of DecodeIndex for widths 0 to 2; a larger width would land on
            ' another style's index.
            Return (lStyle * 3) + lWidth
        End Function

        ' EVENT HANDLERS
        Private Sub LineStyleCombo_KeyPress(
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

        Private Sub LineStyleCombo_CustomDisplayText(
                       sender As Object,
                       e As CustomDisplayTextEventArgs) _
                       Handles Me.CustomDisplayText
            ' Don't show any text after the combo has been selected.
            e.DisplayText = String.Empty
        End Sub

        Private Sub LineStyleCombo_Paint(
                       sender As Object,
                       e As PaintEventArgs) _
                       Handles Me.Paint
            ' Paints the selected pair's sample in the editor's content area through a temporary
            ' GraphicsCache wrapper, which is released once drawing is done.
            If Not Me.IsDesignMode Then
                Dim l_Ctrl As PalComboEdit
                l_Ctrl = DirectCast(sender, PalComboEdit)

                Dim l_ViewInfo As BaseControlViewInfo
                l_ViewInfo = l_Ctrl.GetViewInfo

                Dim l_GInfo As GraphicsInfo
                l_GInfo = New GraphicsInfo
                l_GInfo.AddGraphics(e.Graphics)

                ApplyFillStyle(l_Ctrl, l_Ctrl.SelectedIndex, l_GInfo.Cache,
                         l_ViewInfo.ContentRect)

                l_GInfo.ReleaseGraphics()
            End If
        End Sub

        Protected Sub LineStyleCombo_DrawItem(
                        sender As Object,
                        e As ListBoxDrawItemEventArgs
                        ) Handles MyBase.DrawItem
            ' Needed for gradient brush orientation???
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                ' This is a flat light-gray highlight: both brush colors are equal, so no gradient
                ' is visible.
                Using l_Brush As New LinearGradientBrush(
                        e.Bounds, Color.LightGray, Color.LightGray,
                        LinearGradientMode.Horizontal)
                    e.Cache.FillRectangle(l_Brush, e.Bounds)
                End Using
            End If

            ' Draw the actual legend item
            If e.Index <> -1 Then
                Dim l_Ctrl As PalComboEdit
                l_Ctrl = DirectCast(sender, PalComboEdit)

                ApplyFillStyle(l_Ctrl, e.Index,
                          e.Cache, e.Bounds)

                ' Marking the event handled stops the default drawing of the item.
                e.Handled = True
            End If
        End Sub

    End Class
End Namespace
