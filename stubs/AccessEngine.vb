' Stand-in for the Access database engine (ADODB, JRO, DAO): these machines have none. Only the
' members that SSUtilsADO calls. The engine type and version come from the database file's header;
' compacting copies the source file to the destination. The classes created with New are COM
' wrappers (see ComStandIns.vb) so that Marshal.ReleaseComObject accepts them. As in interop
' assemblies, the CoClass interface inherits the one that declares the members (Mono asserts on
' calls otherwise).
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Friend Module AccessFile
    ''' <summary>The version byte (0x14) of an Access database file: 0 Jet 3, 1 Jet 4, 2 and above ACE.
    ''' Throws COMException for a missing file or one without an Access header.</summary>
    Function ReadVersion(sPath As String) As Integer
        Dim b(20) As Byte
        If File.Exists(sPath) Then
            Using f As FileStream = File.OpenRead(sPath)
                If f.Read(b, 0, 21) < 21 Then b(4) = 0
            End Using
            Dim sId As String = Text.Encoding.ASCII.GetString(b, 4, 15)
            If sId = "Standard Jet DB" Or sId = "Standard ACE DB" Then Return b(20)
            Throw New COMException("Unrecognized database format '" & sPath & "'.", &H80004005)
        End If
        Throw New COMException("Could not find file '" & sPath & "'.", &H80004005)
    End Function

    ''' <summary>The Data Source of a connection string such as Provider=...;Data Source="x.mdb";...</summary>
    Function DataSource(sConn As String) As String
        Dim s As String = sConn.Substring(sConn.IndexOf("Data Source=", StringComparison.OrdinalIgnoreCase) + 12)
        If s.StartsWith("""") Then Return s.Substring(1, s.IndexOf(""""c, 1) - 1)
        Return s.Split(";"c)(0)
    End Function

    Sub Compact(sSrc As String, sDest As String)
        ReadVersion(sSrc)
        File.Copy(sSrc, sDest)
    End Sub
End Module

Namespace ADODB
    <ComImport, Guid("00001550-0000-0010-8000-00AA006D2EA4")>
    Public Interface _Connection
        Property Provider As String
        Sub Open(ConnectionString As String)
        ReadOnly Property Properties As Properties
        Sub Close()
    End Interface

    <ComImport, Guid("00001550-0000-0010-8000-00AA006D2EA4"), CoClass(GetType(ConnectionClass))>
    Public Interface Connection
        Inherits _Connection
    End Interface

    <ComImport, Guid("00000504-0000-0010-8000-00AA006D2EA4")>
    Public Interface Properties
        Default ReadOnly Property Item(Index As Object) As [Property]
    End Interface

    <ComImport, Guid("00000503-0000-0010-8000-00AA006D2EA4")>
    Public Interface [Property]
        ReadOnly Property Value As Object
    End Interface

    <ComImport, Guid("00000514-0000-0010-8000-00AA006D2EA4"), ClassInterface(ClassInterfaceType.None)>
    Public Class ConnectionClass
        Implements Connection
        Public Overridable Property Provider As String Implements _Connection.Provider
            <MethodImpl(MethodImplOptions.InternalCall, MethodCodeType:=MethodCodeType.Runtime)>
            Get
            End Get
            <MethodImpl(MethodImplOptions.InternalCall, MethodCodeType:=MethodCodeType.Runtime)>
            Set(value As String)
            End Set
        End Property
        <MethodImpl(MethodImplOptions.InternalCall, MethodCodeType:=MethodCodeType.Runtime)>
        Public Overridable Sub Open(ConnectionString As String) Implements _Connection.Open
        End Sub
        Public Overridable ReadOnly Property Properties As Properties Implements _Connection.Properties
            <MethodImpl(MethodImplOptions.InternalCall, MethodCodeType:=MethodCodeType.Runtime)>
            Get
            End Get
        End Property
        <MethodImpl(MethodImplOptions.InternalCall, MethodCodeType:=MethodCodeType.Runtime)>
        Public Overridable Sub Close() Implements _Connection.Close
        End Sub
    End Class

    ''' <summary>Open reads the header of the Data Source; the only property is "Jet OLEDB:Engine Type".</summary>
    <ComVisible(True), ClassInterface(ClassInterfaceType.None)>
    Friend Class ConnectionImpl
        Implements Connection, Properties, [Property]
        Private nEngineType As Integer
        Public Property Provider As String Implements _Connection.Provider
        ''' <summary>
        ''' Provider is ignored and no connection is made, unlike ADO, which opens the database
        ''' through that provider; the engine type comes from the header byte alone: 0 gives 4, 1
        ''' gives 5, and 2 or above gives 6.
        ''' </summary>
        Public Sub Open(ConnectionString As String) Implements _Connection.Open
            nEngineType = Math.Min(AccessFile.ReadVersion(AccessFile.DataSource(ConnectionString)), 2) + 4
        End Sub
        Public ReadOnly Property Properties As Properties Implements _Connection.Properties
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property Item(Index As Object) As [Property] Implements Properties.Item
            Get
                If CStr(Index) <> "Jet OLEDB:Engine Type" Then Throw New COMException("Item cannot be found.", &H800A0CC1)
                Return Me
            End Get
        End Property
        Public ReadOnly Property Value As Object Implements [Property].Value
            Get
                Return nEngineType
            End Get
        End Property
        Public Sub Close() Implements _Connection.Close
        End Sub
    End Class
End Namespace

Namespace JRO
    <ComImport, Guid("9F63D980-FF25-11D1-BB6F-00C04FAE22DA")>
    Public Interface IJetEngine
        Sub CompactDatabase(SourceConnection As String, Destconnection As String)
    End Interface

    <ComImport, Guid("9F63D980-FF25-11D1-BB6F-00C04FAE22DA"), CoClass(GetType(JetEngineClass))>
    Public Interface JetEngine
        Inherits IJetEngine
    End Interface

    <ComImport, Guid("DE88C160-FF2C-11D1-BB6F-00C04FAE22DA"), ClassInterface(ClassInterfaceType.None)>
    Public Class JetEngineClass
        Implements JetEngine
        <MethodImpl(MethodImplOptions.InternalCall, MethodCodeType:=MethodCodeType.Runtime)>
        Public Overridable Sub CompactDatabase(SourceConnection As String, Destconnection As String) Implements IJetEngine.CompactDatabase
        End Sub
    End Class

    <ComVisible(True), ClassInterface(ClassInterfaceType.None)>
    Friend Class JetEngineImpl
        Implements JetEngine
        ''' <summary>
        ''' Only copies the file, and every key but Data Source is ignored in both strings, so
        ''' nothing is compacted or converted, although the real JRO reads a destination Jet
        ''' OLEDB:Engine Type to convert the format; an existing destination gives File.Copy's
        ''' IOException, not a COMException.
        ''' </summary>
        Public Sub CompactDatabase(SourceConnection As String, Destconnection As String) Implements IJetEngine.CompactDatabase
            AccessFile.Compact(AccessFile.DataSource(SourceConnection), AccessFile.DataSource(Destconnection))
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Interop.Access.Dao
    <ComImport, Guid("00000021-0000-0010-8000-00AA006D2EA4")>
    Public Interface _DBEngine
        Sub CompactDatabase(SrcName As String, DstName As String, DstLocale As Object, Options As Object, SrcLocale As Object)
        Function OpenDatabase(Name As String) As Database
    End Interface

    <ComImport, Guid("00000021-0000-0010-8000-00AA006D2EA4"), CoClass(GetType(DBEngineClass))>
    Public Interface DBEngine
        Inherits _DBEngine
    End Interface

    <ComImport, Guid("00000071-0000-0010-8000-00AA006D2EA4")>
    Public Interface Database
        ReadOnly Property Version As String
        Sub Close()
    End Interface

    <ComImport, Guid("CD7791B9-43FD-42C5-AE42-8DD2811F0419"), ClassInterface(ClassInterfaceType.None)>
    Public Class DBEngineClass
        Implements DBEngine
        <MethodImpl(MethodImplOptions.InternalCall, MethodCodeType:=MethodCodeType.Runtime)>
        Public Overridable Sub CompactDatabase(SrcName As String, DstName As String, DstLocale As Object, Options As Object, SrcLocale As Object) Implements _DBEngine.CompactDatabase
        End Sub
        <MethodImpl(MethodImplOptions.InternalCall, MethodCodeType:=MethodCodeType.Runtime)>
        Public Overridable Function OpenDatabase(Name As String) As Database Implements _DBEngine.OpenDatabase
        End Function
    End Class

    ''' <summary>CompactDatabase takes plain paths; OpenDatabase gives the database, whose Version
    ''' comes from its header: "3.0" Jet 3, "4.0" Jet 4, "12.0" ACE.</summary>
    <ComVisible(True), ClassInterface(ClassInterfaceType.None)>
    Friend Class DBEngineImpl
        Implements DBEngine
        ''' <summary>
        ''' DstLocale, Options and SrcLocale are ignored, so there is no format conversion,
        ''' encryption or password as DAO's CompactDatabase takes from them; the file is only
        ''' copied.
        ''' </summary>
        Public Sub CompactDatabase(SrcName As String, DstName As String, DstLocale As Object, Options As Object, SrcLocale As Object) Implements _DBEngine.CompactDatabase
            AccessFile.Compact(SrcName, DstName)
        End Sub
        ''' <summary>
        ''' Only the header is read and no file stays open, unlike DAO, which holds the database
        ''' open until Close; Close here does nothing.
        ''' </summary>
        Public Function OpenDatabase(Name As String) As Database Implements _DBEngine.OpenDatabase
            Return New DatabaseImpl With {.Version = {"3.0", "4.0", "12.0"}(Math.Min(AccessFile.ReadVersion(Name), 2))}
        End Function
    End Class

    <ComVisible(True), ClassInterface(ClassInterfaceType.None)>
    Friend Class DatabaseImpl
        Implements Database
        Public Property Version As String Implements Database.Version
        Public Sub Close() Implements Database.Close
        End Sub
    End Class
End Namespace
