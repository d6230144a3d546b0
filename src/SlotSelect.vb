Imports X360.STFS

''' <summary>Lists the slots of a package (the files in its root's sub-folders); OK loads the chosen one.</summary>
Public Class SlotSelect
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal package As STFSPackage)
        InitializeComponent()
        ' With no package the list stays empty, so OK can never proceed.
        If package Is Nothing Then Exit Sub
        For Each entry As FileEntry In package.GetFileListing(package.RootDirectory.GetSubFolders())
            lstSlots.Items.Add(entry.Name)
        Next
    End Sub

    Private Sub InitializeComponent()
        Me.lstSlots = New System.Windows.Forms.ListBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.lstSlots.Location = New System.Drawing.Point(12, 12)
        Me.lstSlots.Size = New System.Drawing.Size(260, 160)
        Me.btnOK.Location = New System.Drawing.Point(116, 180)
        Me.btnOK.Text = "OK"
        Me.btnCancel.Location = New System.Drawing.Point(197, 180)
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(284, 215)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstSlots, Me.btnOK, Me.btnCancel})
        Me.Text = "Select slot"
        AddHandler Me.btnOK.Click, AddressOf Me.OnOKClicked
        Me.ResumeLayout(False)
    End Sub

    Private Sub OnOKClicked(ByVal sender As Object, ByVal e As EventArgs)
        If lstSlots.SelectedItem Is Nothing Then Exit Sub
        ' Owner is the Main window that OpenPackage passes to ShowDialog. The slot must be stored
        ' before Parse, which looks the entry up by that name. Parse runs before this dialog
        ' closes, because setting DialogResult closes it only after the handler returns.
        Dim editor As Main = DirectCast(Owner, Main)
        editor.slot = CStr(lstSlots.SelectedItem)
        DialogResult = System.Windows.Forms.DialogResult.OK
        editor.Parse()
    End Sub

    Friend WithEvents lstSlots As System.Windows.Forms.ListBox
    Friend WithEvents btnOK, btnCancel As System.Windows.Forms.Button
End Class
