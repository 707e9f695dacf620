Option Compare Text

''' <summary>
''' This module contains generic functions to work with MS Windows Scripting Host
''' </summary>
Public Module SSUtilsWSH

    ''' <summary>
    ''' These names are the keys GetSpecialFolder matches. With Option Compare Text, the match
    ''' ignores case.
    ''' </summary>
    Public Const SF_AllUsersDesktop As String = "AllUsersDesktop"
    Public Const SF_AllUsersStartMenu As String = "AllUsersStartMenu"
    Public Const SF_AllUsersPrograms As String = "AllUsersPrograms"
    Public Const SF_AllUsersStartup As String = "AllUsersStartup"
    Public Const SF_Desktop As String = "Desktop"
    Public Const SF_Favorites As String = "Favorites"
    Public Const SF_Fonts As String = "Fonts"
    Public Const SF_MyDocuments As String = "MyDocuments"
    Public Const SF_NetHood As String = "NetHood"
    Public Const SF_PrintHood As String = "PrintHood"
    Public Const SF_Programs As String = "Programs"
    Public Const SF_Recent As String = "Recent"
    Public Const SF_SendTo As String = "SendTo"
    Public Const SF_StartMenu As String = "StartMenu"
    Public Const SF_Startup As String = "Startup"
    Public Const SF_Templates As String = "Templates"


    ''' <summary>
    ''' Create Shortcut in a given folder location.
    ''' </summary>
    ''' <param name="sFolderName">The folder in which the shortcut is created</param>
    ''' <param name="sShortcutName">The filename of the shortcut</param>
    ''' <param name="sDescription">The description of the shortcut (Optional)</param>
    ''' <param name="sTargetPath">The filepath of what is wanted to be shortcutted</param>
    ''' <param name="sWorkingDir">The working directory</param>
    ''' <param name="sIconLocation">The iconlocation and index</param>
    ''' <param name="sHotkey">The shortcut hotkey</param>
    ''' <param name="nWindowStyle">The expected window style</param>
    ''' <param name="sArgs">Command line parameters</param>

    ' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/script56/html/wsmthcreateshortcut.asp?frame=true

    Public Sub CreateShortCutInFolder(sFolderName As String, sShortcutName As String, sDescription As String, sTargetPath As String, sWorkingDir As String, sIconLocation As String, sHotKey As String, nWindowStyle As Integer, sArgs As String)
        CreateShortCut(sFolderName, sShortcutName, sDescription, sTargetPath, sWorkingDir, sIconLocation, sHotKey, nWindowStyle, sArgs)
    End Sub

    ''' <summary>
    ''' Create Shortcut on Desktop
    ''' </summary>
    ''' <param name="sShortcutName">The filename of the shortcut</param>
    ''' <param name="sDescription">The description of the shortcut (Optional)</param>
    ''' <param name="sTargetPath">The filepath of what is wanted to be shortcutted</param>
    ''' <param name="sIconLocation">The iconlocation and index</param>
    ''' <param name="sHotkey">The hotkey to use</param>
    ''' <param name="nWindowStyle">The expected window style</param>
    Public Sub CreateShortCutOnDesktop(sShortcutName As String, sDescription As String, sTargetPath As String, sWorkingDir As String, sIconLocation As String, sHotKey As String, nWindowStyle As Integer, sArgs As String)
        ' SpecialDirectories.Desktop is the current user's desktop, not the all-users one.
        CreateShortCut(My.Computer.FileSystem.SpecialDirectories.Desktop, sShortcutName, sDescription, sTargetPath, sWorkingDir, sIconLocation, sHotKey, nWindowStyle, sArgs)
    End Sub

    ''' <summary>
    ''' Create Shortcut on Startup
    ''' </summary>
    ''' <param name="bAllUsers">If the shortcut should be created in Common Startup or User Startup</param>
    ''' <param name="sShortcutName">The filename of the shortcut</param>
    ''' <param name="sDescription">The description of the shortcut (Optional)</param>
    ''' <param name="sTargetPath">The filepath of what is wanted to be shortcutted</param>
    ''' <param name="sIconLocation">The iconlocation and index</param>
    ''' <param name="sHotkey">The hotkey to use</param>
    ''' <param name="nWindowStyle">The expected window style</param>
    Public Sub CreateShortCutOnStartup(bAllUsers As Boolean, sShortcutName As String, sDescription As String, sTargetPath As String, sWorkingDir As String, sIconLocation As String, sHotKey As String, nWindowStyle As Integer, sArgs As String)

        Dim sShortCutFolder As String = ""

        ' Create Shortcut in user´s or all users Startup folder
        If bAllUsers = True Then
            ' With ALLUSERSPROFILE set to C:\ProgramData, this gives C:\ProgramData\Start
            ' Menu\Programs\Startup. An unset variable concatenates as empty, leaving a path that
            ' starts with the separator.
            sShortCutFolder = Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & System.IO.Path.DirectorySeparatorChar & "Start Menu" & System.IO.Path.DirectorySeparatorChar & SF_Programs & System.IO.Path.DirectorySeparatorChar & SF_Startup
        Else
            ' This is the Startup folder under the current user's Programs menu.
            sShortCutFolder = My.Computer.FileSystem.SpecialDirectories.Programs & System.IO.Path.DirectorySeparatorChar & SF_Startup
        End If

        CreateShortCut(sShortCutFolder, sShortcutName, sDescription, sTargetPath, sWorkingDir, sIconLocation, sHotKey, nWindowStyle, sArgs)

    End Sub

    ''' <summary>
    ''' The shortcut is saved as "&lt;location&gt;\&lt;name&gt;.lnk", so sShortcutName takes no
    ''' extension: C:\Tools and Repair give C:\Tools\Repair.lnk. The folder is not created here, and
    ''' errors reach the caller because nothing is caught.
    ''' </summary>
    Public Sub CreateShortCut(sShortcutLocation As String, sShortcutName As String, sDescription As String, sTargetPath As String, sWorkingDir As String, sIconLocation As String, sHotKey As String, nWindowStyle As Integer, sArgs As String)
        Dim oWSHShell As New IWshRuntimeLibrary.WshShell
        Dim oShortCut As IWshRuntimeLibrary.IWshShortcut
        oShortCut = oWSHShell.CreateShortcut(sShortcutLocation & System.IO.Path.DirectorySeparatorChar & sShortcutName & ".lnk")
        oShortCut.TargetPath = sTargetPath
        ' Under WSH, 1 is a normal window, 3 is maximized and 7 is minimized.
        oShortCut.WindowStyle = nWindowStyle
        oShortCut.Description = sDescription
        oShortCut.WorkingDirectory = sWorkingDir
        ' IconLocation takes "path,index", for example C:\Tools\app.exe,0.
        oShortCut.IconLocation = sIconLocation
        oShortCut.Arguments = sArgs
        oShortCut.Hotkey = sHotKey
        ' Nothing is written until Save, and an existing shortcut with the same name is replaced.
        oShortCut.Save()
    End Sub

    Public Function DeleteShortCut(sShortcutLocation As String, sShortcutName As String, Optional ByVal bShowMsgBox As Boolean = True, Optional ByVal bWriteLogFile As Boolean = False) As Boolean

        Dim bReturnCode As Boolean = True
        Dim sFilePath As String = ""

        Try

            ' This uses the same path rule as CreateShortCut, so the name is passed without
            ' ".lnk".
            sFilePath = sShortcutLocation & System.IO.Path.DirectorySeparatorChar & sShortcutName & ".lnk"
            ' File.Delete does not throw for a missing file, so a shortcut that is already gone
            ' still returns True. A missing folder or a locked file returns False.
            System.IO.File.Delete(sFilePath)

        Catch ex As Exception
            ShowErrorEx(ex, "Error deleting shortcut: " & Box(sFilePath, 0, 0, "", ""), bShowMsgBox, True, bWriteLogFile)
            bReturnCode = False
        Finally
            ' The result is set in Finally, so it is True unless the catch ran.
            DeleteShortCut = bReturnCode
        End Try

    End Function

    Public Function GetSpecialFolder(bAllUsers As Boolean, sSpecialFolder As String, Optional ByVal bShowMsgBox As Boolean = True, Optional ByVal bWriteLogFile As Boolean = False) As String

        Dim sFolder As String = ""

        Try

            ' Visual Basic cases do not fall through. Only the two desktop names and StartMenu
            ' assign sFolder, and every other name, matched or not, returns an empty string.
            Select Case sSpecialFolder
                ' Both desktop names return the current user's desktop, and bAllUsers is not read
                ' for them.
                Case SF_AllUsersDesktop
                    sFolder = My.Computer.FileSystem.SpecialDirectories.Desktop
                Case SF_AllUsersStartMenu
                Case SF_AllUsersPrograms
                Case SF_AllUsersStartup
                Case SF_Desktop
                    sFolder = My.Computer.FileSystem.SpecialDirectories.Desktop
                Case SF_Favorites
                Case SF_Fonts
                Case SF_MyDocuments
                Case SF_NetHood
                Case SF_PrintHood
                Case SF_Programs
                Case SF_Recent
                Case SF_SendTo
                Case SF_StartMenu
                    ' Just setup startup folder
                    If bAllUsers Then
                        sFolder = Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & System.IO.Path.DirectorySeparatorChar & "Start Menu" & System.IO.Path.DirectorySeparatorChar & SF_Programs & System.IO.Path.DirectorySeparatorChar & SF_Startup
                    Else
                        sFolder = My.Computer.FileSystem.SpecialDirectories.Programs & System.IO.Path.DirectorySeparatorChar & SF_Startup
                    End If
                Case SF_Startup
                Case SF_Templates
            End Select

        Catch ex As Exception
            ShowErrorEx(ex, "Error finding special folder: " & Box(sSpecialFolder, 0, 0, "", ""), bShowMsgBox, True, bWriteLogFile)
        Finally
            ' The result is set in Finally, so an exception still returns the value held, which is
            ' empty if none was assigned.
            GetSpecialFolder = sFolder
        End Try

    End Function

End Module
