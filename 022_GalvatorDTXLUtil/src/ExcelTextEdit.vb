' A user control that pairs a text box with a select button and exposes the text box's text, font,
' enabled state and tooltips as its own properties. The constructor builds the designer layout,
' creates an ExcelDisplayTextManager bound to this control with Excel ranges enabled, and sets an
' Excel icon on the button. Button clicks and text edits are raised again as this control's own
' events.
Imports Galvator.DT.CoreUI
Imports System.ComponentModel
Imports Galvator.DT.Core

''' ----------------------------------------------------------------------------------------
''' <summary>
''' Control to allow for the selection and editing of a string in Excel Range format
''' </summary>
''' ----------------------------------------------------------------------------------------
Public Class ExcelTextEdit

   Private m_TextEditingAllowed As Boolean = True
   Private m_Manager As ExcelDisplayTextManager


   Public Sub New()

      ' This call is required by the designer.
      InitializeComponent()
      ' This runs after InitializeComponent, so the inner text box and button already exist when
      ' the manager receives this control.
      m_Manager = New ExcelDisplayTextManager(Me)

      m_Manager.ExcelRangesSupported = True

      ' Add any initialization after the InitializeComponent() call.
      SVGImages.ApplySVGButtonImage(Me.DXButtonSelect.ImageOptions, SVGButtonImage.xlicon, 16)

   End Sub

   Public Function Manager() As ExcelDisplayTextManager
      ' Every call returns the one manager created in the constructor.
      Manager = m_Manager
   End Function


#Region "Properties"

   Public Property TextEditingAllowed() As Boolean
      Get
         TextEditingAllowed = m_TextEditingAllowed
      End Get
      Set(value As Boolean)
         m_TextEditingAllowed = value
         ' Only the text box is disabled, so the select button still works when typing is turned
         ' off.
         Me.DXTextMain.Enabled = value
      End Set
   End Property
   ''' <summary>
   ''' Text and Font read and write the inner text box directly.
   ''' </summary>
   Public Overrides Property Text As String
      Get
         Text = DXTextMain.Text
      End Get
      Set(value As String)
         DXTextMain.Text = value
      End Set
   End Property
   Public Overrides Property Font As Drawing.Font
      Get
         Font = DXTextMain.Font
      End Get
      Set(value As Drawing.Font)
         DXTextMain.Font = value
      End Set
   End Property

   Public ReadOnly Property TextEditWidth As Integer
      Get
         Return Me.DXTextMain.Width
      End Get
   End Property

   Public Property TextEditToolTip As String
      Get
         Return DXTextMain.ToolTip
      End Get
      Set(value As String)
         DXTextMain.ToolTip = value
      End Set
   End Property

   Public Property ButtonToolTip As String
      Get
         Return DXButtonSelect.ToolTip
      End Get
      Set(value As String)
         DXButtonSelect.ToolTip = value
      End Set
   End Property

#End Region


#Region "GUI Events"

   ''' <summary>
   ''' The handlers below pass Me as sender, so subscribers see this whole control rather than the
   ''' inner button or text box.
   ''' </summary>
   Public Event Click(sender As Object, e As System.EventArgs)
   Public Event TextChanged(sender As Object, e As System.EventArgs)

   Private Sub DXButtonSelect_Click(sender As Object, e As EventArgs) Handles DXButtonSelect.Click

      RaiseEvent Click(Me, e)

   End Sub

   Private Sub DXTextMain_TextChanged(sender As Object, e As EventArgs) Handles DXTextMain.TextChanged

      RaiseEvent TextChanged(Me, e)

   End Sub


#End Region


End Class
