Imports System.IO

' A desktop product context as a standalone program makes one.
Friend Class TestContext
    Inherits WinFormsProductContext
    ''' <summary>
    ''' Defaults to Product.Risk; version 8.6.1 build 42 is what the About dialog test looks for,
    ''' logging is disabled, and the test run's base directory is the last argument.
    ''' </summary>
    Public Sub New(Optional p_Product As Product = Product.Risk)
        MyBase.New(p_Product, New ProductVersion("8.6.1", 42), New DebugLog("CoreUITests.log", LogEnabledState.Disabled), AppDomain.CurrentDomain.BaseDirectory)
    End Sub

    ' Messages shown to the user, in order (each is still shown).
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Records each text before handing it to the base, so tests can compare Messages with the
    ''' exact sequence shown; the box itself still appears, which is why tests close it with a
    ''' probe.
    ''' </summary>
    Public Overrides Sub DisplayAppMessage(p_Text As String, Optional p_IgnoreDisplayAlertsOff As Boolean = False, Optional p_WindowTitle As String = Nothing)
        Messages.Add(p_Text)
        MyBase.DisplayAppMessage(p_Text, p_IgnoreDisplayAlertsOff, p_WindowTitle)
    End Sub
End Class

' What a checked-out licence reports; the About dialog only reads it.
Friend Class ReadOnlyLicense
    Inherits ProductLicense
    ''' <summary>
    ''' Fixed at construction: LicenseType is the only value a test chooses, and every other
    ''' property is a constant.
    ''' </summary>
    Private ReadOnly m_Type As ProductLicenseType
    Public Sub New(p_Type As ProductLicenseType)
        m_Type = p_Type
    End Sub
    Public Overrides ReadOnly Property LicenseType As ProductLicenseType
        Get
            Return m_Type
        End Get
    End Property
    Public Overrides ReadOnly Property AuthorizationHandle As Integer = 0
    Public Overrides ReadOnly Property Edition As ProductEdition = ProductEdition.Professional
    Public Overrides ReadOnly Property DaysUntilLicenseExpiration As Integer = 12
    Public Overrides ReadOnly Property SerialNumber As String = "SN-TEST"
    Public Overrides ReadOnly Property CustomizedName As String = ""
    Public Overrides ReadOnly Property WatermarkGraphs As Boolean = False
    Public Overrides ReadOnly Property LimitedModelSize As Boolean = False
    Public Overrides ReadOnly Property CustomApplicationsAllowed As Boolean = False
    Public Overrides ReadOnly Property GraphWatermarkText As String = ""
    Public Overrides ReadOnly Property IsBorrowedLicense As Boolean = False
    Public Overrides ReadOnly Property IsConcurrentNetworkLicense As Boolean = False
    Public Overrides ReadOnly Property ProductIsSuite As Boolean = False
    Public Overrides ReadOnly Property System As LicenseSystem = LicenseSystem.None
    ''' <summary>
    ''' Check-in and reading do nothing, while showing the authorization dialog throws, so a test
    ''' that reaches it fails at once.
    ''' </summary>
    Public Overrides Sub CheckInLicense()
    End Sub
    Public Overrides Function DisplayAuthorizationDialog() As LicenseDialogReturnStatus
        Throw New InvalidOperationException()
    End Function
    Public Overrides Sub ReadLicenseInformation()
    End Sub
End Class

' Acts on a window once the message loop has shown it; a failure closes the window and is rethrown
' by Check after the window's loop ends.
Friend Class WindowProbe(Of T As Form)
    ''' <summary>
    ''' A WinForms timer ticks only while a message loop runs, such as the modal loop of the dialog
    ''' under test, and polls every 100 ms.
    ''' </summary>
    Private ReadOnly m_Timer As New Timer() With {.Interval = 100}
    ''' <summary>
    ''' Set on the UI thread by the tick handler and read by Check once the window's loop has
    ''' returned.
    ''' </summary>
    Private m_Failure As Exception

    Public Sub New(p_Action As Action(Of T))
        AddHandler m_Timer.Tick, Sub()
                                     ' Takes the first visible open form of type T; until one is
                                     ' shown the tick returns and polling goes on.
                                     Dim l_Form As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                     If l_Form Is Nothing Then Return
                                     ' Stopped before acting so the action runs once, even if it
                                     ' outlasts the interval or opens further windows.
                                     m_Timer.Stop()
                                     Snapshot(GetType(T).Name)
                                     Try
                                         p_Action(l_Form)
                                     Catch ex As Exception
                                         m_Failure = ex
                                         ' Closing ends the window's loop so the call that showed
                                         ' it returns and Check can rethrow the failure.
                                         l_Form.Close()
                                     End Try
                                 End Sub
        m_Timer.Start()
    End Sub

    Public Sub Check()
        ' Disposing ends polling when no window ever appeared; a failure is rethrown with the
        ' original as its inner exception.
        m_Timer.Dispose()
        If m_Failure IsNot Nothing Then Throw New Exception("In the window: " & m_Failure.Message, m_Failure)
    End Sub

    ' With COREUI_FBDIR set (the -fbdir of the Xvfb display) the screen is kept as <name>.xwd.
    Private Shared Sub Snapshot(p_Name As String)
        ' Without the variable nothing is copied; otherwise pending messages are processed first
        ' so the painted window is on screen, and an earlier snapshot of that name is overwritten.
        Dim l_Dir As String = Environment.GetEnvironmentVariable("COREUI_FBDIR")
        If String.IsNullOrEmpty(l_Dir) Then Return
        Application.DoEvents()
        File.Copy(Path.Combine(l_Dir, "Xvfb_screen0"), Path.Combine(l_Dir, p_Name & ".xwd"), True)
    End Sub
End Class

Friend Module Find
    Public Function Named(Of T As Control)(p_Parent As Control, p_Name As String) As T
        ' Searches every descendant; Single throws when the name matches no control or several,
        ' and the cast throws on a control of another type.
        Return CType(p_Parent.Controls.Find(p_Name, True).Single(), T)
    End Function

    ' A left click as the mouse gives it.
    Public Sub Click(p_Control As Control)
        ' Invokes the protected OnMouseClick by reflection with a left click at (2, 2), raising
        ' MouseClick handlers without moving the real pointer.
        GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(p_Control, {New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0)})
    End Sub
End Module
