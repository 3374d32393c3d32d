Option Strict On

Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil

''' <summary>
''' A bar in a sensitivity tornado chart. Its extent is held as lower and upper values measured
''' from the baseline, with an optional label for each end.
''' </summary>
Public Class TornadoBar

  ''' <summary>
  ''' Builds a bar on one side of the baseline. A negative value becomes the lower end, zero
  ''' becomes the upper end, and the label goes on the lower side. Zero or a positive value
  ''' becomes the upper end, with zero as the lower end. Example: -3 gives LowerValue -3,
  ''' UpperValue 0 and BarSize 3.
  ''' </summary>
  Public Sub New(p_InputIndex As Integer, _
                 p_InputName As String, _
                 p_OneSidedValue As Double, _
                 Optional p_AdditionalLabel As String = Nothing)

    _InputIndex = p_InputIndex
    Me.InputName = p_InputName
    If p_OneSidedValue < 0 Then
      _LowerValue = p_OneSidedValue
      _UpperValue = 0
      _AdditionalLowerLabel = p_AdditionalLabel
    Else
      _LowerValue = 0
      _UpperValue = p_OneSidedValue
      _AdditionalUpperLabel = p_AdditionalLabel
    End If
    ' One-sided bars always get Custom shading.
    _ShadingStyle = TornadoBarShadingStyle.None
  End Sub


  ''' <summary>
  ''' Values are stored exactly as given. When p_LowerValue exceeds p_UpperValue, BarSize comes
  ''' out negative.
  ''' </summary>
  Public Sub New(p_InputIndex As Integer, _
                 p_InputName As String, _
                 p_LowerValue As Double, _
                 p_UpperValue As Double, _
                 Optional p_ShadingStyle As TornadoBarShadingStyle = TornadoBarShadingStyle.None, _
                 Optional p_AdditionalLowerLabel As String = Nothing, _
                 Optional p_AdditionalUpperLabel As String = Nothing)

    _InputIndex = p_InputIndex
    Me.InputName = p_InputName
    _LowerValue = p_LowerValue
    _UpperValue = p_UpperValue
    _ShadingStyle = p_ShadingStyle
    _AdditionalLowerLabel = p_AdditionalLowerLabel
    _AdditionalUpperLabel = p_AdditionalUpperLabel
  End Sub


  Public ReadOnly Property InputIndex As Integer
    Get
      Return _InputIndex
    End Get
  End Property
  Private _InputIndex As Integer


  Public Property InputName As String


  ' LowerValue and UpperValue are from the root (or baseline) value until the bar ends.  
  ' So, even if LowerValue and UpperValue are both say positive, the bars will begin 
  ' at LowerValue and LowerValue + BarSize
  Public ReadOnly Property LowerValue As Double
  Public ReadOnly Property UpperValue As Double


  Public ReadOnly Property ShadingStyle As TornadoBarShadingStyle
    Get
      Return _ShadingStyle
    End Get
  End Property
  Private _ShadingStyle As TornadoBarShadingStyle


  Public ReadOnly Property AdditionalLowerLabel As String
    Get
      Return _AdditionalLowerLabel
    End Get
  End Property
  Private _AdditionalLowerLabel As String = Nothing
  Public ReadOnly Property AdditionalUpperLabel As String
    Get
      Return _AdditionalUpperLabel
    End Get
  End Property
  Private _AdditionalUpperLabel As String = Nothing


  ''' <summary>An object available to hold additional data about the bar.  Any type of
  ''' object can be put here.  Example:  a control might set this to a reference to
  ''' some other object, like a "range", allowing for easy reference when hit testing.</summary>
  Public Property HitTestTag As Object = Nothing


  ''' <summary>The size of the bar; that is, the difference between its upper and lower
  ''' values.</summary>
  Public ReadOnly Property BarSize As Double
    Get
      ' Example: LowerValue -2 and UpperValue 5 give a size of 7.
      Return UpperValue - LowerValue
    End Get
  End Property

End Class
