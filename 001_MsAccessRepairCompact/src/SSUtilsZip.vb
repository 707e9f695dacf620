' Packs files into ZIP archives with SharpZipLib: ZipFolder archives the files found directly in
' one folder, and ZipFile archives a single file. Both trim and check their paths first, refuse to
' replace an existing archive unless overwrite is forced, and read each input wholly into memory.
' Each input becomes one entry stamped with the current time, and the outcome comes back as an
' enumSSUtils code. On an exception they report through ShowErrorEx, close whatever streams are
' open and return EX_GENERAL.
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Checksum
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Zip.Compression
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams

Public Module SSUtilsZip

    Public Function ZipFolder(sZipFilename As String, sSourceDir As String, _
                              Optional ByVal bForceOverwrite As Boolean = False, Optional ByVal nCompressionLevel As Integer = 9, _
                              Optional ByVal bShowMsgBox As Boolean = True, Optional ByVal bLogFileWrite As Boolean = False) As enumSSUtils

        ' Exit codes are in enumSSUtils

        Dim sFiles() As String
        Dim fs As System.IO.FileStream = Nothing
        Dim btt() As Byte
        Dim ze As ZipEntry
        Dim zos As ZipOutputStream = Nothing

        Try

            sSourceDir = sSourceDir.Trim
            If sSourceDir.Length = 0 Then Return enumSSUtils.EX_DIR_NOT_FOUND

            If Not System.IO.Directory.Exists(sSourceDir) Then Return enumSSUtils.EX_DIR_NOT_FOUND

        Catch ex As Exception
            ' Any exception from these checks, such as Trim on a null folder name, is reported as
            ' a missing folder.
            Return enumSSUtils.EX_DIR_NOT_FOUND
        End Try

        sZipFilename = sZipFilename.Trim
        If sZipFilename.Length = 0 Then Return enumSSUtils.EX_FILE_NOT_FOUND
        If Not IsValidFilename(sZipFilename) Then Return enumSSUtils.EX_FILE_NOT_FOUND

        Try

            ' Only files directly in the folder are listed, not subfolders. The list is taken
            ' before the archive is created, so a new archive inside the source folder is not
            ' packed into itself; an existing one that is overwritten is skipped below.
            sFiles = System.IO.Directory.GetFiles(sSourceDir)

            ' The file list is already taken here, so this refusal leaves the source folder and
            ' any existing archive untouched.
            If System.IO.File.Exists(sZipFilename) And Not bForceOverwrite Then
                Return enumSSUtils.EX_FILE_EXISTS
            End If

            zos = New ZipOutputStream(System.IO.File.Create(sZipFilename))

            ' SharpZipLib takes levels 0 to 9, where 0 stores without compressing and 9, the
            ' default here, compresses hardest.
            zos.SetLevel(nCompressionLevel)

            For Each strFile As String In sFiles
                If System.IO.Path.GetFullPath(strFile) = System.IO.Path.GetFullPath(sZipFilename) Then Continue For
                fs = System.IO.File.OpenRead(strFile)
                ' ReDim takes the upper bound, so a 1000-byte file gives indices 0 to 999 and an
                ' empty file gives an empty array. A file over Integer.MaxValue bytes overflows
                ' the conversion and ends in EX_GENERAL.
                ReDim btt(CType(fs.Length - 1, Integer))
                fs.Read(btt, 0, btt.Length)
                ' The entry name is the path as GetFiles returned it, so the source folder is
                ' stored in the archive.
                ze = New ZipEntry(strFile)
                ze.DateTime = System.DateTime.Now
                ze.Size = fs.Length
                fs.Close()
                ' The entry header must be put before its bytes are written, one entry per file.
                zos.PutNextEntry(ze)
                zos.Write(btt, 0, btt.Length)
            Next

            zos.Finish()
            zos.Close()


        Catch ex As Exception
            ShowErrorEx(ex, "Error in SSUtilsZip.ZipFolder()", bShowMsgBox, bLogFileWrite, False)
            ' The archive is closed with the entries written so far, and the caller gets
            ' EX_GENERAL.
            If Not IsNothing(fs) Then fs.Close()
            If Not IsNothing(zos) Then
                zos.Finish()
                zos.Close()
            End If
            Return enumSSUtils.EX_GENERAL
        End Try

        Return enumSSUtils.SUCCESS

    End Function

    ' Closing zos within a try/catch block
    Public Function ZipFile(sZipFilename As String, sFilename As String, _
                        Optional ByVal bForceOverwrite As Boolean = False, Optional ByVal nCompressionLevel As Integer = 9, _
                        Optional ByVal bAddFolderInfo As Boolean = True, _
                        Optional ByVal bShowMsgBox As Boolean = True, Optional ByVal bLogFileWrite As Boolean = False) As enumSSUtils

        Dim fs As System.IO.FileStream = Nothing
        Dim btt() As Byte
        Dim ze As ZipEntry
        Dim zos As ZipOutputStream = Nothing

        ' Unlike ZipFolder, every check sits inside this Try, so a null argument ends in
        ' EX_GENERAL rather than a not-found code.
        Try

            ' Check input filename

            sFilename = sFilename.Trim
            If sFilename.Length = 0 Then Return enumSSUtils.EX_FILE_NOT_FOUND
            If Not IsValidFilename(sFilename) Then Return enumSSUtils.EX_FILE_NOT_FOUND

            ' Check output filename

            sZipFilename = sZipFilename.Trim
            If sZipFilename.Length = 0 Then Return enumSSUtils.EX_FILE_NOT_FOUND
            If Not IsValidFilename(sZipFilename) Then Return enumSSUtils.EX_FILE_NOT_FOUND

            ' Check overwrite

            If System.IO.File.Exists(sZipFilename) And Not bForceOverwrite Then
                Return enumSSUtils.EX_FILE_EXISTS
            End If

            ' Open the file for input, before the output file is created, so that an existing
            ' archive is kept when the input can't be read

            fs = System.IO.File.OpenRead(sFilename)

            ' Create the output file

            zos = New ZipOutputStream(System.IO.File.Create(sZipFilename))

            ' Set compression level

            zos.SetLevel(nCompressionLevel)

            ' Load in the file

            ReDim btt(CType(fs.Length - 1, Integer))
            ' A single Read fills the whole buffer sized from the stream length.
            fs.Read(btt, 0, btt.Length)

            ' Handle zipping with/without folder info

            ze = New ZipEntry(CType(IIf(bAddFolderInfo, sFilename, System.IO.Path.GetFileName(sFilename)), String))

            ' The entry carries the input path as given when bAddFolderInfo is set, such as
            ' C:\data\db.mdb, or only db.mdb otherwise.
            ze.DateTime = System.DateTime.Now
            ze.Size = fs.Length

            ' The input is closed before the archive is written because its bytes are already held
            ' in btt.
            fs.Close()

            zos.PutNextEntry(ze)
            zos.Write(btt, 0, btt.Length)

            zos.Finish()
            zos.Close()

        Catch ex As Exception
            ShowErrorEx(ex, "Error in SSUtilsZip.ZipFile()", bShowMsgBox, bLogFileWrite, False)
            If Not IsNothing(fs) Then fs.Close()
            If Not IsNothing(zos) Then
                zos.Finish()
                zos.Close()
            End If
            Return enumSSUtils.EX_GENERAL
        End Try

        Return enumSSUtils.SUCCESS

    End Function
    
End Module
