Imports System.IO
Imports PackageIO

Partial Public NotInheritable Class Main
    Inherits Form

    Private Const LANG_ONE_FILE_AT_ONCE As String = "Please drop one file at a time."
    Private Const LANG_ERROR As String = "Error"
    Private Const LANG_FILE_NOT_FOUND As String = "File not found."
    Private Const LANG_INVALID_STFS As String = "Specified Package is not a valid STFS package"
    Private Const LANG_ABOUT_TOOL_SITE As String = "https://www.example/"

    Private Sub OnMainLoad(ByVal sender As Object, ByVal e As EventArgs)
        ' Temp receives the extracted or downloaded package, while save holds the slot data that
        ' LoadSlotEntries reads and the item writer rewrites. The closing handler deletes both
        ' files.
        Temp = Path.GetTempFileName()
        save = Path.GetTempFileName()
        ' Items.har sits beside the executable, with one "ID,Name" pair per line. For example,
        ' "0A1B2C3D, Sword" gives ID "0A1B2C3D" and Name "Sword". Lines with fewer than two fields
        ' are skipped, and fields after the second are ignored.
        Dim list As String = strFileDir() & "Items.har"
        Dim loaded As New List(Of Item)
        If File.Exists(list) Then
            ' ItemListLocation is set only when the list exists, so the Start handler can tell
            ' that it is missing.
            ItemListLocation = list
            For Each line As String In File.ReadAllLines(list)
                Dim parts() As String = line.Split(","c)
                If parts.Length < 2 Then Continue For
                loaded.Add(New Item With {.ID = parts(0).Trim(), .Name = parts(1).Trim()})
                ListView2.Items.Add(parts(1).Trim()).SubItems.Add(parts(0).Trim())
                cbAshes.Items.Add(parts(1).Trim())
            Next
        End If
        ' _items keeps file order, matching ListView2 and cbAshes. With no list it is empty, so
        ' the prompts that show _items.Length - 1 print -1.
        _items = loaded.ToArray()
        ' Picking the first entry passes the Start handler's SelectedIndex check. An empty list
        ' leaves the index at -1.
        If cbAshes.Items.Count > 0 Then cbAshes.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Reads the records of the extracted slot: one every &H40 bytes from &H200, up to the
    ''' trailing 16-byte checksum.
    ''' </summary>
    Private Sub LoadSlotEntries()
        Dim loaded As New List(Of SaveEntry)
        Dim r As New Reader(save, Endian.Little, 0, FileAccess.Read, FileShare.ReadWrite)
        Dim length As Long = New FileInfo(save).Length
        Dim offset As Long = &H200
        ' A record is read only if all &H40 bytes fit before the trailing 16. For a length of
        ' &H300 the limit is &H2F0, so records start at &H200, &H240 and &H280. A file shorter
        ' than &H250 gives no entries.
        While offset + &H40 <= length - 16
            r.Position = offset
            Dim entry As New SaveEntry("", &H40)
            entry.Offset = offset
            entry.HeaderAddress = offset + &H20
            ' The record layout is a 4-byte ID read as hex, then the little-endian amount at +4
            ' and the durability at +20. This is the same layout the item writer uses.
            entry.ItemId = r.ReadHexString(4)
            entry.Amount = r.ReadUInt32()
            r.Position = offset + 20
            entry.Durability = r.ReadUInt32()
            entry.Name = GetItemName(entry.ItemId)
            ' An unknown ID is shown as its raw hex, and the all-zero ID as an empty name.
            If entry.Name Is Nothing Then entry.Name = If(entry.ItemId = "00000000", "", entry.ItemId)
            loaded.Add(entry)
            offset += &H40
        End While
        r.Close(True, False)
        _entries = loaded.ToArray()
        ListView1.Items.Clear()
        lstSaveSlots.Items.Clear()
        For Each entry As SaveEntry In _entries
            ' The column order is name, ID, amount, hex offset, durability. UpdateFromRow reads
            ' columns 0, 1, 2 and 4 and never column 3.
            Dim row() As String = {entry.Name, entry.ItemId, CStr(entry.Amount), Hex(entry.Offset), CStr(entry.Durability)}
            ListView1.Items.Add(New ListViewItem(row))
            ' Both lists get the same rows in _entries order, and edit handlers index _entries by
            ' row position.
            lstSaveSlots.Items.Add(New ListViewItem(row))
        Next
        ShowItemLines()
        ComboBox1.Items.Clear()
        cmbSlot.Items.Clear()
        ' The slot names come from the package's file listing, so LocalSTFS must already be
        ' parsed.
        For Each entry As X360.STFS.FileEntry In LocalSTFS.GetFileListing(LocalSTFS.RootDirectory.GetSubFolders())
            ComboBox1.Items.Add(entry.Name)
            cmbSlot.Items.Add(entry.Name)
        Next
        ' If slot is not listed, IndexOf gives -1 and both combo boxes lose their selection. Edit
        ' handlers compare the chosen slot against _activeSlot.
        _activeSlot = ComboBox1.Items.IndexOf(slot)
        ComboBox1.SelectedIndex = _activeSlot
        cmbSlot.SelectedIndex = _activeSlot
        Label4.Text = UsedSlotCount().ToString()
        Label8.Text = ListView1.Items.Count.ToString()
        Label6.Text = EmptySlotCount().ToString()
    End Sub

    Private Sub ShowItemLines()
        lstItems.Items.Clear()
        If _entries Is Nothing Then Return
        For Each entry As SaveEntry In _entries
            lstItems.Items.Add(entry.Name & " x" & entry.Amount & " (" & entry.Durability & ")")
        Next
    End Sub

    ''' <summary>Runs on SlaveThread while Start is pressed, until Stop sets _isIdle.</summary>
    Private Sub RefreshSaveView()
        ' This turns off cross-thread checks for the whole process, because this loop touches
        ' lstItems and btnStart from SlaveThread.
        Control.CheckForIllegalCrossThreadCalls = False
        ' _isIdle is polled once per second, so Stop can take up to a second to end the loop.
        ' Restoring the "Start" caption resets the toggle state.
        Do Until _isIdle
            ShowItemLines()
            Threading.Thread.Sleep(1000)
        Loop
        btnStart.Text = "Start"
    End Sub

    Public Function GetPercent(ByVal current As Integer, ByVal total As Integer, ByVal decimals As Integer) As Double
        ' GetPercent(3, 8, 0) gives 37.5, which rounds to even, giving 38. A total of 0 gives
        ' Infinity or NaN, not an exception.
        Return Math.Round(current * 100.0 / total, decimals)
    End Function

    Private Sub ReadOnlyOff(ByVal target As Control, ByVal value As Boolean)
        target.Enabled = value
    End Sub

    Private Function FirstActionControl() As Control
        Return MenuStrip1
    End Function

    Private Function SecondActionControl() As Control
        Return AppTabs
    End Function

    Private Function RebootDelay() As Integer
        Return 500
    End Function

    Private Sub delayedreboot(ByVal milliseconds As Integer)
        Threading.Thread.Sleep(milliseconds)
    End Sub

    Public Function strFileDir() As String
        ' The trailing backslash lets a file name be appended directly.
        Return Application.StartupPath & "\"
    End Function

    ''' <summary>The key vault shipped inside the program: a blank placeholder.</summary>
    Private Function SaveCPUKey() As Byte()
        ' The whole manifest resource is copied into a new byte array.
        Using s As Stream = GetType(Main).Assembly.GetManifestResourceStream("KeyVault.bin"), m As New MemoryStream
            s.CopyTo(m)
            Return m.ToArray()
        End Using
    End Function

    Private Function BrowseForFile(ByVal title As String, ByVal description As String, ByVal initialFolder As String) As String
        ' The "*.*" filter accepts any file. Cancel returns Nothing.
        Using dialog As New OpenFileDialog With {.Title = title, .Filter = description & "|*.*", .InitialDirectory = initialFolder}
            If dialog.ShowDialog(Me) = DialogResult.Cancel Then Return Nothing
            Return dialog.FileName
        End Using
    End Function

    Private NotInheritable Class Item
        Public Property Name As String
        Public Property ID As String
    End Class

    Partial Private NotInheritable Class SaveEntry
        ''' <summary>
        ''' LoadSlotEntries sets this to Offset + &amp;H20.
        ''' </summary>
        Public Property HeaderAddress As Long
        Public Property Offset As Long
        Public Property ItemId As String
        Public Property Amount As UInteger
        Public Property Durability As UInteger

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        ''' <summary>
        ''' Path, Size and StartingBlock are set only by the constructors. Entries from
        ''' LoadSlotEntries use the two-argument one, so their Size is &amp;H40 and Path is Nothing.
        ''' </summary>
        Public ReadOnly Property Path As String
            Get
                Return _folder
            End Get
        End Property

        Public ReadOnly Property Size As Long
            Get
                Return _fileSize
            End Get
        End Property

        Public ReadOnly Property StartingBlock As UInteger
            Get
                Return _startBlock
            End Get
        End Property

        ''' <summary>Takes name, ID, amount and durability from the row's sub-items 0, 1, 2 and 4.</summary>
        Public Sub UpdateFromRow(ByVal row As ListViewItem)
            _name = row.SubItems(0).Text
            ItemId = row.SubItems(1).Text
            ' Val reads only the leading number, so "12abc" gives 12, and empty text gives 0.
            ' CUInt throws on negative values and rounds halves to even, so "2.5" becomes 2.
            Amount = CUInt(Val(row.SubItems(2).Text))
            Durability = CUInt(Val(row.SubItems(4).Text))
        End Sub
    End Class
End Class
