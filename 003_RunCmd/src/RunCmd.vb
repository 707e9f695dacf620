' Runs a command that is stored in a text file, driven by seven positional arguments. Main takes
' the raw arguments from SSUtilsCLP, echoes them numbered to the console and converts them to a
' delete mode and flags. If an argument is missing or won't convert, it shows a usage message and
' waits for input before quitting. Otherwise it reads the named file through SSUtils.FileTextRead,
' passes the file's text to SSUtils.OpenLocCMD and deletes the file according to the delete mode.
Option Explicit On
Option Strict On
Imports System.IO
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Information

Module RunCmd

    Sub Main()
        Dim oCLP As New SSUtilsCLP
        Dim sCmdLine As String
        Dim iDeleteFile As Integer
        Dim bAsAdmin As Boolean
        Dim bShowError As Boolean
        Dim bWriteToLogFile As Boolean
        Dim bShowCmdLine As Boolean
        Dim bPauseOnSuccess As Boolean
        Dim sFileCMD As String
        Dim sCMDLOG As String
        Dim ndx As Integer

        ' ParseCommandLineArgs fills m_CmdLineList with the unaltered arguments. With none given,
        ' the program prints a notice and ends before any defaults are set.
        If oCLP.ParseCommandLineArgs = False Then

            Console.WriteLine("(1) No command line parameters!")

            Exit Sub

        ElseIf oCLP.m_CmdLineList.Count = 0 Then

            Console.WriteLine("(1) No command line parameters!")

            Exit Sub

        End If


        ' These defaults are set before the Try so the Catch has flags to use if parsing fails
        ' partway. For example, if the fourth argument converts but the fifth is missing, the
        ' Catch uses the given show-error flag together with the default log flag True.
        bShowError = False
        bWriteToLogFile = True
        bPauseOnSuccess = False

        sFileCMD = ""

        sCMDLOG = ""

        ndx = 1

        Try

            For Each sArg As String In oCLP.m_CmdLineList

                ' Builds one "n: argument" line per argument, numbered from 1 to match the usage
                ' text.
                sCMDLOG += ndx.ToString + ": " + CStr(sArg) + vbCrLf

                ndx += 1

            Next

            Console.WriteLine(sCMDLOG)

            ' Parse the command line parameters.

            sCmdLine = oCLP.m_CmdLineList(0).ToString
            ' Arguments map by position, so at least seven are needed and any beyond seven are
            ' ignored. A missing index or a value that CInt or CBool can't convert throws into the
            ' Catch. "1" and "0" convert to True and False.
            iDeleteFile = CInt(oCLP.m_CmdLineList(1))
            bAsAdmin = CBool(oCLP.m_CmdLineList(2))
            bShowError = CBool(oCLP.m_CmdLineList(3))
            bWriteToLogFile = CBool(oCLP.m_CmdLineList(4))
            bShowCmdLine = CBool(oCLP.m_CmdLineList(5))
            bPauseOnSuccess = CBool(oCLP.m_CmdLineList(6))

            If bShowCmdLine = True Then

                MsgBox(sCMDLOG)

            End If

        Catch ex As Exception

            Dim sMsg As String

            sMsg = "Error in commmand line parameters! Use the following:" + vbCrLf + vbCrLf + _
                "1. Fully qualified filename to execute" + vbCrLf + _
                "2. Delete the file after run. No, on success, on success/fail (0/1/2)" + vbCrLf + _
                "3. Run As Administrator (0/1)" + vbCrLf + _
                "4. Show error (0/1)" + vbCrLf + _
                "5. Write to log file (0/1)" + vbCrLf + _
                "6. Display the actual command line (0/1)" + vbCrLf + _
                "7. Pause for testing installer on success (0 for deployment) (0/1)"

            ' Error number 5 takes the plain ShowError call without the exception; any other
            ' number passes the exception to ShowErrorEx.
            If Err.Number = 5 Then

                SSUtils.ShowError(sMsg, bShowError, False, bWriteToLogFile, MsgBoxStyle.Critical)

            Else

                SSUtils.ShowErrorEx(ex, sMsg, bShowError, bWriteToLogFile, False)

            End If
            Console.WriteLine("Press any key to continue...")

            ' Blocks on console input so the usage text stays visible before the program exits.
            Console.Read()

            Exit Sub

        End Try

        ' FileTextRead fills sFileCMD by reference. If it fails, nothing is launched or deleted
        ' and control falls through to the optional pause.
        If SSUtils.FileTextRead(sCmdLine, sFileCMD, bShowError, bWriteToLogFile, True) = enumSSUtils.SUCCESS Then

            If sFileCMD.Length <= 0 Then

                Console.WriteLine("Empty file: " + SSUtils.Box(sCmdLine, 0, 0, "", ""))

                ' Mode 2 deletes an empty file here; nothing is launched.
                If iDeleteFile = 2 Then

                    File.Delete(sCmdLine)

                End If

            Else

                Console.WriteLine("Launching: " + SSUtils.Box(sFileCMD, 0, 0, "", ""))

                ' OpenLocCMD is evaluated first, so the command is always launched. Its result
                ' only decides whether the delete step is entered, and mode 0 never deletes.
                If SSUtils.OpenLocCMD(sFileCMD, bAsAdmin, bShowError, bWriteToLogFile, True) OrElse iDeleteFile = 2 Then

                    Try

                        ' Mode 1 deletes the file when OpenLocCMD returned True, mode 2 whether or
                        ' not it did.
                        If iDeleteFile = 1 OrElse iDeleteFile = 2 Then

                            File.Delete(sCmdLine)

                        End If

                    Catch ex As Exception

                        ' A failed delete is reported but does not stop the program.
                        SSUtils.ShowErrorEx(ex, "Error deleting file:" + vbCrLf + vbCrLf + sCmdLine, bShowError, bWriteToLogFile, True)

                    End Try

                End If

            End If

        End If


        ' The pause is reached whether or not reading or launching succeeded; only the usage-error
        ' path exits without it.
        If bPauseOnSuccess = True Then

            Console.Read()

        End If

    End Sub

End Module
