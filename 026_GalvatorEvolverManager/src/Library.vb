' Exposes the late-bound COM entry point that the add-in calls to obtain the application object.
' It refuses to start if an assembly whose full name contains the product prefix was already
' loaded from outside the install directory.
Option Strict On
Option Explicit On

Imports Galvator.DT.Core

Public Class Library

    <System.Runtime.InteropServices.ComVisible(True)> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDispatch)> _
    Class AddinCallbackManager

        ''' <summary>
        ''' Both paths are uppercased before comparison, so differences in case are ignored, and a
        ''' location passes when it contains the install directory as a substring. After a clean
        ''' scan this constructs the single application object; exceptions from that constructor,
        ''' other than cancellation, reach the caller.
        ''' </summary>
        Public Function GetApplication(ByVal p_AddinWorkbook As Microsoft.Office.Interop.Excel.Workbook, ByVal p_AddinCallbacks As Object) As EvolverApplication

            Dim l_GalvatorInstallDir As String = ProductInfo.GalvatorSystemDirectory.ToUpper
            Dim l_LoadedAssemblies As Reflection.Assembly() = AppDomain.CurrentDomain.GetAssemblies
            For Each l_Assembly As Reflection.Assembly In l_LoadedAssemblies
                ' Any "Galvator." assembly loaded from outside the install directory stops
                ' startup. This happens before the application is constructed, so Excel state is
                ' untouched.
                If l_Assembly.FullName.Contains("Galvator.") AndAlso Not l_Assembly.Location.ToUpper.Contains(l_GalvatorInstallDir) Then
                    Throw New PalException("""" & l_Assembly.FullName & """ was loaded into the Excel process before Evolver was launched.  The location of the incorrectly loaded assembly is """ & l_Assembly.Location & """.")
                End If
            Next

            Return New EvolverApplication(p_AddinWorkbook, p_AddinCallbacks)
        End Function

    End Class
End Class
