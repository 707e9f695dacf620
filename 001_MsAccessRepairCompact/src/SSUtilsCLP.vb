Option Compare Text

Public Class SSUtilsCLP

    ''' <summary>
    ''' Holds raw arguments after ParseCommandLineArgs, but lowercased arguments without their first
    ''' character after ParseCommandLineList.
    ''' </summary>
    Public m_CmdLineList As New ArrayList
    Public m_CmdLinePairs As New Generic.Dictionary(Of String, String)

    Public Sub New(Optional pcl As enumParseCommandLine = enumParseCommandLine.pclNone)
        Select Case pcl
            Case enumParseCommandLine.pclCommandLineArgs
                ParseCommandLineArgs()
            Case enumParseCommandLine.pclCommandLinePairs
                ParseCommandLinePairs()
        End Select
    End Sub

    Public Function ParseCommandLineArgs() As Boolean
        m_CmdLineList.Clear()
        For Each strCmd As String In My.Application.CommandLineArgs
            m_CmdLineList.Add(strCmd)
        Next strCmd
        ' True only when at least one argument was given.
        ParseCommandLineArgs = IIf(m_CmdLineList.Count > 0, True, False)
    End Function

    ''' <summary>
    ''' Reads the Command Line Parameters of the form /name=value into name/value pairs.
    ''' </summary>
    ''' <returns>`Boolean` True success otherwise false</returns>
    Public Function ParseCommandLinePairs() As Boolean
        Dim bPairsRead As Boolean = True

        Try

            Dim sName As String = ""
            Dim sValue As String = ""
            Dim nPos As Integer = 0

            m_CmdLinePairs.Clear()

            If (ParseCommandLineArgs()) Then
                For Each Item As String In m_CmdLineList
                    ' Expects "/f="filename"
                    nPos = InStr(Item, "=")
                    ' Arguments without "=" are not added as pairs.
                    If nPos > 0 Then
                        ' The first character (the "/" or "-") is dropped, e.g. /f="C:\a.mdb"
                        ' gives name "f" and value C:\a.mdb once the quotes are removed.
                        sName = Mid(Item, 2, nPos - 2)
                        sValue = Mid(Item, nPos + 1)
                        sValue = Replace(sValue, """", "")
                        ' A repeated name makes Add throw, and the Catch then clears every pair.
                        m_CmdLinePairs.Add(sName.ToLower, sValue)
                    End If
                Next
            End If

            ' Finally still runs after Exit Function, so m_CmdLineList is always rebuilt. Its
            ' result is the return value, and False when the pairs could not be read.
            Exit Function

        Catch ex As Exception
            ' Ignore the error and return false as it's not that important.
            m_CmdLinePairs.Clear()
            bPairsRead = False
        Finally
            ParseCommandLinePairs = ParseCommandLineList() AndAlso bPairsRead
        End Try

    End Function

    Public Function GetValue(sParameterName As String, ByRef sValue As String) As Boolean

        Dim bSuccess As Boolean = False

        Try

            sValue = ""

            If Me.m_CmdLinePairs.Count > 0 Then
                ' A missing name throws, which the empty Catch turns into sValue = "" and False.
                sValue = Me.m_CmdLinePairs(sParameterName.ToLower)
                bSuccess = True
            End If

        Catch

        End Try

        GetValue = bSuccess

    End Function

    ''' <summary>
    ''' Returns the 1-based Position-th field, trimmed and lowercased, e.g. Entry(2, "a,B ,c", ",")
    ''' = "b"; a Position past the last field returns the last field.
    ''' </summary>
    Public Shared Function Entry(ByVal Position As Integer, ByVal Txt As String, ByVal Delim As String) As String

        On Error Resume Next

        Dim I As Integer, Entrys As Integer, x As Integer, Y As Integer

        Entry = ""
        Entrys = 1
        I = 1
        ' The trailing space lets the last field be closed when Y reaches the end.
        Txt &= " "

        For Y = 1 To Len(Txt)

            If Mid(Txt, Y, 1) = Delim Or Y = Len(Txt) Then

                x = Y - 1
                If x - Entrys < 0 Then
                    Entry = ""
                    Entrys = Y + 1
                    If I = Position Then Exit For
                Else
                    Entry = Trim(Mid(Txt, Entrys, x - Entrys + 1))
                    If I = Position Then Exit For
                    Entrys = Y + 1
                End If
                I = I + 1

            End If

        Next

        Entry = Entry.ToLower

    End Function

    Public Shared Function NumEntries(ByVal Txt As String, ByVal Delim As String) As Integer

        On Error Resume Next

        Dim I As Integer, Entries As Integer

        ' Counts delimiters plus one, so an empty string gives 1.
        Entries = 1
        For I = 1 To Len(Txt)
            If Mid(Txt, I, 1) = Delim Then Entries = Entries + 1
        Next
        NumEntries = Entries

    End Function

    ''' <summary>
    ''' Reads the Command Line Parameters into a ArrayList.
    ''' </summary>
    ''' <param name="bRemoveDelimiter">`Boolean`: If TRUE (default) remove the delimiter char "/" or "-" from the beginning of the item</param>
    ''' <returns>`Boolean` False if the list is empty</returns>
    Public Function ParseCommandLineList(Optional bRemoveDelimiter As Boolean = True) As Boolean

        Try

            m_CmdLineList.Clear()

            If (ParseCommandLineArgs()) Then
                If bRemoveDelimiter Then
                    Dim n As Integer = 0
                    For n = 0 To m_CmdLineList.Count - 1
                        ' Assumes '/or '-' 
                        m_CmdLineList(n) = CStr(m_CmdLineList(n)).Remove(0, 1).ToLower
                    Next n
                End If

            End If

        Catch ex As Exception
            ' Ignore the error
            m_CmdLineList.Clear()

        End Try

        ParseCommandLineList = IIf(m_CmdLineList.Count > 0, True, False)

    End Function

    Public Function Exists(sParameterName As String) As Boolean

        Dim bSuccess As Boolean = False

        Try

            If m_CmdLineList.Count > 0 Then
                ' Whole items are matched, so an argument like "/f=x" stored as "f=x" does not
                ' match "f".
                If m_CmdLineList.IndexOf(sParameterName.ToLower) >= 0 Then bSuccess = True
            End If

        Catch

        End Try

        Exists = bSuccess

    End Function

End Class
