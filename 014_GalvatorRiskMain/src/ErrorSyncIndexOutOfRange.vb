''' <summary>
''' Thrown when a time series' sync index lies outside the range of data it can be synchronized to
''' (TSUtil; the too-short case throws DT.TimeSeries.ErrorSyncDataTooShort).
''' </summary>
Public Class ErrorSyncIndexOutOfRange
    Inherits Exception

    Public Sub New(p_Message As String)
        MyBase.New(p_Message)
    End Sub

End Class
