Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Core.FitLib
Imports O = Microsoft.Office.Interop.Excel

''' <summary>
''' Defines the core properties of a distribution parameter.
''' </summary>
''' <remarks>
'''  A concrete <see cref="RiskDistributionParameter">Distribution-Parameter</see> may be obtained
'''  from a parsed distribution function through
'''  <see cref="ConstructParameterFromParsedFunction">ConstructParameterFromParsedFunction</see>.
'''  </remarks>
Public MustInherit Class RiskDistributionParameterDefinition
    ''' <summary>
    ''' Initializes a new instance of the <see cref="RiskDistributionParameterDefinition" /> class.
    ''' </summary>
    ''' <param name="p_Parameterization">The parameterization this parameter belongs to.</param>
    ''' <param name="p_DistributionType">Type of the distribution this parameter applies to.</param>
    ''' <param name="p_Position">The position of this parameter.</param>
    Protected Sub New(p_Parameterization As RiskDistributionParameterization, p_DistributionType As DistributionType, p_Position As Integer)
        ' Context and ContextCell are read through this parameterization, so both throw if it is
        ' Nothing.
        _Parameterization = p_Parameterization
        _DistributionType = p_DistributionType
        _Position = p_Position
    End Sub

    ''' <summary>
    ''' The Parameterization in which this risk-distribution parameter is defined.
    ''' </summary>
    Public ReadOnly Property Parameterization As RiskDistributionParameterization

    Public ReadOnly Property DistributionType As DistributionType

    ''' <summary>
    ''' The position is stored as given; nothing here checks its range or whether it is unique
    ''' within the parameterization.
    ''' </summary>
    Public ReadOnly Property Position As Integer

    ''' <summary>
    ''' The context in which the parameterization in which this parameter is defined is interpreted.
    ''' This is expected to be a <see cref="RiskContext">RiskContext</see>.
    ''' </summary>
    Public ReadOnly Property Context As RiskContext
        Get
            Return Parameterization.Context
        End Get
    End Property

    ''' <summary>
    ''' The cell in which the parameterization in which this parameter is used is placed.
    ''' </summary>
    Public ReadOnly Property ContextCell As O.Range
        Get
            Return Parameterization.ContextCell
        End Get
    End Property

    ''' <summary>
    ''' By default a parameter takes one value; subclasses override this for other argument roles.
    ''' </summary>
    Public Overridable ReadOnly Property ArgumentRole As ArgumentType
        Get
            Return ArgumentType.Other
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether this parameter may be omitted.
    ''' </summary>
    Public Overridable ReadOnly Property IsOptional As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether this parameter's value is given by a formulaic definition.
    ''' </summary>
    Public Overridable ReadOnly Property UsesFormulaicDefinition As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The base returns Nothing, and subclasses supply the text.
    ''' </summary>
    Public Overridable ReadOnly Property FunctionText As String
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns a string which represents the parameter.
    ''' </summary>
    Public Overridable ReadOnly Property DisplayText As String
        Get
            ' This text is also used by ToString and, in braces, for a NotApplicable value in
            ' RiskDistributionParameter display text.
            Return "DistParam"
        End Get
    End Property

    Public Overridable ReadOnly Property Description As String
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The minimum value this parameter is allowed to take. If no value is specified, there is no 
    ''' minimum value allowed and expected for this parameter.
    ''' </summary>
    Public Overridable ReadOnly Property DomainMinimum As DomainLimit
        Get
            ' NonExisting means there is no lower bound; subclasses override this to restrict the
            ' range.
            Return DomainLimit.NonExisting()
        End Get
    End Property

    ''' <summary>
    ''' The maximum value this parameter is allowed to take. If no value is specified, there is no 
    ''' maximum value allowed and expected for this parameter.
    ''' </summary>
    Public Overridable ReadOnly Property DomainMaximum As DomainLimit
        Get
            ' NonExisting means there is no upper bound; subclasses override this to restrict the
            ' range.
            Return DomainLimit.NonExisting()
        End Get
    End Property

    Public Overridable ReadOnly Property IntegerValuesOnly As Boolean
        Get
            ' By default non-integer values are accepted.
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property DateUsage As ArgumentDateUsage
        Get
            Return ArgumentDateUsage.Numeric
        End Get
    End Property

    ''' <summary>
    ''' By default a blank argument is not encoded as an #N/A error.
    ''' </summary>
    Public Overridable ReadOnly Property EncodeBlankAsNAError As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A key generated from the parameter's value that allows formally equivalent
    ''' parameterizations to be compared for equivalence efficiently.
    ''' </summary>
    Public Overridable ReadOnly Property MathematicalComparisonHash As String
        Get
            ' The base returns Nothing, so it gives no comparison key unless a subclass overrides
            ' this.
            Return Nothing
        End Get
    End Property

    Friend Overridable Function ConstructParameterFromParsedFunction(p_RiskFunction As ParsedExcelFormula.RiskDistributionFunction, p_IsReadOnly As Boolean) As RiskDistributionParameter
        ' The base builds no parameter and returns Nothing, so callers must handle Nothing unless
        ' the subclass overrides this.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a string which represents the parameter.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' RiskDistributionParameter.ToString begins with this text.
        Return DisplayText
    End Function

End Class
