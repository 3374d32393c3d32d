Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel
Imports Galvator.Risk.Manager
Imports Galvator.Risk.XDK

''' <summary>
''' The main class for testing
''' </summary>
''' <remarks>
''' created in the testing workbook through the "createTestingObject" command:
'''  Set myTesting = myExcelApplication.Run("createTestingObject")
''' It will be then available in the worbook:
'''   Application.ActiveWorkbook.myTesting
''' The initial call (creating the myTesting object in the test workbook) should be always
''' preceded by setting a lock on the workbook.
''' That is critical, as if you have an Open() code in the test workbook calling createTestingObject,
''' the myTesting object ends up invalidated (cached by the command manager).
''' </remarks>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class Main

#Region "Declarations"

    ''' <summary>
    ''' These are shared, so Risk is initialized once per process rather than once per Main
    ''' object.
    ''' </summary>
    Private Shared s_RiskInitialized As Boolean = False                 ' has the initialization been performed already?
    ''' <summary>
    ''' This is shared by UpdateWorkbookPath and UpdateSRAWorkbookPath, so a path seen by either
    ''' one suppresses the question in the other.
    ''' </summary>
    Private Shared s_LastFullWorkbookPath As String = ""  ' Last workbook path

#End Region 'Declarations

#Region "Construction"

    ''' <summary>
    ''' Default object constructor. There shouldn't be any in-situ construction, in-place initialization
    ''' or construction from the base class.
    ''' </summary>
    ''' <remarks>
    ''' Object construction can be called from various parts,
    ''' so this is the effective place to initialize objects once.
    ''' It should be the only place in the object to initialize any fields
    ''' </remarks>
    Public Sub New()

    End Sub

#End Region 'Construction

#Region "Basic Infrastructure"

    ''' <summary>
    ''' Reserved for future versions
    ''' </summary>
    ''' <param name="param8">Reserved for future versions. Leave blank.</param>
    Public Sub Reserved(param8 As Integer)

    End Sub

    ''' <summary>
    ''' Gets a hash code value. See the documentation for the inherited GetHashCode 
    ''' method for more information.
    ''' </summary>
    ''' <returns>A 32-bit signed integer hash code.</returns>
    <ComVisibleAttribute(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    ''' <summary>
    ''' Returns a value that indicates whether this instance is equal to a specified object.
    ''' </summary>
    ''' <param name="obj">An object to compare with this instance.</param>
    ''' <returns>true if obj equals the type and value of this instance; otherwise, false.</returns>
    <ComVisibleAttribute(False)> _
    Public Overrides Function Equals(obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

#End Region 'Basic Infrastructure

#Region "Initialization"

    ''' <summary>
    ''' Lazily initialize Risk when first command is being executed
    ''' </summary>
    Private Sub InitializeRisk()
        If Not s_RiskInitialized Then
            ' The flag is set only after Initialize returns, so an Initialize that throws is
            ' tried again on the next command.
            XDK.Risk.Initialize()
            s_RiskInitialized = True
        End If
    End Sub

#End Region 'Initialization

#Region "Factory"

    ''' <summary>
    ''' Creates testing engine using selected assert type 
    ''' </summary>
    ''' <param name="p_ReportInExcel">Is the class supposed to report problems to Excel cells?</param>
    ''' <returns>Created tester object</returns>
    Public Function CreateTester(p_ReportInExcel As Boolean) As Tester
        InitializeRisk()
        Dim testSet As ITestSet
        Dim assert As IAssert
        ' Only the reporting target depends on the argument. The Tester type and test set are
        ' fixed by the factory.
        If p_ReportInExcel Then
            assert = New Assert_Excel(XDK.Risk.ExcelApplication)
        Else
            assert = New Assert_MsgBox()
        End If
        testSet = New TestSet()
        Return New Tester(assert, testSet)
    End Function

    ''' <summary>
    ''' Creates testing engine using selected assert type 
    ''' </summary>
    ''' <param name="p_ReportInExcel">Is the class supposed to report problems to Excel cells?</param>
    ''' <returns>Created tester object</returns>
    Public Function CreateSRATester(p_ReportInExcel As Boolean) As SRATester
        InitializeRisk()
        Dim testSet As ITestSet
        Dim assert As IAssert
        If p_ReportInExcel Then
            assert = New Assert_Excel(XDK.Risk.ExcelApplication)
        Else
            assert = New Assert_MsgBox()
        End If
        ' This differs from CreateTester only in the test set and the tester type.
        testSet = New SRATestSet()
        Return New SRATester(assert, testSet)
    End Function

#End Region 'Factory

#Region "User Commands"

    ''' <summary>
    ''' Updates full name (including path) of test workbook, used by non-test command
    ''' </summary>
    ''' <remarks>
    '''   Application.ActiveWorkbook.myTesting.UpdateWorkbookPath
    ''' </remarks>
    Public Sub UpdateWorkbookPath()
        InitializeRisk()
        ' Any failure, such as no active workbook, is swallowed and the command ends silently.
        Try
            Dim wb = XDK.Risk.ExcelApplication.ActiveWorkbook
            Dim path = wb.Path
            ' An unsaved workbook has an empty Path, so there is no location to offer as
            ' default.
            If String.IsNullOrWhiteSpace(path) Then
                Return
            End If
            Dim fullname = path & "\" & wb.Name
            Dim oldPath = DebuggingCommands.DefaultTestingWorkbookPath
            ' The user is asked only when the path differs from both the stored default and
            ' the last path seen. Saving again to a declined location therefore does not ask a
            ' second time.
            If fullname <> oldPath AndAlso fullname <> s_LastFullWorkbookPath Then
                ' This is a new path
                If MsgBox($"You saved the testing workbook at the location: {fullname}. Do you want to make this location default?", vbYesNo) = vbYes Then
                    DebuggingCommands.DefaultTestingWorkbookPath = fullname
                End If
            End If
            ' This is recorded whether the user answered Yes or No.
            s_LastFullWorkbookPath = fullname
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Updates full name (including path) of test workbook, used by non-test command
    ''' </summary>
    ''' <remarks>
    '''   Application.ActiveWorkbook.myTesting.UpdateWorkbookPath
    ''' </remarks>
    Public Sub UpdateSRAWorkbookPath()
        InitializeRisk()
        Try
            Dim wb = XDK.Risk.ExcelApplication.ActiveWorkbook
            Dim path = wb.Path
            If String.IsNullOrWhiteSpace(path) Then
                Return
            End If
            Dim fullname = path & "\" & wb.Name
            Dim oldPath = DebuggingCommands.DefaultSRATestingWorkbookPath
            If fullname <> oldPath AndAlso fullname <> s_LastFullWorkbookPath Then
                ' This is a new path
                If MsgBox($"You saved the SRA testing workbook at the location: {fullname}. Do you want to make this location default?", vbYesNo) = vbYes Then
                    DebuggingCommands.DefaultSRATestingWorkbookPath = fullname
                End If
            End If
            s_LastFullWorkbookPath = fullname
        Catch ex As Exception

        End Try
    End Sub

#End Region 'User Commands

End Class
