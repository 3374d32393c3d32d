' Binds the scatter-specific settings of the graph options dialog (axis standardization and
' confidence ellipses) to a ScatterGraph. The constructor localizes captions and enables each
' option group only if the graph allows it. PutValuesIntoControl copies graph values into the
' controls, DoControlValidation checks them, and GetValuesFromControl writes them back, each
' touching only the allowed groups. The confidence level is kept as a fraction on the graph but
' shown as a percentage in the combo.
Imports Galvator.DT.CoreUI

Namespace Dialog
Partial Friend Class ScatterOptionsControl
    Inherits OptionsControl

    ''' <summary>
    ''' Cached once in the constructor so that loading, validating and saving all skip the same
    ''' disallowed groups.
    ''' </summary>
    Private m_StandardizationAllowed As Boolean
    Private m_ConfidenceEllipsesAllowed As Boolean

    Public Sub New(p_Graph As Graph)
        MyBase.New(p_Graph)
        PreventRecursion = True
        InitializeComponent()
        ' Captions are assigned while PreventRecursion is raised, since setting control text
        ' happens before any graph values are loaded.
        LocalizeControl()
        PreventRecursion = False

        Dim scatterGraph = DirectCast(Graph, ScatterGraph)

        m_StandardizationAllowed = scatterGraph.StandardizationAllowed
        PalGroupStandardization.Enabled = m_StandardizationAllowed
        CheckStandardizeXValues.Enabled = m_StandardizationAllowed
        CheckStandardizeYValues.Enabled = m_StandardizationAllowed

        m_ConfidenceEllipsesAllowed = scatterGraph.ConfidenceEllipsesAllowed
        PalGroupConfidenceEllipses.Enabled = m_ConfidenceEllipsesAllowed
        LabelConfEllipseDisplayMode.Enabled = m_ConfidenceEllipsesAllowed
        ComboConfEllipseDisplayMode.Enabled = m_ConfidenceEllipsesAllowed
        LabelConfidenceLevel.Enabled = m_ConfidenceEllipsesAllowed
        ComboConfidenceLevel.Enabled = m_ConfidenceEllipsesAllowed
        ' The level items are added after enabling, so the list is present whether or not ellipses
        ' are allowed.
        ComboConfidenceLevel_Initialize()
    End Sub

    Private Sub LocalizeControl()
        AssignControlText(PalGroupStandardization)
        AssignControlText(CheckStandardizeXValues)
        AssignControlText(CheckStandardizeYValues)

        AssignControlText(PalGroupConfidenceEllipses)
        AssignControlText(LabelConfEllipseDisplayMode)
        AssignControlText(LabelConfidenceLevel)

        ' The item order Off, DataAndEllipses, EllipsesOnly is the index mapping used both ways
        ' with ConfidenceEllipseDisplayMode, so index 0 must stay Off.
        With ComboConfEllipseDisplayMode.Properties.Items
            .Clear()
            .Add(Graph.GetString("OptionsDialog_ScatterTab_ComboList_ComboConfEllipseDisplayMode_Off"))
            .Add(Graph.GetString("OptionsDialog_ScatterTab_ComboList_ComboConfEllipseDisplayMode_DataAndEllipses"))
            .Add(Graph.GetString("OptionsDialog_ScatterTab_ComboList_ComboConfEllipseDisplayMode_EllipsesOnly"))
        End With

    End Sub
    Private Sub AssignControlText(ByVal p_Control As Control)
        ' Group boxes share the label key, so "PalGroupStandardization" looks up
        ' "OptionsDialog_ScatterTab_ControlCaption_LabelStandardization".
        p_Control.Text = Graph.GetString("OptionsDialog_ScatterTab_ControlCaption_" &
                                         p_Control.Name.Replace("PalGroup", "Label"))
    End Sub

    Friend Overrides Sub PutValuesIntoControl()
        Dim scatterGraph = DirectCast(Graph, ScatterGraph)

        PreventRecursion = True

        If (m_StandardizationAllowed) Then
            CheckStandardizeXValues.Checked = scatterGraph.StandardizeXValues
            CheckStandardizeYValues.Checked = scatterGraph.StandardizeYValues
        End If

        If (m_ConfidenceEllipsesAllowed) Then
            ' Setting SelectedIndex raises the SelectedIndexChanged handler below, which then
            ' enables or disables the confidence level controls to match the loaded mode.
            ComboConfEllipseDisplayMode.SelectedIndex = CInt(scatterGraph.ConfidenceEllipseDisplayMode)
            ComboConfidenceLevel_Value = scatterGraph.ConfidenceLevel
        End If

        PreventRecursion = False

    End Sub

    Friend Overrides Sub GetValuesFromControl()
        Dim scatterGraph = DirectCast(Graph, ScatterGraph)

        ' When a group is disallowed, the graph's existing values for it are left unchanged.
        If (m_StandardizationAllowed) Then
            scatterGraph.StandardizeXValues = CheckStandardizeXValues.Checked
            scatterGraph.StandardizeYValues = CheckStandardizeYValues.Checked
        End If

        If (m_ConfidenceEllipsesAllowed) Then
            scatterGraph.ConfidenceEllipseDisplayMode = CType(ComboConfEllipseDisplayMode.SelectedIndex, ConfidenceEllipseDisplayMode)
            scatterGraph.ConfidenceLevel = ComboConfidenceLevel_Value
        End If

    End Sub

    Protected Overrides Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, ByRef errMsg As String) As Boolean
        If (m_ConfidenceEllipsesAllowed) Then
            ' Any mode other than Off (index 0) is rejected if either axis uses log scaling.
            If (Dialog.XAxisLogScale Or Dialog.YAxisLogScale) And (Not CByte(ComboConfEllipseDisplayMode.SelectedIndex) = 0) Then
                errControl = ComboConfEllipseDisplayMode
                errMsg = Graph.GetString("ValidationMessage_NoConfidenceEllipsesWithLogScaling")
                Return False
            End If

            ' The level is checked whenever ellipses are allowed, even if the mode is Off and the
            ' combo is disabled.
            If Double.IsNaN(ComboConfidenceLevel_Value) Then
                errControl = ComboConfidenceLevel
                errMsg = Graph.GetString("OptionsDialog_InvalidConfidenceLevel")
                Return False
            End If

        End If
        Return True

    End Function

    Private Sub ComboConfidenceLevel_Initialize()

        With ComboConfidenceLevel.Properties.Items
            .Clear()
            .Add("99%")
            ' Concatenating the number formats it with the current culture's decimal separator,
            ' which the getter's IsNumeric and CType also use.
            .Add(97.5 & "%")
            .Add("95%")
            .Add("90%")
        End With

    End Sub

    ''' <summary>
    ''' The combo text can be typed freely. For example, " 97.5% " is trimmed, loses its "%", parses
    ''' to 97.5 and returns 0.975. Non-numeric text, or values at or beyond 0 and 100, return NaN,
    ''' which validation reports.
    ''' </summary>
    Private Property ComboConfidenceLevel_Value As Double
        Get
            Dim levelString As String = Trim(ComboConfidenceLevel.Text)

            If levelString.EndsWith("%") Then levelString = levelString.Remove(levelString.Length - 1)

            If Not IsNumeric(levelString) Then Return Double.NaN

            Dim levelDouble As Double = CType(levelString, Double)
            If (levelDouble <= 0 Or levelDouble >= 100) Then Return Double.NaN

            Return levelDouble / 100

        End Get
        Set(value As Double)
            ' Converts the stored fraction back to a percentage, so 0.95 is shown as "95%".
            ComboConfidenceLevel.Text = (value * 100) & "%"
        End Set
    End Property

    Public Overrides ReadOnly Property HelpContextString As String
        Get
            Return "Scatter"
        End Get
    End Property

    Private Sub ComboConfEllipseDisplayMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboConfEllipseDisplayMode.SelectedIndexChanged
        ' Index 0 is Off, so the confidence level is only editable when ellipses are actually
        ' drawn.
        Dim UseCIControls As Boolean = (ComboConfEllipseDisplayMode.SelectedIndex > 0)
        LabelConfidenceLevel.Enabled = UseCIControls
        ComboConfidenceLevel.Enabled = UseCIControls
    End Sub

End Class
End Namespace
