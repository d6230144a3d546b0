' Event handlers for the main tab: they open a package from disk or over FTP, check it as an STFS
' package and hand it to a slot picker, then edit rows of the save-slot list view. Each row edit
' writes sub-items 0, 1, 2 and 4 and pushes the row into the matching _entries element through
' UpdateFromRow. After each row edit, three labels are refreshed from UsedSlotCount, the selection
' count and EmptySlotCount. The nested SaveEntry class holds metadata for one package entry.
Imports System.IO
Imports X360.STFS
Imports X360.Other
Imports X360.IO

Partial Public NotInheritable Class Main
    Inherits Form

#Region "Main Tab"
    Private Sub OnOpenFromFtpClick(ByVal sender As Object, ByVal e As EventArgs)
        ' When a save is already loaded, the user must confirm before it is closed and the fields
        ' are cleared; answering No leaves the current package untouched and ends the handler.
        If FilePath IsNot Nothing Then
            If MessageBox.Show("Opening another Savefile will remove the old Savefile.
Do you wish to Continue?", "Warning", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                FilePath = Nothing
                ClosePackage()
                ClearFields()
            Else
                Exit Sub
            End If
        End If
        Application.DoEvents()
        Me.Text = ""
        Application.DoEvents()
        ' The search dialog is modal, and FTPLoaded afterwards decides whether anything is
        ' downloaded at all.
        Form_Search.ShowDialog()
        If FTPLoaded Then
            Application.DoEvents()
            Me.Text = ""
            Application.DoEvents()
            ' The remote path is built from Storage and Profile with "/Save.dat" appended, and the
            ' host, save name and credentials come from shared fields.
            Download(FTPadress, "" & Storage & "" & Profile & "/Save.dat", SaveName, Username, Password)
            Application.DoEvents()
            ' A Nothing path after the download ends quietly, while a path set to a file that does
            ' not exist throws instead.
            If FilePath Is Nothing Then Exit Sub
            If Not File.Exists(FilePath) Then Throw New Exception("Save not Found!")
            ValidatePackage()
            ' ValidatePackage can clear FilePath, so the path is checked again before the file is
            ' opened.
            If FilePath Is Nothing Then Exit Sub
            Log = New LogRecord()
            ' A new LogRecord is created for each open, and the file stream is opened read-write
            ' while sharing read and write access.
            LocalSTFS = New STFSPackage(New DJsIO(New FileStream(FilePath, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite), False), Log)
            If Not LocalSTFS.ParseSuccess Then
                ' ClosePackage is called before the exception is thrown, so a package that failed
                ' to parse is not kept loaded.
                ClosePackage()
                Throw New Exception("Specified Package is not a valid STFS package")
            End If
            ' The slot picker receives the parsed package and is shown modally with this form as
            ' its owner.
            Dim selector As New SlotSelect(LocalSTFS)
            selector.ShowDialog(Me)
        End If
        Application.DoEvents()
        Me.Text = ""
    End Sub
    Private Sub OnOpenClick(ByVal sender As Object, ByVal e As EventArgs)
        OpenPackage()
    End Sub
    Private Sub OnStatsClick(ByVal sender As Object, ByVal e As EventArgs)
        If FilePath Is Nothing Then Exit Sub
        Statics.ShowDialog()
    End Sub
    ''' <summary>
    ''' Only the first selected row is blanked, and sub-item 3 is never touched; lblGetChrLvl shows
    ''' the number of selected rows.
    ''' </summary>
    Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If lstSaveSlots.SelectedItems.Count = 0 Then Return
        lstSaveSlots.SelectedItems(0).SubItems(0).Text = ""
        lstSaveSlots.SelectedItems(0).SubItems(1).Text = ""
        lstSaveSlots.SelectedItems(0).SubItems(2).Text = ""
        lstSaveSlots.SelectedItems(0).SubItems(4).Text = ""
        _entries(lstSaveSlots.SelectedItems(0).Index).UpdateFromRow(lstSaveSlots.SelectedItems(0))
        lblGetChrName.Text = UsedSlotCount().ToString()
        lblGetChrLvl.Text = lstSaveSlots.SelectedItems.Count.ToString()
        lblGetChrT.Text = EmptySlotCount().ToString()
    End Sub
    Private Sub OnClearSelectedRowsClick(ByVal sender As Object, ByVal e As EventArgs)
        If lstSaveSlots.SelectedItems.Count = 0 Then Return
        ' The labels are refreshed inside the loop for each row, so their final values match the
        ' state after the last cleared row.
        For Each item As ListViewItem In lstSaveSlots.SelectedItems
            item.SubItems(0).Text = ""
            item.SubItems(1).Text = ""
            item.SubItems(2).Text = ""
            item.SubItems(4).Text = ""
            _entries(item.Index).UpdateFromRow(item)
            lblGetChrName.Text = UsedSlotCount().ToString()
            lblGetChrLvl.Text = lstSaveSlots.SelectedItems.Count.ToString()
            lblGetChrT.Text = EmptySlotCount().ToString()
        Next
    End Sub
    ''' <summary>
    ''' The reload, save, unload and unlocker items are enabled only while at least one row is
    ''' selected.
    ''' </summary>
    Private Sub OnMenuOpening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If lstSaveSlots.SelectedItems.Count = 0 Then
            btnReload.Enabled = False
            SaveToolStripMenuItem.Enabled = False
            UnloadSaveToolStripMenuItem.Enabled = False
            BitUnlockerToolStripMenuItem1.Enabled = False
        Else
            btnReload.Enabled = True
            SaveToolStripMenuItem.Enabled = True
            BitUnlockerToolStripMenuItem1.Enabled = True
            UnloadSaveToolStripMenuItem.Enabled = True
        End If
    End Sub
    Private Sub OnAboutClick(ByVal sender As Object, ByVal e As EventArgs)
        Form_Infobox.ShowDialog()
    End Sub
    Private Sub OnHelpClick(ByVal sender As Object, ByVal e As EventArgs)
        MessageBox.Show("")
    End Sub
    Private Sub OnImportAllClick(ByVal sender As Object, ByVal e As EventArgs)
        If lstSaveSlots.SelectedItems.Count = 0 Then Exit Sub
        ' Importing is refused unless the combo's slot equals _activeSlot, the slot that is
        ' currently loaded.
        If cmbSlot.SelectedIndex <> _activeSlot Then
            MessageBox.Show("You must reload the selected Character", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' The prompt shows _items.Length - 1, so with 10 items it reads "Slot: 9".
        If MessageBox.Show("You are setting the stats for Slot: " & (_items.Length - 1) & ". Are you sure?", "Warning", MessageBoxButtons.YesNo,
                           MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
            For Each item As ListViewItem In lstSaveSlots.SelectedItems
                ' A row whose index equals _items.Length ends the whole handler, so the selected
                ' rows after it are not processed.
                If item.Index = _items.Length Then Exit Sub
                ' Names that end in "(Changed)" after trimming are skipped. Other rows get the
                ' name, the id from FindItemId, the value text and the info text.
                If Not _items(item.Index).Name.Trim().EndsWith("(Changed)") Then
                    Dim itemId As String = FindItemId(_items(item.Index).Name)
                    item.SubItems(0).Text = _items(item.Index).Name
                    item.SubItems(1).Text = itemId
                    If txtValue.Text = "" Then
                        item.SubItems(2).Text = ""
                    Else
                        item.SubItems(2).Text = txtValue.Text
                    End If
                    item.SubItems(4).Text = txtInfo.Text
                    _entries(item.Index).UpdateFromRow(item)
                    lblGetChrName.Text = UsedSlotCount().ToString()
                    lblGetChrLvl.Text = lstSaveSlots.SelectedItems.Count.ToString()
                    lblGetChrT.Text = EmptySlotCount().ToString()
                    ' Save is enabled only if at least one row was actually written.
                    btnSave.Enabled = True
                End If
            Next
        End If
    End Sub
    Private Sub OnClearSelectionClick(ByVal sender As Object, ByVal e As EventArgs)
        If lstSaveSlots.SelectedItems.Count > 0 Then
            lstSaveSlots.SelectedItems.Clear()
        End If
    End Sub
    Private Sub OnCopyClick(ByVal sender As Object, ByVal e As EventArgs)
        txtCopyTarget.Text = txtCopySource.Text
    End Sub
#End Region

    Partial Private NotInheritable Class SaveEntry
        Private _name As String
        Private _folder As String
        Private _blockCount As UInteger
        Private _fileSize As Long
        Private _startBlock As UInteger
        Private _pathIndicator As UInteger
        Private _entryBlock As UInteger
        Private _isDirectory As Boolean

        ''' <summary>
        ''' This constructor sets only the name and size, so the folder stays Nothing, the numeric
        ''' fields stay 0 and the directory flag stays False.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal fileSize As Long)
            _name = name
            _fileSize = fileSize
        End Sub

        Public Sub New(ByVal name As String, ByVal folder As String, ByVal blockCount As UInteger, ByVal fileSize As Long, ByVal entryBlock As UInteger, ByVal isDirectory As Boolean, ByVal startBlock As UInteger, ByVal pathIndicator As UInteger)
            _name = name
            _folder = folder
            _blockCount = blockCount
            _fileSize = fileSize
            _entryBlock = entryBlock
            _isDirectory = isDirectory
            ' A start block or path indicator of UInteger.MaxValue is stored as 0, so an input of
            ' &HFFFFFFFF becomes 0UI.
            If startBlock = UInteger.MaxValue Then
                startBlock = 0UI
            End If
            _startBlock = startBlock
            If pathIndicator = UInteger.MaxValue Then
                pathIndicator = 0UI
            End If
            _pathIndicator = pathIndicator
        End Sub
    End Class
End Class
