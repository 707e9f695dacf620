Imports System.IO
Imports Xunit
Imports MsAccessRepairCompact

''' <summary>
''' What the window program's menus call, as the form calls it, beyond the console's tests.
''' </summary>
Public Class WindowTests
    Inherits TempDirTest

    Public Sub New()
        ' The data folder is created before every test, because the called code writes its log
        ' there.
        Directory.CreateDirectory(SSUtils.GetDataDir())
    End Sub

    <Fact>
    Public Sub StartFindsJROAndDAO()
        ' Both checks return 0 when the component is found.
        Assert.Equal(0L, SSUtilsADO.CheckJRO(True, False, False))
        Assert.Equal(0L, SSUtilsADO.CheckDAO(True, False, False))
    End Sub

    <Fact>
    Public Sub AccessDbVersionIsTheOpenedDatabasesVersion()
        Dim sVersion = ""
        ' The ACE signature with version byte 2 gives 12 along with its version text, and the Jet
        ' signature with byte 0 gives 3.
        Assert.Equal(12, SSUtilsADO.GetAccessDbVersion(AccessFiles.Make(Path.Combine(m_Dir, "New.accdb"), "Standard ACE DB", 2), sVersion, False))
        Assert.Equal("Microsoft Access 2007-2010", sVersion)
        Assert.Equal(3, SSUtilsADO.GetAccessDbVersion(AccessFiles.Make(Path.Combine(m_Dir, "Old.mdb"), "Standard Jet DB", 0), sVersion, False))
    End Sub

    <Fact>
    Public Sub ReplaceStringInBinaryArrayKeepsEveryByteThatIsNoMatch()
        Dim ReplaceIn = Function(sSrc As String, sFind As String, sRep As String) Text.Encoding.UTF8.GetString(
            SSUtils.ReplaceStringInBinaryArray(Text.Encoding.UTF8.GetBytes(sSrc), sFind, sRep, enumCompareType.ctUTF8))
        ' In "xaxbab", "a" followed by "x" is no match and is copied once; only the final "ab" is
        ' replaced.
        Assert.Equal("xaxb<y>", ReplaceIn("xaxbab", "ab", "<y>"))
        Assert.Equal("0123456789", ReplaceIn("0123456789", "ab", "c"))
        Assert.Equal("xy", ReplaceIn("xaby", "ab", ""))
        Assert.Equal("xya", ReplaceIn("xya", "ab", "c"))
    End Sub

    <Fact>
    Public Sub VerifyPasswordAcceptsAMatchingPair()
        Assert.True(frmMsAccessRepairCompact.VerifyPassword("pass word", "pass word", "no match"))
    End Sub

    <Fact>
    Public Sub HelpOpensTheGuidesBesideTheProgram()
        ' GetAppDir returns the folder without a trailing separator, so each name begins with one.
        For Each sDoc In {"\MsAccessRepairCompact_UserGuide.pdf", "\MsAccessRepairCompact_ReleaseNotes.pdf"}
            Dim sFile = SSUtils.GetAppDir() & sDoc
            Assert.True(File.Exists(sFile), sFile)
            Assert.StartsWith("%PDF-", File.ReadAllText(sFile))
            ' The test counts a result above 32 as a successful open.
            Assert.True(SSUtils.OpenLocFile(sFile) > 32)
        Next
    End Sub

    <Fact>
    Public Sub DesktopShortcutHoldsTheConsoleCommandLine()
        Dim sDesktop = My.Computer.FileSystem.SpecialDirectories.Desktop
        ' The desktop folder may not exist on these machines, so it is created first.
        Directory.CreateDirectory(sDesktop)
        Dim sName = "MSARC test " & Guid.NewGuid().ToString("N")
        SSUtilsWSH.CreateShortCutOnDesktop(sName, "descr", "/opt/MsAccessRepairCompactConsole.exe", "/opt", "/opt/x.exe, 0", "", 1, "/ini=""daily.ini""")
        Dim sLink = Path.Combine(sDesktop, sName & ".lnk")
        ' The shortcut is saved as plain "field=value" lines, so its text can be searched
        ' directly. The file is deleted before the assertions so that a failure does not leave it
        ' on the desktop.
        Dim sText = File.ReadAllText(sLink)
        File.Delete(sLink)
        Assert.Contains("TargetPath=/opt/MsAccessRepairCompactConsole.exe", sText)
        Assert.Contains("Arguments=/ini=""daily.ini""", sText)
        Assert.Contains("WorkingDirectory=/opt", sText)
    End Sub

    <Fact>
    Public Sub TaskSchedulerRegistersTheDailyTask()
        ' TASKSCHEDULER_DIR makes the task be recorded as a text file in the test folder, named
        ' after the task with ".txt" added.
        Environment.SetEnvironmentVariable("TASKSCHEDULER_DIR", m_Dir)
        Assert.Equal(0L, SSUtilsTaskScheduler.TaskSchedulerCreate("me", "secret pw", "host", "MSARC daily.ini", "MSARC Console backup", New Date(2026, 1, 2, 3, 4, 0),
            "/opt/MsAccessRepairCompactConsole.exe", "/opt/", "/ini=""daily.ini""", 1, "\", True,
            TaskScheduler._TASK_ACTION_TYPE.TASK_ACTION_EXEC, TaskScheduler._TASK_LOGON_TYPE.TASK_LOGON_PASSWORD,
            TaskScheduler._TASK_TRIGGER_TYPE2.TASK_TRIGGER_DAILY, TaskScheduler._TASK_INSTANCES_POLICY.TASK_INSTANCES_IGNORE_NEW,
            TaskScheduler._TASK_CREATION.TASK_CREATE_OR_UPDATE, TaskScheduler._TASK_LOGON_TYPE.TASK_LOGON_INTERACTIVE_TOKEN_OR_PASSWORD,
            False, False, False))
        Dim sText = File.ReadAllText(Path.Combine(m_Dir, "MSARC daily.ini.txt"))
        Assert.Contains("ActionPath=""/opt/MsAccessRepairCompactConsole.exe""", sText)
        Assert.Contains("Arguments=/ini=""daily.ini""", sText)
        Assert.Contains("DaysInterval=1", sText)
        ' The start time is written in ISO form with the local UTC offset and ends with a line
        ' feed.
        Assert.Contains("StartBoundary=2026-01-02T03:04:00" & Now.ToString("zzz") & vbLf, sText)
        ' The logon password must not appear in the record.
        Assert.DoesNotContain("secret pw", sText)
    End Sub

    <Fact>
    Public Sub LoopNodesListsTheFilesOfEveryFolder()
        For Each sSub In {"a", "b", "c"}
            File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(m_Dir, sSub)).FullName, sSub & ".txt"), "")
        Next
        Dim oNodes As New classNodes(), sFiles() As String = Nothing
        ' LoopNodes walks the subfolders, and ToStringArray then fills sFiles ByRef. The names are
        ' sorted because the order they come back in is not part of the check.
        oNodes.LoopNodes(m_Dir, False, True)
        oNodes.ToStringArray(sFiles)
        Assert.Equal({"a.txt", "b.txt", "c.txt"}, sFiles.Select(Function(s) Path.GetFileName(s)).OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub SpecialFolderStartMenuGivesTheAllUsersStartupFolder()
        ' Pointing ALLUSERSPROFILE at the test folder means the expected path is built entirely
        ' under it.
        Environment.SetEnvironmentVariable("ALLUSERSPROFILE", m_Dir)
        Dim c = Path.DirectorySeparatorChar
        Assert.Equal(m_Dir & c & "Start Menu" & c & "Programs" & c & "Startup", SSUtilsWSH.GetSpecialFolder(True, SSUtilsWSH.SF_StartMenu, False, False))
    End Sub
End Class
