' Stand-in for Windows Script Host's WScript.Shell, which Main.CreateMyShortcut makes with
' CreateObject: only CreateShortcut and the shortcut's TargetPath, WorkingDirectory and Save.
' The .lnk it saves is a small text file naming the target and the working folder.
Imports System.Runtime.InteropServices

<ProgId("WScript.Shell")>
Public Class WScriptShell
    Public Function CreateShortcut(sPath As String) As Object
        Return New WshShortcut(sPath)
    End Function
End Class

Public Class WshShortcut
    Private ReadOnly sLinkPath As String
    Public Property TargetPath As String = ""
    Public Property WorkingDirectory As String = ""

    Public Sub New(sPath As String)
        sLinkPath = sPath
    End Sub

    Public Sub Save()
        IO.File.WriteAllText(sLinkPath, "TargetPath=" & TargetPath & vbLf & "WorkingDirectory=" & WorkingDirectory & vbLf)
    End Sub
End Class
