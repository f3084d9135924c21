' Stand-in for IWshRuntimeLibrary, the Windows Script Host object model, which cannot be had here
' (no COM, no Windows). WshShell.CreateShortcut gives a shortcut whose Save writes a small text
' file at the path given, holding the target path.
Namespace Global.IWshRuntimeLibrary

    Public Class WshShell
        Public Function CreateShortcut(ByVal pathLink As String) As IWshShortcut
            Return New IWshShortcut(pathLink)
        End Function
    End Class

    Public Class IWshShortcut
        Friend Sub New(ByVal fullName As String)
            Me.FullName = fullName
        End Sub

        Public ReadOnly Property FullName As String
        Public Property TargetPath As String

        Public Sub Save()
            File.WriteAllText(FullName, "[Shortcut]" & Environment.NewLine & "TargetPath=" & TargetPath & Environment.NewLine)
        End Sub
    End Class
End Namespace
