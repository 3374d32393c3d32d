' Reads a flat array of strings in sequence, turning each entry into a string, integer, range,
' correlation method or formula on demand. One cursor is shared by every Get method, and each call
' consumes exactly one entry, so callers must read fields in the same order the array was written.
' The worksheet passed in is used to resolve range text and to read Excel's locale separators.
' Dispose releases that worksheet's COM reference.
Imports Galvator.DecisionTools.Core

Friend Class CorrelationScanConstructorInfo
  Implements IDisposable

#Region " Fields "
  Private m_Info() As String
  Private m_ExcelContextWorksheet As Microsoft.Office.Interop.Excel.Worksheet
  ''' <summary>
  ''' Index of the next entry to read; it starts at 0 and only moves forward.
  ''' </summary>
  Private m_CurrentIndex As Integer
#End Region

#Region " Constructors "
  Public Sub New(ByVal p_Info() As String, ByVal p_ExcelContextWorksheet As Microsoft.Office.Interop.Excel.Worksheet)
    m_Info = p_Info
    m_ExcelContextWorksheet = p_ExcelContextWorksheet
    m_CurrentIndex = 0

    With p_ExcelContextWorksheet.Application
      m_ListSeparator = CStr(.International(Microsoft.Office.Interop.Excel.XlApplicationInternational.xlListSeparator))
      m_DecimalSeparator = CStr(.International(Microsoft.Office.Interop.Excel.XlApplicationInternational.xlDecimalSeparator))
    End With

    ' Translation is needed when either separator differs from the invariant "," and ".".
    m_FunctionsNeedTranslation = (m_ListSeparator <> ",") Or (m_DecimalSeparator <> ".")
  End Sub
#End Region

#Region " IDisposable Members "
  Private disposedValue As Boolean ' To detect redundant calls

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) below.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' A repeated call does nothing, because the flag is set and the worksheet has already been
    ' cleared.
    If Not Me.disposedValue Then
      If m_ExcelContextWorksheet IsNot Nothing Then
        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ExcelContextWorksheet)
        m_ExcelContextWorksheet = Nothing
      End If
    End If
    Me.disposedValue = True
  End Sub
#End Region

#Region " Reading Methods "
  Public Function GetString() As String
    ' Reading past the end of the array throws IndexOutOfRangeException.
    Dim ReturnString As String = m_Info(m_CurrentIndex)
    m_CurrentIndex += 1
    Return ReturnString
  End Function

  Private m_FunctionsNeedTranslation As Boolean
  Private m_DecimalSeparator As String
  Private m_ListSeparator As String

  Public Function GetResolvedFunction() As String
    Dim ReturnString As String = GetString()
    If m_FunctionsNeedTranslation Then
      ' Placeholders stop the two swaps from colliding, e.g. with list ";" and decimal ",":
      ' "1,5;2" becomes "1.5,2".
      ReturnString = ReturnString.Replace(m_ListSeparator, ChrW(1))
      ReturnString = ReturnString.Replace(m_DecimalSeparator, ChrW(2))
      ReturnString = ReturnString.Replace(ChrW(1), ",")
      ReturnString = ReturnString.Replace(ChrW(2), ".")
    End If
    Return ReturnString
  End Function

  Public Function GetRange() As Microsoft.Office.Interop.Excel.Range
    Dim TheRange As Microsoft.Office.Interop.Excel.Range = ExcelUtil.RangeFromString(GetString, m_ExcelContextWorksheet)
    If TheRange Is Nothing Then Throw New OperationFailedException("Unable to read correlation range.")
    Return TheRange
  End Function

  Public Function GetInteger() As Integer
    Dim TheString As String = GetString()
    ' Text that is not a whole number of 0 or more yields 0 instead of an exception, and the entry
    ' is still consumed.
    If Not StringUtil.IsInteger(TheString, 0, Integer.MaxValue) Then
      Return 0
    End If
    Return TheString
  End Function

  Public Function GetCorrelationMethod() As CorrelationMethod
    ' The match ignores case, and the entry is consumed even when the method throws.
    Select Case UCase(GetString)
      Case "COPULA"
        Return CorrelationMethod.Copula
      Case "CORRMAT"
        Return CorrelationMethod.Matrix
      Case Else
        Throw New OperationFailedException("Unable to read correlation method.")
    End Select
  End Function
#End Region

End Class
