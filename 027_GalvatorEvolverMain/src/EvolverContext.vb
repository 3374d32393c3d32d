' Holds the add-in's application-wide state: settings, the collection of known workbooks, stopping
' options, preferences, run info, UI mode and a native simulation context, with help display. The
' constructor builds every member except the native context. CompleteInitialization must run
' afterwards to create that native context and register it with the base class. Dispose releases
' the native context and drops the workbook collection before handing off to the base class.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.Native
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
<ClassInterface(ClassInterfaceType.None)>
Public Class EvolverContext
    Inherits AddinContext	'This class contains attributes of our application

#Region "Constructor"
    ''' <summary>
    ''' Passes Product.Evolver to the base class and gives Me to the settings, workbook collection
    ''' and preferences objects so they can reach this context.
    ''' </summary>
    Public Sub New(ByVal p_AddinWorkbook As Excel.Workbook, ByVal p_AddinCallbacks As Object, ByVal p_DebugLog As DebugLog, ByVal p_Version As Galvator.DT.Core.ProductVersion)
        MyBase.New(p_AddinWorkbook, p_AddinCallbacks, Galvator.DT.Core.Product.Evolver, p_Version, p_DebugLog)

        p_DebugLog.WriteText("Entering EvolverContext constructor.", False)

        p_DebugLog.WriteText("Initializing AddinSettings object.", False)
        m_AddinSettings = New AddinSettings(Me)

        p_DebugLog.WriteText("Initializing known workbook collection", False)
        m_KnownWorkbooks = New EvolverWorkbookCollection(Me)

        p_DebugLog.WriteText("Initializing stopping options", False)
        MyBase.DebugLog.WriteText("Creating option element ""OptStoppingOptions""", False)
        m_OptStoppingOptions = New OptStoppingOptions()
        MyBase.DebugLog.IndentSubtract()

        ' the default preferences are created here
        m_Preferences = New Preferences(Me)

        m_OptRunInfo = New OptRunInfo()

        p_DebugLog.WriteText("EvolverContext Initialized", False)
    End Sub
#End Region

#Region "Public overridables"
    ''' <summary>
    ''' Must run after the constructor. Keeping the native context in m_NativeContext lets Dispose
    ''' release it later.
    ''' </summary>
    Public Overloads Sub CompleteInitialization(ByVal p_AuthorizationHandle As Integer)
        ' Logged with True, and paired with the IndentSubtract at the end of this method.
        MyBase.DebugLog.WriteText("Completing EvolverContext initialization", True)

        ' Instantiate our custom LibContext object
        m_NativeContext = New RunningExcelSimLibContext()
        MyBase.DebugLog.WriteText("Stored RunningExcelSimLibContext", False)

        MyBase.InitializeNativeContext(m_NativeContext) 'This subroutine adds more objects to the NativeContext

        MyBase.DebugLog.WriteText("Native context initialized", False)
        MyBase.DebugLog.IndentSubtract()
    End Sub

    ' This overrides base class to return a EvolverTelemetry object
    Protected Overrides Function MakeTelemetryObject() As PrisalinTelemetry
        Return New EvolverTelemetry(Me)
    End Function

    ''' <summary>
    ''' The m_Disposed guard makes every call after the first do nothing, so the native context and
    ''' the base class are each disposed only once. The native context is released only on the
    ''' disposing path, but the workbook collection is dropped on both paths.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not m_Disposed Then
            If disposing Then
                If m_NativeContext IsNot Nothing Then
                    m_NativeContext.Dispose()
                    m_NativeContext = Nothing
                End If
            End If

            m_KnownWorkbooks = Nothing
            MyBase.Dispose(disposing)
        End If
        m_Disposed = True
    End Sub
#End Region

#Region "Members"
    ''' <summary>
    ''' Writable, unlike the other option objects, so callers can replace the whole run-info object.
    ''' </summary>
    Public Property OptRunInfo() As OptRunInfo
        Get
            Return m_OptRunInfo
        End Get
        Set(ByVal Value As OptRunInfo)
            m_OptRunInfo = Value
        End Set
    End Property

    Private m_OptRunInfo As OptRunInfo

    '***************
    'OptStoppingOptions object
    '***************
    Public ReadOnly Property OptStoppingOptions() As OptStoppingOptions
        Get
            Return m_OptStoppingOptions
        End Get
    End Property

    Private m_OptStoppingOptions As OptStoppingOptions = Nothing

    '***************
    'AddinSettings object
    '***************
    Public ReadOnly Property AddinSettings() As AddinSettings
        Get
            Return m_AddinSettings
        End Get
    End Property

    Private m_AddinSettings As AddinSettings

    '***************
    'UIMode object
    '***************
    Public Property UIMode() As InterfaceMode
        Get
            Return _UIMode
        End Get
        Set(ByVal Value As InterfaceMode)
            _UIMode = Value
        End Set
    End Property

    Private _UIMode As InterfaceMode

    '***************
    'KnownWorkbooks object
    '***************
    Public ReadOnly Property KnownWorkbooks() As EvolverWorkbookCollection
        Get
            Return m_KnownWorkbooks	 ' Just return the collection
        End Get
    End Property

    ''' <summary>
    ''' As the default property, context(workbook) looks up the matching EvolverWorkbook. What comes
    ''' back for a workbook not in the collection depends on the collection's Item.
    ''' </summary>
    Default Public ReadOnly Property KnownWorkbook(ByVal p_ExcelWorkbook As Excel.Workbook) As EvolverWorkbook
        Get
            Return m_KnownWorkbooks.Item(p_ExcelWorkbook)   ' Look up a workbook version
        End Get
    End Property

    Private m_KnownWorkbooks As EvolverWorkbookCollection

    Private m_NativeContext As RunningExcelSimLibContext 'This is our custom LibContext object

    ' Returns the web page for the online help.
    Public ReadOnly Property HelpOnlinePath As String
        Get
            ' Rebuilt on every read from Language and UseTestHelp, so changes to either apply at
            ' the next help request.
            Return WebUtil.GetHTTP(GalvatorHTTP.HelpLaunchPage, Language, UseTestHelp)
        End Get
    End Property

    Public Sub DisplayHelp(Optional ByVal p_HelpContext As HelpContext = HelpContext.None)
        ' Negative help contexts fall back to HelpContext.None before the online page is opened.
        If p_HelpContext < 0 Then p_HelpContext = HelpContext.None

        ' Failures are shown through DisplayAppException instead of reaching the caller.
        Try
            DisplayHelp_Online(p_HelpContext)
        Catch lo_ExcException As Exception
            DisplayAppException(lo_ExcException, Nothing, True)
        End Try
    End Sub

    ''' <summary>
    ''' Receives the HelpContext as its Integer value.
    ''' </summary>
    Private Sub DisplayHelp_Online(ByVal p_HelpContext As Integer)
        HelpUtil.DisplayHelp_Online(p_HelpContext, HelpOnlinePath)
    End Sub

    '***********************************
    'Preferences object
    '***********************************
    Public ReadOnly Property Preferences() As Preferences
        Get
            Return m_Preferences
        End Get
    End Property

    Private m_Preferences As Preferences

    Private m_Disposed As Boolean
#End Region

End Class
