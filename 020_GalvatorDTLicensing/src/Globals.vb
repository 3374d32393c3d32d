' Holds licensing-wide constants and process-wide state: registry paths and value names for both
' license managers, service names, port and user-count bounds, and sentinel dates. It also holds
' mutable globals (g_Context, g_DebugLog, g_ParentHwnd) that LicensingUIContext reads when owning
' dialogs and finding registry keys.
Imports Galvator.DT.Core

Friend Module Globals
    Friend Const MAJOR_PRODUCT_VERSION_NUMBER As Integer = 8
    Friend Const SERVER_MANAGER_REVISION_VERSION As Integer = 0

    Public Const REG_RELATIVE_NETSERVER As String = "\NetServer"
    ''' <summary>
    ''' This is ReadOnly rather than Const because it is built by joining in the integer version
    ''' number; with version 8 it yields "\PalAct\8.0".
    ''' </summary>
    Public ReadOnly REG_RELATIVE_CLIENT As String = "\PalAct\" & MAJOR_PRODUCT_VERSION_NUMBER & ".0"
    Public Const REG_FLEXLM_LICENSE_MANAGER As String = "HKEY_LOCAL_MACHINE\Software\FLEXlm License Manager"
    Public Const REG_FLEXLM_LICENSE_MANAGER_VALUE As String = "GALVATOR_LICENSE_FILE"

    Public Const NETWORK_SERVICE_NAME As String = "Galvator License Service"

    Public Const LOG_FILE_NAME As String = "Galvator.Licensing.log"

    Public Const REG_CRYPTLEX_LICENSE_MANAGER As String = "HKEY_LOCAL_MACHINE\Software\Galvator\Licenses"
    Public Const REG_CRYPTLEX_LICENSE_MANAGER_VALUE As String = "CryptlexNetworkConnections"
    Public Const NETWORK_SERVICE_NAME_CRYPTLEX As String = "DTS License Service"

    Public Const MAX_BORROWING_PERIOD As Integer = 366
    Public Const MIN_PORT_NUMBER As Integer = 1
    Public Const MAX_PORT_NUMBER As Integer = 65535
    Public Const DEFAULT_PORT_NUMBER As Integer = 27000
    Public Const DEFAULT_PORT_NUMBER_CRYPTLEX As Integer = 8090

    Public Const MIN_NUM_NETWORK_USERS As Integer = 1
    Public Const MAX_NUM_NETWORK_USERS As Integer = 65535


    Public Const SERVER_LICENSE_EXPIRATION_WARNING_THRESHOLD As Long = 90 'days
    Public g_LibraryMode As LibraryMode

    Public g_Context As LicensingUIContext 'Overkill to have both the UIcontext AND DebugLog, but do what you gotta do for the task at hand.
    Public g_DebugLog As DebugLog
    Public g_ParentHwnd As IntPtr
    Public g_FlexNetMacAddress As String

    Public g_NetworkServer As NetworkServer

    ''' <summary>
    ''' The three sentinel dates fall on consecutive days in 9999, so each compares unequal to the
    ''' others and later than any ordinary date.
    ''' </summary>
    Public Const DATE_ETERNITY As Date = #1/1/9999#

    Public Const DATE_ERROR As Date = #1/2/9999#

    Public Const DATE_UNKNOWN As Date = #1/3/9999#

End Module
