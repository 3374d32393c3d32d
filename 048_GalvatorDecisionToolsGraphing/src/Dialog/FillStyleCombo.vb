' Offers a drop-down list of fill styles, each item drawn as a preview rectangle in CurveColor,
' FadeColor and BackgroundColor. Items are stored as the strings "Gradient" and "Solid" followed
' by boxed HatchStyle values. DecodeItem turns an item back into a FillStyle and HatchStyle pair;
' OnDrawItem and GetState both rely on it, and SetState does the reverse by selecting the matching
' item. The three color properties are read only while drawing, and setting them does not repaint
' the control.
Imports System.ComponentModel
Imports Galvator.DecisionTools.Core

Namespace Dialog
<DefaultProperty("SelectedStyle")> _
Friend Class FillStyleCombo

    Inherits System.Windows.Forms.ComboBox

#Region " Construction & Initialization "
    'Construction & Initialization

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'FillStyleCombo
        '
        Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ItemHeight = 20
        Me.ResumeLayout(False)

    End Sub

    Public Sub New()
        MyBase.New()

        ' The list is filled only at runtime, so at design time it stays empty.
        If LicenseManager.UsageMode <> LicenseUsageMode.Designtime And Not Me.DesignMode Then
            Me.PopulateCombo()
            Me.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
            Me.DropDownStyle = ComboBoxStyle.DropDownList
            Me.MaxDropDownItems = 15
        End If
        Me.SelectedItem = 0
    End Sub

    ' Private helper methods

    Private Sub PopulateCombo()
        Dim HatchStyleArray() As System.Drawing.Drawing2D.HatchStyle
        Dim HatchStyleItem As System.Drawing.Drawing2D.HatchStyle

        ' Item order is "Gradient", "Solid", then the hatch styles in the order Enum.GetValues
        ' returns them.
        With Me.Items()
            .Clear()

            'Add SolidColor
            .Add("Gradient")
            .Add("Solid")

            'Add Hatched Styles
            HatchStyleArray = System.Enum.GetValues(GetType(Drawing2D.HatchStyle))
            Dim i As Integer
            For i = 0 To HatchStyleArray.Length - 1
                HatchStyleItem = HatchStyleArray(i)
                ' The empty Then branch skips Cross and Horizontal; every other enum value becomes
                ' an item.
                If HatchStyleItem = Drawing2D.HatchStyle.Cross Or HatchStyleItem = Drawing2D.HatchStyle.Horizontal Then
                Else
                    .Add(CObj(HatchStyleItem))
                End If
            Next
        End With
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        Me.Items.Clear()
    End Sub

#End Region
#Region " Individual State Retrievers & Setters "
    'Individual State Retrievers & Setters

    <DefaultValue(GetType(ColorUtil), "Blue")> _
    Public Property CurveColor() As System.Drawing.Color
        Get
            Return Me.m_CurveColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.m_CurveColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Each ShouldSerialize/Reset pair lets the designer omit the property when it holds the
    ''' field's initial color and restore that color on reset: Blue here, Black for FadeColor and
    ''' Snow for BackgroundColor.
    ''' </summary>
    Private Function ShouldSerializeCurveColor() As Boolean
        Return Not Me.CurveColor.Equals(System.Drawing.Color.Blue)
    End Function
    Private Sub ResetCurveColor()
        Me.CurveColor = System.Drawing.Color.Blue
    End Sub

    Public Property FadeColor() As System.Drawing.Color
        Get
            Return Me.m_FadeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.m_FadeColor = Value
        End Set
    End Property
    Private Function ShouldSerializeFadeColor() As Boolean
        Return Not Me.FadeColor.Equals(System.Drawing.Color.Black)
    End Function
    Private Sub ResetFadeColor()
        Me.FadeColor = System.Drawing.Color.Black
    End Sub

    Public Property BackgroundColor() As System.Drawing.Color
        Get
            Return Me.m_BackgroundColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.m_BackgroundColor = Value
        End Set
    End Property
    Private Function ShouldSerializeBackgroundColor() As Boolean
        Return Not Me.BackgroundColor.Equals(System.Drawing.Color.Snow)
    End Function
    Private Sub ResetBackgroundColor()
        Me.BackgroundColor = System.Drawing.Color.Snow
    End Sub

    ''' <summary>
    ''' Inverse of GetState. Solid and gradient select their string items, and a hatched fill
    ''' selects the boxed HatchStyle item equal to p_HatchStyle. Any other FillStyle throws
    ''' EnumerationException.
    ''' </summary>
    Public Sub SetState(ByVal p_FillStyle As FillStyle, ByVal p_HatchStyle As System.Drawing.Drawing2D.HatchStyle)
        Select Case p_FillStyle
            Case FillStyle.SolidColor
                Me.SelectedItem = "Solid"
            Case FillStyle.GradientColor
                Me.SelectedItem = "Gradient"
            Case FillStyle.Hatched
                Me.SelectedItem = p_HatchStyle
            Case Else
                Throw New EnumerationException(p_FillStyle)
        End Select
    End Sub

    ''' <summary>
    ''' Reads the selection back through DecodeItem and returns it through the ByRef arguments.
    ''' </summary>
    Public Sub GetState(ByRef p_FillStyle As FillStyle, ByRef p_HatchStyle As System.Drawing.Drawing2D.HatchStyle)
        Me.DecodeItem(Me.SelectedItem, p_FillStyle, p_HatchStyle)
    End Sub
#End Region
#Region " Private Helper Functions "
    ' Private Helper Functions

    Private Sub DecodeItem(ByVal theItem As Object, ByRef fStyle As FillStyle, ByRef hStyle As System.Drawing.Drawing2D.HatchStyle)
        ' Items are told apart by their text, and a hatch value's name never equals "Solid" or
        ' "Gradient". For the two plain styles hStyle is still given BackwardDiagonal, so both
        ' outputs are always set.
        Select Case theItem.ToString
            Case "Solid"
                fStyle = FillStyle.SolidColor
                hStyle = System.Drawing.Drawing2D.HatchStyle.BackwardDiagonal

            Case "Gradient"
                fStyle = FillStyle.GradientColor
                hStyle = System.Drawing.Drawing2D.HatchStyle.BackwardDiagonal

            ' Any other item is treated as a boxed HatchStyle and unboxed directly.
            Case Else
                fStyle = FillStyle.Hatched
                hStyle = CType(theItem, Drawing2D.HatchStyle)

        End Select
    End Sub
#End Region
#Region " Overridable Method Overrides "
    ' Overridable Method Overrides

    Private m_CurveColor As System.Drawing.Color = System.Drawing.Color.Blue
    Private m_FadeColor As System.Drawing.Color = System.Drawing.Color.Black
    Private m_BackgroundColor As System.Drawing.Color = System.Drawing.Color.Snow

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        Dim g As Graphics = e.Graphics

        'Draw the background of the control

        If (e.State And DrawItemState.Disabled) = 0 Then e.DrawBackground()
        e.DrawFocusRectangle()

        'Local variable declaration
        '---------------------------------
        Dim theFillStyle As FillStyle
        Dim theHatchStyle As Drawing2D.HatchStyle
        Dim theDrawBrush As Brush
        Dim theRect As Rectangle
        Dim theOutlinePen As Pen

        ' If we're in the control, draw the current selection
        ' Otherwise, we're in the combo box list, so draw every choice
        If e.Index = -1 Then
            Exit Sub
        End If

        ' Decode the style from the textstring
        Me.DecodeItem(Me.Items(e.Index), theFillStyle, theHatchStyle)

        theRect = e.Bounds
        ' The rectangle is inset 2 pixels left and top and shrunk by 5, because DrawRectangle
        ' draws its outline one pixel past width and height. Bounds (0,0,100,20) give (2,2,95,15),
        ' whose outline spans x 2..97 and leaves 2 pixels on each side.
        theRect = New Rectangle(theRect.Left + 2, e.Bounds.Top + 2, e.Bounds.Width - 5, e.Bounds.Height - 5)
        theOutlinePen = New Pen(Color.FromKnownColor(KnownColor.WindowText))

        ' Create the appropriate brush
        Select Case theFillStyle
            Case FillStyle.SolidColor
                theDrawBrush = New SolidBrush(Me.m_CurveColor)
            Case FillStyle.GradientColor
                ' The gradient brush is built on the same rectangle, so the fade spans exactly the
                ' preview area.
                theDrawBrush = DrawingSupport.CreateGradientBrush(theRect, 3, m_CurveColor, m_FadeColor)
            Case FillStyle.Hatched
                ' Hatch lines are drawn in CurveColor over BackgroundColor; FadeColor is used only
                ' by the gradient.
                theDrawBrush = New System.Drawing.Drawing2D.HatchBrush(theHatchStyle, m_CurveColor, m_BackgroundColor)
            Case Else
                Throw New EnumerationException(theFillStyle)
        End Select

        'Draw
        g.FillRectangle(theDrawBrush, theRect)
        g.DrawRectangle(theOutlinePen, theRect)
        theOutlinePen.Dispose()

        'Dispose of GDI resources
        theDrawBrush.Dispose()

        ' Draw focus rectangle

        e.DrawFocusRectangle()
    End Sub

    Private Sub ColorCombo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Space opens the list, so the choice can be made from the keyboard.
        If e.KeyChar = " " Then
            Me.DroppedDown = True
        End If
    End Sub
#End Region
End Class
End Namespace
