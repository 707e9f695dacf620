' Collects full paths of folders and files under a starting folder into one shared list, then
' copies that list to the console, a message box or WinForms list, grid and view controls.
' LoopNodes walks the tree recursively and LoopSingle reads a single folder; both append to the
' same list and check a shared cancel flag before doing any work. Results build up across calls
' until Clear empties the list and resets the flag. Option Compare Text makes every InStr name
' match here case-insensitive.
Option Compare Text
Public Class classNodes

    'ArrayList For loading up str names, file/folder, File in Folder
    Private m_aNodes
    ''' <summary>
    ''' Once True, each later LoopNodes or LoopSingle call returns at once. Only Clear or
    ''' CancelSearch(False) lets searching run again.
    ''' </summary>
    Private m_CancelSearch As Boolean = False
    Private ReadOnly lockCancelSearch As New Object()

    ''' <summary>
    ''' The lock lets a caller on another thread set the flag while a walk reads it.
    ''' </summary>
    Public Sub CancelSearch(Val As Boolean)
        SyncLock (lockCancelSearch)
            m_CancelSearch = Val
        End SyncLock
    End Sub

    Public Function CancelSearch() As Boolean
        SyncLock (lockCancelSearch)
            Return m_CancelSearch
        End SyncLock
    End Function

    Public Sub New()
        m_aNodes = New ArrayList()
    End Sub

    ''' <summary>
    ''' Call this before a new search. LoopSingle, and LoopNodes with bSearchSubFolders False, leave
    ''' the flag True, so the next search would return without adding anything.
    ''' </summary>
    Public Sub Clear()
        m_aNodes.Clear()
        CancelSearch(False)
    End Sub

    ''' <summary>
    ''' Can enumerate Folder(s) and/or File(s)
    ''' Explanation of sSearchBy* Parameters:
    ''' If search for "Old" or any file*.Contains*() the given name.  So searchByFileName = "Old" will match Told, Old, Older.
    ''' Whereas, searchByFolderName* = "a" will match Alarma, SIA, Maps, etc...
    ''' </summary>
    ''' <param name="sPath">Full Path to search thru</param>
    ''' <param name="bReturnFolders">Want to return Folders?</param>
    ''' <param name="bReturnFiles">Want to return Files? </param>
    ''' <param name="sSearchByFolder">[Optional] Search for a "Specific" string in Folder</param>
    ''' <param name="sSearchByFile">[Optional] Search for a "Specific" string in File Name</param>
    ''' <param name="bSearchSubFolders">Want to search within sub Folders?</param>
    Public Sub LoopNodes(sPath As String, bReturnFolders As Boolean, bReturnFiles As Boolean, Optional ByRef sSearchByFolder As String = "", Optional ByRef sSearchByFile As String = "", Optional bSearchSubFolders As Boolean = True)

        ' A trailing separator is appended only for the DirectoryInfo. For "C:\Data", di opens
        ' "C:\Data\" while added entries are built as "C:\Data\" & name.
        Dim di As New IO.DirectoryInfo(IIf(IO.Path.DirectorySeparatorChar = Right(sPath, 1), sPath, sPath + IO.Path.DirectorySeparatorChar))
        Dim diAr As IO.DirectoryInfo
        Dim currentFile As IO.FileInfo

        If CancelSearch() Then
            Return
        End If
        ' Pumps pending UI messages once per folder visited, so a cancel click can take effect
        ' between folders.
        System.Windows.Forms.Application.DoEvents()

        ' Subfolders are handled before this folder's files. Each folder is added before its own
        ' contents, and a folder's files come after everything beneath it.
        If bSearchSubFolders Then
            ' If GetDirectories throws, for example on access denied, the exception is swallowed
            ' and that folder's subtree is skipped. The file step below still runs.
            Try
                If sSearchByFolder = "" Then
                    For Each diAr In di.GetDirectories()
                        If bReturnFolders Then
                            m_aNodes.Add(sPath + IO.Path.DirectorySeparatorChar + diAr.Name)
                        End If
                        ' Each recursive call passes True for subfolders, so the existing rule
                        ' that ends the walk applies only at the top level.
                        LoopNodes(sPath + IO.Path.DirectorySeparatorChar + diAr.Name, bReturnFolders, bReturnFiles, sSearchByFolder, sSearchByFile, True)
                    Next diAr
                Else
                    Try
                        For Each diAr In di.GetDirectories()
                            ' InStr returns the 1-based match position, or 0 when there is no
                            ' match. With a folder filter, matching folders are added even when
                            ' bReturnFolders is False.
                            If InStr(diAr.Name, sSearchByFolder) > 0 Then
                                m_aNodes.Add(sPath + IO.Path.DirectorySeparatorChar + diAr.Name)
                            End If
                            LoopNodes(sPath + IO.Path.DirectorySeparatorChar + diAr.Name, bReturnFolders, bReturnFiles, sSearchByFolder, sSearchByFile, True)
                        Next diAr
                    Catch ex As Exception
                    End Try
                End If
            Catch ex As Exception
            End Try
        End If

        If bReturnFiles Then
            Try
                ' An empty filter adds every file. Otherwise only names containing sSearchByFile
                ' in any letter case are added.
                If sSearchByFile = "" Then
                    For Each currentFile In di.GetFiles
                        m_aNodes.Add(sPath + IO.Path.DirectorySeparatorChar + currentFile.Name)
                    Next
                Else
                    For Each currentFile In di.GetFiles
                        If InStr(currentFile.Name, sSearchByFile) > 0 Then
                            m_aNodes.Add(sPath + IO.Path.DirectorySeparatorChar + currentFile.Name)
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
            ' Only a walk without subfolders ends here; in a subfolder of a walk this would stop
            ' the folders still to come.
            If Not bSearchSubFolders Then CancelSearch(True)
        End If

    End Sub

    ''' <summary>
    ''' Reads only the top level of sPath. There is no Try here, so an unreadable folder throws to
    ''' the caller.
    ''' </summary>
    Public Sub LoopSingle(sPath As String, Optional ByRef sSearchByFile As String = "")

        Dim di As New IO.DirectoryInfo(IIf(IO.Path.DirectorySeparatorChar = Right(sPath, 1), sPath, sPath + IO.Path.DirectorySeparatorChar))
        Dim currentFile As IO.FileInfo

        If CancelSearch() Then
            Return
        End If
        System.Windows.Forms.Application.DoEvents()

        If sSearchByFile = "" Then
            For Each currentFile In di.GetFiles
                m_aNodes.Add(sPath + IO.Path.DirectorySeparatorChar + currentFile.Name)
            Next
        Else
            For Each currentFile In di.GetFiles
                If InStr(currentFile.Name, sSearchByFile) > 0 Then
                    m_aNodes.Add(sPath + IO.Path.DirectorySeparatorChar + currentFile.Name)
                End If
            Next
        End If

        ' Sets the flag after one pass, so repeat calls add nothing until Clear runs.
        CancelSearch(True)

    End Sub

    Public Sub ConsolePrintNum()
        Console.WriteLine("Total Folders/Files Found: " & m_aNodes.Count())
    End Sub

    Public Sub ConsolePrintStr()
        For Each e As String In m_aNodes
            Console.WriteLine(vbTab & e)
        Next
    End Sub

    Public Sub ToStringArray(ByRef sArray() As String)
        ' Passes the whole list to SSUtils.CopyArrListToStrArr to fill the caller's array.
        Call SSUtils.CopyArrListToStrArr(m_aNodes, sArray)
    End Sub

#Region "Helper Functions - Copy ArrayList -> UI"

    Public Sub CopyToListBox(ByRef lstListBox As System.Windows.Forms.ListBox)

        ' With an empty list the control is left unchanged, not cleared.
        If m_aNodes.Count > 0 Then
            Dim sArrList() As String
            SSUtils.CopyArrListToStrArr(m_aNodes, sArrList)
            lstListBox.Items.Clear()
            lstListBox.Items.AddRange(sArrList)
        End If

    End Sub

    Public Sub CopyToCheckedListBox(ByRef lstListBox As System.Windows.Forms.CheckedListBox)

        If m_aNodes.Count > 0 Then
            Dim sArrList() As String
            SSUtils.CopyArrListToStrArr(m_aNodes, sArrList)
            lstListBox.Items.Clear()
            lstListBox.Items.AddRange(sArrList)
        End If

    End Sub

    ''' <summary>
    ''' This won't populate rest of grid if File and Folder column aren't given.
    ''' </summary>
    ''' <param name="dgvDataGridView"></param>
    Public Sub CopyToDataGridView(ByRef dgvDataGridView As System.Windows.Forms.DataGridView, Optional nColFilename As Integer = 0, Optional nColFile As Integer = 0, Optional nColFolder As Integer = 1)
        If m_aNodes.Count > 0 Then
            Dim sArrList(-1) As String
            SSUtils.CopyArrListToStrArr(m_aNodes, sArrList)
            dgvDataGridView.Rows.Clear()

            For Each sK As String In sArrList
                Dim currentRow As System.Windows.Forms.DataGridViewRow = CType(dgvDataGridView.Rows(0).Clone(), System.Windows.Forms.DataGridViewRow)
                currentRow.Cells(nColFile).Value = System.IO.Path.GetFileName(sK)
                currentRow.Cells(nColFolder).Value = System.IO.Path.GetDirectoryName(sK)
                currentRow.Cells(nColFilename).Value = sK
                dgvDataGridView.Rows.Add(currentRow)
            Next
        End If

    End Sub

    Public Sub CopyToListView(ByRef lvListView As System.Windows.Forms.ListView, nColFilename As Integer, Optional nColFile As Integer = -1, Optional nColFolder As Integer = -1)
        Dim lviItem As System.Windows.Forms.ListViewItem

        If m_aNodes.Count > 0 Then
            Dim sArrList(-1) As String
            SSUtils.CopyArrListToStrArr(m_aNodes, sArrList)
            lvListView.Items.Clear()

            For Each sK As String In sArrList
                Dim sFile = System.IO.Path.GetFileName(sK)
                Dim sFolder = System.IO.Path.GetDirectoryName(sK)
                ' The upper bound is the largest column index plus one. With columns 0, 1 and 2
                ' that gives four strings, and the last stays unset.
                Dim sFileDesc(Math.Max(nColFilename, Math.Max(nColFile, nColFolder)) + 1) As String

                ' nColFilename has no negative check, so it must be a valid index. The file and
                ' folder columns are filled only when they are zero or greater.
                sFileDesc(nColFilename) = sK
                If nColFile >= 0 Then sFileDesc(nColFile) = sFile
                If nColFolder >= 0 Then sFileDesc(nColFolder) = sFolder
                lviItem = New System.Windows.Forms.ListViewItem(sFileDesc)
                lvListView.Items.Add(lviItem)
            Next
        End If

    End Sub

#End Region

    Public Sub ShowMsgBox(Optional ByRef sName As String = "Nodes:")
        ' A one-element placeholder array. ToStringArray passes it by reference to be filled from
        ' the list before display.
        Dim sArr(0) As String
        Call ToStringArray(sArr)
        Call SSUtils.DisplayStringArr(sName, sArr)
    End Sub

End Class
