' Edits the rows of ListView1 and keeps each row's backing object in _entries in step, then
' refreshes the count labels and enables ButtonSave. Single-row and fill-from-list edits run only
' when ComboBox1 shows the slot held in _activeSlot. Bulk edits skip rows whose trimmed text
' equals one resource string. Opening a save closes any open package, extracts the save from a
' drive folder into Temp, validates and parses it as an STFS package, then shows the slot chooser.
Imports System.IO
Imports X360.IO
Imports X360.STFS
Imports X360.Other
Imports Holders

Partial Public NotInheritable Class Main
    Inherits Form
    ''' <summary>
    ''' Row-writing edits that compare ComboBox1.SelectedIndex with this value refuse to run and
    ''' show a warning when the two differ.
    ''' </summary>
    Private _activeSlot As Integer
    ''' <summary>
    ''' Writes the text boxes into the first selected row. With no selection, SelectedItems(0)
    ''' throws before anything is written, and the empty Catch ends the call.
    ''' </summary>
    Private Sub ApplyToSelectedRow(ByVal sender As Object, ByVal e As EventArgs)
        If Not ListView1.Items.Count <> 0 Then
            Exit Sub
        End If
        If Not ComboBox1.SelectedIndex = _activeSlot Then
            MessageBox.Show(ResourceStrings.GetString(10195), ResourceStrings.GetString(10292), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Try
            Dim itemId As String = FindItemId(TextBox1.Text)
            If itemId IsNot Nothing Then
                ' The name and id columns change only for a non-null id that is not empty once
                ' that resource string is removed; an id made only of that string counts as no
                ' match.
                If itemId.Replace(ResourceStrings.GetString(1704), "") <> "" Then
                    ListView1.SelectedItems(0).SubItems(0).Text = TextBox1.Text
                    ListView1.SelectedItems(0).SubItems(1).Text = itemId
                End If
            End If
            ' Columns 2 and 4 are written even when the item lookup finds nothing.
            ListView1.SelectedItems(0).SubItems(2).Text = TextBox2.Text
            ListView1.SelectedItems(0).SubItems(4).Text = TextBox3.Text
            ' _entries is indexed by row position, so it must stay aligned with ListView1.
            ' UpdateFromRow reads the row, so it runs after the sub-items are written.
            _entries(ListView1.SelectedItems(0).Index).UpdateFromRow(ListView1.SelectedItems(0))
            Label4.Text = UsedSlotCount().ToString()
            Label8.Text = ListView1.Items.Count.ToString()
            Label6.Text = EmptySlotCount().ToString()
            ButtonSave.Enabled = True
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Copies TextBox2 into column 2 of every non-skipped row. It does not check the slot, refresh
    ''' the labels or enable saving.
    ''' </summary>
    Private Sub SetAmountOfAllRows(ByVal sender As Object, ByVal e As EventArgs)
        If Not ListView1.Items.Count <> 0 Then
            Exit Sub
        End If
        For Each row As ListViewItem In ListView1.Items
            If Not row.Text.Trim().Equals(ResourceStrings.GetString(10176)) Then
                row.SubItems(2).Text = TextBox2.Text
                _entries(row.Index).UpdateFromRow(row)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same pattern as SetAmountOfAllRows, but writes TextBox3 into column 4.
    ''' </summary>
    Private Sub SetDurabilityOfAllRows(ByVal sender As Object, ByVal e As EventArgs)
        If Not ListView1.Items.Count <> 0 Then
            Exit Sub
        End If
        For Each row As ListViewItem In ListView1.Items
            If Not row.Text.Trim().Equals(ResourceStrings.GetString(10176)) Then
                row.SubItems(4).Text = TextBox3.Text
                _entries(row.Index).UpdateFromRow(row)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Overwrites rows with the names from _items, pairing row N with _items(N), after a Yes/No
    ''' confirmation.
    ''' </summary>
    Private Sub FillRowsFromItemList(ByVal sender As Object, ByVal e As EventArgs)
        If Not ListView1.Items.Count <> 0 Then
            Exit Sub
        End If
        If Not ComboBox1.SelectedIndex = _activeSlot Then
            MessageBox.Show(ResourceStrings.GetString(10195), ResourceStrings.GetString(10292), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If MessageBox.Show(ResourceStrings.GetString(10305) & CStr(_items.Length - 1) & ResourceStrings.GetString(10366), ResourceStrings.GetString(10654), MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
            For Each row As ListViewItem In ListView1.Items
                ' Rows past the end of _items are never touched: with 5 items and 8 rows, only
                ' rows 0 to 4 are visited.
                If row.Index = _items.Length Then
                    Exit Sub
                End If
                If Not _items(row.Index).Name.Trim().Equals(ResourceStrings.GetString(10176)) Then
                    Dim itemId As String = FindItemId(_items(row.Index).Name)
                    row.SubItems(0).Text = _items(row.Index).Name
                    row.SubItems(1).Text = itemId
                    ' One specific TextBox2 value is swapped for another resource string in column
                    ' 2 instead of being copied.
                    If TextBox2.Text = ResourceStrings.GetString(4175) Then
                        row.SubItems(2).Text = ResourceStrings.GetString(10673)
                    Else
                        row.SubItems(2).Text = TextBox2.Text
                    End If
                    ListView2.EnsureVisible(row.Index)
                    row.SubItems(4).Text = TextBox3.Text
                    _entries(row.Index).UpdateFromRow(row)
                    ' Labels are refreshed inside the loop, once per changed row.
                    Label4.Text = UsedSlotCount().ToString()
                    Label8.Text = ListView1.Items.Count.ToString()
                    Label6.Text = EmptySlotCount().ToString()
                    ButtonSave.Enabled = True
                End If
            Next
        End If
    End Sub
    Private Sub OpenSaveFile(ByVal sender As Object, ByVal e As EventArgs)
        ' With a file already open, the user must confirm. Yes clears the path, package and
        ' fields; No leaves everything as it is.
        If FilePath IsNot Nothing Then
            If MessageBox.Show(ResourceStrings.GetString(10676), ResourceStrings.GetString(10793), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                FilePath = Nothing
                ClosePackage()
                ClearFields()
            Else
                Exit Sub
            End If
        End If
        Application.DoEvents()
        MessageBox.Show(Me, ResourceStrings.GetString(10804))
        Application.DoEvents()
        SaveAccess.ShowDialog()
        ' Loading continues only if driveon is set once the SaveAccess dialog closes. Otherwise
        ' only the final message appears.
        If driveon Then
            Dim folder As CLKsFATXLib.Folder = FolderFromPath(ResourceStrings.GetString(1150) & Profile & ResourceStrings.GetString(1177))
            Application.DoEvents()
            folder.GetFile(SaveName).Extract(Temp)
            Application.DoEvents()
            FilePath = Temp
            Application.DoEvents()
            Application.DoEvents()
            If FilePath Is Nothing Then
                Exit Sub
            End If
            If Not File.Exists(FilePath) Then
                Throw New Exception(ResourceStrings.GetString(7181))
            End If
            ' FilePath is checked again after validation, so a Nothing value there stops loading
            ' before the package is parsed.
            ValidatePackage()
            If FilePath Is Nothing Then
                Exit Sub
            End If
            Log = New LogRecord()
            ' The stream is opened read-write with shared access and stays owned by LocalSTFS.
            LocalSTFS = New STFSPackage(New DJsIO(New FileStream(FilePath, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite), False), Log)
            ' A failed parse closes the package before the exception is thrown.
            If Not LocalSTFS.ParseSuccess Then
                ClosePackage()
                Throw New Exception(ResourceStrings.GetString(7268))
            End If
            Dim window As New SlotSelect(LocalSTFS)
            window.ShowDialog(Me)
        End If
        Application.DoEvents()
        ' This message is shown whether or not a save was loaded.
        MessageBox.Show(Me, ResourceStrings.GetString(828))
    End Sub
End Class
