' Shows a modal dialog for editing a list of percentiles in one of two modes: editing the default
' percentiles stored in preferences, or editing a list the caller passes by reference and gets
' back. Each Display overload creates the form and controller inside a Using block so both are
' disposed. DisplayDialog loads the list into the view, shows the form modally, and reads the
' edited values back only on OK. The constructor defines the two grid columns.
Option Explicit On
Option Strict On

Imports Galvator.DT.XLUtil

Friend Class PercentileDefaultsDialogController
    Inherits DialogController


#Region "Shared Methods"

    ''' <summary>
    ''' Display the dialog that allows the user to set or edit the default percentiles.
    ''' </summary>
    ''' <param name="p_Parent"></param>
    Public Shared Function Display(Optional p_Parent As System.Windows.Forms.Form = Nothing) As Boolean
        Using l_Form As New Galvator.Risk.ModelUI.PercentileDefaultsDialog(Globals.g_Context)
            Dim l_Dialog As New PercentileDefaultsDialogController(l_Form)
            ' Passing Nothing picks the preferences mode, so DisplayDialog saves the edited
            ' defaults instead of handing a list back.
            Dim l_Percentiles As IEnumerable(Of Double) = Nothing
            If l_Dialog.DisplayDialog(l_Percentiles, Nothing, p_Parent) Then
                ' Only this overload refreshes Excel; the by-reference overload leaves that to its
                ' caller.
                Globals.g_ExcelInterface.Update(True, True)
                Return True
            End If
            Return False
        End Using
    End Function

    Public Shared Function Display(ByRef p_Percentiles As IEnumerable(Of Double), p_Title As String, Optional p_Parent As System.Windows.Forms.Form = Nothing) As Boolean
        Using l_Form As New Galvator.Risk.ModelUI.PercentileDefaultsDialog(Globals.g_Context)
            Dim l_Dialog As New PercentileDefaultsDialogController(l_Form)
            Return l_Dialog.DisplayDialog(p_Percentiles, p_Title, p_Parent)
        End Using
    End Function

#End Region

#Region "Private Constructor"
    ''' <summary>
    ''' The private constructor so that the only way to create a new PercentileDialogController is 
    ''' to show the dialog, ensuring it gets disposed properly. 
    ''' </summary>
    ''' <param name="p_Form"></param>
    Private Sub New(p_Form As ModelUI.PercentileDefaultsDialog)

        MyBase.New(p_Form)

        Me.m_View = p_Form

        With Me.m_View.DialogConfiguration
            .Fields = New Main.RiskFieldInfoCollection(Me.Form.Name, Me.Form.Text)

            With .Fields
                ' Inside the With initializer, .Width refers to the new field, so this halves the
                ' width its constructor set.
                .Add(New Main.RiskFieldInfo("Index", Me.Localizer.GridColumnHeader("DXGridPercentiles", "Index"), -1) With {
                     .IsFixed = True,
                     .Width = CInt(.Width / 2),
                     .AllowFocus = False,
                     .CellBackColor = System.Drawing.Color.Beige
                     })
                .Add(New Main.RiskFieldInfo("Percentile", Me.Localizer.GridColumnHeader("DXGridPercentiles", "Percentile"), -1) With {
                     .AllowEdit = True
                     })
            End With

        End With

    End Sub
#End Region

#Region "DisplayDialog"
    ''' <summary>
    ''' Displays the Percentile dialog that allows the user to set or edit the percentiles
    ''' </summary>
    Private Function DisplayDialog(ByRef p_Percentiles As IEnumerable(Of Double), p_Title As String, p_Parent As Windows.Forms.Form) As Boolean

        ' A Nothing title keeps the form's own caption.
        If p_Title IsNot Nothing Then
            Me.Form.Text = p_Title
        End If

        ' When the caller gives no list, the current preference percentiles fill the grid.
        Dim l_Percentiles As IEnumerable(Of Double) = If(p_Percentiles, Globals.g_Context.Preferences.Percentiles)
        Me.m_View.SetDialogState(l_Percentiles)

        ' On Cancel neither the preferences nor p_Percentiles change.
        If Globals.g_Context.DisplayModalDialog(Me, p_Parent) <> Windows.Forms.DialogResult.OK Then
            Return False
        End If

        Me.m_View.GetDialogState(l_Percentiles)
        If p_Percentiles Is Nothing Then
            ' ToArray stores a materialized array in preferences before they are persisted.
            Globals.g_Context.Preferences.Percentiles = l_Percentiles.ToArray
            Globals.g_Context.Preferences.PersistChanges(False)
        Else
            p_Percentiles = l_Percentiles
        End If
        Return True
    End Function
#End Region

#Region "Event Handlers"
    Private Sub DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        MyBase.CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub


#End Region

#Region "Properties"

    ''' <summary>
    ''' WithEvents lets the Handles clause above bind to the view assigned in the constructor.
    ''' </summary>
    Private WithEvents m_View As Galvator.Risk.MainUI.IPercentileDefaultsDialog
#End Region

End Class
