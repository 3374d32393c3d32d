''' <summary>
''' Turns a System.Drawing image into the OLE picture that command bar buttons take.
''' </summary>
Friend NotInheritable Class PictureDispConverter

  Private Sub New()
  End Sub

  Public Shared Function ToIPictureDisp(ByVal p_Image As Image) As stdole.IPictureDisp
    If p_Image Is Nothing Then Return Nothing
    Return New stdole.StdPictureClass(p_Image)
  End Function

End Class
