Imports System.IO

Public Class SerializationUtil

    Public Shared Sub SerializeObjectToTempFile(ByVal p_Object As Object)

        Dim p_TempFileName As String = StringUtil.AddTrailingString(Path.GetTempPath, "\") &
                                       System.ComponentModel.TypeDescriptor.GetClassName(p_Object) & ".dat"

        'Make sure target file doesn't exist already. 
        FileUtil.TryToDeleteFile(p_TempFileName)

        'write the object out to the temp file
        Dim p_FileStream As System.IO.FileStream = Nothing
        Try
            p_FileStream = File.Create(p_TempFileName)
            Dim p_BinaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            p_BinaryFormatter.Serialize(p_FileStream, p_Object)
        Catch ex As Exception
            FileUtil.TryToDeleteFile(p_TempFileName)
        Finally
            If p_FileStream IsNot Nothing Then
                p_FileStream.Close()
                p_FileStream.Dispose()
            End If
        End Try

    End Sub 'SerializeObjectToTempFile

    Public Shared Function DeserializeObjectFromTempFile(ByVal p_Type As Type, Optional ByVal p_DeleteFile As Boolean = True) As Object

        Dim p_Object As Object = Nothing

        Dim p_TempFileName As String = StringUtil.AddTrailingString(Path.GetTempPath, "\") &
                                       System.ComponentModel.TypeDescriptor.GetClassName(p_Type) & ".dat"
        'Get the object out of the temp file and deserialize it

        Dim p_FileStream As System.IO.FileStream = Nothing
        Try
            p_FileStream = File.OpenRead(p_TempFileName)
            Dim p_BinaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            p_BinaryFormatter.Binder = New TypeConverter
            p_Object = p_BinaryFormatter.Deserialize(p_FileStream)
        Catch ex As Exception
        Finally
            If p_FileStream IsNot Nothing Then
                p_FileStream.Close()
                p_FileStream.Dispose()
            End If
        End Try

        If p_DeleteFile Then FileUtil.TryToDeleteFile(p_TempFileName)

        Return p_Object

    End Function

    Public Class TypeConverter
        Inherits System.Runtime.Serialization.SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Return System.Type.GetType(String.Format("{0}, {1}", typeName, assemblyName))
        End Function

    End Class

End Class
'Galvator.DT.Core
