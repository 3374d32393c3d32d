' Holds the progress window's remembered position and CPU-monitor suppression flag, and moves them
' to and from the registry under the product's local-machine root key. ReadFromRegistry builds an
' instance from stored values with fallbacks, and WriteToRegistry stores the instance back.
Imports Galvator.DT.Core

Public Class SerializedInformation

#Region " Properties "

    Public ReadOnly Property Location As Point
    Public ReadOnly Property SuppressCPUMonitor As Boolean

    Private Shared ReadOnly Property RegistryLocation As String
        Get
            Return g_ProductContext.RootRegistryKey(RegistryBranch.LocalMachine) + "\Progress Window"
        End Get
    End Property

#End Region

#Region " Reading "

    Public Shared Function ReadFromRegistry() As SerializedInformation
        Dim l_RegistryLocation As String = RegistryLocation

        ' A missing X or Y reads as -1, and a position is kept only when both are non-negative, so
        ' X=200 with Y absent gives Point.Empty.
        Dim l_X As Integer = RegistryUtil.ReadValue(l_RegistryLocation, "X", -1)
        Dim l_Y As Integer = RegistryUtil.ReadValue(l_RegistryLocation, "Y", -1)
        Dim l_Location As Point = If(l_X >= 0 And l_Y >= 0, New Point(l_X, l_Y), Point.Empty)

        Dim l_SuppressCPUMonitor As Boolean = RegistryUtil.ReadValue(l_RegistryLocation, _
                                                                     "SuppressCPUMonitor", _
                                                                     False)

        Return New SerializedInformation(l_Location, l_SuppressCPUMonitor)
    End Function

    Public Sub New(ByVal p_Location As Point, _
                   ByVal p_SuppressCPUMonitor As Boolean)

        _Location = p_Location
        _SuppressCPUMonitor = p_SuppressCPUMonitor
    End Sub

#End Region

#Region " Writing "

    Public Sub WriteToRegistry()
        ' Any registry failure is swallowed, so saving settings never raises an error to the
        ' caller.
        Try
            Dim l_RegistryLocation As String = RegistryLocation

            ' Point.Empty is (0,0), so a window saved at exactly 0,0 is written as -1 and reads
            ' back as Point.Empty, the same as having no saved position.
            RegistryUtil.WriteValue(l_RegistryLocation, "X", If(Location.IsEmpty, -1, Location.X))
            RegistryUtil.WriteValue(l_RegistryLocation, "Y", If(Location.IsEmpty, -1, Location.Y))
            RegistryUtil.WriteValue(l_RegistryLocation, "SuppressCPUMonitor", Me.SuppressCPUMonitor)

        Catch ex As Exception
            REM don't panic
        End Try
    End Sub

    ''' <summary>
    ''' Places the form at the bottom-left of the working area of the screen holding the given
    ''' window: a working area with left 0 and bottom 1040, and a 300-pixel-high form, gives (0,
    ''' 740).
    ''' </summary>
    Private Function DefaultInitialFormLocation(ByVal p_Form As System.Windows.Forms.Form, _
                                                ByVal p_ExcelHwnd As IntPtr) As Point
        Dim l_WorkingArea As Rectangle = System.Windows.Forms.Screen.FromHandle(p_ExcelHwnd).WorkingArea
        Return New Point(l_WorkingArea.Left, l_WorkingArea.Bottom - p_Form.Height)
    End Function

#End Region

End Class
