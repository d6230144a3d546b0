' Rewrites the entry headers in the extracted save file, then copies that file into the open
' package's entry. It then reopens the package file, refreshes the entry's trailing MD5 and
' re-signs it with the extracted key vault. Finally it sends the result over FTP, writes it to the
' attached drive, or leaves it on disk. WriteSaveEntries must run first, because ProcessSaveWorker
' starts only after LocalEntry.Replace succeeds. Both methods share the enable flag, the status
' text and the locked state of the two action controls; every path that ends the work resets all
' three.
Imports System.IO
Imports System.Security.Cryptography
Imports X360.IO
Imports X360.STFS
Imports Holders

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its body only calls Invoke, so ProcessSaveWorker still runs on the form's thread while this
    ''' thread waits for it to return.
    ''' </summary>
    Public SlaveThread As Threading.Thread

#Region "FTPLoader"
    ''' <summary>
    ''' Username, Password, Storage and Profile feed the FTP upload; Profile also names the drive
    ''' folder.
    ''' </summary>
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
        ' LocalSTFS is closed before the same file is reopened through CONPackage, and is rebuilt
        ' from FilePath once the entry is written back.
        LocalSTFS.CloseIO()
        Application.DoEvents()
        Dim rawPackage As ISOLib.CONPackage.Initialize = ISOLib.CONPackage.SmartOpen(Me.FilePath)
        Dim entryData = rawPackage.StreamToBytes(LocalEntry)
        Dim hash() As Byte
        Dim entryIO As New PackageIO.IO(entryData, PackageIO.Endian.Big, 0L)
        entryIO.Seek(0L)
        ' The last 16 bytes of the entry hold the MD5 of everything before them. For a 1,000-byte
        ' entry, bytes 0–983 are hashed and the digest goes into bytes 984–999.
        Dim hashedLength = Convert.ToInt32(entryIO.Length - 16)
        Dim hashedBytes() As Byte = entryIO.ReadBytes(hashedLength)
        Dim md5Hash As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
        hash = md5Hash.ComputeHash(hashedBytes)
        entryIO.Seek(entryIO.Length - 16)
        entryIO.Write(hash)
        entryIO.Close(True, True)
        ' The patched bytes replace LocalEntry's data in the package, and closing the package
        ' commits them before the file is signed.
        rawPackage.WriteEntryBackIn(entryData, LocalEntry)
        rawPackage.Close()
        ExtractKeyVault()
        LocalSTFS = New STFSPackage(Me.FilePath, Nothing)
        Dim crt As X360.STFS.RSAParams = New X360.STFS.RSAParams(Me.KeyVaultPath)
        ' An invalid key vault throws before any upload or drive write, so the file on disk keeps
        ' the new MD5 but not a new signature.
        If crt.Valid Then
            Application.DoEvents()
            LocalSTFS.Resign(crt)
        Else
            Throw New Exception(ResourceStrings.GetString(7591))
        End If
        If Directory.Exists(strFileDir() & ResourceStrings.GetString(6934)) Then
            ' Directory.Delete without the recursive flag throws if the folder still holds files.
            Directory.Delete(strFileDir() & ResourceStrings.GetString(6934))
        End If
        ' FTP is checked first, so it wins when both FTP and a drive are set. All three endings
        ' restore the status, unlock the controls, re-enable and schedule the reboot.
        If FTPLoaded Then
            Application.DoEvents()
            Status = ReplaceText(ResourceStrings.GetString(7702))
            Application.DoEvents()
            ' Storage and Profile sit between fixed path pieces to form the remote folder, and
            ' SaveName becomes the remote file name.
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
            ' The flag is set again after ClosePackage so it still reads True afterwards.
            driveon = True
            Dim saveFolder As CLKsFATXLib.Folder = FolderFromPath(ResourceStrings.GetString(1150) & Profile & ResourceStrings.GetString(1177))
            Application.DoEvents()
            ' The file already stored under SaveName is deleted, the new file is added under its
            ' local name, and then it is renamed to SaveName. The folder is looked up again after
            ' each change.
            saveFolder.GetFile(SaveName).Delete()
            Application.DoEvents()
            saveFolder = FolderFromPath(ResourceStrings.GetString(1150) & Profile & ResourceStrings.GetString(1177))
            Status = ResourceStrings.GetString(7856)
            Application.DoEvents()
            saveFolder.CreateNewFile(Me.FilePath)
            saveFolder = FolderFromPath(ResourceStrings.GetString(1150) & Profile & ResourceStrings.GetString(1177))
            Application.DoEvents()
            saveFolder.GetFile(Path.GetFileName(FilePath)).Rename(SaveName)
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
    ''' Returns at once when save is Nothing, in which case enable stays False.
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
                Dim i As Integer
                Dim writer As PackageIO.IO
                Dim placeholder As String
                ' Each used slot gets its name and a little-endian size at HeaderAddress. Two
                ' fixed strings, the starting block and a zero follow from HeaderAddress + 0xC;
                ' for a header at 0x100, that part starts at 0x10C.
                For i = 0 To UsedSlotCount() - 1
                    ' Both loops count against _entries.Length, so the progress runs on across
                    ' them. With 5 entries and 3 used slots, the placeholder slots show 4/5 and
                    ' 5/5.
                    Status = ReplaceText(GetPercent(i + 1, _entries.Length, 0) & ResourceStrings.GetString(8072) & (i + 1) & ResourceStrings.GetString(2136) & _entries.Length & ResourceStrings.GetString(8107) & _entries(i).Path)
                    ' A new writer is opened and closed for each slot, so every header goes to the
                    ' file on its own.
                    writer = New PackageIO.IO(save, PackageIO.Endian.Big, 0L, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                    writer.Seek(_entries(i).HeaderAddress)
                    writer.WriteString(_entries(i).Name)
                    writer.Write(_entries(i).Size, PackageIO.Endian.Little)
                    writer.Seek(_entries(i).HeaderAddress + &HC)
                    writer.WriteString(ResourceStrings.GetString(8114))
                    writer.WriteString(ResourceStrings.GetString(8131))
                    writer.Write(_entries(i).StartingBlock, PackageIO.Endian.Little)
                    writer.Write(0UI, PackageIO.Endian.Little)
                    writer.Close()
                    writer.Close(True, True)
                Next
                ' Slots from UsedSlotCount up to _entries.Length are overwritten with placeholder text.
                For i = UsedSlotCount() To _entries.Length - 1
                    Status = ReplaceText(GetPercent(i + 1, _entries.Length, 0) & ResourceStrings.GetString(8072) & (i + 1) & ResourceStrings.GetString(2136) & _entries.Length & ResourceStrings.GetString(8107) & _entries(i).Path)
                    placeholder = ReplaceText(ResourceStrings.GetString(8148))
                    writer = New PackageIO.IO(save, PackageIO.Endian.Big, 0L, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                    writer.Seek(_entries(i).HeaderAddress)
                    writer.WriteString(placeholder)
                    writer.Close()
                    writer.Close(True, True)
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
        ' The file is only read here; Replace copies it into LocalEntry, and a False result ends
        ' the work without starting the worker.
        Dim saveStream = File.OpenRead(Me.save)
        Dim saveIO As DJsIO = New DJsIO(saveStream, True)
        If Not Me.LocalEntry.Replace(saveIO) Then
            MessageBox.Show(ResourceStrings.GetString(8316), ResourceStrings.GetString(8361))
            saveIO.Close()
            ReadOnlyOff(FirstActionControl(), True)
            ReadOnlyOff(SecondActionControl(), True)
            enable = True
            Exit Sub
        End If
        saveIO.Close()
        ' Invoke marshals ProcessSaveWorker onto the form's thread, where it may touch the
        ' controls.
        SlaveThread = New Threading.Thread(Sub() Invoke(New MethodInvoker(AddressOf ProcessSaveWorker)))
        SlaveThread.Priority = Threading.ThreadPriority.Normal
        SlaveThread.Start()
    End Sub

End Class
