Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

'''----------------------------------------------------------------------------------------------------------
''' <Summary>
''' Represents the abstract interface by which markers are added to a graph. A given instance of this object
''' represents a marker + associated parameters that can be added to the graph.
''' </Summary>
''' <remarks>
''' The intended usage pattern for this base class is that instances of MarkerDefinition are constructed and
''' owned by the MarkerCollection instance associated with the associated Graph object. This class specifies
''' how such instances can be queried for parameters and otherwise modified.
''' A list of available marker sources is defined in the Marker Sources module.
''' </remarks>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public MustInherit Class MarkerDefinition
	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' The Graph instance with which this marker definition is associated.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_Graph As Graph

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' The InternalName associated with this definition. This is used for import/export purposes, so a product
	''' can specify a set of markers by InternalName alone.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_InternalName As String

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Indicates the initial enabled state of markers associated with this marker definition.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_EnableByDefault As Boolean

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Indicates the enable state of markers for this marker definition. This is saved / restored.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_Enabled As Boolean

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' DialogDisplayText is typically specified as a Shared property.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Public MustOverride ReadOnly Property DialogDisplayText() As String

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' The function by which markers from variant collections are tied into the calculation process. 
	''' (If no markers have been added to the graph, this function is not called at all.)
	''' </Summary>
	''' <remarks>
	''' The base implementation of Precalculate sets Calculated = false, ParameterDefinitionString to "", and
	''' prepares basic internal state for any markers that may need to be built. The Precalculate should update
	''' the Parameter series collection to include any parameters needed to construct the marker, as a result
	''' of which it returns a structure specifying the kinds of data series it intends to graph.
	''' </remarks>
	Friend MustOverride Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, ByVal domainLogScale As Boolean) As AxisRequest

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Actually draws the markers for this marker definition.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Friend MustOverride Sub ConstructDisplayItems(ByVal p_DisplayItems As Collection, ByVal p_MaximumNumMarkedCurves As Integer)

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Initializes a new MarkerDefinition instance, one that must be retrieved from the MarkerCollection instance
	''' associated with the owning graph. 
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Friend Sub New(ByVal p_Graph As Graph, ByVal p_InternalName As String, ByVal p_EnableByDefault As Boolean)
		MyBase.New()

		' Surrounding spaces are removed before the check, so a name of only spaces is
		' rejected as empty.
		p_InternalName = Trim(p_InternalName)
		If p_InternalName = "" Then
			Throw New ArgumentException("InternalName")
		End If

		m_Graph = p_Graph
		m_InternalName = p_InternalName
		m_EnableByDefault = p_EnableByDefault
		' A new definition starts at its default state, so it writes nothing to the file until
		' it is changed.
		m_Enabled = p_EnableByDefault
	End Sub

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Gets the status of a marker definition as a serialization string.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Friend ReadOnly Property SerializationString() As String
		Get
			Dim theString As String = ""
			' Format: optional "-" when disabled, then the name, then "(parameters)" only when
			' Parameterized; for example a disabled marker with parameters "5" gives
			' "-Name(5)".
			If Not m_Enabled Then theString &= "-"
			theString &= m_InternalName
			If Parameterized Then
				' Parameter strings containing ")" or a line feed would break parsing in
				' MarkerCollection.ApplySerializationStringToDefinition.
				theString &= "(" & ParameterDefinitionString & ")"
			End If

			Return theString
		End Get
	End Property

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Indicates the Graph instance with which this object is associated.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Public ReadOnly Property Graph() As Graph
		Get
			Return m_Graph
		End Get
	End Property

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Gets the internal name of this MarkerDefinition. 
	''' </Summary>
	''' <remarks>
	''' Specification of the InternalName is restricted to the module implementing the desired MarkerDefinition. 
	''' The InternalName provides the key to restoring a specific MarkerDefinition from serialized state.
	''' </remarks>
	Public ReadOnly Property InternalName() As String
		Get
			Return m_InternalName
		End Get
	End Property

	'''	----------------------------------------------------------------------------------------------------------
	'''	<Summary>
	'''	Gets whether the marker is enabled by default: i.e. whether it will be automatically graphed unless toggled
	'''	off by the graph user.
	'''	</Summary>
	'''	<remarks>
	''' Specification of the EnabledByDefault is restricted to the module implementing the desired MarkerDefinition.
	'''	Note, however, that it is possible for applications to override the learned setting on a per-marker-definition 
	'''	basis.
	'''	</remarks>
	Public ReadOnly Property EnabledByDefault() As Boolean
		Get
			Return m_EnableByDefault
		End Get
	End Property

	'''	----------------------------------------------------------------------------------------------------------
	'''	<Summary>
	'''	Gets/sets whether the marker is enabled: i.e. whether it will be automatically graphed.
	'''	</Summary>
	'''	<remarks>
	'''	</remarks>
	Public Property Enabled() As Boolean
		Get
			Return m_Enabled
		End Get
		Set(ByVal Value As Boolean)
			If m_Enabled <> Value Then
				m_Enabled = Value
				' Only a real change adds dirt, so restoring an unchanged state does not force
				' recalculation.
				m_Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	'''	----------------------------------------------------------------------------------------------------------
	'''	<Summary>
	'''	Gets whether it is meaningful to have the definition parameterized by the application.
	'''	For example, a highlight marker definition may have a parameter indicating the color
	''' of a highlight marker, and thus be considered "parameterized."
	'''	</Summary>
	'''	<remarks>
	''' Specification of the "Parameterized" property is restricted to the module implementing the desired 
	''' MarkerDefinition. The "Parameterized" property of the base class returns false; in order for a derived
	''' class to return true, it must implement the ParameterDefinitionString property.
	'''	</remarks>
	Public Overridable ReadOnly Property Parameterized() As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overridable Sub Redefine(ByVal p_Value As Double, p_Text As String)
		' Throws by default; only derived classes that override this accept new values.
		Throw New InvalidOperationException("Marker is not Parameterized.")
	End Sub


	''' <summary>
	''' The base getter returns "" and the base setter discards the value, so restored
	''' parameters have no effect unless a derived class overrides both.
	''' </summary>
	Friend Overridable Property ParameterDefinitionString() As String
		Get
			Return ""
		End Get
		Set(ByVal Value As String)
		End Set
	End Property

	Friend Overridable Function RedefineParametersInteractively(ByVal p_UsingDialogBuffer As Boolean) As Boolean
		Return False
	End Function

	Friend Overridable Sub ResetDialogParameterizationBuffer()
	End Sub

	Friend Overridable Sub ApplyDialogParameterizationBuffer()
	End Sub

	Friend Overridable ReadOnly Property VisibleInDialog() As Boolean
		Get
			Return True
		End Get
	End Property

	Friend Overridable Sub RevertToDefaultParameterization()
	End Sub

	Friend Overridable ReadOnly Property UsingDefaultParameterization() As Boolean
		Get
			' Non-parameterized definitions always count as using their defaults, so only a
			' change to Enabled gets them written to the file.
			Return Not Parameterized
		End Get
	End Property
End Class
