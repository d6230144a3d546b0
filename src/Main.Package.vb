' Opens an STFS package chosen from disk, checks it, lets the user pick a slot, then extracts that
' slot and shows the character name read from it. OpenPackage browses for the file and runs
' ValidatePackage, which reports failure by setting FilePath to Nothing. It then parses the
' package and shows SlotSelect modally. Parse reopens FilePath, finds the entry whose name equals
' slot, extracts it to the path in save and reads the name, so slot and save must be set first.
' ClosePackage, ClearFields and closedrive reset the shared LocalSTFS, LocalEntry, FilePath and
' driveon state and the UI.
Imports System.IO
Imports X360.STFS
Imports X360.IO
Imports X360.Other
Imports PackageIO
Imports Holders

Partial Public NotInheritable Class Main
    Inherits Form

    Public LocalSTFS As STFSPackage
    Public LocalEntry As FileEntry
    Public Log As LogRecord
    Public KeyVaultPath As String
    Public save As String
    Public driveon As Boolean
    Public charactername As String
    Public slot As String
    Private _drive As CLKsFATXLib.Drive

    ''' <summary>
    ''' Ids are compared after removing a resource string and trimming, and the first matching
    ''' item's name in _items is returned. Nothing comes back for a null id, an id that is empty
    ''' after the removal, or no match.
    ''' </summary>
    Private Function GetItemName(id As String) As String
        If id Is Nothing OrElse _
            id.Replace(ResourceStrings.GetString(1704), "") = "" Then Return Nothing
        For Each i As Item In _items
            If id.Replace(ResourceStrings.GetString(1704), "").Trim() = i.ID.Replace(ResourceStrings.GetString(1704), "").Trim() Then
                Return i.Name
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Turns the four action buttons on or off together. Parse sets it True, and ClosePackage and
    ''' ValidatePackage set it False.
    ''' </summary>
    WriteOnly Property enable() As Boolean
        Set(value As Boolean)
            Button12.Enabled = value
            Button15.Enabled = value
            Button10.Enabled = value
            Button16.Enabled = value
        End Set
    End Property
    ''' <summary>
    ''' Refresh repaints the label at once, so the text shows even while long work holds up the
    ''' message loop.
    ''' </summary>
    WriteOnly Property Status() As String
        Set(value As String)
            Control.CheckForIllegalCrossThreadCalls = False
            StatusLabel.Text = value
            StatusLabel.Refresh()
        End Set
    End Property
    Sub Parse()
        Dim match As FileEntry = Nothing
        ' CloseIO can throw when no package is open yet, so the error is ignored and the reopen
        ' goes ahead.
        Try
            LocalSTFS.CloseIO()
        Catch ex As Exception
        End Try
        LocalSTFS = New STFSPackage(FilePath, Nothing)

        ' Looks at the files inside the root's subfolders; the first entry whose Name equals slot
        ' wins.
        For Each entry As FileEntry In LocalSTFS.GetFileListing(LocalSTFS.RootDirectory.GetSubFolders())
            If slot = entry.Name Then
                match = entry
                Exit For
            End If
        Next

        LocalEntry = match
        ' With no match this throws and leaves LocalEntry as Nothing.
        If LocalEntry Is Nothing Then Throw New Exception(ResourceStrings.GetString(6867))

        LocalEntry.Extract(save)
        Dim reader As class1.EndianIO = New class1.EndianIO(save, class1.EndianType.BigEndian)
        Dim nameLength As Integer
        reader.Open()
        ' Counts the bytes from offset 236 up to the first zero byte. For example, the bytes
        ' 'A','B',0 give nameLength 2.
        reader.In.BaseStream.Position = 236
        nameLength = 0
        While reader.In.ReadByte() <> &H0
            nameLength = nameLength + 1
        End While
        ' Rewinds because the counting loop left the position just past the terminator.
        reader.In.BaseStream.Position = 236
        charactername = reader.In.ReadAsciiString(nameLength)
        reader.Close()
        LootBox2.Text = LocalEntry.Name & ResourceStrings.GetString(6916) & charactername & ResourceStrings.GetString(6929)
        ' In VB a string compared with Nothing is treated as empty, so an empty FilePath also
        ' leaves the buttons off.
        If FilePath <> Nothing Then enable = True
        AppTabs.SelectedIndex = 0
        Status = ResourceStrings.GetString(828)
        LoadSlotEntries()
    End Sub
    ''' <summary>
    ''' If a package is open (driveon), clears the fields and closes it; otherwise clears the
    ''' SaveAccess lists and releases the selected drive.
    ''' </summary>
    Sub closedrive()

        Control.CheckForIllegalCrossThreadCalls = False
        If driveon Then
            ClearFields()
            FilePath = Nothing
            ClosePackage()
            Status = ResourceStrings.GetString(828)
        Else
            SaveAccess.SlotList.Items.Clear()
            SaveAccess.SlotCombo.Items.Clear()
            SaveAccess.SlotCombo.Text = ""
            SaveAccess.SaveCombo.Items.Clear()
            SaveAccess.SaveCombo.Text = ""
            If SelectedDrive IsNot Nothing Then
                SelectedDrive.Close()
            End If
            SelectedDrive = Nothing
            driveon = False
            Status = ResourceStrings.GetString(828)
        End If
        ' Lets the form handle pending messages so the cleared controls repaint.
        My.Application.DoEvents()
    End Sub

    Sub ExtractKeyVault()
        Dim key As Byte() = SaveCPUKey()
        ' Creating and closing the file first means it exists and is emptied, so the later
        ' FileMode.Open cannot fail on a missing file.
        System.IO.File.Create(Path.Combine(Application.StartupPath, ResourceStrings.GetString(6934))).Close()
        KeyVaultPath = Path.Combine(Application.StartupPath, ResourceStrings.GetString(6934))
        Dim writer As System.IO.BinaryWriter = New System.IO.BinaryWriter(System.IO.File.Open(KeyVaultPath, FileMode.Open, FileAccess.Write))
        writer.Write(key)
        writer.Close()

    End Sub

    Public Property SelectedDrive() As CLKsFATXLib.Drive
        Get
            Return _drive
        End Get
        Protected Friend Set(ByVal value As CLKsFATXLib.Drive)
            _drive = value
        End Set
    End Property

    Private Sub OpenPackage()
        If FilePath IsNot Nothing Then
            ' Any answer but Yes, including Cancel, keeps the current package open.
            Dim answer As MsgBoxResult = MsgBox(ResourceStrings.GetString(6949), MsgBoxStyle.YesNoCancel, ResourceStrings.GetString(7058))
            If answer <> MsgBoxResult.Yes Then
                Return
            End If
            FilePath = Nothing
            ClosePackage()
        End If
        FilePath = BrowseForFile(ResourceStrings.GetString(7089), ResourceStrings.GetString(7142), "")
        If FilePath Is Nothing Then
            Return
        End If
        If Not System.IO.File.Exists(FilePath) Then
            Throw New Exception(ResourceStrings.GetString(7181))
        End If
        ValidatePackage()
        ' ValidatePackage signals rejection only by clearing FilePath.
        If FilePath Is Nothing Then
            Return
        End If
        SaveName = CStr(GetNameBeforeDot(Path.GetFileName(FilePath)))
        Refresh()
        Log = New LogRecord()
        ' FileShare.ReadWrite lets other readers, such as the one ValidatePackage uses, open the
        ' same file.
        LocalSTFS = New STFSPackage(New DJsIO(New FileStream(FilePath, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite), False), Log)
        If Not LocalSTFS.ParseSuccess Then
            ClosePackage()
            Throw New Exception(ResourceStrings.GetString(7268))
        End If
        Dim selector As SlotSelect = New SlotSelect(LocalSTFS)
        selector.ShowDialog(Me)
    End Sub

    Private Sub ClosePackage()
        Try
            LocalSTFS.CloseIO()
        Catch ex As Exception
        End Try
        driveon = False
        FTPLoaded = False
        LocalSTFS = Nothing
        LocalEntry = Nothing
        Try
            ' Clears the elements before dropping the array reference.
            If _entries IsNot Nothing AndAlso _entries.Length <> 0 Then
                Array.Clear(_entries, 0, _entries.Length)
            End If
        Catch ex As Exception
        End Try
        _entries = Nothing
        enable = False
    End Sub

    Private Sub ValidatePackage()
        ' The size must be over 57344 and a whole multiple of 4096. For example, 61440 (15 × 4096)
        ' passes, while 57344 and 65000 fail.
        If FileLen(FilePath) <= 57344 OrElse FileLen(FilePath) Mod 4096 <> 0 Then
            MsgBox(ResourceStrings.GetString(7329))
            FilePath = Nothing
            enable = False
            Return
        End If
        If FilePath Is Nothing Then
            Return
        End If
        Dim reader As Reader = New Reader(FilePath, Endian.Big, 0, FileAccess.Read, FileShare.ReadWrite)
        Dim magic As String = reader.ReadString(4)
        If magic <> ResourceStrings.GetString(7475) Then
            reader.Close(True, False)
            MsgBox(ResourceStrings.GetString(7484))
            FilePath = Nothing
            enable = False
            Return
        End If
        ' A second check reads 4 bytes at offset 864 as hex. Unlike the first check, a failure
        ' here also runs ClosePackage.
        reader.Position = 864
        magic = reader.ReadHexString(4)
        If magic <> ResourceStrings.GetString(7519) Then
            reader.Close(True, False)
            MsgBox(ResourceStrings.GetString(7536))
            ClosePackage()
            FilePath = Nothing
            enable = False
            Return
        End If
        reader.Close(True, False)
    End Sub

    ''' <summary>
    ''' Resets the editing controls to empty lists and zero values; closedrive calls it when a
    ''' package is open.
    ''' </summary>
    Private Sub ClearFields()
        ItemListBox.Items.Clear()
        ValueBox1.Text = "0"
        ValueBox2.Text = "0"
        ValueBox3.Text = "0"
        ValueBox4.Text = "0"
        LootBox2.Text = ""
        ListView1.Items.Clear()
        lstSaveSlots.Items.Clear()
        lstItems.Items.Clear()
        ComboBox1.Items.Clear()
        cmbSlot.Items.Clear()
    End Sub
End Class
