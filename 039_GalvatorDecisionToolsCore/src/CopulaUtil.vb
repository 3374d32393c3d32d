''' <summary>
''' Maps copula types to and from their display names, and supplies the per-type facts that other
''' code asks for before it builds or shows a copula: whether the type takes a scalar argument, that
''' argument's bounds, its family, whether it is limited to two dimensions, and the worksheet range
''' size it needs. The list returned by GetCopulaList and the two-dimension test both rely on the
''' same five 2D-only types, so the two must be changed together. CreateDefaultCopula is the one
''' place that builds a Copula object. It sizes and fills the argument array according to the same
''' Gaussian/t versus other split that RequiredSpreadsheetSize uses.
''' </summary>
Public Class CopulaUtil
    ''' <summary>
    ''' Only Empirical and Gaussian lack the argument. Every other value, including t and None,
    ''' returns True, although the bound functions below give NaN for None.
    ''' </summary>
    Public Shared Function CopulaHasStdArgument(ByVal p_CopulaType As CopulaType) As Boolean
        Return p_CopulaType <> CopulaType.Empirical And p_CopulaType <> CopulaType.Gaussian
    End Function  'CopulaHasStdArgument

    ''' <summary>
    ''' Lower bound of the scalar argument, or NaN where the type has no such argument. Types in one
    ''' family share a bound, for example all four Clayton variants return 0.
    ''' </summary>
    Public Shared Function CopulaMinimumStdArgument(ByVal p_CopulaType As CopulaType) As Double
        Select Case p_CopulaType
            Case Galvator.DecisionTools.Core.CopulaType.Clayton, Galvator.DecisionTools.Core.CopulaType.ClaytonR, _
                 Galvator.DecisionTools.Core.CopulaType.ClaytonRX, Galvator.DecisionTools.Core.CopulaType.ClaytonRY
                Return 0
            Case Galvator.DecisionTools.Core.CopulaType.Frank, Galvator.DecisionTools.Core.CopulaType.FrankRX
                Return 0
            Case Galvator.DecisionTools.Core.CopulaType.Gaussian
                Return Double.NaN
            Case Galvator.DecisionTools.Core.CopulaType.Gumbel, Galvator.DecisionTools.Core.CopulaType.GumbelR, _
                 Galvator.DecisionTools.Core.CopulaType.GumbelRX, Galvator.DecisionTools.Core.CopulaType.GumbelRY
                Return 1
            Case Galvator.DecisionTools.Core.CopulaType.t
                Return 1
            Case Galvator.DecisionTools.Core.CopulaType.Empirical
                Return Double.NaN
            Case Else
                Return Double.NaN
        End Select
    End Function  'CopulaMinimumStdArgument

    ''' <summary>
    ''' Upper bound paired with CopulaMinimumStdArgument. The Archimedean families are capped at
    ''' 700, while t is capped at 50. NaN marks the same types that have no lower bound.
    ''' </summary>
    Public Shared Function CopulaMaximumStdArgument(ByVal p_CopulaType As CopulaType) As Double
        Select Case p_CopulaType
            Case Galvator.DecisionTools.Core.CopulaType.Clayton, Galvator.DecisionTools.Core.CopulaType.ClaytonR, _
                 Galvator.DecisionTools.Core.CopulaType.ClaytonRX, Galvator.DecisionTools.Core.CopulaType.ClaytonRY
                Return 700
            Case Galvator.DecisionTools.Core.CopulaType.Frank, Galvator.DecisionTools.Core.CopulaType.FrankRX
                Return 700
            Case Galvator.DecisionTools.Core.CopulaType.Gaussian
                Return Double.NaN
            Case Galvator.DecisionTools.Core.CopulaType.Gumbel, Galvator.DecisionTools.Core.CopulaType.GumbelR, _
                 Galvator.DecisionTools.Core.CopulaType.GumbelRX, Galvator.DecisionTools.Core.CopulaType.GumbelRY

                Return 700
            Case Galvator.DecisionTools.Core.CopulaType.t
                Return 50 'Maximum Degrees of Freedom
            Case Galvator.DecisionTools.Core.CopulaType.Empirical
                Return Double.NaN
            Case Else
                Return Double.NaN
        End Select
    End Function  'CopulaMaximumStdArgument

    ''' <summary>
    ''' Gives the exact inverse of CopulaTypeFromName for every named type, so a name written here
    ''' reads back to the same enum value. None and any other value give an empty string, which maps
    ''' back to None.
    ''' </summary>
    Public Shared Function CopulaName(ByVal p_CopulaType As CopulaType) As String

        Select Case p_CopulaType
            Case CopulaType.Clayton
                Return "Clayton"
            Case CopulaType.Frank
                Return "Frank"
            Case CopulaType.Gaussian
                Return "Gaussian"
            Case CopulaType.Gumbel
                Return "Gumbel"
            Case CopulaType.t
                Return "t"
            Case CopulaType.ClaytonR
                Return "ClaytonR"
            Case CopulaType.ClaytonRX
                Return "ClaytonRX"
            Case CopulaType.ClaytonRY
                Return "ClaytonRY"
            Case CopulaType.FrankRX
                Return "FrankRX"
            Case CopulaType.GumbelR
                Return "GumbelR"
            Case CopulaType.GumbelRX
                Return "GumbelRX"
            Case CopulaType.GumbelRY
                Return "GumbelRY"
            Case CopulaType.Empirical
                Return "Empirical"
            Case Else
                Return ""
        End Select
    End Function  'CopulaName

    Public Shared Function CopulaTypeFromName(ByVal p_CopulaName As String) As CopulaType

        ' Upper-casing the input makes the match case-insensitive, so "claytonrx" and "ClaytonRX"
        ' both resolve to ClaytonRX. Any unmatched text, including an empty string, yields None
        ' rather than an error.
        Select Case UCase(p_CopulaName)
          Case "CLAYTON"
            Return CopulaType.Clayton
          Case "FRANK"
            Return CopulaType.Frank
          Case "GAUSSIAN"
            Return CopulaType.Gaussian
          Case "GUMBEL"
            Return CopulaType.Gumbel
          Case "T"
            Return CopulaType.t
          Case "CLAYTONR"
            Return CopulaType.ClaytonR
          Case "CLAYTONRX"
            Return CopulaType.ClaytonRX
          Case "CLAYTONRY"
            Return CopulaType.ClaytonRY
          Case "FRANKRX"
            Return CopulaType.FrankRX
          Case "GUMBELR"
            Return CopulaType.GumbelR
          Case "GUMBELRX"
            Return CopulaType.GumbelRX
          Case "GUMBELRY"
            Return CopulaType.GumbelRY
          Case "EMPIRICAL"
            Return CopulaType.Empirical
          Case Else
            Return CopulaType.None
        End Select

    End Function  'CopulaTypeFromName

    ''' <summary>
    ''' Gaussian and t are elliptical and Empirical is empirical. Every other value falls through to
    ''' Archimedean, and that includes None.
    ''' </summary>
    Public Shared Function CopulaTypeClassification(ByVal p_CopulaType As CopulaType) As CopulaClassification
        Select Case p_CopulaType
            Case CopulaType.Empirical
                Return CopulaClassification.Empirical
            Case CopulaType.Gaussian, CopulaType.t
                Return CopulaClassification.Elliptical
            Case Else
                Return CopulaClassification.Archimedean
        End Select
    End Function

    ''' <summary>
    ''' Builds the types offered for selection in a fixed order: the elliptical types first, then
    ''' the Clayton, Frank and Gumbel families. With both flags at their defaults the list holds 12
    ''' types. Excluding 2D-only types leaves 7, and including Empirical adds 1 to either count.
    ''' </summary>
    Public Shared Function GetCopulaList(Optional ByVal p_Exclude2DOnlyCopulas As Boolean = False, Optional ByVal p_IncludeEmpiricalCopula As Boolean = False) As List(Of CopulaType)
        Dim l_CopulaList As New List(Of CopulaType)
        l_CopulaList.Add(CopulaType.Gaussian)
        l_CopulaList.Add(CopulaType.t)
        l_CopulaList.Add(CopulaType.Clayton)
        l_CopulaList.Add(CopulaType.ClaytonR)
        ' These five conditional additions are exactly the types for which
        ' CopulaTypeOnlySupports2D returns True.
        If Not p_Exclude2DOnlyCopulas Then l_CopulaList.Add(CopulaType.ClaytonRX)
        If Not p_Exclude2DOnlyCopulas Then l_CopulaList.Add(CopulaType.ClaytonRY)
        l_CopulaList.Add(CopulaType.Frank)
        If Not p_Exclude2DOnlyCopulas Then l_CopulaList.Add(CopulaType.FrankRX)
        l_CopulaList.Add(CopulaType.Gumbel)
        l_CopulaList.Add(CopulaType.GumbelR)
        If Not p_Exclude2DOnlyCopulas Then l_CopulaList.Add(CopulaType.GumbelRX)
        If Not p_Exclude2DOnlyCopulas Then l_CopulaList.Add(CopulaType.GumbelRY)
        If p_IncludeEmpiricalCopula Then l_CopulaList.Add(CopulaType.Empirical)
        Return l_CopulaList
    End Function

    Public Shared Function CopulaTypeOnlySupports2D(ByVal p_CopulaType As CopulaType) As Boolean

        Select Case p_CopulaType
            Case CopulaType.ClaytonRX, CopulaType.ClaytonRY, CopulaType.FrankRX, CopulaType.GumbelRX, CopulaType.GumbelRY
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' The elliptical types need a block that grows with the dimension count: for 3 dimensions the
    ''' RangeSize is built from 5 and 4. Every other type uses a fixed 4 by 2 block.
    ''' </summary>
    Public Shared Function RequiredSpreadsheetSize(ByVal p_CopulaType As CopulaType, ByVal p_NumDimensions As Integer) As ExcelUtil.RangeSize
        Select Case p_CopulaType
            Case CopulaType.Gaussian, CopulaType.t
                Return New ExcelUtil.RangeSize(2 + p_NumDimensions, 1 + p_NumDimensions)
            Case Else
                Return New ExcelUtil.RangeSize(4, 2)
        End Select
    End Function

    ''' <summary>
    ''' The resulting arguments are whatever Copula accepts as its starting state for the given type
    ''' and dimension count.
    ''' </summary>
    Public Shared Function CreateDefaultCopula(ByVal p_CopulaType As CopulaType, ByVal p_NumDimensions As Integer) As Copula
        Dim l_Arguments As Double()
        Select Case p_CopulaType
            Case CopulaType.Gaussian, CopulaType.t
                ' One slot per unordered pair of dimensions. For example, 3 dimensions give 3 * 2
                ' \ 2 = 3 slots, and t adds one more for a total of 4.
                Dim l_NumElements As Integer = p_NumDimensions * (p_NumDimensions - 1) \ 2
                If p_CopulaType = CopulaType.t Then l_NumElements += 1
                ReDim l_Arguments(l_NumElements - 1)
                Dim l_WriteOffset As Integer = 0
                If p_CopulaType = CopulaType.t Then
                    ' For t, the leading slot is set to 2.0, inside the 1 to 50 range given by the
                    ' bound functions. The pair values start after it.
                    l_Arguments(0) = 2.0
                    l_WriteOffset += 1
                End If
                For RowIndex As Integer = 1 To p_NumDimensions - 1
                    For ColumnIndex As Integer = RowIndex + 1 To p_NumDimensions - 1
                        ' Array elements that this loop does not reach keep the 0.0 they hold
                        ' after ReDim.
                        l_Arguments(l_WriteOffset) = IIf(RowIndex = ColumnIndex, 1.0, 0.0)
                        l_WriteOffset += 1
                    Next
                Next
            Case Else
                ' The non-elliptical types carry a single argument. A value of 2.0 lies inside the
                ' bounds given for the Clayton, Frank and Gumbel families.
                ReDim l_Arguments(0)
                l_Arguments(0) = 2.0
        End Select
        Return New Copula(p_CopulaType, p_NumDimensions, l_Arguments)
    End Function
End Class
