''' <summary>
''' Holds how a scatter graph highlights scenarios, and the mode is fixed by whichever constructor
''' runs. The parameterless constructor disables highlighting with mode None. The settings
''' constructor stores a clone of the sensitivity settings it is given, while the scenario
''' constructor keeps the passed reference. SerializeToString writes the mode as an integer and the
''' Enabled flag, separated by commas, then appends the serialized payload for the two modes that
''' carry one. Mode None adds nothing further.
''' </summary>
Public Class ScatterGraphHighlightOptions

    Public ReadOnly Property HighlightMode As ScatterGraphScenarioHighlightMode
    Public Property Enabled As Boolean
    Public ReadOnly Property ConditionalSensitivitySettings As SensitivitySettings
    Public ReadOnly Property UserScenario As ScenarioDefinition

    Public Sub New()
        Enabled = False
        Me._HighlightMode = ScatterGraphScenarioHighlightMode.None

    End Sub

    Public Sub New(ByVal p_ConditionalSensitivitySettings As SensitivitySettings)
        Enabled = True
        Me._HighlightMode = ScatterGraphScenarioHighlightMode.ConditionalSensitivity
        Me._ConditionalSensitivitySettings = p_ConditionalSensitivitySettings.Clone

    End Sub

    Public Sub New(ByVal p_Scenario As ScenarioDefinition)
        Enabled = True
        Me._HighlightMode = ScatterGraphScenarioHighlightMode.UserScenario
        Me._UserScenario = p_Scenario

    End Sub

    Friend Function SerializeToString() As String

        Dim l_Str As String = CInt(HighlightMode) & "," & Galvator.DT.Core.StringUtil.BoolToSerializedString(Me.Enabled)

        Select Case Me.HighlightMode
            Case ScatterGraphScenarioHighlightMode.ConditionalSensitivity
                l_Str = l_Str & "," & Me.ConditionalSensitivitySettings.SerializeToString
            Case ScatterGraphScenarioHighlightMode.UserScenario
                l_Str = l_Str & "," & Me.UserScenario.SerializeToString
            Case ScatterGraphScenarioHighlightMode.None
        End Select

        Return l_Str

    End Function

End Class
