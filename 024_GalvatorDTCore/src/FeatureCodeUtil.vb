' Tests bit flags in a feature-code mask and splits camel-case feature descriptions into words for
' display.
Imports System.Text.RegularExpressions

Public Class FeatureCodeUtil

    Public Shared Function FeatureCodeEnabled(ByVal p_FeatureCodes As Integer,
                                              ByVal p_FeatureCodeValue As Integer) As Boolean

        ' True only if every bit of p_FeatureCodeValue is set: codes 6 with value 2 give True,
        ' value 3 gives False, and value 0 always gives True.
        Return If((p_FeatureCodeValue And p_FeatureCodes) = p_FeatureCodeValue, True, False)

    End Function

    Public Shared Function FeatureCodeDisplayString(ByVal p_product As Product,
                                                    ByVal p_FeatureCodeDesc As String) As String

        '   separate the Upper Camel Case words in the Feature Code Description

        Dim pattern = "([a-z](?=[A-Z])|[A-Z](?=[A-Z][a-z]))"
        Return Regex.Replace(p_FeatureCodeDesc.ToString, pattern, "$1" & " ")

    End Function

End Class
