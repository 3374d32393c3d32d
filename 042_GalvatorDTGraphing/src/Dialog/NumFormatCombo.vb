Option Explicit On

Imports System
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports Galvator.DT.CoreUI

Namespace Dialog
	''' <summary>
	''' Number formatting combobox.
	''' </summary>
	''' <remarks></remarks>
	<ToolboxItem(True)> _
	Friend Class NumFormatCombo
		Inherits PopupContainerEdit

		Public Sub New()
			MyBase.New()

			If Me.DesignMode = False Then
			End If
		End Sub

		''' <summary>
		''' With no graph, the display text falls back to the fixed English strings below.
		''' </summary>
		Public Sub SetGraphContext(ByVal p_Graph As Graph)
			m_Graph = p_Graph
		End Sub

		''' <summary>
		''' The currently selected formatting string.
		''' </summary>
		''' <remarks></remarks>
		Public Property FormattingString() As String
			Get
				Return m_FormattingString
			End Get
			Set(ByVal value As String)
				m_FormattingString = Trim(value)
			End Set
		End Property

		''' <summary>
		''' Currency format allowed for currency when applicable formats.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property AllowCurrencyWhenApplicable() As Boolean
			Get
				Return m_AllowCurrencyWhenApplicable
			End Get
			Set(ByVal value As Boolean)
				m_AllowCurrencyWhenApplicable = value
			End Set
		End Property

		''' <summary>
		''' Only changes the text shown for CurrencyWhenApplicable, and only when a graph is set.
		''' </summary>
		Public Property CurrentExcelCellHasExcelNumberFormat() As Boolean
			Get
				Return m_CurrentExcelCellHasExcelNumberFormat
			End Get
			Set(ByVal value As Boolean)
				m_CurrentExcelCellHasExcelNumberFormat = value
			End Set
		End Property


		''' <summary>
		''' Are currency styles allowed at all?
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property CurrencyFormatAllowed() As Boolean
			Get
				Return m_CurrencyFormatAllowed
			End Get
			Set(ByVal value As Boolean)
				m_CurrencyFormatAllowed = value
			End Set
		End Property

		Public Overrides Sub ShowPopup()
			' Create a PopupContainerControl and place 
			' the NumFormatDialog control within it.
			m_PopupControl = New NumFormatDialog(m_Graph)
			' The container is added to Parent's controls, so the editor must already be on a
			' parent.
			m_PopupContainer = New PopupContainerControl
			m_PopupContainer.Controls.Add(m_PopupControl)

			' Place the PopupContainerControl on a parent
			' container's Controls collection.
			Me.Parent.Controls.Add(m_PopupContainer)

			' Specify how the PopupContainerControl
			' should be sized.
			Properties.PopupControl = m_PopupContainer

			' Specify other Properties (optional)
			Properties.PopupSizeable = False
			Properties.ShowPopupCloseButton = False
			Properties.ShowPopupShadow = True

			' Specify the popup's dimensions
			MyBase.Properties.PopupFormSize = New System.Drawing.Size(m_PopupControl.Width, m_PopupControl.Height)
			' The minimum width is the editor's own width, so the popup is never narrower than the
			' box.
			MyBase.Properties.PopupFormMinSize = New System.Drawing.Size(Width, m_PopupControl.Height)

			Dim myStyle As NumberFormatStyle
			Dim myNumDecimalPlaces As Integer

			NumberFormat.ParseNumberFormat(m_FormattingString, myStyle, myNumDecimalPlaces)
			' A General format with 0 places opens the dialog preset to 2. A Fixed format with 0
			' places keeps 0.
			If myStyle = NumberFormatStyle.General AndAlso myNumDecimalPlaces = 0 Then
				myNumDecimalPlaces = 2
			End If

			With m_PopupControl
				.NumFormatStyle = myStyle
				.NumDecimalPlaces = myNumDecimalPlaces
				.CurrencyFormatAllowed = m_CurrencyFormatAllowed
				.AllowCurrencyWhenApplicable = m_AllowCurrencyWhenApplicable
			End With

			Dim myForm As Form
			myForm = Me.FindForm

			If Not myForm Is Nothing Then
				' Masks the form while the popup is open; ClosePopup hides it again.
				If GetType(GalvatorForm).IsInstanceOfType(myForm) Then
					DirectCast(myForm, GalvatorForm).DisplayPopupMask(Sub()
																		End Sub)
				End If
			End If

			MyBase.DoShowPopup()
		End Sub

		Protected Overrides Sub ClosePopup(ByVal closeMode As PopupCloseMode)
			' A call that arrives while a close is still running does nothing. Finally resets the
			' flag so later closes work even after an exception.
			Static s_alreadyExecuting As Boolean = False

			If s_alreadyExecuting = False Then
				s_alreadyExecuting = True

				Try
					If MyBase.IsPopupOpen = False Then
						Exit Sub
					End If

					' Only a non-Cancel close stores the dialog's string; Cancel leaves
					' FormattingString as it was.
					If closeMode <> PopupCloseMode.Cancel Then
						' Invalid input leaves the popup open: the mask stays up and nothing is
						' disposed.
						If m_PopupControl.ValidatePopup = False Then
							Exit Sub
						End If

						Me.FormattingString = m_PopupControl.GetFormattingString
					End If

					'Mask off for a processing screen
					Dim myForm As Form = Me.FindForm
					If Not myForm Is Nothing Then
						If GetType(GalvatorForm).IsInstanceOfType(myForm) Then
							CType(myForm, GalvatorForm).HidePopupMask()
						End If
					End If

					' Close the popup either accepting or undoing changes.
					MyBase.DoClosePopup(closeMode)

					' Remove the PopupContainerControl and the embedded 
					' NumFormatDialog control from the controls collection.

					Me.Parent.Controls.Remove(m_PopupContainer)

					' Fields are cleared so the next ShowPopup builds a fresh dialog and
					' container.
					m_PopupControl.Dispose()
					m_PopupControl = Nothing

					m_PopupContainer.Dispose()
					m_PopupContainer = Nothing
				Finally
					s_alreadyExecuting = False
				End Try
			End If
		End Sub

#Region " Event Handlers "
		Private Sub NumFormatCombo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
			If e.KeyChar = " " Then
				Me.ShowPopup()
			End If
		End Sub

		Private Sub NumFormatCombo_QueryDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.QueryDisplayTextEventArgs) Handles MyBase.QueryDisplayText
			Dim myStyle As NumberFormatStyle
			Dim myNumDecimalPlaces As Integer

			NumberFormat.ParseNumberFormat(m_FormattingString, myStyle, myNumDecimalPlaces)

			Dim mySelectedItem As String

			' Without a graph, CurrencyWhenApplicable always reads as Currency. For example, Fixed
			' with 2 places reads "Fixed (2 Decimal Places)".
			If m_Graph Is Nothing Then
				Select Case myStyle
					Case NumberFormatStyle.General
						mySelectedItem = "General"

					Case NumberFormatStyle.Fixed
						mySelectedItem = "Fixed (" & myNumDecimalPlaces & " Decimal Places)"

					Case NumberFormatStyle.CurrencyWhenApplicable
						mySelectedItem = "Currency (" & myNumDecimalPlaces & " Decimal Places)"

					Case NumberFormatStyle.CurrencyAlways
						mySelectedItem = "Currency (" & myNumDecimalPlaces & " Decimal Places)"

					' A style not listed shows "?".
					Case Else
						mySelectedItem = "?"
				End Select
			Else
				Select Case myStyle
					Case NumberFormatStyle.General
						mySelectedItem = m_Graph.GetString("NumFormatCombo_DisplayText_General")

					Case NumberFormatStyle.Fixed
						mySelectedItem = m_Graph.GetString("NumFormatCombo_DisplayText_Fixed", myNumDecimalPlaces)

					Case NumberFormatStyle.CurrencyWhenApplicable
						If m_CurrentExcelCellHasExcelNumberFormat = True Then
							'Most Excel cells have a "special" number format containing $, etc.
							mySelectedItem = m_Graph.GetString("NumFormatCombo_DisplayText_Currency", myNumDecimalPlaces)
						Else
							'Some cells (especially GALVATOR results cells) have a plain number format specified within
							'cell border rules.  In this case, we'll treat it just like a "fixed" cell and not throw currency signs into the mix.
							mySelectedItem = m_Graph.GetString("NumFormatCombo_DisplayText_Fixed", myNumDecimalPlaces)
						End If

					Case NumberFormatStyle.CurrencyAlways
						mySelectedItem = m_Graph.GetString("NumFormatCombo_DisplayText_Currency", myNumDecimalPlaces)

					Case Else
						mySelectedItem = "?"
				End Select
			End If

			e.DisplayText = mySelectedItem
		End Sub
#End Region

#Region " Member Variables "
		Private m_FormattingString As String
		Private m_CurrencyFormatAllowed As Boolean
		Private m_AllowCurrencyWhenApplicable As Boolean
		Private m_CurrentExcelCellHasExcelNumberFormat As Boolean
		Private m_Graph As Graph
		Private m_PopupContainer As PopupContainerControl
		Private m_PopupControl As NumFormatDialog
#End Region

	End Class 'NumFormatCombo
End Namespace
