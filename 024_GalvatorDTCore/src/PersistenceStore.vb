Imports System.Text
Imports System.Drawing
''' <summary>
''' For storing sets of values for persistence, e.g .Ini files or Registry settings.
''' </summary>
''' <remarks></remarks>

Public Class PersistenceStore

  ''' <summary>In the client computer: Where to store settings.</summary>
  Public Enum StorageLocation
    ''' <summary>
    ''' The read and write methods here handle only Registry, SettingsFile and InternalDefaults.
    ''' Workbook and Worksheet throw ArgumentOutOfRangeException unless a subclass overrides the
    ''' method.
    ''' </summary>
    Registry
    SettingsFile
    InternalDefaults
    Workbook
    Worksheet
  End Enum

  ' === Attributes

  Private m_Location As StorageLocation
  ''' <summary>
  ''' For Registry this is the key path that section names are appended to. For SettingsFile it is
  ''' the INI file path.
  ''' </summary>
  Private m_StoragePath As String

  ' === INI file API

  Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (
      ByVal lpApplicationName As String,
      ByVal lpKeyName As String,
      ByVal lpDefault As String,
      ByVal lpReturnedString As StringBuilder,
      ByVal nSize As Integer,
      ByVal lpFileName As String) As Integer

  ''' <summary>
  ''' Ansi marshalling converts text through the system ANSI code page, so characters outside it are
  ''' not stored as given.
  ''' </summary>
  Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (
      ByVal lpAppName As String,
      ByVal lpKeyName As String,
      ByVal lpString As String,
      ByVal lpFileName As String) As Integer

  ' === Constructor

  Public Sub New(p_StorageLocation As StorageLocation, Optional p_StoragePath As String = Nothing)
    m_Location = p_StorageLocation
    m_StoragePath = p_StoragePath
  End Sub

  ' === Properties

  Public ReadOnly Property Location() As StorageLocation
    Get
      Return m_Location
    End Get
  End Property

  Public ReadOnly Property StoragePath() As String
    Get
      Return m_StoragePath
    End Get
  End Property

  ' === Methods

  Private Function KeyPath(p_SectionName As String) As String
    ' An empty or Nothing section uses the storage path itself, so "Root\App" with "Colours" gives
    ' "Root\App\Colours".
    If String.IsNullOrEmpty(p_SectionName) Then
      Return m_StoragePath
    Else
      Return m_StoragePath & "\" & p_SectionName
    End If
  End Function

  ' Read Methods

  ''' <summary>Read a Boolean value from storage.</summary>
  ''' <param name="p_ItemName">The name of the item to be retrieved.</param>
  ''' <param name="p_SectionName">An descriptor of a range in the case of Excel, and a section in the .Ini File case.</param>
  ''' <param name="p_DefaultValue">The default value to use if the value is not present in settings.</param>
  ''' <returns>The Boolean value.</returns>
  Public Overridable Function ReadValue(p_ItemName As String, p_SectionName As String, p_DefaultValue As Boolean) As Boolean
    ' InternalDefaults always returns p_DefaultValue without touching storage. The write methods
    ' have no such case, so writing to such a store throws.
    Select Case m_Location
      Case StorageLocation.Registry
        Return RegistryUtil.ReadValue(KeyPath(p_SectionName), p_ItemName, p_DefaultValue)
      Case StorageLocation.SettingsFile
        ' For INI files, the path and section are passed separately; KeyPath is used only for the
        ' registry.
        Return ReadINIValue(m_StoragePath, p_SectionName, p_ItemName, p_DefaultValue)
      Case StorageLocation.InternalDefaults
        Return p_DefaultValue
      Case Else
        Throw New ArgumentOutOfRangeException("StorageLocation")
    End Select
  End Function

  ''' <summary>Read an Integer value from storage.</summary>
  ''' <param name="p_ItemName">The name of the item to be retrieved.</param>
  ''' <param name="p_SectionName">In the case of Excel, the name of the range.</param>
  ''' <param name="p_DefaultValue">The default value to use if the value is not present in settings.</param>
  ''' <returns>The Integer value.</returns>
  Public Overridable Function ReadValue(p_ItemName As String, p_SectionName As String, p_DefaultValue As Integer) As Integer
    Select Case m_Location
      Case StorageLocation.Registry
        Return RegistryUtil.ReadValue(KeyPath(p_SectionName), p_ItemName, p_DefaultValue)
      Case StorageLocation.SettingsFile
        Return ReadINIValue(m_StoragePath, p_SectionName, p_ItemName, p_DefaultValue)
      Case StorageLocation.InternalDefaults
        Return p_DefaultValue
      Case Else
        Throw New ArgumentOutOfRangeException("StorageLocation")
    End Select
  End Function

  ''' <summary>Read a string value from storage.</summary>
  ''' <param name="p_ItemName">The name of the item to be retrieved.</param>
  ''' <param name="p_SectionName">In the case of Excel, the name of the range.</param>
  ''' <param name="p_DefaultValue">The default value to use if the value is not present in settings.</param>
  ''' <returns>The String value.</returns>
  Public Overridable Function ReadValue(p_ItemName As String, p_SectionName As String, p_DefaultValue As String) As String
    Select Case m_Location
      Case StorageLocation.Registry
        Return RegistryUtil.ReadValue(KeyPath(p_SectionName), p_ItemName, p_DefaultValue)
      Case StorageLocation.SettingsFile
        Return ReadINIValue(m_StoragePath, p_SectionName, p_ItemName, p_DefaultValue)
      Case StorageLocation.InternalDefaults
        Return p_DefaultValue
      Case Else
        Throw New ArgumentOutOfRangeException("StorageLocation")
    End Select
  End Function

  ''' <summary>Read a Double precision floating point value from storage.</summary>
  ''' <param name="p_ItemName">The name of the item to be retrieved.</param>
  ''' <param name="p_SectionName">In the case of Excel, the name of the range.</param>
  ''' <param name="p_DefaultValue">The default value to use if the value is not present in settings.</param>
  ''' <returns>The Double value.</returns>
  Public Overridable Function ReadValue(p_ItemName As String, p_SectionName As String, p_DefaultValue As Double) As Double
    Select Case m_Location
      Case StorageLocation.Registry
        Return RegistryUtil.ReadValue(KeyPath(p_SectionName), p_ItemName, p_DefaultValue)
      Case StorageLocation.SettingsFile
        Return ReadINIValue(m_StoragePath, p_SectionName, p_ItemName, p_DefaultValue)
      Case StorageLocation.InternalDefaults
        Return p_DefaultValue
      Case Else
        Throw New ArgumentOutOfRangeException("StorageLocation")
    End Select
  End Function

  ''' <summary>Read a colour value from storage. Stores as an integer in the form RRGGBB.</summary>
  ''' <param name="p_ItemName">The name of the item to be stored.</param>
  ''' <param name="p_SectionName">In the case of a .Ini file, the section to write the value to.</param>
  ''' <param name="p_DefaultValue">The colour to read.</param>
  ''' <param name="p_WithAlpha">If True, the colour will be handled as an ARGB and the alpha value preserved. Defaults to False, where the alpha
  ''' channel is ignored.</param>
  ''' <returns>The retrieved colour value.</returns>
  Public Overridable Function ReadValue(p_ItemName As String, p_SectionName As String, p_DefaultValue As Color, Optional p_WithAlpha As Boolean = False) As Color
    ' The default goes through the Integer read, so an absent value returns p_DefaultValue. Read
    ' with the same p_WithAlpha that was used for writing.
    Dim l_COMRGB As Integer = ColorUtil.ColorToCOMRGBInteger(p_DefaultValue, p_WithAlpha)
    Return ColorUtil.COMRGBIntegerToColor(ReadValue(p_ItemName, p_SectionName, l_COMRGB), p_WithAlpha)
  End Function


  ''' <summary>Read an array of double persition floating point values from storage.</summary>
  ''' <param name="p_ItemName">The name of the item to be retrieved.</param>
  ''' <param name="p_SectionName">In the case of Excel, the name of the range.</param>
  ''' <param name="p_DefaultValue">The default value to use if the value is not present in settings.</param>
  ''' <returns>The array of Double values.</returns>
  Public Overridable Function ReadValue(p_ItemName As String, p_SectionName As String, p_DefaultValue() As Double) As Double()
    Try
      ' An absent value and a stored empty array both give "". A written empty or Nothing array
      ' therefore reads back as p_DefaultValue.
      Dim l_ArrayText As String = ReadValue(p_ItemName, p_SectionName, "")
      If l_ArrayText = "" Then Return p_DefaultValue

      ' Each element is converted separately. One bad element, such as in "1.5,x", makes the Catch
      ' return the whole default rather than a partial array.
      Dim l_Values() As String = l_ArrayText.Split({","c})
      Dim l_Numbers(l_Values.Count - 1) As Double
      For i As Integer = 0 To l_Values.Count - 1
        l_Numbers(i) = StringUtil.InvariantTextToDouble(l_Values(i))
      Next i
      Return l_Numbers
    Catch
      Return p_DefaultValue
    End Try
  End Function

  ''' <summary>Read an enumerated value from storage. Stores enumer as an integer.</summary>
  ''' <typeparam name="T">The Enum type that will be enumerated.</typeparam>
  ''' <param name="p_ItemName">The name of the item to be stored.</param>
  ''' <param name="p_SectionName">In the case of a .Ini file, the section to write the value to.</param>
  ''' <param name="p_DefaultValue">The default enumer value.</param>
  ''' <returns>The retrieved T value.</returns>
  Public Overridable Function ReadEnum(Of T)(p_ItemName As String, p_SectionName As String, p_DefaultValue As T) As T
    ' T must be an enum whose underlying type is Integer, or Integer itself; unboxing to Integer
    ' throws InvalidCastException for Byte- or Long-based enums. Stored integers are not checked
    ' against the enum's defined values.
    Dim l_DefaultValue_Int As Integer = DirectCast(CObj(p_DefaultValue), Integer)
    Return DirectCast(CObj(ReadValue(p_ItemName, p_SectionName, l_DefaultValue_Int)), T)
  End Function

  ' Write Methods

  ''' <summary>Write a Boolean value to data storage.</summary>
  ''' <param name="p_ItemName">The name of the value to be written.</param>
  ''' <param name="p_SectionName">In the case of Exccel, the name of the range. In the case of .Ini file, the name of the section.</param>
  ''' <param name="p_Value">The value to write.</param>
  Public Overridable Sub WriteValue(p_ItemName As String, p_SectionName As String, p_Value As Boolean)
    ' There is no InternalDefaults case in the write methods, so writing to such a store throws
    ' ArgumentOutOfRangeException.
    Select Case m_Location
      Case StorageLocation.Registry
        RegistryUtil.WriteValue(KeyPath(p_SectionName), p_ItemName, p_Value)
      Case StorageLocation.SettingsFile
        WriteINIValue(m_StoragePath, p_SectionName, p_ItemName, p_Value)
      Case Else
        Throw New ArgumentOutOfRangeException("StorageLocation")
    End Select
  End Sub

  ''' <summary>Write an Integer value to data storage.</summary>
  ''' <param name="p_ItemName">The name of the value to be written.</param>
  ''' <param name="p_SectionName">In the case of Exccel, the name of the range. In the case of .Ini file, the name of the section.</param>
  ''' <param name="p_Value">The value to write.</param>
  Public Overridable Sub WriteValue(p_ItemName As String, p_SectionName As String, p_Value As Integer)
    Select Case m_Location
      Case StorageLocation.Registry
        RegistryUtil.WriteValue(KeyPath(p_SectionName), p_ItemName, p_Value)
      Case StorageLocation.SettingsFile
        WriteINIValue(m_StoragePath, p_SectionName, p_ItemName, p_Value)
      Case Else
        Throw New ArgumentOutOfRangeException("StorageLocation")
    End Select
  End Sub

  ''' <summary>Write an Double value to data storage.</summary>
  ''' <param name="p_ItemName">The name of the value to be written.</param>
  ''' <param name="p_SectionName">In the case of Exccel, the name of the range. In the case of .Ini file, the name of the section.</param>
  ''' <param name="p_Value">The value to write.</param>
  Public Overridable Sub WriteValue(p_ItemName As String, p_SectionName As String, p_Value As Double)
    Select Case m_Location
      Case StorageLocation.Registry
        RegistryUtil.WriteValue(KeyPath(p_SectionName), p_ItemName, p_Value)
      Case StorageLocation.SettingsFile
        WriteINIValue(m_StoragePath, p_SectionName, p_ItemName, p_Value)
      Case Else
        Throw New ArgumentOutOfRangeException("StorageLocation")
    End Select
  End Sub

  ''' <summary>Write a String value to data storage.</summary>
  ''' <param name="p_ItemName">The name of the value to be written.</param>
  ''' <param name="p_SectionName">In the case of Exccel, the name of the range. In the case of .Ini file, the name of the section.</param>
  ''' <param name="p_Value">The String value to write.</param>
  Public Overridable Sub WriteValue(p_ItemName As String, p_SectionName As String, p_Value As String)
    Select Case m_Location
      Case StorageLocation.Registry
        RegistryUtil.WriteValue(KeyPath(p_SectionName), p_ItemName, p_Value)
      Case StorageLocation.SettingsFile
        WriteINIValue(m_StoragePath, p_SectionName, p_ItemName, p_Value)
      Case Else
        Throw New ArgumentOutOfRangeException("StorageLocation")
    End Select
  End Sub

  ''' <summary>Write a colour value to storage. Stores as an integer in the form RRGGBB.</summary>
  ''' <param name="p_ItemName">The name of the item to be stored.</param>
  ''' <param name="p_SectionName">In the case of a .Ini file, the section to write the value to.</param>
  ''' <param name="p_Value">The colour to write.</param>
  ''' <param name="p_WithAlpha">If True, the colour will be handled as an ARGB and the alpha value preserved. Defaults to False, where the alpha
  ''' channel is ignored.</param>
  Public Overridable Sub WriteValue(p_ItemName As String, p_SectionName As String, p_Value As Color, Optional p_WithAlpha As Boolean = False)
    WriteValue(p_ItemName, p_SectionName, ColorUtil.ColorToCOMRGBInteger(p_Value, p_WithAlpha))
  End Sub

  ''' <summary>Write an array of double precision floating point values to data storage.</summary>
  ''' <param name="p_ItemName">The name of the value to be written.</param>
  ''' <param name="p_SectionName">In the case of Exccel, the name of the range. In the case of .Ini file, the name of the section.</param>
  ''' <param name="p_Value">The array of Double values to write.</param>
  Public Overridable Sub WriteValue(p_ItemName As String, p_SectionName As String, p_Value() As Double)
    ' 255 is only the initial capacity; the builder grows as needed for longer arrays.
    Dim ArrayText As New StringBuilder("", 255)

    ' A Nothing or empty array writes "", which ReadValue turns back into its default.
    If p_Value IsNot Nothing AndAlso p_Value.Count > 0 Then
      For Each LoopValue As Double In p_Value
        If ArrayText.Length > 0 Then ArrayText.Append(",")
        ' Values are joined with commas, matching the split in the array ReadValue.
        ArrayText.Append(StringUtil.DoubleToInvariantText(LoopValue))
      Next LoopValue
    End If

    WriteValue(p_ItemName, p_SectionName, ArrayText.ToString)
  End Sub

  ''' <summary>Write an enumerated value to storage. Stores as an integer.</summary>
  ''' <typeparam name="T">The Enum type that will be saved.</typeparam>
  ''' <param name="p_ItemName">The name of the item to be stored.</param>
  ''' <param name="p_SectionName">In the case of a .Ini file, the section to write the value to.</param>
  ''' <param name="p_Value">The value to write.</param>
  Public Overridable Sub WriteEnum(Of T)(p_ItemName As String, p_SectionName As String, p_Value As T)
    ' This has the same Integer-based enum requirement as ReadEnum.
    Dim l_Value_Int As Integer = DirectCast(CObj(p_Value), Integer)
    WriteValue(p_ItemName, p_SectionName, l_Value_Int)
  End Sub

  ' ========  INI File I/O Access

  ''' <summary>Retrieve a Boolean value from an INI value.</summary>
  ''' <param name="p_FilePath">The full path to the Ini file to read.</param>
  ''' <param name="p_INISection">The section of the Ini file from which the value must be read.</param>
  ''' <param name="p_ItemName">The name of the item to be read.</param>
  ''' <param name="p_DefaultValue">The value to return if the value was not present in the Ini file.</param>
  ''' <returns>The Boolean value.</returns>
  Private Function ReadINIValue(p_FilePath As String, p_INISection As String, p_ItemName As String, p_DefaultValue As Boolean) As Boolean
    Try
      Dim l_Text As String = ReadINIRawString(p_FilePath, p_INISection, p_ItemName)
      ' The comparison is exact and case-sensitive. Only "TRUE" and "FALSE", as WriteINIValue
      ' writes them, are recognised; "True", "1" or a missing key give the default.
      If l_Text = "TRUE" Then
        Return True
      ElseIf l_Text = "FALSE" Then
        Return False
      Else
        Return p_DefaultValue
      End If
    Catch
      Return p_DefaultValue
    End Try
  End Function

  ''' <summary>Retrieve an Integer value from an INI value.</summary>
  ''' <param name="p_FilePath">The full path to the Ini file to read.</param>
  ''' <param name="p_INISection">The section of the Ini file from which the value must be read.</param>
  ''' <param name="p_ItemName">The name of the item to be read.</param>
  ''' <param name="p_DefaultValue">The value to return if the value was not present in the Ini file.</param>
  ''' <returns>The Integer value.</returns>
  Private Function ReadINIValue(p_FilePath As String, p_INISection As String, p_ItemName As String, p_DefaultValue As Integer) As Integer
    Try
      ' Text that cannot convert to Integer throws and falls back to the default.
      Dim l_Text As String = ReadINIRawString(p_FilePath, p_INISection, p_ItemName)
      If l_Text Is Nothing Then Return p_DefaultValue
      Return CType(l_Text, Integer)
    Catch
      Return p_DefaultValue
    End Try
  End Function

  ''' <summary>Retrieve a Double precision floating point value from an INI value.</summary>
  ''' <param name="p_FilePath">The full path to the Ini file to read.</param>
  ''' <param name="p_INISection">The section of the Ini file from which the value must be read.</param>
  ''' <param name="p_ItemName">The name of the item to be read.</param>
  ''' <param name="p_DefaultValue">The value to return if the value was not present in the Ini file.</param>
  ''' <returns>The Double value.</returns>
  Private Function ReadINIValue(p_FilePath As String, p_INISection As String, p_ItemName As String, p_DefaultValue As Double) As Double
    Try
      Return StringUtil.InvariantTextToDouble(ReadINIRawString(p_FilePath, p_INISection, p_ItemName))
    Catch
      Return p_DefaultValue
    End Try
  End Function

  ''' <summary>Retrieve a String value from an INI value.</summary>
  ''' <param name="p_FilePath">The full path to the Ini file to read.</param>
  ''' <param name="p_INISection">The section of the Ini file from which the value must be read.</param>
  ''' <param name="p_ItemName">The name of the item to be read.</param>
  ''' <param name="p_DefaultValue">The value to return if the value was not present in the Ini file.</param>
  ''' <returns>The String value.</returns>
  Private Function ReadINIValue(p_FilePath As String, p_INISection As String, p_ItemName As String, p_DefaultValue As String) As String
    Try
      Dim l_Text As String = ReadINIRawString(p_FilePath, p_INISection, p_ItemName)
      ' An empty stored value also arrives as Nothing, so it reads back as p_DefaultValue too.
      If l_Text Is Nothing Then Return p_DefaultValue
      Return l_Text
    Catch
      Return p_DefaultValue
    End Try
  End Function

  Private Function ReadINIRawString(p_FilePath As String, p_INISection As String, p_ItemName As String) As String
    ' GetPrivateProfileString truncates values longer than the buffer to 1023 characters.
    Dim l_Buffer As New StringBuilder(1024)
    ' The API copies this sentinel when the key or file is missing. A stored value that literally
    ' equals "<<NULL>>" is therefore read as missing.
    Dim l_Default As String = "<<NULL>>"

    ' With a non-empty default, a missing key copies the sentinel, so 0 here means the key exists
    ' with an empty value.
    If GetPrivateProfileString(p_INISection, p_ItemName, l_Default, l_Buffer, 1024, p_FilePath) = 0 Then
      Return Nothing
    Else
      Dim l_String As String = l_Buffer.ToString
      If l_String = "<<NULL>>" Then
        Return Nothing
      Else
        Return l_String
      End If
    End If
  End Function

  ''' <summary>Write a Boolean value to an .Ini File.</summary>
  ''' <param name="p_FilePath">The full path to the Ini file to write.</param>
  ''' <param name="p_INISection">The section of the Ini file to write the value to.</param>
  ''' <param name="p_ItemName">The name of the item to be stored.</param>
  ''' <param name="p_Value">The value to write.</param>
  Private Sub WriteINIValue(p_FilePath As String, p_INISection As String, p_ItemName As String, p_Value As Boolean)
    Dim l_Value As String
    If p_Value Then
      l_Value = "TRUE"
    Else
      l_Value = "FALSE"
    End If
    ' The API result is not checked, so a write that does not reach the file raises no error.
    WritePrivateProfileString(p_INISection, p_ItemName, l_Value, p_FilePath)
  End Sub

  ''' <summary>Write an Integer value to an .Ini File.</summary>
  ''' <param name="p_FilePath">The full path to the Ini file to write.</param>
  ''' <param name="p_INISection">The section of the Ini file to write the value to.</param>
  ''' <param name="p_ItemName">The name of the item to be stored.</param>
  ''' <param name="p_Value">The value to write.</param>
  Private Sub WriteINIValue(p_FilePath As String, p_INISection As String, p_ItemName As String, p_Value As Integer)
    Dim l_Value As String = CType(p_Value, String)
    WritePrivateProfileString(p_INISection, p_ItemName, l_Value, p_FilePath)
  End Sub

  ''' <summary>Write a Double precision floating point value to an .Ini File.</summary>
  ''' <param name="p_FilePath">The full path to the Ini file to write.</param>
  ''' <param name="p_INISection">The section of the Ini file to write the value to.</param>
  ''' <param name="p_ItemName">The name of the item to be stored.</param>
  ''' <param name="p_Value">The value to write.</param>
  Private Sub WriteINIValue(p_FilePath As String, p_INISection As String, p_ItemName As String, p_Value As Double)
    Dim l_Value As String = StringUtil.DoubleToInvariantText(p_Value)
    WritePrivateProfileString(p_INISection, p_ItemName, l_Value, p_FilePath)
  End Sub

  ''' <summary>Write a String value to an .Ini File.</summary>
  ''' <param name="p_FilePath">The full path to the Ini file to write.</param>
  ''' <param name="p_INISection">The section of the Ini file to write the value to.</param>
  ''' <param name="p_ItemName">The name of the item to be stored.</param>
  ''' <param name="p_Value">The value to write.</param>
  Private Sub WriteINIValue(p_FilePath As String, p_INISection As String, p_ItemName As String, p_Value As String)
    ' Passing Nothing as p_Value makes WritePrivateProfileString delete the key from the section.
    WritePrivateProfileString(p_INISection, p_ItemName, p_Value, p_FilePath)
  End Sub

End Class
