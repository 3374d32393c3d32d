Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.Core

''' <summary>JavaScript API documentation can be found in SimulatedInput.jsdoc</summary>
Partial Public Class SimulatedInput
    Inherits SimulatedResult

    ''' <summary>
    ''' The overrides below cast m_NativeItem to Input. The item passed here must therefore also be
    ''' an Input, or those members throw InvalidCastException.
    ''' </summary>
    Public Sub New(ByRef p_Parent As SimulationResults, p_NativeItem As InputWithRunResults, p_SimIndex As Integer)
        MyBase.New(p_Parent, p_NativeItem, p_SimIndex)
        m_NativeItem = p_NativeItem
    End Sub

#Region "Required overrides"
    Protected Overrides ReadOnly Property Cell As DT.Simulation.Excel.Cell
        Get
            Return CType(m_NativeItem, Input).Cell
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Gets the native simulation item object wrapped by this object.
    ''' </summary>
    ''' <value>Native simulation item object</value>
    Public ReadOnly Property NativeItem As InputWithRunResults
        Get
            Return m_NativeItem
        End Get
    End Property

#Region "Required overrides"
    Public Overrides ReadOnly Property ItemIndexInCell As Integer
        Get
            Return CType(m_NativeItem, Input).InputOrOutputIndexInCell
        End Get
    End Property
    Public Overrides ReadOnly Property FormulaLocal As String
        Get
            Return CType(m_NativeItem, Input).FormulaLocal
        End Get
    End Property
    Public Overrides ReadOnly Property Description(
        Optional ByVal p_Style As SimResultDescriptionStyle = SimResultDescriptionStyle.InputOutputTableHeader,
        Optional ByVal p_QualifyWithSimulationName As Boolean = True) As String
        Get
            Dim l_Text As String
            Select Case p_Style
                Case SimResultDescriptionStyle.InputOutputTableHeader
                    l_Text = CType(m_StringServer.ResourceString("MiscText_Input"), String)
                    ' The workbook name is appended only for models spanning several workbooks.
                    If CType(m_Parent.NativeResults, ExcelModelData).Workbooks.Length > 1 Then
                        l_Text &= " / " &
                            CType(m_Parent.NativeResults, ExcelModelData).Workbooks(CType(m_NativeItem, Input) _
                                                                                        .WorkbookIndex).Name
                    End If
                Case SimResultDescriptionStyle.InputOutputCellAddress
                    l_Text = m_StringServer.ResourceString("MiscText_Input") & " " & Me.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell)
                Case SimResultDescriptionStyle.GraphTitle
                    l_Text = Me.Description(SimResultDescriptionStyle.InputOutputTableHeader, False)
                Case Else
                    ' Unlisted styles throw instead of producing a label.
                    Throw New ArgumentOutOfRangeException("Style")
            End Select
            ' The simulation name is added only when the item has results for more than one
            ' simulation.
            If p_QualifyWithSimulationName AndAlso m_NativeItem.Sims.Length > 1 Then
                l_Text &= " (" & Me.SimulationName & ")"
            End If
            Return l_Text
        End Get
    End Property
    Public Overrides ReadOnly Property UnitsLabel As String
        Get
            Return CType(m_NativeItem, Input).Units
        End Get
    End Property
    Public Overrides ReadOnly Property IsOutput As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Get the function name for the input in the simulation
    ''' </summary>
    Public ReadOnly Property FunctionName As String
        Get
            ' This is optimized based on LookupInputType().  
            ' For now, just extract the function name from the formula.
            Return StringUtil.RemoveLeadingString(Me.FormulaLocal.Split(New Char() {"("c}, 2)(0).ToUpper.Trim, "RISK")
        End Get
    End Property

    ''' <summary>
    ''' Does the input have risk lock.
    ''' </summary>
    Public ReadOnly Property IsLocked As Boolean
        Get
            Return CType(m_NativeItem, Input).HasRiskLock
        End Get
    End Property

    ''' <summary>
    '''Returns true if the input is defined using a What if analysis function
    ''' </summary>
    Public ReadOnly Property IsWhatIfAnalysisFunction As Boolean
        Get
            ' A new ScannedModelInput is built on every read, and nothing is cached. Each of these
            ' three properties rescans the input.
            Dim l_Input As New ScannedModelInput(Context, Me.NativeInput, Nothing)
            Return l_Input.IsWhatIfAnalysisFunction
        End Get
    End Property

    ''' <summary>
    '''Returns true if the input is defined using a What if analysis function
    '''and is configured to be used in a multiway analysis
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property IsWhatIfAnalysisAllowed As Boolean
        Get
            Dim l_Input As New ScannedModelInput(Context, Me.NativeInput, Nothing)
            Return l_Input.IsWhatIfAnalysisAllowed
        End Get
    End Property

    ''' <summary>
    '''Returns true if the input is defined using a What if analysis function
    '''and is configured to be used in a multiway analysis
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property IsMultiWay As Boolean
        Get
            Dim l_Input As New ScannedModelInput(Context, Me.NativeInput, Nothing)
            Return l_Input.IsMultiWay
        End Get
    End Property

#Region "Base function"

    ''' <summary>Get the base value of the simulated input</summary>
    ''' <remarks>This function overrides the base case of the parent class
    ''' since we want to use the base value of the active WI analysis</remarks>
    Public Overrides Function GetBaseValue() As Double
        ' When a what-if analysis exists, its base value for this input is used, and the cell
        ' formula is not read.
        If m_Parent.WhatIfAnalysis IsNot Nothing Then
            Return m_Parent.WhatIfAnalysis.GetInputBaseValue(Me.ItemIndex)
        Else
            Try
                ' Otherwise the base value is resolved from the cell's local formula.
                Dim l_FlexibleValue As DT.XLUtil.FlexibleValue = DT.XLUtil.FlexibleValue.CreateFromResolvedExcelLocalFunctionArgument(CType (Context,DT.XLUtil.AddinContext), Me.ExcelCell, Me.FormulaLocal)
                ' A missing or non-numeric result falls through to 0, while an exception yields
                ' NaN. Callers see two different non-values.
                If l_FlexibleValue IsNot Nothing AndAlso l_FlexibleValue.Type = BasicValueType.Number Then
                    Return l_FlexibleValue.ValueAsDouble
                End If
            Catch ex As Exception
                Return Double.NaN
            End Try
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Gets the distribution selected base value of a simulated input. In
    ''' particular, this function takes inherited DR functions into account, 
    ''' in which case the actual distribution selected base value would be used 
    ''' to convert non-DR functions to symbolic functions.
    ''' For auto-graded inputs with uncorrected expected values,
    ''' this method may behave incorrectly in a simulation run
    ''' with zero iterations.
    ''' For a DR, this value is the same for all multiway analyses.
    ''' </summary>
    ''' <returns>Distribution base value for the simulated input.</returns>
    ''' <seealso cref="GetBaseValue"/>
    Public Function GetDistributionBaseValue() As Double
        ' NaN is returned when the stored formula is empty, for example after auto-grading.
        Dim l_DbaseVal As Double = Double.NaN

        ' Only item 0 evaluates the formula and caches it. Every other item takes the sample of
        ' iteration 0.
        If Me.ItemIndex = 0 Then
            ' The cache key is this method's own name, shared with another property that fills the
            ' same entry. Renaming the method breaks that sharing.
            Dim l_CachedDataKey As String = System.Reflection.MethodBase.GetCurrentMethod.Name
            If m_CachedData.ContainsKey(l_CachedDataKey) Then
                ' Another simulation result property returns the same
                ' numerical vector.  However, This method was made public
                ' after the supporting simulation result property was created.
                ' For this reason, this function's return value may already be
                ' cached.
                l_DbaseVal = CType(m_CachedData.Item(l_CachedDataKey), Double)
            Else
                Dim l_Formula As String = Me.NativeInput.PdfFormulaLocal(Me.SimulationIndex)

                ' For an auto graded input, auto-grading may result in
                ' the formula not being stored.
                If Not String.IsNullOrEmpty(l_Formula) Then
                    l_DbaseVal = ModelScan.EvaluateFormula(Context, Me.ExcelCell, l_Formula, True, StaticValueType.CorrectedExpectedValue, 1, False)(0)
                End If
                ' NaN is cached too, so an empty formula is not looked up again on later calls.
                m_CachedData.Add(l_CachedDataKey, l_DbaseVal)
            End If
        Else
            l_DbaseVal = GetSampleValue(0)
        End If

        Return l_DbaseVal
    End Function

#End Region

End Class
