Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

''' <summary>
''' The choices for "Chart in Excel": what to put into Excel and where. Starts from the built-in
''' defaults or from the settings the user confirmed last time; PreserveSettings stores the current
''' choices as those settings.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)>
Public Class ChartInExcelOptions

    Private Const SETTINGS_SECTION As String = "ChartInExcel"

    Private m_Context As AddinContext
    Private m_DisplayFormat As ChartInExcelDisplayFormat
    Private m_Placement As ChartInExcelPlacement
    Private m_CustomLocation As Microsoft.Office.Interop.Excel.Range

    Public Sub New(ByVal p_Context As AddinContext, ByVal p_UseInternalDefaults As Boolean)
        m_Context = p_Context
        Dim store As PersistenceStore = CreateStore(If(p_UseInternalDefaults, PersistenceStore.StorageLocation.InternalDefaults, PersistenceStore.StorageLocation.Registry))
        m_DisplayFormat = store.ReadEnum("DisplayFormat", SETTINGS_SECTION, ChartInExcelDisplayFormat.ExcelNativeChart)
        m_Placement = store.ReadEnum("Placement", SETTINGS_SECTION, ChartInExcelPlacement.NewWorkbook)
        ' A stored SpecificCell placement has no cell to go with it.
        If m_Placement = ChartInExcelPlacement.SpecificCell Then m_Placement = ChartInExcelPlacement.NewWorkbook
    End Sub

    Public Property DisplayFormat() As ChartInExcelDisplayFormat
        Get
            Return m_DisplayFormat
        End Get
        Set(ByVal value As ChartInExcelDisplayFormat)
            m_DisplayFormat = value
        End Set
    End Property

    Public Property Placement() As ChartInExcelPlacement
        Get
            Return m_Placement
        End Get
        Set(ByVal value As ChartInExcelPlacement)
            m_Placement = value
        End Set
    End Property

    ''' <summary>The cell (or range) the chart goes to when Placement is SpecificCell.</summary>
    Public Property CustomLocation() As Microsoft.Office.Interop.Excel.Range
        Get
            Return m_CustomLocation
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Range)
            m_CustomLocation = value
        End Set
    End Property

    ''' <summary>Stores format and placement as the settings the next dialog starts from.</summary>
    Public Sub PreserveSettings()
        Dim store As PersistenceStore = CreateStore(PersistenceStore.StorageLocation.Registry)
        store.WriteEnum("DisplayFormat", SETTINGS_SECTION, m_DisplayFormat)
        store.WriteEnum("Placement", SETTINGS_SECTION, m_Placement)
    End Sub

    Private Function CreateStore(ByVal p_Location As PersistenceStore.StorageLocation) As PersistenceStore
        If p_Location = PersistenceStore.StorageLocation.Registry Then
            Return New PersistenceStore(p_Location, m_Context.RootRegistryKey(RegistryBranch.CurrentUser) & "\Graphing")
        End If
        Return New PersistenceStore(p_Location, Nothing)
    End Function

End Class
