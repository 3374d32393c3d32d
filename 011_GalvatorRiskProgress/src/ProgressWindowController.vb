Imports System.Windows.Forms
Imports Galvator.Risk.Progress.Globals
''' <summary>
''' Class to encapsulate the operation of the progress window
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDispatch)>
Public Class ProgressWindowController


#Region "Constructors and initialization"

    ''' <summary>
    ''' Constructor taking the startup configuration, so that no parameterless constructor gets generated
    ''' </summary>
    Friend Sub New(p_Configuration As ProgressWindowStartupConfiguration)
        ' Tell Galvator.DT utils what's up
        Galvator.DT.Core.Localization.DebugMode = p_Configuration.DebugLocalization
        ' Create the UI
        m_Form = New ProgressWindow(p_Configuration)
    End Sub ' New

    ''' <summary>
    ''' Release the form before destruction
    ''' </summary>
    Public Sub CloseAndDispose()
        ' The null check lets CloseAndDispose run more than once; calls after the first do
        ' nothing.
        If m_Form IsNot Nothing Then
            m_Form.Close()
            ' After this, Visible must not be used, because both of its accessors read m_Form
            ' without a null check.
            m_Form = Nothing
        End If
    End Sub ' CloseAndDispose

#End Region

#Region "Properties, methods and events"

    ''' <summary>
    ''' Delegate to the real window
    ''' </summary>
    Public Property Visible As Boolean
        Get
            Return m_Form.Visible
        End Get
        Set(value As Boolean)
            ' Setting false only hides the form; it stays alive until CloseAndDispose closes
            ' it.
            m_Form.Visible = value
        End Set
    End Property

#End Region

    ' state
    Private m_Form As ProgressWindow
End Class ' ProgressWindowController
