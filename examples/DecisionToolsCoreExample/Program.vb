Imports Galvator.DecisionTools.Core

''' <summary>
''' Lists the distribution functions of a cell formula, with the correlation each one is attached to.
''' </summary>
Module Program

    Function Main(ByVal args() As String) As Integer
        Dim formula As String = If(args.Length > 0, args(0),
            "=RiskNormal(100,15,RiskCopula(Sales,1))+RiskTriang(10,20,40,RiskName(""Cost""))*RiskSimtable({1,2})")
        Dim parsed As ParsedExcelFormula
        Try
            parsed = New ParsedExcelFormula(formula, False, 1)
        Catch ex As InvalidOperationException
            ' A formula the parser cannot read: its message says so.
            Console.Error.WriteLine(formula & ": " & ex.Message)
            Return 1
        End Try
        Console.WriteLine(formula)
        For Each input As ParsedRiskInput In parsed.RiskInputFunctions
            Console.WriteLine("{0}: {1}({2})  correlation: {3}  correlatable: {4}", input.InputIndex, input.FunctionName,
                              String.Join("; ", input.Arguments.Select(Function(a) a.Text)),
                              If(input.HasCorrelationPropertyFunction, input.CorrelationName, "-"), input.Correlatable)
        Next
        Return 0
    End Function

End Module
