' Stand-in for the Windows Script Host COM library (IWshRuntimeLibrary), which no machine here
' has, in the project's root namespace IWshRuntimeLibrary: only what sysInstaller.vb calls. Save
' writes the shortcut as a plain text file.
Imports System.IO

Public Interface IWshShortcut
    Property TargetPath As String
    Property WorkingDirectory As String
    Property WindowStyle As Integer
    Property Description As String
    Property IconLocation As String
    Sub Save()
End Interface

Public Class WshShell
    Public Function CreateShortcut(ByVal pathLink As String) As IWshShortcut
        Return New WshShortcut(pathLink)
    End Function
End Class

Friend Class WshShortcut
    Implements IWshShortcut
    Private ReadOnly _fullName As String
    Public Sub New(ByVal fullName As String)
        _fullName = fullName
    End Sub
    Public Property TargetPath As String Implements IWshShortcut.TargetPath
    Public Property WorkingDirectory As String Implements IWshShortcut.WorkingDirectory
    Public Property WindowStyle As Integer Implements IWshShortcut.WindowStyle
    Public Property Description As String Implements IWshShortcut.Description
    Public Property IconLocation As String Implements IWshShortcut.IconLocation
    Public Sub Save() Implements IWshShortcut.Save
        File.WriteAllLines(_fullName, New String() {"TargetPath=" & TargetPath, "WorkingDirectory=" & WorkingDirectory,
            "WindowStyle=" & WindowStyle, "Description=" & Description, "IconLocation=" & IconLocation})
    End Sub
End Class
