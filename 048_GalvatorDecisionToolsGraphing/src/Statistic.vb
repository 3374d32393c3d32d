''' <summary>
''' Base class for statistics which can be collected which uses simulation results data to calculate
''' a particular output value.
''' </summary>
Friend MustInherit Class Statistic
    ' Public properties

    ''' <summary>
    ''' Returns a 'Label' text representation of the statistic
    ''' </summary>
    ''' <param name="p_GraphContext">
    ''' Provides access to graph model
    ''' </param>
    MustOverride ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String

    ''' <summary>
    ''' Returns the definition string of the statistic
    ''' </summary>
    MustOverride ReadOnly Property DefinitionString() As String

    ''' <summary>
    ''' Returns true if this statistic had been set to 'Definition Only' mode.
    ''' </summary>
    ''' <remarks>
    ''' If a statistic has been set to 'definition only' mode, then no 'value' information is available
    ''' for it.
    ''' </remarks>
    ReadOnly Property DefinitionOnly() As Boolean
        Get
            Return m_DefinitionOnly
        End Get
    End Property

    ''' <summary>
    ''' Returns numerical value of statistic
    ''' </summary>
    MustOverride ReadOnly Property Value() As Double

    ''' <summary>
    ''' Returns True if the value for a statistic has been estimated by simulation.
    ''' </summary>
    MustOverride ReadOnly Property ValueIsEstimated() As Boolean

    ''' <summary>
    ''' Textual representation of value
    ''' </summary>
    ''' <param name="p_SuppressModifiers">Default = False.  If true, leaves out dimension or other modifiers from string</param>
    MustOverride ReadOnly Property ValueText(ByVal p_GraphContext As Graph, Optional ByVal p_SuppressModifiers As Boolean = False) As String


    ''' <summary>
    ''' Returns the equation text for this item
    ''' </summary>
    Overridable ReadOnly Property EquationText(ByVal p_GraphContext As Graph) As String
        Get
            Dim l_EquationText As String
            ' Checked first, so a definition-only statistic throws before any overridden
            ' member is called.
            CheckIfDefinitionOnly()
            l_EquationText = Me.LabelText(p_GraphContext)
            If ValueIsEstimated Then
                ' A simulated estimate gives "Label ≈ value" and an exact value "Label =
                ' value". The value text is requested without modifiers.
                l_EquationText &= " " & ChrW(&H2248) & " "  ' Unicode for "almost equals"
            Else
                l_EquationText &= " " & ChrW(&H3D) & " "
            End If
            l_EquationText &= Me.ValueText(p_GraphContext, True)
            Return l_EquationText
        End Get
    End Property

    ' Instance handling and polymorphic interface
    Public Sub New(ByVal p_DefinitionOnly As Boolean)
        ' Fixed at construction; nothing in this class changes it later.
        m_DefinitionOnly = p_DefinitionOnly
    End Sub
    Friend Sub CheckIfDefinitionOnly()
        If m_DefinitionOnly Then
            Throw New InvalidOperationException("This is a 'definition-only' statistic which contains no result value information.")
        End If
    End Sub

    ' For statistics identified by index numbers, will allow users to change allowed statistic types
    Friend Overridable ReadOnly Property Redefinable() As Boolean
        Get
            ' Redefinable statistics override this together with Redefine and
            ' IsCompatibleDefinition. The collection calls Redefine only when this returns
            ' True.
            Return False
        End Get
    End Property
    Friend Overridable Sub Redefine(ByVal p_ConfigurationString As String)
        ' No-op method so that derived classes only have to define one configuration method which actually does something
    End Sub
    ' Calls Interactive user interface to redefine a statistic's type.  Returns true after redefinition.
    Friend Overridable Function RedefineInteractively(ByVal p_GraphContext As Graph) As Boolean
        ' Nothing converts to False here, so the base class never reports a redefinition.
        Return Nothing
    End Function
    Friend Overridable Function IsCompatibleDefinition(ByVal p_DefinitionString As String) As Boolean
        ' Only the argument is trimmed. CompareMethod.Text makes the match case-insensitive,
        ' so " mean " matches "Mean".
        Return (StrComp(Trim(p_DefinitionString), DefinitionString, CompareMethod.Text) = 0)
    End Function

    Private m_DefinitionOnly As Boolean
End Class
