Option Compare Text

Imports System.Windows.Forms
Imports System.Reflection

Module SSUtilsForms
#Region "Listbox Functions"

    ''' <summary>
    ''' Copies each selected ListBox item, in SelectedIndices order, into aString; with nothing
    ''' selected the array ends up zero-length rather than Nothing. Items must be String instances,
    ''' because SetValue on a String array does not convert other types.
    ''' </summary>
    Public Sub LoadListBoxSelIntoStringArr(ByVal lstBox As ListBox, ByRef aString() As String)
        Dim n As Integer = 0
        Dim i As Integer = 0
        Dim g As ListBox.SelectedIndexCollection

        ' Resizing to zero first replaces whatever array the caller passed, so an empty selection
        ' never returns a previous result.
        Array.Resize(aString, 0)
        g = lstBox.SelectedIndices
        n = g.Count
        If (n > 0) Then
            Array.Resize(aString, n)
            ' n becomes the last index; with 3 selected items the loop runs for i = 0, 1 and 2.
            n -= 1
            For i = 0 To n
                aString.SetValue(lstBox.Items(g(i)), i)
            Next
        End If
    End Sub

    '*************************************************************************************
    '** Function: LoadListViewSelIntoStringArr
    '** Desc:Loads a listview selection into a string array.  A sub is used so we can
    '** resize the array by ref.
    '** Date Created:	11/02/02
    '*************************************************************************************
    Public Sub LoadListViewSelIntoStringArr(ByVal lstView As ListView, ByRef aString() As String)
        Dim n As Integer = 0
        Dim i As Integer = 0
        Dim g As ListView.SelectedListViewItemCollection
        Dim o As ListViewItem

        Array.Resize(aString, 0)
        g = lstView.SelectedItems
        n = g.Count
        If (n > 0) Then
            Array.Resize(aString, n)
            For Each o In g
                ' Takes the second column (SubItems index 1), not the item's own text, so every
                ' selected item needs at least two subitems or this throws; i tracks the position
                ' because For Each gives no index.
                aString.SetValue(o.SubItems(1).Text, i)
                i += 1
            Next
        End If
    End Sub

    '*************************************************************************************
    '** Function: LoadListBoxIntoStringArr
    '** Desc:Loads a listbox into a string array.  A sub is used so we can
    '** resize the array by ref.
    '** Date Created:	11/02/02
    '*************************************************************************************
    Public Sub LoadListBoxIntoStringArr(ByVal lstBox As ListBox, ByRef aStr() As String)
        Dim n As Integer = 0
        Dim i As Integer = 0

        ' The array is emptied first, as in the selection helpers, so an empty ListBox gives the
        ' caller a zero-length array.
        Array.Resize(aStr, 0)
        n = lstBox.Items.Count
        If (n > 0) Then
            Array.Resize(aStr, n)
            n -= 1
            ' Copies every item, whether selected or not, in list order.
            For i = 0 To n
                aStr.SetValue(lstBox.Items(i), i)
            Next
        End If
    End Sub

    '*************************************************************************************
    '** Function: LoadCheckedListBoxIntoStringArr
    '** Desc:Loads a checkedlistbox into a string array.  A sub is used so we can
    '** resize the array by ref.
    '** Date Created:	11/02/02
    '*************************************************************************************
    Public Sub LoadCheckedListBoxIntoStringArr(ByRef clbObj As CheckedListBox, ByRef aString As ArrayList)
        Dim sStr As String = ""

        ' Appends to the caller's ArrayList without clearing it, so repeated calls accumulate, and
        ' aString must already exist; the String loop variable converts each checked item.
        If (clbObj.CheckedItems.Count > 0) Then
            For Each sStr In clbObj.CheckedItems
                aString.Add(sStr)
            Next
        End If
    End Sub

#End Region

#Region "Form Dialog Funcations"

    ''' <summary>
    ''' Shows objOFD set to require an existing file and path, and returns the dialog result;
    ''' sFilename supplies the initial name and is overwritten only on OK, so after Cancel it keeps
    ''' the caller's value.
    ''' </summary>
    Function OpenFile(ByRef objOFD As OpenFileDialog, _
                       ByVal sPath As String, _
                   ByRef sFilename As String, _
                       ByVal sDefaultExt As String, _
                       ByVal sFilter As String, _
                       Optional ByVal sMsg As String = "", _
                       Optional ByVal sTitle As String = "", _
                       Optional ByVal bLogFileWrite As Boolean = True) As DialogResult

        Dim bRet As DialogResult = System.Windows.Forms.DialogResult.Cancel
        Try
            With objOFD
                .AddExtension = True
                .CheckFileExists = True
                .CheckPathExists = True
                ' ReadOnlyChecked only presets the dialog's read-only check box and does not
                ' restrict the file.
                .ReadOnlyChecked = True
                .DefaultExt = sDefaultExt
                .Filter = sFilter
                .InitialDirectory = sPath
                .FileName = sFilename
                .Title = sTitle
                bRet = .ShowDialog()
                If (bRet = System.Windows.Forms.DialogResult.OK) Then
                    sFilename = .FileName
                End If
            End With
        Catch ex As Exception
            ' After any exception the result stays Cancel, so callers see a failure as a cancelled
            ' dialog; an empty sMsg selects the default text.
            ShowErrorEx(ex, IIf(sMsg = "", "Error in OpenFile()", sMsg), True, bLogFileWrite, False)
        End Try
        OpenFile = bRet
    End Function

    ''' <summary>
    ''' Works like OpenFile but returns the DialogResult converted to Long, so callers compare
    ''' numbers (OK is 1, Cancel is 2); CheckFileExists defaults to False so the user can enter a
    ''' new file name.
    ''' </summary>
    Function SaveFile(ByRef objSFD As SaveFileDialog, _
                      ByVal sPath As String, _
                  ByRef sFilename As String, _
                      ByVal sDefaultExt As String, _
                      ByVal sFilter As String, _
                      Optional ByVal bCheckFileExists As Boolean = False, _
                      Optional ByVal sMsg As String = "", _
                      Optional ByVal sTitle As String = "", _
                      Optional ByVal bLogFileWrite As Boolean = True) As Long

        Dim bRet As DialogResult = System.Windows.Forms.DialogResult.Cancel
        Try
            With objSFD
                .AddExtension = True
                .CheckFileExists = bCheckFileExists
                .CheckPathExists = True
                .AddExtension = True
                .DefaultExt = sDefaultExt
                .Filter = sFilter
                .InitialDirectory = sPath
                .FileName = sFilename
                .Title = sTitle
                bRet = .ShowDialog()
                If (bRet = System.Windows.Forms.DialogResult.OK) Then
                    sFilename = .FileName
                End If
            End With
        Catch ex As Exception
            ShowErrorEx(ex, IIf(sMsg = "", "Error in SaveFile()", sMsg), True, bLogFileWrite, False)
        End Try
        SaveFile = CLng(bRet)
    End Function

#End Region

#Region "Assembly Version Funcations"

    '************************************************************************/
    '* Function: GetAppNameAndVersion
    '* Desc:   Returns company and app name and the version string
    '* Params: None
    '* Returns: String 
    '************************************************************************/
    Function GetAppNameAndVersion() As String
        Return System.Windows.Forms.Application.CompanyName + ": " _
        + System.Windows.Forms.Application.ProductName + ", v" _
        + System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString
    End Function

    '************************************************************************/
    '* Function: GetAppVersion()
    '* Desc:   Returns the assembly's version string
    '* Params: None
    '* Returns: String 
    '************************************************************************/
    Function GetAppVersion() As String
        Return System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString()
    End Function

    Function GetAppFullPath() As String
        ' Location is the full path of the assembly file containing this code.
        Return System.Reflection.Assembly.GetExecutingAssembly.Location
    End Function

#End Region

#Region "Other"


    Function GetSSRightsReserved() As String
        ' The year comes from the clock on each call, so the text changes as the year changes.
        Return "All Rights Reserved (C) " + Format(Now(), "yyyy") + " " + System.Windows.Forms.Application.CompanyName
    End Function

#End Region

End Module
