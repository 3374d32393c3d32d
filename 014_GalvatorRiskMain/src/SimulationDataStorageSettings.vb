' Carries where a simulation's results are to be stored: the workbook, a ResultsStorage location,
' an optional external file name and a file size known up front. The workbook and size are fixed
' at construction. Location and file name can change later through their properties, and the
' constructor already assigns those two through the same setters.
Option Explicit On
Option Strict On
Option Infer Off

Imports Excel=Microsoft.Office.Interop.Excel

'========================================================================================================================
''' <summary>Container for settings specifying the location for externalizing simulation data.</summary>
''' ----------
Public Class SimulationDataStorageSettings
#Region " Constants "
  ''' <summary>
  ''' Byte counts equal to 200 × 1024 × 1024 and 100 × 1024 × 1024, so the warning size is exactly
  ''' half the maximum.
  ''' </summary>
  Public Const WRITE_TO_WORKBOOK_MAX_FILE_SIZE As Double = 209715200    '200 MB
  Public Const WRITE_TO_WORKBOOK_WARNING_FILE_SIZE As Double = 104857600    '100 MB
#End Region

#Region " Member Data "
  Private _Workbook As Excel.Workbook
  Private _Location As ResultsStorage
  Private _ExternalFileName As String
  ''' <summary>
  ''' Stays 0 when the caller passes no size.
  ''' </summary>
  Private _KnownFileSize As Long
#End Region

#Region " Construction "
  Public Sub New(ByVal p_Workbook As Excel.Workbook,
                 ByVal p_Location As ResultsStorage,
                 Optional ByVal p_ExternalFileName As String = Nothing,
                 Optional ByVal p_KnownFileSize As Long = 0)
    _Workbook = p_Workbook
    Me.Location = p_Location
    Me.ExternalFileName = p_ExternalFileName
    _KnownFileSize = p_KnownFileSize
  End Sub
#End Region

#Region " IF "
  Public ReadOnly Property Workbook As Excel.Workbook
    Get
      Return _Workbook
    End Get
  End Property

  Public Property Location As ResultsStorage
    Get
      Return _Location
    End Get
    Set(ByVal value As ResultsStorage)
      _Location = value
    End Set
  End Property

  Public Property ExternalFileName As String
    Get
      Return _ExternalFileName
    End Get
    Set(ByVal value As String)
      ' Nothing is accepted and is also what the constructor stores when no file name is given.
      _ExternalFileName = value
    End Set
  End Property

  Public ReadOnly Property KnownFileSize As Long
    Get
      Return _KnownFileSize
    End Get
  End Property
#End Region

End Class
