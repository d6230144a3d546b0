Imports System.IO
Imports System.Security.Cryptography
Imports X360.IO
Imports X360.STFS
Imports Holders

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Public SlaveThread As Threading.Thread

#Region "FTPLoader"
    Public Username As String
    Public Password As String
    Public Storage As String
    Public Profile As String
#End Region

    ''' <summary>
    ''' Runs on the window's thread, handed there by SlaveThread. It refreshes the entry's trailing
    ''' MD5, re-signs the package, then sends it over FTP or to the attached drive.
    ''' </summary>
    Private Sub ProcessSaveWorker()
        LocalSTFS.CloseIO()
        Application.DoEvents()
        Dim easysave As ISOLib.CONPackage.Initialize = ISOLib.CONPackage.SmartOpen(Me.FilePath)
        Dim tmphash = easysave.StreamToBytes(LocalEntry)
        Dim hash() As Byte
        Dim easy2 As New PackageIO.IO(tmphash, PackageIO.Endian.Big, 0L)
        easy2.Seek(0L)
        ' The entry's last 16 bytes hold an MD5 of everything before them. For a 1000-byte entry,
        ' bytes 0–983 are hashed and the digest goes at offset 984. An entry shorter than 16 bytes
        ' gives a negative count, and one longer than Int32.MaxValue makes Convert.ToInt32 throw.
        Dim toread = Convert.ToInt32(easy2.Length - 16)
        Dim toproc() As Byte = easy2.ReadBytes(toread)
        Dim md5Hash As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
        hash = md5Hash.ComputeHash(toproc)
        ' An MD5 digest is exactly 16 bytes, so it replaces the old checksum in place without
        ' changing the entry's length.
        easy2.Seek(easy2.Length - 16)
        easy2.Write(hash)
        easy2.Close(True, True)
        ' The entry is written back at the same address it was read from, so the package layout
        ' stays the same.
        easysave.WriteEntryBackIn(tmphash, LocalEntry)
        easysave.Close()
        ' The package is reopened after the raw write so that re-signing covers the updated entry
        ' data.
        ExtractKeyVault()
        LocalSTFS = New STFSPackage(Me.FilePath, Nothing)
        Dim crt As X360.STFS.RSAParams = New X360.STFS.RSAParams(Me.KeyVaultPath)
        ' Invalid key data stops the worker here, before the temp folder is removed and before any
        ' transfer.
        If crt.Valid Then
            Application.DoEvents()
            LocalSTFS.Resign(crt)
        Else
            Throw New Exception(ResourceStrings.GetString(7591))
        End If
        If Directory.Exists(strFileDir() & ResourceStrings.GetString(6934)) Then
            Directory.Delete(strFileDir() & ResourceStrings.GetString(6934))
        End If
        If FTPLoaded Then
            Application.DoEvents()
            Status = ReplaceText(ResourceStrings.GetString(7702))
            Application.DoEvents()
            Upload(FTPadress, ResourceStrings.GetString(2136) & Storage & ResourceStrings.GetString(2139) & Profile & ResourceStrings.GetString(2226), SaveName, Username, Password)
            Application.DoEvents() : Refresh()
            Application.DoEvents()
            Status = ResourceStrings.GetString(7745)
            ReadOnlyOff(FirstActionControl(), True)
            ReadOnlyOff(SecondActionControl(), True)
            MessageBox.Show(ResourceStrings.GetString(7766), ResourceStrings.GetString(7847), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Status = ResourceStrings.GetString(828)
            enable = True
            delayedreboot(RebootDelay())
            Exit Sub
        ElseIf driveon = True Then
            Application.DoEvents()
            ClosePackage()
            driveon = True
            Dim toredisk As CLKsFATXLib.Folder = FolderFromPath(ResourceStrings.GetString(1150) & Profile & ResourceStrings.GetString(1177))
            Application.DoEvents()
            toredisk.GetFile(SaveName).Delete()
            Application.DoEvents()
            Dim toremove As CLKsFATXLib.Folder = FolderFromPath(ResourceStrings.GetString(1150) & Profile & ResourceStrings.GetString(1177))
            Status = ResourceStrings.GetString(7856)
            Application.DoEvents()
            toremove.CreateNewFile(Me.FilePath)
            Dim bunbreak As CLKsFATXLib.Folder = FolderFromPath(ResourceStrings.GetString(1150) & Profile & ResourceStrings.GetString(1177))
            Application.DoEvents()
            bunbreak.GetFile(Path.GetFileName(FilePath)).Rename(SaveName)
            Application.DoEvents()
            Refresh()
            Status = ResourceStrings.GetString(7745)
            ReadOnlyOff(FirstActionControl(), True)
            ReadOnlyOff(SecondActionControl(), True)
            MessageBox.Show(ResourceStrings.GetString(7907), ResourceStrings.GetString(7847), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Status = ResourceStrings.GetString(828)
            enable = True
            delayedreboot(RebootDelay())
            Exit Sub
        End If
        ' This finish is reached only when neither FTP nor a drive is the target.
        Refresh()
        Status = ResourceStrings.GetString(7745)
        ReadOnlyOff(FirstActionControl(), True)
        ReadOnlyOff(SecondActionControl(), True)
        MessageBox.Show(ResourceStrings.GetString(7980), ResourceStrings.GetString(7847), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Status = ResourceStrings.GetString(828)
        enable = True
        delayedreboot(RebootDelay())
    End Sub

    ''' <summary>
    ''' Writes the edited entry headers into the save file. It then replaces the package entry with
    ''' the result and starts the worker thread. Nothing happens when no save path is set.
    ''' </summary>
    Private Sub WriteSaveEntries()
        enable = False
        If save Is Nothing Then
            Exit Sub
        End If
        Application.DoEvents()
        ' The action controls are locked here and unlocked again by the worker's finishing steps,
        ' or here when writing or replacing fails.
        ReadOnlyOff(FirstActionControl(), False)
        ReadOnlyOff(SecondActionControl(), False)
        Application.DoEvents()
        Status = ResourceStrings.GetString(8043)
        Application.DoEvents()
        If _entries.Length > 0 Then
            Try
                Dim T As Integer = 0
                Dim i As Integer
                Dim X As PackageIO.IO
                Dim xx As String
                Dim z As Integer
                Dim Y As PackageIO.IO
                ' Each header holds the name, the little-endian size, two fixed strings at +0xC,
                ' the little-endian starting block, and a zero 32-bit word. Size and block are
                ' little-endian even though the stream defaults to big-endian.
                For i = T To UsedSlotCount() - 1
                    Status = ReplaceText(GetPercent(i + 1, _entries.Length, 0) & ResourceStrings.GetString(8072) & (i + 1) & ResourceStrings.GetString(2136) & _entries.Length & ResourceStrings.GetString(8107) & _entries(i).Path)
                    X = New PackageIO.IO(save, PackageIO.Endian.Big, 0L, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                    X.Seek(_entries(i).HeaderAddress)
                    X.WriteString(_entries(i).Name)
                    X.Write(_entries(i).Size, PackageIO.Endian.Little)
                    X.Seek(_entries(i).HeaderAddress + &HC)
                    X.WriteString(ResourceStrings.GetString(8114))
                    X.WriteString(ResourceStrings.GetString(8131))
                    X.Write(_entries(i).StartingBlock, PackageIO.Endian.Little)
                    X.Write(0UI, PackageIO.Endian.Little)
                    X.Close()
                    X.Close(True, True)
                Next
                ' Slots from EntryCount up to files.Length are overwritten with placeholder text.
                ' _entries must have at least files.Length items.
                z = UsedSlotCount()
                For z = z To _entries.Length - 1
                    Status = ReplaceText(GetPercent(z + 1, _entries.Length, 0) & ResourceStrings.GetString(8072) & (z + 1) & ResourceStrings.GetString(2136) & _entries.Length & ResourceStrings.GetString(8107) & _entries(z).Path)
                    xx = ReplaceText(ResourceStrings.GetString(8148))
                    Y = New PackageIO.IO(save, PackageIO.Endian.Big, 0L, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Y.Seek(_entries(z).HeaderAddress)
                    Y.WriteString(xx)
                    Y.Close()
                    Y.Close(True, True)
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                ReadOnlyOff(FirstActionControl(), True)
                ReadOnlyOff(SecondActionControl(), True)
                enable = True
                Exit Sub
            End Try
        End If
        Status = ResourceStrings.GetString(8261)
        Application.DoEvents()
        Dim fx = File.OpenRead(Me.save)
        Dim lxm As DJsIO = New DJsIO(fx, True)
        ' If replacing the entry fails, the worker is never started.
        If Not Me.LocalEntry.Replace(lxm) Then
            MessageBox.Show(ResourceStrings.GetString(8316), ResourceStrings.GetString(8361))
            lxm.Close()
            ReadOnlyOff(FirstActionControl(), True)
            ReadOnlyOff(SecondActionControl(), True)
            enable = True
            Exit Sub
        End If
        lxm.Close()
        SlaveThread = New Threading.Thread(Sub() Invoke(New MethodInvoker(AddressOf ProcessSaveWorker)))
        SlaveThread.Priority = Threading.ThreadPriority.Normal
        SlaveThread.Start()
    End Sub

End Class
