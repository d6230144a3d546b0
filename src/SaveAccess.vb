Imports CLKsFATXLib

''' <summary>The drive window: lists the attached drives, a drive's profiles (its root folders) and
''' a profile's save files; OK hands the choice to the main window.</summary>
Public Class SaveAccess
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.SlotList = New System.Windows.Forms.ListBox() With {.DisplayMember = "Name", .Size = New System.Drawing.Size(260, 100)}
        Me.SlotCombo = New System.Windows.Forms.ComboBox() With {.Width = 260}
        Me.SaveCombo = New System.Windows.Forms.ComboBox() With {.Width = 260}
        Me.btnOK = New System.Windows.Forms.Button() With {.Text = "OK"}
        Me.btnCancel = New System.Windows.Forms.Button() With {.Text = "Cancel", .DialogResult = System.Windows.Forms.DialogResult.Cancel}
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel() With {.Dock = System.Windows.Forms.DockStyle.Fill}
        Me.SuspendLayout()
        Me.FlowLayoutPanel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.SlotList, Me.SlotCombo, Me.SaveCombo, Me.btnOK, Me.btnCancel})
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(284, 200)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Text = "Open from drive"
        AddHandler Me.VisibleChanged, AddressOf Me.OnShowDrives
        AddHandler Me.SlotList.SelectedIndexChanged, AddressOf Me.OnDriveSelected
        AddHandler Me.SlotCombo.SelectedIndexChanged, AddressOf Me.OnProfileSelected
        AddHandler Me.btnOK.Click, AddressOf Me.OnOKClicked
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Runs on every change of visibility, and the early exit makes hiding the window leave the
    ''' lists alone. Each showing clears and refills the drive list, so the list matches the drives
    ''' found at that moment.
    ''' </summary>
    Private Sub OnShowDrives(ByVal sender As Object, ByVal e As EventArgs)
        If Not Visible Then Exit Sub
        SlotList.Items.Clear()
        SlotList.Items.AddRange(Drive.GetDrives())
    End Sub

    ''' <summary>
    ''' Both combos are cleared first, so profiles and saves of a previously chosen drive never stay
    ''' listed. A cleared drive selection leaves them empty.
    ''' </summary>
    Private Sub OnDriveSelected(ByVal sender As Object, ByVal e As EventArgs)
        SlotCombo.Items.Clear()
        SaveCombo.Items.Clear()
        If SlotList.SelectedItem Is Nothing Then Exit Sub
        For Each profile As Folder In DirectCast(SlotList.SelectedItem, Drive).Folders
            SlotCombo.Items.Add(profile.Name)
        Next
    End Sub

    Private Sub OnProfileSelected(ByVal sender As Object, ByVal e As EventArgs)
        SaveCombo.Items.Clear()
        ' SlotCombo holds only names, so the profile folder is looked up again by name among the
        ' selected drive's folders.
        Dim profile As Folder = Array.Find(DirectCast(SlotList.SelectedItem, Drive).Folders, Function(f) f.Name = SlotCombo.Text)
        For Each save As File In profile.Files
            SaveCombo.Items.Add(save.Name)
        Next
    End Sub

    ''' <summary>
    ''' OK does nothing until a drive and a save name are both chosen. Main is the form's default
    ''' instance, so the choice reaches the main window. Setting driveon sends the finished save to
    ''' the drive branch of the save worker unless FTP is loaded.
    ''' </summary>
    Private Sub OnOKClicked(ByVal sender As Object, ByVal e As EventArgs)
        If SlotList.SelectedItem Is Nothing OrElse SaveCombo.Text = "" Then Exit Sub
        Main.SelectedDrive = DirectCast(SlotList.SelectedItem, Drive)
        Main.Profile = SlotCombo.Text
        Main.SaveName = SaveCombo.Text
        Main.driveon = True
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Friend WithEvents SlotList As System.Windows.Forms.ListBox
    Friend WithEvents SlotCombo, SaveCombo As System.Windows.Forms.ComboBox
    Friend WithEvents btnOK, btnCancel As System.Windows.Forms.Button
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
End Class
