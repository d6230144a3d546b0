''' <summary>Asks for the FTP connection; Connect hands it to the main window.</summary>
Public Class Form_Search
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox() With {.UseSystemPasswordChar = True}
        Me.txtStorage = New System.Windows.Forms.TextBox()
        Me.txtProfile = New System.Windows.Forms.TextBox()
        Me.btnConnect = New System.Windows.Forms.Button() With {.Text = "Connect"}
        Me.btnCancel = New System.Windows.Forms.Button() With {.Text = "Cancel", .DialogResult = System.Windows.Forms.DialogResult.Cancel}
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel() With {.Dock = System.Windows.Forms.DockStyle.Fill, .FlowDirection = System.Windows.Forms.FlowDirection.TopDown}
        Me.SuspendLayout()
        For Each field As System.Windows.Forms.TextBox In {Me.txtAddress, Me.txtUser, Me.txtPassword, Me.txtStorage, Me.txtProfile}
            field.Width = 260
        Next
        Me.FlowLayoutPanel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtAddress, Me.txtUser, Me.txtPassword, Me.txtStorage, Me.txtProfile, Me.btnConnect, Me.btnCancel})
        Me.AcceptButton = Me.btnConnect
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(284, 230)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Text = "Open from FTP"
        AddHandler Me.btnConnect.Click, AddressOf Me.OnConnectClicked
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Copies every text box into Main's shared connection fields and sets FTPLoaded, which the FTP
    ''' open handler checks after this dialog returns. Setting DialogResult to OK then closes the
    ''' modal dialog.
    ''' </summary>
    Private Sub OnConnectClicked(ByVal sender As Object, ByVal e As EventArgs)
        Main.FTPadress = txtAddress.Text
        Main.Username = txtUser.Text
        Main.Password = txtPassword.Text
        Main.Storage = txtStorage.Text
        Main.Profile = txtProfile.Text
        Main.FTPLoaded = True
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Friend WithEvents txtAddress, txtUser, txtPassword, txtStorage, txtProfile As System.Windows.Forms.TextBox
    Friend WithEvents btnConnect, btnCancel As System.Windows.Forms.Button
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
End Class
