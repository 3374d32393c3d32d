Imports Microsoft.Office.Interop.Excel
Imports Galvator.Risk.XDK

''' <summary>Tests for the Risk object</summary>
Public Class Test_Risk
    Inherits TestSet

#Region "Frequently used properties"

    ''' <summary>Tests the Addin property of the Risk object</summary>
    ''' <param name="p_TestHelper">An ITestHelper object</param>
    Public Shared Sub Test_Risk_AddIn(ByVal p_TestHelper As ITestHelper)
        ' Workbooks("Risk.xlam") throws if the add-in is not loaded in this Excel instance. In
        ' that case the test fails before the reference comparison.
        p_TestHelper.Assert.ReferenceEquality(p_TestHelper.ExcelApplication.Workbooks("Risk.xlam"), XDK.Risk.Addin, "Addin")
    End Sub

    ''' <summary>Tests the DisplayAlerts property of the Risk object
    ''' </summary>
    ''' <param name="p_TestHelper">An ITestHelper object</param>
    Public Shared Sub Test_Risk_DisplayAlerts(ByVal p_TestHelper As ITestHelper)

        ' This is nullable so the Finally block restores the setting only if the first read
        ' succeeded.
        Dim initialValue As Boolean?

        Try

            With p_TestHelper.Assert

                initialValue = XDK.Risk.DisplayAlerts

                ' Setting False, then True, then False checks both transitions, so a setter that
                ' ignores one direction can't pass.
                XDK.Risk.DisplayAlerts = False
                .EqualBooleans(False, XDK.Risk.DisplayAlerts, "A")

                XDK.Risk.DisplayAlerts = True
                .EqualBooleans(True, XDK.Risk.DisplayAlerts, "B")

                XDK.Risk.DisplayAlerts = False
                .EqualBooleans(False, XDK.Risk.DisplayAlerts, "C")

            End With

        Finally
            ' Restore the initial value
            If initialValue.HasValue Then XDK.Risk.DisplayAlerts = CType(initialValue, Boolean)
        End Try

    End Sub

    ''' <summary>Tests the ExcelApplication property of the Risk object
    ''' </summary>
    ''' <param name="p_TestHelper">An ITestHelper object</param>
    Public Shared Sub Test_Risk_ExcelApplication(ByVal p_TestHelper As ITestHelper)
        p_TestHelper.Assert.ReferenceEquality(p_TestHelper.ExcelApplication, XDK.Risk.ExcelApplication, "Excel application")
    End Sub

    ''' <summary>Tests the InterfaceMode property of the Risk object
    ''' </summary>
    ''' <param name="p_TestHelper">An ITestHelper object</param>
    Public Shared Sub Test_Risk_InterfaceMode(ByVal p_TestHelper As ITestHelper)
        p_TestHelper.Assert.EqualEnums(RiskInterfaceMode.StandardOperation, XDK.Risk.InterfaceMode, GetType(RiskInterfaceMode), "Interface mode")
    End Sub

#End Region

#Region "Static VBA function members"

    ''' <summary>Tests the Sample function of the Risk object</summary>
    ''' <param name="p_TestHelper">An ITestHelper object</param>
    Public Shared Sub Test_Risk_Sample(ByVal p_TestHelper As ITestHelper)
        With p_TestHelper.Assert
            ' A standard deviation of 0 makes every sample exactly 1, so no tolerance is needed.
            .EqualDoubles(1, XDK.Risk.Sample("=RiskNormal(1,0)", False, Nothing), "A")
            ' A formula that can't be evaluated is expected to give NaN rather than raise an
            ' exception.
            .EqualDoubles(Double.NaN, XDK.Risk.Sample("=BLAHHH", False, Nothing), "B")
            Dim sample As Double = XDK.Risk.Sample("=RiskUniform(0,1)", False, Nothing)
            .IsTrue((sample >= 0) And (sample <= 1), "C")
        End With
    End Sub

    ''' <summary>Tests the SampleArray function of the Risk object</summary>
    ''' <param name="p_TestHelper">An ITestHelper object</param>
    Public Shared Sub Test_Risk_SampleArray(ByVal p_TestHelper As ITestHelper)
        With p_TestHelper.Assert
            Dim samples As Double() = XDK.Risk.SampleArray("=RiskUniform(0,1)", 1000, False, Nothing)
            ' The divisor 1000 must equal the sample count passed above. Uniform(0,1) has mean 0.5
            ' and variance 1/12 ≈ 0.0833. The standard error of the mean is sqrt(0.0833/1000) ≈
            ' 0.0091, so a tolerance of 0.05 allows about 5.5 standard errors.
            Dim mean As Double = samples.Sum / 1000
            Dim variance As Double = samples.Sum(Function(x) (x - mean) * (x - mean)) / 1000
            .EqualDoubles(0.5, mean, "mean", 0.05)
            .EqualDoubles(1 / 12, variance, "variance", 0.01)
        End With
    End Sub

    ''' <summary>Tests the results of samples properly placed inside a UDFs, called during simulation have the expected statistics
    ''' This is an important consistency test because, the distributions inside in UDFs are Resampling distributions, and results
    ''' might vary.
    ''' </summary>
    ''' <param name="p_TestHelper">An ITestHelper object</param>
    Public Shared Sub Test_Risk_Sample_InsideAUDFDuringASimulation(ByVal p_TestHelper As ITestHelper)

        Dim w As Workbook = Nothing

        Try
            With p_TestHelper.Assert

                ' Open test model
                w = p_TestHelper.OpenTestFile("UDFSim.xls", True)

                ' Assert the mean of the first simulated output
                .EqualDoubles(20.4638, XDK.Risk.Simulation.Results.GetSimulatedOutput(0, Nothing).Mean, "A", 0.00005)

            End With

        Finally
            ' Close the test file we opened
            If w IsNot Nothing Then w.Close(False)
        End Try

    End Sub

#End Region

End Class
