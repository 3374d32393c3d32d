' Offers a drop-down list of 12 line samples. Each item is an integer index that packs a LineStyle
' and a LineWidth as style*3 + width, so widths change fastest. EncodeIndex and DecodeIndex
' convert between an index and the pair. At runtime SelectedStyle and SelectedWidth read and write
' SelectedIndex, and each setter keeps the other half of the pair. At design time, with no items,
' both properties use the backing fields, which the constructor also uses to choose the first
' selection.
Imports System.ComponentModel

Namespace Dialog
<DefaultProperty("SelectedStyle")> _
Friend Class LineStyleCombo

    Inherits System.Windows.Forms.ComboBox

#Region " Construction & Initialization "
    'Construction & Initialization

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'LineStyleCombo
        '
        Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ItemHeight = 20
        Me.ResumeLayout(False)

    End Sub
    Public Sub New()
        MyBase.New()

        If LicenseManager.UsageMode <> LicenseUsageMode.Designtime And Not Me.DesignMode Then
            Me.PopulateCombo()
            Me.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
            Me.DropDownStyle = ComboBoxStyle.DropDownList
            Me.MaxDropDownItems = 15
        End If
        ' Items are boxed Integers equal to their own position, so selecting by item value picks
        ' the same entry as selecting by index.
        Me.SelectedItem = EncodeIndex(Me.m_SelectedStyle, Me.m_SelectedWidth)
    End Sub

    Private Sub PopulateCombo()
        Dim i As Integer
        With Me.Items()
            .Clear()
            ' 12 items are 3 widths times 4 style values (0..3) under the style*3 + width
            ' encoding.
            For i = 0 To 11
                .Add(i)
            Next i
        End With
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        Me.Items.Clear()
    End Sub

#End Region
#Region " Individual State Retrievers & Setters "
    'Individual State Retrievers & Setters

    <CategoryAttribute("Appearance")> _
    <DescriptionAttribute("The currently selected line style.")> _
    Public Property SelectedStyle() As LineStyle
        Get
            ' The designer has no items, so the backing field holds the style there.
            If Me.DesignMode Then
                Return m_SelectedStyle
            Else
                ' With nothing selected the style reads as Solid.
                If Me.SelectedIndex = -1 Then
                    Return LineStyle.Solid
                End If

                Dim theLineStyle As LineStyle
                Dim theLineWidth As LineWidth
                DecodeIndex(Me.SelectedIndex, theLineStyle, theLineWidth)

                Return theLineStyle
            End If
        End Get
        Set(ByVal Value As LineStyle)
            Dim theLineStyle As LineStyle
            Dim theLineWidth As LineWidth

            If Me.DesignMode Then
                Me.m_SelectedStyle = Value
            Else
                ' Keeps the current width (Thin when nothing is selected) and swaps in the new style.
                Me.DecodeIndex(Math.Max(Me.SelectedIndex, 0), theLineStyle, theLineWidth)
                theLineStyle = Value
                Me.SelectedIndex = EncodeIndex(theLineStyle, theLineWidth)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Serialization only checks the design-time field; at runtime the style lives in
    ''' SelectedIndex.
    ''' </summary>
    Private Function ShouldSerializeSelectedStyle() As Boolean
        Return (Me.m_SelectedStyle <> LineStyle.Solid)
    End Function

    <CategoryAttribute("Appearance")> _
    <DescriptionAttribute("The currently selected line width.")> _
    Public Property SelectedWidth() As LineWidth
        Get
            If Me.DesignMode Then
                Return Me.m_SelectedWidth
            Else
                ' With nothing selected the width reads as Thin.
                If Me.SelectedIndex = -1 Then
                    Return LineWidth.Thin
                End If

                Dim theLineStyle As LineStyle
                Dim theLineWidth As LineWidth
                Me.DecodeIndex(Me.SelectedIndex, theLineStyle, theLineWidth)

                Return theLineWidth
            End If
        End Get
        Set(ByVal Value As LineWidth)
            Dim theLineStyle As LineStyle
            Dim theLineWidth As LineWidth

            If Me.DesignMode Then
                Me.m_SelectedWidth = Value
            Else
                ' Keeps the current style (style 0 when nothing is selected) and swaps in the new
                ' width.
                Me.DecodeIndex(Math.Max(Me.SelectedIndex, 0), theLineStyle, theLineWidth)
                theLineWidth = Value
                Me.SelectedIndex = EncodeIndex(theLineStyle, theLineWidth)
            End If
        End Set
    End Property

    Private Function ShouldSerializeSelectedWidth() As Boolean
        Return (Me.m_SelectedWidth <> LineWidth.Thin)
    End Function
#End Region
#Region " Privates "
    'Privates
    Private m_SelectedStyle As LineStyle = LineStyle.Solid
    Private m_SelectedWidth As LineWidth = LineWidth.Thin
#End Region
#Region " Private Helper Methods "
    ' Private Helper Methods

    Private Sub DecodeIndex(ByVal index As Integer, ByRef lStyle As LineStyle, ByRef lWidth As LineWidth)
        ' "/" is floating-point division in VB, and CByte rounds, so without Floor index 8 (8/3 ≈
        ' 2.67) would give style 3. Index 7 gives width 7 Mod 3 = 1 and style Floor(7/3) = 2.
        lWidth = CByte(index Mod 3)
        lStyle = CByte(Math.Floor(index / 3))
    End Sub

    Private Function EncodeIndex(ByVal lStyle As LineStyle, ByVal lWidth As LineWidth) As Integer
        ' Inverse of DecodeIndex: style 2 and width 1 give 2*3 + 1 = 7.
        Return CByte(lStyle) * 3 + CByte(lWidth)
    End Function
#End Region
#Region " Overridable Method Overrides "
    ' Overridable Method Overrides

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        Dim g As Graphics = e.Graphics

        'Draw the background of the control

        If (e.State And DrawItemState.Disabled) = 0 Then e.DrawBackground()

        ' If we're in the control, draw the current selection
        ' Otherwise, we're in the combo box list, so draw every choice
        If e.Index = -1 Then
            Exit Sub
        End If

        ' Decode the style from the index

        Dim theLineStyle As LineStyle
        Dim theLineWidth As LineWidth
        Dim theDrawPen As Pen
        DecodeIndex(e.Index, theLineStyle, theLineWidth)

        ' Create the appropriate pen
        theDrawPen = DrawingSupport.CreateLineStylePen(e.ForeColor, theLineStyle, theLineWidth, False)

        ' Draw the line
        g.DrawLine(theDrawPen, CInt(e.Bounds.Left + 5), CInt(0.5 * (e.Bounds.Top + e.Bounds.Bottom)), CInt(e.Bounds.Right - 5), CInt(0.5 * (e.Bounds.Top + e.Bounds.Bottom)))

        ' Release Resources
        theDrawPen.Dispose()

        ' Draw focus rectangle

        e.DrawFocusRectangle()
    End Sub
    Private Sub ColorCombo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Space opens the list for keyboard selection.
        If e.KeyChar = " " Then
            Me.DroppedDown = True
        End If
    End Sub
#End Region
End Class
End Namespace
