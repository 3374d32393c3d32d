Imports Galvator.DT.Core

''' <summary>
''' A class used to refer to a single SimulatedResult object for a single RISKOptimizer optimization
''' </summary>
Public Structure SimulatedResultReference

    ''' <summary>
    ''' Class of output result.  Cannot be set to "Auto."
    ''' </summary>
    Public Property Type As SimulatedResultReferenceType

    ''' <summary>
    ''' Index within all the simulated results of the kind given by Type.  So if Type = SimulatedOutput, ItemIndex is the index in the list of SimulatedOutputs
    ''' </summary>
    Public Property ItemIndex As Integer

    ''' <summary>
    ''' Simulation number (or -1 if the most recent simulation is meant to be referred to when the reference is interpreted)
    ''' </summary>
    ''' <remarks>The simulation number of course is the ordinal number of the particular simulation run of the optimization.</remarks>
    Public Property SimIndex As Integer

    ''' <summary>
    ''' The default structure has ItemIndex 0, SimIndex 0 and Type at its enum's zero value; IsEmpty
    ''' reports it empty only if Unspecified is that value.
    ''' </summary>
    Public Shared Function [Empty]() As SimulatedResultReference
        Return New SimulatedResultReference() ' type = SimulatedResultReferenceType.Unspecified
    End Function

    ''' <summary>
    ''' Check if two references reference the same simulated result item.  Normally this is the same as checking if the references are equal, but (1) somtimes we have some
    ''' references whose <see cref="SimIndex"/> reference the most recent simulation (with value "-1") and some actually specified ones.
    ''' </summary>
    ''' <param name="p_AutomaticSimNumber">Optional simulation number to supply if SimIndex = -1 and we're supposed to replace the -1 with the data from the most recent simulation</param>
    Public Shared Function Equivalent(p_Reference1 As SimulatedResultReference, p_Reference2 As SimulatedResultReference, Optional p_AutomaticSimNumber As Integer = -1) As Boolean
        ' Type and ItemIndex must match exactly here; unlike the default property below, a
        ' TheoreticalInput never matches a SimulatedInput.
        If p_Reference1.Type <> p_Reference2.Type Then
            Return False
        ElseIf p_Reference1.ItemIndex <> p_Reference2.ItemIndex Then
            Return False
        Else
            Dim l_Sim1 As Integer = p_Reference1.SimIndex
            ' Any negative SimIndex, not only -1, is replaced, and only when a non-negative
            ' automatic number is given. With the default -1, SimIndex -1 and 3 differ; with
            ' p_AutomaticSimNumber = 3 they are equivalent.
            If l_Sim1 < 0 AndAlso p_AutomaticSimNumber >= 0 Then
                l_Sim1 = p_AutomaticSimNumber
            End If

            Dim l_Sim2 As Integer = p_Reference2.SimIndex
            If l_Sim2 < 0 AndAlso p_AutomaticSimNumber >= 0 Then
                l_Sim2 = p_AutomaticSimNumber
            End If

            If l_Sim1 <> l_Sim2 Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Construct a SimulatedResultReference from its three fields
    ''' </summary>
    Public Sub New(p_Type As SimulatedResultReferenceType, p_ItemIndex As Integer, p_SimIndex As Integer)
        ' Only this constructor rejects Auto; the other constructors take Type from their source
        ' without this check.
        If p_Type = SimulatedResultReferenceType.Auto Then
            Throw New ArgumentException("Auto references not allowed")
        End If
        Type = p_Type
        ItemIndex = p_ItemIndex
        SimIndex = p_SimIndex
    End Sub

    ''' <summary>
    ''' Construct a SimulatedResultReference from the type and item index of another such reference and a different simulation index given here
    ''' </summary>
    ''' <param name="p_OriginalReference">Reference to take type and item index from</param>
    ''' <param name="p_DifferentSimIndex">New simulation number to use in this reference, different from the SimIndex in the original reference</param>
    Public Sub New(p_OriginalReference As SimulatedResultReference, p_DifferentSimIndex As Integer)
        Type = p_OriginalReference.Type
        ItemIndex = p_OriginalReference.ItemIndex
        SimIndex = p_DifferentSimIndex
    End Sub

    ''' <summary>
    ''' Construct a sim result reference for a simulated input or simulated output
    ''' </summary>
    Public Sub New(p_SimResult As SimulatedResult)
        ' This is an exact runtime type match: subclasses of SimulatedInput or SimulatedOutput,
        ' and every other SimulatedResult, become SimulatedCellRefFuncTarget. A Nothing argument
        ' throws NullReferenceException here.
        If p_SimResult.GetType Is GetType(SimulatedInput) Then
            Type = SimulatedResultReferenceType.SimulatedInput
        ElseIf p_SimResult.GetType Is GetType(SimulatedOutput) Then
            Type = SimulatedResultReferenceType.SimulatedOutput
        Else
            Type = SimulatedResultReferenceType.SimulatedCellRefFuncTarget
        End If
        ItemIndex = p_SimResult.ItemIndex
        SimIndex = p_SimResult.SimulationIndex
    End Sub

    ''' <summary>
    ''' Construct a stat function sim result reference for a simulated input or simulated output
    ''' </summary>
    Public Sub New(p_SimResult As SimulatedStatFunction)
        ' Only the SimResult and SixSigma categories are accepted; any other throws before
        ' ItemIndex and SimIndex are set.
        Select Case p_SimResult.Category
            Case StatFunctionCategory.SimResult
                Type = SimulatedResultReferenceType.SimResultFunction
            Case StatFunctionCategory.SixSigma
                Type = SimulatedResultReferenceType.SixSigmaFunction
            Case Else
                Throw New ArgumentException("Category not allowed")
        End Select

        ItemIndex = p_SimResult.ItemIndex
        SimIndex = p_SimResult.SimulationIndex
    End Sub

    ''' <summary>
    ''' Tells if the item is the empty one
    ''' </summary>
    Public Function IsEmpty() As Boolean
        Return (Type = SimulatedResultReferenceType.Unspecified)
    End Function

    ''' <summary>
    ''' Tells if this item and p_Other reference the same item, that is, an simulated input or formula/target.  Return
    ''' true if they reference the same item index number and are the same type, eiter SimInput or TheorInput.
    ''' </summary>
    Default ReadOnly Property ReferenceToSameInputOrOutput(p_Other As SimulatedResultReference) As Boolean
        Get
            ' SimIndex is ignored, so references to the same item in different simulations count
            ' as the same.
            If ItemIndex <> p_Other.ItemIndex Then
                Return False
            ElseIf Type = p_Other.Type Then
                Return True
            ElseIf (Type = SimulatedResultReferenceType.TheoreticalInput Or Type = SimulatedResultReferenceType.SimulatedInput) And (p_Other.Type = SimulatedResultReferenceType.TheoreticalInput Or p_Other.Type = SimulatedResultReferenceType.SimulatedInput) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ReadOnly Property IsOutputOfMostRecentRISKOptimizerRun(p_Context As RiskContext) As Boolean
        Get
            ' Only Type and ItemIndex are compared, not SimIndex. A Nothing p_Context throws.
            If p_Context.SimulationResults Is Nothing Then
                Return False
            Else
                Return Type = SimulatedResultReferenceType.SimulatedOutput AndAlso ItemIndex = p_Context.SimulationResults.RISKOptimizerOutputIndex
            End If
        End Get
    End Property

    ReadOnly Property OriginalRISKOptimizerResultsAvailable(p_Context As RiskContext) As Boolean
        Get
            If p_Context.SimulationResults Is Nothing Then
                Return False
            Else
                ' True only when the reference is the latest optimizer output and a
                ' first-simulation snapshot exists.
                Return Me.IsOutputOfMostRecentRISKOptimizerRun(p_Context) AndAlso (Not p_Context.SimulationResults.RISKOptimizerFirstSimulationDataSnapshot Is Nothing)
            End If
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' For example "SimulatedOutput : Index = 2 Sim = -1".
        Return Type.ToString & " : Index = " & CStr(ItemIndex) & " Sim = " & CStr(SimIndex)
    End Function
End Structure
