Option Compare Text

Public Class SSUtils
    #Region "Declarations"

    Public Const ERR_LOG_FILE_APP As String = "Unable to locate the application log file:"

    ''' <summary>
    ''' Label strings put before file and folder names in error and log messages, as BackupFile and
    ''' FileDateChangeFromAccessDate do with the source, destination and backup labels.
    ''' </summary>
    Public Const SRC_FILENAME As String = "Source Filename:"
    Public Const SRC_FOLDER As String = "Source Folder:"

    Public Const DST_FILENAME As String = "Destination Filename:"
    Public Const DST_FOLDER As String = "Destination Folder:"

    Public Const BCK_FILENAME As String = "Backup Filename:"
    Public Const BCK_FOLDER As String = "Backup Folder:"

    Public Const ZIP_FILENAME As String = "ZIP Filename:"

    Public Const FOLDER As String = "Folder:"
    Public Const FILENAME As String = "Filename:"
    ''' <summary>
    ''' The extension has no dot, matching the name builders below, which add the "." themselves.
    ''' </summary>
    Public Const FILE_EXT_ZIP As String = "zip"
    Public Const FILEMASK As String = "File Mask:"

    Public Const STR_MSOFFICE12_INSTALLROOT As String = "SOFTWARE\Microsoft\Office\12.0\Common\InstallRoot"
    Public Const STR_MSOFFICE12_INSTALLROOT_PATH As String = "Path"

    ''' <summary>
    ''' Values for the SHGFP_TYPE argument of GetFolderPath, which passes it to SHGetFolderPath as
    ''' the fourth argument.
    ''' </summary>
    Public Const SHGFP_TYPE_CURRENT As Long = 0
    Public Const SHGFP_TYPE_DEFAULT As Long = 1

    ''' <summary>
    ''' Capacity of the StringBuilder buffer that SHGetFolderPath writes the folder path into.
    ''' </summary>
    Public Const MAX_LENGTH As Long = 260

    ''' <summary>
    ''' HRESULT results: 0 for success and 1 for the success-but-false result.
    ''' </summary>
    Public Const S_OK As Long = 0
    Public Const S_FALSE As Long = 1

    Public Const DblVbNewLine As String = vbNewLine & vbNewLine
    ''' <summary>
    ''' Replace's Start argument where the code passes it in the Compare position: start at 1.
    ''' </summary>
    Public Const vbText As Integer = CompareMethod.Text

    ''' <summary>
    ''' Declare statements inside a class are Shared. ShellExecuteA and SHGetFolderPathA are the
    ''' ANSI entry points, so string arguments are marshaled as ANSI text.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Long
    Public Declare Function lstrlenW Lib "kernel32"  (ByVal lpString As Long) As Long
    Public Declare Function SHGetFolderPath Lib "shfolder.dll" Alias "SHGetFolderPathA" (ByVal hwndOwner As Long, ByVal nFolder As Long, ByVal hToken As Long, ByVal dwReserved As Long, ByVal lpszPath As System.Text.StringBuilder) As Long

    ''' <summary>
    ''' The texts line up by index with enumSSUtils (0 = Success through 18 = Invalid path), so
    ''' Errors(CInt(code)) gives the text for a returned code.
    ''' </summary>
    Public Shared Errors() As String = {"Success", "General error", "Null reference", "Directory delete failed", "File delete failed", "Directory not found", "File already exists", "File write failure", "File read failure", "File not found", "Identity is empty", "Authentication failed", "Authentication cancelled", "No contacts", "Incorrect length", "Incorrect array type", "Access denied", "Directory already exists", "Invalid path"}

    ''' <summary>
    ''' A time-only literal, so its date part is the Date type's minimum value.
    ''' FileDateChangeFromAccessDate assigns it as an initial value.
    ''' </summary>
    Public Const BAD_DATE As Date = #12:00:00 AM#

    #End Region

    #Region "SSUtils - General functions"
    #Region "Logging"

    ''' <summary>
    ''' Shows or logs a caller-supplied message, optionally followed by the current VB Err number
    ''' and description. Nothing is returned, so the caller keeps its own status.
    ''' </summary>
    Public Shared Sub ShowError(ByRef sMsg As String, Optional ByVal bShowMsgBox As Boolean = True, Optional ByVal bShowErr As Boolean = True, Optional ByVal bWriteLogFile As Boolean = False, Optional ByVal mbsMsgBoxStyle As MsgBoxStyle = MsgBoxStyle.Critical)
        Dim sMessage As String

        sMessage = sMsg
        ' A negative Err.Number also gets its hex form through Box with one leading space. For
        ' example, -1 gives "Value:" tab "-1 [0xFFFFFFFF]".
        If bShowErr Then sMessage &= DblVbNewLine & "Value:" & vbTab & Err.Number & IIf(Err.Number < 0, Box("0x" & Hex(Err.Number), 1), "") & vbNewLine & "Msg:" & vbTab & Err.Description

        ' With a message box, the log is written only when bWriteLogFile is set. Without one, the
        ' message is always logged, so it is never silently lost.
        If bShowMsgBox Then
            MsgBox(sMessage, MsgBoxStyle.OkOnly & mbsMsgBoxStyle)
            If bWriteLogFile Then LogFileWrite(sMessage, True, True, True, True)
        Else
            LogFileWrite(sMessage, True, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Builds the error text from sMsg, the Err object and the exception's TargetSite. It then
    ''' shows it, logs it or writes it to the console, and returns the text so callers such as
    ''' DeleteFolderContents can collect it.
    ''' </summary>
    Public Shared Function ShowErrorEx(ByRef ex As Exception, Optional ByVal sMsg As String = "", Optional ByVal bShowMsgBox As Boolean = True, Optional ByVal bLogFileWrite As Boolean = False, Optional ByVal bOutputConsole As Boolean = False) As String
        Dim sMsg1 As String = ""
        Dim sMsg2 As String = ex.StackTrace

        Try
            sMsg1 = IIf(sMsg = "", "", sMsg & DblVbNewLine)
            ' If TargetSite is Nothing, its ToString throws. The whole right-hand side fails
            ' before the &= assigns, so sMsg1 still holds only the sMsg prefix.
            sMsg1 &= "Value:" & vbTab & Err.Number & IIf(Err.Number < 0, " [0x" & Hex(Err.Number) & "]", "") & vbNewLine & "Msg:" & vbTab & Err.Description & vbNewLine & "Source:" & vbTab & ex.TargetSite.ToString()
        Catch ex2 As Exception
            ' The stack trace stands in for the lost detail, and logging is forced so the fallback
            ' text is kept even when only a message box was asked for.
            sMsg1 &= sMsg2
            bLogFileWrite = True
        Finally
            If bShowMsgBox Then MsgBox(sMsg1, MsgBoxStyle.OkOnly & MsgBoxStyle.Exclamation)
            ' The log is written when there is no message box or when logging was asked for, so a
            ' call with every flag off still logs.
            If Not bShowMsgBox Or bLogFileWrite Then LogFileWrite(sMsg1, True, True, True, True)
            If bOutputConsole Then OutputConsole(sMsg1, False)

            ' Setting the return value in Finally makes the text come back on both the normal path
            ' and the Catch path.
            ShowErrorEx = sMsg1
        End Try
    End Function

    ''' <summary>
    ''' Full path of the module file that contains SSUtils.
    ''' </summary>
    Public Shared Function GetModuleName() As String
        GetModuleName = GetType(SSUtils).Module.FullyQualifiedName
    End Function

    ''' <summary>
    ''' Frame 0 is this method, so frame 1 is the method that called GetMethodCurrent.
    ''' </summary>
    Public Shared Function GetMethodCurrent() As String
        Dim st As New StackTrace()
        Dim sf As StackFrame = st.GetFrame(1)

        GetMethodCurrent = sf.GetMethod().Name
    End Function

    ''' <summary>
    ''' Frame 2 is one level further up: the caller of the method that called GetMethodParent.
    ''' </summary>
    Public Shared Function GetMethodParent() As String
        Dim st As New StackTrace()
        Dim sf As StackFrame = st.GetFrame(2)

        GetMethodParent = sf.GetMethod().Name
    End Function

    ''' <summary>
    ''' Builds the log file path from a folder, the executing assembly's name, an optional
    ''' "_yyyyMMdd" suffix and ".log". Any failure falls back to a bare dated name in the current
    ''' directory.
    ''' </summary>
    Public Shared Function GetAppLogFilename(Optional bUseDate As Boolean = False, Optional ByVal bUseProgramFilesFolder As Boolean = False) As String
        Dim sLogFilename As String = ""

        Try
            Dim an As Reflection.AssemblyName = Reflection.Assembly.GetExecutingAssembly.GetName()
            ' The program-folder option takes the directory part of the assembly's CodeBase URI
            ' and drops its first six characters. The default option uses the common application
            ' data folder from GetDataDir.
            Dim sPath As String = IIf(bUseProgramFilesFolder, Mid(System.IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase), 7), GetDataDir())
            ' For an assembly named App with bUseDate set, the name is the folder, a separator,
            ' "App_" plus eight date digits, and ".log". An empty sPath still gives a non-empty
            ' name that starts with the separator.
            sLogFilename = sPath & System.IO.Path.DirectorySeparatorChar & an.Name & IIf(bUseDate, "_" & Format(Today, "yyyyMMdd"), "") & ".log"
        Catch ex As Exception
            sLogFilename = ""
        Finally
            ' Reached only when an exception cleared the name. The fallback has no folder and no
            ' extension.
            If sLogFilename = "" Then sLogFilename = "LorviBexLogFile_" & Format(Today, "yyyyMMdd")

            GetAppLogFilename = sLogFilename
        End Try
    End Function

    ''' <summary>
    ''' Appends one entry to a text log. It optionally prefixes a date stamp and a time stamp,
    ''' echoes the entry to the console and flattens newlines. When sLogFilename is empty it is
    ''' resolved, and because it is ByRef the caller's variable receives the path.
    ''' </summary>
    Public Shared Sub LogFileWrite(ByRef sEntry As String, Optional ByVal bAddNewLine As Boolean = True, Optional ByVal bAddStampDate As Boolean = False, Optional ByVal bAddStampTime As Boolean = False, Optional ByVal bRemoveVbNewLine As Boolean = False, Optional ByRef sLogFilename As String = "", Optional bOuputConsole As Boolean = True, Optional bUseProgramFilesFolder As Boolean = False)
        Dim sEntry2 As String = ""

        ' The date flag is inverted: date-stamped entries go to an undated file, and unstamped
        ' entries go to a file named with today's date.
        If sLogFilename = "" Then sLogFilename = GetAppLogFilename(Not bAddStampDate, bUseProgramFilesFolder)

        ' An entry that is exactly a newline gets no stamps, so it adds a plain blank line.
        If sEntry <> vbNewLine Then
            If bAddStampDate Then sEntry2 = sEntry2 & Format(Now(), "yyyyMMdd") & " "
            ' The time stamp has ten-thousandths of a second, as in 14:03:07:1234 followed by a
            ' space.
            If bAddStampTime Then sEntry2 = sEntry2 & Format(Now(), "HH:mm:ss:ffff") & " "
        End If

        ' The console gets the entry before newline removal, so it keeps its line breaks.
        If bOuputConsole Then Console.WriteLine(sEntry)
        ' sEntry is ByRef, so the caller's string is also left with its newlines turned into
        ' spaces.
        If bRemoveVbNewLine Then sEntry = Replace(sEntry, vbNewLine, " ", vbText)

        ' WriteAllText with append True creates the file if it is missing and otherwise adds to
        ' its end.
        My.Computer.FileSystem.WriteAllText(sLogFilename, sEntry2 & sEntry & IIf(bAddNewLine, vbNewLine, ""), True)
    End Sub

    ''' <summary>
    ''' Appends sMsg to the caller's sStatus, by default with its newlines flattened to spaces and
    ''' one newline added. This builds a status text one line per message.
    ''' </summary>
    Public Shared Sub AddStatus(ByRef sStatus As String, ByRef sMsg As String, Optional ByVal bRemoveVbNewLine As Boolean = True, Optional ByRef bAddNewLine As Boolean = True)
        Dim sMsg2 As String

        sMsg2 = sMsg
        If bRemoveVbNewLine Then sMsg2 = Replace(sMsg2, vbNewLine, " ", vbText)
        If bAddNewLine Then sMsg2 &= vbNewLine

        sStatus &= sMsg2
    End Sub

    ''' <summary>
    ''' sStr is ByRef, so flattening the newlines also changes the caller's variable. ShowErrorEx
    ''' passes False to keep its message intact.
    ''' </summary>
    Public Shared Sub OutputConsole(ByRef sStr As String, Optional bRemoveVbNewLine As Boolean = True)
        If bRemoveVbNewLine Then sStr = Replace(sStr, vbNewLine, " ", vbText)
        Console.WriteLine(sStr)
    End Sub

    #End Region
    #Region "Directory"

    ''' <summary>
    ''' Directory of the executing assembly's file, or an empty string if it cannot be found.
    ''' </summary>
    Public Shared Function GetAppDir() As String
        Dim sAppPath As String = ""

        Try
            sAppPath = System.IO.Path.GetDirectoryName(SSUtils.GetAppFullPath())
        Catch ex As Exception
            sAppPath = ""
        Finally
            GetAppDir = sAppPath
        End Try
    End Function

    ''' <summary>
    ''' CommonApplicationData joined with the assembly's company name and product name. It is the
    ''' default home of the log file.
    ''' </summary>
    Public Shared Function GetDataDir() As String
        Dim sDataPath As String = ""

        Try
            sDataPath = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & System.IO.Path.DirectorySeparatorChar & My.Application.Info.CompanyName & System.IO.Path.DirectorySeparatorChar & My.Application.Info.ProductName
        Catch ex As Exception
            sDataPath = ""
        Finally
            GetDataDir = sDataPath
        End Try
    End Function

    Public Shared Function GetSSUtilsFolder() As String
        Dim sFolder As String
        Dim i As Integer = 0
        Dim sAppPath As String = GetAppDir()

        ' Goes two separator positions back from the end. For "C:\a\b\bin", the last separator is
        ' at 7 and the one before it at 5, so Left keeps "C:\a\" and the result is
        ' "C:\a\SSUtils\".
        i = InStrRev(sAppPath, System.IO.Path.DirectorySeparatorChar, , CompareMethod.Text)
        i = InStrRev(sAppPath, System.IO.Path.DirectorySeparatorChar, i - 1, CompareMethod.Text)
        sFolder = Left(sAppPath, i) & "SSUtils" & System.IO.Path.DirectorySeparatorChar
        GetSSUtilsFolder = sFolder
    End Function

    ''' <summary>
    ''' Copies a string ArrayList into a String array through the ByRef argument and returns an
    ''' enumSSUtils code. Each Exit Function still runs Finally, so the code in ret is always
    ''' returned.
    ''' </summary>
    Public Shared Function CopyArrListToStrArr(ByRef aSource As Collections.ArrayList, ByRef sDestination() As String) As enumSSUtils
        Dim ret As enumSSUtils = enumSSUtils.SUCCESS

        Try
            Dim i As Integer = 0
            Dim iMax As Integer = aSource.Count()

            ' An empty list gives a zero-length array (upper bound -1) and SUCCESS, not Nothing.
            If iMax = 0 Then
                ReDim Preserve sDestination(-1)
                Exit Function
            End If

            ' Only the first element's type is checked. A later element that CType cannot turn
            ' into a String raises InvalidCastException, which gives EX_INCORRECT_ARRAY_TYPE.
            If Not TypeOf aSource.Item(0) Is String Then
                ret = enumSSUtils.EX_INCORRECT_ARRAY_TYPE
                Exit Function
            End If

            ' Preserve keeps any old contents, so Clear wipes them before the copy fills every
            ' slot.
            ReDim Preserve sDestination(iMax - 1)
            Array.Clear(sDestination, 0, iMax)

            iMax -= 1
            For i = 0 To iMax
                sDestination(i) = CType(aSource(i), String)
            Next
        Catch ex As InvalidCastException
            ret = enumSSUtils.EX_INCORRECT_ARRAY_TYPE
        Catch ex As NullReferenceException
            ret = enumSSUtils.EX_NULL_REFERENCE
        Catch ex As Exception
            ret = enumSSUtils.EX_GENERAL
        Finally
            CopyArrListToStrArr = ret
        End Try
    End Function

    ''' <summary>
    ''' Copies the array into the list and returns an enumSSUtils code. An empty array leaves the
    ''' destination untouched rather than cleared, and a Nothing array or list gives
    ''' EX_NULL_REFERENCE.
    ''' </summary>
    Public Shared Function CopyStrArrToArrList(ByRef sSource() As String, ByRef aDestination As Collections.ArrayList) As enumSSUtils
        Dim ret As enumSSUtils = enumSSUtils.SUCCESS

        Try
            If sSource.Length > 0 Then
                aDestination.Clear()

                For Each s As String In sSource
                    aDestination.Add(s)
                Next
            End If
        Catch ex As NullReferenceException
            ret = enumSSUtils.EX_NULL_REFERENCE
        Catch ex As Exception
            ret = enumSSUtils.EX_GENERAL
        Finally
            CopyStrArrToArrList = ret
        End Try
    End Function

    ''' <summary>
    ''' Shows sName, a blank line and one string per line in a message box. A zero-length array
    ''' shows "No strings selected!" instead.
    ''' </summary>
    Public Shared Sub DisplayStringArr(ByRef sName As String, ByRef aString() As String)
        Dim sRet As String
        Dim iMax As Integer
        Dim iCount As Integer

        sRet = sName & DblVbNewLine

        iMax = aString.GetUpperBound(0) + 1
        If iMax < 1 Then
            sRet &= "No strings selected!"
        Else
            iMax -= 1
            For iCount = 0 To iMax
                sRet &= aString(iCount) & vbNewLine
            Next
        End If

        MsgBox(sRet)
    End Sub

    ''' <summary>
    ''' Converts the list with CopyArrListToStrArr and shows the result. The returned code is not
    ''' checked.
    ''' </summary>
    Public Shared Sub DisplayStringArr(ByRef sName As String, ByRef aString As Collections.ArrayList)
        Dim sStr() As String = Nothing

        CopyArrListToStrArr(aString, sStr)
        DisplayStringArr(sName, sStr)
    End Sub

    ''' <summary>
    ''' Order-insensitive, element-by-element equality of two string arrays. Both arrays must be
    ''' non-empty and of equal length. Any exception, such as a Nothing array, makes the result
    ''' False.
    ''' </summary>
    Public Shared Function CompareStringArrays(ByVal aLeft() As String, ByRef aRight() As String) As Boolean
        Dim bResult As Boolean = False
        Dim i As Integer = 0

        Try
            If aLeft.Length <= 0 Or aRight.Length <= 0 Then
                Exit Function
            End If

            If Not aLeft.Length = aRight.Length Then
                Exit Function
            End If

            ' Arrays are reference types, so both caller arrays end up sorted in place, even
            ' aLeft, which is passed ByVal.
            Array.Sort(aLeft)
            Array.Sort(aRight)

            For Each Item As String In aLeft
                ' Under Option Compare Text this = ignores case. {"b","A"} and {"a","B"} sort to
                ' {"A","b"} and {"a","B"} and compare equal.
                If Not Item = aRight(i) Then
                    Exit Function
                End If

                i += 1
            Next

            bResult = True
        Catch ex As Exception
        Finally
            CompareStringArrays = bResult
        End Try
    End Function

    ''' <summary>
    ''' Empties a folder but keeps the folder itself. Subfolders go first, then files. The error
    ''' texts from ShowErrorEx are gathered in retError, and the first failing step decides the
    ''' returned code.
    ''' </summary>
    Public Shared Function DeleteFolderContents(ByRef sPath As String, ByRef retError As String, Optional ByVal bShowMsgBox As Boolean = False, Optional ByVal bLofFileWrite As Boolean = True, Optional ByVal bOutputConsole As Boolean = True) As enumSSUtils
        ' A trailing separator is added only when missing, so "C:\w" and "C:\w\" name the same
        ' folder.
        Dim di As IO.DirectoryInfo = New IO.DirectoryInfo(IIf(System.IO.Path.DirectorySeparatorChar = Microsoft.VisualBasic.Right(sPath, 1), sPath, sPath & System.IO.Path.DirectorySeparatorChar))
        Dim ret As enumSSUtils = enumSSUtils.SUCCESS

        'Clean any directories in working folder
        Try
            ' Each subfolder is deleted recursively. The first failure leaves the loop, because
            ' the Try wraps the whole loop.
            For Each sD As System.IO.DirectoryInfo In di.GetDirectories()
                sD.Delete(True)
                ' Lets the WinForms message loop run between deletions so the UI stays responsive
                ' during long deletes.
                Application.DoEvents()
            Next
        Catch ex As Exception
            ret = enumSSUtils.EX_DIR_DELETE_FAILED
            retError = ShowErrorEx(ex, "Error deleting folder:" & vbNewLine & vbNewLine & Box(di.FullName), bShowMsgBox, bLofFileWrite, bOutputConsole)
        End Try

        'remove files that might not have been deleted
        If ret = enumSSUtils.SUCCESS Then
            ' Files are tried only if every subfolder went. Each failing file is recorded and the
            ' loop moves on, so one locked file does not stop the rest.
            For Each foundFile As System.IO.FileInfo In di.GetFiles()
                Try
                    foundFile.Delete()
                Catch ex As Exception
                    ret = enumSSUtils.EX_FILE_DELETE_FAILED
                    ' File errors are appended to retError, while a folder error above assigns it.
                    retError &= ShowErrorEx(ex, foundFile.FullName, bShowMsgBox, bLofFileWrite, bOutputConsole)
                End Try
            Next
        End If

        DeleteFolderContents = ret
    End Function

    ''' <summary>
    ''' Writes sStr as a text file and returns an enumSSUtils code. An existing file is deleted
    ''' first when bOverwrite is set; otherwise EX_FILE_EXISTS comes back without any message.
    ''' </summary>
    Public Shared Function FileTextWrite(ByRef sFilename As String, ByRef sStr As String, Optional bOverwrite As Boolean = False, Optional ByVal bShowMsg As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As enumSSUtils
        Dim ret As enumSSUtils = enumSSUtils.SUCCESS

        Try
            If IO.File.Exists(sFilename) Then
                If bOverwrite Then
                    IO.File.Delete(sFilename)
                Else
                    ret = enumSSUtils.EX_FILE_EXISTS
                    Exit Function
                End If
            End If

            ' StreamWriter's default encoding is UTF-8. The Using block closes the file even if
            ' Write throws.
            Using sw As System.IO.StreamWriter = New System.IO.StreamWriter(sFilename)
                sw.Write(sStr)
            End Using
        Catch ex As Exception
            ShowErrorEx(ex, "Error occurred writing to text file: " & DblVbNewLine & Box(sFilename), bShowMsg, bLogFileWrite, bOutputConsole)
            ret = enumSSUtils.EX_FILE_WRITE
        Finally
            FileTextWrite = ret
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole file into the ByRef sStr. On failure, sStr keeps its previous value and
    ''' EX_FILE_READ is returned after reporting.
    ''' </summary>
    Public Shared Function FileTextRead(ByRef sFilename As String, ByRef sStr As String, Optional ByVal bShowMsg As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As enumSSUtils
        Dim retVal As enumSSUtils = enumSSUtils.SUCCESS

        Try
            sStr = IO.File.ReadAllText(sFilename)
        Catch ex As Exception
            ShowErrorEx(ex, "Error occurred reading from text file: " & DblVbNewLine & Box(sFilename), bShowMsg, bLogFileWrite, bOutputConsole)
            retVal = enumSSUtils.EX_FILE_READ
        End Try

        FileTextRead = retVal
    End Function

    ''' <summary>
    ''' Binary counterpart of FileTextWrite, with the same rule for existing files. FileMode.Create
    ''' makes a new file or truncates one.
    ''' </summary>
    Public Shared Function FileBinaryWrite(ByRef sFilename As String, ByRef cBin() As Byte, Optional bOverwrite As Boolean = False, Optional ByVal bShowMsg As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As enumSSUtils
        Dim ret As enumSSUtils = enumSSUtils.SUCCESS

        Try
            If IO.File.Exists(sFilename) Then
                If bOverwrite Then
                    IO.File.Delete(sFilename)
                Else
                    ret = enumSSUtils.EX_FILE_EXISTS
                    Exit Function
                End If
            End If

            Using fs As New IO.FileStream(sFilename, IO.FileMode.Create, IO.FileAccess.Write)
                ' A Nothing cBin throws here, which is caught and returned as EX_FILE_WRITE.
                fs.Write(cBin, 0, cBin.Length)
            End Using
        Catch ex As Exception
            ShowErrorEx(ex, "Error occurred writing to binary file: " & DblVbNewLine & Box(sFilename), bShowMsg, bLogFileWrite, bOutputConsole)
            ret = enumSSUtils.EX_FILE_WRITE
        Finally
            FileBinaryWrite = ret
        End Try
    End Function

    ''' <summary>
    ''' A missing file returns EX_FILE_NOT_FOUND quietly, with no message or log. Read errors are
    ''' reported and give EX_FILE_READ, and cBin is replaced only on success.
    ''' </summary>
    Public Shared Function FileBinaryRead(ByRef sFilename As String, ByRef cBin() As Byte, Optional ByVal bShowMsg As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As enumSSUtils
        Dim retVal = enumSSUtils.SUCCESS

        Try
            If Not IO.File.Exists(sFilename) Then
                retVal = enumSSUtils.EX_FILE_NOT_FOUND
                FileBinaryRead = retVal
                Exit Function
            End If

            cBin = IO.File.ReadAllBytes(sFilename)
        Catch ex As Exception
            ShowErrorEx(ex, "Error occurred reading from binary file: " & DblVbNewLine & Box(sFilename), bShowMsg, bLogFileWrite, bOutputConsole)
            retVal = enumSSUtils.EX_FILE_READ
        End Try

        FileBinaryRead = retVal
    End Function

    'Function to replace occurrences of sFind in source array in a string
    Public Shared Function ReplaceStringInBinaryArray(ByRef aSrc() As Byte, ByVal sFind As String, ByVal sReplace As String, ByVal ctCompareType As enumCompareType) As Byte()
        ' Scans the bytes once and writes each matched run of the UTF-8 form of sFind as the UTF-8
        ' form of sReplace into a new array. Unmatched bytes are copied. Matches do not overlap,
        ' because the scan resumes after each match.
        Dim ret() As Byte = Nothing
        Dim bFind() As Byte = Nothing
        Dim bReplace() As Byte = Nothing
        Dim idst As Integer = 0

        Try
            Dim iSrcMax As Integer
            Dim iFndMax As Integer
            Dim iRepMax As Integer
            Dim iSrcPos As Integer
            Dim iFndPos As Integer
            Dim iFndPosN As Integer
            Dim iFndPosN2 As Integer

            ' An empty sFind returns through Finally with ret still Nothing, so the source array
            ' itself comes back.
            If sFind.Length <= 0 Then
                Exit Function
            End If

            'set which type of conversion
            Select Case ctCompareType
                Case enumCompareType.ctUTF8
                    bFind = System.Text.Encoding.UTF8.GetBytes(sFind)
                    bReplace = System.Text.Encoding.UTF8.GetBytes(sReplace)
            End Select

            'Setup variables
            iSrcMax = aSrc.Length - 1            'loop array length
            ' iFndMax is the last index of the find bytes, while iRepMax is the full replacement
            ' length used by BlockCopy.
            iFndMax = bFind.Length - 1           'Find replacement length
            iRepMax = bReplace.Length            'replacement string length (bound in for)
            iSrcPos = 0                         'array position in first For loop
            iFndPos = 0                         'array position in second For loop
            iFndPosN = 0                        'array position of matched Find text
            iFndPosN2 = 0

            'Resize destination array
            ReDim ret(CInt(Math.Max(aSrc.Length, (aSrc.Length / bFind.Length + 1) * CInt(IIf(bReplace.Length <= 1, 1, bReplace.Length)))))
            ' ret is sized for every chunk matching, or for none. A 10-byte source, 2-byte find and
            ' 3-byte replacement give (10 / 2 + 1) * 3 = 18, so 19 bytes; with a 1-byte
            ' replacement it is the source's 10, so 11 bytes. Finally trims this to the bytes
            ' actually written.

            'compare byte values and replace each occurance of sFind with sReplace in aSrc
            For iSrcPos = 0 To iSrcMax
                ' Every path through this loop ends in Exit For on its first pass, so iFndPos
                ' stays 0 and the test is always against the first find byte.
                For iFndPos = 0 To iFndMax
                    'find a match
                    If aSrc(iSrcPos + iFndPos) <> bFind(iFndPos) Then                    'no match
                        ret(idst) = aSrc(iSrcPos + iFndPos)
                        idst += 1
                        Exit For
                    End If

                    'possible match
                    iFndPosN = iSrcPos + iFndPos                     'start position of possible match
                    ' Confirms the whole find sequence from iFndPosN and stops at the end of the
                    ' source. iFndPosN2 reaches iFndMax + 1 only on a full match.
                    For iFndPosN2 = 0 To iFndMax                    'validate match
                        If iFndPosN + iFndPosN2 > iSrcMax OrElse aSrc(iFndPosN + iFndPosN2) <> bFind(iFndPosN2) Then                    'no match (or past the end)
                            Exit For
                        End If
                    Next iFndPosN2

                    ' Trace for source "abcab", find "ab" and replacement "Q": position 0 matches
                    ' and writes Q, then skips to 2; "c" is copied; position 3 matches and writes
                    ' Q. The result is "QcQ".
                    If iFndPosN2 = iFndMax + 1 Then
                        'have a match to Find in source
                        If iRepMax < 1 Then
                            'replacement is an blank string or vbNullString
                            iSrcPos = iSrcPos + iFndMax
                            Exit For
                        End If
                        'copy replacement array to destination
                        Buffer.BlockCopy(bReplace, 0, ret, idst, iRepMax)
                        idst += iRepMax
                        ' Adding iFndMax here and the loop's own step of 1 moves past the whole
                        ' matched run.
                        iSrcPos = iSrcPos + iFndMax
                        Exit For
                    Else
                        ' Only a start of the find sequence: the source byte is copied through.
                        ret(idst) = aSrc(iSrcPos)
                        idst += 1
                        Exit For
                    End If
                Next iFndPos
            Next iSrcPos
        Catch ex As Exception
            ' A failure hands back the source unchanged, not a part of the result.
            ret = Nothing
        Finally
            'resize destination array
            If ret Is Nothing Then
                ' Nothing was allocated, or the replacement failed, so the caller gets the source
                ' array itself, not a copy.
                ret = aSrc
            Else
                ' idst is the count of bytes written, so an input with no surviving bytes gives a
                ' zero-length array.
                ReDim Preserve ret(idst - 1)
            End If

            ReplaceStringInBinaryArray = ret
        End Try

    End Function

    #End Region
    #Region "Open App Functions"

    'Open File
    Public Shared Function OpenLocFile(ByVal sFilename As String) As Long
        ' The quotes keep a path with spaces as one file name. ShellExecute's return follows the
        ' Win32 rule that values above 32 mean success.
        Dim sArg As String = """" & sFilename & """"

        ' Empty strings, not Nothing: Mono's marshaling of Declare strings throws after the call
        ' for a Nothing argument. An empty verb is the default verb, as Nothing is.
        OpenLocFile = ShellExecute(0&, "", sArg, "", "", vbNormalFocus)
    End Function

    'Open App with args
    Public Shared Function OpenLocFile(ByVal sFilename As String, ByVal sVerb As String, ByVal winStyle As ProcessWindowStyle, Optional ByVal bUseShellExe As Boolean = True, Optional ByVal sCLP As String = "", Optional bShowMsgBox As Boolean = False, Optional ByVal bLogFileWrite As Boolean = False, Optional ByVal bOutputConsole As Boolean = False) As Boolean
        ' Starts the file through Process.Start with the given verb, arguments and window style.
        ' It returns False after reporting if the start throws, and True otherwise.
        Dim bOpenLocFile As Boolean = True

        Try
            ' Only the file name is quoted. sCLP is passed as the argument line unchanged.
            Process.Start(New ProcessStartInfo With {.Verb = sVerb, .Arguments = sCLP, .WindowStyle = winStyle, .FileName = """" & sFilename & """", .UseShellExecute = bUseShellExe})
        Catch ex As Exception
            ShowErrorEx(ex, "Error launching:" & vbNewLine & vbNewLine & "File:" & vbTab & Box(sFilename) & vbNewLine & "Params:" & vbTab & Box(sCLP), bShowMsgBox, bLogFileWrite, bOutputConsole)
            bOpenLocFile = False
        Finally
            OpenLocFile = bOpenLocFile
        End Try
    End Function

    Public Shared Function OpenLocCMD(sCLP As String, Optional bRunAsAdmin As Boolean = False, Optional bShowMsgBox As Boolean = False, Optional ByVal bLogFileWrite As Boolean = False, Optional ByVal bOutputConsole As Boolean = False) As Boolean
        Dim sCMDEXE As String = ""

        Dim bOpenLocCMD As Boolean = True

        Try
            ' COMSPEC holds the path of the system command interpreter. sCLP becomes that
            ' interpreter's argument line, so interpreter switches such as /c are the caller's
            ' part.
            sCMDEXE = Environment.GetEnvironmentVariable("COMSPEC")
            ' With UseShellExecute on, the "runas" verb asks the shell to start the interpreter
            ' elevated, and "open" starts it normally.
            Process.Start(New ProcessStartInfo With {.Verb = IIf(bRunAsAdmin, "runas", "open"), .Arguments = sCLP, .WindowStyle = ProcessWindowStyle.Normal, .FileName = sCMDEXE, .UseShellExecute = True})
        Catch ex As Exception
            ShowErrorEx(ex, "Error launching command line:" & vbNewLine & vbNewLine & "File:" & vbTab & Box(sCMDEXE) & vbNewLine & "Params:" & vbTab & Box(sCLP), bShowMsgBox, bLogFileWrite, bOutputConsole)
            bOpenLocCMD = False
        Finally
            OpenLocCMD = bOpenLocCMD
        End Try
    End Function

    'Open WebPage or Email Application URL
    Public Shared Function OpenLocURL(ByVal sURL As Uri) As Long
        ' The Uri's string form is handed to the shell's open verb, which opens it with the
        ' handler registered for its scheme.
        OpenLocURL = ShellExecute(0, "open", sURL.ToString(), Nothing, Nothing, vbNormalFocus)
    End Function

    'Open Email Client
    Public Shared Function OpenLocMailTo(ByVal sAddr As String) As Integer
        ' A Nothing verb means the default verb. The "mailto:" prefix sends the address to the
        ' registered mail handler.
        OpenLocMailTo = ShellExecute(0, Nothing, "mailto:" & sAddr, Nothing, Nothing, 1)
    End Function

    #End Region
    #Region "Path / Filename Manipulations"

    ''' <summary>
    ''' Today's date in sFmtSpec, joined to sSeparator: with the defaults, "_" plus eight digits, or
    ''' the digits plus "_" when bPrepend is set.
    ''' </summary>
    Public Shared Function FmtFileDate(Optional ByVal sFmtSpec As String = "yyyyMMdd", Optional ByVal sSeparator As String = "_", Optional ByVal bPrepend As Boolean = False) As String
        FmtFileDate = IIf(bPrepend, Format(Date.Today, sFmtSpec) & sSeparator, sSeparator & Format(Date.Today, sFmtSpec))
    End Function

    'Create unique filename using an incremental number with the filename
    Public Shared Function FindNextFilename(ByVal sPath As String, ByVal sFilenamePre As String, ByVal sFilenameExt As String, Optional ByVal sSeparator As String = "", Optional ByVal iLen As Integer = 2, Optional ByVal iStart As Integer = 1, Optional bReserveFile As Boolean = False) As String
        ' Tries the counter from iStart upward and returns the first path not on disk.
        ' bReserveFile creates a one-byte file so a later call does not pick the same name.
        Dim iCount As Integer = iStart
        Dim sFilename As String
        Dim bFound As Boolean = False

        ' A format of iLen zeros pads the counter, so with iLen 2 the counter 3 becomes "03", and
        ' 100 still prints in full as "100".
        Dim sLenLeft As String = PadRight("", iLen, "0")

        Do
            ' For a path "C:\b", prefix "log", separator "_" and extension "txt", the candidates
            ' are "C:\b\log_01.txt", then "C:\b\log_02.txt", and so on.
            sFilename = sPath & System.IO.Path.DirectorySeparatorChar & sFilenamePre & sSeparator & Format(iCount, sLenLeft) & "." & sFilenameExt
            If Not IO.File.Exists(sFilename) Then
                bFound = True
                Exit Do
            End If

            iCount += 1
        Loop While Not bFound

        If Not bFound Then
            sFilename = ""
        Else
            If bReserveFile Then
                Dim b(0) As Byte
                IO.File.WriteAllBytes(sFilename, b)
            End If
        End If

        FindNextFilename = sFilename
    End Function

    'Find highest filename
    Public Shared Function FindHighestFilename(ByVal sPath As String, ByVal sFilenamePre As String, ByVal sFilenameExt As String, Optional ByVal bPrepend As Boolean = False, Optional ByVal iOffset As Integer = 0, Optional ByVal sSeparator As String = "", Optional ByVal iLen As Integer = 2, Optional ByVal iStart As Integer = 1, Optional bReserveFile As Boolean = False) As String
        ' Counts down from the largest iLen-digit number to iStart and returns the name one above
        ' the highest file that exists. If none exists, it returns the name at iStart; a missing
        ' folder gives "".
        Dim sFilename As String = ""        'filename found i.e. return value
        Dim sPreviousFilename As String     'previous filename checked
        ' PadRight gives the string "99" for iLen 2, and the implicit conversion to Integer makes
        ' it 99.
        Dim iCount As Integer = PadRight("", iLen, "9")
        Dim bFound As Boolean = False
        Dim sLenLeft As String = PadRight("", iLen, "0")

        'check if folder exists
        If Not IO.Directory.Exists(sPath) Then
            FindHighestFilename = sFilename
            Exit Function
        End If

        'Look for existing filename
        Do
            sPreviousFilename = sFilename
            If bPrepend Then             'create prefix date in filename
                Dim sPrefix As String = Format(iCount, sLenLeft)
                Dim sPrepend As String
                If iOffset = 0 Then
                    sPrepend = sPrefix & sSeparator & sFilenamePre
                Else
                    ' With iOffset 0 the counter leads: "03_log". Otherwise it is inserted into
                    ' the prefix, and the separator is added both before and after: prefix "abcd"
                    ' at offset 2 gives "_ab03cd_" plus the extension.
                    sPrepend = sFilenamePre.Insert(iOffset, sPrefix) & sSeparator
                End If
                sFilename = IIf(iOffset = 0, sPath & System.IO.Path.DirectorySeparatorChar & sPrepend & "." & sFilenameExt, sPath & System.IO.Path.DirectorySeparatorChar & sSeparator & sPrepend & "." & sFilenameExt)              'construct filename
            Else
                sFilename = sPath & System.IO.Path.DirectorySeparatorChar & sFilenamePre & sSeparator & Format(iCount, sLenLeft) & "." & sFilenameExt
            End If

            If Not IO.File.Exists(sFilename) Then
                sPreviousFilename = sFilename
            Else
                ' Files log01 and log02 exist: the counts 99 down to 03 find nothing, then 02
                ' exists, so the name built for 03 is returned. If 99 itself exists, the previous
                ' name is still "" and "" comes back.
                sFilename = sPreviousFilename
                bFound = True
                Exit Do
            End If

            iCount -= 1
            ' With no match down to iStart, the last name built, the one for iStart, is the
            ' result.
            If iCount < iStart Then
                bFound = True
            End If
        Loop Until bFound

        If Not bFound Then
            sFilename = ""
        Else
            If bReserveFile Then
                Dim b(0) As Byte
                IO.File.WriteAllBytes(sFilename, b)
            End If
        End If

        FindHighestFilename = sFilename
    End Function

    'Find highest filename via arraylist
    Public Shared Function FindHighestFilenameArr(ByVal sPath As String, ByVal sFilenamePre As String, ByVal aFilenameExt As ArrayList, Optional ByVal bPrepend As Boolean = False, Optional ByVal iOffset As Integer = 0, Optional sSeparator As String = "", Optional iLen As Integer = 2, Optional iStart As Integer = 1, Optional bReserveFile As Boolean = False, Optional bShowMsgBox As Boolean = False, Optional ByVal bLogFileWrite As Boolean = False, Optional ByVal bOutputConsole As Boolean = False) As String
        ' Finds one free numbered stem shared by all the given extensions and returns it without
        ' an extension. If any extension produced no name, it returns "".
        Dim aFilenames As New ArrayList

        'Create arraylist of filenames
        Dim sFilename As String
        Try
            For Each sExt As String In aFilenameExt
                ' Reserving is off here so that only the stem finally chosen gets files.
                sFilename = FindHighestFilename(sPath, sFilenamePre, sExt, bPrepend, iOffset, sSeparator, iLen, iStart, False)
                If sFilename <> "" Then                         'Got a filename
                    aFilenames.Add(sPath & System.IO.Path.DirectorySeparatorChar & System.IO.Path.GetFileNameWithoutExtension(sFilename))
                End If
            Next

            'find the highest filename
            sFilename = ""
            ' Every extension must have produced a name. Each name sits above that extension's
            ' highest existing file, so the largest of them is free for every extension.
            If aFilenames.Count > 0 And aFilenames.Count = aFilenameExt.Count Then             'should be all there
                aFilenames.Sort()
                ' ArrayList.Sort orders the stems as strings. With equal-width zero-padded
                ' counters, the last stem is the numerically highest.
                sFilename = aFilenames(aFilenames.Count - 1)
                If bReserveFile Then
                    For Each sExt As String In aFilenameExt
                        Dim b(0) As Byte
                        IO.File.WriteAllBytes(sFilename & "." & sExt, b)
                    Next
                End If
            End If

        Catch ex As Exception
            ShowErrorEx(ex, "Error creating filenames in:" & DblVbNewLine & Box(sPath), bShowMsgBox, bLogFileWrite, bOutputConsole)
            sFilename = ""
        Finally
            FindHighestFilenameArr = sFilename
        End Try
    End Function

    'Find highest foldername
    Public Shared Function FindHighestFolderName(ByVal sPath As String, Optional bShowMsgBox As Boolean = False, Optional ByVal bLogFileWrite As Boolean = False, Optional ByVal bOutputConsole As Boolean = False) As String
        ' Returns the name, without the parent path, of the subfolder of sPath that sorts last as
        ' a string. A failure or no subfolders gives "".
        Dim ret As String = ""
        Dim aFoldernames As ArrayList = New ArrayList
        Dim aFolders As List(Of String) = Nothing

        'Find all subfolders of working folder
        Try
            aFolders = New List(Of String)(IO.Directory.GetDirectories(sPath)) 'Get folder names from directory

            If aFolders.Count > 0 Then
                aFolders.Sort()
            End If
        Catch ex As Exception
            ShowErrorEx(ex, "Error finding sub folders of:" & DblVbNewLine & Box(sPath), bShowMsgBox, bLogFileWrite, bOutputConsole)
        Finally
            Try
                If aFolders.Count > 0 Then
                    ' GetDirectories returns full paths, so removing sPath and a separator leaves
                    ' the bare name. The order is by string, so "9" sorts after "10". If the
                    ' listing failed, aFolders is Nothing and the empty Catch keeps "".
                    ret = aFolders.Item(aFolders.Count - 1).Replace(sPath & System.IO.Path.DirectorySeparatorChar, "")
                End If
            Catch
            End Try
        End Try

        FindHighestFolderName = ret
    End Function

    'surrounds string with brackets
    Public Shared Function Bracketed(sStr As String) As String
        Bracketed = "[" & sStr & "]"
    End Function

    'surrounds string with brackets
    Public Shared Function Box(sStr As String, Optional ByVal LeadingSpaces As Integer = 0, Optional TrailingSpaces As Integer = 0, Optional Prefix As String = "", Optional Suffix As String = "") As String
        ' The prefix and suffix go outside the spaces: Box("x", 1, 0, "A:") gives "A: [x]".
        Box = "[" & sStr & "]"
        If LeadingSpaces > 0 Then Box = StrDup(LeadingSpaces, " ") & Box
        If TrailingSpaces > 0 Then Box = Box & StrDup(TrailingSpaces, " ")
        If Prefix <> "" Then Box = Prefix & Box
        If Suffix <> "" Then Box = Box & Suffix
    End Function

    'PAD SPACES TO LEFT FOR LENGTH
    Public Shared Function PadLeft(ByVal sText As String, iSize As Integer, Optional ByVal sChar As String = " ") As String
        ' Pads sText on the left to iSize with the first character of sChar; PadLeft("7", 3, "0")
        ' gives "007". Text already iSize long or longer comes back untruncated, and an empty
        ' sChar means a space.
        If Len(sChar) = 0 Then sChar = " "
        Dim s As String

        If Len(sText) >= iSize Then
            s = sText
        Else
            ' New String takes a Char, so only sChar's first character is used.
            s = New String(sChar, iSize)
            s = Mid(s, 1, iSize - Len(sText)) & sText
        End If

        PadLeft = s
    End Function

    'PAD SPACES TO RIGHT FOR LENGTH
    Public Shared Function PadRight(ByVal sText As String, iSize As Integer, Optional ByVal sChar As String = " ") As String
        ' Right-side counterpart of PadLeft with the same rules. FindNextFilename and
        ' FindHighestFilename use it to build "00" formats and "99" limits.
        If Len(sChar) = 0 Then sChar = " "

        Dim sRight As String

        'is source string greater than length?
        If Len(sText) >= iSize Then
            sRight = sText
        Else
            sRight = New String(sChar, iSize)
            sRight = sText & Mid(sRight, 1, iSize - Len(sText))
        End If

        PadRight = sRight
    End Function
    #End Region
    #Region "Information"

    Public Shared Function GetAppNameAndVersion(Optional ByVal bAddVersion As Boolean = False) As String
        ' Gives "Company: Product", with ", v" and the four-part assembly version added when
        ' bAddVersion is set.
        GetAppNameAndVersion = My.Application.Info.CompanyName & ": " & My.Application.Info.ProductName & IIf(bAddVersion, ", v" & Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString(), "")
    End Function

    Public Shared Function GetAppVersion() As String
        GetAppVersion = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString()
    End Function

    Public Shared Function GetAppFullPath() As String
        GetAppFullPath = Reflection.Assembly.GetExecutingAssembly().Location
    End Function

    Public Shared Function GetSSRightsReserved() As String
        ' The year comes from the clock at call time.
        GetSSRightsReserved = "All Rights Reserved (C) " & Format(Now(), "yyyy") & " " & My.Application.Info.CompanyName
    End Function

    #End Region
    #Region "File Backup/Restore"

    ''' <summary>
    ''' Copies sSrcFilename to a backup file. It returns 0 (from Nothing) on success or the VB Err
    ''' number on failure. A non-empty sBackupFilename is used as the full destination path as it
    ''' stands.
    ''' </summary>
    Public Shared Function BackupFile(ByVal sSrcFilename As String, ByVal sDstFolder As String, ByRef sBackupFilename As String, Optional ByVal sFileExt As String = "", Optional bOverwrite As Boolean = False, Optional ByVal bShowMsg As Boolean = True, Optional bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As Long
        BackupFile = Nothing
        Dim sFnSt As String = sBackupFilename

        Try
            If sBackupFilename = "" Then
                ' With no name given, the stem plus a date gives a numbered free name in
                ' sDstFolder, such as "data_" plus eight date digits and "01.mdb". The chosen path
                ' is passed back through the ByRef sBackupFilename.
                sFnSt = System.IO.Path.GetFileNameWithoutExtension(sSrcFilename) & FmtFileDate()
                ' GetExtension gives ".mdb", and removing the dot gives "mdb", because
                ' FindNextFilename adds the dot itself.
                sFileExt = IIf(sFileExt = "", Replace(System.IO.Path.GetExtension(sSrcFilename), ".", "", vbText), sFileExt)
                sFnSt = FindNextFilename(sDstFolder, sFnSt, sFileExt)
                sBackupFilename = sFnSt
            End If

            ' The copy fails if the target exists, unless bOverwrite is set.
            IO.File.Copy(sSrcFilename, sFnSt, bOverwrite)
        Catch ex As Exception
            ShowErrorEx(ex, "An error occurred in BackupFile:" & DblVbNewLine & SRC_FILENAME & vbNewLine & Box(sSrcFilename) & vbNewLine & vbNewLine & DST_FOLDER & vbNewLine & Box(sDstFolder) & vbNewLine & vbNewLine & BCK_FILENAME & vbNewLine & Box(sFnSt), bShowMsg, bLogFileWrite, bOutputConsole)
            BackupFile = Err.Number
        Finally
            ' The backup name is logged whether or not the copy worked.
            LogFileWrite(BCK_FILENAME & Box(sFnSt, 1), True, True, True, True)
        End Try
    End Function

    ''' <summary>
    ''' Moves the backup at sFilename onto sSrcFilename: it deletes the target, copies, then deletes
    ''' the backup. It returns 0 on success or the Err number, and always logs the error.
    ''' </summary>
    Public Shared Function RestoreFile(ByVal sFilename As String, ByVal sSrcFilename As String, Optional ByVal bShowMsg As Boolean = True) As Long
        RestoreFile = Nothing

        Try
            If IO.File.Exists(sSrcFilename) Then IO.File.Delete(sSrcFilename)
            IO.File.Copy(sFilename, sSrcFilename)
            IO.File.Delete(sFilename)
        Catch ex As Exception
            ShowErrorEx(ex, "An error occurred restoring the Backup File to the Source File:" & DblVbNewLine & BCK_FILENAME & vbNewLine & Box(sFilename) & DblVbNewLine & SRC_FILENAME & vbNewLine & Box(sSrcFilename), bShowMsg, True, False)
            RestoreFile = Err.Number
        End Try
    End Function

    #End Region
    #Region "Validation"

    ''' <summary>
    ''' True when the file exists, or when a file can be created at that path. The test file is
    ''' written with one character and then deleted again. Any exception gives False.
    ''' </summary>
    Public Shared Function IsValidFilename(ByVal sFilename As String) As Boolean
        Try
            If IO.File.Exists(sFilename) Then
                IsValidFilename = True
                Exit Function
            End If

            Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(sFilename)
            sw.Write("1")
            sw.Close()
            IO.File.Delete(sFilename)
        Catch ex As Exception
            IsValidFilename = False
            Exit Function
        End Try

        IsValidFilename = True
    End Function

    ''' <summary>
    ''' Classifies a path: a folder is checked first, then a file, and anything else gives
    ''' EX_INVALID_PATH. SUCCESS is never returned.
    ''' </summary>
    Public Shared Function IsValidPath(ByVal sPath As String) As enumSSUtils
        If IO.Directory.Exists(sPath) Then
            IsValidPath = enumSSUtils.EX_DIRECTORY_EXISTS
        ElseIf IO.File.Exists(sPath) Then
            IsValidPath = enumSSUtils.EX_FILE_EXISTS
        Else
            IsValidPath = enumSSUtils.EX_INVALID_PATH
        End If
    End Function

    #End Region
    #Region "User Information"

    Public Shared Function GetMachineName() As String
        Dim ret As String = ""

        Try
            ret = System.Environment.MachineName
        Catch ex As Exception
            ret = ""
        Finally
            GetMachineName = ret
        End Try
    End Function

    Public Shared Function GetUserName(Optional ByVal bRemoveMachineName As Boolean = True) As String
        Dim ret As String = ""

        Try
            ret = Security.Principal.WindowsIdentity.GetCurrent.Name
            ret = IIf(bRemoveMachineName, ret.Replace(GetMachineName & "\", ""), ret)
        Catch ex As Exception
            ret = ""
        Finally
            GetUserName = ret
        End Try
    End Function

    Public Shared Function GetUserSID() As String
        Dim ret As String = ""

        Try
            ' The SID in its string form, or "" if the identity cannot be read.
            ret = Security.Principal.WindowsIdentity.GetCurrent.User.Value
        Catch ex As Exception
            ret = ""
        Finally
            GetUserSID = ret
        End Try
    End Function

    #End Region
    #Region "GUID"

    Public Shared Function GetGUID() As String
        ' The default 36-character hyphenated GUID form, in upper case.
        GetGUID = System.Guid.NewGuid.ToString.ToUpper
    End Function

    #End Region
    #Region "Special Directories"

    ''' <summary>
    ''' Asks SHGetFolderPath for the CSIDL folder, ORing one option bit into the folder value for
    ''' each flag set. The call's HRESULT goes to the console, and the buffer's text, trimmed, is
    ''' returned.
    ''' </summary>
    Public Shared Function GetFolderPath(ByRef MyHandle As IntPtr, csidl As enumCSIDL, SHGFP_TYPE As Long, bPerUserInit As Boolean, bNonAliasPIDL As Boolean, bUnverifiedPath As Boolean) As String
        Dim sPath As New System.Text.StringBuilder(CInt(MAX_LENGTH))
        Dim lFolderOptions As Long
        If bPerUserInit Then lFolderOptions = lFolderOptions Or &H800
        If bNonAliasPIDL Then lFolderOptions = lFolderOptions Or &H1000
        If bUnverifiedPath Then lFolderOptions = lFolderOptions Or &H4000
        Console.WriteLine(SHGetFolderPath(CType(MyHandle, Long), CType(csidl, Long) Or lFolderOptions, 0, SHGFP_TYPE, sPath))
        GetFolderPath = sPath.ToString().Trim
    End Function

    ''' <summary>
    ''' Managed equivalent using Environment.SpecialFolder.
    ''' </summary>
    Public Shared Function GetFolderPath(ByVal folder As Environment.SpecialFolder) As String
        GetFolderPath = Environment.GetFolderPath(folder)
    End Function

    #End Region
    #Region "Email"

    Public Shared Function GetDomainNameFromEmailAddr(ByVal sEmailAddr As String) As String
        Try
            GetDomainNameFromEmailAddr = If(sEmailAddr.Contains("@"), Mid(sEmailAddr, sEmailAddr.IndexOf("@", StringComparison.Ordinal) + 2), "")
        Catch ex As Exception
            GetDomainNameFromEmailAddr = ""
        End Try
    End Function

    Public Shared Function IsValidEmail(ByVal sEmailAddr As String) As Boolean
        'declare variables
        IsValidEmail = False

        ' The pattern needs a local part of letters, digits, "_", "-" or ".", then a domain whose
        ' last label has two or three letters, or a dotted IPv4 address with each part from 0 to
        ' 255. An empty string or Nothing (which equals "" in VB) is False.
        Dim regex As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("^([a-zA-Z0-9_\-\.]+)@(([a-zA-Z0-9-]+(\.[a-zA-Z0-9-]+)*(\.[a-zA-Z]{2,3}))|(([01]?\d\d?|2[0-4]\d|25[0-5])\.){3}([01]?\d\d?|25[0-5]|2[0-4]\d))$")
        'check if variable is empty
        If sEmailAddr = "" Then
            Return False
        End If
        'check variable for email format
        IsValidEmail = regex.IsMatch(sEmailAddr)

    End Function

    Public Shared Function ExtractEmailAddressesFromString(ByVal source As String) As String()
        Dim results As String()
        ' Each match needs a final label of 2 to 5 letters. Matches come back in the order they
        ' appear in source.
        Dim matches As Text.RegularExpressions.MatchCollection = Text.RegularExpressions.Regex.Matches(source, "([a-zA-Z0-9_\-\.]+)@([a-zA-Z0-9_\-\.]+)\.([a-zA-Z]{2,5})")

        ' With no matches, the upper bound is -1, so an empty array is returned, not Nothing.
        ReDim results(matches.Count - 1)
        For i As Integer = 0 To results.Length - 1
            results(i) = matches(i).Value
        Next

        ExtractEmailAddressesFromString = results
    End Function

    #End Region
    #Region "SQL"

    Public Shared Function MakeSearchCriteria(ByVal sColumn As String, ByVal sSearchValue As String) As String
        ' Builds a column = "value" criterion and doubles each quote inside the value, so a"b
        ' becomes Name = "a""b".
        MakeSearchCriteria = sColumn & " = """ & Replace(sSearchValue, """", """""") & """"
    End Function

    #End Region
    #Region "Time"

    Public Shared Function GetSecondsFrom1970() As Long
        ' Whole seconds from the Unix epoch literal to local DateTime.Now, so the count includes
        ' the local offset from UTC.
        GetSecondsFrom1970 = DateDiff(DateInterval.Second, #1/1/1970 12:00:00 AM#, DateTime.Now)
    End Function

    #End Region
    #Region "Random Number String"

    Public Shared Function GetRandomString(size As Integer, Optional ByVal bIncludeNumbers As Boolean = True) As String
        ' The sets leave out lowercase l and uppercase I: 60 characters with digits, 50 without.
        Dim chars As String = IIf(bIncludeNumbers, "abcdefghijkmnopqrstuvwxyzABCDEFGHJKLMNOPQRSTUVWXYZ0123456789", "abcdefghijkmnopqrstuvwxyzABCDEFGHJKLMNOPQRSTUVWXYZ")
        Dim stringchars As New System.Text.StringBuilder()
        Dim rng As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
        Dim bytes(3) As Byte

        For i As Integer = 1 To size
            rng.GetBytes(bytes)
            ' Four random bytes make a UInt32, and its remainder by the set size picks each
            ' character. A size of 0 or less gives "".
            stringchars.Append(chars(CInt(BitConverter.ToUInt32(bytes, 0) Mod CUInt(chars.Length))))
        Next

        GetRandomString = stringchars.ToString()
    End Function

    #End Region
    #Region "Internet (c)"

    Public Shared Function GetPageAsString(sAddress As String, Optional bShowMsgBox As Boolean = True, Optional ByVal bLogFileWrite As Boolean = False, Optional bOutputConsole As Boolean = False) As String
        Dim myResponse As Net.HttpWebResponse = Nothing
        Dim sMsg As String = ""

        Try
            ' Sends a request and reads the whole response body as text. Any failure is reported
            ' and gives "".
            myResponse = CType(CType(Net.WebRequest.Create(New Uri(sAddress)), Net.HttpWebRequest).GetResponse, Net.HttpWebResponse)
            sMsg = New IO.StreamReader(myResponse.GetResponseStream).ReadToEnd
        Catch ex As Exception
            ShowErrorEx(ex, "Error getting page request response:" & vbNewLine & vbNewLine & SSUtils.Box(sAddress), bShowMsgBox, bLogFileWrite, bOutputConsole)
        Finally
            ' Closes the response on both success and failure.
            If myResponse IsNot Nothing Then myResponse.Close()
            GetPageAsString = sMsg
        End Try
    End Function

    #End Region
    #Region "Others"

    ''' <summary>
    ''' Copies sSrcFilename to sDstFilename when the names differ. It returns 0 on success or the
    ''' Err number on failure, and logs both names either way.
    ''' </summary>
    Public Shared Function FileDateChangeFromAccessDate(ByVal sSrcFilename As String, Optional ByVal sDstFilename As String = "", Optional bOverwrite As Boolean = False, Optional ByVal bShowMsg As Boolean = True, Optional bLogFileWrite As Boolean = True, Optional bOutputConsole As Boolean = True) As Long
        Dim dAccess As DateTime
        FileDateChangeFromAccessDate = Nothing

        If sDstFilename = "" Then sDstFilename = sSrcFilename

        Try
            If Not sDstFilename = sSrcFilename Then IO.File.Copy(sSrcFilename, sDstFilename, bOverwrite)
            dAccess = SSUtils.BAD_DATE
        Catch ex As Exception
            ShowErrorEx(ex, "An error occurred in FileDateChangeFromAccessDate:" & DblVbNewLine & SRC_FILENAME & vbNewLine & Box(sSrcFilename) & vbNewLine & vbNewLine & DST_FILENAME & vbNewLine & Box(sDstFilename), bShowMsg, bLogFileWrite, bOutputConsole)
            FileDateChangeFromAccessDate = Err.Number
        Finally
            LogFileWrite(SRC_FILENAME & vbNewLine & Box(sSrcFilename) & vbNewLine & vbNewLine & DST_FILENAME & vbNewLine & Box(sDstFilename, 1), True, True, True, True)
        End Try
    End Function

    Public Shared Function Min(ParamArray aNums As Integer()) As Integer
        ' Enumerable.Min over the arguments. Calling it with no arguments throws
        ' InvalidOperationException.
        Return aNums.Min
    End Function

    Public Shared Function Max(ParamArray aNums As Integer()) As Integer
        ' Enumerable.Max, with the same rule for no arguments.
        Return aNums.Max
    End Function

    #End Region
    #End Region

End Class
