' Shows a dialog where the user picks a folder from a tree, a currency unit and a target file
' path. SetDialogState must run before display: it builds tree columns from
' DialogConfiguration.Fields, binds the flat folder list as a hierarchy, fills the unit combo and
' preselects a default. Pressing OK runs Validate, and the dialog closes only when all checks
' pass. GetDialogState is then called to write the chosen folder id, unit id and path back to the
' caller's objects.
Imports System.Diagnostics.Contracts
Imports System.Runtime.CompilerServices
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.DXTreeListUtil
Imports Galvator.Risk.Main.DistributionDefault
Imports Galvator.Risk.Main.PredictJSON


Public Class PredictImportCRAModelDialog
    Implements IPredictImportCRAModelDialog

#Region "Private members"

    ''' <summary>
    ''' Set to True while controls are being set up and reset in Finally blocks, so it is cleared
    ''' even when setup throws.
    ''' </summary>
    Private m_PreventEvents As Boolean
    Private _DialogConfiguration As PredictImportCRAModelDialogConfiguration = New PredictImportCRAModelDialogConfiguration
#End Region

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_PreventEvents = True

        Try
            InitializeControls()
        Finally
            m_PreventEvents = False
        End Try

    End Sub
    Private Sub InitializeControls()

        m_PreventEvents = True

        Try
            LocalizeControls()
            'Create image collection
            Dim oImages As New DevExpress.Utils.SvgImageCollection From {
                SVGImages.GetButtonImage(SVGButtonImage.IMG_EXPAND),
                SVGImages.GetButtonImage(SVGButtonImage.IMG_COLLAPSE)
            }

            'Assign the image collection to use for the TreeList state images
            With DXTreeList
                ApplyDefaults(DXTreeList, False, True, False, False)
                ' Image index 0 is the expand icon and 1 is the collapse icon.
                ' DXTreeList_GetStateImage depends on this order.
                .StateImageList = oImages
            End With

            ' Save mode makes the selector ask for a destination file instead of an existing one
            ' to open.
            PalFileSelectorSaveTo.FileDialogMode = PalFileSelector.DialogMode.SaveFile
        Finally
            m_PreventEvents = False
        End Try

    End Sub

    Private Sub LocalizeControls()

        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalGroupRisks, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelCurrencyUnit, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelSaveTo, Nothing, Nothing, Nothing, Nothing, Nothing)

        With PalFileSelectorSaveTo
            .ButtonCaption = Localizer.MiscText("BrowseButton", Nothing, Nothing, Nothing)
            .FileDialogTitle = Localizer.MiscText("SaveFileDialogTitle", Nothing, Nothing, Nothing)
            .FileFilter = Localizer.MiscText("FileFilter", Nothing, Nothing, Nothing)
        End With
    End Sub

    Public ReadOnly Property Context As RiskContext
        Get
            Return DirectCast(MyBase.Context, RiskContext)
        End Get
    End Property

    Public ReadOnly Property DialogConfiguration As PredictImportCRAModelDialogConfiguration Implements IPredictImportCRAModelDialog.DialogConfiguration
        Get
            Return _DialogConfiguration
        End Get
    End Property

    'Sets dialog state before display.
    'Sets the available Folders and the Units
    'Sets the target file
    Public Sub SetDialogState(ByVal p_Folders As Folders,
                              ByVal p_Units As Units,
                              ByVal p_FilePath As String) Implements IPredictImportCRAModelDialog.SetDialogState

        Dim oTree As DevExpress.XtraTreeList.TreeList = DXTreeList

        ' Each configured field becomes a column bound to the data member of the same name.
        ' Caption, visibility and editability are copied only when AddField returns a column.
        For Each oField As RiskFieldInfo In DialogConfiguration.Fields
            Dim oColumn As DevExpress.XtraTreeList.Columns.TreeListColumn = oTree.Columns.AddField(oField.Name)

            If oColumn IsNot Nothing Then
                oColumn.Caption = oField.Caption
                oColumn.Visible = oField.Visible
                oColumn.OptionsColumn.AllowEdit = oField.AllowEdit
            End If
        Next

        ' The flat items list is turned into a hierarchy by matching each item's parentId to
        ' another item's id. When p_Folders is Nothing, the data source is Nothing and the tree
        ' stays empty.
        oTree.KeyFieldName = "id"
        oTree.ParentFieldName = "parentId"
        oTree.DataSource = p_Folders?.items
        ' Building the nodes now lets CollapseAll and ApplyBestFit act on real nodes before the
        ' dialog is shown.
        oTree.ForceInitialize()
        oTree.CollapseAll()

        ApplyBestFit(DXTreeList, CType(1, DevExpress.XtraTreeList.TreeListBestFitMode), -1, "name", 0, 300)
        oTree = Nothing

        With PalComboEditCurrencyUnit

            ' This handler supplies the dropdown item text. The edit box text comes from the
            ' Handles-wired CustomDisplayText handler, so both show the unit name.
            AddHandler .Properties.CustomItemDisplayText, AddressOf PalComboEditCurrencyUnit_CustomItemDisplayText
            .Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
            .Properties.Items.Clear()

            ' The last unit with weighting exactly 1 becomes the default. For example, with
            ' A(0.5), B(1), C(1), C is selected. If no unit has weighting 1, the first item is
            ' selected. With no units, nothing is selected. A Nothing p_Units is treated as an
            ' empty list.
            Dim oDefault As Unit = Nothing
            For Each oUnit As Unit In If(p_Units?.items, Enumerable.Empty(Of Unit)())
                .Properties.Items.Add(oUnit)
                If oUnit.weighting = 1 Then
                    oDefault = oUnit
                End If
            Next

            If oDefault IsNot Nothing Then
                .SelectedItem = oDefault
            ElseIf .Properties.Items.Count > 0 Then
                .SelectedIndex = 0
            End If

            .Manager.ConfigureTextField(Context, PalTLPLabelCurrencyUnit, False)

        End With

        PalFileSelectorSaveTo.Text = p_FilePath

    End Sub

    Public Sub GetDialogState(ByRef p_Folders As Folders,
                              ByRef p_Units As Units,
                              ByRef p_FilePath As String) Implements IPredictImportCRAModelDialog.GetDialogState

        ' DirectCast throws if no Folder row is focused or no Unit is selected, and p_Folders and
        ' p_Units must not be Nothing. Call this only after OK has passed Validate.
        p_Folders.selectedFolderId = DirectCast(DXTreeList.GetFocusedRow, Folder).id
        p_Units.selectedUnitId = DirectCast(PalComboEditCurrencyUnit.SelectedItem, Unit).id
        p_FilePath = PalFileSelectorSaveTo.Text

    End Sub

    Private Function Validate() As Boolean
        'check if the selected folder contains risks
        Dim oFolder As Folder = TryCast(DXTreeList.GetFocusedRow, Folder)

        ' Checks run in this order: folder, then unit, then file. The first failure stops
        ' validation. A missing folder or one with riskCount 0 shows the InvalidFolder message.
        If oFolder Is Nothing OrElse oFolder.riskCount = 0 Then
            Me.Context.DisplayFormMessage(Me, Localizer.Message("InvalidFolder", Nothing, Nothing, Nothing), Nothing)
            Return False
        End If

        If Not PalComboEditCurrencyUnit.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then Return False

        If Not PalFileSelectorSaveTo.Validate(Context) Then Return False

        Return True

    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' DialogResult None keeps the form open so the user can correct the input. OK closes it.
        Me.DialogResult = If(Validate(), System.Windows.Forms.DialogResult.OK, System.Windows.Forms.DialogResult.None)
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Context.DisplayHelp(HelpContext.ID_IMPORT_CRA_MODEL_DIALOG)
    End Sub

    Private Sub PalComboEditCurrencyUnit_CustomDisplayText(sender As Object, e As DevExpress.XtraEditors.Controls.CustomDisplayTextEventArgs) Handles PalComboEditCurrencyUnit.CustomDisplayText
        e.DisplayText = If(e.Value Is Nothing, "", DirectCast(e.Value, Unit).name)
    End Sub

    Private Sub PalComboEditCurrencyUnit_CustomItemDisplayText(sender As Object, e As DevExpress.XtraEditors.CustomItemDisplayTextEventArgs)
        e.DisplayText = If(e.Item Is Nothing, "", DirectCast(e.Item, Unit).name)
    End Sub

    Private Sub DXTreeList_GetStateImage(sender As Object, e As DevExpress.XtraTreeList.GetStateImageEventArgs) Handles DXTreeList.GetStateImage
        ' Expanded nodes get index 1 (the collapse icon) and collapsed nodes get index 0 (the
        ' expand icon).
        e.NodeImageIndex = If(e.Node.Expanded, 1, 0)
    End Sub
End Class
