' Validates and parses optimizer constraints. ValidateConstraintOperators sends the left operator
' to a per-operator check that throws on a disallowed pairing, and VerifyMinAndMaxAreOK checks
' that the two bound values agree with their operators, returning a localized message through
' ByRef. SeparateFormula splits a formula at its first comparison that lies outside quotes and
' parentheses, with OuterParenthesesMatch deciding which wrapping parentheses may be stripped.
' GetSeparableFormulaFromCell uses SeparateFormula to swap a single-cell reference for that cell's
' comparison formula. NumHardConstraintsThatAreNotMetOnCurrentTrial counts the failing hard
' constraints for the current trial.
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop.Excel

''' <summary> Constraints Utilities </summary>
Public Class OptUtilsConstraints

    ''' <summary>Reports whether the passed-in formula is separable; currently every formula is treated as separable.</summary>
    Public Shared Function CheckIfFormulaSeparable(ByVal p_Formula _
    As String, ByVal p_PassedInLocalFormat As Boolean, _
    ByRef p_QualificationSheet As Microsoft.Office.Interop.Excel.Worksheet) As Boolean
        ' None of the arguments is read, and the ByRef sheet is left as passed.
        Return True
    End Function


    ''' <summary>Validates left and right operators</summary>
    Public Shared Sub ValidateConstraintOperators(ByVal p_LeftOperator As _
      OptimizerConstraintOperator, ByVal p_RightOperator As OptimizerConstraintOperator)

        ' Allowed pairs: Equal only with None; Greater or GreaterOrEqual with Greater,
        ' GreaterOrEqual or None; Less or LessOrEqual with Less, LessOrEqual or None; None with
        ' anything except None. A disallowed pair raises ArgumentException, and a value outside
        ' the enumeration raises PalException.
        Select Case p_LeftOperator

            Case OptimizerConstraintOperator.Equal

                ValidateWithLeftEqual(p_RightOperator)

            Case OptimizerConstraintOperator.Greater

                ValidateWithLeftGreater(p_RightOperator)

            Case OptimizerConstraintOperator.GreaterOrEqual

                ValidateWithLeftGreaterOrEqual(p_RightOperator)

            Case OptimizerConstraintOperator.Less

                ValidateWithLeftLess(p_RightOperator)

            Case OptimizerConstraintOperator.LessOrEqual

                ValidateWithLeftLessOrEqual(p_RightOperator)

            Case OptimizerConstraintOperator.None

                ValidateWithLeftNone(p_RightOperator)

            Case Else

                Throw New PalException("Constraint operators don't match.")
        End Select

    End Sub


    ''' <summary>
    ''' An Equal left operator permits no right operator at all.
    ''' </summary>
    Private Shared Sub ValidateWithLeftEqual(ByVal p_RightOperator _
      As OptimizerConstraintOperator)

        Select Case p_RightOperator

            Case OptimizerConstraintOperator.Equal
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.Greater
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.GreaterOrEqual
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.Less
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.LessOrEqual
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.None
            Case Else
                Throw New PalException("p_RightOperator")
        End Select

    End Sub


    ''' <summary>
    ''' A left Greater may only be paired with a right operator of the same direction or with None.
    ''' </summary>
    Private Shared Sub ValidateWithLeftGreater(ByVal p_RightOperator _
      As OptimizerConstraintOperator)

        Select Case p_RightOperator

            Case OptimizerConstraintOperator.Equal
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.Greater

            Case OptimizerConstraintOperator.GreaterOrEqual

            Case OptimizerConstraintOperator.Less
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.LessOrEqual
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.None

            Case Else
                Throw New PalException("p_RightOperator")
        End Select

    End Sub


    Private Shared Sub ValidateWithLeftGreaterOrEqual(ByVal p_RightOperator _
      As OptimizerConstraintOperator)

        Select Case p_RightOperator

            Case OptimizerConstraintOperator.Equal
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.Greater

            Case OptimizerConstraintOperator.GreaterOrEqual

            Case OptimizerConstraintOperator.Less
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.LessOrEqual
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.None

            Case Else
                Throw New PalException("p_RightOperator")
        End Select

    End Sub


    ''' <summary>
    ''' This mirrors the Greater check, allowing only right operators in the Less direction or None.
    ''' </summary>
    Private Shared Sub ValidateWithLeftLess(ByVal p_RightOperator _
      As OptimizerConstraintOperator)

        Select Case p_RightOperator

            Case OptimizerConstraintOperator.Equal
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.Greater
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.GreaterOrEqual
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.Less

            Case OptimizerConstraintOperator.LessOrEqual

            Case OptimizerConstraintOperator.None

            Case Else
                Throw New PalException("p_RightOperator")
        End Select

    End Sub


    Private Shared Sub ValidateWithLeftLessOrEqual(ByVal p_RightOperator _
      As OptimizerConstraintOperator)

        Select Case p_RightOperator

            Case OptimizerConstraintOperator.Equal
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.Greater
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.GreaterOrEqual
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.Less

            Case OptimizerConstraintOperator.LessOrEqual

            Case OptimizerConstraintOperator.None

            Case Else
                Throw New PalException("p_RightOperator")
        End Select

    End Sub


    ''' <summary>
    ''' When the left side has no operator, the right side must supply one, so None on both sides is
    ''' rejected.
    ''' </summary>
    Private Shared Sub ValidateWithLeftNone(ByVal p_RightOperator _
      As OptimizerConstraintOperator)

        Select Case p_RightOperator

            Case OptimizerConstraintOperator.None
                ThrowOperatorCombinationException()
            Case OptimizerConstraintOperator.Less

            Case OptimizerConstraintOperator.LessOrEqual

            Case OptimizerConstraintOperator.Greater

            Case OptimizerConstraintOperator.GreaterOrEqual

            Case OptimizerConstraintOperator.Equal

            Case Else
                Throw New PalException("p_RightOperator")
        End Select

    End Sub


    ''' <summary>Verify minimum and maximum are consistent with the left and right operators</summary>
    Public Shared Function VerifyMinAndMaxAreOK(ByVal p_Context As RiskContext, ByVal p_LeftValue As Double, _
            ByVal p_RightValue As Double, ByVal p_LeftOperator As OptimizerConstraintOperator, _
            ByVal p_RightOperator As OptimizerConstraintOperator, ByRef p_ErrorMessage As String) As Boolean

        ' Branch order matters: the two same-direction non-strict pairs are handled first, then
        ' any strict Less, then any strict Greater, each only when neither side is None.
        If p_LeftOperator = OptimizerConstraintOperator.LessOrEqual And _
                    p_RightOperator = OptimizerConstraintOperator.LessOrEqual Then

            ' Two LessOrEqual bounds: the left value may not exceed the right, e.g. 5 and 3 set the
            ' LessOrEqual message.
            If p_LeftValue > p_RightValue Then
                p_ErrorMessage = p_Context.ResourceString(LocalizedStringCategory.General, _
                        "RISKOptimizer_S2000_ValidationError_LessOrEqual")
                Return False
            End If

        ElseIf p_LeftOperator = OptimizerConstraintOperator.GreaterOrEqual And _
                    p_RightOperator = OptimizerConstraintOperator.GreaterOrEqual Then

            ' Two GreaterOrEqual bounds: the left value may not fall below the right, e.g. 3 and 7
            ' fail.
            If p_LeftValue < p_RightValue Then
                p_ErrorMessage = p_Context.ResourceString(LocalizedStringCategory.General, _
                        "RISKOptimizer_S2001_ValidationError_GreaterOrEqual")
                Return False
            End If

        ElseIf (p_LeftOperator = OptimizerConstraintOperator.Less Or _
                    p_RightOperator = OptimizerConstraintOperator.Less) And _
                    Not (p_LeftOperator = OptimizerConstraintOperator.None Or _
                    p_RightOperator = OptimizerConstraintOperator.None) Then

            ' A strict Less leaves no room for equality, so 4 and 4 fail here; Less paired with
            ' LessOrEqual also takes this branch.
            If p_LeftValue >= p_RightValue Then
                p_ErrorMessage = p_Context.ResourceString(LocalizedStringCategory.General, _
                    "RISKOptimizer_S2002_ValidationError_Less")
                Return False
            End If

        ElseIf (p_LeftOperator = OptimizerConstraintOperator.Greater Or _
                    p_RightOperator = OptimizerConstraintOperator.Greater) And _
                    Not (p_LeftOperator = OptimizerConstraintOperator.None Or _
                    p_RightOperator = OptimizerConstraintOperator.None) Then

            ' The Greater counterpart: the left value must be strictly larger, so 4 and 4 fail.
            If p_LeftValue <= p_RightValue Then
                p_ErrorMessage = p_Context.ResourceString(LocalizedStringCategory.General, _
                    "RISKOptimizer_S2003_ValidationError_Greater")
                Return False
            End If
        Else
            ' Pairs involving None, or Equal on either side, have nothing to compare and pass.
            Return True
        End If
        Return True
    End Function


    ''' <summary>Inverts the operator</summary>
    Public Shared Function OperatorInvert(ByVal p_Operator As _
      OptimizerConstraintOperator) As OptimizerConstraintOperator
        ' Swapping the sides of a comparison flips its direction (a > b equals b < a); Equal and
        ' None stay as they are.
        Select Case p_Operator
            Case OptimizerConstraintOperator.None
                OperatorInvert = OptimizerConstraintOperator.None
            Case OptimizerConstraintOperator.Equal
                OperatorInvert = OptimizerConstraintOperator.Equal
            Case OptimizerConstraintOperator.Greater
                OperatorInvert = OptimizerConstraintOperator.Less
            Case OptimizerConstraintOperator.GreaterOrEqual
                OperatorInvert = OptimizerConstraintOperator.LessOrEqual
            Case OptimizerConstraintOperator.Less
                OperatorInvert = OptimizerConstraintOperator.Greater
            Case OptimizerConstraintOperator.LessOrEqual
                OperatorInvert = OptimizerConstraintOperator.GreaterOrEqual
            Case Else
                Throw New PalException("OperatorInvert, unknown enumeration " & _
                  "member")
        End Select
    End Function
    ''' <summary>Seperates the formula into left and right part using operator</summary>
    Public Shared Function SeparateFormula(ByVal inputFormula As String, ByRef leftPart As String, ByRef rightPart As String, ByRef theOperator As OptimizerConstraintOperator) As Boolean
        Dim inQuotes As Boolean
        Dim parenDepth As Integer
        Dim i As Integer
        Dim c As String
        c = ""
        Try
            ' Dropping the formula's leading "=" keeps the scan below from taking it as an Equal
            ' operator.
            inputFormula = StringUtil.RemoveLeadingString(inputFormula, "=")
            ' Repeats while the text starts with "(" and ends with the ")" that closes it, so
            ' "((A1>5))" becomes "A1>5".
            Do While inputFormula.Length >= 2 AndAlso (Microsoft.VisualBasic.Left(inputFormula, 1) = "(" And Microsoft.VisualBasic.Right(inputFormula, 1) = ")") AndAlso OuterParenthesesMatch(inputFormula)
                ' Because of the OuterParenthesesMatch check, "(A1)>(B1)" stays intact; stripping
                ' its ends would leave "A1)>(B1".
                inputFormula = Microsoft.VisualBasic.Mid(inputFormula, 2, inputFormula.Length - 2)
            Loop
            ' The scan stops at the first comparison character that is outside quotes and at depth
            ' 0, so "IF(A1>0,1,2)=1" splits at the final "="; the last character is never
            ' examined.
            theOperator = OptimizerConstraintOperator.None
            For i = 1 To inputFormula.Length - 1
                c = Mid(inputFormula, i, 1)
                Select Case c
                    Case "<"
                        If (Not inQuotes) And (parenDepth = 0) Then
                            If Mid(inputFormula, i + 1, 1) = "=" Then
                                theOperator = OptimizerConstraintOperator.LessOrEqual
                            Else
                                theOperator = OptimizerConstraintOperator.Less
                            End If
                            GoTo LeftGotten
                        End If
                    Case ">"
                        If (Not inQuotes) And (parenDepth = 0) Then
                            If Mid(inputFormula, i + 1, 1) = "=" Then
                                theOperator = OptimizerConstraintOperator.GreaterOrEqual
                            Else
                                theOperator = OptimizerConstraintOperator.Greater
                            End If
                            GoTo LeftGotten
                        End If
                    Case "="
                        If (Not inQuotes) And (parenDepth = 0) Then
                            theOperator = OptimizerConstraintOperator.Equal
                            GoTo LeftGotten
                        End If
                    Case "("
                        If Not inQuotes Then
                            parenDepth = parenDepth + 1
                        End If
                    Case ")"
                        If Not inQuotes Then
                            parenDepth = parenDepth - 1
                        End If
                    Case """"
                        ' An Excel doubled quote toggles twice, leaving the state unchanged.
                        inQuotes = Not inQuotes
                End Select
            Next i
LeftGotten:
            ' Reached by falling out of the loop, when no top-level comparison was found.
            If theOperator = OptimizerConstraintOperator.None Then
                SeparateFormula = False
                Exit Function
            End If
            ' Here i indexes the operator's first character. For "A1<=B1", i is 3, the left part
            ' is "A1", and the right part "=B1" loses its leading "=" to become "B1".
            leftPart = StringUtil.RemoveLeadingString(Microsoft.VisualBasic.Left(inputFormula, i - 1), "=")
            rightPart = StringUtil.RemoveLeadingString(Mid(inputFormula, i + 1), "=")
        Catch ex As Exception
            ' theOperator may already have been reset to None before the failure.
            SeparateFormula = False
            Exit Function
        End Try
        SeparateFormula = True
    End Function

    ''' <summary>
    ''' Allows validating some VERY simple objective expressions.
    ''' 
    ''' If the formula in the cell is more complex than simply
    ''' referring to another cell, nothing is done and the formula
    ''' argument is NOT changed.
    ''' </summary>
    Public Shared Sub GetSeparableFormulaFromCell(ByVal p_Context As RiskContext, ByRef p_Formula As String)

        Dim rCell As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim rSingleCell As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim formulaInUS As String = ""
        Dim leftPart As String = ""
        Dim rightPartInUs As String = ""
        Dim operatorDummy As OptimizerConstraintOperator

        Try
            ' p_Formula is read as a US English address on the model's worksheet.
            rCell = XLRange.FromUSEnglishString(p_Formula, p_Context.OptRunInfo.ModelInWorkbook(True).ExcelWorksheet)

            ' Ranges of several cells, or text that is not an address, leave p_Formula unchanged.
            If Not rCell Is Nothing AndAlso CInt(rCell.Cells.CountLarge) = 1 Then

                rSingleCell = CType(rCell.Cells.Item(1, 1), Microsoft.Office.Interop.Excel.Range)

                If rSingleCell.HasFormula Then

                    ' The cell's formula is converted to fully qualified US English form before
                    ' splitting; it replaces p_Formula only if it splits at a comparison, so a
                    ' cell holding =A1+B1 changes nothing.
                    formulaInUS = FormulaUtil.GetFullyQualifiedFormulaInUSEnglishFormat(p_Context, _
                            rSingleCell.Formula, False, XLRange.ParentWorksheet(rSingleCell), Nothing)

                    If SeparateFormula(formulaInUS, leftPart, rightPartInUs, operatorDummy) Then
                        p_Formula = formulaInUS
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the first "(" is closed by the last character. In "(A1)&gt;(B1)"
    ''' depth reaches 0 at position 4 of 9, giving False; in "((A1&gt;5))" depth reaches 0 only at
    ''' the end, giving True. Quoted text is ignored.
    ''' </summary>
    Private Shared Function OuterParenthesesMatch(ByVal p_Text As String) As Boolean
        Dim depth As Integer = 0
        Dim inQuotes As Boolean = False
        For j As Integer = 1 To p_Text.Length
            Dim ch As String = Mid(p_Text, j, 1)
            If ch = """" Then
                inQuotes = Not inQuotes
            ElseIf Not inQuotes Then
                If ch = "(" Then
                    depth += 1
                ElseIf ch = ")" Then
                    depth -= 1
                    If depth = 0 AndAlso j < p_Text.Length Then Return False
                End If
            End If
        Next
        Return depth = 0
    End Function

    Private Shared Sub ThrowOperatorCombinationException()
        ' ArgumentException marks a bad pairing, as distinct from the PalException used for
        ' unknown enumeration values.
        Throw New System.ArgumentException("Invalid constraint operator combination.")
    End Sub

    ''' <summary>Determines # Hard constraints that are NOT met on the current trial.</summary>
    Public Shared Function NumHardConstraintsThatAreNotMetOnCurrentTrial(
        ByVal p_Context As RiskContext) As Integer

        Dim atomicConstraint As OptAtomicConstraint
        Dim counter As Integer

        ' Raised before the Try block, so the catch below does not swallow this error.
        If p_Context.OptRunInfo.ConstraintSolverMode Then
            Throw New PalException("NumHardConstraintsThatAreNotMetOnCurrentTrial not meant to be called in Constraint Solver mode")
        End If

        Try

            ' Each atomic constraint whose parent is Hard and that the engine sees as unmet adds
            ' one, so a parent with several failing parts counts several times.
            For i As Integer = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1

                atomicConstraint = p_Context.OptRunInfo.AtomicConstraintObjects(i)

                With atomicConstraint

                    If (.ParentConstraint.ConstraintType = _
                        OptimizerConstraintType.Hard) AndAlso _
                        Not (.IsMetOnCurrentTrialAsSeenByOptimizationEngine) Then

                        counter += 1

                    End If
                End With
            Next
            Return counter

        Catch ex As Exception

            ' Any exception during the scan yields 0 rather than a partial count.
            Return 0

        End Try
    End Function

End Class
