Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
'''     One workbook the Evolver add-in knows about, with its optimization model
''' </summary>
Public Class EvolverWorkbook
    Private ReadOnly m_Workbook As Excel.Workbook
    Private ReadOnly m_UniqueID As String
    Private ReadOnly m_OptimizerModel As OptModelInWorkbook

    Public Sub New(p_Context As EvolverContext, p_Workbook As Excel.Workbook, p_UniqueID As Integer)
        m_Workbook = p_Workbook
        ' The counter value given by the caller becomes the ID: 3 gives "WB3".
        m_UniqueID = "WB" & p_UniqueID
        ' The model is created once here and kept for the wrapper's lifetime; OptimizerModel
        ' always returns this same object.
        m_OptimizerModel = New OptModelInWorkbook(p_Context, p_Workbook)
    End Sub

    Public ReadOnly Property Workbook() As Excel.Workbook
        Get
            Return m_Workbook
        End Get
    End Property

    Public ReadOnly Property UniqueID As String
        Get
            Return m_UniqueID
        End Get
    End Property

    Public ReadOnly Property OptimizerModel As OptModelInWorkbook
        Get
            Return m_OptimizerModel
        End Get
    End Property

    ''' <summary>
    '''     True once an optimization of this workbook's model has completed
    ''' </summary>
    Public ReadOnly Property HasOptimizationResults As Boolean
        Get
            ' CurrentOptModel is read once, so the null check and the Results check see the same
            ' model. No current model gives False.
            Dim l_Current As OptModelInMemory = m_OptimizerModel.CurrentOptModel
            Return l_Current IsNot Nothing AndAlso l_Current.Results.CompletedOptimization
        End Get
    End Property
End Class
