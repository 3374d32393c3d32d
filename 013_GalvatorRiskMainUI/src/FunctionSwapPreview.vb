' Value type for one cell's formula-swap row. The constructor fixes the worksheet, cell and four
' formula strings as read-only, while Other, Selection and IsLocked stay writable. Surrounding
' single quotes are removed from the worksheet name as it comes in.
Imports Galvator.DT.Core
Imports Galvator.Risk.Main

Public Structure FunctionSwapPreview
  Public Sub New(ByVal p_Worksheet As String,
                 ByVal p_Cell As String,
                 p_BeforeSwap As String,
                 p_AfterSwap As String,
                 p_Current As String,
                 p_Recommended As String,
                 p_IsLocked As Boolean)
    ' Me.New() zero-initialises every field first, so Other starts as Nothing.
    Me.New()
    Worksheet = StringUtil.RemoveSurroundingSingleQuotes(p_Worksheet, False)
    Cell = p_Cell
    BeforeSwap = p_BeforeSwap
    AfterSwap = p_AfterSwap
    Current = p_Current
    Recommended = p_Recommended
    ' Every new row starts with Other selected, whatever Current and Recommended hold.
    Selection = Main.FunctionSwapPreviewFormula.Other
    IsLocked = p_IsLocked
  End Sub

  Public ReadOnly Worksheet As String
  Public ReadOnly Cell As String
  Public ReadOnly BeforeSwap As String
  Public ReadOnly AfterSwap As String
  Public ReadOnly Current As String
  Public ReadOnly Recommended As String
  ''' <summary>
  ''' As this is a structure, an item read from a collection is a copy, so setting Other, Selection
  ''' or IsLocked on it leaves the stored item unchanged.
  ''' </summary>
  Public Other As String
  Public Selection As Main.FunctionSwapPreviewFormula
  Public IsLocked As Boolean
End Structure
