Namespace Layout
''' <summary>
''' An object containing data about a text change on a <see cref="Label"/>.
''' </summary>
Public Class TextChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' NewText is fixed at construction. Handlers can cancel the change but cannot alter the text.
    ''' </summary>
    Private m_NewText As String
    Private m_ChangeCanceled As Boolean

    Public Sub New(ByVal p_NewText As String)
        m_NewText = p_NewText
        m_ChangeCanceled = False
    End Sub

    ''' <summary>
    ''' Gets the new text value for the <see cref="Label"/>.
    ''' </summary>
    ''' <value>A string indicating the new value.</value>
    Public ReadOnly Property NewText() As String
        Get
            Return m_NewText
        End Get
    End Property

    ''' <summary>
    ''' Gets whether the change in the label text has been canceled.
    ''' </summary>
    ''' <value>True or False.</value>
    ''' <seealso cref="Cancel"/>
    Public ReadOnly Property ChangeCanceled() As Boolean
        Get
            Return m_ChangeCanceled
        End Get
    End Property

    ''' <summary>
    ''' Cancels the change in the label text.
    ''' </summary>
    Public Sub Cancel()
        ' One-way. Nothing resets ChangeCanceled, so a cancel by one handler is still seen by
        ' later handlers.
        m_ChangeCanceled = True
    End Sub
End Class
End Namespace
