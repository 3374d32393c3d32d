''' <summary>
''' Contract for a wizard step: Display shows the step and returns how the wizard should proceed.
''' </summary>
Friend Interface IActWizardDialog
    Function Display() As ActivationWizardReturnCode
End Interface
