Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Manager
Imports Galvator.Risk.Main

Partial Friend Module Globals

#Region " Globals for global parts of the API "

    'The one and only XDK root object
    Public g_XDKRoot As AtRisk

    '0 or 1 - base index of arrays we pass to the user
    Public g_BaseIndex As Integer

    'If we should use the IEEE versions of the double values
    Public g_UseIEEEDoubles As Boolean

    'If we should use the AutomateWorkbooks preference or not
    Public g_ApplyUserPreferencesToXDK As Boolean

    'If we have initialized the XDK for a stand-alone .NET Version
    Public g_InitializedForDotNet As Boolean

    ''' <summary>
    ''' Values leave the API in the add-in's own double representation unless the caller turned
    ''' on UseIEEEDoubles, in which case they pass through unchanged.
    ''' </summary>
    Public Function ProcessOutgoingDoubleValue(ByVal p_Value As Double) As Double
        If g_UseIEEEDoubles Then
            Return p_Value
        Else
            Return Galvator.DT.Core.FitLib.TranslateToFitLibDouble(p_Value)
        End If
    End Function
    ''' <summary>
    ''' Incoming values are always translated, whatever UseIEEEDoubles holds, so callers must
    ''' not pre-convert them.
    ''' </summary>
    Public Function ProcessIncomingDoubleValue(ByVal p_Value As Double) As Double
        Return Galvator.DT.Core.FitLib.TranslateFromFitLibDouble(p_Value)
    End Function

#End Region

#Region " Globals for the Optimization Portion of the API "

    ' manages workbooks used for @Risk optimization
    Public g_OptModelWorkbooks As New RiskOptimizerModelWorkbooks

    '*****************
    'g_Application
    '*****************
    Public WithEvents g_Application As Galvator.Risk.Manager.RiskApplication

    ''' <summary>
    ''' Runs each time the application refreshes its known workbooks, so the optimization model
    ''' list drops workbooks that are gone.
    ''' </summary>
    Private Sub g_Application_UpdatingKnownWorkbooks() Handles g_Application.UpdatingKnownWorkbooks
        g_OptModelWorkbooks.RemoveDeadWorkbooks()
    End Sub

    Public ReadOnly Property RISKOptimizer() As RISKOptimizerNET
        Get
            Return g_Application.RISKOptimizer
        End Get
    End Property

#End Region

    Friend Function ExceptionClearNotSupported(Optional ByVal p_Message As String = Nothing) As NotSupportedException
        Return New NotSupportedException(If(p_Message, _
            "Clearing this collection is not supported in this version of @Risk."))
    End Function

    ' Note: most classes and collections exposed in the XDK should call this at the start
    '  of every public method that is exposed to COM by using "Globals.CheckXDKLicense()"
    Friend Sub CheckXDKLicense()
        ' With no context set, the check does nothing and the call goes ahead.
        If g_Context IsNot Nothing Then
            If g_Context.DebugLog.Enabled Then g_Context.DebugLog.WriteText("About to check an available XDK license")

            ' Throws when the automation feature is not licensed, stopping the calling member.
            If Not g_Context.PackFeatureIsLicensed(PackFeature.AtRiskXDK) Then
                Throw New Exception("License not available to automate @RISK.")
            End If

            If g_Context.DebugLog.Enabled Then g_Context.DebugLog.WriteText("XDK license checked")
        End If
    End Sub

End Module
