' Two test-set registries, TestSet and SRATestSet, built from the same code. Each constructor
' scans the executing assembly by reflection for subclasses of the instance's runtime type, and
' turns their public static methods into SingleTest delegates keyed by method name. AllTests lists
' those names, and GetTest returns the delegate for one of them, so a caller enumerates first and
' then fetches. The protected shared helpers let subclass tests check that an action throws an
' expected exception type, optionally with a test workbook open.
Imports Microsoft.Office.Interop.Excel
Imports System.Reflection

Public Class TestSet
    Implements ITestSet

    ''' <summary>
    ''' Filled only by the constructor. The indexer assignment overwrites rather than throwing, so
    ''' two subclasses with a same-named method keep whichever GetTypes returns last, and GetTypes
    ''' has no guaranteed order.
    ''' </summary>
    Private m_AllTests As New Dictionary(Of String, ITestSet.SingleTest)

    ''' <summary>
    ''' The XDK root as the test sets name it unqualified (inside this namespace a bare Risk
    ''' would name the Galvator.Risk namespace).
    ''' </summary>
    Protected Class Risk
        Inherits Galvator.Risk.XDK.Risk
    End Class

    Sub New()
        ' Me.GetType is the runtime type. Constructing a derived set therefore registers only that
        ' set's own subclasses, never itself, while constructing TestSet directly collects every
        ' descendant.
        Dim thisType As Type = Me.GetType
        For Each t As Type In Assembly.GetExecutingAssembly.GetTypes
            If t.IsSubclassOf(thisType) Then
                For Each m As MethodInfo In t.GetMethods
                    ' The DeclaringType filter drops inherited public members such as AllTests,
                    ' GetTest and Object's methods. The protected helpers fail IsPublic.
                    If m.IsPublic AndAlso m.DeclaringType Is t Then
                        If Not m.IsStatic Then
                            MsgBox("There is a public function " & m.Name & " in the test set " & t.Name & ", but it's not static.", MsgBoxStyle.OkOnly, "Warning")
                        ElseIf m.IsAbstract Then
                            MsgBox("There is a public function " & m.Name & " in the test set " & t.Name & ", but it's abstract.", MsgBoxStyle.OkOnly, "Warning")
                        Else
                            Dim singleTest As ITestSet.SingleTest
                            Try
                                ' CreateDelegate throws when the method's signature does not match
                                ' SingleTest. The catch warns and skips that method, so one bad
                                ' method does not abort the whole scan.
                                singleTest = CType(m.CreateDelegate(GetType(ITestSet.SingleTest)), ITestSet.SingleTest)
                            Catch ex As Exception
                                MsgBox("There is a public function " & m.Name & " in the test set " & t.Name & ", but it cannot be cast to ITestSet.SingleTest.", MsgBoxStyle.OkOnly, "Warning")
                                Continue For
                            End Try
                            m_AllTests(m.Name) = singleTest
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    Public Function AllTests() As String() Implements ITestSet.AllTests
        AllTests = m_AllTests.Keys.ToArray
    End Function

    Public Function GetTest(p_FunctionName As String) As ITestSet.SingleTest Implements ITestSet.GetTest
        ' An unknown name makes the dictionary indexer throw KeyNotFoundException, so names should
        ' come from AllTests.
        GetTest = m_AllTests(p_FunctionName)
    End Function

    ''' <summary>
    ''' If the action does not throw, exc stays Nothing and is still passed on, leaving
    ''' Assert.TestException to judge the missing exception.
    ''' </summary>
    Protected Shared Sub TestExceptionWithWorkbook(p_TestHelper As ITestHelper, p_TestName As String, p_Action As Action, p_ExpectedExceptionType As Type, p_FileName As String)
        Dim wb As Workbook = Nothing ' just so we can safely close it in the finally block
        Dim exc As Exception = Nothing
        Try
            ' If opening throws, wb remains Nothing, the Finally skips Close, and the exception
            ' propagates without any assertion being made.
            wb = p_TestHelper.OpenTestFile(p_FileName, False)
            With p_TestHelper.Assert
                Try
                    p_Action.Invoke
                Catch ex As Exception
                    exc = ex
                End Try
                .TestException(p_ExpectedExceptionType, exc, p_TestName)
            End With
        Finally
            ' Closing without saving keeps the action's edits out of the test file. It also runs
            ' when the assertion itself throws.
            If wb IsNot Nothing Then wb.Close(SaveChanges:=False)
        End Try
    End Sub

    ''' <summary>
    ''' Same capture-then-assert flow as TestExceptionWithWorkbook, but no workbook is opened.
    ''' </summary>
    Protected Shared Sub TestException(p_TestHelper As ITestHelper, p_TestName As String, p_Action As Action, p_ExpectedExceptionType As Type)
        Dim exc As Exception = Nothing
        With p_TestHelper.Assert
            Try
                p_Action.Invoke
            Catch ex As Exception
                exc = ex
            End Try
            .TestException(p_ExpectedExceptionType, exc, p_TestName)
        End With
    End Sub

End Class

''' <summary>
''' Duplicates TestSet member for member. Because its scan compares against its own runtime type,
''' classes derived from TestSet are never registered here, and SRATestSet subclasses never appear
''' in TestSet.
''' </summary>
Public Class SRATestSet
    Implements ITestSet

    Private m_AllTests As New Dictionary(Of String, ITestSet.SingleTest)

    Sub New()
        Dim thisType As Type = Me.GetType
        For Each t As Type In Assembly.GetExecutingAssembly.GetTypes
            ' Only types deriving from SRATestSet pass this check.
            If t.IsSubclassOf(thisType) Then
                For Each m As MethodInfo In t.GetMethods
                    If m.IsPublic AndAlso m.DeclaringType Is t Then
                        If Not m.IsStatic Then
                            MsgBox("There is a public function " & m.Name & " in the test set " & t.Name & ", but it's not static.", MsgBoxStyle.OkOnly, "Warning")
                        ElseIf m.IsAbstract Then
                            MsgBox("There is a public function " & m.Name & " in the test set " & t.Name & ", but it's abstract.", MsgBoxStyle.OkOnly, "Warning")
                        Else
                            Dim singleTest As ITestSet.SingleTest
                            Try
                                singleTest = CType(m.CreateDelegate(GetType(ITestSet.SingleTest)), ITestSet.SingleTest)
                            Catch ex As Exception
                                MsgBox("There is a public function " & m.Name & " in the test set " & t.Name & ", but it cannot be cast to ITestSet.SingleTest.", MsgBoxStyle.OkOnly, "Warning")
                                Continue For
                            End Try
                            m_AllTests(m.Name) = singleTest
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    Public Function AllTests() As String() Implements ITestSet.AllTests
        AllTests = m_AllTests.Keys.ToArray
    End Function

    Public Function GetTest(p_FunctionName As String) As ITestSet.SingleTest Implements ITestSet.GetTest
        GetTest = m_AllTests(p_FunctionName)
    End Function

    Protected Shared Sub TestExceptionWithWorkbook(p_TestHelper As ITestHelper, p_TestName As String, p_Action As Action, p_ExpectedExceptionType As Type, p_FileName As String)
        Dim wb As Workbook = Nothing ' just so we can safely close it in the finally block
        Dim exc As Exception = Nothing
        Try
            wb = p_TestHelper.OpenTestFile(p_FileName, False)
            With p_TestHelper.Assert
                Try
                    p_Action.Invoke
                Catch ex As Exception
                    exc = ex
                End Try
                .TestException(p_ExpectedExceptionType, exc, p_TestName)
            End With
        Finally
            If wb IsNot Nothing Then wb.Close(SaveChanges:=False)
        End Try
    End Sub

    Protected Shared Sub TestException(p_TestHelper As ITestHelper, p_TestName As String, p_Action As Action, p_ExpectedExceptionType As Type)
        Dim exc As Exception = Nothing
        With p_TestHelper.Assert
            Try
                p_Action.Invoke
            Catch ex As Exception
                exc = ex
            End Try
            .TestException(p_ExpectedExceptionType, exc, p_TestName)
        End With
    End Sub

End Class
