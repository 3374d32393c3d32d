' Abstract base for a graph's delimiter set, bound to its owning Graph, that fixes the lifecycle
' subclasses must supply: serialization, restoring defaults, calculation, two-stage layout,
' layered drawing, and options-dialog and context-menu entries. Initial layout may change the
' source rectangle by reference, and final layout then receives the plot-area rectangle. Disposal
' runs the subclass's managed cleanup and then its unmanaged cleanup, once, behind a flag that
' CheckDisposed also reads.
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.ComponentModel
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing.Dialog
Imports Galvator.DT.Core

''' <summary>
''' AutoDual makes COM generate a dual interface from this class's public members.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public MustInherit Class DelimiterCollection
  Implements IDisposable

  ' ********** Fields **********
  Private m_Disposed As Boolean
  Private m_Graph As Graph


  ' ********** Other Methods **********
  Public Sub Reserved()
    ' Reserved for future use.
  End Sub

  Friend Sub New(ByVal p_Graph As Graph)
    m_Graph = p_Graph
  End Sub


  ' ********** Disposal **********
  Friend Sub Dispose() Implements IDisposable.Dispose
    ' The flag turns repeated Dispose calls into no-ops, so the subclass cleanup hooks run at most
    ' once.
    If Not m_Disposed Then
      DisposeManagedResources()
      DisposeUnmanagedResources()
      m_Disposed = True
      ' Runs only after both cleanup hooks have finished, which tells the GC to skip finalization
      ' for this object.
      GC.SuppressFinalize(Me)
    End If
  End Sub

  Friend MustOverride Sub DisposeManagedResources()

  Friend MustOverride Sub DisposeUnmanagedResources()

  Friend Sub CheckDisposed()
    If m_Disposed Then
      ' The exception message carries the runtime subclass name rather than DelimiterCollection.
      Throw New ObjectDisposedException(Me.GetType.Name)
    End If
  End Sub


  ' ********** Serialization/Deserialization **********
  Friend MustOverride Sub Serialize(ByVal gw As GraphWriter)


  ' ********** Data State Methods **********
  Friend MustOverride Sub RestoreDefaults()
  Public MustOverride Property Visible() As Boolean
  Friend MustOverride Sub Calculate(ByVal p_DelimiterBeingDragged As Boolean)
  Friend MustOverride Sub ResetLayoutState()


  ' ********** Drawing and Layout **********
  Friend MustOverride Function PerformInitialLayout(ByVal g As Graphics, ByRef p_SourceRect As Rectangle, ByVal p_ThumbnailMode As Boolean) As Boolean
  Friend MustOverride Sub PerformFinalLayout(ByVal g As Graphics, ByVal p_PlotAreaRect As Rectangle, ByVal p_ThumbnailMode As Boolean)

  Friend MustOverride Sub Draw_LayerOne(ByVal g As Graphics)
  ''' <summary>
  ''' Overridable with an empty body, so only subclasses that draw on a second layer need to
  ''' override it.
  ''' </summary>
  Friend Overridable Sub Draw_LayerTwo(ByVal g As Graphics)
    'Nothing to do in LayerTwo for base class.
  End Sub


  ' ********** Options Dialogs **********
  Friend MustOverride Sub ConstructOptionsDialog(ByVal theDialog As OptionsDialog)


  ' ********** Context Menu **********
  Friend MustOverride Sub AddContextMenuItems(ByVal theMenu As ContextMenuItem)

  ' ********** Delimiters **********
  Public ReadOnly Property Graph() As Graph
    Get
      Return m_Graph
    End Get
  End Property

End Class
