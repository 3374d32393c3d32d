' Hosts a distribution selector in a modal dialog and hands back either the chosen function name
' or the marker text "Excel". Display builds the dialog, seeds the selector with the caller's
' current value and copies the result back only when the dialog closes with OK. Selector events
' and the favorites button all lead into UpdateDialog, which enables OK and shows the favorites
' button when the selector allows it. There are three ways of closing with OK: a choice made in
' the selector, the OK button and the Excel cell button. They differ only in
' m_ExcelCellSelectionRequested, which decides what SelectedFunction returns.
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI

''' <summary>
''' Enables programmatic selection of Risk profile functions, typically by a user selection on a control panel of some sort.<p/>
''' To programmatically display the form use the Display static method as follows:<code>
''' Dim newFunc as string = Me.FunctionManagerTextBox.text  ' value to be passed in to DE, returned<br/>
''' Dim success = SelectFunctionDialog.Display(m_context, Pal.RiskUI.ProfilePanel, newFunc)<br/>
''' If success Then Me.FunctionManagerTextBox.Text = newFunc<br/>
''' </code>
''' </summary>
Partial Public Class SelectFunctionDialog : Inherits GalvatorDialog


    ''' <summary>
    '''     Displays the form Modally to the specified parent, using the current <see cref="SelectFunctionDialog"/> Information.
    '''		Returns the distribution in p_SelectedFunction.
    ''' </summary>
    Public Shared Function Display(p_Context As RiskContext, p_Parent As Form, ByRef p_SelectedFunction As String,
                                   Optional p_Prompt As String = Nothing, Optional p_AllowExcelSelection As Boolean = False, Optional p_DisplayMode As PalDistributionSelector.DisplayMode = PalDistributionSelector.DisplayMode.UnivariateDistributions) As Boolean
		Using dlg As New SelectFunctionDialog(p_Context, p_AllowExcelSelection, p_DisplayMode)
			' The caller's prompt is applied after the constructor has set the localized default,
			' so it replaces that default.
			If (p_Prompt IsNot Nothing) Then
				dlg.SelectorControl.Prompt = p_Prompt
			End If
			dlg.SelectedFunction = p_SelectedFunction
			' Any result other than OK leaves p_SelectedFunction as it was passed in and returns
			' False; the Using block disposes the dialog on both paths.
			If (p_Context.DisplayModalDialog(dlg,p_Parent) = DialogResult.OK) Then
				p_SelectedFunction = dlg.SelectedFunction
				Return True
			End If
		End Using
		Return False
	End Function

	''' <summary>Creates the form dialog.</summary>
	''' <param name="p_Context">Pal.RiskUI context</param>
	Public Sub New(p_Context As RiskContext, p_AllowExcelSelection As Boolean, p_DisplayMode As PalDistributionSelector.DisplayMode)
		MyBase.New(p_Context)
		m_Context = p_Context
		m_DisplayMode = p_DisplayMode
		' Only UnivariateDistributions counts as distribution mode; every other mode gets the time
		' series prompt and the time series OK button text.
		Dim distributionMode As Boolean = m_DisplayMode = PalDistributionSelector.DisplayMode.UnivariateDistributions
		InitializeComponent()
		Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
		PalDistSelector.Prompt = Localizer.MiscText(If(distributionMode, "Prompt_ChooseDistribution", "Prompt_ChooseTimeSeriesModel"), Nothing, Nothing, Nothing)
		PalDistSelector.Initialize(p_Context, p_DisplayMode)
		ApplySVGButtonImage(DXButtonExcelCell.ImageOptions, SVGButtonImage.SelectCell, 16)
		Localizer.SetControlTooltip(DXButtonExcelCell, Nothing, Nothing, Nothing, Nothing)
        ' Without Excel selection, the cell button and its separator stay hidden, so
        ' SelectedFunction cannot return "Excel".
        DXButtonExcelCell.Visible = p_AllowExcelSelection
		DXPanelSeparator1.Visible = p_AllowExcelSelection
		Localizer.SetAlternateButtonOKText(If(distributionMode, "Distribution", "TimeSeriesModel"), Nothing, Nothing, Nothing)
    End Sub

    Public ReadOnly Property SelectorControl As PalDistributionSelector
        Get
            Return Me.PalDistSelector
        End Get
    End Property

    Private Sub UpdateDialog()
		' OK stays disabled while the selector has no distribution.
		OKButtonEnabled = (PalDistSelector.SelectedDistribution IsNot Nothing)
        Dim action As IPalDistributionSelector.FavoritesAction = PalDistSelector.CurrentFavoritesAction
        ' Narrowing the enum to Boolean makes any nonzero action show the button, while the zero
        ' value hides it.
        Dim isVisible As Boolean = action
        DXButtonFavorites.Visible = isVisible
        ' The action is kept in Tag so that the click handler performs exactly the action the
        ' label shows.
        DXButtonFavorites.Tag = action
        If (isVisible) Then
	        Localizer.SetControlText(DXButtonFavorites, If(action = IPalDistributionSelector.FavoritesAction.Remove, "Remove", "Add"), Nothing, Nothing, Nothing, Nothing)
        End If
    End Sub

    Private Sub PalDistSelector_SelectedDistributionChanged(p_FunctionName As String) Handles PalDistSelector.SelectedDistributionChanged
        UpdateDialog()
    End Sub

    Private Sub PalDistSelector_SelectedCategoryChanged(ByVal p_Category As RiskFunctions.Category) Handles PalDistSelector.SelectedCategoryChanged
        UpdateDialog()
    End Sub


	Private Sub PalDistSelector_DistributionChoiceMade(p_FunctionName As String) Handles PalDistSelector.DistributionChoiceMade
		' Clearing the flag makes SelectedFunction return the selector's choice; setting
		' DialogResult closes the modal dialog.
		m_ExcelCellSelectionRequested = False
		Me.DialogResult = DialogResult.OK
	End Sub

	Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
		Select Case m_DisplayMode
			Case PalDistributionSelector.DisplayMode.UnivariateDistributions
		        m_Context.DisplayHelp(HelpContext.SelectDistributionWindow)
			Case PalDistributionSelector.DisplayMode.TimeSeries
		        m_Context.DisplayHelp(HelpContext.TimeSeriesSelectModel)
			Case Else
				' Any display mode without a help topic fails here.
				Throw New ArgumentOutOfRangeException("DisplayMode")
		End Select
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        m_ExcelCellSelectionRequested = False
        Me.DialogResult = DialogResult.OK
    End Sub


    Private Sub DXButtonExcelCell_Click(sender As Object, e As EventArgs) Handles DXButtonExcelCell.Click
        ' From now on, SelectedFunction returns "Excel" instead of the selector's value.
        m_ExcelCellSelectionRequested = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub DXButtonFavorites_Click(sender As Object, e As EventArgs) Handles DXButtonFavorites.Click
        Dim action As IPalDistributionSelector.FavoritesAction = CType(DXButtonFavorites.Tag, IPalDistributionSelector.FavoritesAction)
        PalDistSelector.PeformFavoritesAction(action)
        ' Refreshing afterwards keeps the label, visibility and Tag in step with the selector's
        ' new favorites action.
        UpdateDialog()
    End Sub

    ''' <summary>Set or return the selected function.</summary>
    ''' <returns>The selected function from the dialog</returns>
	Public Property SelectedFunction() As String
		Get
			If (m_ExcelCellSelectionRequested) Then
                Return ("Excel")
			Else
				Return (PalDistSelector.SelectedDistribution)
			End If
        End Get
		Set(p_SelectedFunction As String)
			' Setting only seeds the selector; the getter still returns "Excel" once the cell
			' button has been used.
			PalDistSelector.SelectedDistribution = p_SelectedFunction
        End Set
    End Property

    Private m_Context As RiskContext
    Private m_DisplayMode As PalDistributionSelector.DisplayMode
    ''' <summary>
    ''' This defaults to False, so a dialog closed by a selector choice or by OK reports the
    ''' selected distribution.
    ''' </summary>
    Private m_ExcelCellSelectionRequested As Boolean = False

End Class
