' Holds the main form's file helpers for a save that lives on the selected drive or on an FTP
' server. Backslash paths are resolved folder by folder, ignoring case, into library File and
' Folder objects. Download fetches a file over FTP into the Temp path and points FilePath at it.
' BackupSave copies FilePath into a backup folder, and Upload sends FilePath back after calling
' ClosePackage. FilePath, Temp, SaveName and FTPadress are shared state that these calls expect to
' be set first.
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Net
Imports CLKsFATXLib
Imports PackageIO

Partial Public NotInheritable Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Local path of the save being worked on; Download sets it to the full path of Temp, and
    ''' BackupSave and Upload read from it.
    ''' </summary>
    Public FilePath As String
    ''' <summary>
    ''' Lookup table scanned by FindItemId.
    ''' </summary>
    Private _items() As Item
    ''' <summary>
    ''' Slot table counted by EmptySlotCount and UsedSlotCount; it must be assigned before either is
    ''' called, or the For Each throws.
    ''' </summary>
    Private _entries() As SaveEntry
    Public Temp As String
    ''' <summary>
    ''' Set to True only after an upload's response has arrived.
    ''' </summary>
    Public FTPLoaded As Boolean
    ''' <summary>
    ''' Only checked for the loopback address, which turns off KeepAlive on every FTP request.
    ''' </summary>
    Public FTPadress As String
    ''' <summary>
    ''' File name that BackupSave uses inside the backup folder.
    ''' </summary>
    Public SaveName As String
    'FileIO
    Public Function FileFromPath(ByVal Path As String) As CLKsFATXLib.File
        ' For "Root\Sub\Save" the parts are Root, Sub and Save: Root is matched among the drive's
        ' top folders, the loop walks Sub, and Save is looked up among that folder's files.
        Dim currentFolder As Folder = Nothing
        Dim Current = ""
        Dim parts = Path.Split("\"c)
        For Each root In SelectedDrive.Folders
            If root.Name.ToLower = parts(0).ToLower Then
                currentFolder = root
                Current &= root.Name
                Exit For
            End If
        Next
        ' A missing folder throws, but a missing file at the end only returns Nothing.
        If IsNothing(currentFolder) Then
            Throw New Exception("Folder was not found: " & parts(0))
        End If
        ' The last part is the file name, so folders are walked only up to the next-to-last part.
        For I = 1 To parts.Length - 2
            Dim found As Boolean = False
            For Each F In currentFolder.Folders
                If F.Name.ToLower = parts(I).ToLower Then
                    found = True
                    currentFolder = F
                    Current &= F.Name
                    Exit For
                End If
            Next
            If found = False Then
                Throw New Exception("Folder not found: " & Current & parts(I))
            End If
        Next
        For Each F In currentFolder.Files
            If F.Name.ToLower = parts(parts.Length - 1).ToLower Then
                Return F
            End If
        Next
        Return Nothing
    End Function
    Public Function FolderFromPath(ByVal Path As String) As CLKsFATXLib.Folder
        Dim currentFolder As Folder = Nothing
        Dim Current = ""
        Dim parts = Path.Split("\"c)
        For Each root In SelectedDrive.Folders
            If root.Name.ToLower = parts(0).ToLower Then
                currentFolder = root
                Current &= root.Name
                Exit For
            End If
        Next
        If IsNothing(currentFolder) Then
            Throw New Exception("Folder was not found: " & parts(0))
        End If
        ' With a trailing backslash, "Root\" splits into Root and an empty part, so the root
        ' folder itself is returned.
        If parts.Length = 2 Then
            If parts(1) = "" Then
                Return currentFolder
            End If
        End If
        For I = 1 To parts.Length - 1
            Dim found As Boolean = False
            For Each F In currentFolder.Folders
                If F.Name.ToLower = parts(I).ToLower Then
                    found = True
                    currentFolder = F
                    Current &= F.Name
                    Exit For
                End If
            Next
            ' Empty parts, from a doubled or trailing backslash, are skipped without throwing, so
            ' the folder stays where it was.
            If found = False AndAlso parts(I) <> "" Then
                Throw New Exception("Folder not found: " & Current & parts(I))
            End If
        Next
        Return currentFolder
    End Function
    'Backup
    Public Function BackupSave() As String
        If Not Directory.Exists(My.Application.Info.DirectoryPath & "\ArmoredCoreBackups") Then
            My.Computer.FileSystem.CreateDirectory(My.Application.Info.DirectoryPath & "\ArmoredCoreBackups")
        End If
        ' The first backup is made without asking; after that the user confirms, and the old copy
        ' is deleted and replaced.
        If Not System.IO.File.Exists(My.Application.Info.DirectoryPath & "\ArmoredCoreBackups\" & SaveName) Then
            System.IO.File.Copy(FilePath, My.Application.Info.DirectoryPath & "\ArmoredCoreBackups\" & SaveName)
            MessageBox.Show("A Directory was Created For Backup Files." & vbNewLine & "Press yes to continue" & vbNewLine & "(Don't Forget To Backup Your Files)", "Backup Dir Created")
        Else
            If MessageBox.Show("Next perform a backup?", "Backup?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                System.IO.File.Delete(My.Application.Info.DirectoryPath & "\ArmoredCoreBackups\" & SaveName)
                System.IO.File.Copy(FilePath, My.Application.Info.DirectoryPath & "\ArmoredCoreBackups\" & SaveName)
            End If
        End If
        Return Nothing
    End Function
    Public Function Download(ByVal strServer As String, ByVal strFileLocation As String, ByVal strFilename As String, ByVal strUsername As String, ByVal strPassword As String) As MemoryStream
        Try
            Dim objFTPRequest As FtpWebRequest = System.Net.WebRequest.Create(strServer & strFileLocation & strFilename)
            objFTPRequest.Credentials = New System.Net.NetworkCredential(strUsername, strPassword)
            ' This request uses active mode, while the upload request in Upload uses passive mode.
            objFTPRequest.UsePassive = (False)
            objFTPRequest.UseBinary = (True)
            objFTPRequest.Proxy = Nothing
            objFTPRequest.Method = System.Net.WebRequestMethods.Ftp.DownloadFile
            If FTPadress.Contains("127.0.0.1") Then
                objFTPRequest.KeepAlive = False
            End If
            Using objFTPResponse As FtpWebResponse = objFTPRequest.GetResponse
                Using objResponseStream As Stream = objFTPResponse.GetResponseStream
                    Using objMemoryStream As MemoryStream = New MemoryStream
                        Dim bytebuffer(2047) As Byte
                        Dim intbytesread As Integer = 0

                        ' Reads 2048-byte blocks until Read returns 0; the final zero-length write
                        ' adds nothing.
                        Do ' Download file, block by block:
                            intbytesread = objResponseStream.Read(bytebuffer, 0, bytebuffer.Length)
                            objMemoryStream.Write(bytebuffer, 0, intbytesread)
                        Loop While (intbytesread <> 0)

                        objResponseStream.Close()
                        Download = New MemoryStream()
                        Download.Write(objMemoryStream.ToArray, 0, CInt(objMemoryStream.Length))
                        objMemoryStream.Flush()
                        objMemoryStream.Close()
                    End Using
                    objResponseStream.Close()
                End Using

                objFTPResponse.Close()
            End Using
            If Download.Length < 0 Then
                Return Nothing
            End If
            Dim InData As Reader = New Reader(Download, Endian.Big, 0)
            Dim b As Byte() = InData.ReadBytes
            InData.Close(True, False)
            ' The downloaded bytes are written over the Temp file, which then becomes FilePath, so
            ' later edits and Upload act on this local copy.
            My.Computer.FileSystem.WriteAllBytes(Temp, b, False)
            b = Nothing
            Download.Flush()
            Download.Close()
            FilePath = System.IO.Path.GetFullPath(Temp)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
            Download = Nothing
        End Try
        Return Nothing
    End Function
    Public Function Upload(ByVal strServer As String, ByVal strFileLocation As String, ByVal strFilename As String, ByVal strUsername As String, ByVal strPassword As String) As MemoryStream
        Try
            Dim objFTPRequest As FtpWebRequest = System.Net.WebRequest.Create(strServer & strFileLocation)
            objFTPRequest.Credentials = New System.Net.NetworkCredential(strUsername, strPassword)
            objFTPRequest.UsePassive = (False)
            objFTPRequest.UseBinary = (True)
            objFTPRequest.Proxy = Nothing
            ' The file's folder is made first; when it exists already the server refuses, and the
            ' upload goes on.
            objFTPRequest.Method = System.Net.WebRequestMethods.Ftp.MakeDirectory
            If FTPadress.Contains("127.0.0.1") Then
                objFTPRequest.KeepAlive = False
            End If

            Try
                Dim objFTPResponse As FtpWebResponse = objFTPRequest.GetResponse
                objFTPResponse.Close()
            Catch ex As Net.WebException
            End Try

            ' A second request is needed because the first one has already been used for the
            ' folder command.
            Dim objFTPRequest2 As FtpWebRequest = System.Net.WebRequest.Create(strServer & strFileLocation & strFilename)
            objFTPRequest2.Credentials = New System.Net.NetworkCredential(strUsername, strPassword)
            objFTPRequest2.UsePassive = (True)
            objFTPRequest2.UseBinary = (True)
            objFTPRequest2.Method = System.Net.WebRequestMethods.Ftp.UploadFile
            If FTPadress.Contains("127.0.0.1") Then
                objFTPRequest2.KeepAlive = False
            End If

            Application.DoEvents()
            ' ClosePackage runs before FilePath is read, and the read opens the file with
            ' FileShare.ReadWrite so another open handle does not block it.
            ClosePackage()

            Dim OutData As Reader = New Reader(FilePath, Endian.Big, 0, FileAccess.Read, FileShare.ReadWrite)
            Dim OutBytes As Byte() = OutData.ReadBytes
            OutData.Close(True, False)

            ' The length is set to the full byte count before the request stream is opened.
            objFTPRequest2.ContentLength = OutBytes.Length
            Dim OutStream As Stream = objFTPRequest2.GetRequestStream
            OutStream.Write(OutBytes, 0, OutBytes.Length)
            OutStream.Close()

            Dim objFTPResponse2 As System.Net.FtpWebResponse = objFTPRequest2.GetResponse

            Me.Refresh()
            Application.DoEvents()
            FTPLoaded = True

            objFTPResponse2.Close()
        Catch ex As Net.WebException
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
            Upload = Nothing
        End Try
        Return Nothing
    End Function
    Public Function GetNameBeforeDot(ByVal Path As String)
        Dim length As Integer
        Dim prefix As String = Nothing
        ' Grows the prefix one character at a time until it ends in a dot or covers the whole
        ' path. For "save.dat" this stops at "save." and returns "save"; a name with no dot is
        ' returned whole.
        Do Until (Strings.Right(prefix, 1) = ".")
            length += 1
            prefix = Strings.Left(Path, length)
            If (length = Len(Path)) Then
                Exit Do
            End If
        Loop
        If Strings.Right(prefix, 1) <> "." Then Return prefix
        Return Strings.Left(prefix, Len(prefix) - 1)
    End Function
    Private Function ReplaceText(ByVal Input As String) As String
        Return Input.Replace("¡", "Ñ")
    End Function
    Public Function EmptySlotCount() As Integer
        For Each entry In _entries
            ' A name made only of null characters counts as empty. The function's implicit return
            ' value starts at 0, so every entry is counted once, and the two counts add up to the
            ' number of entries.
            If entry.Name.Replace(vbNullChar, "") = "" Then
                EmptySlotCount += 1
            End If
        Next
    End Function
    Public Function UsedSlotCount() As Integer
        Dim used = 0
        For Each entry In _entries
            If Not entry.Name.Replace(vbNullChar, "") = "" Then
                used += 1
            End If
        Next
        Return used
    End Function
    Private Function IsFileLocked(ByVal FILENAME As String) As Boolean
        Try
            ' The file counts as free only if it opens for exclusive read and write. Any
            ' exception, such as a missing file or denied access, is reported as locked.
            Dim stream As FileStream = System.IO.File.Open(FILENAME, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            stream.Close()
            stream.Dispose()
            stream = Nothing
            IsFileLocked = False
        Catch ex As Exception
            IsFileLocked = True
        End Try
    End Function
    Private Function FindItemId(ByVal ID As String) As String
        ' A blank or null-only ID returns Nothing without scanning.
        If ID Is Nothing OrElse ID.Replace(vbNullChar, "") = "" Then
            Return Nothing
        End If
        For Each item In _items
            ' Null characters are stripped and case is ignored on both sides, and the first
            ' matching item's ID wins.
            If ID.Replace(vbNullChar, "").ToLower = item.Name.Replace(vbNullChar, "").ToLower Then
                Return item.ID
            End If
        Next
        Return Nothing
    End Function
End Class
