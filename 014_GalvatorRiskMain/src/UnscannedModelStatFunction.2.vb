Imports Galvator.DT.ParseExcelFormula.ParsedExcelFormula
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Simulation

''' <summary>
''' A statistic function built from formula text rather than from the native scan. Its target is
''' worked out lazily from the first argument of the parsed formula.
''' </summary>
Public Class UnscannedModelStatFunction
    Inherits ModelStatFunction

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Category As StatFunctionCategory, ByVal p_Cell As Microsoft.Office.Interop.Excel.Range, ByVal p_FormulaSegment As TextSegment, ByVal p_LocalFunction As String)
        MyBase.New(p_Context, p_Category, p_Cell)
        _FormulaSegment = p_FormulaSegment
        _LocalFunction = p_LocalFunction
        ' The formula is parsed once here. RiskFunction reads entry 0, so the text must
        ' contain at least one risk function.
        m_ParsedFormula = New ParsedExcelFormula(p_Context.NativeContext, True, p_LocalFunction)
    End Sub

    Public Overrides ReadOnly Property FormulaSegment As TextSegment
        Get
            Return _FormulaSegment
        End Get
    End Property

    Public Overrides ReadOnly Property LocalFunction As String
        Get
            Return _LocalFunction
        End Get
    End Property

    Public Overrides ReadOnly Property ExcelCellAddressDisplayText(ByVal p_Qualification As ExcelCellAddressQualification) As String
        Get
            Return Me.ModelScan.ExcelCellAddressDisplayText(Me.Cell, p_Qualification)
        End Get
    End Property

    Public Overrides ReadOnly Property TargetName(Optional ByVal p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
        Get

            ' Once found, the name is kept. A Nothing result is looked up again on the next
            ' call.
            If (m_TargetName Is Nothing) Then

                ' The first argument can supply the cell, the name, or both.
                ReadTargetFromArgument(m_TargetCell, m_TargetName, 0)

                If (m_TargetName Is Nothing AndAlso Not (m_TargetCell Is Nothing)) Then
                    Dim output_found As Boolean = False
                    ' When an output and an input share the cell, the output wins. Theoretical
                    ' statistics skip outputs and look only at inputs.
                    If (Me.Category <> StatFunctionCategory.Theoretical) Then
                        Dim output_indices As IEnumerable(Of Integer) = Me.Context.ModelScan.GetModelIndicesByCell(m_TargetCell, RiskFunctionType.Output, 0)
                        If (output_indices.Count > 0) Then
                            ' If several items sit in the same cell, the one with the last
                            ' index is used.
                            Dim output As ModelOutput = Me.Context.ModelScan.GetModelOutput(output_indices.Last)
                            m_TargetName = output.Name(p_ReplaceBlankNamesWithCellAddress)
                            output_found = True
                        End If
                    End If
                    If (Not output_found) Then
                        Dim input_indices As IEnumerable(Of Integer) = Me.Context.ModelScan.GetModelIndicesByCell(m_TargetCell, RiskFunctionType.Input, 0)
                        If (input_indices.Count > 0) Then
                            Dim input As ModelInput = Me.Context.ModelScan.GetModelInput(input_indices.Last)
                            m_TargetName = input.Name(p_ReplaceBlankNamesWithCellAddress)
                        End If
                    End If
                End If

            End If

            Dim name_ As String = m_TargetName

            If (p_ReplaceBlankNamesWithCellAddress AndAlso String.IsNullOrWhiteSpace(name_)) Then

                Dim ref_cell As String = Me.TargetCellAddressDisplayText(ExcelCellAddressQualification.Cell)
                If (Not ref_cell Is Nothing) Then
                    name_ = GetResourceString(Me.Context, "BlankNameFormat", ref_cell, Nothing, Nothing, Nothing)
                End If

            End If

            ' Multi-target functions get "..." appended, so "Profit" becomes "Profit...".
            If (Me.TargetIsMultiple AndAlso Not (name_ Is Nothing)) Then
                name_ = name_ & "..."
            End If

            Return name_

        End Get
    End Property

    Public Overrides ReadOnly Property TargetCell As Microsoft.Office.Interop.Excel.Range
        Get

            ' This mirrors TargetName. A cell from the argument is used first; otherwise the
            ' name is looked up among outputs, then among inputs.
            If (m_TargetCell Is Nothing) Then

                ReadTargetFromArgument(m_TargetCell, m_TargetName, 0)

                If (m_TargetCell Is Nothing AndAlso Not (m_TargetName Is Nothing)) Then

                    Dim output_found As Boolean = False

                    If (Me.Category <> StatFunctionCategory.Theoretical) Then

                        Dim output As ModelOutput = Me.Context.ModelScan.GetModelOutput(m_TargetName, False)

                        If Not output Is Nothing Then
                            m_TargetCell = output.Cell
                            output_found = True
                        End If

                    End If

                    If (Not output_found) Then

                        Dim input As ModelInput = Me.Context.ModelScan.GetModelInput(m_TargetName, False)

                        If Not input Is Nothing Then
                            m_TargetCell = input.Cell
                        End If

                    End If

                End If

            End If

            Return m_TargetCell

        End Get
    End Property

    Public Overrides ReadOnly Property TargetIsMultiple As Boolean
        Get
            ' The prefix is removed and case is ignored, so only the bare function names are
            ' compared.
            Select Case GetFunctionNameWithoutPrefix(Me.FunctionName).ToUpper
                Case "CORREL", "JOINTPROB2DIM", "JOINTPROBMULTIDIM"
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Protected Overrides ReadOnly Property RiskFunction As ParsedExcelFormula.RiskFunction
        Get
            Return m_ParsedFormula.RiskFunctions(0)
        End Get
    End Property

    Private Sub ReadTargetFromArgument(ByRef p_TargetCell As Microsoft.Office.Interop.Excel.Range, ByRef p_TargetName As String, Optional p_ArgIndex As Integer = 0)

        Dim res_value As FlexibleValue = ConvertArgToFlexibleValue(Me.Context, RiskFunction.Arguments(p_ArgIndex), Me.Cell, False)

        ' A range argument always sets the cell. Its value is used as the name only when the
        ' cell holds a non-empty constant rather than a formula.
        If (res_value.Source = FlexibleValueSource.Range And res_value.Type = BasicValueType.Range) Then
            p_TargetCell = res_value.ValueAsRange
            If (Not CBool(p_TargetCell.HasFormula) AndAlso p_TargetCell.Value2 IsNot Nothing) Then
                p_TargetName = res_value.ResolveAsName()
            End If
        ElseIf (res_value.Source = FlexibleValueSource.Text And res_value.Type = BasicValueType.String) Then
            ' A text argument supplies only the name, so the cell is left for TargetCell to
            ' look up.
            p_TargetName = res_value.ResolveAsName()
        End If

    End Sub

    Private _FormulaSegment As TextSegment
    Private _LocalFunction As String
    Private m_ParsedFormula As ParsedExcelFormula

End Class
