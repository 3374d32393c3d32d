' Checks that the XDK exposes the loaded Evolver add-in workbook and that its DisplayAlerts
' setting can be written and read back in both directions.
Imports System.Runtime.CompilerServices

Imports Galvator.Evolver.XDK

Public Class Test_Evolver_GeneralTest
    Inherits TestSet

    ''' <summary>
    ''' Passes only if XDK.Evolver.Addin is the very same object as the open workbook named
    ''' Evolver.xlam.
    ''' </summary>
    Public Shared Sub Test_Evolver_AddIn(ByVal p_TestHelper As ITestHelper)
        'Check the Add-In
        p_TestHelper.Assert.ReferenceEquality(p_TestHelper.ExcelApplication.Workbooks("Evolver.xlam"), XDK.Evolver.Addin, "Addin")
    End Sub

    Public Shared Sub Test_Evolver_DisplayAlerts(ByVal p_TestHelper As ITestHelper)
        ' Nullable so the Finally writes back only a value that was actually read; if that first
        ' read throws, nothing is restored.
        Dim originalAlertsState As Nullable(Of Boolean) = Nothing

        Try
            Dim assert As IAssert = p_TestHelper.Assert

            'Save the current state
            originalAlertsState = XDK.Evolver.DisplayAlerts

            'Test
            XDK.Evolver.DisplayAlerts = False
            assert.EqualBooleans(False, XDK.Evolver.DisplayAlerts, "A")
            XDK.Evolver.DisplayAlerts = True
            assert.EqualBooleans(True, XDK.Evolver.DisplayAlerts, "B")
            XDK.Evolver.DisplayAlerts = False
            assert.EqualBooleans(False, XDK.Evolver.DisplayAlerts, "C")
        Finally
            'Reset the initial state
            If originalAlertsState.HasValue Then XDK.Evolver.DisplayAlerts = originalAlertsState.Value
        End Try
    End Sub
End Class
