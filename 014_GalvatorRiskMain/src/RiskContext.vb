Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.XLUtil

Partial Public Class RiskContext
    Inherits AddinContext
    Private _UIMode As InterfaceMode
    Private m_WhatIfAnalysisSettings As WhatIfAnalysisSettings




    ''' <summary>
    ''' VB runs this initializer right after MyBase.New and before the constructor body, so the
    ''' instance assigned in the constructor is not overwritten.
    ''' </summary>
    Private m_OptStoppingOptions As OptStoppingOptions = Nothing


#Region "INTERNAL/NATIVE API"

    ''' <summary>
    ''' Until this runs, NativeContext returns Nothing and HVars throws a NullReferenceException.
    ''' </summary>
    Public Sub CompleteInitialization(p_AuthorizationHandle As Integer)
        DebugLog.WriteText("Completing RiskContext initialization", True)

        m_NativeContext = New DT.Simulation.Excel.RunningExcelSimLibContext()
        DebugLog.WriteText("Stored RunningExcelSimLibContext", False)
        InitializeNativeContext(m_NativeContext)
        DebugLog.WriteText("Native context initialized", False)
        DebugLog.IndentSubtract()
        Return
    End Sub


    Protected Overrides Function MakeTelemetryObject() As DT.Core.PrisalinTelemetry
        Return New RiskTelemetry(Me)
    End Function


#End Region 'INTERNAL/NATIVE API

#Region "IDisposable Interface"

    ''' <summary>
    ''' Perform this objects specific cleanup 
    ''' </summary>
    ''' <remarks>This protected region of code is called as part of the Dispose overload pattern.  It is called if disposing is true or false.
    ''' In between the calls, only the disposing sections are called, so we know that the other managed objects owned by this object are
    ''' alive, but we can't count on this someone call by the finalizer.  All members that might be used by the finalizer MUST be
    ''' called unconditionally.  To decide this, perform the following steps: 
    ''' 
    ''' 1. Delete the disposing condition surrounding all objects.
    ''' 2. Add this comment block at the end of the unconditional list.
    ''' 3. Libera all disposables with the disposing condition intact. 
    ''' 3a. For any disposable object that is effectively owned by this object (e.g. constructed by this object), make sure it is also disposed by this object
    ''' 4. Call MyBase.Dispose 
    ''' 5. Delete this comment block
    ''' </remarks>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' m_Disposed makes repeated calls no-ops, so the native context and the base class are
        ' each released once. The native context is disposed only on the disposing path.
        ' m_KnownWorkbooks is dropped on both paths.
        If Not m_Disposed Then
            If disposing Then
                'Finalize managed objects here.
                If m_NativeContext IsNot Nothing Then
                    m_NativeContext.Dispose()
                    m_NativeContext = Nothing
                End If
            End If
            'Finalize unmanaged objects here, do not reference any managed objects (such as the componenets collection object).
            m_KnownWorkbooks = Nothing
            MyBase.Dispose(disposing)
        End If
        m_Disposed = True
        Return
    End Sub


#End Region 'IDisposable Interface

#Region "RUNTIME CONTROL"

    Public ReadOnly Property ExperimentalFunctionsEnabled As Boolean
        Get
            ' The setting is read from the current-user registry branch, and False is passed as
            ' the fallback value.
            Return DT.Core.RegistryUtil.ReadValue(RootRegistryKey(DT.Core.RegistryBranch.Currentuser),
                                               "Enable Experimental Distributions",
                                               False)
        End Get
    End Property


    Public ReadOnly Property NativeContext As DT.Simulation.Excel.RunningExcelSimLibContext
        Get
            Return m_NativeContext
        End Get
    End Property


    ''' <summary>
    ''' How many HVars are we running with?
    ''' </summary>
    ''' <remarks>
    ''' WARNING: Switch numbers must be updated with any changes to HVarBits.  
    ''' See also SimCommon::ActivateHVars (C++) for list of HVar defines.
    ''' Compatibility/sharing with Risk telemetry user settings must be considered.
    ''' </remarks>
    Public ReadOnly Property HVars() As Integer
        Get
            Return m_NativeContext.HVars
        End Get
    End Property


    Public ReadOnly Property MultipleCPUMaxCount As Integer
        Get
            Dim maxCoresForSim As Integer
            Dim totalCores As Integer
            ' The license handle and system limit the core count. Only the per-simulation maximum
            ' is returned.
            DT.Core.RskLib.RSK8_GetNumCoresForSim(Me.License.AuthorizationHandle, Me.License.System, totalCores, maxCoresForSim)

            Return maxCoresForSim
        End Get
    End Property


    ''' <summary>
    ''' This is capped at 8. For example, a maximum of 12 gives 8, and a maximum of 4 gives 4.
    ''' </summary>
    Public ReadOnly Property MultipleCPURecommendedCount As Integer
        Get
            'We're seeing performance start to suck around 13-16 threads, so for now make the high end recommendation 8
            Return Math.Min(Me.MultipleCPUMaxCount, 8)
        End Get
    End Property


    Public ReadOnly Property Telemetry As RiskTelemetry
        Get
            ' This cast holds because MakeTelemetryObject creates a RiskTelemetry. A different
            ' telemetry type there would make this throw InvalidCastException.
            Return DirectCast(MyBase.Telemetry, RiskTelemetry)
        End Get
    End Property

    Public ReadOnly Property SettingDefaults() As SettingDefaults
        Get
            Return m_SettingDefaults
        End Get
    End Property


    Public ReadOnly Property Preferences() As Preferences
        Get
            Return m_Preferences
        End Get
    End Property


    Public Overrides ReadOnly Property PreferredPercentiles As Double()
        Get
            Return m_Preferences.Percentiles
        End Get
    End Property


    Public ReadOnly Property FavoriteDistributions As DistributionTypeList
        Get
            Return m_FavoriteDistributions
        End Get
    End Property


    Public ReadOnly Property RecentlyUsedDistributions As DistributionTypeList
        Get
            Return m_RecentlyUsedDistributions
        End Get
    End Property


    Public ReadOnly Property PredefinedDistributions As PredefinedDistributionCollection
        Get
            Return m_PredefinedDistributions
        End Get
    End Property


    Public ReadOnly Property FavoriteTimeSeries As DistributionTypeList
        Get
            Return m_FavoriteTimeSeries
        End Get
    End Property


    Public ReadOnly Property RecentlyUsedTimeSeries As DistributionTypeList
        Get
            Return m_RecentlyUsedTimeSeries
        End Get
    End Property


    Public ReadOnly Property KnownWorkbooks() As RiskWorkbookCollection
        Get
            Return m_KnownWorkbooks
        End Get
    End Property


    Default Public ReadOnly Property KnownWorkbook(p_ExcelWorkbook As Workbook) As RiskWorkbook
        Get
            Return m_KnownWorkbooks.Item(p_ExcelWorkbook)
        End Get
    End Property


    Public Property SimulationSettings As SimulationSettings
        Get
            Return m_SimulationSettings
        End Get
        Set(value As SimulationSettings)
            m_SimulationSettings = value
        End Set
    End Property


    Public ReadOnly Property ModelScan() As ModelScan
        Get
            Return m_ModelScan
        End Get
    End Property


    Public Sub PerformModelScan(p_IncludeCorrelations As Boolean, Optional p_MakeReadOnly As Boolean = True, Optional p_ThrowExceptionIfSheetUnprotectionNeeded As Boolean = False, Optional p_ErrorScanningEnabled As Boolean = False)
        ' Each scan replaces the previous one. The last constructor argument is always False from
        ' here.
        m_ModelScan = New ModelScan(Me, p_IncludeCorrelations, p_MakeReadOnly, p_ThrowExceptionIfSheetUnprotectionNeeded, p_ErrorScanningEnabled, False)
    End Sub


    Public Sub ClearModelScan()
        m_ModelScan = Nothing
    End Sub


    Public ReadOnly Property SimulationResults As SimulationResults
        Get
            Return m_SimulationResults
        End Get
    End Property


    ''' <summary>
    ''' Only the reference is swapped. The previous results are not disposed here.
    ''' </summary>
    Public Sub ChangeSimulationResults(p_NewResults As SimulationResults)
        m_SimulationResults = p_NewResults
        Return
    End Sub


    Public Property OptRunInfo As OptRunInfo
        Get
            Return m_OptRunInfo
        End Get
        Set(value As OptRunInfo)
            m_OptRunInfo = value
        End Set
    End Property


    Public ReadOnly Property OptStoppingOptions() As OptStoppingOptions
        Get
            Return m_OptStoppingOptions
        End Get
    End Property


    Public Property UIMode As InterfaceMode
        Get
            Return _UIMode
        End Get
        Set(value As InterfaceMode)
            _UIMode = value
        End Set
    End Property


    'Note: default context = none forces task ID help or general help depending on context
    Public Overloads Sub DisplayHelp(Optional p_HelpContext As HelpContext = HelpContext.None)
        ' Negative values fall back to None.
        If CInt(p_HelpContext) < 0 Then p_HelpContext = HelpContext.None
        ' Errors are shown to the user instead of propagating to the caller.
        Try
            DisplayHelp_Online(p_HelpContext)
        Catch l_exception As Exception
            DisplayAppException(l_exception, Nothing, True)
        End Try
        Return
    End Sub


    ''' <summary>
    ''' The context arrives as an Integer, so telemetry records the numeric ID, not the enum name.
    ''' </summary>
    Private Sub DisplayHelp_Online(p_HelpContext As Integer)
        Dim url As String = HelpOnlinePath
        DT.Core.HelpUtil.DisplayHelp_Online(p_HelpContext, url)
        ' Telemetry is recorded only when opening the help did not throw.
        Telemetry.RecordEvent_Help_Online(p_HelpContext.ToString())
    End Sub

    Public Overrides ReadOnly Property CommonHelpSupported(p_CommonHelpContext As DT.Core.CommonHelpContext) As Boolean
        Get
            Try
                ' Support is detected by whether the mapping throws. A context becomes supported
                ' by adding a Case to CommonHelpContextToID.
                CommonHelpContextToID(p_CommonHelpContext)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property


    Public Overrides Sub DisplayCommonHelp(p_CommonHelpContext As DT.Core.CommonHelpContext)
        ' The mapping runs outside DisplayHelp's Try, so an unsupported context throws to the
        ' caller. Check CommonHelpSupported first.
        Dim l_HelpID As HelpContext = CommonHelpContextToID(p_CommonHelpContext)
        DisplayHelp(l_HelpID)
    End Sub


    Private Function CommonHelpContextToID(p_CommonHelpContext As DT.Core.CommonHelpContext) As HelpContext
        Select Case p_CommonHelpContext
            Case DT.Core.CommonHelpContext.None
                Return HelpContext.None
            Case DT.Core.CommonHelpContext.Graph
                Return HelpContext.GraphOptions
            Case DT.Core.CommonHelpContext.ChartInExcel
                Return HelpContext.ChartInExcel
            Case Else
                Throw New Exception("Context not Supported")
        End Select
    End Function


    Public ReadOnly Property HelpOnlinePath As String
        Get
            ' The address depends on Language and UseTestHelp.
            Return DT.Core.WebUtil.GetHTTP(DT.Core.GalvatorHTTP.HelpLaunchPage, Language, UseTestHelp)
        End Get
    End Property


    ''' <summary>
    ''' Professional needs the SRA permission flag or a suite license. The three listed editions
    ''' always qualify, and every other edition never does.
    ''' </summary>
    Public Function IsVisibleSRA() As Boolean
        Select Case License.Edition
            Case DT.Core.ProductEdition.Professional
                Return DT.Core.PackFeatureUtil.FeatureIsAllowedByPermissionFlags(License.ProductPermissions, DT.Core.PackFeature.SRA) OrElse License.ProductIsSuite()
            Case DT.Core.ProductEdition.DecisionToolsSuite, DT.Core.ProductEdition.EnterpriseTeam, DT.Core.ProductEdition.BigPicture
                Return True
            Case Else
                Return False
        End Select
    End Function


#Region "SENSITIVITY ANALYSIS"

    Public Property WhatIfAnalysisSettings As WhatIfAnalysisSettings
        Get
            Return m_WhatIfAnalysisSettings
        End Get
        Set(value As WhatIfAnalysisSettings)
            m_WhatIfAnalysisSettings = value
        End Set
    End Property


#End Region  'SENSITIVITY ANALYSIS

#End Region 'RUNTIME CONTROL

End Class
