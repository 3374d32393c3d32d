Imports Microsoft.Office.Interop
Imports Galvator.Risk.Main

''' <summary>
''' ReportTSGroup.... collects like TS members into categories .... really just allows one to account for the proper references
''' and sheet name in the report
''' </summary>
Friend Class ReportTSGroup
#Region "Member variables"
    Private _CategoryName As String
    Private _SimResults As List(Of SimulatedResult)
    Private _TSInputsReferences As List(Of SimulatedResultReference)
    Private _RangeReference As String

    ''' <summary>
    ''' CategoryName.... One of the common statistics like Average, StdDev, Max, Min, StandardError, ... etc
    ''' </summary>
    Public Property CategoryName As String
        Get
            Return _CategoryName
        End Get
        Set(value As String)
            _CategoryName = value
        End Set
    End Property
    ''' <summary>
    ''' List of simulated results with specific statistics in them
    ''' </summary>
    Public Property SimResults As List(Of SimulatedResult)
        Get
            Return _SimResults
        End Get
        Set(value As List(Of SimulatedResult))
            _SimResults = value
        End Set
    End Property
    ''' <summary>
    ''' List of simulation results that contain the references and links back to the workbook 
    ''' </summary>
    Public Property TSInputsReferences As List(Of SimulatedResultReference)
        Get
            Return _TSInputsReferences
        End Get
        Set(value As List(Of SimulatedResultReference))
            _TSInputsReferences = value
        End Set
    End Property
    ''' <summary>
    ''' Excel reference for the reported collection of statistics
    ''' </summary>
    Public Property RangeReference As String
        Get
            Return Me._RangeReference
        End Get
        Set(value As String)
            Me._RangeReference = value
        End Set
    End Property
#End Region

#Region "Constructors and intializers"

    ''' <summary>
    ''' Constructor for the time series group.
    ''' </summary>
    Public Sub New(ByVal p_CategoryName As String, ByVal p_SimResults As List(Of SimulatedResult))
        ' Nothing until the first result's cell seeds it.
        Dim unitedRange As Excel.Range = Nothing

        Me.CategoryName = p_CategoryName
        Me.SimResults = p_SimResults
        Me.TSInputsReferences = New List(Of SimulatedResultReference)
        For Each simulatedResult As SimulatedResult In Me.SimResults
            ' One reference per result, kept in the same order as SimResults.
            Me.TSInputsReferences.Add(New SimulatedResultReference(simulatedResult))

            ' Application.Union needs two ranges, so the first cell starts the union on its
            ' own.
            If (unitedRange Is Nothing) Then
                unitedRange = simulatedResult.ExcelCell
            Else
                unitedRange = unitedRange.Application.Union(unitedRange, simulatedResult.ExcelCell)
            End If
        Next
        'in order to get the reference style range that will work on other machines in this time series group we nned to get the A1 version of the
        ' excel reference which is the first argument that we pass into the A1 paramter value.  that paramter value comes back as a string with
        ' the appropriate substitution applied
        Me.RangeReference = unitedRange.Address(False, False, Excel.XlReferenceStyle.xlA1, False)
    End Sub

#End Region

End Class
