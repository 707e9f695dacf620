' Static helpers for a Windows desktop program: error reporting and a text log, file and folder
' reading, writing, backup and numbered naming, launching files, commands and links through the
' shell, user and machine identity, e-mail text checks and small string utilities. Most fallible
' methods catch their own exceptions and report through ShowErrorEx, which formats the VB Err
' state, optionally shows a message box, writes to the log via LogFileWrite and echoes to the
' console, then returns the text. LogFileWrite resolves its target through GetAppLogFilename,
' which places the log beside the executing assembly. Results come back as enumSSUtils codes, Err
' numbers, Booleans or empty strings rather than exceptions, so callers must check them.
Imports Microsoft.Win32
Imports System.Environment
Imports System.Environment.SpecialFolder
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Text
Imports System.Text.RegularExpressions

Public Class SSUtils
    ''' <summary>
    ''' Label texts placed before boxed values in messages and log entries; BackupFile logs with
    ''' BCK_FILENAME.
    ''' </summary>
    Public Const ERR_LOG_FILE_APP As String = "Unable to locate the application log file:"
    Public Const SRC_FILENAME As String = "Source Filename:"
    Public Const SRC_FOLDER As String = "Source Folder:"
    Public Const DST_FILENAME As String = "Destination Filename:"
    Public Const DST_FOLDER As String = "Destination Folder:"
    Public Const BCK_FILENAME As String = "Backup Filename:"
    Public Const BCK_FOLDER As String = "Backup Folder:"
    Public Const ZIP_FILENAME As String = "ZIP Filename:"
    Public Const FOLDER As String = "Folder:"
    Public Const FILENAME As String = "Filename:"
    Public Const FILE_EXT_ZIP As String = "zip"
    Public Const FILEMASK As String = "File Mask:"

    ''' <summary>
    ''' ANSI ShellExecute; the VBByRefStr strings are marshalled as ANSI strings passed by
    ''' reference, and passing Nothing for the verb lets the shell use the file's default action.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Int32, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpOperation As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFile As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpParameters As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDirectory As String, ByVal nShowCmd As Int32) As Long
    Public Declare Function lstrlenW Lib "kernel32" (ByVal lpString As Long) As Long
    ''' <summary>
    ''' ANSI SHGetFolderPath writing into a caller-sized StringBuilder; the first GetFolderPath
    ''' overload below is the only caller shown.
    ''' </summary>
    Public Declare Function SHGetFolderPath Lib "shfolder.dll" Alias "SHGetFolderPathA" (ByVal hwndOwner As Long, ByVal nFolder As Long, ByVal hToken As Long, ByVal dwReserved As Long, ByVal lpszPath As StringBuilder) As Long

    Public Const STR_MSOFFICE12_INSTALLROOT As String = "SOFTWARE\Microsoft\Office\12.0\Common\InstallRoot"
    Public Const STR_MSOFFICE12_INSTALLROOT_PATH As String = "Path"
    ''' <summary>
    ''' Values for the SHGetFolderPath type argument, choosing the folder's current location or its
    ''' default location.
    ''' </summary>
    Public Const SHGFP_TYPE_CURRENT As Long = 0
    Public Const SHGFP_TYPE_DEFAULT As Long = 1
    ''' <summary>
    ''' Capacity given to the SHGetFolderPath output buffer.
    ''' </summary>
    Public Const MAX_LENGTH As Long = 260
    Public Const S_OK As Long = 0
    Public Const S_FALSE As Long = 1

    ''' <summary>
    ''' Descriptive texts for error conditions, starting with success; nothing in this class reads
    ''' the array.
    ''' </summary>
    Public Shared Errors() As String = {"Success", "General error", "Null reference", "Directory delete failed", "File delete failed", "Directory not found", "File already exists", "File write failure", "File read failure", "File not found", "Identity is empty", "Authentication failed", "Authentication cancelled", "No contacts", "Incorrect length", "Incorrect array type", "Access denied", "Directory already exists", "Invalid path"}

    ''' <summary>
    ''' Only a time is given, so the date part is the default Date; used as a placeholder date
    ''' value.
    ''' </summary>
    Public Const BAD_DATE As Date = #12:00:00 AM#

    ''' <summary>
    ''' Shows or logs a message, optionally followed by the current VB Err number and description.
    ''' With a message box, the log is written only when bWriteLogFile is set; without one, the text
    ''' always goes to the log instead, so the message is never silently dropped. Log entries get
    ''' date and time stamps and have line breaks flattened to spaces.
    ''' </summary>
    Public Shared Sub ShowError(ByRef sMsg As String, Optional bShowMsgBox As Boolean = True, Optional bShowErr As Boolean = True, Optional bWriteLogFile As Boolean = False, Optional mbsMsgBoxStyle As MsgBoxStyle = MsgBoxStyle.Critical)
        Dim sBoxMsg As String = sMsg

        If bShowErr Then
            ' Negative Err numbers also get their hex form appended through Box with one leading
            ' space, e.g. -1 adds " [0xFFFFFFFF]".
            sBoxMsg = sBoxMsg & vbNewLine & vbNewLine & "Value:" & vbTab & Err.Number & IIf(Err.Number < 0, Box("0x" & Hex(Err.Number), 1), "") & vbNewLine & "Msg:" & vbTab & Err.Description
        End If

        If bShowMsgBox Then
            MsgBox(sBoxMsg, MsgBoxStyle.OkOnly & mbsMsgBoxStyle)

            If bWriteLogFile Then
                LogFileWrite(sBoxMsg, True, True, True, True)
            End If
        Else
            LogFileWrite(sBoxMsg, True, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Builds the error report used by most methods here: optional caller text, then Err number,
    ''' description and the exception's failing method. The text is returned so callers can collect
    ''' it, as DeleteFolderContents does into retError. Message box, log and console are independent
    ''' switches, except that the log is also written whenever no box is shown.
    ''' </summary>
    Public Shared Function ShowErrorEx(ByRef ex As Exception, Optional ByVal sMsg As String = "", Optional ByVal bShowMsgBox As Boolean = True, Optional ByVal bLogFileWrite As Boolean = False, Optional ByVal bOutputConsole As Boolean = False) As String
        Dim sErr As String = ""
        ' Captured before the Try so it can serve as the report body if building the normal report
        ' fails.
        Dim sEx As String = ex.StackTrace

        Try
            sErr = CStr(IIf(sMsg = "", "", sMsg & vbNewLine & vbNewLine))
            ' Err.Number and Err.Description reflect the exception the caller's Catch block just
            ' caught, since VB sets Err on entering a Catch; TargetSite can be Nothing, which
            ' makes this line throw.
            sErr = sErr & "Value:" & vbTab & Err.Number & IIf(Err.Number < 0, " [0x" & Hex(Err.Number) & "]", "") & vbNewLine & "Msg:" & vbTab & Err.Description & vbNewLine & "Source:" & vbTab & ex.TargetSite.ToString()
        Catch exErr As Exception
            ' Fallback: the stack trace stands in for the missing details, and logging is forced
            ' on so the failure is recorded.
            sErr = sErr + sEx
            bLogFileWrite = True
        Finally
            If bShowMsgBox Then
                MsgBox(sErr, MsgBoxStyle.OkOnly & vbExclamation)
            End If

            If Not bShowMsgBox Or bLogFileWrite Then
                LogFileWrite(sErr, True, True, True, True)
            End If

            If bOutputConsole Then
                OutputConsole(sErr, False)
            End If

            ' Assigned in Finally so the text is returned whichever branch ran.
            ShowErrorEx = sErr
        End Try
    End Function

    Shared Function GetModuleName() As String
        GetModuleName = GetType(SSUtils).Module.FullyQualifiedName
    End Function

    Shared Function GetMethodCurrent() As String
        ' Frame 0 is this function, so frame 1 is the method that called GetMethodCurrent.
        GetMethodCurrent = (New System.Diagnostics.StackTrace).GetFrame(1).GetMethod.Name
    End Function

    Shared Function GetMethodParent() As String
        ' Frame 2 is the caller of the method that called GetMethodParent.
        GetMethodParent = (New System.Diagnostics.StackTrace).GetFrame(2).GetMethod.Name
    End Function

    ''' <summary>
    ''' Names the application log: the assembly name plus ".log" in the assembly's code-base folder,
    ''' with "_yyyyMMdd" before the extension when bUseDate is set so each day gets its own file.
    ''' </summary>
    Shared Function GetAppLogFilename(Optional bUseDate As Boolean = False) As String
        Dim sLogFilename As String = ""

        Try
            Dim aName As AssemblyName = Assembly.GetExecutingAssembly().GetName()

            ' CodeBase is a file URI; the first six characters of its directory string are dropped
            ' to leave a plain file-system path.
            Dim destFolder As String = Mid(System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase), 7)
            sLogFilename = destFolder & System.IO.Path.DirectorySeparatorChar & aName.Name & IIf(bUseDate, "_" & Strings.Format(Today, "yyyyMMdd"), "") & ".log"
        Catch ex As Exception
            sLogFilename = ""
        Finally
            If sLogFilename = "" Then
                ' Fallback when the path cannot be built: a relative name with a fixed prefix,
                ' today's date and no extension, so the log lands in the current directory.
                sLogFilename = "LorviBexLogFile_" & Strings.Format(Today, "yyyyMMdd")
            End If

            GetAppLogFilename = sLogFilename
        End Try
    End Function

    ''' <summary>
    ''' Appends one entry to a log file, creating it if needed. Without an explicit file name, the
    ''' dated daily log is used when entries carry no date stamp and the undated one when they do,
    ''' so every line can still be placed in time. sEntry and sLogFilename are ByRef: the resolved
    ''' log name and the flattened entry are written back to the caller's variables.
    ''' </summary>
    Public Shared Sub LogFileWrite(ByRef sEntry As String, Optional bAddNewLine As Boolean = True, Optional bAddStampDate As Boolean = False, Optional bAddStampTime As Boolean = False, Optional bRemoveVbNewLine As Boolean = False, Optional ByRef sLogFilename As String = "", Optional bOuputConsole As Boolean = True)
        Dim sLog As String = ""

        If sLogFilename = "" Then
            sLogFilename = GetAppLogFilename(Not bAddStampDate)
        End If

        ' A bare line break is written as a blank separator line without stamps.
        If sEntry <> vbNewLine Then
            If bAddStampDate Then
                sLog = sLog & Strings.Format(Now, "yyyyMMdd") & " "
            End If

            If bAddStampTime Then
                ' Time stamp to ten-thousandths of a second, e.g. 09:05:03:1234.
                sLog = sLog & Strings.Format(Now, "HH:mm:ss:ffff") & " "
            End If
        End If

        If bOuputConsole Then
            ' The console gets the entry before line breaks are replaced, so it keeps its original
            ' layout.
            Console.WriteLine(sEntry)
        End If

        If bRemoveVbNewLine Then
            sEntry = Replace(sEntry, vbNewLine, " ")
        End If

        ' WriteAllText with append True adds to the file rather than replacing it.
        My.Computer.FileSystem.WriteAllText(sLogFilename, sLog & sEntry & IIf(bAddNewLine, vbNewLine, ""), True)
    End Sub

    ''' <summary>
    ''' Appends a message to a running status string held by the caller, flattening line breaks to
    ''' spaces by default and ending it with a line break, so each message takes one line.
    ''' </summary>
    Shared Sub AddStatus(ByRef sStatus As String, ByRef sMsg As String, Optional ByVal bRemoveVbNewLine As Boolean = True, Optional ByRef bAddNewLine As Boolean = True)
        Dim sStr As String = sMsg

        If bRemoveVbNewLine Then
            sStr = Replace(sStr, vbNewLine, " ")
        End If

        If bAddNewLine Then
            sStr = sStr & vbNewLine
        End If

        sStatus = sStatus & sStr
    End Sub

    ''' <summary>
    ''' With flattening on, the caller's ByRef string is changed as well as the console output.
    ''' </summary>
    Shared Sub OutputConsole(ByRef sStr As String, Optional bRemoveVbNewLine As Boolean = True)
        If bRemoveVbNewLine Then
            sStr = Replace(sStr, vbNewLine, " ")
        End If

        Console.WriteLine(sStr)
    End Sub

    ''' <summary>
    ''' Directory of the executing assembly file, or an empty string if it cannot be determined.
    ''' </summary>
    Shared Function GetAppDir() As String
        Dim sAppDir As String = ""

        Try
            sAppDir = Path.GetDirectoryName(GetAppFullPath)
        Catch ex As Exception
            sAppDir = ""
        Finally
            GetAppDir = sAppDir
        End Try
    End Function

    ''' <summary>
    ''' Common application data folder plus company and product subfolders taken from the assembly
    ''' attributes; the folders are not created here.
    ''' </summary>
    Shared Function GetDataDir() As String
        Dim sDataDir As String = ""

        Try
            sDataDir = Environment.GetFolderPath(CommonApplicationData) & Path.DirectorySeparatorChar & My.Application.Info.CompanyName & Path.DirectorySeparatorChar & My.Application.Info.ProductName
        Catch ex As Exception
            sDataDir = ""
        Finally
            GetDataDir = sDataDir
        End Try
    End Function

    ''' <summary>
    ''' Goes two levels up from the application directory and adds an "SSUtils" subfolder with a
    ''' trailing separator. Example: for C:\a\b\bin the last separator is at 7 and the one before it
    ''' at 5, so the result is C:\a\SSUtils\.
    ''' </summary>
    Shared Function GetSSUtilsFolder() As String
        Dim iPos As Integer = 0
        Dim sPath As String = GetAppDir()

        iPos = InStrRev(sPath, Path.DirectorySeparatorChar)
        iPos = InStrRev(sPath, Path.DirectorySeparatorChar, iPos - 1)
        GetSSUtilsFolder = Left(sPath, iPos) & "SSUtils" & Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Copies an ArrayList into a String array sized to match, returning a status code instead of
    ''' throwing. Only the first element's type is checked; later elements are converted with CStr,
    ''' so non-strings after it become text where a conversion exists. An empty list yields a
    ''' zero-length array, and a Nothing list yields EX_NULL_REFERENCE.
    ''' </summary>
    Shared Function CopyArrListToStrArr(ByRef aSource As ArrayList, ByRef sDestination() As String) As enumSSUtils
        Dim iRet As enumSSUtils = enumSSUtils.SUCCESS

        Try
            Dim i, iUpper As Integer : i = 0
            iUpper = aSource.Count

            If iUpper = 0 Then
                ' Upper bound -1 gives an empty array rather than Nothing.
                ReDim Preserve sDestination(-1)
            Else
                If TypeOf aSource(0) IsNot String Then
                    iRet = enumSSUtils.EX_INCORRECT_ARRAY_TYPE
                    ' Exit Function still runs the Finally block, which returns the error code.
                    Exit Function
                End If

                ReDim Preserve sDestination(iUpper - 1)
                ' Clearing wipes values kept by ReDim Preserve, so the array holds only what is
                ' copied next.
                Array.Clear(sDestination, 0, iUpper)

                iUpper = iUpper - 1

                For i = 0 To iUpper
                    sDestination(i) = CStr(aSource(i))
                Next
            End If
        Catch ex As InvalidCastException
            iRet = enumSSUtils.EX_INCORRECT_ARRAY_TYPE
        Catch ex As NullReferenceException
            iRet = enumSSUtils.EX_NULL_REFERENCE
        Catch ex As Exception
            iRet = enumSSUtils.EX_GENERAL
        Finally
            CopyArrListToStrArr = iRet
        End Try
    End Function

    ''' <summary>
    ''' Replaces the ArrayList's contents with the array's strings. An empty source leaves the
    ''' destination untouched rather than clearing it; a Nothing source, or a Nothing destination
    ''' with a non-empty source, gives EX_NULL_REFERENCE.
    ''' </summary>
    Shared Function CopyStrArrToArrList(ByRef sSource() As String, ByRef aDestination As ArrayList) As enumSSUtils
        Dim iRet As enumSSUtils = enumSSUtils.SUCCESS

        Try
            Dim sItem As String

            If sSource.Length > 0 Then
                aDestination.Clear()

                For Each sItem In sSource
                    aDestination.Add(sItem)
                Next
            End If
        Catch ex As NullReferenceException
            iRet = enumSSUtils.EX_NULL_REFERENCE
        Catch ex As Exception
            iRet = enumSSUtils.EX_GENERAL
        Finally
            CopyStrArrToArrList = iRet
        End Try
    End Function

    ''' <summary>
    ''' Shows the array in a message box, one string per line under the heading sName, or a notice
    ''' when it is empty.
    ''' </summary>
    Shared Sub DisplayStringArr(ByRef sName As String, ByRef aString() As String)
        Dim sStr As String = sName & vbNewLine & vbNewLine
        Dim iMax As Integer = aString.GetUpperBound(0) + 1
        Dim i As Integer

        If iMax < 1 Then
            sStr = sStr & "No strings selected!"
        Else
            iMax = iMax - 1

            For i = 0 To iMax
                sStr = sStr & aString(i) & vbNewLine
            Next
        End If

        MsgBox(sStr)
    End Sub

    ''' <summary>
    ''' ArrayList overload: converts with CopyArrListToStrArr and reuses the array version.
    ''' </summary>
    Shared Sub DisplayStringArr(ByRef sName As String, ByRef aString As ArrayList)
        Dim saStr() As String = Nothing
        CopyArrListToStrArr(aString, saStr)
        DisplayStringArr(sName, saStr)
    End Sub

    ''' <summary>
    ''' Tells whether two string arrays hold the same strings regardless of order, counting
    ''' duplicates: {"b","a"} and {"a","b"} match. Both arrays are sorted in place, so the caller's
    ''' arrays come back reordered. Empty arrays, different lengths and any exception, such as from
    ''' a Nothing argument, all give False.
    ''' </summary>
    Shared Function CompareStringArrays(aLeft() As String, ByRef aRight() As String) As Boolean
        Dim bIsSame As Boolean = False
        Dim n As Integer = 0

        Try
            If (aLeft.Length <= 0 Or aRight.Length <= 0) Then
                Exit Function
            End If

            If aLeft.Length <> aRight.Length Then
                Exit Function
            End If

            ' After sorting, equal collections line up position by position, so one pass settles
            ' the comparison.
            Array.Sort(aLeft)
            Array.Sort(aRight)

            For Each item In aLeft
                If item <> aRight(n) Then Exit Function
                n = n + 1
            Next

            bIsSame = True
        Catch ex As Exception
        Finally
            CompareStringArrays = bIsSame
        End Try
    End Function

    ''' <summary>
    ''' Empties a folder but keeps the folder itself. Subfolders go first, recursively; a failure
    ''' there stops further subfolder deletion and skips the files. File deletion carries on past
    ''' failures, recording EX_FILE_DELETE_FAILED and appending each report to retError.
    ''' </summary>
    Shared Function DeleteFolderContents(ByRef sPath As String, ByRef retError As String, Optional bShowMsgBox As Boolean = False, Optional bLofFileWrite As Boolean = True, Optional bOutputConsole As Boolean = True) As enumSSUtils
        Dim di As DirectoryInfo
        Dim oFiInfo As FileInfo
        Dim oDiInfo As DirectoryInfo
        ' Ensures a trailing separator, e.g. C:\tmp becomes C:\tmp\.
        Dim sDir As String = IIf(Path.DirectorySeparatorChar = Right(sPath, 1), sPath, sPath & Path.DirectorySeparatorChar)
        Dim iRet As enumSSUtils = enumSSUtils.SUCCESS

        di = New DirectoryInfo(sDir)

        Try
            For Each oDiInfo In di.GetDirectories
                oDiInfo.Delete(True)
            Next oDiInfo
        Catch ex As Exception
            iRet = enumSSUtils.EX_DIR_DELETE_FAILED
            retError = ShowErrorEx(ex, "Error deleting folder:" & vbNewLine & vbNewLine & Box(di.FullName), bShowMsgBox, bLofFileWrite, bOutputConsole)
        End Try

        If iRet = enumSSUtils.SUCCESS Then
            For Each oFiInfo In di.GetFiles
                Try
                    oFiInfo.Delete()
                Catch ex As Exception
                    iRet = enumSSUtils.EX_FILE_DELETE_FAILED
                    retError = retError & ShowErrorEx(ex, oFiInfo.FullName, bShowMsgBox, bLofFileWrite, bOutputConsole)
                End Try
            Next oFiInfo
        End If

        DeleteFolderContents = iRet
    End Function

    ''' <summary>
    ''' Writes a string to a text file. An existing file is deleted first when bOverwrite is set;
    ''' otherwise EX_FILE_EXISTS is returned and the file is left alone. Failures are reported
    ''' through ShowErrorEx and return EX_FILE_WRITE.
    ''' </summary>
    Shared Function FileTextWrite(ByRef sFilename As String, ByRef sStr As String, Optional bOverwrite As Boolean = False, Optional bShowMsg As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As enumSSUtils
        Dim iRet As enumSSUtils = enumSSUtils.SUCCESS

        Try
            If IO.File.Exists(sFilename) Then
                If bOverwrite Then
                    IO.File.Delete(sFilename)
                Else
                    iRet = enumSSUtils.EX_FILE_EXISTS
                    ' The Finally block still runs and returns the code.
                    Exit Function
                End If
            End If

            ' A StreamWriter given only a path creates the file and writes UTF-8.
            Dim swWriter As StreamWriter = New StreamWriter(sFilename)

            swWriter.Write(sStr)
            swWriter.Close()
        Catch ex As Exception
            ShowErrorEx(ex, "Error occurred writing to text file: " & vbNewLine & vbNewLine & Box(sFilename), bShowMsg, bLogFileWrite, bOutputConsole)
            iRet = enumSSUtils.EX_FILE_WRITE
        Finally
            FileTextWrite = iRet
        End Try
    End Function

    ''' <summary>
    ''' Reads a whole text file into sStr; on failure sStr keeps its previous value.
    ''' </summary>
    Shared Function FileTextRead(ByRef sFilename As String, ByRef sStr As String, Optional bShowMsg As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As enumSSUtils
        Dim iRet As enumSSUtils = enumSSUtils.SUCCESS

        Try
            sStr = IO.File.ReadAllText(sFilename)
        Catch ex As Exception
            ShowErrorEx(ex, "Error occurred reading from text file: " & vbNewLine & vbNewLine & Box(sFilename), bShowMsg, bLogFileWrite, bOutputConsole)
            ' A read failure reports EX_FILE_READ.
            iRet = enumSSUtils.EX_FILE_READ
        Finally
            FileTextRead = iRet
        End Try
    End Function

    ''' <summary>
    ''' Binary counterpart of FileTextWrite with the same overwrite rule and return codes; the
    ''' existence check decides before FileMode.Create could truncate anything.
    ''' </summary>
    Shared Function FileBinaryWrite(ByRef sFilename As String, ByRef cBin As Byte(), Optional bOverwrite As Boolean = False, Optional bShowMsg As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As enumSSUtils
        Dim iRet As enumSSUtils = enumSSUtils.SUCCESS

        Try
            If IO.File.Exists(sFilename) Then
                If bOverwrite Then
                    IO.File.Delete(sFilename)
                Else
                    iRet = enumSSUtils.EX_FILE_EXISTS
                    Exit Function
                End If
            End If

            Dim fileObject As FileStream = New FileStream(sFilename, FileMode.Create, FileAccess.Write)
            fileObject.Write(cBin, 0, cBin.Length)
            fileObject.Close()
        Catch ex As Exception
            ShowErrorEx(ex, "Error occurred writing to binary file: " & vbNewLine & vbNewLine & Box(sFilename), bShowMsg, bLogFileWrite, bOutputConsole)
            iRet = enumSSUtils.EX_FILE_WRITE
        Finally
            FileBinaryWrite = iRet
        End Try
    End Function

    ''' <summary>
    ''' Reads a whole file into cBin. A missing file returns EX_FILE_NOT_FOUND without any message
    ''' or log; other failures are reported and return EX_FILE_READ, leaving cBin unchanged.
    ''' </summary>
    Shared Function FileBinaryRead(ByRef sFilename As String, ByRef cBin() As Byte, Optional bShowMsg As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As enumSSUtils
        Dim iRet As enumSSUtils = enumSSUtils.SUCCESS

        Try
            If Not File.Exists(sFilename) Then
                iRet = enumSSUtils.EX_FILE_NOT_FOUND
                Exit Function
            End If

            cBin = System.IO.File.ReadAllBytes(sFilename)
        Catch ex As Exception
            ShowErrorEx(ex, "Error occurred reading from binary file: " & vbNewLine & vbNewLine & Box(sFilename), bShowMsg, bLogFileWrite, bOutputConsole)
            iRet = enumSSUtils.EX_FILE_READ
        Finally
            FileBinaryRead = iRet
        End Try
    End Function

    ''' <summary>
    ''' Replaces every non-overlapping occurrence of one string's UTF-8 bytes in a byte array with
    ''' another string's bytes and returns a new array. Scanning runs left to right and a match
    ''' consumes its bytes. Example: source "abcab", find "ab", replace "X": position 0 matches and
    ''' writes X, the scan jumps to 2, copies "c", position 3 matches, giving "XcX". An empty
    ''' replacement deletes the matches.
    ''' </summary>
    Shared Function ReplaceStringInBinaryArray(ByRef aSrc() As Byte, ByVal sFind As String, ByVal sReplace As String, ByVal ctCompareType As enumCompareType) As Byte()
        Dim aReplaced() As Byte = Nothing
        Dim aFind() As Byte = Nothing
        Dim aRep() As Byte = Nothing
        Dim n As Integer = 0

        Try
            If sFind.Length <= 0 Then
                Exit Try
            End If

            ' Only ctUTF8 sets the byte patterns; any other compare type leaves aFind Nothing, the
            ' next lines throw, and the source comes back unchanged.
            Select Case ctCompareType
                Case enumCompareType.ctUTF8
                    aFind = System.Text.Encoding.UTF8.GetBytes(sFind)
                    aRep = System.Text.Encoding.UTF8.GetBytes(sReplace)
            End Select

            Dim iSrcBufUpper As Integer = aSrc.Length - 1
            Dim iFindBufUpper As Integer = aFind.Length - 1
            Dim iRepBufLen As Integer = aRep.Length
            Dim iSourceBufPos As Integer = 0
            Dim iFindBufPos As Integer = 0
            Dim iMatchBufPos As Integer = 0
            Dim iDataBufPos As Integer = 0

            ' Output capacity is the larger of the source length (for few or no matches) and
            ' (source length / pattern length + 1) times the replacement length (at least 1), plus
            ' one because ReDim takes an upper bound. Example: 10 source bytes, a 2-byte pattern
            ' and a 3-byte replacement give (5 + 1) * 3 = 18, so 19 bytes.
            ReDim aReplaced(CInt(Math.Max(aSrc.Length, (aSrc.Length / aFind.Length + 1) * CInt(IIf(aRep.Length <= 1, 1, aRep.Length)))))

            ' The loop variable is advanced inside the body on a match, so the For step then moves
            ' past the matched bytes.
            For iSourceBufPos = 0 To iSrcBufUpper
                ' Both branches end in Exit For, so this loop only ever looks at the first pattern
                ' byte.
                For iFindBufPos = 0 To iFindBufUpper
                    If aSrc(iSourceBufPos + iFindBufPos) <> aFind(iFindBufPos) Then
                        aReplaced(n) = aSrc(iSourceBufPos + iFindBufPos)
                        n = n + 1
                        Exit For
                    Else
                        iDataBufPos = iSourceBufPos + iFindBufPos
                        For iMatchBufPos = 0 To iFindBufUpper
                            ' The bounds test ends a match that would run past the end, so a
                            ' partial pattern at the very end is copied as plain bytes.
                            If iDataBufPos + iMatchBufPos > iSrcBufUpper OrElse aSrc(iDataBufPos + iMatchBufPos) <> aFind(iMatchBufPos) Then
                                Exit For
                            End If
                        Next

                        ' iMatchBufPos equals the pattern length only when the inner loop ran to
                        ' completion without a mismatch.
                        If iMatchBufPos = iFindBufUpper + 1 Then ' shazbot dicovered
                            If iRepBufLen < 1 Then
                                ' Skipping the pattern without writing anything removes the match;
                                ' the For step adds the final 1.
                                iSourceBufPos = iSourceBufPos + iFindBufUpper
                                Exit For ' can't move a zero length data blob
                            Else
                                System.Buffer.BlockCopy(aRep, 0, aReplaced, n, iRepBufLen)
                                n = n + iRepBufLen
                                iSourceBufPos = iSourceBufPos + iFindBufUpper

                                Exit For
                            End If
                        Else
                            ' A partial match copies the current byte once and moves on.
                            aReplaced(n) = aSrc(iSourceBufPos)
                            n = n + 1
                            Exit For
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            aReplaced = Nothing
        Finally
            ' When no buffer was allocated (an empty pattern) or an exception was caught, the
            ' caller gets the source array itself back.
            If aReplaced Is Nothing Then
                aReplaced = aSrc
            Else
                ' Trims to the n bytes written; n of 0 gives an empty array.
                ReDim Preserve aReplaced(n - 1)
            End If

            ReplaceStringInBinaryArray = aReplaced
        End Try
    End Function

    ''' <summary>
    ''' Opens a file with its default shell action in a normal window; the name is quoted so paths
    ''' with spaces stay whole. Returns the raw ShellExecute result, which Win32 defines as greater
    ''' than 32 on success.
    ''' </summary>
    Shared Function OpenLocFile(ByVal sFilename As String) As Long
        Dim sQuoted As String = Chr(34) & sFilename & Chr(34)

        OpenLocFile = ShellExecute(0, Nothing, sQuoted, Nothing, Nothing, 1)
    End Function

    ''' <summary>
    ''' Starts a file through Process.Start with a chosen verb, window style and arguments; the verb
    ''' only applies when the shell is used. Returns False, after reporting, if starting fails.
    ''' </summary>
    Shared Function OpenLocFile(ByVal sFilename As String, ByVal sVerb As String, winStyle As ProcessWindowStyle, Optional bUseShellExe As Boolean = True, Optional sCLP As String = "", Optional bShowMsgBox As Boolean = False, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As Boolean
        Dim bRet As Boolean = True
        Dim sQuoted As String = Chr(34) & sFilename & Chr(34)
        Dim psiStartInfo As ProcessStartInfo

        Try
            psiStartInfo = New ProcessStartInfo With {
                .Verb = sVerb,
                .Arguments = sCLP,
                .WindowStyle = winStyle,
                .FileName = sQuoted,
                .UseShellExecute = bUseShellExe
            }
            Process.Start(psiStartInfo)
        Catch ex As Exception
            ShowErrorEx(ex, "Error launching:" & vbNewLine & vbNewLine & "File:" & vbTab & Box(sFilename) & vbNewLine & "Params:" & vbTab & Box(sCLP), bShowMsgBox, bLogFileWrite, bOutputConsole)
            bRet = False
        Finally
            OpenLocFile = bRet
        End Try
    End Function

    ''' <summary>
    ''' Runs the command interpreter named by COMSPEC with sCLP as its arguments, through the shell
    ''' so that the "runas" verb can request elevation when bRunAsAdmin is set. A refused elevation
    ''' or any launch failure is reported and returns False; the process is not waited on.
    ''' </summary>
    Shared Function OpenLocCMD(ByVal sCLP As String, Optional bRunAsAdmin As Boolean = False, Optional bShowMsgBox As Boolean = False, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As Boolean
        Dim bRet As Boolean = True
        Dim sComSpec As String = ""
        Dim psiStartInfo As ProcessStartInfo

        Try
            sComSpec = Environment.GetEnvironmentVariable("COMSPEC")
            psiStartInfo = New ProcessStartInfo With {
                .Verb = CStr(IIf(bRunAsAdmin, "runas", "open")),
                .Arguments = sCLP,
                .WindowStyle = ProcessWindowStyle.Normal,
                .FileName = sComSpec,
                .UseShellExecute = True
            }
            Process.Start(psiStartInfo)
        Catch ex As Exception
            ShowErrorEx(ex, "Error launching command line:" & vbNewLine & vbNewLine & "File:" & vbTab & Box(sComSpec) & vbNewLine & "Params:" & vbTab & Box(sCLP), bShowMsgBox, bLogFileWrite, bOutputConsole)
            bRet = False
        Finally
            OpenLocCMD = bRet
        End Try
    End Function

    ''' <summary>
    ''' Opens a URL with the shell's open verb, normally in the default browser; returns the
    ''' ShellExecute result.
    ''' </summary>
    Shared Function OpenLocURL(ByVal sURL As System.Uri) As Long
        OpenLocURL = ShellExecute(0, "open", sURL.ToString, Nothing, Nothing, 1)
    End Function

    ''' <summary>
    ''' The "mailto:" prefix makes the shell hand the address to the default mail handler.
    ''' </summary>
    Shared Function OpenLocMailTo(ByVal sAddr As String) As Integer
        OpenLocMailTo = ShellExecute(0, Nothing, "mailto:" & sAddr, Nothing, Nothing, 1)
    End Function

    ''' <summary>
    ''' Today's date formatted by sFmtSpec, with the separator before it by default or after it when
    ''' bPrepend is set; the defaults give "_" followed by eight digits.
    ''' </summary>
    Shared Function FmtFileDate(Optional sFmtSpec As String = "yyyyMMdd", Optional ByVal sSeparator As String = "_", Optional ByVal bPrepend As Boolean = False) As String
        FmtFileDate = IIf(bPrepend, Strings.Format(Date.Today, sFmtSpec) & sSeparator, sSeparator & Strings.Format(Date.Today, sFmtSpec))
    End Function

    ''' <summary>
    ''' Finds the first unused numbered name, counting up from iStart: folder, prefix, separator,
    ''' number zero-padded to iLen digits, then the extension. Example: iLen 2 with pre01.txt and
    ''' pre02.txt present gives ...\pre03.txt. Numbers that outgrow iLen digits are simply written
    ''' wider. With bReserveFile a one-byte file is created to claim the name.
    ''' </summary>
    Shared Function FindNextFilename(sPath As String, sFilenamePre As String, sFilenameExt As String, Optional sSeparator As String = "", Optional iLen As Integer = 2, Optional iStart As Integer = 1, Optional bReserveFile As Boolean = False) As String
        Dim sFilename As String = ""
        Dim sFmt As String = ""
        Dim i As Integer = iStart
        Dim bFound As Boolean = False

        ' Format mask of iLen zeros, e.g. "00", which pads 3 to "03".
        sFmt = PadRight("", iLen, "0")

        Do
            sFilename = sPath & Path.DirectorySeparatorChar & sFilenamePre & sSeparator & Strings.Format(i, sFmt) & "." & sFilenameExt
            If File.Exists(sFilename) = False Then
                bFound = True
                Exit Do
            Else
                i = i + 1
            End If
        Loop Until bFound = True

        If bFound = False Then
            sFilename = ""
        Else
            If bReserveFile Then
                ' fileData(0) declares one element, so the placeholder file holds a single zero
                ' byte.
                Dim fileData(0) As Byte
                File.WriteAllBytes(sFilename, fileData)
            End If
        End If

        FindNextFilename = sFilename
    End Function

    ''' <summary>
    ''' Finds the name just above the highest existing number by counting down from the largest
    ''' iLen-digit value and stopping at the first file that exists. Example: iLen 2 with pre01 and
    ''' pre02 present: 99 down to 03 are free, 02 exists, so pre03 is returned. If none exist the
    ''' iStart name is returned; if the top number exists, or the folder is missing, the result is
    ''' empty.
    ''' </summary>
    Shared Function FindHighestFilename(ByVal sPath As String, ByVal sFilenamePre As String, sFilenameExt As String, Optional bPrepend As Boolean = False, Optional iOffset As Integer = 0, Optional sSeparator As String = "", Optional iLen As Integer = 2, Optional iStart As Integer = 1, Optional bReserveFile As Boolean = False) As String
        Dim sRet As String = ""
        Dim sCandidate As String
        Dim sFmt As String = ""
        ' A string of iLen nines converted to Integer, e.g. 99 for iLen 2.
        Dim iMax As Integer = PadRight("", iLen, "9")
        Dim bFound As Boolean = False

        sFmt = PadRight("", iLen, "0")

        If Directory.Exists(sPath) Then
            Do
                sCandidate = sRet
                If bPrepend Then
                    Dim sPrefix As String = Strings.Format(iMax, sFmt)
                    ' With bPrepend the number goes in front at offset 0 as number, separator,
                    ' prefix; otherwise it is inserted into the prefix at iOffset and the
                    ' separator follows, e.g. prefix "ab", offset 1, separator "_", number 99
                    ' gives "a99b_".
                    Dim sPrepend As String = If(iOffset = 0, sPrefix & sSeparator & sFilenamePre, sFilenamePre.Insert(iOffset, sPrefix) & sSeparator)

                    ' With a nonzero offset the separator is also put in front of the file name.
                    sRet = If(iOffset = 0, sPath & Path.DirectorySeparatorChar & sPrepend & "." & sFilenameExt, sPath & Path.DirectorySeparatorChar & sSeparator & sPrepend & "." & sFilenameExt)
                Else
                    sRet = sPath & Path.DirectorySeparatorChar & sFilenamePre & sSeparator & Strings.Format(iMax, sFmt) & "." & sFilenameExt
                End If

                If Not (File.Exists(sRet)) Then
                    ' Remembers the lowest free name seen so far, which becomes the result once an
                    ' existing file is hit.
                    sCandidate = sRet
                Else
                    sRet = sCandidate
                    bFound = True
                    Exit Do
                End If

                iMax = iMax - 1

                ' Below iStart the scan ends and the last free name built is the result.
                If iMax < iStart Then
                    bFound = True
                    Exit Do
                End If
            Loop Until bFound = True

            If bFound = False Then
                sRet = ""
            Else
                If bReserveFile Then
                    Dim fileData(0) As Byte
                    File.WriteAllBytes(sRet, fileData)
                End If
            End If
        End If

        FindHighestFilename = sRet
    End Function

    ''' <summary>
    ''' Picks one base name free for every extension in the list, for sets of files that share a
    ''' name. Each extension gets FindHighestFilename's result without reserving; the largest wins,
    ''' since every number above an extension's highest existing file is free for it. Example: .a
    ''' highest 05 and .b highest 02 give 06 and 03, so 06 is used. The returned path has no
    ''' extension.
    ''' </summary>
    Shared Function FindHighestFilenameArr(ByVal sPath As String, ByVal sFilenamePre As String, aFilenameExt As ArrayList, Optional bPrepend As Boolean = False, Optional iOffset As Integer = 0, Optional sSeparator As String = "", Optional iLen As Integer = 2, Optional iStart As Integer = 1, Optional bReserveFile As Boolean = False, Optional bShowMsgBox As Boolean = False, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As String
        Dim aName As New ArrayList
        Dim sFilename As String = ""
        Dim sExt As String

        Try
            For Each sExt In aFilenameExt
                sFilename = FindHighestFilename(sPath, sFilenamePre, sExt, bPrepend, iOffset, sSeparator, iLen, iStart, False)
                If sFilename <> "" Then
                    aName.Add(sPath & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(sFilename))
                End If
            Next

            sFilename = ""

            ' Every extension must have produced a name, or no common name is offered.
            If aName.Count > 0 And aName.Count = aFilenameExt.Count Then
                aName.Sort()

                ' Zero-padded numbers of equal width sort in numeric order, so the last entry has
                ' the highest number.
                sFilename = aName.Item(aName.Count - 1)

                If bReserveFile Then
                    For Each sExt In aFilenameExt
                        Dim fileData(0) As Byte
                        File.WriteAllBytes(sFilename & "." & sExt, fileData)
                    Next
                End If
            End If
        Catch ex As Exception
            ShowErrorEx(ex, "Error creating filenames in:" & vbNewLine & vbNewLine & Box(sPath), bShowMsgBox, bLogFileWrite, bOutputConsole)
            sFilename = ""
        Finally
            FindHighestFilenameArr = sFilename
        End Try
    End Function

    ''' <summary>
    ''' Returns the name of the last subfolder of sPath in sorted order, without the parent path;
    ''' empty when there are none or listing fails.
    ''' </summary>
    Shared Function FindHighestFolderName(ByVal sPath As String, Optional bShowMsgBox As Boolean = False, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As String
        Dim sFolderExisting As String = ""
        Dim aDirs As New ArrayList
        Dim aFolders As List(Of String) = Nothing

        Try
            aFolders = New List(Of String)(System.IO.Directory.GetDirectories(sPath))

            If aFolders.Count > 0 Then
                aFolders.Sort()
            End If
        Catch ex As Exception
            ShowErrorEx(ex, "Error finding sub folders of:" & vbNewLine & vbNewLine & Box(sPath), bShowMsgBox, bLogFileWrite, bOutputConsole)
        Finally
            Try
                ' aFolders is still Nothing if listing failed; the inner Catch turns that into an
                ' empty result.
                If aFolders.Count > 0 Then
                    sFolderExisting = aFolders.Item(aFolders.Count - 1).Replace(sPath & Path.DirectorySeparatorChar, "")
                End If
            Catch ex As Exception
            End Try
        End Try

        FindHighestFolderName = sFolderExisting
    End Function

    Shared Function Bracketed(ByVal sStr As String) As String
        Bracketed = "[" & sStr & "]"
    End Function

    ''' <summary>
    ''' Wraps text in square brackets, then pads with spaces, then adds prefix and suffix outside
    ''' the padding. Example: Box("x", 1, 0, "A:") gives "A: [x]".
    ''' </summary>
    Shared Function Box(ByVal sStr As String, Optional LeadingSpaces As Integer = 0, Optional TrailingSpaces As Integer = 0, Optional Prefix As String = "", Optional Suffix As String = "") As String
        Box = "[" & sStr & "]"

        If LeadingSpaces > 0 Then
            Box = StrDup(LeadingSpaces, " ") & Box
        End If

        If TrailingSpaces > 0 Then
            Box = Box & StrDup(TrailingSpaces, " ")
        End If

        If Prefix <> "" Then
            Box = Prefix & Box
        End If

        If Suffix <> "" Then
            Box = Box & Suffix
        End If
    End Function

    ''' <summary>
    ''' Left-pads to iSize with the first character of sChar, e.g. PadLeft("7", 3, "0") gives "007";
    ''' longer text is returned unchanged, not cut.
    ''' </summary>
    Shared Function PadLeft(ByVal sText As String, ByVal iSize As Integer, Optional ByVal sChar As String = " ") As String
        If Len(sChar) = 0 Then sChar = " "

        Dim s As String

        If Len(sText) >= iSize Then
            s = sText
        Else
            s = New String(CChar(sChar), iSize)
            s = Mid$(s, 1, iSize - Len(sText)) & sText
        End If
        PadLeft = s
    End Function

    ''' <summary>
    ''' Right-pad counterpart; the numbered-filename methods use it to build strings of zeros and
    ''' nines from an empty text.
    ''' </summary>
    Shared Function PadRight(ByVal sText As String, ByVal iSize As Integer, Optional ByVal sChar As String = " ") As String
        If Len(sChar) = 0 Then sChar = " "

        Dim s As String
        If Len(sText) >= iSize Then
            s = sText
        Else
            s = New String(CChar(sChar), iSize)
            s = sText & Mid$(s, 1, iSize - Len(sText))
        End If
        PadRight = s
    End Function

    Public Shared Function GetAppNameAndVersion(Optional bAddVersion As Boolean = False) As String
        ' Gives "Company: Product", plus ", v" and the four-part assembly version when requested.
        GetAppNameAndVersion = My.Application.Info.CompanyName & ": " & My.Application.Info.ProductName & IIf(bAddVersion, ", v" & Assembly.GetExecutingAssembly().GetName().Version.ToString, "")
    End Function

    Public Shared Function GetAppVersion() As String
        GetAppVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString
    End Function

    Shared Function GetAppFullPath() As String
        ' Location of the executing assembly, the file this class is compiled into.
        GetAppFullPath = Assembly.GetExecutingAssembly().Location
    End Function

    Public Shared Function GetSSRightsReserved() As String
        ' Uses the current year at call time.
        GetSSRightsReserved = "All Rights Reserved (C) " & Strings.Format(Now, "yyyy") & " " & My.Application.Info.CompanyName
    End Function

    ''' <summary>
    ''' Copies a file to a backup. When sBackupFilename is empty, a name is generated in sDstFolder
    ''' from the source name, "_", today's date and a two-digit counter from FindNextFilename, e.g.
    ''' report.txt becomes report_yyyyMMdd01.txt, and it is passed back through sBackupFilename. A
    ''' name given by the caller is used as the full destination as it stands. Returns 0 or the Err
    ''' number, and always logs the backup name.
    ''' </summary>
    Public Shared Function BackupFile(ByVal sSrcFilename As String, ByVal sDstFolder As String, ByRef sBackupFilename As String, Optional ByVal sFileExt As String = "", Optional ByVal bOverwrite As Boolean = False, Optional ByVal bShowMsg As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As Long
        Dim iRet As Long = 0
        Dim sFilename As String = sBackupFilename

        Try
            If sBackupFilename = "" Then
                sFilename = Path.GetFileNameWithoutExtension(sSrcFilename) & FmtFileDate("yyyyMMdd", "_")
                ' The source extension has its dot removed because FindNextFilename adds its own.
                sFileExt = If(sFileExt = "", Replace(Path.GetExtension(sSrcFilename), ".", ""), sFileExt)
                sFilename = FindNextFilename(sDstFolder, sFilename, sFileExt)
                sBackupFilename = sFilename
            End If

            ' With bOverwrite False, an existing target raises an exception and is reported as an
            ' error.
            File.Copy(sSrcFilename, sFilename, bOverwrite)
        Catch ex As Exception
            ShowErrorEx(ex, "An error occurred in BackupFile:" & vbNewLine & vbNewLine &
                     "Source Filename:" & vbNewLine & Box(sSrcFilename) & vbNewLine & vbNewLine &
                     "Destination Folder:" & vbNewLine & Box(sDstFolder) & vbNewLine & vbNewLine &
                     "Backup Filename:" & vbNewLine & Box(sFilename), bShowMsg, bLogFileWrite, bOutputConsole)
            iRet = Err.Number
        Finally
            ' Logged in Finally, so a failed backup is recorded too.
            LogFileWrite(BCK_FILENAME & Box(sFilename, 1), True, True, True, True)
            BackupFile = iRet
        End Try
    End Function

    ''' <summary>
    ''' Moves a backup file back over the source: the source is deleted, the backup copied to its
    ''' place and then deleted. Errors are always logged and return the Err number; otherwise 0.
    ''' </summary>
    Public Shared Function RestoreFile(ByVal sFilename As String, ByVal sSrcFilename As String, Optional ByVal bShowMsg As Boolean = True) As Long
        Dim iRet As Long = 0

        Try
            If File.Exists(sSrcFilename) Then
                File.Delete(sSrcFilename)
            End If

            File.Copy(sFilename, sSrcFilename)
            File.Delete(sFilename)
        Catch ex As Exception
            ShowErrorEx(ex, "An error occurred restoring the Backup File to the Source File:" & vbNewLine & vbNewLine & "Backup Filename:" & vbNewLine & Box(sFilename) & vbNewLine & vbNewLine & "Source Filename:" & vbNewLine & Box(sSrcFilename), bShowMsg, True, False)
            iRet = Err.Number
        Finally
            RestoreFile = iRet
        End Try
    End Function

    ''' <summary>
    ''' Tests a file name by creating the file, writing one character and deleting it. An existing
    ''' file counts as valid without being touched; any exception gives False. Folders on the path
    ''' must already exist.
    ''' </summary>
    Public Shared Function IsValidFilename(ByVal sFilename As String) As Boolean
        Try
            If File.Exists(sFilename) = True Then
                Return True
            End If

            Dim swWriter As StreamWriter = New StreamWriter(sFilename)
            swWriter.Write("1")
            swWriter.Close()
            File.Delete(sFilename)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Classifies a path with enum codes: an existing directory, an existing file, or
    ''' EX_INVALID_PATH for anything else; SUCCESS is never returned.
    ''' </summary>
    Public Shared Function IsValidPath(ByVal sPath As String) As enumSSUtils
        If (Directory.Exists(sPath)) Then
            Return enumSSUtils.EX_DIRECTORY_EXISTS
        ElseIf (File.Exists(sPath)) Then
            Return enumSSUtils.EX_FILE_EXISTS
        Else
            Return enumSSUtils.EX_INVALID_PATH
        End If
    End Function

    Shared Function GetMachineName() As String
        Dim sMach As String = ""

        Try
            sMach = Environment.MachineName
        Catch ex As Exception
            sMach = ""
        Finally
            GetMachineName = sMach
        End Try
    End Function

    ''' <summary>
    ''' Current Windows account name. With bRemoveMachineName, a "MACHINE\" prefix matching this
    ''' computer is removed, so local accounts come back bare while domain accounts keep their
    ''' domain prefix.
    ''' </summary>
    Shared Function GetUserName(Optional bRemoveMachineName As Boolean = True) As String
        Dim sUser As String = ""

        Try
            sUser = WindowsIdentity.GetCurrent().Name
            sUser = IIf(bRemoveMachineName, sUser.Replace(GetMachineName() & "\", ""), sUser)
        Catch ex As Exception
            sUser = ""
        Finally
            GetUserName = sUser
        End Try
    End Function

    ''' <summary>
    ''' String form of the current user's security identifier, or empty on failure.
    ''' </summary>
    Shared Function GetUserSID() As String
        Dim sSID As String = ""

        Try
            sSID = WindowsIdentity.GetCurrent().User.Value
        Catch ex As Exception
            sSID = ""
        Finally
            GetUserSID = sSID
        End Try
    End Function

    Shared Function GetGUID() As String
        ' The 36-character hyphenated form, in upper case.
        GetGUID = System.Guid.NewGuid().ToString().ToUpper()
    End Function

    ''' <summary>
    ''' Looks up a shell folder through SHGetFolderPath: each Boolean ORs its own flag bit into the
    ''' folder id, SHGFP_TYPE selects the current or default location, and the path is read from a
    ''' MAX_LENGTH buffer. The API's result code is only printed to the console, so a failed lookup
    ''' shows up as an empty string.
    ''' </summary>
    Shared Function GetFolderPath(ByRef MyHandle As IntPtr, ByVal csidl As enumCSIDL, ByVal SHGFP_TYPE As Long, ByVal bPerUserInit As Boolean, ByVal bNonAliasPIDL As Boolean, ByVal bUnverifiedPath As Boolean) As String
        Dim sPathBuff As New StringBuilder(CInt(MAX_LENGTH))
        Dim lngOptions As Long

        If bPerUserInit Then
            lngOptions = lngOptions Or &H800
        End If

        If bNonAliasPIDL Then
            lngOptions = lngOptions Or &H1000
        End If

        If bUnverifiedPath Then
            lngOptions = lngOptions Or &H4000
        End If

        Console.WriteLine(SHGetFolderPath(CType(MyHandle, Long), csidl Or lngOptions, CType(0, Long), SHGFP_TYPE, sPathBuff))
        GetFolderPath = sPathBuff.ToString().Trim
    End Function

    ''' <summary>
    ''' Managed lookup for the standard Environment.SpecialFolder values.
    ''' </summary>
    Shared Function GetFolderPath(ByVal folder As Environment.SpecialFolder) As String
        Return Environment.GetFolderPath(folder)
    End Function

    Shared Function GetDomainNameFromEmailAddr(ByVal sEmailAddr As String) As String
        Dim sDomain As String

        Try
            sDomain = Mid(sEmailAddr, sEmailAddr.IndexOf("@", StringComparison.Ordinal) + 2)
        Catch ex As Exception
            sDomain = ""
        End Try

        Return sDomain
    End Function

    ''' <summary>
    ''' Matches the whole string: letters, digits, "_", "-" and "." before "@", then dotted labels
    ''' ending in a two- or three-letter top level, or a dotted IPv4 address with parts up to 255.
    ''' Empty or Nothing gives False, since VB compares Nothing equal to "".
    ''' </summary>
    Shared Function IsValidEmail(ByVal sEmailAddr As String) As Boolean
        Dim bIsValid As Boolean = False
        Dim sEMailFormula As Regex = New Regex("^([a-zA-Z0-9_\-\.]+)@(([a-zA-Z0-9-]+(\.[a-zA-Z0-9-]+)*(\.[a-zA-Z]{2,3}))|(([01]?\d\d?|2[0-4]\d|25[0-5])\.){3}([01]?\d\d?|25[0-5]|2[0-4]\d))$")

        If sEmailAddr = "" Then
            bIsValid = False
        Else
            bIsValid = sEMailFormula.IsMatch(sEmailAddr)
        End If

        IsValidEmail = bIsValid
    End Function

    ''' <summary>
    ''' Returns every address-like substring in order of appearance, duplicates kept; the top level
    ''' may be two to five letters. No match gives an empty array, since ReDim with upper bound -1
    ''' makes zero elements.
    ''' </summary>
    Shared Function ExtractEmailAddressesFromString(source As String) As String()
        Dim matches As MatchCollection
        Dim emailAddresses() As String, i As Integer

        matches = Regex.Matches(source, "([a-zA-Z0-9_\-\.]+)@([a-zA-Z0-9_\-\.]+)\.([a-zA-Z]{2,5})")
        ReDim emailAddresses(matches.Count - 1)

        For i = 0 To emailAddresses.Length - 1
            emailAddresses(i) = matches(i).Value
        Next

        Return emailAddresses
    End Function

    Shared Function MakeSearchCriteria(ByVal sColumn As String, ByVal sSearchValue As String) As String
        ' Builds a filter text such as Name = "x", with the value in double quotes.
        MakeSearchCriteria = sColumn & " = " & Chr(34) & sSearchValue & Chr(34)
    End Function

    Shared Function GetSecondsFrom1970() As Long
        ' Counts from midnight 1970 to the local clock, so it differs from UTC-based Unix time by
        ' the local offset.
        GetSecondsFrom1970 = DateDiff(DateInterval.Second, #1/1/1970 12:00:00 AM#, System.DateTime.Now)
    End Function

    ''' <summary>
    ''' Random text of the given length. The letter sets leave out lowercase "l" and uppercase "I".
    ''' NextDouble is below 1, so the index stays between 0 and length minus 1.
    ''' </summary>
    Shared Function GetRandomString(ByVal size As Integer, Optional bIncludeNumbers As Boolean = True) As String
        Dim builder As New StringBuilder()
        Dim oRandom As New Random()
        Dim sChars As String = IIf(bIncludeNumbers, "abcdefghijkmnopqrstuvwxyzABCDEFGHJKLMNOPQRSTUVWXYZ0123456789", "abcdefghijkmnopqrstuvwxyzABCDEFGHJKLMNOPQRSTUVWXYZ")
        Dim i As Integer

        For i = 1 To size
            builder.Append(sChars(CInt(Fix(sChars.Length * oRandom.NextDouble()))))
        Next

        GetRandomString = builder.ToString()
    End Function

    ''' <summary>
    ''' Downloads a page with an HTTP GET and returns its body as text, or an empty string after
    ''' reporting a failure; the response is closed in Finally.
    ''' </summary>
    Shared Function GetPageAsString(ByVal sAddress As String, Optional bShowMsgBox As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As String
        Dim resp As HttpWebResponse = Nothing
        Dim page As String = ""

        Try
            resp = DirectCast(DirectCast(WebRequest.Create(New Uri(sAddress)), HttpWebRequest).GetResponse(), HttpWebResponse)
            page = (New StreamReader(resp.GetResponseStream())).ReadToEnd()
        Catch ex As Exception
            ShowErrorEx(ex, "Error getting page request response:" & vbNewLine & vbNewLine & Box(sAddress), bShowMsgBox, bLogFileWrite, bOutputConsole)
        Finally
            If Not resp Is Nothing Then
                resp.Close()
            End If

            GetPageAsString = page
        End Try
    End Function

    ''' <summary>
    ''' Copies the source to a different destination when one is given, with the usual overwrite
    ''' rule; with no destination the file is left as it is. Returns 0 or the Err number and always
    ''' logs both names.
    ''' </summary>
    Shared Function FileDateChangeFromAccessDate(sSrcFilename As String, Optional sDstFilename As String = "", Optional bOverwrite As Boolean = False, Optional bShowMsg As Boolean = True, Optional bLogFileWrite As Boolean = True, Optional bOutputConsole As Boolean = True) As Long
        Dim ret As Long = 0, dt As Date

        If sDstFilename = "" Then sDstFilename = sSrcFilename

        Try
            If sDstFilename <> sSrcFilename Then
                System.IO.File.Copy(sSrcFilename, sDstFilename, bOverwrite)
            End If

            dt = SSUtils.BAD_DATE
        Catch ex As Exception
            ShowErrorEx(ex, "An error occurred in FileDateChangeFromAccessDate:" & vbNewLine & vbNewLine &
                     "Source Filename:" & vbNewLine & Box(sSrcFilename) & vbNewLine & vbNewLine &
                     "Destination Filename:" & vbNewLine & Box(sDstFilename), bShowMsg, bLogFileWrite, bOutputConsole)
            ret = Err.Number
        Finally
            LogFileWrite("Source Filename:" & vbNewLine & Box(sSrcFilename) & vbNewLine & vbNewLine &
                             "Destination Filename:" & vbNewLine & Box(sDstFilename, 1), True, True, True, True)
            FileDateChangeFromAccessDate = ret
        End Try
    End Function

    ''' <summary>
    ''' Smallest of the arguments through LINQ; with no arguments Min throws
    ''' InvalidOperationException.
    ''' </summary>
    Shared Function Min(ParamArray aNums() As Integer) As Integer
        Return aNums.Min()
    End Function

    ''' <summary>
    ''' Largest of the arguments; the same empty-argument rule applies.
    ''' </summary>
    Shared Function Max(ParamArray aNums() As Integer) As Integer
        Return aNums.Max()
    End Function
End Class
