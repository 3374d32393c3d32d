Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports DevExpress.XtraEditors.Controls
Imports Galvator.DT.CoreUI

''' <summary>
''' The Chart in Excel Options dialog is used to determine the options used to export the selected chart(s) to Excel.
''' </summary>
Partial Friend Class ChartInExcelOptionsDialog
    Inherits GalvatorDialog


    ''' <summary>
    ''' When called, this method will display the dialog in order to get input customizing Chart in Excel operations.
    ''' </summary>
    ''' <param name="p_Context">The calling context, required to obtain access to important information for the current operation.</param>
    ''' <param name="p_ParentForm">The form calling this operation.</param>
    ''' <param name="p_Options">The options to use as the starting point for the dialog, updated with the results of the interaction.</param>
    ''' <returns><c>True</c> if the user presses OK, <c>False</c> if the user presses Cancel.</returns>
    Public Shared Function Display(p_Context As AddinContext, p_ParentForm As Form, p_Options As ChartInExcelOptions) As Boolean
        Using l_Dialog As New ChartInExcelOptionsDialog(p_Context)
            l_Dialog.PutDialogValues(p_Options)
            Dim l_DialogResult As DialogResult = p_Context.DisplayModalDialog(l_Dialog, p_ParentForm, Nothing)
            ' Cancel returns before GetDialogValues, leaving p_Options unchanged.
            If l_DialogResult <> Windows.Forms.DialogResult.OK Then
                Return False
            End If
            ' Options are written before the cell prompt. If that prompt yields Nothing, False is
            ' returned with DisplayFormat and Placement already changed.
            l_Dialog.GetDialogValues(p_Options)
            If p_Options.Placement = ChartInExcelPlacement.SpecificCell Then
                Dim l_Result As RangeQueryResult = XLRange.QueryUserEx(p_Context.ExcelApplication, l_Dialog.GetLocalizationString("ChooseLocationForChart"), p_Context.ProductName, "", False, Nothing)
                If l_Result Is Nothing Then
                    Return False
                End If
                ' Only SpecificCell sets CustomLocation; other placements keep the earlier value.
                p_Options.CustomLocation = l_Result.Range
            End If
        End Using
        Return True
    End Function

    Private Sub New(p_Context As AddinContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        ' The string server must exist before LocalizeControl, which runs after
        ' InitializeComponent creates the controls.
        m_StringServer = New OldStringServer("Galvator.DT.Graphing.StringResources", p_Context.Language, MyBase.GetType().Assembly, "", "", False)
        'This call is required by the Windows Form Designer
        InitializeComponent()
        'Any initialization after InitializeComponent() call is coded here
        LocalizeControl()
    End Sub

    ''' <summary>
    ''' Enum values serve as item positions, so each value must equal the index of its item as added
    ''' in InitializeComponent.
    ''' </summary>
    Private Sub PutDialogValues(p_Options As ChartInExcelOptions)
        DXRadioGroupDisplayFormat.SelectedIndex = p_Options.DisplayFormat
        DXRadioGroupPlacement.SelectedIndex = p_Options.Placement
    End Sub

    Private Sub GetDialogValues(p_Options As ChartInExcelOptions)
        p_Options.DisplayFormat = CType(DXRadioGroupDisplayFormat.SelectedIndex, ChartInExcelDisplayFormat)
        p_Options.Placement = CType(DXRadioGroupPlacement.SelectedIndex, ChartInExcelPlacement)
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        m_Context.DisplayCommonHelp(CommonHelpContext.MainHelpFile)
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        ' If validation doesn't fail return OK
        If ValidateDialog() = False Then
            DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub LocalizeControl()
        Text = m_StringServer.GetString("ChartInExcelOptionsDialog_WindowCaption", Nothing, Nothing, Nothing, Nothing)
        AssignControlText(PalGroupChartFormat)
        AssignControlText(PalGroupPlacement)
        AssignControlText(DXRadioGroupDisplayFormat.Properties.Items(0))
        AssignControlText(DXRadioGroupDisplayFormat.Properties.Items(1))
        AssignControlText(DXRadioGroupDisplayFormat.Properties.Items(2))
        AssignControlText(DXRadioGroupPlacement.Properties.Items(0))
        AssignControlText(DXRadioGroupPlacement.Properties.Items(1))
        AssignControlText(DXRadioGroupPlacement.Properties.Items(2))
    End Sub

    Private Sub AssignControlText(p_Control As Control)
        p_Control.Text = GetLocalizationString(p_Control.Name)
    End Sub

    Private Sub AssignControlText(p_Control As RadioGroupItem)
        ' An enum Value interpolates as its member name, e.g.
        ' ChartInExcelOptionsDialog_ControlCaption_RadioButtonSpecificCell. Renaming a member
        ' changes the key.
        p_Control.Description = GetLocalizationString($"RadioButton{p_Control.Value}")
    End Sub

    Private Function GetLocalizationString(p_StringID As String) As String
        Return m_StringServer.GetString($"ChartInExcelOptionsDialog_ControlCaption_{p_StringID}")
    End Function

    Private Function ValidateDialog() As Boolean
        ' Index 1 is the ActiveWorkbook item, the only placement that needs an unprotected active
        ' workbook.
        If DXRadioGroupPlacement.SelectedIndex = 1 Then  'new worksheet
            If m_Context.ExcelApplication.ActiveWorkbook Is Nothing Then
                m_Context.DisplayFormError(Me, "A valid active workbook is required to export the chart to Excel", Me.DXRadioGroupPlacement)
                Return True
            End If

            If m_Context.ExcelApplication.ActiveWorkbook.ProtectStructure = True Then
                m_Context.DisplayFormError(Me, Localizer.Message("ProtectedWorkbook"), Me.DXRadioGroupPlacement)
                Return True
            End If
        End If

        Return False
    End Function

#Region " Class Variables "

    ''' <summary>
    ''' This class variable represents the various strings used in this class.
    ''' </summary>
    Private ReadOnly m_StringServer As OldStringServer

    ''' <summary>
    ''' A reference to the Galvator.DT.Graphing's associated AddinContext object.
    ''' </summary>
    Private ReadOnly m_Context As AddinContext

#End Region


End Class
