' Reports whether a path names an existing non-directory, returning False for empty input or
' whenever reading its attributes raises an error.
Imports ADODB
Imports Microsoft.VisualBasic.FileIO

Module Module2


    Public Function FileExists(ByRef fileName As String) As Boolean
        If String.IsNullOrEmpty(fileName) Then
            FileExists = False
            Exit Function
        End If
        On Error GoTo OpenError

        FileExists = (GetAttr(Trim(fileName)) And FileAttribute.Directory) = 0
        GoTo Finish

OpenError:
        FileExists = False
        Resume Finish
Finish:
        On Error GoTo 0
    End Function
End Module
