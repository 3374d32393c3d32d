Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core.FitLib

''' <summary>
''' Dialog for naming, defining and describing one predefined distribution. SetDialogState fills it
''' and GetDialogState writes it back after OK.
''' </summary>
Public Class PredefinedDistributionDialog
    Inherits GalvatorDialog
    Implements IPredefinedDistributionDialog

#Region "Data Members"

    ' Reference to Risk Predefined Distribution container.
    Private m_Context As RiskContext

    ' Reference to Risk Predefined Distribution this dialog represents.
    Private m_Item As PredefinedDistribution

#End Region

#Region "Constructors and Initialization Methods"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)

        '  References.
        m_Context = p_Context

        InitializeComponent()

        ' Set the caption and text.
        Localizer.SetWindowCaption()
        Localizer.SetControlText(PalLabelName)
        Localizer.SetControlText(PalLabelDefinition)
        Localizer.SetControlText(PalLabelDescription)

        ' Declare name the editable field as required.
        PalTextName.Manager.ConfigureTextField(m_Context, PalLabelName, False)

        ' Declare definition the editable field as required.
        PalTextDefinition.Manager.ConfigureTextField(m_Context, PalLabelDefinition, False)

        ' Declare description the editable field as required.
        PalTextDescription.Manager.ConfigureTextField(m_Context, PalLabelDescription, False)
        Localizer.SetTextEditNullValuePrompt(PalTextDescription)
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Set this before OK is clicked. If m_Item is Nothing, any existing name counts as a clash.
    ''' </summary>
    Public Sub SetDialogState(ByVal p_Item As PredefinedDistribution) Implements IPredefinedDistributionDialog.SetDialogState
        m_Item = p_Item

        ' Set the item's Name.
        PalTextName.Text = p_Item.Name

        ' Set the item's Definition.
        PalTextDefinition.Text = p_Item.Definition(True)

        ' Set the item's Description.
        PalTextDescription.Text = p_Item.Description

    End Sub

    Public Sub GetDialogState(ByVal p_Item As PredefinedDistribution) Implements IPredefinedDistributionDialog.GetDialogState
        ' Trimmed, like the name checked in ValidateDialog.
        p_Item.Name = PalTextName.Text.Trim()
        p_Item.Definition(True) = DT.Core.StringUtil.RemoveLeadingString(PalTextDefinition.Text.Trim(), "=").Trim()
        p_Item.Description = PalTextDescription.Text.Trim()
    End Sub

#End Region

#Region "Private Methods"

    Private Function ValidateDialog() As Boolean

        ' Has the name been set?
        If Not PalTextName.Manager.ValidateInteractive() Then
            Return False
        End If

        ' Check that name is not same as ar@RISK function.
        Dim distributionName As String = PalTextName.Text.Trim()
        Dim alternateParameterMode As AlternateParameterMode
        ' Any result except DistributionType.None means the name is a built-in type name.
        If (PDFGetIDAndParameterization(distributionName, alternateParameterMode) <>
                    DistributionType.None) Then
            PalTextName.Manager.DisplayError(Localizer.Message("YouCannotUseNameThatMatchesAtRISKDistributionType"))
            Return False
        End If

        ' Check that name is not same as pre existing Name.
        Dim existingDistribution As PredefinedDistribution = m_Context.PredefinedDistributions(distributionName)
        ' Finding the item being edited is not a clash, so saving under its unchanged name is
        ' allowed.
        If Not existingDistribution Is Nothing AndAlso Not existingDistribution Is m_Item Then
            PalTextName.Manager.DisplayError(Localizer.Message("ThisNameIsAlreadyInUse"))
            Return False
        End If

        ' Does the Function parse?
        Try
            Dim definition As String = PalTextDefinition.Text.Trim()
            ' The object is built only to test parsing and is then discarded. The text still has
            ' any leading "=" here.
            Dim parsedDistribution As RiskDistributionDefinition = New RiskDistributionDefinition(m_Context,
                        m_Context.ExcelApplication.ActiveCell, definition, False, Nothing, True)
        Catch ex As FunctionParsingException
            PalTextDefinition.Manager.DisplayError(ex.Message)
            Return False
        Catch ex As Exception
            PalTextDefinition.Manager.DisplayError(Localizer.Message("InvalidFunction"))
            Return False
        End Try

        ' Is the Description correct?
        If Not PalTextDescription.Manager.ValidateInteractive() Then
            Return False
        End If

        Return True

    End Function

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        m_Context.DisplayHelp(HelpContext.PredefinedDistributionWindow)
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        ' DialogResult.None keeps the dialog open on failed validation, so the user can correct
        ' the fields.
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

#End Region

End Class
