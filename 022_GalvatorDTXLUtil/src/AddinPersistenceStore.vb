Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil.Localization

''' <summary>
''' Stores add-in settings as defined names in a workbook or in a worksheet. Any other storage
''' location is handed to the base class.
''' </summary>
Public Class AddinPersistenceStore
    Inherits PersistenceStore

    Private m_Context As AddinContext
    Private m_Workbook As Excel.Workbook
    Private m_Worksheet As Excel.Worksheet
    ''' <summary>
    ''' This value is part of every stored name. Changing it after values were written means those
    ''' earlier names are no longer found.
    ''' </summary>
    Private m_NameSeparator As String = "_"

    Private Sub New(p_Context As AddinContext,
                    p_StorageLocation As StorageLocation,
                    p_StoragePath As String)
        MyBase.New(p_StorageLocation, p_StoragePath)
        m_Context = p_Context
    End Sub

    Public Sub New(p_Context As AddinContext,
                   p_Workbook As Excel.Workbook,
                   p_StoragePath As String)
        ' MyClass.New calls this class's private constructor, which sets the base storage
        ' location.
        MyClass.New(p_Context, StorageLocation.Workbook, p_StoragePath)
        m_Workbook = p_Workbook
        m_Worksheet = Nothing
    End Sub

    Public Sub New(p_Context As AddinContext,
                   p_Worksheet As Excel.Worksheet,
                   p_StoragePath As String)
        MyClass.New(p_Context, StorageLocation.Worksheet, p_StoragePath)
        m_Worksheet = p_Worksheet
        ' The worksheet's Parent is its workbook. Worksheet reads and writes still go through
        ' m_Worksheet.
        m_Workbook = CType(p_Worksheet.Parent, Excel.Workbook)
    End Sub

    Public Property NameSeparator As String
        Get
            Return m_NameSeparator
        End Get
        Set(value As String)
            m_NameSeparator = value
        End Set
    End Property

    ''' <summary>
    ''' Read a Boolean value from the persistence store and return it. If not found or an error occurs, return the
    ''' DefaultValue. Does not throw errors.
    ''' </summary>
    ''' <param name="p_ItemName">Name of the item to read.</param>
    ''' <param name="p_SectionName">Name of the section containing the item to read.</param>
    ''' <param name="p_DefaultValue">Value to return if the requested item cannot be found.</param>
    Public Overrides Function ReadValue(ByVal p_ItemName As String,
                                        ByVal p_SectionName As String,
                                        ByVal p_DefaultValue As Boolean) As Boolean
        Dim fullName As String = GetFullName(p_ItemName, p_SectionName)

        Select Case Location
            Case PersistenceStore.StorageLocation.Workbook
                ' Booleans are stored as numeric values in the defined name, not as text.
                Return XLWorkbook.DefinedNameGetNumericBoolean(m_Workbook, fullName, p_DefaultValue)
            Case PersistenceStore.StorageLocation.Worksheet
                Return XLWorksheet.DefinedNameGetNumericBoolean(m_Worksheet, fullName, p_DefaultValue)
            Case Else
                Return MyBase.ReadValue(p_ItemName, p_SectionName, p_DefaultValue)
        End Select
    End Function

    ''' <summary>
    ''' Read a string value from the persistence store and return it. If not found or an error occurs, return the
    ''' DefaultValue. Does not throw errors.
    ''' </summary>
    ''' <param name="p_ItemName">Name of the item to read.</param>
    ''' <param name="p_SectionName">Name of the section containing the item to read.</param>
    ''' <param name="p_DefaultValue">Value to return if the requested item cannot be found.</param>
    Public Overrides Function ReadValue(ByVal p_ItemName As String,
                                        ByVal p_SectionName As String,
                                        ByVal p_DefaultValue As String) As String
        Dim fullName As String = GetFullName(p_ItemName, p_SectionName)

        Select Case Location
            Case PersistenceStore.StorageLocation.Workbook
                Return XLWorkbook.DefinedNameGetStringValue(m_Workbook, fullName, p_DefaultValue)
            Case PersistenceStore.StorageLocation.Worksheet
                Return XLWorksheet.DefinedNameGetStringValue(m_Worksheet, fullName, p_DefaultValue)
            Case Else
                Return MyBase.ReadValue(p_ItemName, p_SectionName, p_DefaultValue)
        End Select
    End Function

    ''' <summary>
    ''' Read a double value from the persistence store and return it. If not found or an error occurs, return the
    ''' DefaultValue. Does not throw errors.
    ''' </summary>
    ''' <param name="p_ItemName">Name of the item to read.</param>
    ''' <param name="p_SectionName">Name of the section containing the item to read.</param>
    ''' <param name="p_DefaultValue">Value to return if the requested item cannot be found.</param>
    Public Overrides Function ReadValue(ByVal p_ItemName As String,
                                        ByVal p_SectionName As String,
                                        ByVal p_DefaultValue As Double) As Double
        Dim fullName As String = GetFullName(p_ItemName, p_SectionName)

        Select Case Location
            Case PersistenceStore.StorageLocation.Workbook
                Return XLWorkbook.DefinedNameGetNumericValue(m_Workbook, fullName, p_DefaultValue)
            Case PersistenceStore.StorageLocation.Worksheet
                Return XLWorksheet.DefinedNameGetNumericValue(m_Worksheet, fullName, p_DefaultValue)
            Case Else
                Return MyBase.ReadValue(p_ItemName, p_SectionName, p_DefaultValue)
        End Select
    End Function

    ''' <summary>
    ''' Read an integer value from the persistence store and return it. If not found or an error occurs, return the
    ''' DefaultValue. Does not throw errors.
    ''' </summary>
    ''' <param name="p_ItemName">Name of the item to read.</param>
    ''' <param name="p_SectionName">Name of the section containing the item to read.</param>
    ''' <param name="p_DefaultValue">Value to return if the requested item cannot be found.</param>
    Public Overrides Function ReadValue(ByVal p_ItemName As String,
                                        ByVal p_SectionName As String,
                                        ByVal p_DefaultValue As Integer) As Integer
        Dim fullName As String = GetFullName(p_ItemName, p_SectionName)
        Dim maybeInteger As Double

        Select Case Location
            Case PersistenceStore.StorageLocation.Workbook
                ' The Integer default widens to Double for the numeric read.
                maybeInteger = XLWorkbook.DefinedNameGetNumericValue(m_Workbook, fullName, p_DefaultValue)
            Case PersistenceStore.StorageLocation.Worksheet
                maybeInteger = XLWorksheet.DefinedNameGetNumericValue(m_Worksheet, fullName, p_DefaultValue)
            Case Else
                Return MyBase.ReadValue(p_ItemName, p_SectionName, p_DefaultValue)
        End Select

        ' A stored whole number such as 3.0 returns 3. A fractional value such as 3.5 returns the
        ' default instead.
        Return If(DoubleUtil.IsIntegerDoubleValue(maybeInteger, True), CInt(maybeInteger), p_DefaultValue)
    End Function

    ''' <summary>
    ''' Read an enumerated value from the persistence store and return it. If not found or an error occurs, return the
    ''' DefaultValue. Does not throw errors.
    ''' </summary>
    ''' <param name="p_ItemName">Name of the item to read.</param>
    ''' <param name="p_SectionName">Name of the section containing the item to read.</param>
    ''' <param name="p_DefaultValue">Value to return if the requested item cannot be found.</param>
    Public Overrides Function ReadEnum(Of T)(ByVal p_ItemName As String,
                                                          ByVal p_SectionName As String,
                                                          ByVal p_DefaultValue As T) As T
        Dim fullName As String = GetFullName(p_ItemName, p_SectionName)
        ' Unboxing to Integer succeeds only for enums whose underlying type is Integer. Other
        ' enums, or non-enum structures, throw InvalidCastException.
        Dim defaultInt As Integer = DirectCast(CType(p_DefaultValue, Object), Integer)
        Dim maybeInteger As Integer

        Select Case Location
            Case PersistenceStore.StorageLocation.Workbook,
                 PersistenceStore.StorageLocation.Worksheet

                ' This reuses the Integer read, so a missing or fractional value yields the
                ' default. The number is not checked against the enum's defined members.
                maybeInteger = ReadValue(p_ItemName, p_SectionName, defaultInt)

            Case Else
                Return MyBase.ReadEnum(p_ItemName, p_SectionName, p_DefaultValue)
        End Select

        ' An Integer boxed as Object can be unboxed to an enum whose underlying type is Integer.
        Return DirectCast(CType(maybeInteger, Object), T)
    End Function

    ''' <summary>
    ''' Write a Boolean value to the persistence store.
    ''' </summary>
    ''' <param name="p_ItemName">Name of the item to write.</param>
    ''' <param name="p_SectionName">Name of the section in which to write the item.</param>
    ''' <param name="p_Value">Value to write.</param>
    Public Overrides Sub WriteValue(ByVal p_ItemName As String,
                                    ByVal p_SectionName As String,
                                    ByVal p_Value As Boolean)
        Dim fullName As String = GetFullName(p_ItemName, p_SectionName)
        Select Case Location
            Case PersistenceStore.StorageLocation.Workbook
                XLWorkbook.DefinedNameSetNumericBoolean(m_Workbook, fullName, p_Value, False)
            Case PersistenceStore.StorageLocation.Worksheet
                XLWorksheet.DefinedNameSetNumericBoolean(m_Worksheet, fullName, p_Value, False)
            Case Else
                MyBase.WriteValue(p_ItemName, p_SectionName, p_Value)
        End Select
    End Sub

    ''' <summary>
    ''' Write a string value to the persistence store.
    ''' </summary>
    ''' <param name="p_ItemName">Name of the item to write.</param>
    ''' <param name="p_SectionName">Name of the section in which to write the item.</param>
    ''' <param name="p_Value">Value to write.</param>
    Public Overrides Sub WriteValue(ByVal p_ItemName As String,
                                    ByVal p_SectionName As String,
                                    ByVal p_Value As String)
        Dim fullName As String = GetFullName(p_ItemName, p_SectionName)
        Select Case Location
            Case PersistenceStore.StorageLocation.Workbook
                XLWorkbook.DefinedNameSetStringValue(m_Workbook, fullName, p_Value, False)
            Case PersistenceStore.StorageLocation.Worksheet
                XLWorksheet.DefinedNameSetStringValue(m_Worksheet, fullName, p_Value, False)
            Case Else
                MyBase.WriteValue(p_ItemName, p_SectionName, p_Value)
        End Select
    End Sub

    ''' <summary>
    ''' Write a double value to the persistence store.
    ''' </summary>
    ''' <param name="p_ItemName">Name of the item to write.</param>
    ''' <param name="p_SectionName">Name of the section in which to write the item.</param>
    ''' <param name="p_Value">Value to write.</param>
    Public Overrides Sub WriteValue(ByVal p_ItemName As String,
                                    ByVal p_SectionName As String,
                                    ByVal p_Value As Double)
        Dim fullName As String = GetFullName(p_ItemName, p_SectionName)
        Select Case Location
            Case PersistenceStore.StorageLocation.Workbook
                XLWorkbook.DefinedNameSetNumericValue(m_Workbook, fullName, p_Value, False)
            Case PersistenceStore.StorageLocation.Worksheet
                XLWorksheet.DefinedNameSetNumericValue(m_Worksheet, fullName, p_Value, False)
            Case Else
                MyBase.WriteValue(p_ItemName, p_SectionName, p_Value)
        End Select
    End Sub

    ''' <summary>
    ''' Write an integer value to the persistence store.
    ''' </summary>
    ''' <param name="p_ItemName">Name of the item to write.</param>
    ''' <param name="p_SectionName">Name of the section in which to write the item.</param>
    ''' <param name="p_Value">Value to write.</param>
    Public Overrides Sub WriteValue(ByVal p_ItemName As String,
                                    ByVal p_SectionName As String,
                                    ByVal p_Value As Integer)
        Dim fullName As String = GetFullName(p_ItemName, p_SectionName)
        Select Case Location
            Case PersistenceStore.StorageLocation.Workbook
                ' Integers are written through the numeric setter, so they read back as Doubles
                ' and pass the whole-number check.
                XLWorkbook.DefinedNameSetNumericValue(m_Workbook, fullName, p_Value, False)
            Case PersistenceStore.StorageLocation.Worksheet
                XLWorksheet.DefinedNameSetNumericValue(m_Worksheet, fullName, p_Value, False)
            Case Else
                MyBase.WriteValue(p_ItemName, p_SectionName, p_Value)
        End Select
    End Sub

    ''' <summary>
    ''' Write an enumerated value to the persistence store.
    ''' </summary>
    ''' <param name="p_ItemName">Name of the item to write.</param>
    ''' <param name="p_SectionName">Name of the section in which to write the item.</param>
    ''' <param name="p_Value">Value to write.</param>
    Public Overrides Sub WriteEnum(Of T)(ByVal p_ItemName As String,
                                                      ByVal p_SectionName As String,
                                                      ByVal p_Value As T)
        Dim fullName As String = GetFullName(p_ItemName, p_SectionName)
        ' Same precondition as ReadEnum: the enum's underlying type must be Integer.
        Dim valueToStore As Integer = DirectCast(CType(p_Value, Object), Integer)

        Select Case Location
            Case PersistenceStore.StorageLocation.Workbook
                XLWorkbook.DefinedNameSetNumericValue(m_Workbook, fullName, valueToStore, False)
            Case PersistenceStore.StorageLocation.Worksheet
                XLWorksheet.DefinedNameSetNumericValue(m_Worksheet, fullName, valueToStore, False)
            Case Else
                MyBase.WriteEnum(p_ItemName, p_SectionName, p_Value)
        End Select
    End Sub

    ''' <summary>
    ''' With StoragePath "DT" and separator "_", item "Width" in section "Opts" becomes
    ''' "DT_Opts_Width". With a blank section it becomes "DT_Width". A whitespace-only section
    ''' counts as none, while a whitespace-only item name throws.
    ''' </summary>
    Private Function GetFullName(p_ItemName As String, p_SectionName As String) As String
        If String.IsNullOrWhiteSpace(p_ItemName) Then Throw New ArgumentNullException("ItemName")

        If String.IsNullOrWhiteSpace(p_SectionName) Then
            Return String.Format("{0}{1}{2}", StoragePath, m_NameSeparator, p_ItemName)
        Else
            Return String.Format("{0}{1}{2}{1}{3}", StoragePath, m_NameSeparator, p_SectionName, p_ItemName)
        End If
    End Function

End Class
