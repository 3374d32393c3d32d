' Handles the optimization settings dialog's button and combo events, and turns the integer values
' of its enum combos into display text. The formula button raises DefineExcelFormula and hands
' over a callback, so the formula UI writes its result straight back into the formula editor. When
' either maximum-change combo switches between percentage and plain number, the matching text
' field is rescaled and its validation is reconfigured. While m_PreventEvents is set, both combo
' handlers do nothing, so loading values into the dialog triggers no refresh or conversion.
Imports Galvator.DT.Core
Imports Galvator.Evolver.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.Evolver.MainUI

Partial Public Class OptimizationSettingsDialog
    Inherits GalvatorDialog
    Implements IOptimizationSettingsDialog

#Region "Event Handlers"

    Private Sub DXButtonFormulaEx_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DXButtonFormulaEx.Click
        'Show the Excel SetFormula UI
        Dim currentFormula As String = Nothing
        ' An empty editor passes Nothing as the current formula instead of calling ToString on a
        ' null value.
        If PalTextEditFormula.EditValue IsNot Nothing Then
            currentFormula = PalTextEditFormula.EditValue.ToString()
        End If
        ' The edited formula comes back through FormulaUpdateCallback, not as a return value, so
        ' this handler ends once the event is raised.
        RaiseEvent DefineExcelFormula(Me, New ExcelUserFormulaEventArgs(m_EvolverContext, New ExcelUserFormulaEventArgs.ExcelUserFormulaCallback(AddressOf FormulaUpdateCallback), currentFormula, Nothing, Nothing))
    End Sub

    Private Sub FormulaUpdateCallback(p_UserDefinedFormula As String)
        ' Replaces the editor's contents with the formula returned by the formula UI.
        PalTextEditFormula.EditValue = p_UserDefinedFormula
    End Sub

    Private Sub MaxChangeIsPercentage_Changed(ByVal s As Object, ByVal e As System.EventArgs) Handles PalEnumComboProgressMaxChange.SelectedValueChanged, PalEnumComboEFProgressMaxChange.SelectedValueChanged
        If Not m_PreventEvents Then
            UpdateDialog()

            'Our sender is always one of our two PalEnumCombos in this method.  Use it to decide
            'which field set to convert.
            Dim c As PalEnumCombo = CType(s, PalEnumCombo)
            Dim t As PalTextEdit = Nothing
            Dim v As Control = Nothing

            ' Each combo is paired with its own text field and validation label, and any sender
            ' other than the progress combo is treated as the EF combo.
            If c Is PalEnumComboProgressMaxChange Then
                t = PalTextEditProgressMaximumChange
                v = PalTLPLabelProgressMaximumChange
            Else
                t = PalTextEditEFProgressMaximumChange
                v = PalTLPLabelEFProgressMaximumChange
            End If

            ' Passes True when the new selection is Percentage, so the field converts into percent
            ' mode, and False otherwise.
            ConvertField(t, v, CType(c.SelectedEnum, OptimizerMaximumChangeFormat) = OptimizerMaximumChangeFormat.Percentage)
        End If
    End Sub

    Private Sub OptimizationEngineSelection_Changed(ByVal s As Object, ByVal e As System.EventArgs) Handles PalEnumComboOptimizationEngine.SelectedValueChanged
        'Evolver's selection of Engine affects fields in Advanced.  Don't process events during
        'a load!
        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

#End Region

#Region "Utility"

    ''' <summary>
    ''' Rescales the field's current number and reconfigures its validation for the new mode.
    ''' </summary>
    Private Sub ConvertField(ByVal p_TextEdit As PalTextEdit, ByVal p_ValidationControl As Control, ByVal p_IsPercent As Boolean)
        'Convert the value between two percent/number modes.

        Dim v As Double = p_TextEdit.Manager().ReadDoubleFromControl()
        Dim d As Double = 0
        'Value always contains the numeric value whatever the mode, so when we switch modes
        'preserve that number.
        If p_IsPercent Then
            ' For example, 50 entered as a plain number becomes 0.5 in percent mode, and switching
            ' back turns 0.5 into 50 again.
            d = v / 100
        Else
            d = v * 100
        End If

        'If we switch to percent, don't allow user to enter value out of range.
        If p_IsPercent Then
            ' Percent mode limits the value to the range 0 to 1, while number mode below keeps the
            ' lower bound of 0 and sets no upper bound.
            p_TextEdit.Manager().ConfigureDoubleField(m_EvolverContext, p_ValidationControl, TextManagerPercentSupport.AllowPercentDefaultNonPercent, 0, 1, True, True, Double.NaN, Double.NaN)
        Else
            p_TextEdit.Manager().ConfigureDoubleField(m_EvolverContext, p_ValidationControl, TextManagerPercentSupport.DisallowPercent, 0, Nothing, True, False, Double.NaN, Double.NaN)
        End If
        ' The rescaled value is written only after the field has been reconfigured for the new
        ' mode.
        p_TextEdit.Manager().WriteDoubleToControl(d)

    End Sub

#End Region

#Region "IOptimizationSettingsDialog Events and Functions"

#End Region

#Region "Text Conversion"

    ''' <summary>
    ''' The combo's integer value is cast to OptimizerEngine and formatted through OptUtilsGeneral
    ''' with the dialog's context. The other formatters follow the same pattern.
    ''' </summary>
    Private Function FormatOptimizationEngine(ByVal p_value As Integer) As String
        Return OptUtilsGeneral.OptimizationEngineToDisplayString(m_EvolverContext, CType(p_value, OptimizerEngine))
    End Function

    Private Function FormatTimeSpanUnit(ByVal p_value As Integer) As String
        Return OptUtilsGeneral.TimeSpanUnitToDisplayText(m_EvolverContext, CType(p_value, OptimizerTimeSpanUnit))
    End Function

    Private Function FormatMaximumChangeFormat(ByVal p_value As Integer) As String
        Return OptUtilsGeneral.OptimizationMaximumChangeFormatToDisplayString(m_EvolverContext, CType(p_value, OptimizerMaximumChangeFormat))
    End Function

    Private Function FormatRecalculations(ByVal p_Value As Integer) As String
        Return OptUtilsGeneral.ExcelRecalculationsToDisplayString(m_EvolverContext, CType(p_Value, OptimizerShowRecalculations))
    End Function

#End Region

End Class
