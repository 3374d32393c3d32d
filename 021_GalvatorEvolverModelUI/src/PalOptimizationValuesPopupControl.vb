Imports Galvator.DT.Core

''' <summary>
''' The drop-down of the adjustable cells' Values column: any value, integers only, or values a fixed step apart.
''' </summary>
Public Class PalOptimizationValuesPopupControl
    Inherits UserControl

    ''' <summary>
    ''' Used only by ValidatePopup, which casts it to WinFormsProductContext to show its error on
    ''' the owning form.
    ''' </summary>
    Private ReadOnly m_Context As ProductContext
    Private ReadOnly m_Any As New RadioButton With {.Text = "Any value", .AutoSize = True, .Checked = True}
    Private ReadOnly m_Integer As New RadioButton With {.Text = "Integer", .AutoSize = True}
    Private ReadOnly m_Discrete As New RadioButton With {.Text = "Discrete, step size:", .AutoSize = True}
    ''' <summary>
    ''' Starts disabled and is enabled only while m_Discrete is checked, through the handler added
    ''' in the constructor.
    ''' </summary>
    Private ReadOnly m_StepSize As New TextBox With {.Width = 80, .Enabled = False}

    Public Sub New(p_Context As ProductContext)
        m_Context = p_Context
        Dim l_Layout As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}
        Dim l_StepRow As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
        l_StepRow.Controls.AddRange(New Control() {m_Discrete, m_StepSize})
        l_Layout.Controls.AddRange(New Control() {m_Any, m_Integer, l_StepRow})
        Controls.Add(l_Layout)
        MinimumSize = New Size(220, 90)
        Size = MinimumSize
        ' Keeps the step box editable only in discrete mode; its text stays when it is disabled,
        ' but GetState ignores it then.
        AddHandler m_Discrete.CheckedChanged, Sub() m_StepSize.Enabled = m_Discrete.Checked
    End Sub

    ''' <summary>Shows a range's setting: a step size above 0 means discrete values.</summary>
    Public Sub SetState(p_IsInteger As Boolean, p_DiscreteStepSize As Double)
        ' Example: SetState(True, 0.5) puts "0.5" in the box and checks Discrete, so Integer and
        ' Any end unchecked; SetState(True, 0) clears the box and checks Integer.
        m_StepSize.Text = If(p_DiscreteStepSize > 0, p_DiscreteStepSize.ToString(), "")
        m_Discrete.Checked = p_DiscreteStepSize > 0
        ' Discrete takes precedence over the integer flag, and Any is checked only when neither of
        ' the others is.
        m_Integer.Checked = p_IsInteger AndAlso Not m_Discrete.Checked
        m_Any.Checked = Not (m_Integer.Checked OrElse m_Discrete.Checked)
    End Sub

    ''' <summary>False, with the reason shown, when discrete values are chosen without a positive step size.</summary>
    Public Function ValidatePopup() As Boolean
        If Not m_Discrete.Checked Then Return True
        Dim l_Step As Double
        ' Text such as "0", "-2" or "abc" fails here; parsing uses the current culture.
        If Double.TryParse(m_StepSize.Text, l_Step) AndAlso l_Step > 0 Then Return True
        CType(m_Context, Galvator.DT.CoreUI.WinFormsProductContext).DisplayFormError(FindForm(), m_Context.CommonString(CommonString.InvalidValue))
        Return False
    End Function

    ''' <summary>
    ''' Call after ValidatePopup returns True, because Double.Parse throws when Discrete is checked
    ''' and the step text is not a number; a step size of 0 means not discrete, as in SetState.
    ''' </summary>
    Public Sub GetState(ByRef p_IsInteger As Boolean, ByRef p_DiscreteStepSize As Double)
        p_IsInteger = m_Integer.Checked
        p_DiscreteStepSize = If(m_Discrete.Checked, Double.Parse(m_StepSize.Text), 0)
    End Sub

End Class
