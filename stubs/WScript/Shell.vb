' Stand-in for Windows Script Host's shell object (ProgId WScript.Shell) written for this project, not Microsoft's:
' CreateObject("WScript.Shell") finds it in the program's folder. A shortcut is saved as a plain text file of its
' values, one "name=value" line each, at the path it was made for; nothing is linked or shown on a desktop.

<ProgId("WScript.Shell")>
Public Class WshShell
    Public Function CreateShortcut(lPath As String) As WshShortcut
        Return New WshShortcut(lPath)
    End Function

    ' %NAME% by the environment's value; a name it lacks stays as written
    Public Function ExpandEnvironmentStrings(lSrc As String) As String
        Return Environment.ExpandEnvironmentVariables(lSrc)
    End Function
End Class

Public Class WshShortcut
    Public ReadOnly Property FullName As String
    Public Property TargetPath As String = ""
    Public Property WorkingDirectory As String = ""
    Public Property Description As String = ""
    Public Property WindowStyle As Integer = 1
    Public Property IconLocation As String = ""

    Public Sub New(lPath As String)
        FullName = lPath
    End Sub

    Public Sub Save()
        File.WriteAllLines(FullName, {"TargetPath=" & TargetPath, "WorkingDirectory=" & WorkingDirectory, "Description=" & Description,
                                      "WindowStyle=" & WindowStyle, "IconLocation=" & IconLocation})
    End Sub
End Class
