' Parses the positional command-line arguments into the global startup configuration, initializes
' the library, logs the arguments and makes the process DPI aware. It then starts a 2-second timer
' that pings the parent window and closes the active form once that window stops answering. Any
' startup failure is logged when possible and ends the process with exit code 0. A second launch
' only forwards one flag to an open QuickInfoForm, and shutdown stops the timer, frees the library
' and releases the globals.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Namespace My

    Partial Class MyApplication

#Region "Windows API Stuff"

        Public Const SMTO_BLOCK = &H1
        Public Const SMTO_ABORTIFHUNG = &H2
        Public Const WM_NULL = &H0
        Public Const WM_CLOSE = &H10
        Public Const PROCESS_ALL_ACCESS As Integer = &H1F0FFF

        Declare Function SetProcessDPIAware Lib "user32.dll" () As Boolean
        ''' <summary>
        ''' The ANSI entry point is used; a return value of zero means the message failed or timed
        ''' out.
        ''' </summary>
        Declare Function SendMessageTimeout Lib "user32" Alias "SendMessageTimeoutA" (ByVal hwnd As Integer,
                                                                                      ByVal msg As Integer,
                                                                                      ByVal wParam As Integer,
                                                                                      ByVal lParam As Integer,
                                                                                      ByVal fuFlags As Integer,
                                                                                      ByVal uTimeout As Integer,
                                                                                      ByVal pdwResult As Integer) As Integer

#End Region

#Region "Local Variables"
#End Region

#Region "Application Events"

        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Element 0 is the executable path, so the configuration reads indexes 1 to 16. A
            ' missing argument or a failed CInt, CBool, CDate or CLng conversion throws, and the
            ' catch below turns that into a silent exit.
            Dim args() As String = Environment.GetCommandLineArgs()

            Try
                g_Configuration = New SoftwareUpdaterStartupConfiguration(args(1), args(2), CStr(args(3)), CInt(args(4)), args(5), CInt(args(6)),
                                                                          CBool(args(7)), CDate(args(8)), CInt(args(9)), args(10),
                                                                          CInt(args(11)), CBool(args(12)), CBool(args(13)), CBool(args(14)), CLng(args(15)), CInt(args(16)))

                InitializeLibrary(g_Configuration.Product, g_Configuration.CurrentVersion, g_Configuration.ParentHwnd, g_Configuration.Language)
                Localization.DebugMode = g_Configuration.DebugLocalization

                g_DebugLog.WriteText(String.Format("Startup Arguments: {0}" & vbNewLine, Join(args, " ")))
                g_DebugLog.WriteText(String.Format("Startup Mode: UpdateUsesFullUI = {0}", g_Configuration.UpdateUsesFullUI), True)
                g_DebugLog.WriteDivider(True)

                SetProcessDPIAware()

                ' A zero ProcessID is treated as invalid, and the thrown exception routes through
                ' the same exit path as a parse failure.
                If g_Configuration.ProcessID = 0 Then
                    g_DebugLog.WriteText("Shutting Down, Invalid ProcessID")
                    Throw New ArgumentException("ParentHwnd")
                End If

                ' The parent check runs every 2000 ms until shutdown stops the timer.
                g_Timer.Interval = 2000
                g_Timer.Enabled = True
                g_Timer.Start()
                AddHandler g_Timer.Elapsed, AddressOf ShutDownAppIfParentHandleIsInvalid

            Catch ex As Exception
                ' g_DebugLog is tested for Nothing because the exception may occur before logging
                ' is available.
                If g_DebugLog IsNot Nothing Then g_DebugLog.WriteText(String.Format("Startup Exception - {0} ", ex.Message))
                Environment.Exit(0)
            End Try
        End Sub

        Private Sub ShutDownAppIfParentHandleIsInvalid()
            Dim result As Integer
            ' WM_NULL performs no action, so a zero result within the 1000 ms timeout means the
            ' parent window is gone or unresponsive.
            If SendMessageTimeout(g_Configuration.ParentHwnd, WM_NULL, 0, 0, 0, 1000, result) = 0 Then
                ' BeginInvoke queues the close on the form's own thread instead of running it from
                ' the timer callback.
                g_ActiveForm.BeginInvoke(
                    Sub()
                        If g_ActiveForm IsNot Nothing Then g_ActiveForm.Close()
                    End Sub
                )
            End If
        End Sub

        Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            g_DebugLog.WriteText("Second Instance attempting to start.")

            ' Only a QuickInfoForm reacts to a second launch; any other form leaves the new
            ' command line ignored.
            If TypeOf g_ActiveForm Is QuickInfoForm Then
                CType(g_ActiveForm, QuickInfoForm).QuickInfoForm_Direct(CBool(e.CommandLine(12)))
            End If
        End Sub

        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shutdown
            ' The timer is stopped and disposed only while it is still enabled.
            If g_Timer IsNot Nothing AndAlso g_Timer.Enabled Then
                g_Timer.Stop()
                g_Timer.Dispose()
            End If

            FreeLibrary()

            g_DebugLog.IndentSubtract()
            g_DebugLog.WriteDivider(True)
            g_DebugLog.WriteText("Application ShutDown")
            ' Context and log are cleared last, after the final shutdown messages have been
            ' written.
            If g_Context IsNot Nothing Then g_Context.Dispose() : g_Context = Nothing
            g_DebugLog = Nothing
        End Sub

#End Region

    End Class
End Namespace
