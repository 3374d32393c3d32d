''' <summary>
''' Status column of a table. It tracks which of the Left, Center and Right icon positions are
''' in use.
''' </summary>
Public Class RiskFieldInfoStatus
    Inherits RiskFieldInfo

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context, RiskFieldCommonType.Status)
        Caption = ""
        _ActiveLocations = New Dictionary(Of RiskTableStatusLocation, Boolean)
        ' Reset fills the three locations, so the dictionary is never empty after
        ' construction.
        Reset()
    End Sub

    Private _ActiveLocations As Dictionary(Of RiskTableStatusLocation, Boolean)
    ''' <summary>
    ''' Returns the live dictionary. Callers turn positions on by setting these flags, and any
    ''' key they add also counts in the width and count.
    ''' </summary>
    Public ReadOnly Property ActiveLocations As IDictionary(Of RiskTableStatusLocation, Boolean)
        Get
            Return _ActiveLocations
        End Get
    End Property

    ''' <summary>
    ''' Adds DEFAULT_WIDTH per active position, so two active positions give 2 × DEFAULT_WIDTH.
    ''' With none active it returns 0, while Reset sets Width to DEFAULT_WIDTH.
    ''' </summary>
    Public Function GetBestWidth() As Integer
        Dim v_Result As Integer
        For Each v_Value As Boolean In ActiveLocations.Values
            If v_Value Then
                v_Result = v_Result + DEFAULT_WIDTH
            End If
        Next
        Return v_Result
    End Function

    ''' <summary>
    '''     The total number of currently active status icon images in the field.
    ''' </summary>
    ''' <returns>
    '''     The total number of currently active status icon images in the field.
    ''' </returns>
    Public Function GetActiveCount() As Integer
        Dim v_Result As Integer
        For Each v_Value As Boolean In ActiveLocations.Values
            If v_Value Then
                v_Result = v_Result + 1
            End If
        Next
        Return v_Result
    End Function

    ''' <summary>
    '''     The status field is reset to zero image positions.  All locations are 
    '''         inactive.
    ''' </summary>
    Public Sub Reset()
        ' Clear must come first. Dictionary.Add throws on a key that is already present.
        ActiveLocations.Clear()
        ActiveLocations.Add(RiskTableStatusLocation.Left, False)
        ActiveLocations.Add(RiskTableStatusLocation.Center, False)
        ActiveLocations.Add(RiskTableStatusLocation.Right, False)
        MyBase.Width = RiskFieldInfoStatus.DEFAULT_WIDTH
    End Sub
End Class
