''' <summary>
''' Tracks which of the left, center and right status locations are switched on for a status field,
''' and derives a width and a count from those flags. Reset puts all three back to off and the width
''' back to DEFAULT_WIDTH.
''' </summary>
Public Class EvolverFieldInfoStatus
  Inherits EvolverFieldInfo

  Public Sub New(ByVal p_Context As EvolverContext)
    MyBase.New(p_Context, EvolverFieldCommonType.Status)
    Caption = ""
    ' The dictionary must exist before Reset runs, because Reset clears and refills it.
    _ActiveLocations = New Dictionary(Of EvolverTableStatusLocation, Boolean)
    Reset()
  End Sub

  Private ReadOnly _ActiveLocations As Dictionary(Of EvolverTableStatusLocation, Boolean)
  Public ReadOnly Property ActiveLocations As IDictionary(Of EvolverTableStatusLocation, Boolean)
    Get
      Return _ActiveLocations
    End Get
  End Property

  ''' <summary>
  ''' Adds DEFAULT_WIDTH for each true flag, so two active locations give twice DEFAULT_WIDTH and
  ''' none gives 0.
  ''' </summary>
  Public Function GetBestWidth() As Integer
    Dim r As Integer
    For Each b In ActiveLocations.Values
      If b Then
        r += DEFAULT_WIDTH
      End If
    Next
    Return r
  End Function

  Public Function GetActiveCount() As Integer
    Dim r As Integer
    For Each b In ActiveLocations.Values
      If b Then
        r += 1
      End If
    Next
    Return r
  End Function

  Public Sub Reset()
    ActiveLocations.Clear()
    ActiveLocations.Add(EvolverTableStatusLocation.Left, False)
    ActiveLocations.Add(EvolverTableStatusLocation.Center, False)
    ActiveLocations.Add(EvolverTableStatusLocation.Right, False)
    Width = DEFAULT_WIDTH
  End Sub

End Class
