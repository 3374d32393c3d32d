' Lets the user give one distribution definition its own random seed, made of a generator choice
' and an integer seed value. Display creates the dialog, shows it and disposes it. DisplayDialog
' loads the existing seed into the controls, shows the dialog modally and, on OK, writes a new
' seed or Nothing back to the definition. The combo box's selected index doubles as the generator
' enum value through the Generator property. UpdateDialog runs on checkbox and combo changes to
' enable the group and show the licensing warning, and ValidateDialog runs on OK to check the seed
' text and confirm an unlicensed generator.
Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core.DebugAssertion


Public Class RandomSeedDialog
    Inherits GalvatorDialog



#Region " Construction and Destruction "
    Public Shared Function Display(ByVal p_Context As RiskContext, ByVal p_Parent As Form, _
            ByVal p_DistributionDefinition As RiskDistributionDefinition) As Boolean
        ' Using disposes the form once the modal display returns, whatever the result.
        Using l_Dialog As New RandomSeedDialog(p_Context)
            Return l_Dialog.DisplayDialog(p_Parent, p_DistributionDefinition)
        End Using
    End Function

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        InitializeComponent()
        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPCheckUseIndividualSeed, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalGroupRandomNumbers, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelGenerator, Nothing, Nothing, Nothing, Nothing, Nothing)
        DXComboGenerator_Initialize()
        Localizer.SetControlText(PalTLPLabelSeedValue, Nothing, Nothing, Nothing, Nothing, Nothing)
        PalTextSeedValue.Manager().ConfigureIntegerField(m_Context, PalTLPLabelSeedValue, 1, Nothing)
        UpdateDialog()
    End Sub

#End Region
#Region " Overrides and Events "
    Public Function DisplayDialog(ByVal p_Parent As Form, ByVal p_DistributionDefinition As RiskDistributionDefinition) As Boolean
        Dim l_SeedDefinition As RiskSeedDefinition = p_DistributionDefinition.Seed()
        ' Fails before anything is shown when the stored generator or seed value is not a plain
        ' number, because the combo box and the integer field can only hold numbers.
        If (Me.SeedDefinitionIsEditable(l_SeedDefinition) = False) Then
            Throw New PalDisplayableException(Localizer().Message("SeedDefinitionTooComplicated", Nothing, Nothing, Nothing))
        End If
        PalTLPCheckUseIndividualSeed.Checked = (p_DistributionDefinition.Seed() IsNot Nothing)
        ' With no seed, the controls start at generator 0 and seed "1". A missing generator or
        ' seed value inside an existing seed falls back to the same defaults.
        If (l_SeedDefinition Is Nothing) Then
            Me.Generator() = CType((0), RandomNumberGenerator)
            PalTextSeedValue.Text() = "1"
        Else
            ' Stored generators are one-based and combo indexes are zero-based, so a stored 3
            ' selects index 2. The setter falls back to index 0 when the shifted value is not a
            ' defined enum member.
            Me.Generator() = CType((If(l_SeedDefinition.Generator() Is Nothing, 0, l_SeedDefinition.Generator().ValueAsInteger - 1)), RandomNumberGenerator)
            PalTextSeedValue.Text() = CStr(If(l_SeedDefinition.SeedValue() Is Nothing, 1, l_SeedDefinition.SeedValue().ValueAsInteger))
        End If
        ' On cancel the definition is left untouched.
        If (m_Context.DisplayModalDialog(Me, p_Parent, Nothing) <> System.Windows.Forms.DialogResult.OK) Then Return False
        Dim l_NewSeed As RiskSeedDefinition = Nothing
        If (PalTLPCheckUseIndividualSeed.Checked) Then
            ' The seed field holds an integer, so the double is converted with CInt. Unchecking
            ' the box leaves l_NewSeed as Nothing, so an existing individual seed is cleared.
            l_NewSeed = New RiskSeedDefinition(p_DistributionDefinition, Generator, CInt(PalTextSeedValue.Manager().ReadDoubleFromControl()), False)
        End If
        p_DistributionDefinition.Seed = l_NewSeed
        Return True
    End Function

    Private Function SeedDefinitionIsEditable(ByVal p_Seed As RiskSeedDefinition) As Boolean
        If (p_Seed Is Nothing) Then
            Return True
        End If
        If ((p_Seed.Generator() IsNot Nothing) AndAlso (p_Seed.Generator().Type() <> BasicValueType.Number)) Then
            Return False
        End If
        If ((p_Seed.SeedValue() IsNot Nothing) AndAlso (p_Seed.SeedValue().Type() <> BasicValueType.Number)) Then
            Return False
        End If
        Return True
    End Function

    Private Sub DXComboGenerator_Initialize()
        Me.DXComboGenerator_AddOneItem(0)
        Me.DXComboGenerator_AddOneItem(1)
        Me.DXComboGenerator_AddOneItem(2)
        Me.DXComboGenerator_AddOneItem(3)
        Me.DXComboGenerator_AddOneItem(4)
        Me.DXComboGenerator_AddOneItem(5)
        Me.DXComboGenerator_AddOneItem(6)
        Me.DXComboGenerator_AddOneItem(7)
    End Sub
    ''' <summary>
    ''' Items must be added in enum order, because Generator treats each item's position as its enum
    ''' value.
    ''' </summary>
    Private Sub DXComboGenerator_AddOneItem(ByVal p_Generator As RandomNumberGenerator)
        Me.DXComboGenerator.Properties.Items.Add(EnumText.RandomNumberGenerator(m_Context, p_Generator))
    End Sub
    Private Property Generator() As RandomNumberGenerator
        Get
            ' Returns -1 cast to the enum when nothing is selected.
            Return CType((Me.DXComboGenerator.SelectedIndex()), RandomNumberGenerator)
        End Get
        Set(ByVal value As RandomNumberGenerator)
            If (System.Enum.IsDefined(GetType(RandomNumberGenerator), value)) Then
                Me.DXComboGenerator.SelectedIndex = CInt(value)
            Else
                Me.DXComboGenerator.SelectedIndex = 0
            End If
        End Set
    End Property

    Private Sub UpdateDialog()
        PalGroupRandomNumbers.Enabled = PalTLPCheckUseIndividualSeed.Checked
        If (PalGroupRandomNumbers.Enabled) Then
            If (m_Context.PackFeatureIsLicensed(PackFeature.RiskMakerRiskAnalyzer) = False) Then
                ' Without the license, only generator 0 runs without a warning. Any other choice
                ' flags the group with a licensing tooltip.
                If (Generator() = 0) Then
                    PalGroupRandomNumbers.ShowWarning = False
                Else
                    Localizer.SetGroupWarningToolTipTitle_Licensing(PalGroupRandomNumbers)
                    Localizer.SetGroupWarningToolTip(PalGroupRandomNumbers, Nothing, Nothing, Nothing, Nothing)
                    PalGroupRandomNumbers.ShowWarning = True
                End If
            End If
        End If
    End Sub

    Private Function ValidateDialog() As Boolean
        If (PalTLPCheckUseIndividualSeed.Checked) Then
            ' Stops the OK when the seed text fails interactive validation. The seed field is only
            ' checked while an individual seed is in use.
            If (Me.PalTextSeedValue.Manager().ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) = False) Then
                Return False
            End If
            If (m_Context.PackFeatureIsLicensed(PackFeature.RiskMakerRiskAnalyzer) = False) Then
                If (Generator() <> 0) Then
                    ' Answering No keeps the dialog open so the generator can be changed.
                    ' Answering Yes accepts the unlicensed generator.
                    If (m_Context.DisplayFormYesNoQuery(Me, Localizer().Message("RandomNumberGeneratorNotSupported", Nothing, Nothing, Nothing), DXComboGenerator, Nothing) = False) Then
                        Return False
                    End If
                End If
            End If
        End If
        Return True
    End Function

    Protected Overrides Sub OnOKClick(sender As System.Object, e As System.EventArgs)
        ' DialogResult.None keeps the modal dialog open after a failed validation, and OK closes
        ' it.
        Me.DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub
    Protected Overrides Sub OnHelpClick(sender As System.Object, e As System.EventArgs)
        m_Context.DisplayHelp(HelpContext.RandomSeedDialog)
    End Sub
    Private Sub PalTLPCheckUseIndividualSeed_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles PalTLPCheckUseIndividualSeed.CheckStateChanged
        Me.UpdateDialog()
    End Sub
    Private Sub DXComboGenerator_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles DXComboGenerator.SelectedIndexChanged
        Me.UpdateDialog()
    End Sub
#End Region
    Private m_Context As RiskContext
End Class
