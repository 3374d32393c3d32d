Option Compare Binary
Option Explicit On
Option Strict On

''' <summary>Used to obtain information about a single drawing within a curve.</summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class DrawingInfo
    ''' <summary>Create an instance of this object from its respective drawing.</summary>
    ''' <param name="p_SourceDrawing">A GraphDrawing object</param>
    Friend Sub New(ByVal p_SourceDrawing As GraphDrawing)
        ' Every field below is read from the drawing, so it fails here rather than partway
        ' through.
        If (p_SourceDrawing Is Nothing) Then
            Throw New ArgumentNullException("SourceDrawing")
        End If
        ' The values are captured once. Later reassigning the drawing's style or changing its
        ' data does not update this object.
        m_DrawingType = p_SourceDrawing.DrawingType
        m_DrawingStyle = p_SourceDrawing.DrawingStyle
        m_Data = p_SourceDrawing.GetExportableData()
        ' This is Nothing unless the drawing type overrides GetExportableDataLables.
        m_Labels = p_SourceDrawing.GetExportableDataLables()
    End Sub
#Region "Members"
    Private m_DrawingType As DrawingType
    Private m_DrawingStyle As DrawingStyle

    ''' <summary>
    ''' The first index is the drawing item and the second is the value within that item; the
    ''' column count depends on DrawingType.
    ''' </summary>
    Private m_Data As Double(,)
    Private m_Labels As String(,)
#End Region
#Region "Properties"
    ''' <summary>Returns the type of drawing this is</summary>
    ''' <value>A DrawingType enumerator</value>
    Public ReadOnly Property DrawingType() As DrawingType
        Get
            Return m_DrawingType
        End Get
    End Property

    ''' <summary>Returns the drawing style information</summary>
    ''' <value>A DrawingStyle object</value>
    Public ReadOnly Property DrawingStyle() As DrawingStyle
        Get
            Return m_DrawingStyle
        End Get
    End Property

    ''' <summary>Returns a 2 dimensional array of data. The number of rows corresponds to the number of items in the set and the number of columns depends on the drawing type.
    ''' </summary>
    ''' <value>Data is dimensioned by the number of drawing "items" on the first index and the number of values in the item on the second index.</value>
    ''' <seealso cref="DataLabels"></seealso>
    Public ReadOnly Property Data() As Double(,)
        Get
            ' The stored array itself is returned, so a caller writing into it changes what
            ' later callers read.
            Return m_Data
        End Get
    End Property

    ''' <summary>Returns a 2 dimensional array of labels. Like the "Data", the number of rows corresponds to the number of items in the set and the number of columns 
    ''' depends on the drawing type.
    ''' </summary>
    ''' <value>Data is dimensioned by the number of drawing "items" on the first index and the number of values in the item on the second index.</value>
    ''' <seealso cref="Data"></seealso>
    Public ReadOnly Property DataLabels() As String(,)
        Get
            Return m_Labels
        End Get
    End Property
#End Region

End Class
