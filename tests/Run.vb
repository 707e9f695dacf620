Imports System.Diagnostics
Imports System.IO

''' <summary>
''' Starts a program of the output folder under Mono, as the README's start commands do.
''' </summary>
Public Module Run
    Public ReadOnly BinDir As String = Path.GetDirectoryName(GetType(Run).Assembly.Location)

    Public Function Program(exe As String, args As String, Optional workDir As String = "/") As String
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(BinDir, exe) & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardInput = True,
            .WorkingDirectory = workDir}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("COMSPEC") = Path.Combine(BinDir, "cmd")
        psi.EnvironmentVariables("LD_LIBRARY_PATH") = BinDir
        Using p = Process.Start(psi)
            p.StandardInput.Close()
            Dim sOut = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return sOut
        End Using
    End Function

    ''' <summary>Waits up to 10 s for a file that a started command writes.</summary>
    Public Function WaitForFile(sFile As String) As Boolean
        For i = 1 To 100
            If File.Exists(sFile) Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function
End Module

''' <summary>
''' Files shaped like Access databases: the header that the engine stand-in reads.
''' </summary>
Public Module AccessFiles
    Public Function Make(sFile As String, Optional sSignature As String = "Standard Jet DB", Optional bVersion As Byte = 1) As String
        Dim aData(2047) As Byte
        Call New Random().NextBytes(aData)
        Text.Encoding.ASCII.GetBytes(sSignature).CopyTo(aData, 4)
        aData(&H14) = bVersion
        IO.File.WriteAllBytes(sFile, aData)
        Return sFile
    End Function
End Module

''' <summary>
''' A test class with a temporary folder of its own for each test, removed afterwards.
''' </summary>
Public MustInherit Class TempDirTest
    Implements IDisposable

    Protected ReadOnly m_Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "msarc-" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_Dir, True)
    End Sub
End Class
