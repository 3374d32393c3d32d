Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports DevExpress.Utils.Menu

Partial Public Class DefineCopulaDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog
    Implements Galvator.Risk.MainUI.IDefineCopulaDialog

    Private WithEvents m_ToolsMenu As DXPopupMenu
    Private WithEvents m_EditMenu As DXPopupMenu

#Region "IDefineCopulaDialog"
    Public Event TestIfRangeOverlapsCopulaOrCorrelationTable As Galvator.Risk.MainUI.IDefineCopulaDialog.TestIfRangeOverlapsCopulaOrCorrelationTableEventHandler Implements Galvator.Risk.MainUI.IDefineCopulaDialog.TestIfRangeOverlapsCopulaOrCorrelationTable

    Public Event DisplayCopulaOptionsDialog As Galvator.Risk.MainUI.IDefineCopulaDialog.DisplayCopulaOptionsDialogEventHandler Implements Galvator.Risk.MainUI.IDefineCopulaDialog.DisplayCopulaOptionsDialog
#End Region

    Public Sub New(p_Context As RiskContext,
                   p_CorrelationMethod As CorrelationMethod,
                   p_TypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions)

        MyBase.New(p_Context)

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        m_RiskContext = p_Context

        ' These must be set before InitializeControls_VisibilityAndPosition, which picks the
        ' layout from m_DialogCorrelationMethod.
        m_DialogCorrelationMethod = p_CorrelationMethod
        m_TypeOfCorrelatedFunctions = p_TypeOfCorrelatedFunctions

        m_CorrelationStringServer = m_RiskContext.CreateStringServer(LocalizedStringCategory.Correlation, "Correlation")

        ' This takes the current simulation setting once, when the dialog is built.
        m_CorrelationEnabledState = m_RiskContext.SimulationSettings.CorrelationEnabledState

        'If this is an IMAN model, always treat this as a multivariate Copula.
        If (m_DialogCorrelationMethod = CorrelationMethod.Matrix) Then
            ' For copulas, m_CopulaType keeps its existing value here. The real type is loaded
            ' later from the definition.
            m_CopulaType = CopulaType.Multivariate
        End If

        'Set the window size.
        Size = New System.Drawing.Size(CInt(450 * WinFormUtil.DPIScaleFactor(Me, False)), CInt(610 * WinFormUtil.DPIScaleFactor(Me, False)))

        InitializeControls_VisibilityAndPosition()

        'Let the views fill their containers.
        DXGridCoefficients.Dock = System.Windows.Forms.DockStyle.Fill
        DXGridWeights.Dock = System.Windows.Forms.DockStyle.Fill
        PalImageGrid.Dock = System.Windows.Forms.DockStyle.Fill
        GridInstances.Dock = System.Windows.Forms.DockStyle.Fill
        TLPanelErrorText.Dock = System.Windows.Forms.DockStyle.Fill

        ' A time-series caption takes precedence over the correlation/copula distinction.
        If (m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.TimeSeries) Then
            Me.Text = Localizer.WindowCaption("DefineTSCorrelations", Nothing, Nothing, Nothing)
        ElseIf (m_DialogCorrelationMethod = CorrelationMethod.Matrix) Then
            Me.Text = Localizer.WindowCaption("DefineCorrelations", Nothing, Nothing, Nothing)
        Else
            Me.Text = Localizer.WindowCaption("DefineCopula", Nothing, Nothing, Nothing)
        End If

        'Setup toolbar buttons
        'Tools
        m_ToolsMenu = New DXPopupMenu
        InitializeStandardDropDownButton(DXDropDownButtonTools, StandardDropDownButton.Settings, m_ToolsMenu)
        'Edit
        m_EditMenu = New DXPopupMenu
        InitializeDropDownButton(DXDropDownButtonEdit, SVGButtonImage.Edit_DropDownMenu, Localizer.ControlToolTip(DXDropDownButtonEdit), m_EditMenu)
        '
        'checkbuttons
        InitializeCheckButton(DXCheckButtonCoefficientView, SVGButtonImage.SingleCellSourceRange, Localizer.ControlToolTip(DXCheckButtonCoefficientView))
        InitializeCheckButton(DXCheckButtonGraphView, SVGButtonImage.ExcelGraph, Localizer.ControlToolTip(DXCheckButtonGraphView))
        InitializeCheckButton(DXCheckButtonWeightsView, SVGButtonImage.TableSourceRange, Localizer.ControlToolTip(DXCheckButtonWeightsView))
        InitializeCheckButton(DXCheckButtonInstanceView, SVGButtonImage.InstancesTable, Localizer.ControlToolTip(DXCheckButtonInstanceView))

        'Before we configure our excel range selection text boxes, initialize our combo boxes.
        ComboCopulaType_InitializeControls()

        'Configure our excel range selection text boxes.
        ExcelTextEditLocation.Manager.ConfigureForExcelRangeSupport(m_RiskContext, "", True, False, False, False, 1, Integer.MaxValue, False, False)
        ' Only the weights range gets a localized validation name. The main location is configured
        ' with an empty one.
        ExcelTextEditLocationOfWeights.Manager.ConfigureForExcelRangeSupport(m_RiskContext, Localizer.ValidationName(ExcelTextEditLocationOfWeights), True, False, False, False, 1, Integer.MaxValue, False, False)

        'Initialize the grid for entering edit and import and export sample data.
        DXNumericGrid_Initialize(WhichNumericGrid.Coefficients)
        ' Only correlations get a weights grid. The copula layout hides the weights rows.
        If (m_DialogCorrelationMethod = CorrelationMethod.Matrix) Then
            DXNumericGrid_Initialize(WhichNumericGrid.Weights)
        End If

        'When we click on a grid column cell, we display the activeEditor. I don't want to display it now.
        DXSpinEditCoefficientEditor.Visible = False

        ' Each spin step changes the coefficient by 0.1.
        DXSpinEditCoefficientEditor.Properties.Increment = 0.1
        'This allows the input of standard parameters with a larger number of decimal places.
        DXSpinEditCoefficientEditor.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.None

        Me.Localizer.SetControlText(PalTLPLabelDisplayInstance, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(PalTLPLabelEmpiricalSource, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(PalTLPLabelStdParameter, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(PalTLPLabelCopulaType, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(PalTLPLabelLocation, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(PalTLPLabelDescription, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(PalTLPLabelName, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(PalTLPCheckEditAllowInterpolation, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(PalTLPCheckFormatCorrelationMatrix, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(PalTLPLabelLocationOfWeights, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(PalTLPCheckSaveAdjustmentWeights, Nothing, Nothing, Nothing, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Collapses the rows and columns that do not apply to this dialog's method, so the fixed
    ''' window size still fits. Column 4 is zeroed in both modes.
    ''' </summary>
    Private Sub InitializeControls_VisibilityAndPosition()

        ' the Copula type will never appear in CORRELATION style dialog so remove that TableLayoutPanel Row
        ' to keep our window the correct size
        ' and remove the number of standard deviations since this only applies to Copulas
        TLPanelTop.ColumnStyles(4).Width = 0.0

        If m_DialogCorrelationMethod = CorrelationMethod.Matrix Then

            TLPanelTop.RowStyles(6).Height = 0.0

            PalTLPLabelCopulaType.Visible = False
            PalComboEditCopulaTypeBivariate.Visible = False
            PalComboEditCopulaTypeMultivariate.Visible = False

            PalTLPLabelStdParameter.Visible = False
            DXSpinEditStdParameter.Visible = False

            PalTLPCheckEditAllowInterpolation.Visible = False

            ' Row 6 is collapsed for correlations, so the format checkbox moves up to row 5 and
            ' spans the first four columns.
            TLPanelTop.SetRow(PalTLPCheckFormatCorrelationMatrix, 5)
            TLPanelTop.SetColumn(PalTLPCheckFormatCorrelationMatrix, 0)
            TLPanelTop.SetColumnSpan(PalTLPCheckFormatCorrelationMatrix, 4)
        Else
            ' the Description will never appear in friendly COPULA style dialog so remove that TableLayoutPanel Row
            ' to keep our window the correct size
            TLPanelTop.RowStyles(1).Height = 0.0
            PalTextEditDescription.Visible = False
            PalTLPLabelDescription.Visible = False

            ' the Adjustment Weights Range will never appear in friendly COPULA style dialog so remove that TableLayoutPanel Row
            ' to keep our window the correct size
            TLPanelTop.RowStyles(3).Height = 0.0
            TLPanelTop.RowStyles(4).Height = 0.0
            PalTLPLabelLocationOfWeights.Visible = False
            ExcelTextEditLocationOfWeights.Visible = False

            ' the Format Correlation Matrix will never appear in friendly COPULA style dialog
            PalTLPCheckFormatCorrelationMatrix.Visible = False

            ' if we are ever building a friendly dialog, then show the allow interpolation from the third column

            TLPanelTop.SetColumn(PalTLPCheckEditAllowInterpolation, 2)
            TLPanelTop.SetColumnSpan(PalTLPCheckEditAllowInterpolation, 2)

            'added Copula type back into friendly dialog
            TLPanelTop.SetRow(PalComboEditCopulaTypeMultivariate, 5)
            TLPanelTop.SetColumn(PalComboEditCopulaTypeMultivariate, 1)

        End If


    End Sub


    ''' <summary>
    ''' Loads an existing definition into the controls for editing, with events suppressed while the
    ''' values are written. p_DisplayInstanceIndex selects which attached instance is shown first.
    ''' </summary>
    Public Sub SetUpDialogBeforeDisplaying(p_SourceDefinition As Galvator.Risk.Main.CorrelationDefinition, Optional p_DisplayInstanceIndex As Integer = 0) Implements MainUI.IDefineCopulaDialog.SetUpDialogBeforeDisplaying
        ' A missing definition is rejected before any state is touched. An invalid definition
        ' shows its validation text to the user instead of opening.
        If p_SourceDefinition Is Nothing Then Throw New ArgumentOutOfRangeException("SourceDefinition")

        If p_SourceDefinition.ValidationStatus <> CorrelationDefinitionStatus.ValidDefinition Then
            Throw New PalDisplayableException(Localizer.Message("InvalidCopulaDefinition", p_SourceDefinition.ValidationText))
        End If

        'Store this so we can put data into it when the user clicks on OK.
        m_SourceDefinition = p_SourceDefinition

        'We are not yet dirty.
        m_DirtyState = DirtyState.None
        ' Each load starts clean on the coefficient view, whatever state the dialog was in before.
        m_ActiveView = DialogView.CoefficientView

        ' The checkbox takes the standard-parameter label's spot. The friendly copula layout moves
        ' it to column 2.
        PalTLPCheckEditAllowInterpolation.Location = PalTLPLabelStdParameter.Location

        'Store these in member variables so we can restore their state if necessary.
        ' These controls don't move on the TLP. But I need their original values because
        'I'll be using them to hide valueless controls.
        m_PalTLPLabelDisplayInstanceDefaultLocation = PalTLPLabelDisplayInstance.Location
        m_PalComboEditDisplayInstanceDefaultLocation = PalComboEditDisplayInstance.Location

        'Don't raise any events.
        m_PreventEvents = True

        'Put data into the controls
        m_MatrixValues = m_SourceDefinition.MatrixValues
        m_AdjustmentWeightValues = m_SourceDefinition.AdjustmentWeightValues
        If (m_DialogCorrelationMethod = CorrelationMethod.Matrix) Then
            ' Weights are in use exactly when the definition carries a weights range. This only
            ' applies in correlation mode.
            m_UseWeights = (Not m_SourceDefinition.ExcelRangeWithWeights Is Nothing)
            PalTLPCheckSaveAdjustmentWeights.Checked = m_UseWeights
        End If
        m_NumDimensions = m_SourceDefinition.NumDimensions

        'If this definedname (correlation matrix) was stored with a specific worksheet
        'then qualify the name with the worksheet.
        If (m_SourceDefinition.WorksheetScopeOfDefinedName AndAlso (Not m_SourceDefinition.ExcelRange Is Nothing)) Then
            ' The worksheet prefix is added only when the name is worksheet-scoped and a range
            ' exists to take the sheet from. Otherwise the bare name is shown.
            PalTextEditName.Text = XLWorksheet.QualificationPrefix(m_SourceDefinition.ExcelRange.Parent) & m_SourceDefinition.Name
        Else
            PalTextEditName.Text = m_SourceDefinition.Name
        End If

        ' A non-legacy correlation shows the stored ExcelRange. Legacy-format correlations and all
        ' copulas show the expanded range instead.
        If (m_DialogCorrelationMethod = CorrelationMethod.Matrix) AndAlso (Not m_SourceDefinition.FormatLegacyCorrelationMatrix) Then

            'Next, write the saved range address as the location of the Correlation Matrix
            ExcelTextEditLocation.Manager.WriteRangeToControl(m_SourceDefinition.ExcelRange)
            If (Not m_SourceDefinition.ExcelRangeWithWeights Is Nothing) Then
                ExcelTextEditLocationOfWeights.Manager.WriteRangeToControl(m_SourceDefinition.ExcelRangeWithWeights)
            End If
        Else
            ExcelTextEditLocation.Manager.WriteRangeToControl(m_SourceDefinition.ExpandedRange)
            If (m_DialogCorrelationMethod = CorrelationMethod.Matrix) AndAlso
                (Not m_SourceDefinition.ExcelRangeWithWeights Is Nothing) Then
                ExcelTextEditLocationOfWeights.Manager.WriteRangeToControl(m_SourceDefinition.ExpandedRangeWithWeights)
            End If
        End If


        If m_DialogCorrelationMethod = CorrelationMethod.Matrix Then
            ' The legacy-format flag and the description exist only in the correlation layout.
            PalTLPCheckFormatCorrelationMatrix.Checked = m_SourceDefinition.FormatLegacyCorrelationMatrix

            'Next, put the Description into its text box
            PalTextEditDescription.Text = m_SourceDefinition.Description
        Else
            'Copula
            'Handle the case where m_SourceDefinition.CopulaType = CopulaType.None; this is a typeless copula.
            ComboCopulaType_SelectedItem = m_SourceDefinition.CopulaType
            DXSpinEditStdParameter.Value = m_SourceDefinition.CopulaStdParameter
            ' Only empirical copulas store the interpolation flag and a source range. Every other
            ' copula type defaults interpolation to True.
            If m_SourceDefinition.CopulaType = CopulaType.Empirical Then
                ' only empirical copulas store whether interpolation is allowed
                PalTLPCheckEditAllowInterpolation.Checked = m_SourceDefinition.CopulaEmpiricalInterpolationAllowed
                ExcelTextEditEmpiricalSource.Text = XLRange.ToDialogDisplayString(m_SourceDefinition.EmpiricalCopulaSourceRange)
            Else
                'determine the default value - which is true for everything
                PalTLPCheckEditAllowInterpolation.Checked = True
            End If
        End If

        'Once we start selecting or typing into a tab, go back to raising events.
        m_PreventEvents = False

        ' This runs after m_PreventEvents is cleared, so any control changes it makes raise events
        ' normally. The True/False argument tells the main matrix apart from the weights matrix.
        CheckAndFixMatrix_FromMainLocation(m_MatrixValues, True)

        'Save Adjustment Weights check box should only be available for Correlation Definitions
        If m_DialogCorrelationMethod = CorrelationMethod.Matrix AndAlso
           Not m_SourceDefinition.ExcelRangeWithWeights Is Nothing Then
            ' Weights are checked only for correlations that have a weights range. Copulas never
            ' load or check them.
            CheckAndFixMatrix_FromMainLocation(m_AdjustmentWeightValues, False)
        End If

        'Save away a copy of the attached instances.
        m_AttachmentInstances = m_SourceDefinition.Attachments.Clone
        ' Duplicates are removed from the copy only, and the notice is deferred rather than shown
        ' here. A blank line separates it from any message already queued.
        If m_AttachmentInstances.RemoveDuplicateAttachments Then
            'Queue a message about the removed duplicates.
            If (m_DeferredTextMessage <> "") Then m_DeferredTextMessage &= vbCrLf & vbCrLf
            If (m_DialogCorrelationMethod) = CorrelationMethod.Matrix Then
                m_DeferredTextMessage &= Localizer.Message("MultipleInputsAssignToSameCorrMatrixPosition")
            Else
                m_DeferredTextMessage &= Localizer.Message("MultipleInputsAssignToSameCopulaPosition")
            End If
        End If

        'If there are no Instances names to display, add a placeholder and defaultvalue and proceed.
        If (m_AttachmentInstances.Count = 0) Then
            ' An empty-named placeholder keeps the collection non-empty, so the display-instance
            ' lookup that follows always has an item at index 0. Any index at or past Count falls
            ' back to 0; for example, index 3 with 2 instances shows the first one.
            m_AttachmentInstances.Add(New CorrelationAttachmentInstance(m_RiskContext, ""))
        End If

        'Find out which instance we should display.
        m_DisplayInstance = m_AttachmentInstances.Item(If(m_AttachmentInstances.Count < (p_DisplayInstanceIndex + 1), 0, p_DisplayInstanceIndex))

        'Put all data into all controls on the screen.
        UpdateWindow(DirtyState.All)
    End Sub

End Class
