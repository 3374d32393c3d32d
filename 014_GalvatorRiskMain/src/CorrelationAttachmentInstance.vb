Option Strict On
Option Explicit On

Imports Galvator.DT.Core
Imports Galvator.DT.Simulation.Excel.ScanResults
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Native
Imports Galvator.DT.Reporting
Imports System.ComponentModel

''' <summary>
''' An instance of a correlations is applied to a set of inputs. Each input gets a position within 
''' the instance. For example, for one-factor ST correlation (a one-dimensional matrix), the 
''' position is the index of the input into the correlation matrix. 
''' Usually, the names of an attachment instance are used to group inputs in the UI. 
''' </summary>
''' <remarks>
''' The name is not used for the actual operations.
''' </remarks>
Partial Public Class CorrelationAttachmentInstance
    Implements ICloneable
    Private m_Context As RiskContext


    ''' <summary>
    ''' Name of the instance
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Name As String

    ''' <summary>
    ''' The members are the inputs being attached to this instance and that the correlation 
    ''' applies to. For example, if we are doing 2 factor ST correlations, then each element in 
    ''' this list must specify which common factor the input is sampled from.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_AttachedInputs As New List(Of CorrelationAttachmentInput)

    ''' <summary>
    ''' server for reading strings from resource file
    ''' </summary>
    ''' <remarks></remarks>
    Private m_StrServer As StringServer


    Public Sub New(ByVal p_Context As RiskContext, Optional ByVal p_Name As String = "")
        ' p_Context is used right away, so it must not be Nothing.
        m_StrServer = New StringServer(Galvator.DT.Core.LocalizedStringCategory.Correlation, "Correlation_CorrelationAttachmentInstance", p_Context.Language)
        Me.m_Context = p_Context
        m_Name = p_Name
    End Sub

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Attachments As List(Of CorrelationAttachmentInput), Optional ByVal p_Name As String = "")
        Me.New(p_Context, p_Name)
        ' The caller's list becomes the internal list itself, not a copy. Changes made through
        ' either reference affect both.
        m_AttachedInputs = p_Attachments
        For Each attachment As CorrelationAttachmentInput In p_Attachments
            ' Ownership follows the list: every input is repointed to this instance, replacing
            ' any earlier owner.
            attachment.Instance = Me
        Next
    End Sub

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_NativeItem As CorrelationInstance)
        Me.New(p_Context, "")
        m_Name = p_NativeItem.Id
        For i As Integer = 0 To p_NativeItem.Inputs.Length - 1
            Dim cai As New CorrelationAttachmentInput(Me, p_NativeItem.Inputs(i))
            If cai IsNot Nothing Then m_AttachedInputs.Add(cai)
        Next
    End Sub

    Public Function Clone() As CorrelationAttachmentInstance
        ' MemberwiseClone shares m_StrServer, m_Context and Parent with the original. Only the
        ' attached inputs are copied.
        Dim inst As CorrelationAttachmentInstance = DirectCast(Me.MemberwiseClone, CorrelationAttachmentInstance)
        Dim newAttachedInputs As New List(Of CorrelationAttachmentInput)
        For Each input As CorrelationAttachmentInput In m_AttachedInputs
            ' Each input is cloned with the copy as its owner, so the copies do not point back
            ' to this instance.
            newAttachedInputs.Add(input.Clone(inst))
        Next
        inst.m_AttachedInputs = newAttachedInputs

        Return inst
    End Function

    Private Function ICloneable_Clone() As [Object] Implements ICloneable.Clone
        Return Clone()
    End Function


    ''' <summary>
    ''' The attached inputs.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property AttachedInputs() As List(Of CorrelationAttachmentInput)
        Get
            Return m_AttachedInputs
        End Get
    End Property

    ''' <summary>
    ''' Finds and returns the attached input by correlation position. Returns 'Nothing' if not found.
    ''' </summary>
    ''' <param name="p_CorrelationPosition"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property AttachedInputAtPosition(ByVal p_CorrelationPosition As Integer) As CorrelationAttachmentInput
        Get
            For Each attachment As CorrelationAttachmentInput In m_AttachedInputs
                ' The search is linear and returns the first match only, so duplicates at one
                ' position stay hidden behind the first.
                If (attachment.CorrelationPosition = p_CorrelationPosition) Then
                    Return attachment
                End If
            Next
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Remove the correlation Property Functions from the SSA formulas of our attached inputs.
    ''' </summary>
    ''' <param name="p_CorrelationDefinition">The definition to which we belong</param>
    ''' <remarks></remarks>
    Public Sub RemoveCorrelationPropertyFunctionsFromSpreadsheetFormulas(ByVal p_CorrelationDefinition As CorrelationDefinition)
        For Each input As CorrelationAttachmentInput In m_AttachedInputs
            input.RemoveCorrelationPropertyFunctionsFromSpreadsheetFormula(m_Context, p_CorrelationDefinition)
        Next
    End Sub

    ''' <summary>
    ''' Add a correlation Property Function to the SSA formulas of our attached inputs.
    ''' </summary>
    ''' <param name="p_CorrelationDefinition">The definition to which we belong</param>
    ''' <remarks></remarks>
    Public Sub AddCorrelationPropertyFunctionToSpreadsheetFormulas(ByVal p_CorrelationDefinition As CorrelationDefinition)
        For Each input As CorrelationAttachmentInput In m_AttachedInputs
            ' The raw m_Name is written into the formula, not DisplayName. A quoted name
            ' therefore keeps its quotes here.
            input.AddCorrelationPropertyFunctionToSpreadsheetFormula(m_Context, p_CorrelationDefinition, m_Name)
        Next
    End Sub


    ''' <summary>
    ''' Merge a list of attachments into this instance. Existing attachments are replaced.
    ''' The parent is also set to this instance.
    ''' </summary>
    ''' <param name="p_NewAttachments"></param>
    ''' <remarks></remarks>
    Public Sub MergeNewAttachments(ByVal p_NewAttachments As List(Of CorrelationAttachmentInput))
        For Each attachment As CorrelationAttachmentInput In p_NewAttachments
            ' AttachedInputAtPosition returns only the first match, so at most one existing
            ' input per position is replaced. New inputs are appended, which leaves the list
            ' unsorted. If p_NewAttachments holds two inputs with the same position, the later
            ' one wins.
            Dim oldAttachment As CorrelationAttachmentInput = AttachedInputAtPosition(attachment.CorrelationPosition)
            If oldAttachment IsNot Nothing Then m_AttachedInputs.Remove(oldAttachment)
            m_AttachedInputs.Add(attachment)
            attachment.Instance = Me
        Next
    End Sub

    ''' <summary>
    ''' Remove duplicate attachments. Attachments are duplicates if their correlation position is the same.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveDuplicateAttachments() As Boolean
        Dim bRemovedAnyDuplicates As Boolean = False

        ' Sorting by position puts equal positions next to each other, so the backward scan
        ' only has to compare each entry with the last position it kept. List(Of T).Sort is
        ' unstable, so which of two inputs sharing a position survives does not depend on
        ' their original order.
        m_AttachedInputs.Sort(Function(x, y) x.CorrelationPosition - y.CorrelationPosition)

        Dim prevCorrelationPosition As Integer = Integer.MaxValue
        ' The scan runs from the end so that RemoveAt(i) only shifts entries that were already
        ' visited. Example: sorted positions {1, 2, 2, 3} become {1, 2, 3}, and the method
        ' returns True.
        For i As Integer = m_AttachedInputs.Count - 1 To 0 Step -1
            Dim currentCorrelationPosition As Integer = m_AttachedInputs(i).CorrelationPosition
            If (currentCorrelationPosition = prevCorrelationPosition) Then
                m_AttachedInputs.RemoveAt(i)
                bRemovedAnyDuplicates = True
            Else
                prevCorrelationPosition = currentCorrelationPosition
            End If
        Next

        Return bRemovedAnyDuplicates
    End Function


    ''' <summary>
    ''' Returns 'True' if attachment instance has any input in passed range. Else returns 'False'
    ''' </summary>
    ''' <param name="p_Range"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasAttachmentInRange(ByVal p_Range As Microsoft.Office.Interop.Excel.Range) As Boolean
        Dim currentSheet As Microsoft.Office.Interop.Excel.Worksheet = p_Range.Worksheet
        For Each correlInput As CorrelationAttachmentInput In m_AttachedInputs
            ' Each stored location is parsed as a US-English address against the worksheet of
            ' p_Range before the overlap test.
            If XLRange.Overlap(XLRange.FromUSEnglishString(correlInput.ExcelRangeLocation, currentSheet), p_Range) Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Returns 'True' if instance has input missing in position within range [1 - p_Dimensionality]. Returns
    ''' the missing position in p_Position
    ''' </summary>
    ''' <param name="p_Dimensionality">Dimensionality of matrix</param>
    ''' <param name="p_Position">If function returns True, p_Position returns the missing position</param>
    ''' <returns>True if input is missing</returns>
    Public Function HasMissingAttachment(p_Dimensionality As Integer, ByRef p_Position As Integer) As Boolean
        ' First sort the attached inputs by position
        Me.m_AttachedInputs.Sort(Function(x, y) x.CorrelationPosition - y.CorrelationPosition)

        For i As Integer = 0 To Me.m_AttachedInputs.Count - 1
            ' Positions are 1-based and must be contiguous after sorting, so the entry at
            ' index i must hold position i + 1. Example: positions {1, 2, 4} report 3 as
            ' missing. Duplicates also show up here: {1, 1, 2} report 2 as missing.
            If (Me.m_AttachedInputs(i).CorrelationPosition <> (i + 1)) Then
                p_Position = i + 1
                Return True
            End If
        Next
        ' The list has no gaps but is shorter than the matrix. Example: {1, 2} with
        ' dimensionality 4 reports 3. An empty list with dimensionality greater than 0 reports
        ' 1. Positions above the dimensionality are not checked here, so {1, 2, 3, 4} with
        ' dimensionality 3 returns False.
        If (p_Dimensionality > m_AttachedInputs.Count) Then
            p_Position = m_AttachedInputs.Count + 1
            Return True
        End If
        p_Position = 0
        Return False
    End Function

    ''' <summary>
    ''' Does this instance contain time series inputs of different lengths?  True means yes, false means no.
    ''' Remember that this is all about instances.  If this returns true, then it means that time series inputs that
    ''' are attached to this instance have differing lengths -- not that some time series are population and others
    ''' are not.
    ''' Note that we don't expect this situation very often, but it could occur in the following uncommon (but very
    ''' real) example:  A user attaches some inputs to a correlation instance, say twenty of them.  Then he defines
    ''' three of them to be time series and gives each 100 data points.  Then he decides to do something else
    ''' to those three inputs, perhaps increasing the number of data points in a single member of the pool.
    ''' Then, the user comes back (perhaps days later) and decides that his matrix is too big for his needs, so
    ''' he rejiggers the instance assignments to make it smaller -- but he keeps the three time series inputs.  
    ''' </summary>
    ''' <returns>True, if the instance contains time series of differing lengths.</returns>
    ''' <remarks></remarks>
    Public Function HasTimeSeriesOfDifferentLengths() As Boolean
        Dim length As Integer
        For Each correlInput As CorrelationAttachmentInput In Me.AttachedInputs
            ' Every attached input's range is compared by cell count against the first one. A
            ' length of 0 means nothing has been read yet. With fewer than two inputs the
            ' result is always False.
            Dim myLength As Integer = correlInput.ExcelRangeFromRangeLocation(m_Context.ExcelApplication, True).Cells.Count
            If (length = 0) Then
                length = myLength
            ElseIf (length <> myLength) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Remove the attached input at the supplied position.
    ''' Also, decrement by one the positions of all later attached inputs in this instance.
    ''' </summary>
    ''' <param name="p_CorrelationPosition"></param>
    ''' <remarks></remarks>
    Public Sub RemovePosition(ByVal p_CorrelationPosition As Integer)
        Dim attachmentInputToRemove As CorrelationAttachmentInput = Nothing
        For Each attachedInput As CorrelationAttachmentInput In m_AttachedInputs
            If (attachedInput.CorrelationPosition = p_CorrelationPosition) Then
                attachmentInputToRemove = attachedInput
            End If
            ' Later positions shift down even when nothing sits at p_CorrelationPosition.
            ' Example: {1, 3} with position 2 becomes {1, 2}. The matched input keeps its own
            ' number because the test is strictly greater.
            If (attachedInput.CorrelationPosition > p_CorrelationPosition) Then
                attachedInput.CorrelationPosition -= 1
            End If
        Next

        ' Removal waits until the loop ends because removing from m_AttachedInputs inside the
        ' For Each would invalidate the enumerator. If several inputs share the position, only
        ' the last one found is removed.
        If attachmentInputToRemove IsNot Nothing Then
            Me.m_AttachedInputs.Remove(attachmentInputToRemove)
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return DisplayName
    End Function

    ''' <summary>
    ''' Name of the instance. For example, it can be used to uniquely identify this instance among the set of 
    ''' instances of that correlation.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property


    ''' <summary>
    ''' Name of the instance in case it is needs to be displayed in a human usable way. 
    ''' If the name is empty, return the localized name of the default instance.
    ''' If the name starts with a quote, the surrounding quotes are removed.
    ''' Otherwise the name is used as is.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property DisplayName() As String
        Get
            ' Check if instance is the default
            If m_Name = "" Then Return m_StrServer.ResourceString("DefaultInstance", Nothing, Nothing, Nothing)

            ' If the name starts with '"', then the name is an expression
            ' and the surrounding quotes are removed
            If m_Name.StartsWith("""") Then Return StringUtil.RemoveSurroundingQuotes(m_Name, False)

            ' Return name as is
            Return m_Name
        End Get
    End Property

    ''' <summary>
    ''' Returns True if 'p_ModelInput' has this instance attached to it. Returns False Otherwise
    ''' </summary>
    Public Function ContainsModelInput(p_ModelInput As ModelInput) As Boolean

        ' The Parent chain is read before p_ModelInput is checked. This instance must
        ' therefore belong to a collection whose Parent is set, even when the argument is
        ' Nothing.
        Dim cd = Parent.Parent
        Dim definitionMethod = cd.CorrelationMethod
        Dim instanceName = Name

        If p_ModelInput Is Nothing OrElse p_ModelInput.CorrelationName Is Nothing _
                OrElse Not p_ModelInput.CorrelationMethod = definitionMethod _
                OrElse Not p_ModelInput.CorrelationInstance = instanceName Then
            Return False
        End If

        ' Method and instance name alone are not enough: the input's correlation range must
        ' also be equivalent to the definition's range.
        Dim definitionRange = cd.ExcelRange
        Dim inputRange As Microsoft.Office.Interop.Excel.Range = p_ModelInput.GetCorrelationRange()
        Return XLRange.Equivalent(definitionRange, inputRange)
    End Function

    Public Property Parent As CorrelationAttachmentInstanceCollection

    Public ReadOnly Property Context As RiskContext
        Get
            Return m_Context
        End Get
    End Property
End Class

''' <summary>
''' Collection of CorrelationAttachmentInstances.
''' </summary>
''' <remarks></remarks>
Public Class CorrelationAttachmentInstanceCollection
    Inherits CollectionBase
    Implements ICloneable

    Public Function Clone() As CorrelationAttachmentInstanceCollection
        Dim ret As New CorrelationAttachmentInstanceCollection
        Dim item As CorrelationAttachmentInstance
        For Each item In Me.InnerList
            ' Add sets each cloned instance's Parent to the new collection. The new
            ' collection's own Parent is not set by this method.
            ret.Add(item.Clone())
        Next
        Return ret
    End Function

    Private Function ICloneable_Clone() As [Object] Implements ICloneable.Clone
        Return Clone()
    End Function

    Default Public ReadOnly Property Item(ByVal p_Index As Integer) As CorrelationAttachmentInstance
        Get
            Return (DirectCast(Me.InnerList.Item(p_Index), CorrelationAttachmentInstance))
        End Get
    End Property


    ''' <summary>
    ''' Adds another CorrelationAttachmentInstance to the collection
    ''' </summary>
    ''' <param name="p_Instance">a CorrelationAttachmentInstance</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal p_Instance As CorrelationAttachmentInstance)
        Me.InnerList.Add(p_Instance)
        ' Parent is overwritten, so an instance added to two collections points to the last
        ' one.
        p_Instance.Parent = Me
    End Sub

    Public Sub Sort()
        ' The order is: empty (default) names first, then names compared as text when neither
        ' is numeric, otherwise numeric comparison.
        Me.InnerList.Sort(New CorrelationAttachmentInstanceCollection.CorrelationAttachmentInstanceComparer)
    End Sub

    Private Class CorrelationAttachmentInstanceComparer
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
                Implements System.Collections.IComparer.Compare
            Dim nameX As String = (CType(x, CorrelationAttachmentInstance)).Name
            Dim nameY As String = (CType(y, CorrelationAttachmentInstance)).Name

            ' Verify if name is numeric
            Dim isNumericX As Boolean = IsNumeric(nameX)
            ' IsNumeric and CDbl follow the current culture, so whether a name such as "1,5"
            ' counts as a number depends on regional settings.
            Dim isNumericY As Boolean = IsNumeric(nameY)

            ' If both names are empty then equal
            If nameX.Length = 0 AndAlso nameY.Length = 0 Then Return 0

            ' X is empty
            If nameX.Length = 0 Then Return -1

            ' Y is empty
            If nameY.Length = 0 Then Return 1

            ' Neither X nor Y is a number
            If Not isNumericX And Not isNumericY Then
                ' If x is default instance and y is not default instance
                If nameX = "" AndAlso nameY.Length <> 0 Then Return -1

                ' If x is not default instance and y is default instance
                If nameX.Length <> 0 AndAlso nameY = "" Then Return 1

                ' Compare the strings otherwise
                Return StrComp(nameX, nameY)
            End If

            ' One of them is a number
            Dim xValue As Double = If(isNumericX, CDbl(nameX), Double.NaN)
            ' A non-numeric name becomes NaN. Its order against numeric names is decided by
            ' DoubleUtil.CompareDoubles.
            Dim yValue As Double = If(isNumericY, CDbl(nameY), Double.NaN)
            Return DoubleUtil.CompareDoubles(xValue, yValue, True)
        End Function

    End Class

    ''' <summary>
    ''' Read only property that is used to check if an instance with the specified name exists in the collection
    ''' </summary>
    ''' <value>The name of the instance</value>
    ''' <returns>True if an instance with the specified name exists in the collection, false otherwise</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property HasItem(ByVal p_Name As String) As Boolean
        Get
            ' The lookup uses Name with an invariant, case-insensitive comparison, so "a" and
            ' "A" count as the same instance.
            Return InnerList.Cast(Of CorrelationAttachmentInstance)().Select(Function(x) x.Name).Contains(p_Name, StringComparer.Create(Globalization.CultureInfo.InvariantCulture, True))
        End Get
    End Property

    ReadOnly Property IndexOf(p_Item As CorrelationAttachmentInstance) As Integer
        Get
            Return InnerList.IndexOf(p_Item)
        End Get
    End Property

    Public Property Parent() As CorrelationDefinition

    ''' <summary>
    ''' Returns the total number of attached inputs.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property TotalNumberOfAttachedInputs() As Integer
        Get
            Dim total As Integer = 0
            Dim instance As CorrelationAttachmentInstance
            For Each instance In Me.InnerList
                total += instance.AttachedInputs.Count
            Next
            Return total
        End Get
    End Property

    Public Function ThereAreInputsInFormatUnsupportedByCopulaDialog _
            (ByRef p_ErrorMessage As String, Optional p_DialogCorrelationMethod As CorrelationMethod = CorrelationMethod.None) As Boolean
        p_ErrorMessage = Nothing
        For Each instance As CorrelationAttachmentInstance In Me.InnerList
            For Each attachedInput As CorrelationAttachmentInput In instance.AttachedInputs
                ' The CorrelationModeIndex bit is masked off first, so a percentile-based
                ' position is rejected whether or not that flag is set. The position check
                ' comes before the instance-name check for the same input.
                If (attachedInput.TokenTypeOfPositionParameter And (Not RiskProgramTokenType.CorrelationModeIndex)) = RiskProgramTokenType.CorrelationPercentileBased Then
                    Dim rangeLocationString As String = attachedInput.DisplayableRangeLocationFromRangeLocation(instance.Context.ExcelApplication, True)
                    ' Only the three listed methods set a message. For any other method value
                    ' the function still returns True, with p_ErrorMessage left as Nothing.
                    Select Case p_DialogCorrelationMethod
                        Case CorrelationMethod.None
                            p_ErrorMessage = instance.Context.ResourceString(LocalizedStringCategory.Correlation, _
                                        "Correlation_CorrelationAttachmentInstanceCollection_FormatNotSupportedInCorrelationPosition", _
                                        rangeLocationString)
                        Case CorrelationMethod.Matrix
                            p_ErrorMessage = instance.Context.ResourceString(LocalizedStringCategory.Correlation, _
                                        "Correlation_CorrelationAttachmentInstanceCollection_FormatNotSupportedByMatrixInCorrelationPosition", _
                                        rangeLocationString)
                        Case CorrelationMethod.Copula
                            p_ErrorMessage = instance.Context.ResourceString(LocalizedStringCategory.Correlation, _
                                        "Correlation_CorrelationAttachmentInstanceCollection_FormatNotSupportedByCopulaInCorrelationPosition", _
                                        rangeLocationString)
                    End Select
                    Return True
                ElseIf (attachedInput.TokenTypeOfInstanceParameter And RiskProgramTokenType.CorrelationInstanceName) = 0 Then
                    Dim rangeLocationString As String = attachedInput.DisplayableRangeLocationFromRangeLocation(instance.Context.ExcelApplication, True)
                    Select Case p_DialogCorrelationMethod
                        Case CorrelationMethod.None
                            p_ErrorMessage = instance.Context.ResourceString(LocalizedStringCategory.Correlation, _
                                        "Correlation_CorrelationAttachmentInstanceCollection_FormatNotSupportedInCorrelationInstance", _
                                        rangeLocationString)
                        Case CorrelationMethod.Matrix
                            p_ErrorMessage = instance.Context.ResourceString(LocalizedStringCategory.Correlation, _
                                        "Correlation_CorrelationAttachmentInstanceCollection_FormatNotSupportedByMatrixInCorrelationInstance", _
                                        rangeLocationString)
                        Case CorrelationMethod.Copula
                            p_ErrorMessage = instance.Context.ResourceString(LocalizedStringCategory.Correlation, _
                                        "Correlation_CorrelationAttachmentInstanceCollection_FormatNotSupportedByCopulaInCorrelationInstance", _
                                        rangeLocationString)
                    End Select
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    Public Function ThisCollectionHasInputsOnSheetsProtectedFromChangesViaCode(p_ExcelApplication As Microsoft.Office.Interop.Excel.Application) As Boolean
        For Each instance As CorrelationAttachmentInstance In Me.InnerList
            For Each input As CorrelationAttachmentInput In instance.AttachedInputs
                ' The scan stops at the first input whose sheet is protected.
                If input.CheckIfParentSheetProtected(p_ExcelApplication, True) Then Return True
            Next input
        Next instance
        Return False
    End Function

    ''' <summary>
    ''' Loops over all instances in the collection and returns one input. Used to get a sample input if all
    ''' inputs are attached to the same definition.
    ''' </summary>
    ''' <returns>A sample Attached Input</returns>
    ''' <remarks>IT IS ASSUMED THAT THE COLLECTION CONTAINS AT LEAST ONE INSTANCE WITH AT LEAST ONE INPUT</remarks>
    Friend Function GetOneAttachedInput() As CorrelationAttachmentInput
        For Each attachmentInstance As CorrelationAttachmentInstance In Me.InnerList
            ' Empty instances are skipped. If every instance is empty, the result is Nothing.
            If attachmentInstance.AttachedInputs.Count > 0 Then Return attachmentInstance.AttachedInputs(0)
        Next
        Return Nothing
    End Function

    Public Function RemoveDuplicateAttachments() As Boolean
        Dim bRemovedAnyDuplicates As Boolean = False

        For Each correlationAttachmentInstance As CorrelationAttachmentInstance In Me.InnerList
            If correlationAttachmentInstance.RemoveDuplicateAttachments() Then
                bRemovedAnyDuplicates = True
            End If
        Next

        Return bRemovedAnyDuplicates
    End Function

    Public Function GetInstanceNames() As List(Of String)
        Dim nameList As New List(Of String)()
        For Each attachmentInstance As CorrelationAttachmentInstance In Me.InnerList
            ' These are display names: an empty Name becomes the localized default text and
            ' quoted names lose their quotes. They do not always match Name, so they cannot be
            ' passed back to HasItem unchanged.
            nameList.Add(attachmentInstance.DisplayName)
        Next
        Return nameList
    End Function


    ''' <summary>
    ''' Retunrs the first input found with the same Excel location and InputCell index. This is done to
    ''' find if an input is attached to a correlaiton definition twice (Excel ranges don't uniquely define
    ''' a single simulation output input (an input per distirbution property like StdDev and mean)
    ''' </summary>
    ''' <returns>CorrelationAttachmentInput with the same Excel location  and InputCell index</returns>
    ''' <remarks></remarks>
    Public Function HasSameInputAttachedTwice() As CorrelationAttachmentInput
        ' first aggregate all inputs
        Dim oInputs As New List(Of CorrelationAttachmentInput)()

        ' From every instance aggregate all the attached inputs
        For Each cai As CorrelationAttachmentInstance In Me.InnerList
            For Each cii As CorrelationAttachmentInput In cai.AttachedInputs
                oInputs.Add(cii)
            Next
        Next

        ' now sort the list by first location, then cell input index then correlation index
        oInputs.Sort(Function(x, y) If(StrComp(x.ExcelRangeLocation, y.ExcelRangeLocation) <> 0, _
                                       StrComp(x.ExcelRangeLocation, y.ExcelRangeLocation),
                                       If(x.CellInputIndex <> y.CellInputIndex, _
                                          x.CellInputIndex - y.CellInputIndex, _
                                          x.CorrelationPosition - y.CorrelationPosition)))

        ' then loop betweein 1:count-1 and if the current input has the same index and cell input index
        ' then return a match
        For index As Integer = 1 To oInputs.Count - 1
            ' Locations are matched with a binary StrComp, so addresses that differ only in
            ' letter case are not treated as the same input. Example: two entries at the same
            ' location with cell index 0, at positions 2 and 5, return the entry at position
            ' 5.
            If StrComp(oInputs(index).ExcelRangeLocation, oInputs(index - 1).ExcelRangeLocation) = 0 _
                    AndAlso oInputs(index).CellInputIndex = oInputs(index - 1).CellInputIndex Then Return oInputs(index)
        Next index

        ' no match was found so return Nothing
        Return Nothing
    End Function

    ''' <summary>
    ''' Determines if attachments found at a higher position than a supplied position (above the current dimensionality)
    ''' </summary>
    ''' <param name="p_Position"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasAttachmentAtBiggerThanSpecifiedPosition(ByVal p_Position As Integer) As Boolean
        For Each instance As CorrelationAttachmentInstance In Me.InnerList
            For Each input As CorrelationAttachmentInput In instance.AttachedInputs
                If input.CorrelationPosition > p_Position Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Removes attachments from definitions inputs that are at a higher position than provided position
    ''' </summary>
    ''' <param name="p_Position"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveAttachmentsAtBiggerThanSpecifiedPosition(ByVal p_Position As Integer) As Boolean
        Dim bRemovedAnyAttachments As Boolean = False
        For Each instance As CorrelationAttachmentInstance In Me.InnerList
            ' The loop runs backward so that removing an entry does not skip the one after it.
            ' Only the lists change; spreadsheet formulas are not touched.
            For i As Integer = instance.AttachedInputs.Count - 1 To 0 Step -1
                Dim attachment As CorrelationAttachmentInput = instance.AttachedInputs(i)
                If attachment.CorrelationPosition > p_Position Then
                    instance.AttachedInputs.Remove(attachment)
                    bRemovedAnyAttachments = True
                End If
            Next
        Next
        Return bRemovedAnyAttachments
    End Function


    ''' <summary>
    ''' Remove the correlation property functions from the SSA formulas of the attachments in this collection.
    ''' The operation is done for all instances in the collection.
    ''' </summary>
    ''' <param name="p_Definition">The definition to which we belong.</param>
    Public Sub RemoveAttachmentsFromSpreadsheetFormulas(p_Definition As CorrelationDefinition)
        For Each instance As CorrelationAttachmentInstance In Me.InnerList
            instance.RemoveCorrelationPropertyFunctionsFromSpreadsheetFormulas(p_Definition)
        Next
    End Sub

    ''' <summary>
    ''' Write the attachments in this collection as correlation property functions to the SSA formulas of the definition input.
    ''' </summary>
    ''' <param name="p_Definition">The definition to which we belong.</param>
    Public Sub WriteAttachmentsToSpreadsheetFormulas(p_Definition As CorrelationDefinition)
        For Each instance As CorrelationAttachmentInstance In Me.InnerList
            instance.AddCorrelationPropertyFunctionToSpreadsheetFormulas(p_Definition)
        Next
    End Sub

    ''' <summary>
    ''' Returns True if 'p_Range' has an attachment from this collection
    ''' p_InstanceIndex is returned as the position of the instance that has an attachment in p_Range
    ''' </summary>
    ''' <param name="p_Range"></param>
    ''' <param name="p_InstanceIndex">If the range contains any instance attachments, this variable is set to the index of the instance else it is set to -1</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasAttachmentInRange(ByVal p_Range As Microsoft.Office.Interop.Excel.Range, Optional ByRef p_InstanceIndex As Integer = 0) As Boolean
        ' p_InstanceIndex is -1 unless a match is found. It counts instances in enumeration
        ' order, starting at 0.
        p_InstanceIndex = -1
        Dim instanceIndex As Integer = 0
        For Each instance As CorrelationAttachmentInstance In Me
            If instance.HasAttachmentInRange(p_Range) Then
                p_InstanceIndex = instanceIndex
                Return True
            End If
            instanceIndex += 1
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns True if missing attachments are found in instances of this collection 
    ''' </summary>
    ''' <param name="p_Dimensionality"></param>
    ''' <param name="p_Instance">The instance with the missing input</param>
    ''' <param name="p_Position">The missing input position</param>
    ''' <returns>True if missing inputs are found</returns>
    Public Function HasMissingAttachment(p_Dimensionality As Integer, ByRef p_Instance As CorrelationAttachmentInstance, ByRef p_Position As Integer) As Boolean
        For Each instance As CorrelationAttachmentInstance In Me
            ' Every instance is checked against the same dimensionality, and each visited
            ' instance is re-sorted by position. On a False result p_Instance is left
            ' unchanged.
            If (instance.HasMissingAttachment(p_Dimensionality, p_Position)) Then
                p_Instance = instance
                Return True
            End If
        Next
        p_Position = 0
        Return False
    End Function


    Public Function HasTimeSeriesOfDifferentLengths() As Boolean
        For Each instance As CorrelationAttachmentInstance In Me
            If (instance.HasTimeSeriesOfDifferentLengths()) Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
