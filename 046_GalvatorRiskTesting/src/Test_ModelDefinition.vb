Imports Microsoft.Office.Interop.Excel
Imports Galvator.Risk.XDK

''' <summary>Tests for ModelDefinitions</summary>
Public Class Test_ModelDefinition
    Inherits TestSet

#Region "ModelDefinition Object Creation"

    ''' <summary>Tests when we instantiate the model definition object</summary>
    ''' <param name="p_TestHelper">A test helper object</param>
    Public Shared Sub Test_ModelDefinition_ObjectCreation(ByVal p_TestHelper As ITestHelper)

        ' Starts as Nothing so the Finally block closes the workbook only if OpenTestFile returned
        ' one.
        Dim workbook As Workbook = Nothing

        Try

            workbook = OpenTestModelWorkbook(p_TestHelper)
            ModelDefinition_AssertObjectCreation(p_TestHelper.Assert)

        Finally
            ' Close the test file we opened
            If workbook IsNot Nothing Then workbook.Close(False)
        End Try

    End Sub

    ''' <summary>Asserts when we call GetModelDefinition that we get a valid object</summary>
    ''' <param name="p_Assert">The IAssert object</param>
    Private Shared Sub ModelDefinition_AssertObjectCreation(ByVal p_Assert As IAssert)
        ' This checks only that an object comes back; it does not check what the object contains.
        p_Assert.IsFalse(XDK.Risk.Model.GetModelDefinition(False) Is Nothing, "ModelDefinition object creation.")
    End Sub

    ''' <summary>Tests when we instantiate the model definition object, and we assert the number of items it generates for a given model
    ''' </summary>
    ''' <param name="p_TestHelper">A test helper</param>
    Public Shared Sub Test_ModelDefinition_NumberOfItems(ByVal p_TestHelper As ITestHelper)

        ' Expected values
        Dim numberOfInputs As Integer = 22
        ' These counts match only the stored contents of Finance3.xls. Items in other open
        ' workbooks are filtered out, so they don't change the count.
        Dim numberOfOutputs As Integer = 11

        Dim workbook As Workbook = Nothing

        Try
            workbook = OpenTestModelWorkbook(p_TestHelper)

            ' Extract model definitions
            Dim modelDefinition As RiskModelDefinition = XDK.Risk.Model.GetModelDefinition(True)

            ' Assert input existence
            ModelDefinition_AssertModelInputsExistence(p_TestHelper.Assert, numberOfInputs, modelDefinition, workbook)

            ' Assert output existence
            ModelDefinition_AssertModelOutputsExistence(p_TestHelper.Assert, numberOfOutputs, modelDefinition, workbook)

        Finally
            ' Close the test file we opened
            If workbook IsNot Nothing Then workbook.Close(False)
        End Try

    End Sub

#Region "Assert inputs existence"

    ''' <summary>Asserts number of input items in a model
    ''' </summary>
    ''' <param name="p_Assert">The IAssert object</param>
    ''' <param name="expectedInputs">Expected number of inputs</param>
    ''' <param name="p_ModelDefinition">The model definition object</param>
    ''' <param name="p_Workbook">The workbook where the model was loaded from</param>
    Private Shared Sub ModelDefinition_AssertModelInputsExistence(ByVal p_Assert As IAssert, ByVal expectedInputs As Integer, ByVal p_ModelDefinition As RiskModelDefinition, ByVal p_Workbook As Workbook)
        ' Counts only items whose cell lies in p_Workbook, not every item the model definition
        ' holds.
        Dim numberOfInputs As Integer = GetModelItems(Of RiskModelDefinitionInput)(p_Workbook, p_ModelDefinition).Count
        p_Assert.EqualIntegers(expectedInputs, numberOfInputs, "Number of inputs in the evaluated model.")
    End Sub

    ''' <summary>Asserts number of output items in a model</summary>
    ''' <param name="p_Assert">The IAssert object</param>
    ''' <param name="expectedOutputs">Expected number of outputs</param>
    ''' <param name="p_ModelDefinition">The model definition object</param>
    ''' <param name="p_Workbook">The workbook where the model was loaded from</param>
    Private Shared Sub ModelDefinition_AssertModelOutputsExistence(ByVal p_Assert As IAssert, ByVal expectedOutputs As Integer, ByVal p_ModelDefinition As RiskModelDefinition, ByVal p_Workbook As Workbook)
        Dim numberOfOutputs As Integer = GetModelItems(Of RiskModelDefinitionOutput)(p_Workbook, p_ModelDefinition).Count
        p_Assert.EqualIntegers(expectedOutputs, numberOfOutputs, "Number of outputs in the evaluated model.")
    End Sub

#End Region

#End Region

#Region "Adding stuff to the model"

#Region "Inputs"

    ''' <summary>Tests when we add new inputs to the model and see if they are retrieved when we re-scan the model</summary>
    ''' <param name="p_TestHelper">An ITestHelper object</param>
    Public Shared Sub Test_ModelDefinition_AddingInputs(ByVal p_TestHelper As ITestHelper)

        Dim workbook As Workbook = Nothing

        Try

            workbook = OpenTestModelWorkbook(p_TestHelper)
            ModelDefinition_AssertAddingInputs(p_TestHelper.Assert, workbook)

        Finally
            ' Close the test file we opened
            If workbook IsNot Nothing Then _
                workbook.Close(False)
        End Try

    End Sub

    ''' <summary>Asserts when we add inputs to a model they actually get registered in the model</summary>
    ''' <param name="p_Assert">The IAssert object</param>
    ''' <param name="p_Workbook">The workbook where the model was loaded from</param>
    Private Shared Sub ModelDefinition_AssertAddingInputs(ByVal p_Assert As IAssert, ByVal p_Workbook As Workbook)

        ' Retrieve the Inputs range
        Dim additionalInputsRange As Range = CType(p_Workbook.Worksheets(1), Worksheet).Range("J8")

        ' Extract model definitions
        Dim modelDefinition As RiskModelDefinition = XDK.Risk.Model.GetModelDefinition(True)

        ' Extract current items
        Dim modelItems As List(Of RiskModelDefinitionInput) = GetModelItems(Of RiskModelDefinitionInput)(p_Workbook, modelDefinition)

        ' Assert model input does not exist
        additionalInputsRange.Formula = "=RiskTriang(12,35,88,RiskName(""Additional input Test""))"
        ' modelItems was built by ToList before the formula was written, so it reflects the model
        ' as scanned before the edit. The new cell must be absent from it.
        ModelDefinition_AssertModelItemExistence(p_Assert, False, modelItems, additionalInputsRange)

        ' Add the input to the model by rescanning it
        modelDefinition.RescanModel()
        ' The earlier list is a fixed copy and does not update, so it has to be rebuilt after
        ' RescanModel.
        modelItems = GetModelItems(Of RiskModelDefinitionInput)(p_Workbook, modelDefinition)

        ' Assert model input exists
        ModelDefinition_AssertModelItemExistence(p_Assert, True, modelItems, additionalInputsRange)

    End Sub

#End Region

#Region "Outputs"

    ''' <summary>Tests when we add new outputs to the model and see if they are retrieved when we re-scan the model</summary>
    ''' <param name="p_TestHelper">An ITestHelper object</param>
    Public Shared Sub Test_ModelDefinition_AddingOutputs(ByVal p_TestHelper As ITestHelper)

        Dim workbook As Workbook = Nothing

        Try

            workbook = OpenTestModelWorkbook(p_TestHelper)
            ModelDefinition_AssertAddingOutputs(p_TestHelper.Assert, workbook)

        Finally
            ' Close the test file we opened
            If workbook IsNot Nothing Then _
                workbook.Close(False)
        End Try

    End Sub

    ''' <summary>Asserts when we add outputs to a model they actually get registered in the model</summary>
    ''' <param name="p_Assert">The IAssert object</param>
    ''' <param name="p_Workbook">The workbook where the model was loaded from</param>
    Private Shared Sub ModelDefinition_AssertAddingOutputs(ByVal p_Assert As IAssert, ByVal p_Workbook As Workbook)

        ' Retrieve the Outputs range
        Dim additionalOutputsRange As Range = CType(p_Workbook.Worksheets(1), Worksheet).Range("J8")

        ' Extract model definitions
        Dim modelDefinition As RiskModelDefinition = XDK.Risk.Model.GetModelDefinition(True)

        ' Extract current items
        Dim modelItems As List(Of RiskModelDefinitionOutput) = GetModelItems(Of RiskModelDefinitionOutput)(p_Workbook, modelDefinition)

        ' Assert model output does not exist
        additionalOutputsRange.Formula = "=RiskOutput(""Additional output Test"")"
        ' The list was taken before the formula was written, so the new output must not appear in
        ' it yet.
        ModelDefinition_AssertModelItemExistence(p_Assert, False, modelItems, additionalOutputsRange)

        ' Add the output to the model by rescanning it
        modelDefinition.RescanModel()
        ' The list is rebuilt because the one taken before RescanModel is a fixed copy.
        modelItems = GetModelItems(Of RiskModelDefinitionOutput)(p_Workbook, modelDefinition)

        ' Assert model output exists
        ModelDefinition_AssertModelItemExistence(p_Assert, True, modelItems, additionalOutputsRange)

    End Sub

#End Region

#Region "Utility functions"

    ''' <summary>Asserts the existence of a model item</summary>
    ''' <param name="p_Assert">The IAssert object</param>
    ''' <param name="p_ShouldExist">Whether the model item should exist or not</param>
    ''' <param name="p_ModelItems">A list of model items</param>
    ''' <param name="p_ExcelRange">The location of the item to find in the model</param>
    Private Shared Sub ModelDefinition_AssertModelItemExistence(Of T As RiskModelDefinitionItem)(ByVal p_Assert As IAssert, ByVal p_ShouldExist As Boolean, ByVal p_ModelItems As List(Of T), ByVal p_ExcelRange As Range)

        ' Try to find the item in the model items passed
        Dim doesItemExist As Boolean = False
        ' Each element is converted to RiskModelDefinitionItem. T must be an input or output item
        ' type, or the loop fails at run time.
        For Each theItemToFind As RiskModelDefinitionItem In p_ModelItems
            ' External addresses include the workbook and sheet names. A J8 on another sheet or in
            ' another workbook therefore does not count as a match.
            If theItemToFind.Location.Address(External:=True).CompareTo(p_ExcelRange.Address(External:=True)) = 0 Then
                doesItemExist = True
                Exit For
            End If
        Next

        p_Assert.EqualBooleans(p_ShouldExist, doesItemExist, "Model output existence.")

    End Sub

#End Region

#End Region

#Region "Helper methods & common elements for tests"

    ''' <summary>Opens the Finance3.xls test model</summary>
    ''' <param name="p_TestHelper">An ITestHelper object</param>
    ''' <returns>The opened workbook</returns>
    Private Shared Function OpenTestModelWorkbook(ByVal p_TestHelper As ITestHelper) As Workbook
        Return p_TestHelper.OpenTestFile("Finance3.xls", False)
    End Function

#Region "Getting model items"

    ''' <summary>
    ''' Returns a new list that is empty when the workbook has no items of that kind. Only items
    ''' whose worksheet belongs to p_Workbook are kept.
    ''' </summary>
    Private Shared Function GetModelItems(Of T)(ByVal p_Workbook As Workbook, ByVal p_ModelDefinition As RiskModelDefinition) As List(Of T)

        ' Get all items of the requested kind
        Dim modelItems As New List(Of T)

        ' Any T other than RiskModelDefinitionInput takes the output branch. Cast(Of T) then fails
        ' unless T fits the output items.
        If GetType(T) Is GetType(RiskModelDefinitionInput) Then
            modelItems = (From modelItem As RiskModelDefinitionInput In p_ModelDefinition.ModelInputs Where (DirectCast(CType(modelItem, RiskModelDefinitionItem), RiskModelDefinitionItem).Location.Worksheet.Parent Is p_Workbook)).Cast(Of T).ToList
        Else
            modelItems = (From modelItem As RiskModelDefinitionOutput In p_ModelDefinition.ModelOutputs Where (DirectCast(CType(modelItem, RiskModelDefinitionItem), RiskModelDefinitionItem).Location.Worksheet.Parent Is p_Workbook)).Cast(Of T).ToList
        End If

        Return modelItems

    End Function

#End Region

#End Region

End Class
