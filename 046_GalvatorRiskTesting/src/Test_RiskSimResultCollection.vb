' Runs simulations on Finance.xls through XDK.Risk.Simulation and checks what Results reports
' afterwards. The tests cover existence and input/output counts before and after Clear, the
' generator and seed that were set, lookup of outputs by simulation name, and an ArgumentException
' for an unknown name. Each test opens the workbook without simulating on open, sets
' AutomaticResultsDisplay to NoAutomaticResults before Start, and closes the workbook without
' saving in Finally, even after a failed assertion.
Imports Galvator.Risk.XDK
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Test_RiskSimResultCollection
	Inherits TestSet
	
    ' According to the Test Document, this test should be run with 'Finance.xls'
    Public Shared Sub Test_RiskSimResultCollection_SimpleSimulation(ByVal p_TestHelper As ITestHelper)
        Dim l_Model As Excel.Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            ' Back when Risk.Simulation.Results.Clear was used, it was found that sometimes one simulation still existed after clearing
            ' was complete.
            XDK.Risk.Simulation.Results.Clear()

            l_Assert.EqualBooleans(False, XDK.Risk.Simulation.Results.Exist, "A: Results Exist")
            l_Assert.EqualIntegers(0, XDK.Risk.Simulation.Results.NumInputs, "A: # Inputs")
            l_Assert.EqualIntegers(0, XDK.Risk.Simulation.Results.NumOutputs, "A: # Outputs")

            l_Model = p_TestHelper.OpenTestFile("Finance.xls", False)

            XDK.Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.NoAutomaticResults
            XDK.Risk.Simulation.Start()

            l_Assert.EqualBooleans(True, XDK.Risk.Simulation.Results.Exist, "B: Results Exist")
            ' 22 inputs and 11 outputs are the counts expected for Finance.xls; a different test
            ' file would change them.
            l_Assert.EqualIntegers(22, XDK.Risk.Simulation.Results.NumInputs, "B: # Inputs")
            l_Assert.EqualIntegers(11, XDK.Risk.Simulation.Results.NumOutputs, "B: # Outputs")

            ' Clearing after a completed run must bring all three values back to the state checked
            ' under A, which the C checks repeat.
            XDK.Risk.Simulation.Results.Clear()

            l_Assert.EqualBooleans(False, XDK.Risk.Simulation.Results.Exist, "C: Results Exist")
            l_Assert.EqualIntegers(0, XDK.Risk.Simulation.Results.NumInputs, "C: # Inputs")
            l_Assert.EqualIntegers(0, XDK.Risk.Simulation.Results.NumOutputs, "C: # Outputs")
        Finally
            If l_Model IsNot Nothing Then l_Model.Close(False)
        End Try
    End Sub

    ' According to the Test Document, this test should be run with 'Finance.xls'
    Public Shared Sub Test_RiskSimResultCollection_RandomNumberSeedInformation(ByVal p_TestHelper As ITestHelper)
        Dim l_Model As Excel.Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_Model = p_TestHelper.OpenTestFile("Finance.xls", False)

            XDK.Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.NoAutomaticResults
            ' Generator and seed are set before Start, so the checks below confirm that Results
            ' reports the generator and seed that were used, not just that a simulation ran.
            XDK.Risk.Simulation.Settings.RandomNumberGenerator = RiskRandomNumberGenerator.Rng
            XDK.Risk.Simulation.Settings.RandomSeed = 123
            XDK.Risk.Simulation.Start()

            l_Assert.EqualEnums(RiskRandomNumberGenerator.Rng, XDK.Risk.Simulation.Results.RandomNumberGenerator,
                                GetType(RiskRandomNumberGenerator), "Generator")
            l_Assert.EqualIntegers(123, XDK.Risk.Simulation.Results.RandomNumberSeed(), "Seed")
        Finally
            If l_Model IsNot Nothing Then l_Model.Close(False)
        End Try
    End Sub

    ' According to the Test Document, this test should be run with 'Finance.xls'
    Public Shared Sub Test_RiskSimResultCollection_AbleToIdentifySimulationByName(ByVal p_TestHelper As ITestHelper)
        Dim l_Model As Excel.Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_Model = p_TestHelper.OpenTestFile("Finance.xls", False)

            ' Three simulations are run, and the three names below are matched to them by their
            ' position in the array.
            XDK.Risk.Simulation.Settings.NumSimulations = 3

            Dim l_SimulationNames() As String = {"XXX", "YYY", "ZZZ"}

            XDK.Risk.Simulation.Settings.SimulationNames = l_SimulationNames
            XDK.Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.NoAutomaticResults
            XDK.Risk.Simulation.Start()

            ' The first argument stays 0 and only the name changes, so each SimIndex shows where
            ' that name sits in SimulationNames: XXX gives 0, YYY 1 and ZZZ 2.
            l_Assert.EqualIntegers(0, XDK.Risk.Simulation.Results.GetSimulatedOutput(0, "XXX").SimIndex, "XXX")
            l_Assert.EqualIntegers(1, XDK.Risk.Simulation.Results.GetSimulatedOutput(0, "YYY").SimIndex, "YYY")
            l_Assert.EqualIntegers(2, XDK.Risk.Simulation.Results.GetSimulatedOutput(0, "ZZZ").SimIndex, "ZZZ")
        Finally
            If l_Model IsNot Nothing Then l_Model.Close(False)
        End Try
    End Sub

    ' According to the Test Document, this test should be run with 'Finance.xls'
    Public Shared Sub Test_RiskSimResultCollection_NonexistingName(ByVal p_TestHelper As ITestHelper)
        Dim l_Model As Excel.Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_Model = p_TestHelper.OpenTestFile("Finance.xls", False)

            XDK.Risk.Simulation.Settings.NumSimulations = 3

            Dim l_SimulationNames() As String = {"XXX", "YYY", "ZZZ"}

            XDK.Risk.Simulation.Settings.SimulationNames = l_SimulationNames
            XDK.Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.NoAutomaticResults
            XDK.Risk.Simulation.Start()

            ' Stays Nothing if the lookup succeeds, and TestException then receives Nothing in
            ' place of an exception.
            Dim l_CaughtException As Exception = Nothing

            Try
                ' QQQ is not among the three names set above; l_Dummy only forces the call and is
                ' never read.
                Dim l_Dummy As Integer = XDK.Risk.Simulation.Results.GetSimulatedOutput(1, "QQQ").SimIndex
            Catch ex As Exception
                l_CaughtException = ex
            End Try

            l_Assert.TestException(GetType(ArgumentException), l_CaughtException, "NonexistingName")
        Finally
            If l_Model IsNot Nothing Then l_Model.Close(False)
        End Try
    End Sub

End Class
