' Edits the names given to simulations in a grid dialog and refreshes the Excel interface when
' changes are accepted. The constructor defines the grid's two fields before anything is shown.
' DisplayDialog then loads the settings into the view, shows it modally and writes the edited
' names back only on OK. Range selector requests from the view go through the base class helper
' that temporarily closes the form.
Imports System.Drawing
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

Friend Class SimulationNamesDialogController
    Inherits DialogController

    Private WithEvents m_View As ISimulationNamesDialog
    Private Sub New(p_Dialog As SimulationNamesDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog

        ' The field definitions are set here in the constructor, before DisplayDialog loads any
        ' data into the view.
        Dim config = m_View.DialogConfiguration
        config.Fields = New RiskFieldInfoCollection(Form.Name, Form.Text)
        With config.Fields
            'simulation index column
            .Add(New RiskFieldInfo("Index", Localizer.GridColumnHeader("DXGridSimNames", "Sim#", Nothing, Nothing, Nothing), -1) With {.IsFixed = True, .Width = .Width / 2, .AllowFocus = False, .CellBackColor = Color.Beige})
            'sim name column
            .Add(New RiskFieldInfo("Name", Localizer.GridColumnHeader("DXGridSimNames", "Name", Nothing, Nothing, Nothing), -1) With {.AllowEdit = True, .HeaderHorzAlignment = PalFieldHorzAlignment.Near, .CellHorzAlignment = PalFieldHorzAlignment.Near})

        End With
    End Sub

    Public Overloads Shared Function Display(p_SimulationNamesSettings As SimulationNamesSettings) As Boolean
        Using view = New SimulationNamesDialog(g_Context)
            Dim controller As New SimulationNamesDialogController(view)
            Dim result As Boolean = controller.DisplayDialog(p_SimulationNamesSettings)
            If result Then g_ExcelInterface.Update(False, True, False)
            Return result
        End Using
    End Function

    Private Function DisplayDialog(p_SimulationNamesSettings As SimulationNamesSettings) As Boolean
        m_View.SetDialogState(p_SimulationNamesSettings)
        If g_Context.DisplayModalDialog(Me, Nothing, Nothing) <> DialogResult.OK Then Return False
        m_View.GetDialogState(p_SimulationNamesSettings)
        Return True
    End Function

    Private Sub DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        ' close low-level form so it won't obstruct RiskRibbon when displaying modal Excel range selector
        CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub
End Class
