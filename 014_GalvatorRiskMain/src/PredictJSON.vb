''' <summary>
''' Holds data shapes for JSON exchange, read and written through the JavaScriptSerializer of
''' System.Web.Script.Serialization. Properties marked ScriptIgnore are left out of the JSON and
''' carry only in-process state, such as selected ids or folder details. CostAnalysisData groups two
''' CostAnalysisConfidence rows with a Unit. Folders and Units wrap item lists and add a selected
''' id. Folder derives parentId and riskCount from its nullable parent and its ItemCount.
''' </summary>
Public Class PredictJSON
    Public Structure CostAnalysisConfidence
        ''' <summary>
        ''' The DisplayName labels give display headers, while ScriptIgnore keeps rowType and output
        ''' out of the JSON.
        ''' </summary>
        <System.Web.Script.Serialization.ScriptIgnore>
        <System.ComponentModel.DisplayName("Name")>
        Public Property rowType As String
        <System.ComponentModel.DisplayName("10%")>
        Public Property confidence1 As Double
        <System.ComponentModel.DisplayName("55%")>
        Public Property confidence2 As Double
        <System.ComponentModel.DisplayName("90%")>
        Public Property confidence3 As Double
        <System.ComponentModel.DisplayName("Mean")>
        Public Property mean As Double
        <System.Web.Script.Serialization.ScriptIgnore>
        <System.ComponentModel.DisplayName("Output")>
        Public Property output As String
    End Structure


    Public Class CostAnalysisData
        ''' <summary>
        ''' Because CostAnalysisConfidence is a structure, current and target are never Nothing;
        ''' when they are not set they hold zero numbers and Nothing strings.
        ''' </summary>
        Public Property current As CostAnalysisConfidence
        Public Property target As CostAnalysisConfidence
        Public Property comments As String
        Public Property etag As String
        Public Property unitId As String
        Public Property unit As Unit
        ''' <summary>
        ''' The folder fields and confidenceHeaders are skipped by the serializer, so they are lost
        ''' after a round trip through JSON.
        ''' </summary>
        <System.Web.Script.Serialization.ScriptIgnore>
        Public Property folderName As String
        <System.Web.Script.Serialization.ScriptIgnore>
        Public Property folderId As String
        <System.Web.Script.Serialization.ScriptIgnore>
        Public Property confidenceHeaders As List(Of String)
    End Class

    Public Class Folder
        Public Property id As Integer
        Public Property name As String
        Public Property parent As System.Nullable(Of Integer)

        Public Property itemCount As ItemCount
        <System.Web.Script.Serialization.ScriptIgnore>
        Public ReadOnly Property parentId As Integer
            Get
                ' A missing parent maps to -1: a parent of Nothing gives -1, and a parent of 7
                ' gives 7.
                If parent Is Nothing OrElse parent.HasValue = False Then
                    Return -1
                End If
                Return parent.Value
            End Get
        End Property

        <System.Web.Script.Serialization.ScriptIgnore>
        Public ReadOnly Property riskCount As Integer
            Get
                ' itemCount must be set before this is read, or the access throws.
                Return itemCount.risks
            End Get
        End Property

    End Class

    Public Class Folders
        Public Property items As IEnumerable(Of Folder)
        ''' <summary>
        ''' This is not serialized and must be set in code after the JSON is deserialized.
        ''' </summary>
        <System.Web.Script.Serialization.ScriptIgnore>
        Public Property selectedFolderId As Integer
    End Class

    Public Class Unit
        Public Property id As Integer
        Public Property type As Integer
        Public Property name As String
        Public Property prefix As String
        Public Property suffix As String
        Public Property weighting As Decimal
    End Class

    Public Class Units
        Public Property items As IEnumerable(Of Unit)
        ''' <summary>
        ''' As with Folders, the selected id is in-memory only.
        ''' </summary>
        <System.Web.Script.Serialization.ScriptIgnore>
        Public Property selectedUnitId As Integer
    End Class

    Public Class ItemCount
        Public Property risks As Integer
    End Class


    Public Class GenerateExportData
        Public Property unit As Integer
        Public Property folder As Integer
    End Class

    ''' <summary>
    ''' ChangedBy object
    ''' </summary>
    Public Class ChangedByObject
        Public Property id As Integer
        Public Property name As String
    End Class


End Class
