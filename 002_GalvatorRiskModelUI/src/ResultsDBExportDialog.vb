' Runs a dialog that collects the target file and file type for exporting simulation results to a
' database file. The caller fills it through SetDialogState, shows it, and on OK reads the choices
' back through GetDialogState into an ExportResultsSettings. OnOKClick keeps the dialog open until
' Validate accepts the typed path, which must name an existing folder and a file ending in .db.
' Controls are localized and configured once in the constructor, while their contents are reset on
' each SetDialogState call.
Imports System.IO
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

Public Class ResultsDBExportDialog : Inherits GalvatorDialog : Implements IResultsDBExportDialog

    Public Sub New(p_Context As RiskContext)
        MyBase.New(p_Context)
        ' This call is required by the designer.
        InitializeComponent()
        ' InitializeControls runs after InitializeComponent because it configures controls that
        ' the designer code creates.
        InitializeControls()
    End Sub

    Public Shadows ReadOnly Property Context As RiskContext
        Get
            ' Narrows the base context, so the cast only succeeds when the dialog was built with a
            ' RiskContext, as the constructor requires.
            Return CType(MyBase.Context, RiskContext)
        End Get
    End Property

    Private Sub InitializeControls()
        LocalizeControls()

        'Always save to a new file
        PalFileSelectorSaveTo.FileDialogMode = PalFileSelector.DialogMode.SaveFile

        'Future proofing needs to enable. 
        PalComboEditFileType.Enabled = False
    End Sub

    Private Sub LocalizeControls()
        Localizer.SetWindowCaption()

        Localizer.SetControlText(PalGroupControlOptions)
        Localizer.SetControlText(PalTLPLabelFileLocation)
        Localizer.SetControlText(PalTLPLabelFileType)
        Localizer.SetGroupWarningToolTipTitle(PalGroupControlOptions)
        Localizer.SetGroupWarningToolTip(PalGroupControlOptions)

        With PalFileSelectorSaveTo
            .ButtonCaption = Localizer.MiscText("BrowseButton")
            .FileDialogTitle = Localizer.MiscText("SaveFileDialogTitle")
            .FileFilter = Localizer.MiscText("FileFilter")
        End With
    End Sub

    Public Sub SetDialogState() Implements IResultsDBExportDialog.SetDialogState

        ' The options group shows a warning only when more than one Excel workbook is open; the
        ' context is cast to AddinContext here, so it must be one.
        PalGroupControlOptions.ShowWarning = (DirectCast(Context, AddinContext).ExcelApplication.Workbooks.Count > 1)

        With PalComboEditFileType
            .Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor

            ' Clearing before refilling lets the dialog be prepared again without duplicate file
            ' types; index 0 then selects the first type, which GetDialogState later reads.
            .Properties.Items.Clear()
            For Each file As ResultsDBModel.FileTypeItem In ResultsDBModel.GetFileTypes(Localizer)
                .Properties.Items.Add(file)
            Next
            .SelectedIndex = 0
            .Manager.ConfigureTextField(Context, PalTLPLabelFileType)
        End With

        ' Clearing the path makes the user choose a target each time the dialog is prepared.
        PalFileSelectorSaveTo.Text = String.Empty

    End Sub


    Public Sub GetDialogState(ByRef p_ExportResultsSettings As ResultsDBModel.ExportResultsSettings) Implements IResultsDBExportDialog.GetDialogState

        With p_ExportResultsSettings
            ' The path is trimmed the same way Validate trims it, so the settings hold the exact
            ' path that was checked.
            .FileLocation = PalFileSelectorSaveTo.Text.Trim
            .FileType = (DirectCast(PalComboEditFileType.SelectedItem, ResultsDBModel.FileTypeItem)).Value
        End With

    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)

        MyBase.OnOKClick(sender, e)
        ' Setting None keeps the form open after a failed check, so the user can correct the path
        ' without losing other choices.
        Me.DialogResult = If(Validate(), DialogResult.OK, DialogResult.None)

    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Context.DisplayHelp(HelpContext.ExportSimulationResultsDb)
    End Sub

    Private Function Validate() As Boolean

        Dim fileLocation As String

        ' Export File needs to be specified.
        If String.IsNullOrWhiteSpace(PalFileSelectorSaveTo.Text) Then
            Context.DisplayFormMessage(Me, Localizer.Message("EmptyPath"))
            Return False
        End If

        fileLocation = PalFileSelectorSaveTo.Text.Trim

        Try

            ' 1) Check if the PATH is valid.
            If Not Directory.Exists(Path.GetDirectoryName(Path.GetFullPath(fileLocation))) Then
                Context.DisplayFormMessage(Me, Localizer.Message("InvalidFolder"))
                Return False
            End If

            ' 2) Check if the file NAME is valid.
            Dim fileName As String = Path.GetFileName(fileLocation)

            ' A path ending in a separator, such as C:\Exports\, has an empty file name and is
            ' rejected here.
            If String.IsNullOrEmpty(fileName) Then
                Context.DisplayFormMessage(Me, Localizer.Message("InvalidFolder"))
                Return False
            End If

            If Not String.IsNullOrEmpty(fileName) Then
                Dim extension As String = Path.GetExtension(fileName)

                ' The comparison ignores case, so run.DB passes while run or run.txt fails; every
                ' failure after the empty-path check shares the InvalidFolder message.
                If String.IsNullOrEmpty(extension) OrElse Not extension.Equals(".db", StringComparison.OrdinalIgnoreCase) Then
                    Context.DisplayFormMessage(Me, Localizer.Message("InvalidFolder"))
                    Return False
                End If
            End If

            Return True

        Catch ex As Exception
            ' Invalid file path format or if there's an exception
            Context.DisplayFormMessage(Me, Localizer.Message("InvalidFolder"))
            Return False
        End Try

    End Function

End Class
