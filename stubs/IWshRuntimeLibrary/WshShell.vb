' Stand-in for the Windows Script Host object model (IWshRuntimeLibrary, a COM library that
' cannot be had here): only the members Updator calls. A shortcut is saved as a plain text
' file at the path given to CreateShortcut, one "Name=Value" line per property.
Imports System.IO

Public Class WshShell
    Public Function CreateShortcut(ByVal PathLink As String) As Object
        Return New WshShortcut(PathLink)
    End Function
End Class

Public Class WshShortcut
    Private ReadOnly _fullName As String

    Public Sub New(ByVal fullName As String)
        _fullName = fullName
    End Sub

    Public Property TargetPath As String
    Public Property WorkingDirectory As String
    Public Property WindowStyle As Integer
    Public Property Description As String
    Public Property IconLocation As String

    Public Sub Save()
        File.WriteAllLines(_fullName, {
            "[Shortcut]",
            "TargetPath=" & TargetPath,
            "WorkingDirectory=" & WorkingDirectory,
            "WindowStyle=" & WindowStyle,
            "Description=" & Description,
            "IconLocation=" & IconLocation})
    End Sub
End Class
