' Event handlers of a fit-definition dialog send each option change (date values, filter type,
' fitting method, limit checkboxes, fixed parameters, bootstrap, chi-square boundaries) to
' UpdateDialog. The m_PreventEvents flag guards these handlers so that control changes made while
' it is set cause no refresh. The Excel range text box selects its parsed range in the workbook as
' the user types. The fitting-method combo shows Maximum Likelihood Estimation in grey and cancels
' any attempt to choose it. Two nested record classes hold grid rows: chi-square bin boundaries
' that link to the record before them, and per-distribution selection flags.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports DevExpress.Utils

Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FitDefinitionDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog
    Implements IFitDefinitionDialog

#Region "Component Initialization"

#End Region

#Region "Initialization"

#End Region

#Region "Excel Text Range Handling"

    Private Sub ExcelTextRange_TextChanged(sender As Object, e As EventArgs) Handles ExcelTextRange.TextChanged
        ' The text is parsed against the context's Excel application. If the text is partial or
        ' unparsable the result is Nothing, and the current workbook selection is left as it is.
        Dim l_Range As Microsoft.Office.Interop.Excel.Range = XLRange.FromDialogDisplayString(ExcelTextRange.Text, m_Context.ExcelApplication)
        If Not l_Range Is Nothing Then
            Call XLRange.SetAsSelection(l_Range, False)
        End If
    End Sub

#End Region

#Region "Value Processing"

    Private Sub PalTLPCheckValuesAreDates_CheckedChanged(sender As Object, e As EventArgs) Handles PalTLPCheckValuesAreDates.CheckedChanged
        ' The guard stops UpdateDialog from running again while the dialog is setting its own
        ' controls. The handlers below use the same guard.
        If Not m_PreventEvents Then
            Call UpdateDialog()
        End If
    End Sub

    Private Sub PalEnumComboFilterType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalEnumComboFilterType.SelectedIndexChanged
        If Not m_PreventEvents Then
            Call UpdateDialog()
        End If
    End Sub

    Private Sub PalEnumComboFittingMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PalEnumComboFittingMethod.SelectedIndexChanged
        If Not m_PreventEvents Then
            Call UpdateDialog()
        End If
    End Sub

#End Region

#Region "Limit Handling"

    ''' <summary>
    ''' One handler serves all four lower-limit boxes. The Open box is subscribed through
    ''' CheckStateChanged, so it fires on every CheckState change, including moves into or out of
    ''' Indeterminate.
    ''' </summary>
    Private Sub LowerLimitOptionsChanged(sender As Object, e As EventArgs) Handles _
        DXCheckLowerLimitFixed.CheckedChanged, _
        DXCheckLowerLimitOpen.CheckStateChanged, _
        DXCheckLowerLimitUnknownBound.CheckedChanged, _
        DXCheckLowerLimitUnsure.CheckedChanged
        If Not m_PreventEvents Then
            ' Checking or unchecking Fixed moves focus to the lower-limit value box, so a limit
            ' value can be typed straight away.
            If sender Is DXCheckLowerLimitFixed Then
                Me.ActiveControl = PalTextLowerLimitValue
            End If

            ' any limit option changes means that the fixed limit checkbox must change
            Call UpdateDialog()
        End If
    End Sub

    Private Sub UpperLimitOptionsChanged(sender As Object, e As EventArgs) Handles _
        DXCheckUpperLimitUnknownBound.CheckedChanged, _
        DXCheckUpperLimitUnsure.CheckedChanged, _
        DXCheckUpperLimitFixed.CheckedChanged, _
        DXCheckUpperLimitOpen.CheckStateChanged
        If Not m_PreventEvents Then
            ' Mirrors the lower-limit handler: toggling Fixed focuses the upper-limit value box
            ' before the dialog refreshes.
            If sender Is DXCheckUpperLimitFixed Then
                Me.ActiveControl = PalTextUpperLimitValue
            End If
            Call UpdateDialog()
        End If
    End Sub


#End Region

#Region "Fixed Parameters"

    Private Sub PalTLPCheckFixedParameters_CheckedChanged(sender As Object, e As EventArgs) Handles PalTLPCheckFixedParameters.CheckedChanged
        If Not m_PreventEvents Then
            Call UpdateDialog()

            ' UpdateDialog runs first, so the dialog already shows the checked state when the
            ' fixed-parameter dialog opens. Unchecking only refreshes and opens nothing.
            If Me.PalTLPCheckFixedParameters.Checked Then
                Call DisplayFixedParameterDialog()
            End If
        End If
    End Sub

    Private Sub DXButtonSpecifyFixedParameters_Click(sender As Object, e As EventArgs) Handles DXButtonSpecifyFixedParameters.Click
        ' The button opens the fixed-parameter dialog directly, with no m_PreventEvents check and
        ' no change to the checkbox.
        Call DisplayFixedParameterDialog()
    End Sub

    Private Sub DisplayFixedParameterDialog()
        ' The flag is True only for continuous or discrete samples. Every other data type passes
        ' False.
        Dim l_IsData As Boolean = (PalRadioGroupDataType_Value = FitDataType.ContinuousSamples Or PalRadioGroupDataType_Value = FitDataType.DiscreteSamples)
        Call FixedParameterDialog.Display(m_Context, Me, m_FixedParameters, l_IsData)
    End Sub


#End Region

#Region "Bootstrapping"

    Private Sub PalTLPCheckRunParametricBootstrap_CheckedChanged(sender As Object, e As EventArgs) Handles PalTLPCheckRunParametricBootstrap.CheckedChanged
        If Not m_PreventEvents Then
            Call UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Subscribed through CheckStateChanged, so Indeterminate transitions also refresh the dialog.
    ''' </summary>
    Private Sub PalTLPCheckChiSqAutoBoundaryLimits_CheckStateChanged(sender As Object, e As EventArgs) Handles PalTLPCheckChiSqAutoBoundaryLimits.CheckStateChanged
        If Not m_PreventEvents Then
            Call UpdateDialog()
        End If
    End Sub

#End Region

#Region "Method Handling"

    Private Sub PalEnumComboFittingMethod_EditValueChanging(sender As Object, e As ChangingEventArgs)
        If (Not e.NewValue Is Nothing) Then
            ' have to do this comparison manually because of situation where one 
            ' version is internally applied with a valid language, but the other
            ' version is internally applied without a language (because it's been
            ' read from a file)
            Dim l_Me As String = m_Context.EnumString(FitMethod.Maximum_Likelihood_Estimation, False, Nothing, Nothing, Nothing, Nothing, Nothing)
            Dim l_Other As String = e.NewValue.ToString
            ' The comparison ignores case, and the reference string is built without a language.
            ' Setting Cancel keeps the previous value, so this method can never become the
            ' selection.
            If String.Compare(l_Me, l_Other, True) = 0 Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub PalEnumComboFittingMethod_DrawItem(sender As Object, e As ListBoxDrawItemEventArgs)
        Dim l_Me As String = m_Context.EnumString(FitMethod.Maximum_Likelihood_Estimation, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        Dim l_Other As String = e.Item.ToString
        ' The same case-insensitive string match paints the Maximum Likelihood Estimation item
        ' grey. This matches the edit being cancelled in EditValueChanging.
        If String.Compare(l_Me, l_Other, True) = 0 Then
            e.Appearance.ForeColor = System.Drawing.Color.Gray
        End If
    End Sub

#End Region

#Region "Grid Selection Handling"

    Private Sub DXGrid_ShownEditor(sender As Object, e As EventArgs) Handles _
        DXGridViewChiSqCustomBins.ShownEditor, _
        DXGridViewPredefinedDistributions.ShownEditor

        ' Both grid views share this handler. A sender that is not a GridView, or a view with no
        ' active editor, is ignored.
        Dim l_Grid As GridView = TryCast(sender, GridView)
        If Not l_Grid Is Nothing Then
            Dim l_Editor As DevExpress.XtraEditors.BaseEdit = l_Grid.ActiveEditor
            If Not l_Editor Is Nothing Then
                ' Icons are removed from the newly shown editor's text context menu through the
                ' base dialog's BarManager.
                Call WinFormUtil.RemoveIconsFromTextEditContextMenu(l_Editor, MyBase.BarManager)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Each row is one bin boundary, and each record keeps the record before it so it can describe
    ''' the interval between the two boundaries. The Index 0 record is only the starting boundary.
    ''' </summary>
    Private Class ChiSqCustomBinRecord

#Region "Initialization"

        ''' <summary>
        ''' The context supplies the Language used to recognise infinity strings.
        ''' </summary>
        Private m_Context As RiskContext
        ''' <summary>
        ''' This must be set for any Index above 0, because BinDescription reads its
        ''' BoundaryValueText without a null check.
        ''' </summary>
        Private m_PreviousRecord As ChiSqCustomBinRecord

#End Region

#Region "Properties"

        Public ReadOnly Property Index As Integer
        Public Property BoundaryValueText As String

        Public Sub New(p_Context As RiskContext, p_Index As Integer, p_PreviousRecord As ChiSqCustomBinRecord)
            m_Context = p_Context
            Index = p_Index
            m_PreviousRecord = p_PreviousRecord
        End Sub

#End Region

#Region "Derived Properties"

        Public ReadOnly Property BinDescription As String
            Get
                Dim l_Description As String
                ' No bin lies below the first boundary, so its row shows only a dash.
                If Index = 0 Then
                    l_Description = "-"
                Else
                    Dim l_BoundaryValueText As String = Me.BoundaryValueText
                    Dim l_PreviousText As String = m_PreviousRecord.BoundaryValueText

                    ' if there's some spurious spaces
                    If Not l_BoundaryValueText Is Nothing Then
                        l_BoundaryValueText = l_BoundaryValueText.Trim
                    End If
                    If Not l_PreviousText Is Nothing Then
                        l_PreviousText = l_PreviousText.Trim
                    End If

                    ' A blank boundary gives Nothing, so an unfilled row shows no description
                    ' whatever the previous boundary holds.
                    If String.IsNullOrWhiteSpace(l_BoundaryValueText) Then
                        l_Description = Nothing
                    Else
                        ' Unreadable text is shown as "?" unless it is the positive-infinity word
                        ' in the context language. For example, previous "abc" with boundary "5"
                        ' at Index 2 gives "? < X <= 5".
                        If Not IsNumeric(l_BoundaryValueText) AndAlso Not IsDate(l_BoundaryValueText) Then
                            If Not DoubleUtil.StringRepresentsPositiveInfinity(l_BoundaryValueText, m_Context.Language) Then
                                l_BoundaryValueText = "?"
                            End If
                        End If
                        ' The previous boundary is allowed negative infinity instead, because it
                        ' is a lower edge.
                        If Not IsNumeric(l_PreviousText) AndAlso Not IsDate(l_PreviousText) Then
                            If Not DoubleUtil.StringRepresentsNegativeInfinity(l_PreviousText, m_Context.Language) Then
                                l_PreviousText = "?"
                            End If
                        End If

                        ' The first bin includes its lower edge and later bins exclude it. With
                        ' previous "0" and boundary "10", Index 1 gives "0 <= X <= 10" and Index 2
                        ' gives "0 < X <= 10".
                        Dim l_LessThan As String = If(Index = 1, " <= ", " < ")
                        l_Description = l_PreviousText & l_LessThan & "X" & " <= " & l_BoundaryValueText
                    End If
                End If

                Return l_Description
            End Get

        End Property

#End Region

    End Class

    ''' <summary>
    ''' A property bag for one distribution row. It stores visibility, selection and licence flags
    ''' next to the type and display name, and has no logic of its own.
    ''' </summary>
    Private Class FitSelectionRecord

        Public Property DistType As Galvator.DT.Core.FitLib.DistributionType
        Public Property DistName As String
        Public Property Visible As Boolean
        Public Property Selected As Boolean
        Public Property IncludedInLicense As Boolean

    End Class

End Class
