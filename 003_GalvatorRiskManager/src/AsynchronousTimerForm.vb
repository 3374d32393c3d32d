''' <summary>
''' A hidden form whose timer calls RiskApplication.AsynchronousTimerFired on Excel's thread, so that work left
''' for later (known workbooks, window updates) is done between Excel's own events.
''' </summary>
Public Class AsynchronousTimerForm
    Inherits Form

    Private WithEvents m_Timer As New Timer With {.Interval = 1000}

    Public Sub New()
        ShowInTaskbar = False
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.Manual
        Location = New Point(-32000, -32000)
        Size = New Size(1, 1)
        Opacity = 0
    End Sub

    Public Property TimerEnabled As Boolean
        Get
            Return m_Timer.Enabled
        End Get
        Set(value As Boolean)
            m_Timer.Enabled = value
        End Set
    End Property

    Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
        If g_Application IsNot Nothing Then g_Application.AsynchronousTimerFired()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        m_Timer.Dispose()
        MyBase.OnFormClosed(e)
    End Sub

End Class
