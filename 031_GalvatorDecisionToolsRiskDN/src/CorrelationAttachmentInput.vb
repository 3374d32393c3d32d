' Records which spreadsheet risk inputs are attached to a correlation definition and keeps their
' cell formulas in step with that record. Each CorrelationAttachmentInput identifies one input
' function by cell address, its index among the input functions in that cell's formula, and its
' slot in the correlation, and it belongs to a CorrelationAttachmentInstance. An instance is a
' named group whose name is written as the optional third argument of the property function.
' CorrelationAttachmentInstanceCollection holds the instances of one definition, runs checks
' across them (duplicate slots, an input attached twice, gaps, slots above a size) and passes
' formula writes and removals down to every attached input. Formulas are edited by parsing the
' cell's formula, cutting out the input's existing RiskCopula or RiskCorrmat functions and, when
' writing, inserting a newly built one.
Imports Galvator.DecisionTools.Core
Imports System.Text
Imports Microsoft.Office.Interop.Excel

Friend Class CorrelationAttachmentInput
    Implements ICloneable
    ''' <summary>
    ''' Address of the cell holding the input; it is resolved against a worksheet supplied by the
    ''' caller each time formulas are edited or ranges are tested.
    ''' </summary>
    Private m_CellLocation As String
    ''' <summary>
    ''' Zero-based index of this risk input function among those parsed from the cell formula, since
    ''' one cell can hold several.
    ''' </summary>
    Private m_InputIndex As Integer
    ''' <summary>
    ''' Slot of this input in the correlation; instances expect slots 1 to N without gaps, and the
    ''' value is written as the second argument of the property function.
    ''' </summary>
    Private m_CorrelationPosition As Integer
    Private m_ResolvedFunction As String
    ''' <summary>
    ''' Filled lazily by Name; Nothing means it has not been computed yet.
    ''' </summary>
    Private m_Name As String = Nothing
    ''' <summary>
    ''' Back-reference to the owning instance; Clone and MergeNewAttachments reassign it so that it
    ''' matches the list the input is stored in.
    ''' </summary>
    Private m_Instance As CorrelationAttachmentInstance


    Public Sub New(ByVal p_CellLocation As String, ByVal p_InputIndex As Integer, ByVal p_CorrelationPosition As Integer, ByVal p_ResolvedFunction As String, ByVal p_Instance As CorrelationAttachmentInstance)
        m_CellLocation = p_CellLocation
        m_InputIndex = p_InputIndex
        m_CorrelationPosition = p_CorrelationPosition
        m_ResolvedFunction = p_ResolvedFunction
        m_Instance = p_Instance
    End Sub

    ''' <summary>
    ''' Creates a new instance of the CorrelationAttachmentInput class for a particular spreadsheet input.
    ''' </summary>
    ''' <param name="p_ScanInfo">A <see cref="CorrelationScanConstructorInfo"></see> object
    ''' containing the correlation information for the spreadsheet input</param>
    ''' <param name="p_Instance">The correlation attachment instance the new 
    ''' CorrelationAttachmentInput object is attached to.</param>
    Public Sub New(ByVal p_ScanInfo As CorrelationScanConstructorInfo, ByVal p_Instance As CorrelationAttachmentInstance)
        ' The scan reader is consumed in a fixed order: cell string, input index, correlation
        ' position, resolved function. CorrelationAttachmentInstance reads several inputs back to
        ' back from the same reader, so changing this order would misalign every later read.
        m_CellLocation = p_ScanInfo.GetString()
        m_InputIndex = p_ScanInfo.GetInteger
        m_CorrelationPosition = p_ScanInfo.GetInteger
        m_ResolvedFunction = p_ScanInfo.GetResolvedFunction()
        m_Instance = p_Instance
    End Sub

    Public Function Clone(ByVal p_Instance As CorrelationAttachmentInstance) As CorrelationAttachmentInput
        ' MemberwiseClone copies every field, including a cached name; only the owner is replaced,
        ' so the copy can join another instance without changing the original.
        Dim l_RVal As CorrelationAttachmentInput = CType(MemberwiseClone(), CorrelationAttachmentInput)
        l_RVal.Instance = p_Instance
        Return l_RVal
    End Function

    Private Function Clone() As Object Implements System.ICloneable.Clone
        ' The interface form keeps the current owner.
        Return Clone(m_Instance)
    End Function

    Public ReadOnly Property CellLocation() As String
        Get
            Return m_CellLocation
        End Get
    End Property

    Public ReadOnly Property InputIndex() As Integer
        Get
            Return m_InputIndex
        End Get
    End Property

    Public ReadOnly Property CorrelationPosition() As Integer
        Get
            Return m_CorrelationPosition
        End Get
    End Property

    Public ReadOnly Property ResolvedFunction() As String
        Get
            Return m_ResolvedFunction
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            If m_Name Is Nothing Then
                ' Computed on first access from the cell address and input index, then cached.
                ' Clones made after this point carry the cached value.
                m_Name = Dtools.GetInputNameFromCellAddrAndIndex(m_CellLocation, m_InputIndex)
            End If
            Return m_Name
        End Get
    End Property

    Public Property Instance() As CorrelationAttachmentInstance
        Get
            Return m_Instance
        End Get
        Set(ByVal value As CorrelationAttachmentInstance)
            m_Instance = value
        End Set
    End Property

    ''' <summary>
    ''' Internal method called when Decisiontools correlation groups or instances are removed from
    ''' the worksheet. This removes the correlation property functions from the input's formula.
    ''' </summary>
    Public Sub RemoveCorrelationPropertyFunctionsFromSpreadsheetFormula(ByVal p_CorrelationDefinition As CorrelationDefinition)
        '               RiskCopula(<Arg(1)>, <CorrelationIndex>)
        'important note: any arg will be surrounded by quotes, so commas inside the 
        'arguments are OK, and should not be interpreted as the start of a new argument

        Dim l_Worksheet As Worksheet = CType(p_CorrelationDefinition.ExcelRange.Parent, Worksheet)
        Dim l_Workbook As Workbook = CType(l_Worksheet.Parent, Workbook)
        ' The stored address is resolved on the worksheet that holds the definition's range.
        Dim l_Cell As Range = ExcelUtil.RangeFromString(m_CellLocation, l_Worksheet)
        Dim l_Formula As String = l_Cell.Formula
        ' Parsing gives each risk input and its property functions as offsets into the formula
        ' text, which the loop below uses directly with Substring and Remove.
        Dim l_ParsedFormula As ParsedExcelFormula = New ParsedExcelFormula(l_Formula, False, Root.DtoolsHVars)

        ' If the cell now holds fewer input functions than the stored index needs, the attachment
        ' no longer matches the formula and an exception is thrown instead of editing some other
        ' function.
        If m_InputIndex > (l_ParsedFormula.RiskInputFunctions.Count - 1) Then
            Throw New InvalidOperationException("Could not find input function in cell " & m_CellLocation & ".")
        End If
        Dim l_RiskInput As ParsedRiskInput = l_ParsedFormula.RiskInputFunctions.Item(m_InputIndex)

        Dim l_PropertyFunctions As List(Of ParsedPropertyFunction) = l_RiskInput.PropertyFunctions
        Dim l_NumberOfFunctions As Integer = l_PropertyFunctions.Count
        ' Going from the last property function to the first means each Remove shifts only text
        ' after the functions still to be visited, so their parsed StartPosition values stay
        ' valid.
        For l_FormulaIndex As Integer = l_NumberOfFunctions - 1 To 0 Step -1
            Dim l_PropertyFunction As ParsedPropertyFunction = l_PropertyFunctions.Item(l_FormulaIndex)

            If (l_PropertyFunction.FunctionType = ParsedPropertyFunction.RiskPropertyFunctionType.RiskCopula) Or (l_PropertyFunction.FunctionType = ParsedPropertyFunction.RiskPropertyFunctionType.RiskCorrmat) Then
                ' The separator before the function is cut with it, so ", RiskCopula(...)"
                ' disappears whole. For example, a function at offset 16 preceded by ", " ends up
                ' starting at 14 with its length increased by 2. Spaces after the function are
                ' also taken, but a following comma is not.
                Dim l_Position As Integer = l_PropertyFunction.StartPosition
                Dim l_Length As Integer = l_PropertyFunction.Length

                'now find any spaces/commas preceding the start position
                Do While l_Formula.Substring(l_Position - 1, 1) = " " Or l_Formula.Substring(l_Position - 1, 1) = ","
                    l_Position -= 1
                    l_Length += 1
                Loop
                'now find any spaces following the end position
                Do While l_Formula.Substring(l_Position + l_Length, 1) = " "
                    l_Length += 1
                Loop

                'remove the excel formula from the formula
                l_Formula = l_Formula.Remove(l_Position, l_Length)

            End If
        Next

        ' Only this assignment changes the worksheet; all earlier edits were made to the local
        ' string.
        l_Cell.Formula = l_Formula
    End Sub


    ''' <param name="p_InstanceName">If the instance name is the null string, then the correlation pane data is specified 
    ''' in the Define/Edit Correlation dialog, and it should be written as 'RiskCopula(NAME, #)'. If it is not the null string,
    ''' then it should be written as 'RiskCopula(name, #, attached_instance_name). </param>
    Public Sub AddCorrelationPropertyFunctionToSpreadsheetFormula(ByVal p_CorrelationDefinition As CorrelationDefinition, _
                                                            ByVal p_InstanceName As String)
        '               RiskCopula(<Arg(1)>, <Arg(2)>
        'important note: any arg will be surrounded by quotes, so commas inside the 
        'arguments are OK, and should not be interpreted as the start of a new argument

        Dim l_Worksheet As Worksheet = CType(p_CorrelationDefinition.ExcelRange.Parent, Worksheet)
        Dim l_Workbook As Workbook = CType(l_Worksheet.Parent, Workbook)
        Dim l_Cell As Range = ExcelUtil.RangeFromString(m_CellLocation, l_Worksheet)
        Dim l_Formula As String = l_Cell.Formula
        Dim l_ParsedFormula As ParsedExcelFormula = New ParsedExcelFormula(l_Formula, False, Root.DtoolsHVars)

        ' Same guard as in removal: an index past the parsed inputs means the cell no longer
        ' matches this attachment.
        If m_InputIndex > (l_ParsedFormula.RiskInputFunctions.Count - 1) Then
            Throw New InvalidOperationException("Could not find input function in cell " & m_CellLocation & ".")
        End If
        Dim l_RiskInput As ParsedRiskInput = l_ParsedFormula.RiskInputFunctions.Item(m_InputIndex)

        Dim l_PropertyFunctions As List(Of ParsedPropertyFunction) = l_RiskInput.PropertyFunctions
        Dim l_NumberOfFunctions As Integer = l_PropertyFunctions.Count
        Dim l_InsertPosition As Integer = -1
        ' Any existing RiskCopula or RiskCorrmat on this input is cut out first, so writing
        ' replaces the input's correlation functions instead of adding another one.
        For l_FormulaIndex As Integer = l_NumberOfFunctions - 1 To 0 Step -1
            Dim l_PropertyFunction As ParsedPropertyFunction = l_PropertyFunctions.Item(l_FormulaIndex)

            If (l_PropertyFunction.FunctionType = ParsedPropertyFunction.RiskPropertyFunctionType.RiskCopula) Or (l_PropertyFunction.FunctionType = ParsedPropertyFunction.RiskPropertyFunctionType.RiskCorrmat) Then
                Dim l_Position As Integer = l_PropertyFunction.StartPosition
                Dim l_Length As Integer = l_PropertyFunction.Length

                'now find any spaces/commas preceding the start position
                Do While l_Formula.Substring(l_Position - 1, 1) = " " Or l_Formula.Substring(l_Position - 1, 1) = ","
                    l_Position -= 1
                    l_Length += 1
                Loop
                'now find any spaces following the end position
                Do While l_Formula.Substring(l_Position + l_Length, 1) = " "
                    l_Length += 1
                Loop

                'remove the excel formula from the formula
                l_Formula = l_Formula.Remove(l_Position, l_Length)
                ' Because the loop runs backwards, the last assignment holds the lowest removed
                ' offset, where the first removed function and its leading separator began, and
                ' the new function is inserted there.
                l_InsertPosition = l_Position
            End If
        Next

        ' If nothing was removed, the insert offset is that of the input function's last
        ' character, so the new text goes just before that character.
        If l_InsertPosition = -1 Then
            'there was no existing property function - insert the new one at the end of the worksheet function specifying the risk input
            l_InsertPosition = l_RiskInput.StartPosition + l_RiskInput.Length - 1
        End If

        Dim l_CorrelationRange As String = p_CorrelationDefinition.Name
        ' When the cell's workbook is not the definition's workbook, the reference is prefixed
        ' with the definition workbook's name in quotes, giving a form like 'BookName'!Corr1 for a
        ' definition named Corr1.
        If l_Cell.Worksheet.Parent IsNot l_Workbook Then
            l_CorrelationRange = "'" & l_Workbook.Name & "'!" & l_CorrelationRange
        End If

        Dim l_NewCorrelationFunction As String = ""
        ' Copula definitions get RiskCopula and matrix definitions get RiskCorrmat. Any other
        ' method raises an EnumerationException before the cell is written.
        Select Case p_CorrelationDefinition.CorrelationMethod
            Case CorrelationMethod.Copula
                l_NewCorrelationFunction = "RiskCopula(<CorrelationNameRef>,<CorrelationIndex>,<InstanceName>)"
            Case CorrelationMethod.Matrix
                l_NewCorrelationFunction = "RiskCorrmat(<CorrelationNameRef>,<CorrelationIndex>,<InstanceName>)"
            Case Else
                Throw New EnumerationException("CorrelationMethod")
        End Select

        'insert the correlation name and position into the new property function
        l_NewCorrelationFunction = Replace(l_NewCorrelationFunction, "<CorrelationNameRef>", l_CorrelationRange)
        l_NewCorrelationFunction = Replace(l_NewCorrelationFunction, "<CorrelationIndex>", CStr(m_CorrelationPosition))
        If p_InstanceName = "" Then
            l_NewCorrelationFunction = Replace(l_NewCorrelationFunction, ",<InstanceName>", "")
        Else
            l_NewCorrelationFunction = Replace(l_NewCorrelationFunction, "<InstanceName>", p_InstanceName)
        End If

        ' A leading comma is needed because any separator before a removed function was cut out
        ' with it. At the end-of-input offset, the new function follows the input's last argument.
        l_Formula = l_Formula.Insert(l_InsertPosition, "," & l_NewCorrelationFunction)

        l_Cell.Formula = l_Formula
    End Sub

End Class


''' <summary>
''' A named group of attached inputs. Its name becomes the third argument of each property function
''' written for its inputs, and an empty name produces the two-argument form.
''' </summary>
Friend Class CorrelationAttachmentInstance
    Implements ICloneable


    Private m_Name As String
    ''' <summary>
    ''' Created here so that the name-only and scan constructors start with an empty list. The list
    ''' constructor assigns the caller's list itself, so that list is shared with the caller.
    ''' </summary>
    Private m_AttachedInputs As List(Of CorrelationAttachmentInput) = New List(Of CorrelationAttachmentInput)

    ''' <summary>
    ''' Creates a new CorrelationAttachmentInstance
    ''' </summary>
    ''' <param name="p_Name">Name of the instance</param>
    Public Sub New(ByVal p_Name As String)
        m_Name = p_Name
    End Sub

    ''' <summary>
    ''' Creates a new CorrelationAttachmentInstance
    ''' </summary>
    ''' <param name="p_Name">Name of the instance</param>
    ''' <param name="p_Attachments">List of the attachments</param>
    Public Sub New(ByVal p_Name As String, ByVal p_Attachments As List(Of CorrelationAttachmentInput))
        m_Name = p_Name
        m_AttachedInputs = p_Attachments
    End Sub

    ''' <summary>
    ''' Creates a new instance of the CorrelationAttachmentInstance class for a particular spreadsheet input.
    ''' </summary>
    ''' <param name="p_ScanInfo">A <see cref="CorrelationScanConstructorInfo"></see> object
    ''' containing the correlation information for the spreadsheet input</param>
    Public Sub New(ByVal p_ScanInfo As CorrelationScanConstructorInfo)
        ' Scan layout: instance name, number of inputs, then that many input records, each read by
        ' the input constructor from the same reader.
        m_Name = p_ScanInfo.GetString()
        Dim l_NumberOfInputs As Integer = p_ScanInfo.GetInteger
        Dim l_Attachment As CorrelationAttachmentInput
        For n_index As Integer = 0 To l_NumberOfInputs - 1
            l_Attachment = New CorrelationAttachmentInput(p_ScanInfo, Me)
            If Not l_Attachment Is Nothing Then
                m_AttachedInputs.Add(l_Attachment)
            End If
        Next
    End Sub

    Public Function Clone() As CorrelationAttachmentInstance
        Dim l_NewAttachments As List(Of CorrelationAttachmentInput) = New List(Of CorrelationAttachmentInput)
        ' MemberwiseClone alone would share the attachment list, so a new list of input clones
        ' owned by the new instance is built and swapped in. Edits to either copy then stay
        ' separate.
        Dim l_RVal As CorrelationAttachmentInstance = CType(MemberwiseClone(), CorrelationAttachmentInstance)
        For Each l_AttachedInput As CorrelationAttachmentInput In Me.m_AttachedInputs
            l_NewAttachments.Add(l_AttachedInput.Clone(l_RVal))
        Next
        l_RVal.m_AttachedInputs = l_NewAttachments

        Return l_RVal
    End Function

    Private Function Clone2() As Object Implements System.ICloneable.Clone
        Return Clone()
    End Function

    Public ReadOnly Property AttachedInputs() As List(Of CorrelationAttachmentInput)
        Get
            Return m_AttachedInputs
        End Get
    End Property

    ''' <summary>
    ''' Linear search that returns the first input holding the given slot, or Nothing. When slots
    ''' are duplicated, only the first in list order is found.
    ''' </summary>
    Default Public ReadOnly Property AttachedInputAtPosition(ByVal p_CorrelationPosition As Integer) As CorrelationAttachmentInput
        Get
            For Each l_AttachedInput As CorrelationAttachmentInput In Me.m_AttachedInputs
                If l_AttachedInput.CorrelationPosition = p_CorrelationPosition Then
                    Return l_AttachedInput
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Sub RemoveCorrelationPropertyFunctionsFromSpreadsheetFormulas(ByVal p_CorrelationDefinition As CorrelationDefinition)
        For Each l_AttachedInput As CorrelationAttachmentInput In Me.m_AttachedInputs
            l_AttachedInput.RemoveCorrelationPropertyFunctionsFromSpreadsheetFormula(p_CorrelationDefinition)
        Next
    End Sub

    Public Sub AddCorrelationPropertyFunctionToSpreadsheetFormulas(ByVal p_CorrelationDefinition As CorrelationDefinition)
        For Each l_AttachedInput As CorrelationAttachmentInput In Me.m_AttachedInputs
            ' Every input is written with this instance's name, so an empty name yields the
            ' two-argument function.
            l_AttachedInput.AddCorrelationPropertyFunctionToSpreadsheetFormula(p_CorrelationDefinition, m_Name)
        Next
    End Sub

    ''' <summary>
    ''' Each incoming input replaces the first existing input at the same slot, is appended to the
    ''' end of the list, and is reassigned to this instance, so a replaced slot moves to the end of
    ''' the list.
    ''' </summary>
    Public Sub MergeNewAttachments(ByVal p_NewAttachments As List(Of CorrelationAttachmentInput))

        For Each l_NewAttachment As CorrelationAttachmentInput In p_NewAttachments
            Dim l_OldAttachment As CorrelationAttachmentInput = Me.AttachedInputAtPosition(l_NewAttachment.CorrelationPosition)
            If l_OldAttachment IsNot Nothing Then
                Me.m_AttachedInputs.Remove(l_OldAttachment)
            End If
            Me.m_AttachedInputs.Add(l_NewAttachment)
            l_NewAttachment.Instance = Me
        Next
    End Sub

    ''' <summary>
    ''' Removes any attachments referring to the same position in the vector. If any are removed,
    ''' then the earlier assigned attachment is kept.
    ''' </summary>
    ''' <returns>if any attachments are deleted, returns true</returns>
    Public Function RemoveDuplicateAttachments() As Boolean


        Dim l_RVal As Boolean = False

        ' Sorting by slot puts equal slots side by side, so one backward pass can compare each
        ' entry with the one after it. Example: slots 1,2,2,3. At i=1, slot 2 equals the slot kept
        ' at i=2, so index 2 is removed, leaving 1,2,3, and True is returned.
        m_AttachedInputs.Sort( _
        Function(x As CorrelationAttachmentInput, y As CorrelationAttachmentInput) x.CorrelationPosition - y.CorrelationPosition)
        Dim l_LastPosition As Integer = Integer.MaxValue
        ' Walking backwards means RemoveAt(i + 1) only touches entries already visited.
        For i As Integer = m_AttachedInputs.Count - 1 To 0 Step -1
            Dim l_NextPosition As Integer = m_AttachedInputs(i).CorrelationPosition
            If l_NextPosition = l_LastPosition Then
                m_AttachedInputs.RemoveAt(i + 1)
                l_RVal = True
            Else
                l_LastPosition = l_NextPosition
            End If
        Next

        Return l_RVal

    End Function

    ''' <summary>
    ''' Each attached address is resolved on the worksheet of the given range before the overlap
    ''' test.
    ''' </summary>
    Public Function HasAttachmentInRange(ByVal p_Range As Microsoft.Office.Interop.Excel.Range) As Boolean
        Dim l_Worksheet As Worksheet = p_Range.Worksheet
        For Each l_AttachedInput As CorrelationAttachmentInput In Me.m_AttachedInputs
            If ExcelUtil.RangesOverlap(ExcelUtil.RangeFromString(l_AttachedInput.CellLocation, l_Worksheet), p_Range) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Sorts the list in place as a side effect. After sorting, entry n must hold slot n+1, and the
    ''' first mismatch is reported: slots 1,2,4 give p_Position 3. If the slots have no gap but are
    ''' fewer than p_Dimensionality, Count+1 is reported: slots 1,2 with dimensionality 3 give 3.
    ''' Otherwise p_Position is 0 and False is returned.
    ''' </summary>
    Public Function HasMissingAttachment(ByVal p_Dimensionality As Integer, ByRef p_Position As Integer) As Boolean

        Me.m_AttachedInputs.Sort( _
            Function(x As CorrelationAttachmentInput, y As CorrelationAttachmentInput) x.CorrelationPosition - y.CorrelationPosition)
        'check if there is a gap in the positions of the attachments
        For n As Integer = 0 To Me.m_AttachedInputs.Count - 1
            If Me.m_AttachedInputs(n).CorrelationPosition <> n + 1 Then
                p_Position = n + 1
                Return True
            End If
        Next
        'check if there are no attachments at a position equal to the dimensionality
        If p_Dimensionality > Me.m_AttachedInputs.Count Then
            p_Position = Me.m_AttachedInputs.Count + 1
            Return True
        End If

        p_Position = 0
        Return False
    End Function

    Public Overrides Function ToString() As String
        Return Me.DisplayName
    End Function

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty or Nothing name shows the localized default label. A name starting with a double
    ''' quote is shown without its surrounding quotes. Any other name is shown with a leading "=",
    ''' so A1 becomes =A1.
    ''' </summary>
    Public ReadOnly Property DisplayName() As String
        Get
            If m_Name = "" Then
                Return General.GetResourceString("CopulaAttachmentInstance_DefaultInstance")
            ElseIf m_Name.StartsWith("""") Then
                Return StringUtil.RemoveSurroundingQuotes(m_Name)
            Else
                Return "=" & m_Name
            End If
        End Get
    End Property

End Class

''' <summary>
''' Holds the instances of one correlation definition and applies checks and formula writes across
''' all of them; items are stored untyped in the CollectionBase inner list.
''' </summary>
Friend Class CorrelationAttachmentInstanceCollection
    Inherits CollectionBase
    Implements ICloneable


    ''' <summary>
    ''' Creates a new CorrelationAttachmentInstanceCollection
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each instance is deep-cloned, so the new collection shares no instances, attachment lists or
    ''' inputs with this one.
    ''' </summary>
    Public Function Clone() As CorrelationAttachmentInstanceCollection
        Dim l_RVal As CorrelationAttachmentInstanceCollection = New CorrelationAttachmentInstanceCollection
        For Each l_DefineCopulaAttachment As CorrelationAttachmentInstance In Me.InnerList
            l_RVal.Add(CType(l_DefineCopulaAttachment.Clone(), CorrelationAttachmentInstance))
        Next
        Return l_RVal
    End Function

    Private Function Clone2() As Object Implements System.ICloneable.Clone
        Return Clone()
    End Function

    Default Public ReadOnly Property Item(ByVal p_Index As Integer) As CorrelationAttachmentInstance
        Get
            Return CType(InnerList.Item(p_Index), CorrelationAttachmentInstance)
        End Get
    End Property

    Public Sub Add(ByVal p_Instance As CorrelationAttachmentInstance)
        InnerList.Add(p_Instance)
    End Sub

    Public Sub Sort()
    End Sub

    ''' <summary>
    ''' Names are compared with the = operator, so Nothing and an empty name match each other.
    ''' </summary>
    Public ReadOnly Property HasItem(ByVal p_Name As String) As Boolean
        Get
            For Each l_Instance As CorrelationAttachmentInstance In InnerList
                If l_Instance.Name = p_Name Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property
    Public ReadOnly Property IndexOf(ByVal p_Item As CorrelationAttachmentInstance) As Integer
        Get
            Return InnerList.IndexOf(p_Item)
        End Get
    End Property

    Public ReadOnly Property TotalNumberOfAttachedInputs() As Integer
        Get
            Dim l_RVal As Integer = 0
            For Each l_CopulaAttachmentInstance As CorrelationAttachmentInstance In InnerList
                l_RVal += l_CopulaAttachmentInstance.AttachedInputs.Count
            Next
            Return l_RVal
        End Get
    End Property

    ''' <summary>
    ''' Every instance is deduplicated, because the loop does not stop at the first instance that
    ''' removed something. True means at least one instance removed an entry.
    ''' </summary>
    Public Function RemoveDuplicateAttachments() As Boolean
        Dim l_RVal As Boolean = False
        For Each l_Instance As CorrelationAttachmentInstance In InnerList
            If l_Instance.RemoveDuplicateAttachments() Then
                l_RVal = True
            End If
        Next
        Return l_RVal
    End Function

    Public Function HasSameInputAttachedTwice() As CorrelationAttachmentInput
        Dim l_Inputs As List(Of CorrelationAttachmentInput) = New List(Of CorrelationAttachmentInput)
        For Each l_Instance As CorrelationAttachmentInstance In InnerList
            For Each l_AttachedInput As CorrelationAttachmentInput In l_Instance.AttachedInputs
                l_Inputs.Add(l_AttachedInput)
            Next
        Next
        ' All inputs of all instances are pooled and sorted by cell address, then input index,
        ' then slot, so attachments of the same input function end up adjacent. Example: cell A1
        ' index 0 at slot 1 in one instance and at slot 3 in another returns the slot 3 entry.
        ' Nothing is returned if every input function appears once.
        l_Inputs.Sort( _
        Function(x As CorrelationAttachmentInput, y As CorrelationAttachmentInput)
            Dim l_RVal As Integer = StrComp(x.CellLocation, y.CellLocation)
            If l_RVal <> 0 Then
                Return l_RVal
            Else
                l_RVal = x.InputIndex - y.InputIndex
                If l_RVal <> 0 Then
                    Return l_RVal
                Else
                    Return x.CorrelationPosition - y.CorrelationPosition
                End If
            End If
        End Function)
        For n As Integer = 1 To l_Inputs.Count - 1
            If StrComp(l_Inputs(n).CellLocation, l_Inputs(n - 1).CellLocation) = 0 AndAlso l_Inputs(n).InputIndex = l_Inputs(n - 1).InputIndex Then
                Return l_Inputs(n)
            End If
        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' True as soon as any input in any instance has a slot above p_Position.
    ''' </summary>
    Public Function HasAttachmentAtBiggerThanSpecifiedPosition(ByVal p_Position As Integer) As Boolean
        For Each l_Instance As CorrelationAttachmentInstance In InnerList
            For Each l_AttachedInput As CorrelationAttachmentInput In l_Instance.AttachedInputs
                If l_AttachedInput.CorrelationPosition > p_Position Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    Public Function RemoveAttachmentsAtBiggerThanSpecifiedPosition(ByVal p_Position As Integer) As Boolean
        Dim l_RVal As Boolean = False
        For Each l_Instance As CorrelationAttachmentInstance In InnerList
            ' Walking backwards keeps each removal from shifting entries not yet visited.
            For n As Integer = l_Instance.AttachedInputs.Count - 1 To 0 Step -1
                Dim l_AttachedInput As CorrelationAttachmentInput = l_Instance.AttachedInputs(n)
                If l_AttachedInput.CorrelationPosition > p_Position Then
                    l_Instance.AttachedInputs.Remove(l_AttachedInput)
                    l_RVal = True
                End If
            Next
        Next
        Return l_RVal
    End Function

    ''' <summary>
    ''' Strips RiskCopula and RiskCorrmat functions from the formula of every attached input in
    ''' every instance.
    ''' </summary>
    Public Sub RemoveAttachmentsFromSpreadsheetFormulas(ByVal p_Definition As CorrelationDefinition)
        For Each l_Instance As CorrelationAttachmentInstance In Me.InnerList
            l_Instance.RemoveCorrelationPropertyFunctionsFromSpreadsheetFormulas(p_Definition)
        Next
    End Sub

    ''' <summary>
    ''' Each input's write first cuts any existing correlation function from its cell, so calling
    ''' this again after a change replaces the functions rather than duplicating them.
    ''' </summary>
    Public Sub WriteAttachmentsToSpreadsheetFormulas(ByVal p_Definition As CorrelationDefinition)
        For Each l_Instance As CorrelationAttachmentInstance In Me.InnerList
            l_Instance.AddCorrelationPropertyFunctionToSpreadsheetFormulas(p_Definition)
        Next
    End Sub

    Public Function HasAttachmentInRange(ByVal p_Range As Microsoft.Office.Interop.Excel.Range) As Boolean
        ' Enumerating the collection itself walks its inner list; the search stops at the first
        ' instance with an overlapping input.
        For Each l_Instance As CorrelationAttachmentInstance In Me
            If l_Instance.HasAttachmentInRange(p_Range) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns at the first instance with a gap or too few slots, setting p_Instance to that
    ''' instance and p_Position to the missing slot. p_Instance is left unchanged when False is
    ''' returned, and every instance checked has its list sorted.
    ''' </summary>
    Public Function HasMissingAttachment(ByVal p_Dimensionality As Integer, ByRef p_Instance As CorrelationAttachmentInstance, ByRef p_Position As Integer) As Boolean

        For Each l_CorrelationAttachmentInstance As CorrelationAttachmentInstance In Me
            If l_CorrelationAttachmentInstance.HasMissingAttachment(p_Dimensionality, p_Position) Then
                p_Instance = l_CorrelationAttachmentInstance
                Return True
            End If
        Next

        p_Position = 0
        Return False
    End Function

End Class
