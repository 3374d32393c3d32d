' Adapts the shared telemetry base class to an Excel add-in, using the add-in context and a
' localized string server that the constructor sets up once. The overrides supply the
' product-specific parts: Excel version and process bitness, the permission prompt, and the
' information message. The public RecordEvent methods turn a common category into its text name
' and pass it, with a fixed event name, to the base class's simple event recorder. Legacy usage
' counts go to the license object instead.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Public MustInherit Class AddinTelemetry
    Inherits PrisalinTelemetry
    Private m_AddinContext As AddinContext
    Private m_StringServer As StringServer

    Protected Sub New(p_Context As AddinContext)
        MyBase.New(p_Context)
        m_AddinContext = p_Context
        ' Every message this class shows is read from this product-category string server.
        m_StringServer = m_AddinContext.CreateStringServer(LocalizedStringCategory.Product, "DT_AddinTelemetry")
    End Sub

    Protected Overrides Sub RecordProductProperties()
        ' Any exception while gathering properties is written to the debug log and swallowed, so
        ' the override never throws.
        Try
            MyBase.RecordProductProperties()
            Dim xlVersion As String = XLApplication.VersionName(XLApplication.VersionBetter(m_AddinContext.AddinWorkbook))
            ' Bitness comes from the running process, not the operating system, so 32-bit Excel on
            ' 64-bit Windows reports "x86".
            MyBase.RecordExcelProperties(xlVersion, If(Environment.Is64BitProcess, "x64", "x86"))
        Catch ex As Exception
            m_AddinContext.DebugLog.WriteText("Telemetry: Error recording custom product properties.")
        End Try
    End Sub

    Protected Overrides Function DisplayPermissionQueryToUser() As PrisalinTelemetryPermission
        Dim Message As String = m_StringServer.ResourceString("Message_TelemetryAuthorizationHeader", m_AddinContext.ProductName)
        Message &= vbCrLf & vbCrLf & m_StringServer.ResourceString("Message_TelemetryAuthorizationQuestion")
        ' The current permission adds a line saying telemetry is disabled or enabled; any other
        ' state leaves only the header and the question.
        Select Case (MyBase.Permission)
            Case PrisalinTelemetryPermission.Refused
                Message &= vbCrLf & vbCrLf & m_StringServer.ResourceString("Message_TelemetryAuthorizationDisabled")
            Case PrisalinTelemetryPermission.Granted
                Message &= vbCrLf & vbCrLf & m_StringServer.ResourceString("Message_TelemetryAuthorizationEnabled")
        End Select
        ' ReturnTrue is the action passed for when alerts are off; a True answer maps to Granted,
        ' and only False maps to Refused.
        If m_AddinContext.DisplayAppYesNoQuery(Message, DisplayAlertsOffQueryAction.ReturnTrue, m_AddinContext.ProductName) = False Then
            Return PrisalinTelemetryPermission.Refused
        Else
            Return PrisalinTelemetryPermission.Granted
        End If
    End Function

    Public Overrides Sub StopTelemetryAtProductShutdown()
        MyBase.StopTelemetryAtProductShutdown()
    End Sub

    Protected Overrides Sub DisplayTelemetryInfoMessage()
        Dim Message As String
        ' Trial licenses get a dedicated trial text; all other licenses get the same header line
        ' used in the permission query.
        If m_AddinContext.LicenseType = ProductLicenseType.Trial Then
            Message = m_StringServer.ResourceString("Message_TelemetryAuthorizationTrial")
        Else
            Message = m_StringServer.ResourceString("Message_TelemetryAuthorizationHeader", m_AddinContext.ProductName)
        End If
        m_AddinContext.DisplayAppMessage(Message)
    End Sub


    ''' <summary>
    ''' Any unlisted category yields an empty string, which would then be recorded as the event
    ''' category.
    ''' </summary>
    Private Function CategoryToText(category As CommonCategory) As String
        Select Case category
            Case CommonCategory.Application : Return "Application"
            Case CommonCategory.Utilities : Return "Utilities"
            Case CommonCategory.Examples : Return "Examples"
            Case CommonCategory.WelcomeScreen : Return "WelcomeScreen"
            Case Else
                Return ""
        End Select
    End Function

    Public Sub RecordEvent_Command(p_CommandOrigin As CommandUIClassification, p_CommandString As String)
    End Sub

    Public Sub RecordEvent_Application_DisplayNotification(notificationName As String)
    End Sub
    Public Sub RecordEvent_Application_ShowAboutDialog()
        MyBase.RecordEventSimple(CategoryToText(CommonCategory.Application), "ShowAboutDialog")
    End Sub
    Public Sub RecordEvent_Application_CheckForUpdates()
        MyBase.RecordEventSimple(CategoryToText(CommonCategory.Application), "CheckForUpdates")
    End Sub

    Public Sub RecordEvent_Utilities_UnloadAddIn()
        MyBase.RecordEventSimple(CategoryToText(CommonCategory.Utilities), "UnloadAddin")
    End Sub

    Public Sub RecordEvent_Examples_OpenLocal(fileName As String)
        MyBase.RecordEventSimple(CategoryToText(CommonCategory.Examples), "OpenLocal")
    End Sub
    Public Sub RecordEvent_Examples_OpenWeb()
        MyBase.RecordEventSimple(CategoryToText(CommonCategory.Examples), "OpenWeb")
    End Sub

    Public Sub RecordEvent_WelcomeScreen_Display()
        MyBase.RecordEventSimple(CategoryToText(CommonCategory.WelcomeScreen), "Display")
    End Sub


    ''' <summary>
    ''' This bypasses the base telemetry pipeline and forwards straight to the license object; each
    ''' call adds 1 unless another increment is given.
    ''' </summary>
    Public Sub LegacyTelemetry_IncrementUsageCount(p_FeatureName As String, Optional p_Increment As Integer = 1)
        m_AddinContext.License.LegacyTelemetry_IncrementUsageCount(p_FeatureName, p_Increment)
    End Sub

End Class
