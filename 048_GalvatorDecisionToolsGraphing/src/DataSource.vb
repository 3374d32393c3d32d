''' <summary>
''' The base class from which DataSource classes are derived
''' </summary>
Public MustInherit Class DataSource
    Implements IDisposable

#Region "Lifetime Management"

    ''' <summary>
    ''' Creates an instance of the data source
    ''' </summary>
    Protected Sub New()
        ' Base constructors run first, so every derived data source passes this check before
        ' its own constructor body runs.
        GraphLibrary.CheckInitialization()
    End Sub

    ''' <summary>
    ''' Releases the resources used by this data source
    ''' </summary>
    ''' <remarks>
    ''' Calls DisposeManagedResources, DisposeUnmanagedResources and SuppressFinalize.
    ''' </remarks>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' A second Dispose returns here without running the cleanup hooks again.
        If Me.m_Disposed = True Then Return
        Me.DisposeManagedResources()
        Me.DisposeUnmanagedResources()
        ' Set only after both hooks return, so if a hook throws, a later Dispose runs both
        ' hooks again.
        Me.m_Disposed = True
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Throws an exception if this object has been disposed
    ''' </summary>
    Protected Friend Sub CheckDisposed()
        ' Derived members call this to refuse use after Dispose; the message carries the
        ' derived type's name.
        If Me.m_Disposed Then Throw New ObjectDisposedException(Me.GetType.Name)
    End Sub

    ''' <summary>
    ''' Called when dispose is being called by external code
    ''' </summary>
    ''' <remarks>
    ''' Override this to perform explicit cleanup at dispose time
    ''' on objects allocated by this DataSource. If you keep a
    ''' reference to an external object such as a Graph in your
    ''' derived class then release it here.
    ''' </remarks>
    Protected Overridable Sub DisposeManagedResources()
    End Sub

    ''' <summary>
    ''' Called from Dispose
    ''' </summary>
    ''' <remarks>
    ''' Override this when your derived class holds objects that
    ''' control unmanaged resources. Release your unmanaged objects
    ''' here.
    ''' </remarks>
    Protected Overridable Sub DisposeUnmanagedResources()
    End Sub

    ' Tracks whether Dispose() has ever been called
    Private m_Disposed As Boolean

#End Region

#Region "Abstract Methods for Data Sources"

    ''' <summary>
    ''' Sources that don't override this return Nothing, so callers must handle a missing
    ''' statistic.
    ''' </summary>
    Friend Overridable Function GetStatistic(ByVal p_StatisticDefinition As Statistic) As Statistic
        Return Nothing
    End Function

    ' Throws ArgumentException if the DataSet is not compatible with these DataSeries
    Friend MustOverride Sub CheckValidity(ByVal p_Graph As Graph)

    Friend MustOverride Function IsValid() As Boolean
    Friend MustOverride Function ErrorText(ByVal p_Graph As Graph) As String

    Friend Overridable ReadOnly Property RangeScaleX() As Double
        Get
            ' Default of 1 for every source that doesn't override it.
            Return 1
        End Get
    End Property

#End Region
End Class
