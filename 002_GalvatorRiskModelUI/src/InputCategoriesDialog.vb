Option Explicit On
Option Strict On
Option Infer Off

Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

''' <summary>
''' Input Categories dialog
''' </summary>
Public Class InputCategoriesDialog
    Inherits GalvatorDialog
    Implements IInputCategoriesDialog

#Region "Constructor"

    ''' <summary>
    ''' standard constructor
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        InitializeComponent()
        ' This must be set before the ExcelComboEdit setup below, which reads Context.
        _Context = p_Context

        'Setup the captions based on the current locale
        Me.Text = Localizer.WindowCaption
        Localizer.SetControlText(PalGroupCategoryOptions)
        Localizer.SetRadioButtonItems(PalRadioCategoryOptions, New String() {"Auto", "Specific"})

        'ExcelComboEdit setup 
        With ExcelComboCategories

            ' This must follow SetRadioButtonItems so that the field name is the localized
            ' "Specific" caption. It reads Context, so _Context must already be set.
            .Manager.ConfigureForExcelRangeSupport(Context, PalRadioCategoryOptions.Properties.Items(1).Description, False, False, True, True)
            .Manager.BasicValueType = Galvator.DT.Core.BasicValueType.Unknown
            ' A blank category is rejected when validating.
            .Manager.PermitBlankFieldsDuringValidation = False
            .ButtonToolTip = Localizer.ControlToolTip(ExcelComboCategories)
        End With
    End Sub

#End Region

#Region "Public Method"

    ''' <summary>
    ''' Gets the context
    ''' </summary>
    Public ReadOnly Property Context As RiskContext Implements IInputCategoriesDialog.Context

    ''' <summary>
    ''' Set the dialog with the current values.
    ''' </summary>
    ''' <param name="p_UseAutomaticCategory"></param>
    ''' <param name="p_SelectedCategory"></param>
    ''' <param name="p_HeadingType"></param>
    Public Sub SetDialogState(ByVal p_UseAutomaticCategory As Boolean,
                              ByVal p_SelectedCategory As FlexibleValue,
                              ByVal p_HeadingType As HeadingType) Implements IInputCategoriesDialog.SetDialogState

        ' Index 0 is Auto and 1 is Specific, matching the designer item order. Setting it raises
        ' SelectedIndexChanged, which enables or disables the combo.
        PalRadioCategoryOptions.SelectedIndex = If(p_UseAutomaticCategory, 0, 1)

        With ExcelComboCategories
            'set up the list box displayed in the drop-down.
            Dim l_Items As String() = Context.ModelScan.GetInputCategoryNames(p_HeadingType).ToArray
            ' The names are sorted so the drop-down lists them alphabetically.
            Array.Sort(l_Items)
            .AddTextToList(l_Items)

            ' Other sources leave the combo text as it was.
            Select Case p_SelectedCategory.Source
                Case FlexibleValueSource.Value
                    .Text = p_SelectedCategory.ValueAsText
                Case FlexibleValueSource.Formula
                    ' The leading "=" shows the defining text as a formula or cell reference.
                    .Text = "=" & p_SelectedCategory.DefiningText
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Gets the current state of the dialog.
    ''' </summary>
    ''' <param name="p_UseAutomaticCategory"></param>
    ''' <param name="p_SelectedCategory"></param>
    Public Sub GetDialogState(ByRef p_UseAutomaticCategory As Boolean,
                              ByRef p_SelectedCategory As FlexibleValue) Implements IInputCategoriesDialog.GetDialogState

        Dim l_UseAutoCategory As Boolean = PalRadioCategoryOptions.SelectedIndex = 0
        ' The combo is read only in Specific mode; Auto always yields Nothing.
        Dim l_Category As FlexibleValue = If(l_UseAutoCategory, Nothing, ExcelComboCategories.Manager.ReadFlexibleValueFromControl())
        Dim l_AutocategoryChanged As Boolean = Not l_UseAutoCategory = p_UseAutomaticCategory
        If l_AutocategoryChanged Then p_UseAutomaticCategory = l_UseAutoCategory
        'if setting autoCategory changes or the category isn't set then new category is different
        If l_AutocategoryChanged Or (l_Category Is Nothing OrElse Not l_Category.Source = p_SelectedCategory.Source) Then
            p_SelectedCategory = l_Category
            Return
        End If

        ' The mode and source are unchanged here, so the caller's object is replaced only when the
        ' text differs; an unchanged category keeps its original instance.
        Select Case l_Category.Source
            Case FlexibleValueSource.Value
                If l_Category.ValueAsText <> p_SelectedCategory.ValueAsText Then
                    p_SelectedCategory = l_Category
                End If
            Case FlexibleValueSource.Formula
                If l_Category.DefiningText <> p_SelectedCategory.DefiningText Then
                    p_SelectedCategory = l_Category
                End If
        End Select


    End Sub

#End Region

#Region "Buttons"

    ''' <summary>
    ''' Called when the user clicks the help button
    ''' </summary>
    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.OnHelpClick(sender, e)
        Context.DisplayHelp(HelpContext.Model_Inputs_Settings__Categories_Tab)
    End Sub

    ''' <summary>
    ''' Called when the user clicks the OK button.  Sets the DialogResult to OK if  
    ''' the validation checks pass.  Otherwise, the dialog remains up.
    ''' </summary>
    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The result is set after the base call. None keeps the modal dialog open so the user can
        ' correct the category.
        MyBase.OnOKClick(sender, e)

        'do the validation and if it fails dialog remains visible
        Me.DialogResult = If(Validate() = True, System.Windows.Forms.DialogResult.OK, System.Windows.Forms.DialogResult.None)
    End Sub

    ''' <summary>
    ''' Validates to ensure the valid category is selected in the combo box. If not, then shows an error message.
    ''' </summary>
    ''' <returns>Boolean value specifying whether the category is valid or not</returns>
    Private Function Validate() As Boolean
        ' Only Specific mode is checked, so Auto always passes.
        If PalRadioCategoryOptions.SelectedIndex = 1 Then
            If Not ExcelComboCategories.Manager.ValidateInteractive() Then
                Return False
            End If
        End If
        Return True
    End Function

#End Region

#Region "Excel Range Selector"

    ''' <summary>
    ''' Sets the range selector form text. 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ExcelComboCategories_Click(sender As Object, e As EventArgs) _
                Handles ExcelComboCategories.Click

        Dim ExcelRangeSelectorEventArgs As New ExcelRangeSelectorEventArgs(Context,
                                                                            ExcelComboCategories.Manager,
                                                                            Localizer.Message("SelectCellWithCategoryName"))
        ' The dialog does not open the range selector itself. The handler gets the combo's manager
        ' to receive the chosen cell.
        RaiseEvent DisplayExcelRangeSelector(ExcelRangeSelectorEventArgs)

    End Sub

    ''' <summary>
    ''' Event raised when the user wants to display the excel range selector
    ''' </summary>
    ''' <param name="Args">Used to get the selected excel range in the range selector form</param>
    ''' <remarks>
    ''' Raised when the button in the ExcelComboBox is clicked
    ''' </remarks>
    Public Event DisplayExcelRangeSelector(ByVal Args As ExcelRangeSelectorEventArgs) Implements IInputCategoriesDialog.DisplayExcelRangeSelector

#End Region

    Private Sub PalRadioCategoryOptions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalRadioCategoryOptions.SelectedIndexChanged
        Dim l_RadioGroup As PalRadioGroup = CType(sender, PalRadioGroup)
        ' This disables the combo in Auto mode.
        ExcelComboCategories.Enabled = l_RadioGroup.SelectedIndex = 1
    End Sub
End Class
