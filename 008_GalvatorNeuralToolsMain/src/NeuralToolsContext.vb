Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

''' <summary>
''' No class interface is generated, so COM clients see only the interfaces this class
''' implements.
''' </summary>
<ClassInterface(ClassInterfaceType.None)> _
Public Class NeuralToolsContext
    Inherits AddinContext

    Public Sub New(ByVal p_AddinWorkbook As Microsoft.Office.Interop.Excel.Workbook, ByVal p_AddinCallbacks As Object, ByVal p_DebugLog As DebugLog, ByVal p_Version As ProductVersion, ByVal p_RegistryPersistencePath As String)
        MyBase.New(p_AddinWorkbook, p_AddinCallbacks, Product.Neuraltools, p_Version, p_DebugLog)
        ' Set after the base constructor; the registry settings are stored under this path.
        Me.RegistryPersistencePath = p_RegistryPersistencePath
    End Sub

    ''' <summary>The registry key under which the add-in keeps its settings (the data viewer's under "\Data Viewer").</summary>
    Public Property RegistryPersistencePath As String

End Class
