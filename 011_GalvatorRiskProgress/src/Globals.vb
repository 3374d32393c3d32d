Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native
''' <summary>
''' These fields are shared across this assembly and none is set here, so references stay
''' Nothing, g_HVars zero and the position at the origin until assigned.
''' </summary>
Friend Module Globals

    ''' <summary>
    ''' Helper object to attach to locally handled exceptions
    ''' </summary>
    Public g_DebugLog As DebugLog

    ''' <summary>
    ''' Global for the product context (essentially a props that injects stuff into all forms)
    ''' </summary>
    Public g_ProductContext As WinFormsProductContext

    ''' <summary>
    ''' Global for the native context
    ''' </summary>
    Public g_NativeContext As LibContext

    ''' <summary>
    ''' Number of hidden variables from C++
    ''' </summary>
    Public g_HVars As Integer

    ''' <summary>
    ''' No remembered window position yet
    ''' </summary>
    Public g_RememberedWindowPosition As System.Drawing.Point

End Module ' Globals
