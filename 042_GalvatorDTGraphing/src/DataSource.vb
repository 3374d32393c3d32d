Option Strict On


Imports Galvator.DT.Graphing.Layout

''' <include file='kbdocs.xml' path='kbdocs/kb[@id="graphing_datasource"]/*' />
Public MustInherit Class DataSource
    Implements IDisposable

#Region "IDisposable Implementation"
    Private m_Disposed As Boolean

    '' Implements IDispose.Dispose
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose can be called more than once; later calls do nothing. The flag is set only
        ' after both hooks return, so if a hook throws, the object stays undisposed and a
        ' later Dispose runs both hooks again.
        If Not m_Disposed Then
            DisposeManagedResources()
            DisposeUnmanagedResources()
            m_Disposed = True

            GC.SuppressFinalize(Me)
        End If
    End Sub

    ' Protects this Class's Property Values from being accessed after it's been disposed
    Protected Friend Sub CheckDisposed()
        ' Derived members call this first so that any use after Dispose throws
        ' ObjectDisposedException, named with the runtime type.
        If m_Disposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If
    End Sub

    '<summary>
    ' Override this in derived classes to dispose of any managed resources you might have
    '</summary>
    Protected Overridable Sub DisposeManagedResources()
    End Sub

    '<summary>
    ' Override this in derived classes to dispose of any unmanaged resources you might have
    '</summary>
    Protected Overridable Sub DisposeUnmanagedResources()
    End Sub
#End Region

    Public Sub Reserved()
    End Sub

    Protected Sub New()
        ' Every derived data source passes through this check when it is constructed.
        GraphLibrary.CheckInitialization()
    End Sub

    Friend MustOverride Sub CheckValidity(ByVal p_Graph As Graph)

    Friend MustOverride Function IsValid() As Boolean

    Friend MustOverride Function ErrorText(ByVal p_Graph As Graph) As String

    ' The scale of the x axis relative to the scale of the y axis (1 = 1:1, 3 = 3:1)
    Friend MustOverride ReadOnly Property RangeScaleX() As Double

    ''' <summary>
    ''' Returns Nothing unless a derived source overrides it to supply the statistic.
    ''' </summary>
    Friend Overridable Function GetStatistic(ByVal p_StatisticDefinition As Galvator.DT.Graphing.Statistic) As Galvator.DT.Graphing.Statistic
        Return Nothing
    End Function

End Class
