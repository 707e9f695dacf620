' Stand-in for Windows Script Host's shortcut objects (IWshRuntimeLibrary.WshShell and
' IWshShortcut), which SSUtilsWSH.CreateShortCut uses. These machines have no Windows shell
' links: Save writes the shortcut file as plain text, one "field=value" line a field that was set.
Imports System.IO

Namespace IWshRuntimeLibrary

    Public Class WshShell
        Public Function CreateShortcut(ByVal PathLink As String) As IWshShortcut
            Return New IWshShortcut With {.FullName = PathLink}
        End Function
    End Class

    Public Class IWshShortcut
        Public Property FullName As String
        Public Property TargetPath As String
        Public Property Arguments As String
        Public Property Description As String
        Public Property WorkingDirectory As String
        Public Property IconLocation As String
        Public Property Hotkey As String
        Public Property WindowStyle As Integer?

        Public Sub Save()
            Dim fields = {"TargetPath", TargetPath, "Arguments", Arguments, "Description", Description,
                          "WorkingDirectory", WorkingDirectory, "IconLocation", IconLocation,
                          "Hotkey", Hotkey, "WindowStyle", If(WindowStyle.HasValue, WindowStyle.ToString(), Nothing)}
            Dim lines As New List(Of String)
            For i = 0 To fields.Length - 1 Step 2
                If fields(i + 1) IsNot Nothing Then lines.Add(fields(i) & "=" & fields(i + 1))
            Next
            File.WriteAllLines(FullName, lines)
        End Sub
    End Class

End Namespace
