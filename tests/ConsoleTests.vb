Imports System.IO
Imports Xunit
Imports ICSharpCode.SharpZipLib.Zip
Imports MsAccessRepairCompactConsole

''' <summary>
''' The console program's job, and the rules it rests on, through 002's own code.
''' </summary>
Public Class ConsoleTests
    Inherits TempDirTest

    ''' <summary>
    ''' The destination folder lies inside the per-test temporary folder, so every test starts with
    ''' an empty folder, and Dispose deletes it along with m_Dir.
    ''' </summary>
    Private ReadOnly m_Dst As String = Path.Combine(m_Dir, "dst")
    ''' <summary>
    ''' Backup names carry today's date in yyyyMMdd form, so the expected names are built from this
    ''' value and not written as fixed text.
    ''' </summary>
    Private ReadOnly m_Date As String = Date.Today.ToString("yyyyMMdd")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this constructor runs before every test. The
    ''' base class's m_Dir already exists when the field initializers that use it run.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(m_Dst)
        ' The log goes to the data folder, which the setup makes.
        Directory.CreateDirectory(SSUtils.GetDataDir())
    End Sub

    <Fact>
    Public Sub RunsAProfileEndToEnd()
        Dim sDataDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Example Software", "MsAccessRepairAndCompact")
        Directory.CreateDirectory(sDataDir)
        Dim sIni = "job-" & Guid.NewGuid().ToString("N") & ".ini"
        Dim sSrc = AccessFiles.Make(Path.Combine(m_Dir, "Sales.mdb"))
        ' Argument order, confirmed by the round trip in the credentials test: source, prefix,
        ' destination, then flags for delete, date-before-name, backup and zip, then password use
        ' and password, workgroup use, user, user password, workgroup file, and last DAO. This
        ' profile turns on backup, zip and DAO and leaves the others off.
        Call New MSARCIni(Path.Combine(sDataDir, sIni)).IniWrite(sSrc, "", m_Dst, False, False, True, True, False, "", False, "", "", "", True)

        ' The program's standard output is the text checked below. /UseVirtualUI=1 is what makes
        ' the "started" line appear.
        Dim sOut = Run.Program("MsAccessRepairCompactConsole.exe", "/ini=""" & sIni & """ /UseVirtualUI=1")
        ' The profile is removed before the assertions run, so a failed assertion does not leave
        ' it behind in the shared folder.
        File.Delete(Path.Combine(sDataDir, sIni))

        Assert.Contains("VirtualUI stand-in: started", sOut)
        Assert.Contains("Repair/Compact of the MS Access DB was successful!", sOut)
        ' The base name is the source name, an underscore, the date, and a two-digit counter. The
        ' counter is 01 because the destination folder is empty.
        Dim sBase = Path.Combine(m_Dst, "Sales_" & m_Date & "01")
        Assert.True(File.Exists(sBase & ".mdb"))
        ' The run leaves a .sss file with the same base name, and the log names it as the "After"
        ' file next to the zip.
        Assert.True(File.Exists(sBase & ".sss"))
        Using zip As New ZipFile(sBase & ".zip")
            Assert.NotNull(zip.GetEntry("Sales.mdb"))
        End Using
        Dim sLog = File.ReadAllText(Path.Combine(sDataDir, "MsAccessRepairCompactConsole.log"))
        Assert.Contains("Before: [" & sBase & ".mdb]  After: [" & sBase & ".sss] [" & sBase & ".zip]", sLog)
    End Sub

    <Fact>
    Public Sub CredentialsRoundTripEncryptedAndOtherKeysReadBlank()
        Dim sIni = Path.Combine(m_Dir, "creds.ini")
        Dim oIni As New MSARCIni(sIni)
        ' The password and user values contain characters such as angle brackets, dots and a
        ' trailing space. This checks that they come back unchanged through encryption and the ini
        ' file.
        oIni.IniWrite("a.mdb", "pre", m_Dst, True, False, True, False, True, "DB pass>..", True, "user<.", "wg pass ", "wg.mdw", False)
        Dim sText = File.ReadAllText(sIni)
        ' The clear-text password and user name must not appear anywhere in the saved file.
        Assert.DoesNotContain("DB pass", sText)
        Assert.DoesNotContain("user<.", sText)

        Dim sSrc = "", sPre = "", sDst = "", sPw = "", sPwV = "", sUser = "", sUserPw = "", sUserPwV = "", sWkgrp = ""
        Dim bDel, bDate, bBkup, bZip, bUsePw, bUseWg, bDAO As Boolean
        ' IniRead fills every argument ByRef. Both verification fields (sPwV, sUserPwV) come back
        ' equal to their stored passwords.
        oIni.IniRead(sSrc, sPre, sDst, bDel, bDate, bBkup, bZip, bUsePw, sPw, sPwV, bUseWg, sUser, sUserPw, sUserPwV, sWkgrp, bDAO)
        Assert.Equal({"a.mdb", "pre", m_Dst, "DB pass>..", "DB pass>..", "user<.", "wg pass ", "wg pass ", "wg.mdw"}, {sSrc, sPre, sDst, sPw, sPwV, sUser, sUserPw, sUserPwV, sWkgrp})
        Assert.Equal({True, False, True, False, True, True, False}, {bDel, bDate, bBkup, bZip, bUsePw, bUseWg, bDAO})

        ' A password stored on another machine was encrypted with other keys.
        oIni.Write("Windows App", "DBPassword", New SSUtilsCrypto("other machine", "other vector").Encrypt("DB pass>.."))
        ' After DBPassword is replaced with text encrypted under other keys, the password reads
        ' back blank, while the user name, which was not rewritten, still reads back correctly.
        oIni.IniRead(sSrc, sPre, sDst, bDel, bDate, bBkup, bZip, bUsePw, sPw, sPwV, bUseWg, sUser, sUserPw, sUserPwV, sWkgrp, bDAO)
        Assert.Equal("", sPw)
        Assert.Equal("user<.", sUser)
    End Sub

    <Fact>
    Public Sub CheckSourceFileRefusesBlankAndMissingAndFindsTheAlternatePrefix()
        ' A blank path and a path to a missing file both give -1.
        Assert.Equal(-1L, MsAccessRepairCompactDB.CheckSourceFile("", "", False))
        Assert.Equal(-1L, MsAccessRepairCompactDB.CheckSourceFile(Path.Combine(m_Dir, "Gone.mdb"), "", False))

        AccessFiles.Make(Path.Combine(m_Dir, "Sales_2024.mdb"))
        Dim sSrc = Path.Combine(m_Dir, "Sales.mdb")
        ' Sales.mdb does not exist, but Sales_2024.mdb matches the "Sales_" prefix. The method
        ' returns 9 and rewrites sSrc ByRef to the file it found.
        Assert.Equal(9L, MsAccessRepairCompactDB.CheckSourceFile(sSrc, "Sales_", False))
        Assert.Equal(m_Dir & "\Sales_2024.mdb", sSrc)
        ' An existing file given with no prefix gives 0.
        Assert.Equal(0L, MsAccessRepairCompactDB.CheckSourceFile(AccessFiles.Make(Path.Combine(m_Dir, "Here.mdb")), "", False))
    End Sub

    <Fact>
    Public Sub CheckSourceFileLDBDeletesAnUnlockedLockFileOrRefuses()
        Dim sSrc = AccessFiles.Make(Path.Combine(m_Dir, "Locked.mdb"))
        Dim sLock = Path.Combine(m_Dir, "Locked.ldb")
        File.WriteAllText(sLock, "")
        ' With a lock file present and the second argument False, the method refuses with -1 and
        ' leaves the lock in place.
        Assert.Equal(-1L, MsAccessRepairCompactDB.CheckSourceFileLDB(sSrc, False, False))
        Assert.True(File.Exists(sLock))
        ' With True, it deletes the lock file and returns 0.
        Assert.Equal(0L, MsAccessRepairCompactDB.CheckSourceFileLDB(sSrc, True, False))
        Assert.False(File.Exists(sLock))

        Dim sAcc = AccessFiles.Make(Path.Combine(m_Dir, "New.accdb"), "Standard ACE DB", 2)
        File.WriteAllText(Path.Combine(m_Dir, "New.laccdb"), "")
        ' For an .accdb source the lock file is named .laccdb, and it is refused the same way.
        Assert.Equal(-1L, MsAccessRepairCompactDB.CheckSourceFileLDB(sAcc, False, False))
    End Sub

    <Fact>
    Public Sub CheckDestinationFolderNeedsAnExistingFolder()
        Assert.Equal(0L, MsAccessRepairCompactDB.CheckDestinationFolder(m_Dst, False))
        Assert.Equal(-1L, MsAccessRepairCompactDB.CheckDestinationFolder(Path.Combine(m_Dir, "none"), False))
    End Sub

    ''' <summary>
    ''' Calls BackupAndCompactDB with fixed settings and m_Dst as the destination. sFilename1
    ''' receives the backup path ByRef, and the second file name and the zip name are thrown away.
    ''' </summary>
    Private Function Backup(sSrc As String, bDateOnPrefix As Boolean, ByRef sFilename1 As String, Optional bZip As Boolean = False) As Boolean
        Dim sFilename2 = "", sZip = ""
        Return MsAccessRepairCompactDB.BackupAndCompactDB(sSrc, m_Dst, False, bZip, False, "", False, "", "", "", sFilename1, sFilename2, sZip, bDateOnPrefix, False)
    End Function

    <Fact>
    Public Sub BackupNamesCountUpAfterOrBeforeTheDate()
        Dim sSrc = AccessFiles.Make(Path.Combine(m_Dir, "Sales.mdb"))
        Dim sFilename1 = ""
        Assert.True(Backup(sSrc, False, sFilename1))
        Assert.Equal(m_Dst & Path.DirectorySeparatorChar & "Sales_" & m_Date & "01.mdb", sFilename1)
        ' A second backup made on the same day raises the counter from 01 to 02.
        Assert.True(Backup(sSrc, False, sFilename1))
        Assert.Equal(m_Dst & Path.DirectorySeparatorChar & "Sales_" & m_Date & "02.mdb", sFilename1)
        ' With the date placed before the name, the counter starts again at 01, because no file in
        ' the folder matches that pattern yet.
        Assert.True(Backup(sSrc, True, sFilename1))
        Assert.Equal(m_Dst & Path.DirectorySeparatorChar & m_Date & "01_Sales.mdb", sFilename1)
        Assert.True(File.Exists(sFilename1))
    End Sub

    <Fact>
    Public Sub FailedRepairRestoresTheBackupAndDropsTheZip()
        Dim sSrc = Path.Combine(m_Dir, "Broken.mdb")
        ' Text content is not a database, so the repair fails after the backup has already been
        ' made.
        File.WriteAllText(sSrc, "not an Access database")
        Dim sFilename1 = ""
        ' Zip is on, so a zip would exist next to the backup if the failure did not remove it.
        Assert.False(Backup(sSrc, False, sFilename1, True))
        Assert.Equal("not an Access database", File.ReadAllText(sSrc))
        ' sFilename1 is set even though the call failed, and the log names it as the restored
        ' file.
        Assert.Contains("Restored backup file due to error: " & sFilename1, File.ReadAllText(SSUtils.GetAppLogFilename(True)))
        Assert.False(File.Exists(Path.ChangeExtension(sFilename1, "zip")))
    End Sub

    <Fact>
    Public Sub ZipOverwriteKeepsTheArchiveWhenTheInputIsMissingAndSkipsItInItsFolder()
        Dim sZip = Path.Combine(m_Dst, "Sales.zip")
        Assert.Equal(enumSSUtils.SUCCESS, SSUtilsZip.ZipFile(sZip, AccessFiles.Make(Path.Combine(m_Dir, "Sales.mdb")), True, 9, False, False))
        ' With overwrite on and a missing input, the call returns EX_GENERAL and the existing
        ' archive keeps its earlier entry.
        Assert.Equal(enumSSUtils.EX_GENERAL, SSUtilsZip.ZipFile(sZip, Path.Combine(m_Dir, "Gone.mdb"), True, 9, False, False))
        Using zip As New ZipFile(sZip)
            Assert.NotNull(zip.GetEntry("Sales.mdb"))
        End Using

        File.WriteAllText(Path.Combine(m_Dst, "notes.txt"), "notes")
        ' m_Dst holds the archive itself and notes.txt. A count of 1 shows that zipping the folder
        ' leaves the target archive out.
        Assert.Equal(enumSSUtils.SUCCESS, SSUtilsZip.ZipFolder(sZip, m_Dst, True, 9, False))
        Using zip As New ZipFile(sZip)
            Assert.Equal(1L, zip.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AccdbIsCompactedThroughDAO()
        ' The ACE signature with version byte 2 makes the file look like an .accdb database.
        Dim sSrc = AccessFiles.Make(Path.Combine(m_Dir, "Orders.accdb"), "Standard ACE DB", 2)
        Dim aBefore = File.ReadAllBytes(sSrc)
        Dim sFilename1 = ""
        Assert.True(Backup(sSrc, False, sFilename1))
        ' After a successful run, both the backup and the source hold exactly the bytes they held
        ' before.
        Assert.Equal(aBefore, File.ReadAllBytes(sFilename1))
        Assert.Equal(aBefore, File.ReadAllBytes(sSrc))
        ' No leftover file named with _01 may remain in the source folder after compaction.
        Assert.False(File.Exists(Path.Combine(m_Dir, "Orders_01.accdb")))
    End Sub
End Class
