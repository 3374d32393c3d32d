Imports System.IO

Public Class SerializationUtil

    Public Shared Sub SerializeObjectToTempFile(ByVal p_Object As Object)

        ' The file sits in the temp folder and is named after TypeDescriptor.GetClassName plus
        ' ".dat". DeserializeObjectFromTempFile builds its name the same way from its Type
        ' argument, so it finds the file only when both produce the same class name.
        Dim l_TempFileName As String = StringUtil.AddTrailingString(Path.GetTempPath, "\") &
                                       System.ComponentModel.TypeDescriptor.GetClassName(p_Object) & ".dat"

        'Make sure target file doesn't exist already. 
        FileUtil.TryToDeleteFile(l_TempFileName)

        'write the object out to the temp file
        Dim l_FileStream As System.IO.FileStream = Nothing
        Try
            l_FileStream = File.Create(l_TempFileName)
            Dim l_BinaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            l_BinaryFormatter.Serialize(l_FileStream, p_Object)
        Catch ex As Exception
            ' A failed serialization deletes the partly written file and the exception is
            ' swallowed, so the caller can tell the outcome only by reading the file back.
            FileUtil.TryToDeleteFile(l_TempFileName)
        Finally
            If l_FileStream IsNot Nothing Then
                l_FileStream.Close()
                l_FileStream.Dispose()
            End If
        End Try

    End Sub 'SerializeObjectToTempFile

    Public Shared Function DeserializeObjectFromTempFile(ByVal p_Type As Type, Optional ByVal p_DeleteFile As Boolean = True) As Object

        Dim l_Object As Object = Nothing

        Dim l_TempFileName As String = StringUtil.AddTrailingString(Path.GetTempPath, "\") &
                                       System.ComponentModel.TypeDescriptor.GetClassName(p_Type) & ".dat"
        'Get the object out of the temp file and deserialize it

        Dim l_FileStream As System.IO.FileStream = Nothing
        Try
            l_FileStream = File.OpenRead(l_TempFileName)
            Dim l_BinaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' The binder resolves each stored type by passing "typeName, assemblyName" to
            ' Type.GetType.
            l_BinaryFormatter.Binder = New TypeConverter
            ' Any failure here, including a missing file, leaves l_Object as Nothing.
            l_Object = l_BinaryFormatter.Deserialize(l_FileStream)
        Catch ex As Exception
        Finally
            If l_FileStream IsNot Nothing Then
                l_FileStream.Close()
                l_FileStream.Dispose()
            End If
        End Try

        ' The file is deleted even when reading failed, unless p_DeleteFile is False.
        If p_DeleteFile Then FileUtil.TryToDeleteFile(l_TempFileName)

        Return l_Object

    End Function

    Public Class TypeConverter
        Inherits System.Runtime.Serialization.SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Return System.Type.GetType(String.Format("{0}, {1}", typeName, assemblyName))
        End Function

    End Class

End Class
'Galvator.DT.Core
