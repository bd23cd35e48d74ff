''' <summary>
''' Helpers that read the active drawing's folder and base name, and a file name's extension.
''' </summary>
Module modACAD_Utilities

  ''' <summary>
  ''' Returns the folder through ByRef PathName and discards what the caller passed in.
  ''' </summary>
  Public Function GetBaseFileName(ByRef PathName As String) As String

    PathName = acadDoc.Path
    Dim FileName As String = System.IO.Path.GetFileNameWithoutExtension(acadDoc.FullName)
    If Len(FileName) = 0 Then FileName = "Drawing1"
    GetBaseFileName = FileName

  End Function

  Public Function GetFileExtension(ByRef FileName As String) As String

    If Len(FileName) = 0 Then GetFileExtension = "" : Exit Function
    GetFileExtension = System.IO.Path.GetExtension(FileName)

  End Function
End Module
