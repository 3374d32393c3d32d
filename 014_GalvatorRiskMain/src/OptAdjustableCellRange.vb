' Describes one range of cells the optimizer may change: its bounds, integer and discrete-step
' settings, enabled flag, and whether each bound is inclusive. The abstract base holds the owning
' model and the zero-based group and range positions, and two implementations build on it. The
' in-memory one keeps every setting in its own fields and adds dialog display strings, which
' SetDisplayText fills from the settings and ReadDisplayText parses back. The workbook one keeps
' no settings itself. Each of its properties calls the workbook model with the group and range
' positions plus one, and its setters check that ranges belong to the model workbook before
' storing them.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

Public MustInherit Class OptAdjustableCellRange

    ''' <summary>
    ''' A reference to the OptModel that owns this range.
    ''' </summary>
    Protected m_Model As OptModel
    ''' <summary>
    ''' Zero-based position of the owning group among the model's groups; the workbook subclass uses
    ''' it to address stored settings.
    ''' </summary>
    Protected m_AdjGroupCollectionIndex As Integer
    ''' <summary>
    ''' Zero-based position of this range within its group, exposed as CollectionIndex.
    ''' </summary>
    Protected m_AdjRangeCollectionIndex As Integer

    ''' <summary>
    ''' The model-space (range must be entirely contained on one sheet) range of cells being adjusted.
    ''' </summary>
    Public MustOverride Property AdjustableCells As Microsoft.Office.Interop.Excel.Range

    ''' <summary>
    ''' Gets or sets the maximum value for the optimizer to assume.
    ''' </summary>
    ''' <remarks>Double.NaN in an In-Memory model means use the MaxRange instead.</remarks>
    Public MustOverride Property MaxValue As Double

    ''' <summary>
    ''' Gets or sets the maximum range of cells for the optimizer to find a value for.
    ''' </summary>
    Public MustOverride Property MaxRange As Microsoft.Office.Interop.Excel.Range

    ''' <summary>
    ''' Gets or sets the minimum value for the optimizer to assume.
    ''' </summary>
    ''' <remarks>Double.NaN in an In-Memory model means use the MinRange instead.</remarks>
    Public MustOverride Property MinValue As Double

    ''' <summary>
    ''' Gets or sets the minimum range of cells for the optimizer to find a value for.
    ''' </summary>
    Public MustOverride Property MinRange As Microsoft.Office.Interop.Excel.Range

    ''' <summary>
    ''' When True, Optquest and RISK only generate integers. 
    ''' </summary>
    Public MustOverride Property IsInteger As Boolean

    ''' <summary>
    ''' When DiscreteStepSize is nonzero, Risk generates only values between MinValue and MaxValue that are multiples of DiscreteStepSize without remainder. 0 means the range is continuous. 
    ''' </summary>
    Public MustOverride Property DiscreteStepSize As Double

    ''' <summary>
    ''' If True, is adjusted by the optimizer. If False, is treated as a constant value at its default value.
    ''' </summary>
    Public MustOverride Property Enabled As Boolean

    ''' <summary>
    ''' If True, the optimizer will only consider values greater than MinValue (as opposed to values that equal MinValue).
    ''' </summary>
    Public MustOverride Property ExcludeMinValue As Boolean

    ''' <summary>
    ''' If True, the optimizer will only consider values less than MaxValue (as opposed to values that equal MaxValue).
    ''' </summary>
    Public MustOverride Property ExcludeMaxValue As Boolean

    ''' <summary>
    ''' Protected and empty: each subclass assigns the model and both indexes in its own
    ''' constructor.
    ''' </summary>
    Protected Sub New()
    End Sub

    Protected ReadOnly Property Model As OptModel
        Get
            Return m_Model
        End Get
    End Property

    Public ReadOnly Property CollectionIndex As Integer
        Get
            Return m_AdjRangeCollectionIndex
        End Get
    End Property

    ''' <summary>
    ''' Has to be called whenever this range's list position changes, because the workbook subclass
    ''' addresses storage by these indexes and a stale one points at a different slot.
    ''' </summary>
    Friend Sub UpdateCollectionIndex(NewIndex As Integer)
        m_AdjRangeCollectionIndex = NewIndex
    End Sub

    ''' <summary>
    ''' Counterpart for when the owning group's position changes, since the group index is also part
    ''' of every storage address.
    ''' </summary>
    Friend Sub UpdateGroupCollectionIndex(NewIndex As Integer)
        m_AdjGroupCollectionIndex = NewIndex
    End Sub

End Class

Partial Public Class OptAdjustableCellRangeInMemory : Inherits OptAdjustableCellRange
    ''' <summary>
    ''' Typed copy of the base m_Model; the constructor sets both from the same argument.
    ''' </summary>
    Private m_ModelInMemory As OptModelInMemory
    Private m_AdjustableRange As Microsoft.Office.Interop.Excel.Range
    ''' <summary>
    ''' MaxValue starts as NaN while MinValue starts at 0; per the base remarks, NaN in this class
    ''' means MaxRange is used instead.
    ''' </summary>
    Private m_MaxValue As Double = Double.NaN
    Private m_MaxRange As Microsoft.Office.Interop.Excel.Range
    Private m_MinValue As Double
    Private m_MinRange As Microsoft.Office.Interop.Excel.Range
    Private m_IsInteger As Boolean
    ''' <summary>
    ''' 0 means continuous. These in-memory setters store any value without checks, while the
    ''' workbook class validates step size and ranges.
    ''' </summary>
    Private m_DiscreteStepSize As Double = 0
    ''' <summary>
    ''' A new range starts enabled, with both bounds inclusive.
    ''' </summary>
    Private m_Enabled As Boolean = True
    Private m_ExcludeMinValue As Boolean = False
    Private m_ExcludeMaxValue As Boolean = False

    ''' <summary>
    ''' Display strings stay empty until SetDisplayText or the dialog fills them.
    ''' </summary>
    Private m_DisplayTextMin As String = ""
    Private m_DisplayTextRange As String = ""
    Private m_DisplayTextMax As String = ""

    ''' <summary>
    ''' Every argument is optional; without them the range has no model and both indexes are -1.
    ''' </summary>
    Public Sub New(Optional p_Model As OptModelInMemory = Nothing, Optional p_AdjGroupCollectionIndex As Integer = -1, Optional p_AdjRangeCollectionIndex As Integer = -1)
        m_Model = p_Model
        m_ModelInMemory = p_Model
        m_AdjGroupCollectionIndex = p_AdjGroupCollectionIndex
        m_AdjRangeCollectionIndex = p_AdjRangeCollectionIndex
    End Sub


    Public Overrides Property AdjustableCells As Microsoft.Office.Interop.Excel.Range
        Get
            Return m_AdjustableRange
        End Get
        Set(value As Microsoft.Office.Interop.Excel.Range)
            m_AdjustableRange = value
        End Set
    End Property

    Public Overrides Property MaxValue As Double
        Get
            Return m_MaxValue
        End Get
        Set(value As Double)
            m_MaxValue = value
        End Set
    End Property

    Public Overrides Property MaxRange As Microsoft.Office.Interop.Excel.Range
        Get
            Return m_MaxRange
        End Get
        Set(value As Microsoft.Office.Interop.Excel.Range)
            m_MaxRange = value
        End Set
    End Property

    Public Overrides Property MinValue As Double
        Get
            Return m_MinValue
        End Get
        Set(value As Double)
            m_MinValue = value
        End Set
    End Property

    Public Overrides Property MinRange As Microsoft.Office.Interop.Excel.Range
        Get
            Return m_MinRange
        End Get
        Set(value As Microsoft.Office.Interop.Excel.Range)
            m_MinRange = value
        End Set
    End Property

    Public Overrides Property IsInteger As Boolean
        Get
            Return m_IsInteger
        End Get
        Set(value As Boolean)
            m_IsInteger = value
        End Set
    End Property

    Public Overrides Property DiscreteStepSize As Double
        Get
            Return m_DiscreteStepSize
        End Get
        Set(value As Double)
            m_DiscreteStepSize = value
        End Set
    End Property

    Public Overrides Property Enabled As Boolean
        Get
            Return m_Enabled
        End Get
        Set(value As Boolean)
            m_Enabled = value
        End Set
    End Property

    Public Overrides Property ExcludeMinValue As Boolean
        Get
            Return m_ExcludeMinValue
        End Get
        Set(value As Boolean)
            m_ExcludeMinValue = value
        End Set
    End Property
    Public Overrides Property ExcludeMaxValue As Boolean
        Get
            Return m_ExcludeMaxValue
        End Get
        Set(value As Boolean)
            m_ExcludeMaxValue = value
        End Set
    End Property

    ''' <summary>
    ''' The discrete display text being used by the dialog for these minimum cells.
    ''' </summary>
    Public Property DisplayTextMin() As String
        Get
            Return m_DisplayTextMin
        End Get
        Set(value As String)
            m_DisplayTextMin = value
        End Set
    End Property

    ''' <summary>
    ''' The discrete display text being used by the dialog for these maximum cells.
    ''' </summary>
    Public Property DisplayTextMax() As String
        Get
            Return m_DisplayTextMax
        End Get
        Set(value As String)
            m_DisplayTextMax = value
        End Set
    End Property

    ''' <summary>
    ''' The discrete display text being used by the dialog for these adjustable cells.
    ''' </summary>
    Public Property DisplayTextRange() As String
        Get
            Return m_DisplayTextRange
        End Get
        Set(value As String)
            m_DisplayTextRange = value
        End Set
    End Property

    ''' <summary>
    ''' Each bound is shown as its range's dialog address when a range is set; otherwise its number
    ''' is formatted by that bound's manager. The adjustable cells are always shown as an address.
    ''' The range manager argument is not consulted.
    ''' </summary>
    Public Sub SetDisplayText(p_ACGMinManager As ExcelDisplayTextManager, p_ACGRangeManager As ExcelDisplayTextManager, p_ACGMaxManager As ExcelDisplayTextManager)
        'RangeOrValue Min
        DisplayTextMin = If(MinRange Is Nothing,
            p_ACGMinManager.DoubleToDisplayText(MinValue),
            MinRange.ToDialogDisplayString_SupportExcelNames)

        DisplayTextRange = AdjustableCells.ToDialogDisplayString_SupportExcelNames

        'RangeOrValue Max
        DisplayTextMax = If(MaxRange Is Nothing,
            p_ACGMaxManager.DoubleToDisplayText(MaxValue),
            MaxRange.ToDialogDisplayString_SupportExcelNames)

    End Sub

    ''' <summary>
    ''' Reverses SetDisplayText. Each bound's text is first read as a range address, and only when
    ''' that yields Nothing is it parsed as a number by the bound's manager. A bound entered as a
    ''' range therefore leaves the previous numeric value untouched.
    ''' </summary>
    Public Sub ReadDisplayText(p_Context As AddinContext, p_ACGMinManager As ExcelDisplayTextManager, p_ACGRangeManager As ExcelDisplayTextManager, p_ACGMaxManager As ExcelDisplayTextManager)
        '<<1. Min>>
        MinRange = XLRange.FromDialogDisplayString(DisplayTextMin, p_Context.ExcelApplication)
        If MinRange Is Nothing Then
            MinValue = p_ACGMinManager.DisplayTextToDouble(DisplayTextMin)
        End If

        '<<2. Main Range>>
        AdjustableCells = XLRange.FromDialogDisplayString(DisplayTextRange, p_Context.ExcelApplication)

        '<<3. Max>>
        MaxRange = XLRange.FromDialogDisplayString(DisplayTextMax, p_Context.ExcelApplication)
        If MaxRange Is Nothing Then
            MaxValue = p_ACGMaxManager.DisplayTextToDouble(DisplayTextMax)
        End If
    End Sub


End Class

Partial Public Class OptAdjustableCellRangeInWorkbook : Inherits OptAdjustableCellRange
    ''' <summary>
    ''' Typed copy of m_Model; every property goes through its default indexed member called with
    ''' True.
    ''' </summary>
    Private m_ModelInWorkbook As OptModelInWorkbook

    Public Sub New(p_Model As OptModelInWorkbook, p_AdjGroupCollectionIndex As Integer, p_AdjRangeCollectionIndex As Integer)
        m_Model = p_Model
        m_ModelInWorkbook = p_Model
        m_AdjGroupCollectionIndex = p_AdjGroupCollectionIndex
        m_AdjRangeCollectionIndex = p_AdjRangeCollectionIndex
    End Sub

    Public Overrides Property AdjustableCells As Microsoft.Office.Interop.Excel.Range
        Get
            ' Model storage is one-based, so group 0, range 2 is read from slot (1, 3).
            Return Me.m_ModelInWorkbook(True).AdjustableRange_AdjustableCells(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1)
        End Get
        Set(value As Microsoft.Office.Interop.Excel.Range)
            ' Nothing is rejected before the workbook check, which would otherwise dereference it.
            If value Is Nothing Then Throw New ArgumentNullException("AdjustableCells null")
            ' Matches the owning workbook by name, ignoring case, so a range from another open
            ' workbook is rejected.
            If Not (String.Compare(XLRange.ParentWorkbook(value).Name, Me.m_ModelInWorkbook.ExcelWorkbook.Name, True) = 0) Then Throw New ArgumentException("AdjustableCells must be in model workbook.")
            Me.m_ModelInWorkbook(True).AdjustableRange_AdjustableCells(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property MaxValue As Double
        Get
            Return Me.m_ModelInWorkbook(True).AdjustableRange_MaxValue_Get(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1)
        End Get
        Set(value As Double)
            ' MaxValue and MaxRange both write through the same model setter, one passing a number
            ' and the other a range.
            Me.m_ModelInWorkbook(True).AdjustableRange_MaxValueOrRange_Set(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1, value)
        End Set
    End Property

    Public Overrides Property MaxRange As Microsoft.Office.Interop.Excel.Range
        Get
            Return Me.m_ModelInWorkbook(True).AdjustableRange_MaxRange_Get(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1)
        End Get
        Set(value As Microsoft.Office.Interop.Excel.Range)
            If value Is Nothing Then Throw New ArgumentNullException("MaxRange null")
            If Not (String.Compare(XLRange.ParentWorkbook(value).Name, Me.m_ModelInWorkbook.ExcelWorkbook.Name, True) = 0) Then Throw New ArgumentException("MaxRange must be in model workbook.")
            ' A bound range must be a single contiguous area; the AdjustableCells setter makes no
            ' such area check.
            If value.Areas.Count > 1 Then Throw New ArgumentException("Range must not be disjoint.")
            Me.m_ModelInWorkbook(True).AdjustableRange_MaxValueOrRange_Set(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1, value)
        End Set
    End Property

    Public Function MaxRangeGotDeleted() As Boolean
        ' Forwards to the model's check on the stored maximum range for this group and range slot.
        Return Me.m_ModelInWorkbook(True).AdjustableRange_MaxRange_GotDeleted(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1)
    End Function

    Public Overrides Property MinValue As Double
        Get
            Return Me.m_ModelInWorkbook(True).AdjustableRange_MinValue_Get(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1)
        End Get
        Set(value As Double)
            ' Uses the same shared value-or-range setter for the minimum as the maximum uses.
            Me.m_ModelInWorkbook(True).AdjustableRange_MinValueOrRange_Set(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1, value)
        End Set
    End Property

    Public Overrides Property MinRange As Microsoft.Office.Interop.Excel.Range
        Get
            Return Me.m_ModelInWorkbook(True).AdjustableRange_MinRange_Get(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1)
        End Get
        Set(value As Microsoft.Office.Interop.Excel.Range)
            ' Nothing throws here; a numeric bound is written through MinValue instead.
            If value Is Nothing Then Throw New ArgumentNullException("MinRange null")
            If Not (String.Compare(XLRange.ParentWorkbook(value).Name, Me.m_ModelInWorkbook.ExcelWorkbook.Name, True) = 0) Then Throw New ArgumentException("MaxRange must be in model workbook.")
            If value.Areas.Count > 1 Then Throw New ArgumentException("Range must not be disjoint.")
            Me.m_ModelInWorkbook(True).AdjustableRange_MinValueOrRange_Set(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1, value)
        End Set
    End Property

    Public Function MinRangeGotDeleted() As Boolean
        ' Forwards to the model's check on the stored minimum range for this group and range slot.
        Return Me.m_ModelInWorkbook(True).AdjustableRange_MinRange_GotDeleted(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1)
    End Function

    Public Overrides Property IsInteger As Boolean
        Get
            Return Me.m_ModelInWorkbook(True).AdjustableRange_IsInteger(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1)
        End Get
        Set(value As Boolean)
            Me.m_ModelInWorkbook(True).AdjustableRange_IsInteger(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property DiscreteStepSize As Double
        Get
            Return Me.m_ModelInWorkbook(True).AdjustableRange_DiscreteStepSize(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1)
        End Get
        Set(value As Double)
            ' 0 turns discrete stepping off; any other value below 0.0001, every negative
            ' included, throws. For example 0.00005 and -1 throw, while 0.25 is stored.
            If value <> 0 AndAlso value < 0.0001 Then Throw New PalException("Invalid discrete step size.")
            Me.m_ModelInWorkbook(True).AdjustableRange_DiscreteStepSize(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property Enabled As Boolean
        Get
            ' The model stores a disabled flag, so Enabled is its negation in both directions;
            ' setting Enabled to False writes IsDisabled True.
            Return Not Me.m_ModelInWorkbook(True).AdjustableRange_IsDisabled(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1)
        End Get
        Set(value As Boolean)
            Me.m_ModelInWorkbook(True).AdjustableRange_IsDisabled(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1) = Not value
        End Set
    End Property

    Public Overrides Property ExcludeMinValue As Boolean
        Get
            Return Me.m_ModelInWorkbook(True).AdjustableRange_ExcludeMinValue(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1)
        End Get
        Set(value As Boolean)
            ' Exclusion flags are stored as given, with no check against the bounds or against
            ' each other.
            Me.m_ModelInWorkbook(True).AdjustableRange_ExcludeMinValue(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1) = value
        End Set
    End Property

    Public Overrides Property ExcludeMaxValue As Boolean
        Get
            Return Me.m_ModelInWorkbook(True).AdjustableRange_ExcludeMaxValue(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1)
        End Get
        Set(value As Boolean)
            Me.m_ModelInWorkbook(True).AdjustableRange_ExcludeMaxValue(Me.m_AdjGroupCollectionIndex + 1, Me.m_AdjRangeCollectionIndex + 1) = value
        End Set
    End Property

End Class
