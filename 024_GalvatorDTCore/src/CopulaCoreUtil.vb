''' <summary>
''' Maps each CopulaType to its display name, the bounds of its standard argument, its
''' classification and whether it only supports 2D, and builds the list of copula types offered for
''' selection. CopulaName and CopulaTypeFromName invert each other over the thirteen named types,
''' with case ignored on the way back. Unknown input yields an empty string or CopulaType.None. The
''' bound functions return NaN for Gaussian and Empirical, the two types CopulaHasStdArgument
''' reports as having no standard argument. GetCopulaList drops exactly the RX/RY set that
''' CopulaTypeOnlySupports2D reports.
''' </summary>
Public Class CopulaCoreUtil

    ''' <summary>
    ''' Any value other than Empirical and Gaussian, including CopulaType.None, counts as having a
    ''' standard argument.
    ''' </summary>
    Public Shared Function CopulaHasStdArgument(ByVal p_CopulaType As CopulaType) As Boolean

        Return Not (p_CopulaType = CopulaType.Empirical Or p_CopulaType = CopulaType.Gaussian)

    End Function

    Public Shared Function CopulaMinimumStdArgument(ByVal p_CopulaType As CopulaType) As Double

        ' The lower bound is 0 for the Clayton and Frank families and 1 for the Gumbel family and
        ' t. Gaussian, Empirical and any unlisted value get NaN, so callers must test with
        ' Double.IsNaN, because every comparison with NaN is False.
        Select Case p_CopulaType
            Case CopulaType.Clayton, CopulaType.ClaytonR, CopulaType.ClaytonRX, CopulaType.ClaytonRY
                Return 0.0#
            Case CopulaType.Frank, CopulaType.FrankRX
                Return 0.0#
            Case CopulaType.Gaussian
                Return Double.NaN
            Case CopulaType.Gumbel, CopulaType.GumbelR, CopulaType.GumbelRX, CopulaType.GumbelRY
                Return 1.0#
            Case CopulaType.t
                Return 1.0#
            Case CopulaType.Empirical
                Return Double.NaN
        End Select
        Return Double.NaN

    End Function

    Public Shared Function CopulaMaximumStdArgument(ByVal p_CopulaType As CopulaType) As Double

        ' Pairs with the minimum above: a Gumbel argument is allowed from 1 to 700 and a t
        ' argument from 1 to 50. Types without an argument, and unlisted values, again get NaN.
        Select Case p_CopulaType
            Case CopulaType.Clayton, CopulaType.ClaytonR, CopulaType.ClaytonRX, CopulaType.ClaytonRY
                Return 700.0#
            Case CopulaType.Frank, CopulaType.FrankRX
                Return 700.0#
            Case CopulaType.Gaussian
                Return Double.NaN
            Case CopulaType.Gumbel, CopulaType.GumbelR, CopulaType.GumbelRX, CopulaType.GumbelRY
                Return 700.0#
            Case CopulaType.t
                Return 50.0#
            Case CopulaType.Empirical
                Return Double.NaN
        End Select
        Return Double.NaN

    End Function

    Public Shared Function CopulaName(ByVal p_CopulaType As CopulaType) As String

        Select Case p_CopulaType
            Case CopulaType.Clayton : Return "Clayton"
            Case CopulaType.Frank : Return "Frank"
            Case CopulaType.Gaussian : Return "Gaussian"
            Case CopulaType.Gumbel : Return "Gumbel"
            Case CopulaType.t : Return "t"
            Case CopulaType.ClaytonR : Return "ClaytonR"
            Case CopulaType.ClaytonRX : Return "ClaytonRX"
            Case CopulaType.ClaytonRY : Return "ClaytonRY"
            Case CopulaType.FrankRX : Return "FrankRX"
            Case CopulaType.GumbelR : Return "GumbelR"
            Case CopulaType.GumbelRX : Return "GumbelRX"
            Case CopulaType.GumbelRY : Return "GumbelRY"
            Case CopulaType.Empirical : Return "Empirical"
        End Select
        ' Reached only for values that have no name, such as CopulaType.None.
        Return ""

    End Function

    Public Shared Function CopulaTypeFromName(ByVal p_CopulaName As String) As CopulaType

        ' UCase makes the match case-insensitive, so "gumbelrx" and "GumbelRX" both give GumbelRX,
        ' and every name CopulaName returns maps back to its own type.
        Select Case UCase(p_CopulaName)
            Case "CLAYTON" : Return CopulaType.Clayton
            Case "FRANK" : Return CopulaType.Frank
            Case "GAUSSIAN" : Return CopulaType.Gaussian
            Case "GUMBEL" : Return CopulaType.Gumbel
            Case "T" : Return CopulaType.t
            Case "CLAYTONR" : Return CopulaType.ClaytonR
            Case "CLAYTONRX" : Return CopulaType.ClaytonRX
            Case "CLAYTONRY" : Return CopulaType.ClaytonRY
            Case "FRANKRX" : Return CopulaType.FrankRX
            Case "GUMBELR" : Return CopulaType.GumbelR
            Case "GUMBELRX" : Return CopulaType.GumbelRX
            Case "GUMBELRY" : Return CopulaType.GumbelRY
            Case "EMPIRICAL" : Return CopulaType.Empirical
        End Select
        ' Any unmatched string, including an empty one, gives CopulaType.None rather than an
        ' error.
        Return CopulaType.None

    End Function

    ''' <summary>
    ''' CopulaType.None or any value outside the three listed cases is reported as Archimedean, not
    ''' rejected.
    ''' </summary>
    Public Shared Function CopulaTypeClassification(ByVal p_CopulaType As CopulaType) As CopulaClassification

        Select Case p_CopulaType
            Case CopulaType.Gaussian : Return CopulaClassification.Elliptical
            Case CopulaType.t : Return CopulaClassification.Elliptical
            Case CopulaType.Empirical : Return CopulaClassification.Empirical
        End Select
        '   all other copula types are Archimedean
        Return CopulaClassification.Archimedean

    End Function

    Public Shared Function GetCopulaList(
        Optional ByVal p_Exclude2DOnlyCopulas As Boolean = False,
        Optional ByVal p_IncludeEmpiricalCopula As Boolean = False) As List(Of CopulaType)

        ' The list has a fixed order: Gaussian, t, the Clayton, Frank and Gumbel families, then
        ' Empirical last when requested. With both flags at their defaults it holds 12 types.
        ' Excluding 2D-only copulas removes the five RX/RY variants and leaves 7; adding Empirical
        ' then makes 8.
        Dim cl As List(Of CopulaType) = New List(Of CopulaType)

        cl.Add(CopulaType.Gaussian)
        cl.Add(CopulaType.t)

        cl.Add(CopulaType.Clayton)
        cl.Add(CopulaType.ClaytonR)
        If p_Exclude2DOnlyCopulas = False Then cl.Add(CopulaType.ClaytonRX)
        If p_Exclude2DOnlyCopulas = False Then cl.Add(CopulaType.ClaytonRY)

        cl.Add(CopulaType.Frank)
        If p_Exclude2DOnlyCopulas = False Then cl.Add(CopulaType.FrankRX)

        cl.Add(CopulaType.Gumbel)
        cl.Add(CopulaType.GumbelR)
        If p_Exclude2DOnlyCopulas = False Then cl.Add(CopulaType.GumbelRX)
        If p_Exclude2DOnlyCopulas = False Then cl.Add(CopulaType.GumbelRY)

        If p_IncludeEmpiricalCopula Then cl.Add(CopulaType.Empirical)

        Return cl

    End Function

    ''' <summary>
    ''' True for exactly the five types that GetCopulaList drops when p_Exclude2DOnlyCopulas is set,
    ''' so the two must be kept in step when a copula type is added.
    ''' </summary>
    Public Shared Function CopulaTypeOnlySupports2D(ByVal p_CopulaType As CopulaType) As Boolean

        Select Case p_CopulaType
            Case CopulaType.ClaytonRX : Return True
            Case CopulaType.ClaytonRY : Return True
            Case CopulaType.FrankRX : Return True
            Case CopulaType.GumbelRX : Return True
            Case CopulaType.GumbelRY : Return True
        End Select
        Return False

    End Function

End Class
