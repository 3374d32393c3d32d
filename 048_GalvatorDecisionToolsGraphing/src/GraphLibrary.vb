' Keeps a process-wide reference count of library users. The underlying core library is
' initialized on the first InitializeLibrary call and freed when the last matching FreeLibrary
' call brings the count to zero. The shared methods serve .NET callers, and the instance wrappers
' expose the same behaviour to COM. CreateCOMFactory hands out the factory only after
' initialization.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Galvator.DecisionTools.Core

''' <include file='XMLComments.xml' path='.//Class[@name="GraphLibrary"]/Library*'/>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GraphLibrary

    ''' <summary>
    ''' Shared across every caller in the process. It counts outstanding InitializeLibrary calls.
    ''' </summary>
    Private Shared s_InitializationCount As Integer = 0

#Region "IO/Initialization and Disposition"
    ''' <include file='XMLComments.xml' path='.//Member[@name="InitializeLibrary"]/DefaultForm/*'/>
    Public Shared Function InitializeLibrary() As Integer
        ' Only the first initialization touches the core library. For example, three calls return
        ' 1, 2 and 3 but initialize the core once.
        If s_InitializationCount = 0 Then
            Core.GalvatorCoreLibrary.InitializeLibrary(False)
        End If

        s_InitializationCount += 1
        Return s_InitializationCount
    End Function

    ' COM CallableWrapper
    ''' <include file='XMLComments.xml' path='.//Member[@name="InitializeLibrary"]/COM/*'/>
    Public Function InitializeLibraryCOM() As Integer
        ' COM can reach only instance members, so this forwards to the shared method and shares
        ' its counter.
        Return InitializeLibrary()
    End Function

    ''' <include file='XMLComments.xml' path='.//Member[@name="FreeLibrary"]/DefaultForm/*'/>
    Public Shared Function FreeLibrary() As Integer
        ' Extra frees do not push the count below zero. A free with no matching initialization
        ' returns 0 and does nothing.
        If s_InitializationCount <= 0 Then
            Return 0
        End If

        s_InitializationCount -= 1

        ' The core is released only when the last user frees. For example, after two
        ' initializations the first free returns 1 and the second returns 0 and frees the core.
        If s_InitializationCount = 0 Then
            Core.GalvatorCoreLibrary.FreeLibrary()
        End If

        Return s_InitializationCount
    End Function

    ''' <include file='XMLComments.xml' path='.//Member[@name="CheckInitialization"]/DefaultForm/*'/>
    Public Shared Sub CheckInitialization()
        If s_InitializationCount <= 0 Then
            Throw New System.InvalidOperationException( _
              "The graphing library has not been initialized.")
        End If
    End Sub

    ' COM CallableWrapper
    ''' <include file='XMLComments.xml' path='.//Member[@name="CheckInitialization"]/COM/*'/>
    Public Sub CheckInitializationCOM()
        CheckInitialization()
    End Sub

    ' COM CallableWrapper
    ''' <include file='XMLComments.xml' path='.//Member[@name="FreeLibrary"]/COM/*'/>
    Public Function FreeLibraryCOM() As Integer
        Return FreeLibrary()
    End Function
#End Region

    ''' <include file='XMLComments.xml' path='.//Member[@name="GraphLibrary_CreateCOMFactory"]/DefaultForm/*'/>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Public Function CreateCOMFactory() As COMSupport.Factory
        ' Throws unless InitializeLibrary has been called more times than FreeLibrary.
        CheckInitialization()
        Return New COMSupport.Factory
    End Function

End Class
