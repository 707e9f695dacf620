Option Strict Off
Option Explicit On

Imports System
Imports System.Diagnostics
Imports Microsoft.VisualBasic.FileSystem

'    Module    : modShellAndWait
'    Purpose   : Allows an external program to be run synchronously (waiting until it has finished)
'                and gives the ability to close it on request.
'                ShellAndWaitTerminate can be called from an external timer;
'                the same udt is passed, thus the same values can be used.
'
Module modShellAndWait

    ''' <summary>
    ''' Log size limit in bytes (100 KB), used when lMaxSize is 0.
    ''' </summary>
    Private Const mclMaxDefault As Integer = 102400
    ''' <summary>
    ''' Interval between checks, used when lMilliseconds is 0 or negative.
    ''' </summary>
    Private Const mclMillisecondsDefault As Integer = 1000
    ''' <summary>
    ''' Passed to Process.WaitForExit, where -1 means wait with no timeout.
    ''' </summary>
    Private Const INFINITE As Long = -1 '  Infinite timeout

    ' ******************************************************************
    ' *               STRUCTURES FOR CALLING EXTERNALS                 *
    ' ******************************************************************
    'Purpose: Structure for use with Shell And Wait command
    '--------
    Public Structure PROCESS_INFORMATION
        Dim pProcess As Process
    End Structure

    Private Structure STARTUPINFO
        Private iDummy As Integer
    End Structure
    ' ******************************************************************
    ' *              END OF STRUCTURES FOR CALLING EXTERNALS           *
    ' ******************************************************************

    '  ******************************************************************
    '  *       STRUCTURES, VARIABLES AND CONSTANTS FOR THIS MODULE      *
    '  ******************************************************************
    Public Structure udtShellAndWait
        'Input
        Dim sCommand As String              'Command to Run
        Dim sArguments As String            'args to command (added Feburary 2010. V 1.2)
        Dim bShellAndWaitRunning As Boolean 'True when shellandwait entered
        Dim bNoTerminate As Boolean         'TRUE = no forced termination
        Dim lMilliseconds As Integer        'Milliseconds to wait between checks
        '                                    (if 0 then mclMillisecondsDefault
        Dim bLogFile As Boolean             'Whether to log activities to file
        Dim sLogFile As String              'Filename to log to[bLogFile]
        Dim lMaxSize As Integer             'Maximum size of log file [default = 102400 bytes]
        'Work Variables
        Dim dStart As DateTime              'Time process started at
        Dim dFinish As DateTime             'Time process finished at
        Dim dDiff As DateTime               'dFinish - dStart
        Dim lSeconds As Long                'DateDiff(dStart,dFinish)
        Dim bTerminated As Boolean          'Forced termination
        Dim dTerminated As DateTime         'Time forcibly terminated at
        Dim tProcess As PROCESS_INFORMATION 'Process information [not required outside module]
        Private tStart As STARTUPINFO       'Startup information [not required outside module]
        '                                    [needed to fill out for syntax]
    End Structure

    ''--------------------------------------------
    '' ****************************************************************
    ''* FUNCTION: Shell And Wait Program
    ''*-----------
    ''*
    ''*  PURPOSE:  Enables you to spawn a new process, wait for it to 
    ''*  --------  finish, and know exactly when it has finished.
    ''*
    ''*  INPUTS: tShellAndWait    Structure definition in modShellAndWait
    ''*          gives all required info
    '' *****************************************************************
    Public Function ShellAndWait(ByRef tShellAndWait As udtShellAndWait) As Boolean
        tShellAndWait.dStart = Now
        tShellAndWait.bTerminated = False

        Dim blnResult As Boolean
        'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEDAF088CC7"'
        Dim lMilliseconds As Integer

        ' get timeout
        lMilliseconds = tShellAndWait.lMilliseconds
        If lMilliseconds <= 0 Then
            lMilliseconds = mclMillisecondsDefault
        End If

        ' With bNoTerminate the single WaitForExit call returns only when the process exits, so a
        ' termination request is not seen before then.
        If tShellAndWait.bNoTerminate Then
            lMilliseconds = INFINITE
        End If
        ' Written back so the caller can see the interval actually used, for example 1000 when 0
        ' was supplied.
        tShellAndWait.lMilliseconds = lMilliseconds

        tShellAndWait.bShellAndWaitRunning = True
        With tShellAndWait.tProcess
            .pProcess = New Process()
            With .pProcess
                .EnableRaisingEvents = True
                ' With the .NET Framework default UseShellExecute = True, sCommand may be any path
                ' the shell can open, not only an executable.
                .StartInfo.FileName = tShellAndWait.sCommand
                If Not String.IsNullOrEmpty(tShellAndWait.sArguments) Then
                    .StartInfo.Arguments = tShellAndWait.sArguments
                End If
                .Start()

                blnResult = True

                Do While blnResult
                    ' The flag is checked only between waits. After ShellAndWaitTerminate the loop
                    ' ends within about one interval, up to 1000 ms with the default.
                    If tShellAndWait.bTerminated Then
                        blnResult = False
                        Exit Do
                    End If
                    If .HasExited Then
                        blnResult = False
                        Exit Do
                    End If

                    .WaitForExit(lMilliseconds)
                Loop

            End With
        End With

        ' tidy up
        tShellAndWait.bShellAndWaitRunning = False
        tShellAndWait.tProcess.pProcess.Dispose()
        If tShellAndWait.bTerminated Then WriteLogFileTerminated(tShellAndWait)
        WriteLogFile(tShellAndWait)

        Return True

    End Function

    '' ****************************************************************
    ''* FUNCTION: ShellAndWaitTerminate
    ''*-----------
    ''*
    ''*  PURPOSE:  Enables you to force a termination to a shellandwait sub
    ''*  --------
    ''*
    ''*
    ''*  INPUTS: tShellAndWait    Structure definition in modShellAndWait
    Public Function ShellAndWaitTerminate(ByRef tShellAndWait As udtShellAndWait) As Boolean
        ShellAndWaitTerminate = False
        Try
            'if running, and forced termination allowed, can close it
            If tShellAndWait.bShellAndWaitRunning AndAlso Not tShellAndWait.bNoTerminate Then
                If Not tShellAndWait.tProcess.pProcess.CloseMainWindow() Then tShellAndWait.tProcess.pProcess.Kill()
                tShellAndWait.bTerminated = True
                tShellAndWait.dTerminated = Now
                ShellAndWaitTerminate = True
                Exit Function
            End If
        Catch
            ' log
            ' On failure the error text replaces sCommand. A later log entry then shows this
            ' message in the command column instead of the program name.
            tShellAndWait.sCommand = "Forced termination in function ShellAndWaitTerminate. " & Err.Number & ", " & Err.Description
            tShellAndWait.bTerminated = True
            tShellAndWait.dTerminated = Now
            ShellAndWaitTerminate = False
        End Try

        Return ShellAndWaitTerminate

    End Function

    ''* ****************************************************************
    ''* FUNCTION: WriteLogFile
    ''*-----------
    ''*
    ''*  PURPOSE:  Appends an entry to a logfile stating the time that
    ''*  --------  the ShellAndWait Program was called, the time it 
    ''*         finished (or was terminated), the duration
    ''*         and the filename
    ''*
    ''*  INPUTS: tShellAndWait    Structure definition in modShellAndWait
    ''*          gives all required info
    ''*******************************************************************
    Private Function WriteLogFile(ByRef tShellAndWait As udtShellAndWait) As Boolean
        Dim myFile As Integer = -1

        On Error GoTo WriteError

        ' The finish time is taken here, when the entry is written, not when the process ended.
        tShellAndWait.dFinish = Now
        ' The OA date difference becomes a DateTime on the OA base date whose time part is the run
        ' length. A 90 second run formats as 00:01:30 with HH:mm:ss. Runs of 24 hours or more lose
        ' the whole days in that format.
        tShellAndWait.dDiff = DateTime.FromOADate(tShellAndWait.dFinish.ToOADate - tShellAndWait.dStart.ToOADate)
        tShellAndWait.lSeconds = DateDiff(DateInterval.Second, tShellAndWait.dStart, tShellAndWait.dFinish)

        ' write logfile?
        If tShellAndWait.bLogFile Then
            ' Runs before the append, so an oversized file is deleted and this entry starts a new
            ' one.
            KillLogFileIfTooBig(tShellAndWait)

            myFile = FreeFile()
            FileOpen(myFile, tShellAndWait.sLogFile, OpenMode.Append)
            Print(myFile, Format(tShellAndWait.dStart, "general date") & ", ")
            Print(myFile, Format(tShellAndWait.dFinish, "general date") & ", ")
            Print(myFile, Format(tShellAndWait.dDiff, "HH:mm:ss"))
            Print(myFile, ", ")
            ' Each entry is one line: start, finish, duration and command, separated by ", ".
            PrintLine(myFile, tShellAndWait.sCommand)
            FileClose(myFile)

            Return True

        End If

WriteError:

    End Function

    ''* ****************************************************************
    ''* FUNCTION: WriteLogFileTerminated
    ''*-----------
    ''*
    ''*  PURPOSE:  Appends an entry to a logfile when the application has been 
    ''*  --------  forcibly closed
    ''*
    ''*         
    ''*
    ''*  INPUTS: tShellAndWait    Structure definition in modShellAndWait
    ''*          gives all required info
    ''*******************************************************************
    Private Function WriteLogFileTerminated(ByRef tShellAndWait As udtShellAndWait) As Boolean
        Dim myFile As Integer = -1

        On Error GoTo WriteError

        ' write logfile?
        If tShellAndWait.bLogFile Then
            KillLogFileIfTooBig(tShellAndWait)

            myFile = FreeFile()
            FileOpen(myFile, tShellAndWait.sLogFile, OpenMode.Append)
            ' This entry holds only the termination time and the text "Forced Termination", with
            ' no command or duration.
            Print(myFile, Format(tShellAndWait.dTerminated, "general date"))
            PrintLine(myFile, ", Forced Termination")
            FileClose(myFile)

            Return True

        End If

WriteError:

    End Function

    '' ****************************************************************
    ''* FUNCTION: KillLogFileIfTooBig
    ''*-----------
    ''*
    ''*  PURPOSE:  Kill the logfile if it is too big
    ''*  --------  
    ''*
    ''*  INPUTS: tShellAndWait    Structure definition in modShellAndWait
    ''*          gives all required info
    '' *****************************************************************
    Private Function KillLogFileIfTooBig(ByRef tShellAndWait As udtShellAndWait) As Boolean

        Dim myFile As Integer
        Dim lMaxSize As Long
        Dim lLOF As Long

        If tShellAndWait.bLogFile Then
            If tShellAndWait.lMaxSize = 0 Then
                lMaxSize = mclMaxDefault
            Else
                lMaxSize = tShellAndWait.lMaxSize
            End If

            On Error GoTo Err_KillLogFileIfTooBig
            myFile = FreeFile()
            ' Opening for Input raises when the log file does not exist yet. A missing file is
            ' therefore left alone, and the function returns False.
            FileOpen(myFile, tShellAndWait.sLogFile, OpenMode.Input)
            lLOF = LOF(myFile)
            FileClose(myFile)

            ' The test is strictly greater. With the default limit, a file of exactly 102400 bytes
            ' is kept and one of 102401 bytes is deleted. A negative lMaxSize is used as given, so
            ' any existing file is deleted.
            If lLOF > lMaxSize Then
                Kill(tShellAndWait.sLogFile)
                Return True
            End If
        End If
Err_KillLogFileIfTooBig:
    End Function
End Module
