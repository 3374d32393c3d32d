''' <summary>
''' Ties a modal form to its add-in context, so AddinContext.DisplayModalDialog can show it owned
''' by Excel. A form that closes with DialogResult.Retry is only closed for a moment: the
''' TemporaryClose event is raised (CallTemporaryCloseCallback) and the form is shown again.
''' Product controllers derive from this class to drive their own dialogs.
''' </summary>
Public Class AddinModalDialogController

  Private ReadOnly m_Context As AddinContext
  Private ReadOnly m_Form As Form

  Public Event TemporaryClose As EventHandler

  Public Sub New(p_Context As AddinContext, p_Form As Form)
    If p_Context Is Nothing Then Throw New ArgumentNullException("p_Context")
    If p_Form Is Nothing Then Throw New ArgumentNullException("p_Form")
    m_Context = p_Context
    m_Form = p_Form
  End Sub

  ''' <summary>Controllers pass their view through its interface; the view is the dialog form.</summary>
  Public Sub New(p_Context As AddinContext, p_View As Object)
    Me.New(p_Context, DirectCast(p_View, Form))
  End Sub

  Public ReadOnly Property Context As AddinContext
    Get
      Return m_Context
    End Get
  End Property

  Public ReadOnly Property Form As Form
    Get
      Return m_Form
    End Get
  End Property

  ''' <summary>
  ''' Called by the dialog loop while the form is hidden after a Retry result.
  ''' </summary>
  Public Sub CallTemporaryCloseCallback()
    OnTemporaryClose()
  End Sub

  Protected Overridable Sub OnTemporaryClose()
    RaiseEvent TemporaryClose(Me, EventArgs.Empty)
    Dim PendingAction As Action = m_TemporaryCloseAction
    m_TemporaryCloseAction = Nothing
    If PendingAction IsNot Nothing Then PendingAction()
  End Sub

  Private m_TemporaryCloseAction As Action

  ''' <summary>
  ''' Hides the dialog (result Retry), runs p_Action while it is hidden, and lets the dialog loop show it again.
  ''' </summary>
  Protected Sub CloseTemporarily(p_Action As Action)
    m_TemporaryCloseAction = p_Action
    m_Form.DialogResult = DialogResult.Retry
  End Sub

  ''' <summary>The localizer of the dialog form, when it is a GalvatorForm.</summary>
  Public ReadOnly Property Localizer As Galvator.DT.CoreUI.FormLocalizer
    Get
      Return DirectCast(m_Form, Galvator.DT.CoreUI.GalvatorForm).Localizer
    End Get
  End Property

End Class
