Imports System.IO
Imports Xunit

''' <summary>
''' Each test starts RunCmd.exe under mono with a command file and six numbers, the first of which
''' is the mode. The file's text is a command line for the shell that COMSPEC points to in BinDir.
''' </summary>
Public Class RunCmdTests
    Inherits TempDirTest

    Private Function WriteCommandFile(sName As String, sText As String) As String
        Dim sFile = Path.Combine(m_Dir, sName)
        File.WriteAllText(sFile, sText)
        Return sFile
    End Function

    <Fact>
    Public Sub RunsTheCommandFileAndDeletesItInModeOneOnly()
        ' Mode 1 deletes the command file after launching it, and mode 0 keeps it. The marker file
        ' proves the command ran.
        For Each iMode In {1, 0}
            Dim sMarker = Path.Combine(m_Dir, "marker" & iMode)
            Dim sCmd = WriteCommandFile("job" & iMode & ".cmd", "/c echo ran > " & sMarker)
            Dim sOut = Run.Program("RunCmd.exe", sCmd & " " & iMode & " 0 0 1 0 0")
            Assert.Contains("Launching: [/c echo ran", sOut)
            ' The launched command may finish after RunCmd exits, so the test polls for the marker
            ' for up to 10 seconds.
            Assert.True(WaitForFile(sMarker), "no marker for mode " & iMode)
            Assert.Equal(iMode = 0, File.Exists(sCmd))
        Next
    End Sub

    <Fact>
    Public Sub LaunchedCommandFileIsDeletedInModeTwo()
        Dim sMarker = Path.Combine(m_Dir, "marker2")
        Dim sCmd = WriteCommandFile("job2.cmd", "/c echo ran > " & sMarker)
        ' Mode 2 also deletes the file once the command has been launched.
        Assert.Contains("Launching: [/c echo ran", Run.Program("RunCmd.exe", sCmd & " 2 0 0 1 0 0"))
        Assert.True(WaitForFile(sMarker))
        Assert.False(File.Exists(sCmd))
    End Sub

    <Fact>
    Public Sub EmptyCommandFileIsDeletedInModeTwo()
        Dim sCmd = WriteCommandFile("empty.cmd", "")
        ' An empty file launches nothing, but mode 2 still deletes it.
        Assert.Contains("Empty file:", Run.Program("RunCmd.exe", sCmd & " 2 0 0 1 0 0"))
        Assert.False(File.Exists(sCmd))
    End Sub

    <Fact>
    Public Sub ReplaceStringInBinaryArrayCopiesUnmatchedBytesOnce()
        ' "acab" starts a partial match at index 0, so the lone "a" must be copied once before the
        ' real match. "xya" ends in a partial match that must be kept. An empty replacement
        ' removes the match.
        For Each aCase In {({"acab", "ab", "X", "acX"}), ({"xya", "ab", "Z", "xya"}), ({"abcdefgxyz", "xy", "-", "abcdefg-z"}), ({"xaby", "ab", "", "xy"})}
            Dim aSrc = Text.Encoding.UTF8.GetBytes(aCase(0))
            Dim aOut = Global.RunCmd.SSUtils.ReplaceStringInBinaryArray(aSrc, aCase(1), aCase(2), Global.RunCmd.enumCompareType.ctUTF8)
            Assert.Equal(aCase(3), Text.Encoding.UTF8.GetString(aOut))
        Next
    End Sub

    <Fact>
    Public Sub NoArgumentsSaysSo()
        Assert.Contains("(1) No command line parameters!", Run.Program("RunCmd.exe", ""))
    End Sub

    <Fact>
    Public Sub TooFewArgumentsLogsTheUsageAndKeepsTheFile()
        Dim sLog = Path.Combine(BinDir, "RunCmd.log")
        ' The log in BinDir may already hold earlier runs, so only the text appended after lBefore
        ' is checked for the usage text.
        Dim lBefore = If(File.Exists(sLog), New FileInfo(sLog).Length, 0)
        Dim sCmd = WriteCommandFile("few.cmd", "/c echo never")
        Dim sOut = Run.Program("RunCmd.exe", sCmd & " 1")
        Assert.Contains("Error in commmand line parameters!", sOut)
        ' Bad arguments must leave the command file in place.
        Assert.True(File.Exists(sCmd))
        Dim sLogText = File.ReadAllText(sLog)
        Assert.True(sLogText.Length > lBefore)
        Assert.Contains("7. Pause for testing installer", sLogText.Substring(CInt(lBefore)))
    End Sub
End Class
