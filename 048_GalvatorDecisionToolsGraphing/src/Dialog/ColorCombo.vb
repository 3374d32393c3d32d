' Shows a single swatch of the chosen color instead of a real list, and opens the standard color
' dialog when clicked or when space is pressed. At runtime the drop-down is shrunk to one pixel
' and holds no items, so the click handler sets the color, not a list choice. Setting
' SelectedColor stores the value, repaints and raises SelectedColorChanged, but only when the
' value really differs. OnDrawItem reads the stored color on every paint, at alpha 195 when
' SemitransparentDisplay is on.
Imports System.ComponentModel
Imports Galvator.DecisionTools.Core

Namespace Dialog
<DefaultProperty("SelectedColor")> _
Friend Class ColorCombo

    Inherits System.Windows.Forms.ComboBox

#Region " Internal Events & Event Handlers "

    ' Event Handlers

    Public Event SelectedColorChanged(ByVal sender As Object, ByVal e As EventArgs)

#End Region
#Region " Construction & Initialization "
    ' Construction & Initialization

    Public Sub New()
        MyBase.New()

        ' Runtime-only setup. DesignMode is not yet reliable while a constructor runs, so
        ' LicenseManager.UsageMode is checked too; in the designer the control keeps plain combo
        ' behaviour.
        If LicenseManager.UsageMode <> LicenseUsageMode.Designtime And Not Me.DesignMode Then
            ' A one-pixel, one-item drop-down with no items hides the list, so the control acts
            ' like a button that opens the dialog in OnClick.
            Me.DropDownHeight = 1
            Me.DropDownWidth = 1
            ' Owner drawing lets OnDrawItem paint the swatch, and DropDownList stops the user
            ' typing text.
            Me.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
            Me.DropDownStyle = ComboBoxStyle.DropDownList
            Me.MaxDropDownItems = 1
        End If
    End Sub


    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

#End Region
#Region " Public Interface "
    'Public interface

    <DescriptionAttribute("The selected color of the combo.")> _
    <CategoryAttribute("Appearance")> _
    Public Property SelectedColor() As System.Drawing.Color
        Get
            Return Me.m_SelectedColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Color equality compares the known-color name as well as the ARGB value, so Color.Red
            ' and FromArgb with the same value count as different and still raise the event.
            If Not Object.Equals(Me.m_SelectedColor, Value) Then
                Me.m_SelectedColor = Value
                Me.UpdateControl()

                ' Raise event
                RaiseEvent SelectedColorChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' The designer writes SelectedColor only when it differs from the Black default of the field.
    ''' </summary>
    Private Function ShouldSerializeSelectedColor() As Boolean
        Return Not Me.m_SelectedColor.Equals(System.Drawing.Color.Black)
    End Function

    <DescriptionAttribute("Controls whether the selected color is displayed with a semi-transparent shade")> _
    <CategoryAttribute("Appearance")> _
    <DefaultValue(False)> _
    Public Property SemitransparentDisplay() As Boolean
        Get
            Return Me.m_SemitransparentDisplay
        End Get
        Set(ByVal Value As Boolean)
            If Value <> Me.m_SemitransparentDisplay Then
                Me.m_SemitransparentDisplay = Value
                Me.UpdateControl()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only True gets serialized, matching DefaultValue(False).
    ''' </summary>
    Private Function ShouldSerializeSemitransparentDisplay() As Boolean
        Return Me.m_SemitransparentDisplay
    End Function
#End Region
#Region " Private Privates "
    ' Private privates

    Private m_SelectedColor As System.Drawing.Color = System.Drawing.Color.Black
    Private m_SemitransparentDisplay As Boolean = False

#End Region
#Region " Private Helper Methods "
    ' Private helper methods

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        Dim theColorDialog As ColorDialog
        Dim sdc(15) As Integer

        Me.DroppedDown = False

        ' The highlight marks the control as active while the modal dialog is open; it is reset to
        ' Window afterwards, on OK or cancel alike.
        Me.BackColor = SystemColors.Highlight

        theColorDialog = New System.Windows.Forms.ColorDialog
        With theColorDialog
            ' Initialize the common color dialog

            .AllowFullOpen = False
            .FullOpen = False
            .SolidColorOnly = True

            ' Set the custom palette

            Dim i As Integer
            ' Fills all 16 custom slots with the standard palette, converted by ColorUtil into the
            ' integer color form that CustomColors takes.
            For i = 0 To 15
                sdc(i) = ColorUtil.ColorToCOMRGBInteger(ColorUtil.StandardColor(i))
            Next
            .CustomColors = sdc
        End With

        ' Display the dialog
        If theColorDialog.ShowDialog() = DialogResult.OK Then
            ' The property setter already repaints and raises the event when the color changed;
            ' UpdateControl repaints once more either way.
            Me.SelectedColor = theColorDialog.Color
            Me.UpdateControl()
        End If

        Me.BackColor = SystemColors.Window()
        If (theColorDialog IsNot Nothing) Then
            theColorDialog.Dispose()
            theColorDialog = Nothing
        End If
    End Sub

    ' Private helper methods

    Private Sub UpdateControl()
        'Redraw the control
        Me.Refresh()
    End Sub
#End Region
#Region " Overridable Method Overrides "
    ' Overridable Method Overrides

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        Dim g As Graphics = e.Graphics

        ' Draw the background of the control

        If (e.State And DrawItemState.Disabled) = 0 Then e.DrawBackground()

        ' Determine the color to use

        Dim usedcolor As System.Drawing.Color
        ' Alpha 195 of 255, about 76% opacity, lets the background show faintly through the
        ' swatch.
        If Me.m_SemitransparentDisplay Then
            ' Use a semi-transparent version of the usercolor
            usedcolor = System.Drawing.Color.FromArgb(195, Me.m_SelectedColor)
        Else
            ' Use usercolor
            usedcolor = Me.m_SelectedColor
        End If

        ' Draw the selected color

        Dim b As Brush = New SolidBrush(usedcolor)
        ' The swatch covers the whole item bounds, so the background drawn above shows only
        ' through a semi-transparent color.
        g.FillRectangle(b, e.Bounds)
        b.Dispose()

        ' Draw focus rectangle

        e.DrawFocusRectangle()
    End Sub


    Private Sub ColorCombo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Space behaves like a mouse click; KeyPressEventArgs is passed as the EventArgs that
        ' OnClick takes.
        If e.KeyChar = " " Then
            Me.OnClick(e)
        End If
    End Sub
#End Region
End Class
End Namespace
