' Supplies the StatTools add-in context. It hands the workbook, callbacks, version and log to
' AddinContext tagged as the StatTools product, and adds a registry persistence path plus a
' separately set OL process id. Data Viewer controllers build their registry keys from
' RegistryPersistencePath, and telemetry comes from a StatToolsTelemetry bound to this context.
Option Strict On
Option Explicit On

Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.None)> _
Public Class StatToolsContext
    Inherits AddinContext


    Public Sub New(ByVal p_AddinWorkbook As Excel.Workbook,
                   ByVal p_AddinCallbacks As Object,
                   ByVal p_DebugLog As DebugLog,
                   ByVal p_Version As ProductVersion,
                   ByVal p_RegistryPersistencePath As String)

        MyBase.New(p_AddinWorkbook, p_AddinCallbacks, Galvator.DT.Core.Product.StatTools, p_Version, p_DebugLog)

        m_RegistryPersistencePath = p_RegistryPersistencePath

    End Sub


    Public Sub SetOLProcessID(ByVal p_OLProcessID As Integer)

        DebugLog.WriteText("Calling SetOLProcessID", True)
        ' Until this is called, OLProcessID returns 0, the Integer default.
        m_OLProcessID = p_OLProcessID
        DebugLog.WriteText("OLProcessID = " & CStr(p_OLProcessID), False)
        ' Lowers the log indent after the two entries so later log lines keep their earlier
        ' nesting.
        DebugLog.IndentSubtract()

    End Sub

    Public Overrides ReadOnly Property OLProcessID() As Integer
        Get
            Return m_OLProcessID
        End Get
    End Property

    Public ReadOnly Property RegistryPersistencePath() As String
        Get
            Return m_RegistryPersistencePath
        End Get
    End Property


#Region "Telemetry Object"

    Protected Overrides Function MakeTelemetryObject() As PrisalinTelemetry

        Return New StatToolsTelemetry(Me)

    End Function

#End Region

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' The flag lets repeated Dispose calls run the base cleanup only once.
        If Not m_Disposed Then

            MyBase.Dispose(disposing)

        End If

        m_Disposed = True

        ' Take yourself off of the finalization queue. The
        ' Dispose() method has already done the cleanup that
        ' the finalizer would otherwise have to do.
        GC.SuppressFinalize(Me)

    End Sub

#Region "Private Members"

    Private m_OLProcessID As Integer
    Private m_RegistryPersistencePath As String
    Private m_Disposed As Boolean = False

#End Region

End Class
