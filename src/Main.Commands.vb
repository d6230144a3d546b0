' Handles the form's commands for a save-editing tool: loading an STFS package by drag and drop,
' saving, closing, writing an item list back into a save file, and starting or stopping a
' background refresh. A dropped file is checked, opened as LocalSTFS and handed to SlotSelect.
' Save, close, reload and start each run their work on SlaveThread. Handlers share FilePath,
' LocalSTFS, SlaveThread, the save path and _entries, so a package must be loaded before most
' commands do anything.
Imports System.IO
Imports X360.STFS
Imports X360.IO
Imports PackageIO

Partial Public NotInheritable Class Main
    Inherits System.Windows.Forms.Form

#Region "Variables"
    ''' <summary>
    ''' Start refuses to run while this is empty, unless cbArmor is checked.
    ''' </summary>
    Public ItemListLocation As String
    ''' <summary>
    ''' Set False when Start launches the refresh thread, and True on Stop and when the window
    ''' closes.
    ''' </summary>
    Private _isIdle As Boolean
#End Region

#Region "File(Drag/Drop"

#Region "DragNDrop"
    ''' <summary>
    ''' Loads one dropped file. The path is checked on disk and by ValidatePackage before anything
    ''' opens. Any earlier package is closed first. The new one opens read-write with shared access,
    ''' and SlotSelect is shown only after parsing succeeds.
    ''' </summary>
    Private Sub OnFileDrop(sender As Object, e As System.Windows.Forms.DragEventArgs)
        Dim files() As String = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())
        ' Dropping several files loads none of them.
        If files.Count > 1 Then
            MsgBox(LANG_ONE_FILE_AT_ONCE, MsgBoxStyle.Critical, LANG_ERROR)
        Else
            FilePath = files(0)
            If Not FileIO.FileSystem.FileExists(FilePath) Then
                Throw New Exception(LANG_FILE_NOT_FOUND)
            End If
            ValidatePackage()
            ' ValidatePackage can clear FilePath to reject the file. Nothing also compares equal
            ' to "" in VB, so either value stops the load.
            If FilePath = "" Then Exit Sub

            SaveName = Path.GetFileNameWithoutExtension(FilePath)
            Log = New X360.Other.LogRecord
            ' The old package is released before LocalSTFS is replaced.
            ClosePackage()
            LocalSTFS = New STFSPackage(New DJsIO(New FileStream(FilePath, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite), False), Log)
            If Not LocalSTFS.ParseSuccess Then
                ' Closes the half-opened package so its stream is not left open on the file before
                ' the error is raised.
                ClosePackage()
                Throw New Exception(LANG_INVALID_STFS)
            End If
            Dim selector As New SlotSelect(LocalSTFS)
            selector.ShowDialog(Me)

        End If
    End Sub

    Private Sub OnFileDragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs)
        ' Accepts whatever effect the drag source offers, which lets the drop happen.
        e.Effect = e.AllowedEffect
    End Sub
#End Region


#Region "New"
    ''' <summary>
    ''' On close, clears the loaded path, marks the form idle, closes the package and deletes the
    ''' Temp and save files if they exist.
    ''' </summary>
    Private Sub OnMainClosed(sender As System.Object, e As System.EventArgs)
        FilePath = Nothing

        _isIdle = True
        ClosePackage()

        If FileIO.FileSystem.FileExists(Temp) Then
            FileIO.FileSystem.DeleteFile(Temp)
        End If
        If FileIO.FileSystem.FileExists(save) Then
            FileIO.FileSystem.DeleteFile(save)
        End If
    End Sub
#End Region


    Private Sub OnLinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        System.Diagnostics.Process.Start(LANG_ABOUT_TOOL_SITE)
    End Sub
#End Region

#Region "File(Save/OpenLive/Close"
    Private Sub OnSaveClicked(sender As System.Object, e As System.EventArgs)
        ' Saving silently does nothing unless a path, a package and an entry are all loaded.
        If FilePath IsNot Nothing Then
            If LocalSTFS Is Nothing Then Exit Sub
            If LocalEntry Is Nothing Then Exit Sub
            ' The save changes the window's controls, so the thread runs it on the window's own
            ' thread.
            SlaveThread = New Threading.Thread(Sub() Invoke(New MethodInvoker(AddressOf WriteSaveEntries)))

            SlaveThread.Priority = Threading.ThreadPriority.Normal
            SlaveThread.Start()
        End If
    End Sub

    Private Sub OnCloseDriveClicked(sender As System.Object, e As System.EventArgs)
        FilePath = Nothing
        ClosePackage()
        ' closedrive runs on its own thread while ClearFields runs at once on the window thread,
        ' without waiting for it.
        SlaveThread = New Threading.Thread(AddressOf closedrive)

        SlaveThread.Priority = Threading.ThreadPriority.AboveNormal
        SlaveThread.Start()
        ClearFields()

    End Sub

    Private Sub OnConfirmClose(sender As System.Object, e As System.EventArgs)
        If FilePath IsNot Nothing Then
            Dim result As MsgBoxResult = MsgBox(Language.Language.original_save_save_replace, MsgBoxStyle.YesNoCancel, Language.Language.msgbox_yes)
            ' With a file loaded, only Yes closes the window; No and Cancel keep it open.
            If result <> vbYes Then Exit Sub

            Me.Close()
            Exit Sub
        End If
        Me.Close()
    End Sub
#End Region

    Private Sub OnSlotSelectClicked(sender As System.Object, e As System.EventArgs)
        'SlotSelect loads a smaller interface to allow the
        'selection of what slot the save the user wants is 
        Dim dialog As SlotSelect = New SlotSelect(LocalSTFS)
        dialog.ShowDialog(Me)
    End Sub

    Private Sub OnReloadDriveClicked(sender As System.Object, e As System.EventArgs)
        ' Reload does nothing when no drive is selected.
        If SelectedDrive Is Nothing Then Exit Sub
        SlaveThread = New Threading.Thread(AddressOf closedrive)

        SlaveThread.Priority = Threading.ThreadPriority.AboveNormal
        SlaveThread.Start()
    End Sub

    Private Sub OnOpenLinkClicked(sender As System.Object, e As System.EventArgs)
        System.Diagnostics.Process.Start("https://www.example/")
    End Sub

    Private Sub OnOpenForumClicked(sender As System.Object, e As System.EventArgs)
        System.Diagnostics.Process.Start("https://forum.example/")
    End Sub

    Private Sub OnAboutClicked(sender As System.Object, e As System.EventArgs)
        System.Windows.Forms.MessageBox.Show(Language.Language.msgbox_stopsave, Language.Language.msgbox_stopsave, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub OnWriteItemsClicked(sender As System.Object, e As System.EventArgs)
        ' Writes the list back slot by slot. For each used slot it writes ItemId as hex at Offset
        ' and Amount as a little-endian UInt32. It then writes eight zero bytes at Offset + 12,
        ' followed by Durability and a zero UInt32. For an Offset of 256, the zeros fill 268 to
        ' 275, Durability sits at 276 and the trailing zero at 280.
        If lstItems.Items.Count > 0 Then
            Try
                Application.DoEvents()
                For i As Integer = 0 To UsedSlotCount() - 1
                    Application.DoEvents()
                    ' The title shows the slot number against _entries.Length, not against
                    ' UsedSlotCount.
                    Me.Text = GetPercent(i + 1, _entries.Length, 0) & "% - " & (i + 1) & " / " & _entries.Length & " - " & _entries(i).Name
                    Application.DoEvents()
                    Dim writer As PackageIO.IO = New PackageIO.IO(save, Endian.Big, 0L, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Application.DoEvents()
                    writer.Position = _entries(i).Offset
                    writer.WriteHexString(_entries(i).ItemId)
                    writer.WriteUInt32(_entries(i).Amount, Endian.Little)
                    writer.Position = _entries(i).Offset + 12L
                    writer.WriteHexString("00000000")
                    writer.WriteHexString("00000000")
                    writer.WriteUInt32(_entries(i).Durability, Endian.Little)
                    writer.WriteUInt32(0UI, Endian.Little)
                    writer.Flush()
                    ' The file is reopened and closed for every slot, so no handle stays open
                    ' between writes.
                    writer.Close(True, True)
                Next
                Application.DoEvents()
                ' List rows past UsedSlotCount only get their first four bytes zeroed, which empties
                ' those slots. _entries must have at least as many elements as lstItems has rows,
                ' or indexing fails.
                For k As Integer = UsedSlotCount() To lstItems.Items.Count - 1
                    Application.DoEvents()
                    Me.Text = GetPercent(k + 1, _entries.Length, 0) & "% - " & (k + 1) & " / " & _entries.Length & " - " & _entries(k).Name
                    Application.DoEvents()
                    Dim emptyItem As String = "00000000"
                    Dim writer As PackageIO.IO = New PackageIO.IO(save, Endian.Big, 0L, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Application.DoEvents()
                    writer.Position = _entries(k).Offset
                    Application.DoEvents()
                    writer.WriteHexString(emptyItem)
                    writer.Flush()
                    writer.Close(True, True)
                Next
                Application.DoEvents()
                Me.Text = "Done"
                MessageBox.Show("The items were written to the save.", "Done", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Application.DoEvents()
                Me.Refresh()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, LANG_ERROR)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Returns a value from 0 up to MaxIndex - 1. A new Random is seeded from four cryptographic
    ''' random bytes, so calls made close together do not share a seed. A MaxIndex of 0 gives 0, and
    ''' a negative one makes Random.Next throw.
    ''' </summary>
    Public Function GetRandomIndex(ByVal MaxIndex As Integer) As Integer
        'This code generates a more random number for stochastic 
        'in our case, a smoother RNG when choosing a random symol
        ' due to using the RNGCrypt

        With New Security.Cryptography.RNGCryptoServiceProvider()

            Dim RandomBits(3) As Byte
            .GetBytes(RandomBits)

            Dim RandomNumber As Int32 = BitConverter.ToInt32(RandomBits, 0)
            RandomBits = Nothing
            Return (New Random(RandomNumber)).Next(0, MaxIndex)

        End With
    End Function


    Private Sub OnStartClicked(sender As Object, e As EventArgs)
        ' The item-list check is skipped when cbArmor is checked, but cbAshes must still have a
        ' selection.
        If cbArmor.Checked Then
        ElseIf ItemListLocation = "" Then
            MessageBox.Show("Fail to find the asset item list" & Environment.NewLine & "Please load a save file first", "Items.har", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If cbAshes.SelectedIndex = -1 Then
            MessageBox.Show("Fail to read asset list correctly" & Environment.NewLine & "Please load a save file first", "Failed to Parse List", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The button caption holds the state. "Start" launches RefreshSaveView on a new thread,
        ' while "Stop" only sets _isIdle and leaves the caption as it is here.
        If btnStart.Text = "Start" Then
            btnStart.Text = "Stop"
            Me._isIdle = False
            SlaveThread = New Threading.Thread(AddressOf RefreshSaveView)
            SlaveThread.Priority = Threading.ThreadPriority.Normal
            SlaveThread.Start()
        ElseIf btnStart.Text = "Stop" Then
            Me._isIdle = True
        End If
    End Sub


End Class
