' Provides a combo box whose entries are the PointStyle values other than None, shown as drawn
' symbols instead of text. The constructor fills the list at runtime only, and SelectedStyle
' converts between the enum and the selected item, falling back to a backing field in design mode.
' The Paint handler draws the chosen symbol in the edit area and the DrawItem handler draws each
' dropdown entry, both through ApplyFillStyle. CustomDisplayText blanks the text so the painted
' symbol is all that shows.
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports Galvator.DT.CoreUI

Namespace Dialog
	<DefaultProperty("SelectedStyle")> Friend Class PointStyleCombo
		Inherits PalComboEdit

		''' <summary>
		''' Used only in design mode, where the item list is empty; at runtime SelectedStyle reads
		''' and writes the combo's selected item instead.
		''' </summary>
		Private m_SelectedStyle As PointStyle

		Public Sub New()
			MyBase.New()
			m_SelectedStyle = PointStyle.None

			' Items are added only outside design time, so the designer never sees a populated
			' list.
			If LicenseManager.UsageMode <> LicenseUsageMode.Designtime And Me.DesignMode = False Then
				'Populate the combo
				PopulateCombo()

				'Make it non-editable
				Me.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor

				'Pop up down far enough to see all items at once
				Me.Properties.DropDownRows = 15
			End If

			Me.SelectedIndex = 0
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			MyBase.Dispose(disposing)

			'Force the collections to clear themselves -- I'm not sure how much this really does, but it can't hurt.
			Me.Properties.Items.Clear()
		End Sub

		''' <summary>
		''' The currently selected point style.
		''' </summary>
		<Category("Appearance"), _
		Description("The currently selected point style.")> _
		Public Property SelectedStyle() As PointStyle
			Get
				If Me.DesignMode Then
					Return m_SelectedStyle
				End If

				' An index of -1 means nothing is selected, reported as None because None is never
				' added as an item.
				If MyBase.SelectedIndex = -1 Then
					Return PointStyle.None
				Else
					Return DirectCast(MyBase.SelectedItem, PointStyle)
				End If
			End Get
			Set(ByVal value As PointStyle)
				If Me.DesignMode Then
					m_SelectedStyle = value
				Else
					MyBase.SelectedItem = value
				End If
			End Set
		End Property

		''' <summary>
		''' Draws a fill style onto the control
		''' </summary>
		''' <param name="p_Control">control</param>
		''' <param name="p_ItemIndex">index into combobox</param>
		''' <param name="p_Graphics">graphics engine for GDI calls</param>
		''' <param name="p_ContentRect">rectange to draw</param>
		''' <remarks></remarks>
		Private Sub ApplyFillStyle(ByVal p_Control As PalComboEdit, ByVal p_ItemIndex As Integer, ByVal p_Graphics As GraphicsCache, ByVal p_ContentRect As Rectangle)
			' Fill and both pen arguments are black, and the item at the given index is cast back
			' to PointStyle to pick the symbol.
			Using bg As Brush = New SolidBrush(Color.Black), myBorderPen As Pen = New Pen(Color.Black)
				DrawingSupport.DrawSymbol(p_Graphics.Graphics, _
				CType(Me.Properties.Items(p_ItemIndex), PointStyle), _
				5, _
				p_ContentRect, bg, myBorderPen, myBorderPen)
			End Using
		End Sub

		Private Sub PopulateCombo()
			Dim my_Enum As PointStyle() = DirectCast([Enum].GetValues(GetType(PointStyle)), PointStyle())
			Dim myItems As DevExpress.XtraEditors.Controls.ComboBoxItemCollection = Me.Properties.Items
			myItems.Clear()

			For Each p As PointStyle In my_Enum
				' None is left out so it can stand for "no selection" in SelectedStyle.
				If p <> PointStyle.None Then
					myItems.Add(p)
				End If
			Next

			myItems = Nothing
		End Sub

		''' <summary>
		''' Follows the WinForms ShouldSerialize naming rule, so the designer writes SelectedStyle
		''' to code only when it differs from None.
		''' </summary>
		Private Function ShouldSerializeSelectedStyle() As Boolean
			Return m_SelectedStyle <> PointStyle.None
		End Function

#Region " Event Handlers "
		Private Sub PointStyleCombo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
			If e.KeyChar = " " Then
				MyBase.ShowPopup()
			End If
		End Sub

		''' <summary>
		''' Blanking the text leaves room for the symbol drawn by the Paint handler.
		''' </summary>
		Private Sub PointStyleCombo_CustomDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.CustomDisplayTextEventArgs) Handles MyBase.CustomDisplayText
			'don't draw the text
			e.DisplayText = String.Empty
		End Sub

		Private Sub PointStyleCombo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
			If Me.IsDesignMode Then
				Exit Sub
			End If

			Dim myControl As PalComboEdit = CType(sender, PalComboEdit)
			Dim myViewInfo As BaseControlViewInfo = DirectCast(myControl.GetViewInfo, BaseControlViewInfo)

			'EDIT - here is the right GraphicsInfo init procedure
			Dim myGraphicsInfo As New GraphicsInfo
			myGraphicsInfo.AddGraphics(e.Graphics)

			' Draws into the view info's content rectangle, and only when an item is selected.
			If myControl.SelectedIndex <> -1 Then
				ApplyFillStyle(myControl, myControl.SelectedIndex, myGraphicsInfo.Cache, myViewInfo.ContentRect)
			End If

			myGraphicsInfo.ReleaseGraphics()
		End Sub

		Protected Sub PointStyleCombo_DrawItem(ByVal sender As Object, ByVal e As ListBoxDrawItemEventArgs) Handles MyBase.DrawItem
			Dim myControl As PalComboEdit
			' A selected entry first gets a light gray background so the symbol drawn next sits on
			' top of it.
			If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
				Using selBrush As Brush = New LinearGradientBrush(e.Bounds, Color.LightGray, Color.LightGray, LinearGradientMode.Horizontal)
					e.Cache.FillRectangle(selBrush, e.Bounds)
				End Using
			End If

			If e.Index <> -1 Then
				myControl = DirectCast(sender, PalComboEdit)
				ApplyFillStyle(myControl, e.Index, e.Cache, e.Bounds)
				' Marking the event handled keeps the default item text from being drawn over the
				' symbol.
				e.Handled = True
			End If
		End Sub
#End Region

	End Class 'PointStyleCombo
End Namespace
