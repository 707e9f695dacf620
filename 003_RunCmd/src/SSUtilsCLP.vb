' Collects the process's command-line arguments into m_CmdLineList and can also split "name=value"
' arguments into m_CmdLinePairs. ParseCommandLinePairs fills the pairs and then, in its Finally
' block, always calls ParseCommandLineList, which re-reads the arguments and strips and lowercases
' each one. After pair parsing, therefore, Exists searches the stripped list and GetValue searches
' the pairs. Entry and NumEntries are shared helpers for delimited strings and do not touch
' instance state.
Option Explicit On
Option Strict On

Imports Microsoft.VisualBasic

Public Class SSUtilsCLP
    ''' <summary>
    ''' Holds the raw arguments after ParseCommandLineArgs, or arguments with their first character
    ''' removed and lowercased after ParseCommandLineList.
    ''' </summary>
    Public m_CmdLineList As New ArrayList
    ''' <summary>
    ''' Keys are lowercased parameter names; values have every double quote removed.
    ''' </summary>
    Public m_CmdLinePairs As New Generic.Dictionary(Of String, String)

    ''' <summary>
    ''' The default pclNone parses nothing, so the caller must call a parse method itself, as RunCmd
    ''' does.
    ''' </summary>
    Public Sub New(Optional ByVal pcl As enumParseCommandLine = enumParseCommandLine.pclNone)
        Select Case pcl
            Case enumParseCommandLine.pclCommandLineArgs
                ParseCommandLineArgs()
            Case enumParseCommandLine.pclCommandLinePairs
                ParseCommandLinePairs()
        End Select
    End Sub

    ''' <summary>
    ''' Clears and re-reads the list on every call; returns True only when at least one argument
    ''' exists.
    ''' </summary>
    Public Function ParseCommandLineArgs() As Boolean
        m_CmdLineList.Clear()

        For Each sArg As String In My.Application.CommandLineArgs()
            m_CmdLineList.Add(sArg)
        Next

        Return m_CmdLineList.Count > 0
    End Function

    Public Function ParseCommandLinePairs() As Boolean
        Dim sParameter As String
        Dim sValue As String

        Try

            Dim ndx As Integer

            sParameter = ""
            sValue = ""
            ndx = 0
            m_CmdLinePairs.Clear()

            If ParseCommandLineArgs() Then

                For Each vParameter As String In m_CmdLineList

                    ' For "/Name=Value", InStr gives 6, so Mid(2, 4) yields "Name" and Mid(7)
                    ' yields "Value", stored under the key "name". The first character is skipped
                    ' whatever it is, and arguments without "=" are ignored.
                    ndx = InStr(CStr(vParameter), "=")

                    If ndx > 0 Then

                        sParameter = Mid$(CStr(vParameter), 2, ndx - 2)
                        sValue = Mid$(CStr(vParameter), ndx + 1)
                        sValue = Replace(sValue, Chr(34), "") ' Remove double quotes.

                        ' Dictionary.Add throws on a duplicate key. An argument beginning with "="
                        ' gives Mid a length of -1, which also throws. Either way the Catch
                        ' empties all pairs.
                        m_CmdLinePairs.Add(sParameter.ToLower, sValue)

                    End If

                Next

            End If

        Catch ex As Exception

            m_CmdLinePairs.Clear()

        Finally

            ' Runs even after a failure and replaces m_CmdLineList with the stripped, lowercased
            ' form.
            ParseCommandLineList()

        End Try

        Return m_CmdLinePairs.Count > 0

    End Function

    ''' <summary>
    ''' Looks up the lowercased name. An absent key throws from Item and is swallowed, so the result
    ''' is False with sValue left as "".
    ''' </summary>
    Public Function GetValue(ByVal sParameterName As String, ByRef sValue As String) As Boolean

        Dim bOk As Boolean

        bOk = False

        Try

            sValue = ""

            If m_CmdLinePairs.Count > 0 Then

                sValue = m_CmdLinePairs.Item(sParameterName.ToLower)
                bOk = True

            End If

        Catch ex As Exception

        End Try

        Return bOk

    End Function
    ''' <summary>
    ''' Returns the trimmed, lowercased entry at the 1-based Position, with Delim compared one
    ''' character at a time. For example, Entry(2, "A, B ,C", ",") gives "b". A Position past the
    ''' last entry, or below 1, returns the last entry, and an empty entry returns "".
    ''' </summary>
    Public Shared Function Entry(ByVal Position As Integer, ByVal Txt As String, ByVal Delim As String) As String

        On Error Resume Next

        Dim DelimPos As Integer, LastPos As Integer, Result As String
        Dim EntryCount As Integer, Ndx As Integer

        Entry = ""                                              'return argument
        Result = ""
        LastPos = 1
        EntryCount = 1
        ' The padding character makes the final index act as the end marker, so the last real
        ' entry is closed there.
        Txt = Txt + " "                                         'add one char beyond the length of the string
        For Ndx = 1 To Len(Txt)
            If Mid(Txt, Ndx, 1) = Delim Or Ndx = Len(Txt) Then  'look for Delim character or the end of the string
                DelimPos = Ndx - 1                              'set position before Delim character or before end of string
                ' Two adjacent delimiters, or a leading one, leave an empty entry. It is counted
                ' without reading any text.
                If DelimPos - LastPos < 0 Then
                    Result = ""
                    LastPos = Ndx + 1
                    If EntryCount = Position Then
                        Exit For
                    Else
                        GoTo NextNdx
                    End If
                End If
                Result = Trim(Mid(Txt, LastPos, DelimPos - LastPos + 1)) 'get the entry
                If EntryCount = Position Then                                   'if this is the requested entryCount then exit
                    Exit For
                End If
                LastPos = Ndx + 1                                               'set the start of a new entry
NextNdx:
                EntryCount = EntryCount + 1                                     'increment the entry count
            End If
        Next Ndx

        'returns the lower case of the entry at the position specified
        Return Result.ToLower

    End Function


    ' Returns the number of entries in a string.

    Public Shared Function NumEntries(ByVal Txt As String, ByVal Delim As String) As Integer
        Dim Result As Integer, Ndx As Integer

        On Error Resume Next

        ' The count starts at 1, so empty text counts as one entry and "a,b," counts three.
        Result = 1
        For Ndx = 1 To Len(Txt)
            If Mid(Txt, Ndx, 1) = Delim Then   'look for Delim character
                Result = Result + 1
            End If
        Next
        Return Result
    End Function

    ' Parses the command line args into a list.

    Public Function ParseCommandLineList(Optional ByVal bRemoveDelimiter As Boolean = True) As Boolean
        Dim ndx As Integer

        Try

            m_CmdLineList.Clear()

            If ParseCommandLineArgs() Then

                If bRemoveDelimiter = True Then ' remove - or / from front of word

                    ndx = 0
                    For ndx = 0 To m_CmdLineList.Count - 1
                        ' Remove(0, 1) drops the first character whatever it is, so "/Log" becomes
                        ' "log". An empty argument makes Remove throw, which empties the list and
                        ' returns False.
                        m_CmdLineList(ndx) = CStr(m_CmdLineList(ndx)).Remove(0, 1).ToLower
                    Next ndx

                End If

            End If

        Catch ex As Exception

            m_CmdLineList.Clear()

        End Try

        Return m_CmdLineList.Count > 0

    End Function
    ''' <summary>
    ''' Exact, case-sensitive match of the lowercased name against list entries, so it only finds
    ''' arguments that ParseCommandLineList has already lowercased; for example "LOG" matches
    ''' "/log".
    ''' </summary>
    Public Function Exists(ByVal sParameterName As String) As Boolean

        Dim bOk As Boolean

        bOk = False

        Try

            If m_CmdLineList.Count > 0 Then

                If m_CmdLineList.IndexOf(sParameterName.ToLower) >= 0 Then

                    bOk = True

                End If

            End If

        Catch ex As Exception

        End Try

        Return bOk

    End Function

End Class
