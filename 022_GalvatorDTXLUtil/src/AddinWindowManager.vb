Imports Galvator.DT.CoreUI


''' <summary>
''' Provides generic <see cref="AddinModelessWindowController"/> tracking and 
''' window position memory</summary>
''' <remarks>
''' <para>Use of this class makes a number of features more available to Add-In
''' developers.</para> 
''' <para>It provides an object with which developers can track
''' instances of <see cref="AddinModelessWindowController"/>.</para>
''' <para>The constructor for <see cref="AddinModelessWindowController"/>
''' requires a manager if its p_UsesPositionMemory argument
''' is <c>True</c>.</para>
''' </remarks>
Public Class AddinWindowManager
    Implements IEnumerable(Of AddinModelessWindowController)

#Region " Control data "
    ''' <summary>
    ''' The list of modeless windows.
    ''' </summary>
    Private m_List As New List(Of AddinModelessWindowController)

    ''' <summary>
    ''' The position memory for modeless forms managed by this WindowManager.
    ''' </summary>
    Private m_PositionMemory As New Dictionary(Of String, FormPosition)
#End Region

#Region " Collection properties and methods "
    ''' <summary>
    ''' Provides an enumerator for the modeless window list.
    ''' </summary>
    Private Function GetEnumerator() As IEnumerator( _
        Of AddinModelessWindowController) _
        Implements IEnumerable(Of AddinModelessWindowController).GetEnumerator

        ' This enumerates the live list. Adding or removing a window (for example by closing
        ' one) during a For Each makes List throw InvalidOperationException.
        Return m_List.GetEnumerator
    End Function

    ''' <summary>
    ''' Provides an enumerator for the modeless window list.
    ''' </summary>
    Private Function GetGenericEnumerator() As IEnumerator _
        Implements IEnumerable.GetEnumerator

        ' Same live list and the same rule as the generic enumerator.
        Return m_List.GetEnumerator
    End Function

    ''' <summary>
    ''' Adds a modeless form to the modeless form list.
    ''' </summary>
    ''' <param name="p_Controller">The modeless form.</param>
    Public Sub Add(ByVal p_Controller As AddinModelessWindowController)
        ' Duplicates and Nothing are accepted without checks.
        m_List.Add(p_Controller)
    End Sub

    ''' <summary>
    ''' Removes a modeless form from the modeless form list.
    ''' </summary>
    ''' <param name="p_Controller">The modeless form.</param>
    ''' <remarks>
    ''' <para>Will do nothing if the current window is not in the window list.</para>
    ''' </remarks>
    Public Sub Remove(ByVal p_Controller As AddinModelessWindowController)
        ' List.Remove takes out only the first equal entry and returns False, ignored here,
        ' when there is none.
        m_List.Remove(p_Controller)
    End Sub

    ''' <summary>
    ''' The <see cref="AddinModelessWindowController"/>, for a given index.
    ''' </summary>
    ''' <param name="p_Index">The designated index in the window list.</param>
    ''' <returns>The <see cref="AddinModelessWindowController"/> object.</returns>
    ''' <remarks>
    ''' <para>Will throw an <see cref="ArgumentOutOfRangeException"/> if the
    ''' index is outside range.</para>
    ''' </remarks>
    Default Public ReadOnly Property Item(ByVal p_Index As Integer) _
        As AddinModelessWindowController

        Get
            ' Indexes follow the order in which windows were displayed.
            Return m_List(p_Index)
        End Get
    End Property
#End Region

#Region "Query Operation for Subclasses"
    ''' <summary>
    ''' Finds the first window of the given type, if it exists.
    ''' </summary>
    ''' <typeparam name="T">The type of window to look for.</typeparam>
    ''' <returns>The window, if an instance of type T exists.</returns>
    ''' <remarks>
    ''' <para>Will return <c>Nothing</c> if no such window exists.</para>
    ''' </remarks>
    Public Function FindWindowOfType(Of T As AddinModelessWindowController)() _
        As T

        ' Traverse the collection.
        For Each i As AddinModelessWindowController In m_List
            ' This is an exact type match, so instances of subclasses of T are not found. The
            ' first match in display order wins.
            If i.GetType Is GetType(T) Then
                Return CType(i, T)
            End If
        Next

        ' None left.
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds all instances of the given window type.
    ''' </summary>
    ''' <typeparam name="T">The <see cref="AddinModelessWindowController"/>
    ''' for which all instances should be returned.
    ''' </typeparam>
    ''' <returns>A List(T) containing all instances of T.</returns>
    Public Function FindAllWindowsOfType(Of T As AddinModelessWindowController)() _
        As IEnumerable(Of T)
        ' A new list is returned, so callers may close the windows it holds while iterating
        ' it.
        Dim answer As New List(Of T)

        ' Traverse the collection.
        ' No added benefits from FindAll here as p-code will mostly be similar.
        For Each i As AddinModelessWindowController In m_List
            If i.GetType Is GetType(T) Then
                answer.Add(CType(i, T))
            End If
        Next

        Return answer
    End Function
#End Region

#Region "Position Persistence"
    ''' <summary>
    ''' Stores and recalls position information on specific windows.
    ''' </summary>
    ''' <param name="p_Identifier">The identifier under which an
    ''' <see cref="AddinModelessWindowController"/> has its window
    ''' position stored.</param>
    ''' <returns>The <see cref="Galvator.DT.CoreUI.FormPosition"/> value.</returns>
    ''' <value>The <see cref="Galvator.DT.CoreUI.FormPosition"/> value.
    ''' </value>
    ''' <remarks>
    ''' <para>Note that when setting <c>p_Identifier</c> to the
    ''' <see cref="AddinModelessWindowController.Form"/>.GetType.ToString
    ''' of the AddinModelessWindowController, you will permit the window value
    ''' to be propagated across multiple instances of the
    ''' AddinModelessWindowController.</para>
    ''' <para>Will remove any value which it previously held and replace it with
    ''' the new value.</para>
    ''' <para>If the p_Identifer has no match, returns <c>Nothing</c>.</para>
    ''' </remarks>
    Public Property PositionMemory(ByVal p_Identifier As String) As FormPosition
        Get
            Dim answer As FormPosition = Nothing
            ' On a miss TryGetValue leaves answer as Nothing. A Nothing identifier makes the
            ' Dictionary throw ArgumentNullException. Keys are compared case-sensitively.
            m_PositionMemory.TryGetValue(p_Identifier, answer)
            Return answer
        End Get

        Set(value As FormPosition)
            ' Add throws on an existing key, so the old entry is removed first. Storing
            ' Nothing makes later reads return Nothing.
            m_PositionMemory.Remove(p_Identifier)
            m_PositionMemory.Add(p_Identifier, value)
        End Set
    End Property

    ''' <summary>
    ''' Clears the remembered position of all child windows.
    ''' </summary>
    ''' <remarks>
    ''' <para>When called, forces children to use the 
    ''' <see cref="AddinModelessWindowController.DefaultFormPosition"/>
    ''' property for their location and size upon their next
    ''' display (opening).</para>
    ''' </remarks>
    Public Sub ClearPositionMemory()
        ' Open windows are unaffected, and each one writes its position again when it closes.
        m_PositionMemory.Clear()
    End Sub
#End Region

#Region "Global Window Operations"
    ''' <summary>
    ''' Updates all <see cref="AddinModelessWindowController"/> objects.
    ''' </summary>
    Public Sub UpdateAll()
        ' Traverse the window collection and update each window.
        For Each i As AddinModelessWindowController In m_List
            ' UpdateWindow must not display or close windows here, because that changes m_List
            ' during this For Each.
            i.UpdateWindow()
        Next
    End Sub
#End Region

End Class
