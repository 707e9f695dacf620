' Stand-in for the outside INI file class Org.Mentalis.Files.IniReader, with the members that
' MSARCIni calls. It reads and writes plain INI files: [section] lines and key=value lines.
' The programs compile this file in as their own, as they did the original source.
Imports System.IO

Namespace Org.Mentalis.Files

    Public Class IniReader
        Public Property Filename As String

        Public Sub New(ByVal file As String)
            Filename = file
        End Sub

        Public Shared Function IniBool(ByVal value As Boolean) As Integer
            Return If(value, 1, 0)
        End Function

        Public Shared Function IniBool(ByVal value As Integer) As Boolean
            Return value <> 0
        End Function

        Public Function ReadString(ByVal section As String, ByVal key As String, Optional ByVal defVal As String = "") As String
            Dim lines = ReadLines()
            Dim i = FindKey(lines, section, key)
            If i < 0 Then Return defVal
            ' The value is everything after the first "=" exactly as written, spaces included;
            ' this differs from the Windows profile functions (GetPrivateProfileString), which
            ' strip spaces around the value and one pair of enclosing quotes.
            Return lines(i).Substring(lines(i).IndexOf("="c) + 1)
        End Function

        Public Function ReadInteger(ByVal section As String, ByVal key As String, Optional ByVal defVal As Integer = 0) As Integer
            Dim value As Integer
            If Integer.TryParse(ReadString(section, key, ""), value) Then Return value
            Return defVal
        End Function

        Public Function ReadBoolean(ByVal section As String, ByVal key As String, Optional ByVal defVal As Boolean = False) As Boolean
            Dim value = ReadString(section, key, "").Trim()
            Dim b As Boolean
            If Boolean.TryParse(value, b) Then Return b
            Dim n As Integer
            If Integer.TryParse(value, n) Then Return n <> 0
            Return defVal
        End Function

        Public Sub Write(ByVal section As String, ByVal key As String, ByVal value As String)
            Dim lines = ReadLines()
            Dim i = FindKey(lines, section, key)
            If i >= 0 Then
                lines(i) = key & "=" & value
            Else
                Dim s = FindSection(lines, section)
                If s < 0 Then
                    lines.Add("[" & section & "]")
                    lines.Add(key & "=" & value)
                Else
                    Dim e = s + 1
                    While e < lines.Count AndAlso Not lines(e).TrimStart().StartsWith("[")
                        e += 1
                    End While
                    lines.Insert(e, key & "=" & value)
                End If
            End If
            File.WriteAllLines(Filename, lines.ToArray())
        End Sub

        Public Sub Write(ByVal section As String, ByVal key As String, ByVal value As Integer)
            Write(section, key, value.ToString())
        End Sub

        Public Sub Write(ByVal section As String, ByVal key As String, ByVal value As Boolean)
            Write(section, key, value.ToString())
        End Sub

        Private Function ReadLines() As List(Of String)
            If Not File.Exists(Filename) Then Return New List(Of String)
            Return New List(Of String)(File.ReadAllLines(Filename))
        End Function

        Private Shared Function FindSection(ByVal lines As List(Of String), ByVal section As String) As Integer
            For i = 0 To lines.Count - 1
                If String.Equals(lines(i).Trim(), "[" & section & "]", StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Private Shared Function FindKey(ByVal lines As List(Of String), ByVal section As String, ByVal key As String) As Integer
            Dim s = FindSection(lines, section)
            If s < 0 Then Return -1
            For i = s + 1 To lines.Count - 1
                Dim line = lines(i)
                If line.TrimStart().StartsWith("[") Then Exit For
                Dim eq = line.IndexOf("="c)
                If eq > 0 AndAlso String.Equals(line.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function
    End Class

End Namespace
