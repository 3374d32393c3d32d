' Collects test methods by reflection and supplies shared helpers for tests that expect an
' exception. The constructor scans the executing assembly for subclasses of the instance's runtime
' type. It wraps each of their own public shared methods as an ITestSet.SingleTest delegate keyed
' by method name, and shows a warning box for each method it cannot use. AllTests and GetTest only
' read that dictionary afterwards.
Imports Microsoft.Office.Interop

Public Class TestSet
    Implements ITestSet

    ''' <summary>
    ''' Filled only by the constructor; a name found in two subclasses keeps whichever type the scan
    ''' reached last.
    ''' </summary>
    Private m_AllTests As Dictionary(Of String, ITestSet.SingleTest)

    Public Sub New()
        m_AllTests = New Dictionary(Of String, ITestSet.SingleTest)()

        ' The runtime type is used, so New TestSet collects every subclass, while a subclass
        ' instance would miss its own methods because a type is not its own subclass.
        Dim thisType As Type = Me.GetType()

        For Each t As Type In Reflection.Assembly.GetExecutingAssembly().GetTypes()

            If t.IsSubclassOf(thisType) Then

                For Each info As Reflection.MethodInfo In t.GetMethods()

                    ' GetMethods also returns inherited public members such as AllTests; the
                    ' DeclaringType test keeps only methods written in t itself.
                    If info.IsPublic AndAlso info.DeclaringType Is t Then

                        If Not info.IsStatic Then
                            MsgBox("There is a public function " & info.Name & " in the test set " & t.Name & ", but it's not static.", , "Warning")
                        ElseIf info.IsAbstract Then
                            MsgBox("There is a public function " & info.Name & " in the test set " & t.Name & ", but it's abstract.", , "Warning")
                        Else
                            Dim d As ITestSet.SingleTest
                            Try
                                ' CreateDelegate throws when the signature does not fit
                                ' SingleTest; the catch warns and moves to the next method.
                                d = DirectCast(info.CreateDelegate(GetType(ITestSet.SingleTest)), ITestSet.SingleTest)
                            Catch ex As Exception
                                MsgBox("There is a public function " & info.Name & " in the test set " & t.Name & ", but it cannot be cast to ITestSet.SingleTest.", , "Warning")
                                Continue For
                            End Try
                            m_AllTests(info.Name) = d
                        End If

                    End If

                Next

            End If

        Next

    End Sub

    Public Function AllTests() As String() Implements ITestSet.AllTests
        Return m_AllTests.Keys.ToArray()
    End Function

    Function GetTest(ByVal p_FunctionName As String) As ITestSet.SingleTest Implements ITestSet.GetTest
        ' Throws KeyNotFoundException for a name that AllTests did not return.
        Return m_AllTests(p_FunctionName)
    End Function

    Protected Shared Sub TestExceptionWithWorkbook(ByVal p_TestHelper As ITestHelper, ByVal p_TestName As String, ByVal p_Action As Action, ByVal p_ExpectedExceptionType As Type, ByVal p_FileName As String)
        Dim wb As Excel.Workbook = Nothing
        Dim ex As Exception = Nothing

        Try

            wb = p_TestHelper.OpenTestFile(p_FileName)
            Dim assert As IAssert = p_TestHelper.Assert
            Try
                p_Action()
            Catch e As Exception
                ' If the action does not throw, ex stays Nothing and that Nothing is what the
                ' assert receives.
                ex = e
            End Try
            assert.TestException(p_ExpectedExceptionType, ex, p_TestName)

        Finally
            ' wb stays Nothing if OpenTestFile threw, so Close is skipped; otherwise the file
            ' closes unsaved even when the action or the assert failed.
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    Protected Shared Sub TestException(ByVal p_TestHelper As ITestHelper, ByVal p_TestName As String, ByVal p_Action As Action, ByVal p_ExpectedExceptionType As Type)

        Dim ex As Exception = Nothing
        Dim assert As IAssert = p_TestHelper.Assert
        Try
            p_Action()
        Catch e As Exception
            ex = e
        End Try
        assert.TestException(p_ExpectedExceptionType, ex, p_TestName)

    End Sub

End Class
