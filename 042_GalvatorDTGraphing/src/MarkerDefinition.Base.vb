Option Explicit On
Option Strict On

'''<summary>
'''Provides a means of implementing different kinds of markers for
'''different Graph Types, while keeping the general marker formatting
'''(color and font issues) separate from particular conditions as to
'''which markers from among an infinite number are actually displayed
'''on a given Graph.
'''</summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public MustInherit Class MarkerDefinition

#Region "Member fields"

 ''' <summary>
 ''' Set once by the constructor. Enabled marks this graph dirty when it changes.
 ''' </summary>
 Private m_Graph As Graph

 ''' <summary>
 ''' The displayed name to be associated with this definition.
 ''' </summary>
 Private m_InternalName As String

 ''' <summary>
 ''' Indicates whether the Marker will be displayed on the graph by default.
 ''' </summary>
 Private m_EnableByDefault As Boolean

 ''' <summary>
 ''' Indicates whether the Marker is currently being displayed.
 ''' </summary>
 Private m_Enabled As Boolean

#End Region 'Member fields

#Region "MustOverride methods"

 Public MustOverride ReadOnly Property DialogDisplayText() As String

 ''' <summary>
 ''' Allows the MarkerDefinition to calculate and provide a required axis range such
 ''' that it can display its own marker of the correct size.  It can return Nothing if
 ''' it requires no information other than the current axis ranges.
 ''' </summary>
 ''' <param name="p_MaximumNumMarkedCurves">Provided as information; MarkerDefinitions
 ''' would generally not allow more visible markers than this number.</param>
 ''' <returns></returns>
 ''' <param name="domainLogScale"></param>
 ''' <remarks>
 ''' This function can begin to repeat any calculations that are being done in the main 
 ''' marker-calculation function if we are going to add some more sophisticated marker 
 ''' calculation features to this design.  At the present time, there seems no reason to
 ''' expect that this would be necessary.
 ''' </remarks>
 Friend MustOverride Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, ByVal domainLogScale As Boolean) As AxisRequest

 Friend MustOverride Sub ConstructDisplayItems( _
   ByVal p_DisplayItems As List(Of MarkerDisplayItem), ByVal p_MaximumNumMarkedCurves As Integer)

#End Region 'MustOverride methods

#Region "Constructor"

 Friend Sub New(ByVal p_Graph As Graph, ByVal p_InternalName As String, ByVal p_EnableByDefault As Boolean)

   ' Nothing, empty or whitespace-only names throw ArgumentException. Stored names have no
   ' surrounding spaces.
   p_InternalName = Trim(p_InternalName)
   If p_InternalName = "" Then
     Throw New ArgumentException("InternalName")
   End If

   m_Graph = p_Graph
   m_InternalName = p_InternalName
   m_EnableByDefault = p_EnableByDefault
   ' Every definition starts in its default enabled state.
   m_Enabled = p_EnableByDefault

 End Sub ' New

#Region "Serialization"

 ''' <summary>
 ''' Serialization string describing this Marker definition.
 ''' </summary>
 ''' <remarks>
 ''' Serialized string for Marker is for a simple identifier or
 ''' an identifier with optional leading minus sign to indicate disabled, 
 ''' and with optional name/value pairs in parentheses.
 ''' In order to allow for future extensions to the syntax, this class will write
 ''' name/value pairs which are associated with the definition string in parentheses,
 ''' following the marker name and separated by commas, 
 ''' </remarks>
 Friend ReadOnly Property SerializationString() As String
   Get
     ' For a marker named Mean, this gives "Mean", or "-Mean" when disabled. When Parameterized,
     ' the result is "Mean(T)", where T is ParameterDefinitionString.
     Dim reply As String = ""
     If Not m_Enabled Then
       reply &= "-"
     End If
     reply &= m_InternalName

     If Parameterized Then
       reply &= "("
       reply &= Me.ParameterDefinitionString
       reply &= ")"
     End If

     Return reply
   End Get
 End Property ' SerializationString

#End Region 'Serialization

#End Region 'Constructor

#Region "Other Public methods"

 ''' <summary>
 ''' Reserved for future extensibility.  It is expected this can eventually contain an anonymous delegate to access and 
 ''' manipulate information about the Marker/Statistic and not available elsewhere in the product.
 ''' </summary>
 ''' <remarks>
 ''' For future upward compatibility, we must be able, e.g., to serialize successfully reference
 ''' to property of the marker that is not recognized.  These could simply be added into the
 ''' Markers-area serialization string and successfully deserialized (ignoring unknown properties).
 ''' Tests should also be performed for upward and downward compatibility. 
 ''' </remarks>
 Public Sub Reserved()
 End Sub ' Reserved

#End Region ' Other Public methods

#Region "Public Properties"

 Public ReadOnly Property Graph() As Graph
   Get
     Return m_Graph
   End Get
 End Property ' Graph


 Public ReadOnly Property InternalName() As String
   Get
     Return m_InternalName
   End Get
 End Property ' InternalName


 ''' <summary>
 ''' Indicates whether this marker should be visible by default.
 ''' </summary>
 Public ReadOnly Property EnabledByDefault() As Boolean
   Get
     Return m_EnableByDefault
   End Get
 End Property ' EnabledByDefault


 ''' <summary>
 ''' Indicates whether this marker should be displayed.
 ''' </summary>
 Public Property Enabled() As Boolean
   Get
     Return m_Enabled
   End Get
   Set(ByVal value As Boolean)
     ' Only a real change adds dirt, and it is calculation dirt because the displayed markers
     ' must be rebuilt.
     If m_Enabled <> value Then
       m_Enabled = value
       m_Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
     End If
   End Set
 End Property ' Enabled


 ''' <summary>
 ''' Subclasses that return True here have ParameterDefinitionString written into
 ''' SerializationString. They should also override Redefine, which otherwise throws.
 ''' </summary>
 Public Overridable ReadOnly Property Parameterized() As Boolean
   Get
     Return False
   End Get
 End Property

 ''' <summary>
 ''' Redefines parameters in a dataless way
 ''' </summary>
 ''' <param name="p_Value"></param>
 ''' <param name="p_Text"></param>
 Public Overridable Sub Redefine(ByVal p_Value As Double, ByVal p_Text As String)
   ' Definitions without parameters cannot be redefined.
   Throw New InvalidOperationException("Marker is not Parameterized.")
 End Sub

#Region "Parameterization"

 ''' <summary>
 ''' Implements property for parameterized marker definitions to get/set
 ''' parameters.  Remarks same as for Statistic.
 ''' </summary>
 Friend Overridable Property ParameterDefinitionString() As String
   Get
     ' Without parameters the string is empty, and any value set is ignored.
     Return ""
   End Get
   Set(value As String)
     'no need to do anything.
   End Set
 End Property ' ParameterDefinitionString


 ''' <summary>
 ''' Invokes a dialog for the user to interactively change the parameterization
 ''' </summary>
 ''' <param name="p_UsingDialogBuffer">
 ''' if true, uses and updates dialog parameterization buffer - otherwise, 
 ''' changes take effect immediately</param>
 Friend Overridable Function RedefineParametersInteractively(ByVal p_UsingDialogBuffer As Boolean, ByVal p_Form As Form) As Boolean
   ' False means no dialog was offered and nothing changed.
   Return False
 End Function

 ''' <summary>
 ''' Used in Markers Dialog if fields displayed are to be buffered,
 ''' indicating that the buffer should be initialized with current values
 ''' of parameters.
 ''' </summary>
 Friend Overridable Sub ResetDialogParameterizationBuffer()
 End Sub

 ''' <summary>
 ''' Used in Markers Dialog if fields displayed are to be buffered,
 ''' Indicates that, if parameterization buffer is in use, the current 
 ''' parameter values should be set to the buffer values
 ''' </summary>
 Friend Overridable Sub ApplyDialogParameterizationBuffer()
 End Sub

 Friend Overridable ReadOnly Property VisibleInDialog() As Boolean
   Get
     Return True
   End Get
 End Property

 ''' <summary>
 ''' Revert to the default definition parameters provided in the constructor
 ''' </summary>
 Friend Overridable Sub RevertToDefaultParameterization()
 End Sub

 Friend Overridable ReadOnly Property UsingDefaultParameterization() As Boolean
   Get
     ' A definition without parameters always counts as using its default parameterization.
     Return Not Parameterized
   End Get
 End Property

#End Region 'Parameterization

#End Region 'Public Properties 

End Class ' MarkerDefinition
