Option Strict On
Option Explicit On

''' <summary>
''' What Excel shows while an optimization runs: whether it is minimized at the start and which recalculations
''' are drawn. The workbook form keeps them in the hidden sheet, the in-memory form in fields.
''' </summary>
Public MustInherit Class OptViewSettings

    ''' <summary>
    ''' Each subclass decides where these two values live, so CopyFrom can work through them without
    ''' knowing the storage.
    ''' </summary>
    Public MustOverride Property MinimizeExcelAtStart As Boolean
    Public MustOverride Property ShowExcelRecalculations As OptimizerShowRecalculations

    Protected Sub New(ByVal p_Model As OptModel)
        m_Model = p_Model
    End Sub

    Protected m_Model As OptModel

    ''' <summary>
    ''' The values flow from p_Settings into Me through the properties. Copying into the workbook
    ''' form therefore writes the hidden-sheet cells, and copying from it reads them.
    ''' </summary>
    Public Sub CopyFrom(ByVal p_Settings As OptViewSettings)
        Me.MinimizeExcelAtStart = p_Settings.MinimizeExcelAtStart
        Me.ShowExcelRecalculations = p_Settings.ShowExcelRecalculations
    End Sub

End Class

Public Class OptViewSettingsInMemory
    Inherits OptViewSettings

    ''' <summary>
    ''' These fields start as False and as the enum's zero value until they are set.
    ''' </summary>
    Private m_MinimizeExcelAtStart As Boolean
    Private m_ShowExcelRecalculations As OptimizerShowRecalculations

    Public Sub New(ByVal p_Model As OptModelInMemory)
        MyBase.New(p_Model)
    End Sub

    Overrides Property MinimizeExcelAtStart() As Boolean
        Get
            Return m_MinimizeExcelAtStart
        End Get
        Set(ByVal value As Boolean)
            m_MinimizeExcelAtStart = value
        End Set
    End Property

    Overrides Property ShowExcelRecalculations() As OptimizerShowRecalculations
        Get
            Return m_ShowExcelRecalculations
        End Get
        Set(ByVal value As OptimizerShowRecalculations)
            m_ShowExcelRecalculations = value
        End Set
    End Property
End Class

Public Class OptViewSettingsInWorkbook
    Inherits OptViewSettings

    ''' <summary>
    ''' This holds the model typed as OptModelInWorkbook, because HiddenSheet is reached through
    ''' that type and the base field m_Model is only an OptModel.
    ''' </summary>
    Private ReadOnly m_ModelInWorkbook As OptModelInWorkbook

    Public Sub New(ByVal p_Model As OptModelInWorkbook)
        MyBase.New(p_Model)
        m_ModelInWorkbook = p_Model
    End Sub

    Overrides Property MinimizeExcelAtStart() As Boolean
        Get
            ' HiddenSheet() is called on every get and set and no value is cached. A read
            ' therefore returns whatever the cell holds at that moment, including edits made
            ' through the hidden sheet directly.
            Return m_ModelInWorkbook.HiddenSheet().ViewSettings_MinimizeExcelAtStart
        End Get
        Set(ByVal value As Boolean)
            m_ModelInWorkbook.HiddenSheet().ViewSettings_MinimizeExcelAtStart = value
        End Set
    End Property

    Overrides Property ShowExcelRecalculations() As OptimizerShowRecalculations
        Get
            Return m_ModelInWorkbook.HiddenSheet().ViewSettings_ShowExcelRecalculations
        End Get
        Set(ByVal value As OptimizerShowRecalculations)
            m_ModelInWorkbook.HiddenSheet().ViewSettings_ShowExcelRecalculations = value
        End Set
    End Property
End Class
