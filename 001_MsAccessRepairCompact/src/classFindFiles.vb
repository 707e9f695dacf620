' Lists the files in one directory that match a wildcard, keeping each file's name, length and
' creation time as a classFindFilesInfo in an internal list. FindFiles replaces the list's
' contents and returns a status code, and FindOne stops after the first match and passes it back
' by reference. Count and GetFileItem read the list by index, and FindNext steps through it with a
' counter.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Collections

Public Class classFindFilesInfo
    Inherits SSUtils

    Public m_Name As String
    Public m_Size As Long
    Public m_DateTime As DateTime

    Public Sub New()
        m_Name = ""
        m_Size = 0
        m_DateTime = DateTime.MinValue

    End Sub

    Public Sub New(sName As String, lSize As Long, dtDateTime As DateTime)
        m_Name = sName
        m_Size = lSize
        m_DateTime = dtDateTime

    End Sub

    Public Overrides Function ToString() As String
        ' For a file named a.mdb of 1024 bytes this gives "[a.mdb]", then "1024 bytes", then the
        ' date, each on its own line.
        Return "[" & m_Name & "]" & vbCrLf & m_Size & " bytes" & vbCrLf & m_DateTime

    End Function

End Class

Public Class classFindFiles

    Private m_FileList As ArrayList = New ArrayList
    Private m_bFindFirstCalled As Boolean
    Private m_Ctr As Long

    Public Sub New()
        Clear()

    End Sub

    Public Sub Clear()
        m_FileList.Clear()
        m_bFindFirstCalled = False
        m_Ctr = 0

    End Sub

    Public Function FindOne(sPath As String, ByRef ffi As classFindFilesInfo,
                            Optional sFileSpec As String = "*.*") As enumSSUtils
        Dim enumReturn As enumSSUtils
        enumReturn = FindFiles(sPath, sFileSpec, True)
        If (enumReturn = enumSSUtils.SUCCESS) Then
            ' SUCCESS is returned only when the list is not empty, so index 0 exists here.
            ffi = CType(m_FileList(0), classFindFilesInfo)
        End If
        Return enumReturn

    End Function

    Public Function FindFiles(sPath As String, Optional sFileSpec As String = "*.*",
                              Optional bFirstOnly As Boolean = False) As enumSSUtils
        Dim enumReturn As enumSSUtils = enumSSUtils.SUCCESS
        Try
            ' start at the specified directory 
            Dim dir = New DirectoryInfo(sPath)

            m_FileList.Clear()

            ' Subfolders are not searched, and with bFirstOnly the loop ends after adding one
            ' file.
            For Each file As FileInfo In dir.GetFiles(sFileSpec, SearchOption.TopDirectoryOnly)
                Dim sName As String = file.Name
                Dim lSize As Long = file.Length
                Dim dtCreated As DateTime = file.CreationTime
                Dim ffi As New classFindFilesInfo(sName, lSize, dtCreated)
                m_FileList.Add(ffi)
                If (bFirstOnly) Then
                    Exit For
                End If
            Next

        Catch ex As Exception
            SSUtils.ShowErrorEx(ex, "Error occurred searching for files in FindFiles: ", False, False, False)
            enumReturn = enumSSUtils.EX_FILE_EXISTS

        End Try
        ' An empty list overrides any earlier status, so a search that matched nothing, or failed
        ' after the list was cleared, reports EX_FILE_NOT_FOUND.
        If (m_FileList.Count = 0) Then
            enumReturn = enumSSUtils.EX_FILE_NOT_FOUND
        End If
        Return enumReturn

    End Function

    Public Function Count() As Integer
        Return m_FileList.Count()

    End Function

    Public Function GetFileItem(nItemNumber As Integer) As classFindFilesInfo
        ' An index outside 0 to Count - 1 makes ArrayList throw.
        Dim ffi As classFindFilesInfo = CType(m_FileList(nItemNumber), classFindFilesInfo)
        Return ffi

    End Function

    Public Function FindNext() As classFindFilesInfo
        If (m_bFindFirstCalled) Then
            ' The counter is raised before it is read, so when it starts at 0 the first call
            ' returns item 1.
            m_Ctr += 1
            ' With 3 files, counters 1 and 2 return items, and 3 returns Nothing.
            If (m_Ctr <= m_FileList.Count - 1) Then
                Dim ffi As classFindFilesInfo = CType(m_FileList(CInt(m_Ctr)), classFindFilesInfo)
                Return ffi
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If

    End Function

End Class
