' A dialog tab control that edits a scatter graph's standardization and confidence-ellipse
' settings. The constructor builds and localizes the controls with PreventRecursion raised. It
' then enables each option group only when the graph permits it, and caches those two permissions
' so that every later read, write and validation skips a disallowed group. PutValuesIntoControl
' copies graph values into the controls, and GetValuesFromControl writes them back.
' DoControlValidation checks the ellipse settings against the dialog's axis log-scale choices. The
' confidence level is held as a fraction of 1 in the graph and as percentage text in the combo
' box.
Imports Galvator.DecisionTools.Core

Namespace Dialog

  ''' ---------------------------------------------------------------------------------------
  ''' <summary>
  '''   Scatter graph dialog: options control.
  ''' </summary>
  ''' <threadsafety static="True" instance="False"/>
  ''' ---------------------------------------------------------------------------------------
  Friend Class ScatterOptionsControl
    Inherits OptionsControl

    ''' <summary>
    ''' Read from the graph in the constructor. When it is False, the standardization checkboxes are
    ''' disabled and are neither filled from nor written to the graph.
    ''' </summary>
    Private m_StandardizationAllowed As Boolean
    Private m_ConfidenceEllipsesAllowed As Boolean

    Sub New(ByVal p_Graph As Graph)
      MyBase.New(p_Graph)

      Me.PreventRecursion = True
      InitializeComponent()
      LocalizeControl()
      Me.PreventRecursion = False

      ' DirectCast throws InvalidCastException if the graph handed to the constructor is not a
      ' ScatterGraph.
      Dim l_ScatterGraph As ScatterGraph = DirectCast(Me.Graph, ScatterGraph)

      'Standardization options
      m_StandardizationAllowed = l_ScatterGraph.StandardizationAllowed
      Me.LabelStandardization.Enabled = m_StandardizationAllowed
      Me.CheckStandardizeXValues.Enabled = m_StandardizationAllowed
      Me.CheckStandardizeYValues.Enabled = m_StandardizationAllowed

      'EllipsesConfidence options
      m_ConfidenceEllipsesAllowed = l_ScatterGraph.ConfidenceEllipsesAllowed
      Me.LabelConfidenceEllipses.Enabled = m_ConfidenceEllipsesAllowed
      Me.LabelConfEllipseDisplayMode.Enabled = m_ConfidenceEllipsesAllowed
      Me.ComboConfEllipseDisplayMode.Enabled = m_ConfidenceEllipsesAllowed
      Me.LabelConfidenceLevel.Enabled = m_ConfidenceEllipsesAllowed
      Me.ComboConfidenceLevel.Enabled = m_ConfidenceEllipsesAllowed
      ' The level list is filled even when the ellipse options are disabled.
      Me.ComboConfidenceLevel_Initialize()

    End Sub

    Private Sub LocalizeControl()

      'Standardization options
      AssignControlText(Me.LabelStandardization)
      AssignControlText(Me.CheckStandardizeXValues)
      AssignControlText(Me.CheckStandardizeYValues)

      'EllipsesConfidence options
      AssignControlText(Me.LabelConfidenceEllipses)
      AssignControlText(Me.LabelConfEllipseDisplayMode)
      AssignControlText(Me.LabelConfidenceLevel)

      'Assign the combo-elements of the ComboConfEllipseDisplayMode:
      With Me.ComboConfEllipseDisplayMode.Items
        ' Item order is significant: indices 0, 1 and 2 are cast directly to and from
        ' ConfidenceEllipseDisplayMode, and validation treats index 0 as Off.
        .Clear()
        .Add(Me.Graph.GetString("OptionsDialog_ScatterTab_ComboList_ComboConfEllipseDisplayMode_Off"))
        .Add(Me.Graph.GetString("OptionsDialog_ScatterTab_ComboList_ComboConfEllipseDisplayMode_DataAndEllipses"))
        .Add(Me.Graph.GetString("OptionsDialog_ScatterTab_ComboList_ComboConfEllipseDisplayMode_EllipsesOnly"))
      End With

    End Sub

    Private Sub AssignControlText(ByVal p_Control As Control)
      ' The resource key is built from the control's Name, so CheckStandardizeXValues reads
      ' "OptionsDialog_ScatterTab_ControlCaption_CheckStandardizeXValues". Renaming a control
      ' therefore needs a matching resource key.
      p_Control.Text = Me.Graph.GetString("OptionsDialog_ScatterTab_ControlCaption_" & p_Control.Name)
    End Sub

    Friend Overrides Sub PutValuesIntoControl()
      Dim l_Graph As ScatterGraph = DirectCast(Me.Graph, ScatterGraph)

      Me.PreventRecursion = True

      'Standardization options
      If m_StandardizationAllowed Then
        Me.CheckStandardizeXValues.Checked = l_Graph.StandardizeXValues
        Me.CheckStandardizeYValues.Checked = l_Graph.StandardizeYValues
      End If

      'EllipsesConfidence options
      If m_ConfidenceEllipsesAllowed Then
        ' The enum value is used directly as the list index, which depends on the item order set
        ' in LocalizeControl.
        Me.ComboConfEllipseDisplayMode.SelectedIndex = CByte(l_Graph.ConfidenceEllipseDisplayMode)
        ' The setter shows the fraction as a percentage, for example 0.95 becomes "95%".
        Me.ComboConfidenceLevel_Value = l_Graph.ConfidenceLevel
      End If

      Me.PreventRecursion = False
    End Sub

    Friend Overrides Sub GetValuesFromControl()
      Dim l_Graph As ScatterGraph = DirectCast(Me.Graph, ScatterGraph)

      'Standardization options
      If m_StandardizationAllowed Then
        l_Graph.StandardizeXValues = Me.CheckStandardizeXValues.Checked
        l_Graph.StandardizeYValues = Me.CheckStandardizeYValues.Checked
      End If

      'EllipsesConfidence options
      If m_ConfidenceEllipsesAllowed Then
        ' This is the inverse of the index mapping in PutValuesIntoControl and depends on the same
        ' item order.
        l_Graph.ConfidenceEllipseDisplayMode = CType(CByte(Me.ComboConfEllipseDisplayMode.SelectedIndex), ConfidenceEllipseDisplayMode)
        ' The getter yields NaN for unparsable or out-of-range text; DoControlValidation reports
        ' that case as an error.
        l_Graph.ConfidenceLevel = Me.ComboConfidenceLevel_Value
      End If

    End Sub

    ''' <summary>
    ''' At the first failed check it returns False and puts the offending control and a localized
    ''' message in the ByRef arguments. When ellipses are not allowed, nothing is checked and the
    ''' result is True.
    ''' </summary>
    Protected Overrides Function DoControlValidation(ByRef errControl As Control, ByRef errMsg As String) As Boolean

      'Validate EllipsesConfidence options
      If m_ConfidenceEllipsesAllowed Then

        'It does not make sense to use log-scaling and display confidence ellipses 
        If (Me.Dialog.XAxisLogScale Or Me.Dialog.YAxisLogScale) And (CByte(Me.ComboConfEllipseDisplayMode.SelectedIndex) <> 0) Then
          errControl = Me.ComboConfEllipseDisplayMode
          errMsg = Graph.GetString("ValidationMessage_NoConfidenceEllipsesWithLogScaling")
          Return False
        End If

        'Is the ConfidenceLevel valid?
        If Double.IsNaN(Me.ComboConfidenceLevel_Value) Then
          errControl = Me.ComboConfidenceLevel
          errMsg = Graph.GetString("OptionsDialog_InvalidConfidenceLevel")
          Return False
        End If

      End If

      Return True   'no error occured
    End Function

#Region " Methods 'ComboConfidenceLevel' "

    Private Sub ComboConfidenceLevel_Initialize()
      With Me.ComboConfidenceLevel
        With .Items
          .Clear()
          .Add("99%")
          ' Concatenating the number converts it with the current culture, so the separator may
          ' appear as "97,5%". IsNumeric and CDbl in the getter parse it under that same culture.
          .Add(97.5 & "%")
          .Add("95%")
          .Add("90%")
        End With
      End With
    End Sub

    Private Property ComboConfidenceLevel_Value() As Double
      Get
        With Me.ComboConfidenceLevel
          Dim l_TrimmedText As String = Trim(.Text)
          'remove "%" sign if present
          If l_TrimmedText.EndsWith("%") Then
            l_TrimmedText = l_TrimmedText.Remove(l_TrimmedText.Length - 1)
          End If

          'check validity: text has to be numeric, value between 0 and 100
          If (Not IsNumeric(l_TrimmedText)) Then
            Return Double.NaN
          End If
          Dim l_Value As Double = CDbl(l_TrimmedText)
          ' Both bounds are exclusive, so "0%" and "100%" are rejected. For example "97.5%"
          ' becomes 97.5 and the getter returns 0.975.
          If l_Value <= 0 Or l_Value >= 100 Then
            Return Double.NaN
          End If

          'value is OK
          Return l_Value / 100
        End With
      End Get
      Set(ByVal Value As Double)
        With Me.ComboConfidenceLevel
          ' The fraction is written as percentage text, for example 0.95 becomes "95%", and the
          ' getter reverses the conversion.
          .Text = CStr(Value * 100) & "%"
        End With
      End Set
    End Property

#End Region

#Region " Help-Context String "

    Public Overrides ReadOnly Property HelpContextString() As String
      Get
        Return "Scatter"
      End Get
    End Property

#End Region

  End Class

End Namespace
