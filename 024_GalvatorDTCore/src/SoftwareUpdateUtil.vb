''' <summary>
''' Decides whether a postponement stored in the registry is still active by reading a saved date,
''' and declares the postponement length and registry item name as constants.
''' </summary>
Public Class SoftwareUpdateUtil

    Public Const DAYS_TO_POSTPONE As Integer = 30

    Public Const POSTPONE_REGISTRY_KEY As String = "SuppressProductUpdateMessages2"

    ''' <summary>
    ''' Postponed only while the stored date is at least one whole day after now.
    ''' </summary>
    Public Shared Function IsPostponed(ByVal p_Key As String, ByVal p_ItemName As String) As Boolean
        Dim setting As String = RegistryUtil.ReadValue(p_Key, p_ItemName, "")
        If setting <> String.Empty Then
            Dim sr As OptionStringReader = New OptionStringReader(setting, "|"c, True)
            Dim nextDate As Date
            Try
                ' The first '|'-separated field is read as a double, which is turned into a date
                ' string and then a Date.
                nextDate = CDate(DateUtil.CDoubleToDateString(sr.GetNextDouble))
                Return DateDiff(DateInterval.Day, Now, nextDate) > 0
            Catch ex As System.Exception
                ' A bad value is cleared, so later calls stop at the empty check.
                RegistryUtil.WriteValue(p_Key, p_ItemName, "")
                Return False
            End Try
        Else
            Return False
        End If
    End Function

End Class
