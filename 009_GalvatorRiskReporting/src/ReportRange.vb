Imports Microsoft.Office.Interop
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main

''' <summary>
''' Extends the reportRange definition to allow us store the excel range that is
''' selected in the workbook.
''' </summary>
Public Class ReportRange
#Region "Member variables"

    Private m_Range() As Excel.Range
    Private m_NumberOfOutputs As Integer
    Private m_NumberOfInputs As Integer
    ''' <summary>
    ''' Stays UNDEFINED when the parameterless constructor is used, until Status is set.
    ''' </summary>
    Private m_Status As ReportRangeStatus = ReportRangeStatus.None
    ''' <summary>
    ''' No constructor sets this. It keeps the enum default until SelectionType is assigned.
    ''' </summary>
    Private m_SelectionType As SelectionInputOutputType
    Private m_SelectionMode As ReportSelectionMode
    Private m_ReportTypeSelected As Boolean
    Private m_ReportType As ReportType

#End Region

#Region "CONSTRUCTORS"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByRef p_Range() As Excel.Range, ByVal p_Status As ReportRangeStatus, ByVal p_ReportSelectionMode As ReportSelectionMode, ByVal p_ReportType As ReportType, Optional ByVal p_ReportTypeSelected As Boolean = True)
        ' Arrays are reference types, so the caller's array is stored, not a copy. Later
        ' changes to its elements show up here.
        Me.m_Range = p_Range
        Me.m_Status = p_Status
        Me.m_SelectionMode = p_ReportSelectionMode
        Me.m_ReportType = p_ReportType
        Me.m_ReportTypeSelected = p_ReportTypeSelected
    End Sub

#End Region

#Region "PROPERTIES"
    ''' <summary>
    ''' Gets/sets the selected excel range that this ReportRange object represents
    ''' </summary>
    Public Property SelectedExcelRange() As Excel.Range()

        Get
            ' Returns the stored array itself. Changing its elements changes this object's
            ' selection.
            Return Me.m_Range
        End Get

        Set(ByVal value() As Excel.Range)
            Me.m_Range = value
        End Set

    End Property
    ''' <summary>
    ''' Returns the report type reference
    ''' </summary>
    Public Property ReportType As ReportType
        Get
            Return Me.m_ReportType
        End Get
        Set(ByVal value As ReportType)
            Me.m_ReportType = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the selection mode (either input or output)
    ''' </summary>
    Public Property SelectionMode As ReportSelectionMode
        Get
            Return Me.m_SelectionMode
        End Get
        Set(ByVal value As ReportSelectionMode)
            Me.m_SelectionMode = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the selected number of outputs .... or columns in excel that will be used for the 
    ''' report information
    ''' </summary>
    Public Property NumberOfOutputs As Integer
        Get
            Return Me.m_NumberOfOutputs
        End Get
        Set(ByVal value As Integer)
            Me.m_NumberOfOutputs = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the selected number of inputs .... or rows in excel that will be used for the report information
    ''' </summary>
    Public Property NumberOfInputs As Integer
        Get
            Return Me.m_NumberOfInputs
        End Get
        Set(ByVal value As Integer)
            Me.m_NumberOfInputs = value
        End Set
    End Property

    ''' <summary>
    ''' Set/ Get the status of this report range object
    ''' </summary>
    Public Overloads Property Status As ReportRangeStatus
        Get
            Return Me.m_Status
        End Get
        Set(ByVal value As ReportRangeStatus)
            Me.m_Status = value
        End Set
    End Property

    ''' <summary>
    ''' Set/Get the members type (base, time series, statistic).
    ''' </summary>
    Friend Property SelectionType As SelectionInputOutputType
        Get
            Return Me.m_SelectionType
        End Get
        Set(ByVal value As SelectionInputOutputType)
            Me.m_SelectionType = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets if the user selected a report via the radiobutton group.
    ''' </summary>
    Public Overloads Property ReportSelected As Boolean
        Get
            ' Backed by the report-type-selected flag that the full constructor sets.
            Return Me.m_ReportTypeSelected
        End Get
        Set(ByVal value As Boolean)
            Me.m_ReportTypeSelected = value
        End Set
    End Property

#End Region


End Class
