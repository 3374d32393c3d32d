' Validates an XML file against the embedded example-collection schema, reporting the outcome
' through a shared flag that the event handler clears. A validation warning throws an Exception
' from inside reading. A validation error instead sets the flag to False and ends reading early,
' so ValidateTestFile returns False. Because the flag is Shared, concurrent calls would overwrite
' each other's result.
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema

Friend NotInheritable Class SchemaValidator
    Shared validFlag As Boolean
    Public Shared Function ValidateTestFile(xmlPath As String) As Boolean
        validFlag = True

        Validate(xmlPath)

        Return validFlag
    End Function

    Private Shared Sub ValidationHandler(sender As Object, args As ValidationEventArgs)
        If args.Severity = XmlSeverityType.Warning Then
            validFlag = False
            Throw New Exception("File doesn't go on with xml schema. Error message: " + args.Message)
        ElseIf args.Severity = XmlSeverityType.Error Then
            validFlag = False
        End If
    End Sub

    Private Shared Sub Validate(xmlPath As String)
        Dim settings As New XmlReaderSettings()

        settings.ValidationType = ValidationType.Schema
        settings.ValidationFlags = settings.ValidationFlags Or XmlSchemaValidationFlags.ProcessInlineSchema
        ' Without this flag, warnings would never reach ValidationHandler.
        settings.ValidationFlags = settings.ValidationFlags Or XmlSchemaValidationFlags.ReportValidationWarnings


        Dim readers As XmlReader = Nothing
        readers = XmlReader.Create(New StringReader(My.Resources.example_collection_schema))
        settings.Schemas.Add("http://www.example.org/galvator/examplecollection", readers)
        settings.ValidationFlags = settings.ValidationFlags Or XmlSchemaValidationFlags.ProcessSchemaLocation

        ' With a handler attached, schema errors are reported here instead of being thrown by the
        ' reader.
        AddHandler settings.ValidationEventHandler, AddressOf ValidationHandler

        Using reader As XmlReader = XmlReader.Create(xmlPath, settings)

        Do While (reader.Read())
            If (Not validFlag) Then Exit Do 'If xml is not valid then leaving loop
        Loop
        End Using
    End Sub

End Class
