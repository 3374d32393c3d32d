' Shows the dialog for importing a Predict CRA model. The constructor defines the folder tree
' columns before anything is displayed. DisplayDialog loads the ByRef folders, units and file path
' into the view, and only on OK reads the view's values back through those same references, so the
' caller sees the user's choices.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core

''' <summary>
''' Defines the control that handles the GUI side of the dialog for importing a Predict CRA model. 
''' </summary>
''' <remarks></remarks>
Friend Class PredictImportCRAModelDialogController
    Inherits DialogController

    Private WithEvents m_View As IPredictImportCRAModelDialog

    Public Shared Function Display(ByRef p_Folders As PredictJSON.Folders, ByRef p_Units As PredictJSON.Units, ByRef p_FilePath As String) As Boolean
        Using Dialog As New PredictImportCRAModelDialog(g_Context())
            Dim Controller As New PredictImportCRAModelDialogController(Dialog)
            Return Controller.DisplayDialog(p_Folders, p_Units, p_FilePath)
        End Using
    End Function

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="p_Dialog"></param>
    ''' <remarks></remarks>
    Private Sub New(p_Dialog As PredictImportCRAModelDialog)
        MyBase.New(p_Dialog)

        m_View = p_Dialog

        ' The columns are configured in the constructor, so they exist before SetDialogState fills
        ' the view with folder data.
        With m_View.DialogConfiguration
            .Fields = New RiskFieldInfoCollection(Form.Name, Form.Text)
            With .Fields
                .Add(New RiskFieldInfo("id", Localizer.GridColumnHeader("DXTreeList", "FolderID"), -1) With {.DataType = PalFieldDataType.Integer, .Visible = True, .Width = 50})
                ' The parent id is present as a column but hidden, so it carries data without
                ' being shown; its header is not localized.
                .Add(New RiskFieldInfo("parentId", "ParentId", -1) With {.DataType = PalFieldDataType.Integer, .Visible = False})
                .Add(New RiskFieldInfo("name", Localizer.GridColumnHeader("DXTreeList", "FolderName"), -1) With {.DataType = PalFieldDataType.[String], .AllowEdit = False})
                .Add(New RiskFieldInfo("riskCount", Localizer.GridColumnHeader("DXTreeList", "NumberOfRisks"), -1) With {.DataType = PalFieldDataType.Integer, .AllowEdit = False, .Width = 50})
            End With
        End With


    End Sub
    Private Function DisplayDialog(ByRef p_Folders As PredictJSON.Folders, ByRef p_Units As PredictJSON.Units, ByRef p_FilePath As String) As Boolean

        m_View.SetDialogState(p_Folders, p_Units, p_FilePath)

        ' GetDialogState can reassign the caller's folders, units and path through ByRef. On
        ' Cancel it is skipped, and the caller keeps the values it passed in.
        If g_Context().DisplayModalDialog(Me) = Windows.Forms.DialogResult.OK Then
            m_View.GetDialogState(p_Folders, p_Units, p_FilePath)
            Return True
        Else
            Return False
        End If

    End Function

End Class
