' Maps integer enum values onto the rows of a non-editable combo box. m_EnumValues is kept in the
' same order as the display items, so a selected index converts to a value and back. Each
' configure method clears and refills both, using either localized strings from a product context
' or a caller's delegate. SelectedEnum then reads and writes the selection by value.
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis

<SuppressMessage("Microsoft.Naming", "CA1726:Remove the reference to 'Edit' in 'PalEnumCombo' and change the name to match the new name of the base class.")> _
<ToolboxItem(True)> _
Public Class PalEnumCombo
    Inherits DevExpress.XtraEditors.ComboBoxEdit

    Public Delegate Function DisplayTextDelegate(ByVal p_Value As Integer) As String

#Region " Public Interface "

  Public Sub New()
    InitializeComponent()

    Me.Properties.AutoComplete = False
    ' Blocks typing so only listed items can be chosen.
    CType(Me.Properties, DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit).TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
  End Sub

  Public Overloads Sub ConfigureLocalizedEnumItems(p_Context As WinFormsProductContext, ParamArray p_EnumValues() As Object)
    Dim length = p_EnumValues.Length
    ' For zero arguments this gives an empty array, so nothing can be selected.
    ReDim m_EnumValues(p_EnumValues.Length - 1)
    Me.Properties.Items.Clear()
    For i As Integer = 0 To length - 1
      Me.Properties.Items.Add(p_Context.EnumString(p_EnumValues(i), False, Nothing, Nothing, Nothing, Nothing, Nothing))
      m_EnumValues(i) = CInt(p_EnumValues(i))
    Next
  End Sub

  Public Overloads Sub ConfigureEnumItems(p_DisplayTextDelegate As DisplayTextDelegate, ParamArray p_EnumValues() As Integer)
    m_EnumValues = p_EnumValues

    Me.Properties.Items.Clear()
    For Each val As Integer In m_EnumValues
      Me.Properties.Items.Add(p_DisplayTextDelegate(val))
    Next
  End Sub

  Public Overloads Sub ConfigureEnumItems(p_DisplayTextDelegate As DisplayTextDelegate, p_EnumValues As IEnumerable(Of Integer))
    m_EnumValues = p_EnumValues.ToArray

    Me.Properties.Items.Clear()
    For Each val As Integer In m_EnumValues
      Me.Properties.Items.Add(p_DisplayTextDelegate(val))
    Next
  End Sub

  <System.ComponentModel.Browsable(False)> _
  Public Property SelectedEnum() As Integer
    Get
      ' Integer.MinValue signals no selection, whether the items are unconfigured or no row is
      ' selected.
      If m_EnumValues Is Nothing OrElse _
       (Me.SelectedIndex < 0 Or _
       Me.SelectedIndex > m_EnumValues.Length - 1) Then Return Integer.MinValue

      Return m_EnumValues(Me.SelectedIndex)
    End Get
    Set(ByVal value As Integer)
      Dim idx As Integer = -1
      ' IndexOf returns the first match for duplicate values and -1 for an unknown value, which
      ' clears the selection.
      If m_EnumValues IsNot Nothing Then idx = Array.IndexOf(m_EnumValues, value)

      Me.SelectedIndex = idx
    End Set
  End Property

#End Region
#Region " Private Member Data "
  Private m_EnumValues() As Integer
#End Region

End Class
