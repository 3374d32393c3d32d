Imports System.Collections.Generic
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

''' <summary>Utilities for managing a Copula object.</summary>
''' <remarks></remarks>
Public Class CopulaUtil
    ''' <summary>Determine the required size of the spreadsheet range used to store a Copula of a given size.</summary>
    ''' <param name="p_CorrelationMethod">
    ''' Controls which CorrelationMethod is active, indicating that the Copula was created via the analog of a correlation matrix
    ''' (Matrix) or a copula-specific method (Parameters).
    ''' </param>
    ''' <param name="p_CopulaType">Active copula type</param>
    ''' <param name="p_FormatLegacyCorrelationMatrix">
    ''' Only applicable when p_CorrelationMethod = CorrelationMethod.Matrix.  In this case if p_FormatLegacyCorrelationMatrix is TRUE, the copula is indicated
    ''' by a correlation matrix as most prominently used in earlier versions of @RISK (and later versions).  In this instance the data range should include
    ''' a header with row and column labels.  If p_FormatLegacyCorrelationMatrix is False, the correlation matrix is not labeled and the returned RangeSize
    ''' corresponds just to the entries of the correlation matrix.
    ''' </param>
    ''' <param name="p_NumDimensions">Number of dimensions of the copula/correlation matrix.</param>
    ''' <returns>A RangeSize object with the number of rows and columns needed to store this Copula within a spreadsheet.</returns>
    ''' <remarks></remarks>
    Public Shared Function RequiredSpreadsheetSize(ByVal p_CorrelationMethod As CorrelationMethod, ByVal p_FormatLegacyCorrelationMatrix As Boolean, ByVal p_CopulaType As CopulaType, ByVal p_NumDimensions As Integer) As RangeSize
        ' With the Matrix method the copula type is ignored and only the dimension count matters.
        If p_CorrelationMethod = CorrelationMethod.Matrix Then
            If p_FormatLegacyCorrelationMatrix Then
                'number of inputs includes the header (RiZoneIndicator, vertical list of names, horizontal list of names) 
                Return New RangeSize(1 + p_NumDimensions, 1 + p_NumDimensions)
            Else
                ' For example, 3 dimensions give 3 by 3 here and 4 by 4 in the legacy labelled
                ' layout.
                Return New RangeSize(p_NumDimensions, p_NumDimensions)
            End If
        End If

        Select Case p_CopulaType
            ' number of inputs includes the header (RiZoneIndicator, horizontal list of names) as well as the actual correlation values, organized into a
            ' triangular array and formatted horizontally into a row by column maximizing shape
            Case CopulaType.Gaussian, CopulaType.t
                ' For example, 3 dimensions give a range of 5 rows by 4 columns.
                Return New RangeSize(2 + p_NumDimensions, 1 + p_NumDimensions)
            ' Every other type uses a fixed 4 by 2 range, whatever the number of dimensions.
            Case Else
                'number of inputs includes the header (RiZoneIndicator, InSimulation) as well as copula type, number of dimensions, and degrees of freedom 
                Return New RangeSize(4, 2)
        End Select
    End Function

    ''' <summary>Creates a default copula of a given type.</summary>
    ''' <param name="p_CopulaType">Copula type</param>
    ''' <param name="p_NumDimensions">Number of elements in the copula</param>
    ''' <returns>A copula with the desired attributes, initialized with "default" values.</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateDefaultCopula(ByVal p_CopulaType As CopulaType, ByVal p_NumDimensions As Integer) As Copula
        Dim l_Params() As Double

        Select Case p_CopulaType
            Case CopulaType.Gaussian, CopulaType.t
                ' Default to a correlation matrix with 0 off-diagonal entries
                Dim l_NumParameters As Integer = ((p_NumDimensions * (p_NumDimensions - 1)) \ 2)
                If p_CopulaType = CopulaType.t Then l_NumParameters += 1

                ' For a Normal copula with a single dimension this gives an empty array.
                ReDim l_Params(l_NumParameters - 1)

                Dim l_ParameterIndex As Integer
                ' The first parameter is the degrees of freedom for the t copula;  The rest is the correlation matrix
                If p_CopulaType = CopulaType.t Then
                    ' Set v = 2 by default 
                    l_Params(0) = 2
                    ' For a Normal copula the index keeps its default of 0, so the correlations
                    ' start at the first slot.
                    l_ParameterIndex = 1
                End If
                ' Set the off-diagonal correlations by default to 0
                For i As Integer = 1 To p_NumDimensions - 1
                    For j As Integer = i + 1 To p_NumDimensions - 1
                        l_Params(l_ParameterIndex) = IIf(i = j, 1.0, 0.0)
                        l_ParameterIndex += 1
                    Next
                Next
            Case Else
                ' Every other type takes a single parameter.
                ReDim l_Params(0)
                ' Set theta = 2 by default for the Clayton copula
                l_Params(0) = 2
        End Select

        ' The parameter order is degrees of freedom first for t, then the correlations above the
        ' diagonal.
        Return New Copula(p_CopulaType, p_NumDimensions, l_Params)
    End Function

End Class
