' Provides a combo editor whose items are fill patterns drawn as colour swatches instead of text,
' plus two small holders for grid column check state. At run time the constructor loads the
' FillPattern enum values as items, blanks the editor text and hooks the painting events. The
' closed editor's Paint handler and the drop-down's DrawItem handler both go through
' ApplyFillStyle, which turns an item index into a solid or hatch brush built from FillColor and
' BackgroundColor. The colours are read when drawing happens, so changing them shows on the next
' repaint.
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid.Columns

<System.ComponentModel.ToolboxItem(True)> _
Public Class PalFillStyleCombo
    Inherits PalComboEdit
#Region "Declarations"

    ''' <summary>
    ''' Used as the solid fill and as the hatch fore colour; it is read on every draw.
    ''' </summary>
    Private m_Color As Color = Color.LightGreen
    ''' <summary>
    ''' Used as the hatch back colour only; the solid swatch ignores it.
    ''' </summary>
    Private m_BackgroundColor As Color = Color.White
    ''' <summary>
    ''' Stored and returned by SelectedFillPattern only; drawing uses SelectedIndex, not this field,
    ''' so the two are not kept in step.
    ''' </summary>
    Private m_SelectedFillStyle As FillPattern
#End Region


#Region "Properties"


    ''' <summary>
    ''' The selected fill style. That is, a SolidPattern or a HatchPattern
    ''' </summary>
    Public Property SelectedFillPattern() As FillPattern
        Get
            Return m_SelectedFillStyle
        End Get
        Set(ByVal value As FillPattern)
            m_SelectedFillStyle = value
        End Set
    End Property

    ''' <summary>
    ''' The fill colour. For hatch patterns, the fore colour
    ''' </summary>
    Public Property FillColor() As Color
        Get
            Return m_Color
        End Get
        Set(ByVal value As Color)
            m_Color = value
        End Set
    End Property

    ''' <summary>
    ''' The back colour. Only used for hatch patterns
    ''' </summary>
    Public Property BackgroundColor() As Color
        Get
            Return m_BackgroundColor
        End Get
        Set(ByVal value As Color)
            m_BackgroundColor = value
        End Set
    End Property
#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        ' Items, text style and drop-down sizing are applied only outside the designer.
        If Not System.ComponentModel.LicenseManager.UsageMode = System.ComponentModel.LicenseUsageMode.Designtime And Not DesignMode Then

            PopulateCombo()
            ' With the text editor disabled, the user can only pick from the list.
            CType(Me.Properties, RepositoryItemButtonEdit).TextEditStyle = TextEditStyles.DisableTextEditor
            ' Each drop-down row is 5 pixels taller than the editor, so a 20-pixel editor gives
            ' 25-pixel rows.
            Me.Properties.DropDownItemHeight = Me.Height + 5
            Me.Properties.DropDownRows = 3

        End If

        ' This runs even at design time, when the list may be empty.
        Me.SelectedIndex = 0

        AddHandler Me.KeyPress, AddressOf FillStyleCombo_KeyPress
        AddHandler Me.CustomDisplayText, AddressOf FillStyleCombo_CustomDisplayText
        AddHandler Me.Paint, AddressOf FillStyleCombo_Paint
        AddHandler Me.DrawItem, AddressOf FillStyleCombo_DrawItem
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        RemoveHandler Me.KeyPress, AddressOf FillStyleCombo_KeyPress
        RemoveHandler Me.CustomDisplayText, AddressOf FillStyleCombo_CustomDisplayText
        RemoveHandler Me.Paint, AddressOf FillStyleCombo_Paint

        Me.Properties.Items.Clear()
    End Sub
#End Region

#Region "Non-Event Methods"
    ''' <summary>
    ''' Items follow the enum's declaration order, and ApplyFillStyle relies on that order to choose
    ''' a brush by index.
    ''' </summary>
    Private Sub PopulateCombo()

        Properties.Items.Clear()

        For Each style As Object In [Enum].GetValues(GetType(FillPattern))
            Me.Properties.Items.Add(style)
        Next

    End Sub

    ''' <summary>
    ''' Index 0 draws solid, 1 a dark horizontal hatch and 2 a wide upward diagonal hatch. Any other
    ''' index throws ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub ApplyFillStyle(ByVal p_Control As PalComboEdit, ByVal p_ItemIndex As Integer, ByVal p_Graphics As GraphicsCache, _
                               ByVal p_ContentRect As Rectangle, ByVal p_ForDropDownImage As Boolean)

        Dim displayRect As Rectangle


        If p_ForDropDownImage Then
            ' Drop-down swatches are inset with a margin. For bounds (0, 0, 100, 20) this gives
            ' (2, 2, 95, 15), which leaves room for the border.
            displayRect = New Rectangle(p_ContentRect.Left + 2, p_ContentRect.Top + 2, p_ContentRect.Width - 5, p_ContentRect.Height - 5)
        Else
            displayRect = p_ContentRect
        End If

        Dim borderPen As Pen = New Pen(System.Drawing.Color.FromKnownColor(KnownColor.WindowText))
        Dim fillBrush As Brush

        Select Case p_ItemIndex

            Case 0
                fillBrush = New SolidBrush(m_Color)

            Case 1
                fillBrush = New HatchBrush(HatchStyle.DarkHorizontal, m_Color, m_BackgroundColor)

            Case 2
                fillBrush = New HatchBrush(HatchStyle.WideUpwardDiagonal, m_Color, m_BackgroundColor)


            Case Else
                Throw New ArgumentOutOfRangeException(p_ItemIndex.ToString)
        End Select

        p_Graphics.FillRectangle(fillBrush, displayRect)

        ' Only drop-down swatches get a border; the closed editor fills its whole content
        ' rectangle.
        If p_ForDropDownImage Then p_Graphics.DrawRectangle(borderPen, displayRect)

        ' The pen and brush are created on each call, so both are disposed here.
        borderPen.Dispose()
        fillBrush.Dispose()

    End Sub

#End Region


#Region "Event Methods"

    Private Sub FillStyleCombo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Pressing the space bar opens the list, because the editor accepts no typed text.
        If e.KeyChar = " " Then ShowPopup()
    End Sub

    Private Sub FillStyleCombo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

        If Not Me.DesignMode Then

            Dim fillCombo As PalComboEdit = sender
            Dim baseviewinfo As BaseControlViewInfo = fillCombo.GetViewInfo
            Dim paintInfo As New GraphicsInfo()
            paintInfo.AddGraphics(e.Graphics)

            ' Painting over the content rectangle after the base paint puts the selected swatch
            ' where the text would be.
            ApplyFillStyle(fillCombo, fillCombo.SelectedIndex, paintInfo.Cache, baseviewinfo.ContentRect, False)
            paintInfo.ReleaseGraphics()

        End If

    End Sub

    Private Sub FillStyleCombo_CustomDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.CustomDisplayTextEventArgs)
        ' An empty display text stops the item's enum name from being drawn under the swatch.
        e.DisplayText = String.Empty
    End Sub

    Private Sub FillStyleCombo_DrawItem(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.ListBoxDrawItemEventArgs)

        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
            ' Both gradient colours are LightGray, so the selected row gets a flat grey
            ' background.
            Using l_SelBrush As New LinearGradientBrush(e.Bounds, Color.LightGray, Color.LightGray, LinearGradientMode.Horizontal)
                e.Cache.FillRectangle(l_SelBrush, e.Bounds)
            End Using
        End If

        If e.Index <> -1 Then
            Dim img As PalComboEdit = CType(sender, PalComboEdit)
            ApplyFillStyle(img, e.Index, e.Cache, e.Bounds, True)
            ' Setting Handled stops the default text drawing of the item.
            e.Handled = True
        End If
    End Sub


#End Region


End Class

''' <summary>
''' Holds a checked flag and a DevExpress ObjectState, both set freely through their properties.
''' </summary>
Public Class ColumnStateRepository
    Public Property Checked() As Boolean

    Get
        Return _Checked
    End Get
    Set(ByVal Value As Boolean)
        _Checked = Value
    End Set

End Property
Private _Checked As Boolean

Public Property State() As DevExpress.Utils.Drawing.ObjectState
    Get
        Return _State

    End Get
    Set(ByVal Value As DevExpress.Utils.Drawing.ObjectState)
        _State = Value
    End Set
End Property
Private _State As DevExpress.Utils.Drawing.ObjectState
End Class

''' <summary>
''' Carries the column and the new checked value; Column has a private setter, so only the
''' constructor sets it.
''' </summary>
Public Class ColumnCheckedChangedEventArgs
    Inherits EventArgs

    Public Property Checked() As Boolean

    Get
        Return m_Checked
    End Get
    Set(ByVal Value As Boolean)
        m_Checked = Value
    End Set

End Property
Private m_Checked As Boolean

Public Sub New(ByVal _col As GridColumn, ByVal _checked As Boolean)

    Column = _col
    Checked = _checked

End Sub

Public Property Column() As GridColumn

    Get
        Return m_PrivateColumn
    End Get
    Private Set(ByVal Value As GridColumn)
        m_PrivateColumn = Value
    End Set

End Property
Private m_PrivateColumn As GridColumn

End Class
