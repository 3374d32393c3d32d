Imports System.IO
Imports System.Xml.Linq

' Galvator.DT.Core helpers that the UI parts (this one, 003, 022, 037) call and that the core
' library does not hold.
Namespace Global.Galvator.DT.Core

  Public Enum KnownFolder
    Documents
    Downloads
  End Enum

  Public Class KnownFolders
    ''' <summary>
    ''' The user's folder of the given kind; Downloads is the Downloads folder of the profile.
    ''' </summary>
    Public Shared Function GetPath(p_Folder As KnownFolder) As String
      Select Case p_Folder
        Case KnownFolder.Documents
          Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Case KnownFolder.Downloads
          Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Downloads")
        Case Else
          Throw New ArgumentOutOfRangeException("p_Folder")
      End Select
    End Function
  End Class

  Public Class XMLUtil
    ''' <summary>
    ''' The first element named p_ElementName anywhere in the XML text, or Nothing.
    ''' </summary>
    Public Shared Function GetXElement(p_XMLContent As String, p_ElementName As String) As XElement
      Return XDocument.Parse(p_XMLContent).Descendants(p_ElementName).FirstOrDefault()
    End Function

    ''' <summary>
    ''' The value of that element, or Nothing when there is none.
    ''' </summary>
    Public Shared Function GetElement(p_XMLContent As String, p_ElementName As String) As String
      Return GetXElement(p_XMLContent, p_ElementName)?.Value
    End Function
  End Class

End Namespace
