Imports System.Windows.Forms

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Partial Public Class Root
    Implements IDisposable

#Region " Internal members "
    ''' <summary>
    ''' Shared state, one copy for all instances; Initialize overwrites it and Dispose clears
    ''' it.
    ''' </summary>
    Private Shared s_SelfRef As Root
    Private Shared s_RiskOL As AtRiskOL7.RiskOL
    Private Shared s_Risk As AtRiskOL7.Risk
    Private Shared s_DtoolsHVars As Integer
    Private Shared s_StringServer As Galvator.DecisionTools.Core.StringServer

    ' A root member to store log file path
    Private Shared s_LogFilePath As String

    ''' AppSettingsChanged event
    Public Event AppSettingsChanged As AppSettingsChangedEventHandler
#End Region

#Region " Methods "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Loads up the Interop assembly
    ''' </summary>
    ''' <remarks>
    ''' Note that this function can be called multiple times - it loads the assembly
    ''' once, but a reference count is maintained in Excel.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Initialize(ByVal p_RiskOL As AtRiskOL7.RiskOL, ByVal p_Excel As Microsoft.Office.Interop.Excel.Application)

        'load the core library
        Galvator.DecisionTools.Core.GalvatorCoreLibrary.InitializeLibrary(True)

        'load the graphing library
        Galvator.DecisionTools.Graphing.GraphLibrary.InitializeLibrary()

        'save a self-reference whenever we first initialize
        s_SelfRef = Me

        ' Order matters: s_Risk comes from s_RiskOL, and the handle, log path and app context
        ' all come from s_Risk, so p_RiskOL must not be Nothing.
        s_RiskOL = p_RiskOL
        s_Risk = s_RiskOL.Risk
        s_DtoolsHVars = s_Risk.Internal.RskLibHVars
        s_LogFilePath = s_Risk.Internal.LogFilePath


        'the app context
        s_AppContext = New RiskAppContext(s_Risk.ProductInformation.Language, p_Excel, s_Risk.Internal.ProcessID)

        'The RiskDN string server should use Graph strings AND our own string resources. They will fall back to Core and Graph strings.
        'So, the cascade works like this: RiskDN-> Graph -> Core.
        s_StringServer = Galvator.DecisionTools.Core.Localization.CreateStringServer("Galvator.DecisionTools.RiskDN.StringResources", s_AppContext.Language, GetType(Root).Assembly, "")

        ' Attached only after every shared field is set, since ExecuteCommand and the helpers
        ' read them.
        s_RiskOL.AttachRiskDN(Me)

        'enable visual styles in .NET dialogs (for beveled buttons and the like)
        System.Windows.Forms.Application.EnableVisualStyles()

    End Sub

    ''' <summary>
    '''     Implement the disposable pattern from here:
    '''     http://msdn.microsoft.com/en-us/library/b1yfkh5e(v=vs.90).aspx
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    ' IDisposable 
    Protected Overridable Overloads Sub Dispose( _
        ByVal disposing As Boolean)
        ' The disposedValue guard makes repeat calls do nothing.
        If Not Me.disposedValue Then
            ' Library frees and app context disposal run only for an explicit Dispose; the COM
            ' release below runs in either case.
            If disposing Then
                ' Freed in reverse of load order: graphing before core.
                Galvator.DecisionTools.Graphing.GraphLibrary.FreeLibrary()
                Galvator.DecisionTools.Core.GalvatorCoreLibrary.FreeLibrary()

                ' From here SelfRef returns Nothing, so windows created later get no settings
                ' events.
                s_SelfRef = Nothing
                If Not s_AppContext Is Nothing Then
                    s_AppContext.Dispose()
                    s_AppContext = Nothing
                End If
            End If

            ' Drops the runtime wrapper's reference now instead of waiting for a collection to
            ' release the host object.
            If Not s_RiskOL Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(s_RiskOL)
                s_RiskOL = Nothing
            End If

            If Not s_Risk Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(s_Risk)
                s_Risk = Nothing
            End If

            ' Two collect-and-wait rounds so objects kept alive only by finalizers from the
            ' first round are also collected.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End If
        Me.disposedValue = True
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Cleanup has already run, so the finalizer is not needed.
        GC.SuppressFinalize(Me)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Return a self-reference
    ''' </summary>
    ''' <remarks>
    ''' This call will return nothing if the Studio is unloaded
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Shared ReadOnly Property SelfRef() As Root
        Get
            Return s_SelfRef
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Gets cached reference to the AtRiskOL7.Risk COM object
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Shared ReadOnly Property Risk() As AtRiskOL7.Risk
        Get
            Return s_Risk
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Cached here for convenience
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Shared ReadOnly Property DtoolsHVars() As Integer
        Get
            Return s_DtoolsHVars
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Convenience method
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Shared ReadOnly Property ExcelApplication() As Microsoft.Office.Interop.Excel.Application
        Get
            ' Throws NullReferenceException before Initialize or after Dispose, because
            ' s_AppContext is Nothing then; the same holds for Language.
            Return s_AppContext.ExcelApplication
        End Get
    End Property

    Friend Shared ReadOnly Property Language() As Galvator.DecisionTools.Core.PalLanguageID
        Get
            Return s_AppContext.Language
        End Get
    End Property

    Private Enum HTMLHelpCommand
        HH_DISPLAY_TOPIC = &H0
        HH_DISPLAY_TOC = &H1
        HH_DISPLAY_INDEX = &H2
        HH_DISPLAY_SEARCH = &H3
        HH_HELP_CONTEXT = &HF
        HH_CLOSE_ALL = 18
    End Enum

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     The AllowSetForegroundWindow function enables the specified process to set the foreground window using the SetForegroundWindow function. 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    <System.Runtime.InteropServices.DllImport("user32.dll")> Public Shared Function AllowSetForegroundWindow(ByVal dwProcessId As Integer) As Boolean
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Display the output help file at the specified context
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Shared Sub DisplayHelp(ByVal p_Context As HelpContext, Optional ByVal p_Form As Form = Nothing)
        ' Lets the host process take the foreground, so the help it opens can come in front of
        ' Excel.
        AllowSetForegroundWindow(s_AppContext.OLProcessID)
        s_Risk.Help(p_Context)
    End Sub

    ''' <summary>
    '''     Displays the HTML self-guided training tutorial in the integrated help browser
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.DllImport("hhctrl.ocx", EntryPoint:="HtmlHelpW", CharSet:=Runtime.InteropServices.CharSet.Unicode, SetLastError:=True)> _
    Public Shared Function HTMLHelp(ByVal hWndCaller As System.IntPtr, ByVal pszFile As String, ByVal uCommand As Integer, ByVal dwData As Integer) As Integer
    End Function

    ''' <summary>
    '''     Get the log file path from the AtRiskOL Interface
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Friend Shared ReadOnly Property LogFilePath() As String
        Get
            Return s_LogFilePath
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Retreive an app context
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Shared ReadOnly Property AppContext() As RiskAppContext
        Get
            Return s_AppContext
        End Get
    End Property

    ''' <summary>
    ''' Retreive the application strings
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Friend Shared ReadOnly Property StringServer() As Galvator.DecisionTools.Core.StringServer
        Get
            Return s_StringServer
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Apply default settings for the product to a graph
    ''' </summary>
    ''' <param name="p_Graph"></param>
    ''' <param name="p_Usage"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Shared Sub ApplyDefaultSettingsToGraph(ByVal p_Graph As Galvator.DecisionTools.Graphing.Graph, ByVal p_Usage As String)
        Try
            ' A graph not placed in a control has no ControlHost, so there is nothing to
            ' block.
            If p_Graph.ControlHost IsNot Nothing Then
                ' Update events stay blocked through both steps, so the host is not refreshed
                ' by each intermediate change. The Finally clears the block even if
                ' ApplyToGraph throws.
                p_Graph.ControlHost.BlockUpdateEvents = True
            End If
            ' Restore first, then apply product settings on top; any earlier user change to
            ' the graph is discarded.
            p_Graph.RestoreDefaults()
            Risk.ApplicationSettings.ApplyToGraph(p_Graph, p_Usage)
        Finally
            If p_Graph.ControlHost IsNot Nothing Then
                p_Graph.ControlHost.BlockUpdateEvents = False
            End If
        End Try
    End Sub
#End Region

#Region " IRiskDN Implementation "
    Public Delegate Sub AppSettingsChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Executes a RiskDN command
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub ExecuteCommand(ByVal p_CommandName As String, Optional ByVal p_ContextControl As Object = Nothing, Optional ByVal p_DisplayErrors As Boolean = True)
        'note that in general commands are sent here from 
        '1) the @RISK add-in toolbar
        '2) Include() macros
        '3) chooser
        '4) data viewer
        WriteToLogFile("Executing RiskDN Command :" + p_CommandName, True)
        ' Lets this process take the foreground, so windows the command opens can come to the
        ' front.
        s_Risk.Internal.AllowProcessToComeToForeground(Process.GetCurrentProcess().Id)
        Try
            ' A name that matches no Case does nothing beyond the log entry.
            Select Case p_CommandName
                Case "RiskDNEvent_ApplicationSettingsChanged"
                    ' Raised synchronously: each window hooked through its m_Root refreshes
                    ' before this returns.
                    RaiseEvent AppSettingsChanged(Me, New System.EventArgs)
                Case "RiskDNCommand_DefineCopula"
                    CorrelationDefinition.UserCommand_DefineCopula()
                Case "RiskDNCommand_FitCopula"
                    CopulaFitDefinition.UserCommand_FitCopula()
                Case "RiskDNCommand_DataViewer"
                    RiskDataViewer.UserCommand_ShowDataViewer()
            End Select

        Catch ex As System.Exception
            ' Any command exception is shown and logged with its stack trace; none reaches the
            ' host caller.
            General.DisplayProgramMessage(ex.Message)
            General.WriteToLogFile("Exception: " & vbCrLf & ex.ToString)
        End Try


    End Sub

#End Region

End Class
