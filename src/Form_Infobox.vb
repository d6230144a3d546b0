''' <summary>Shows the program's name and version.</summary>
Public Class Form_Infobox
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
        ' The label shows the product name, a space, then the full assembly version string.
        lblInfo.Text = My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString()
    End Sub

    Private Sub InitializeComponent()
        Me.lblInfo = New System.Windows.Forms.Label() With {.Location = New System.Drawing.Point(12, 12), .Size = New System.Drawing.Size(260, 40)}
        Me.btnOK = New System.Windows.Forms.Button() With {.Location = New System.Drawing.Point(197, 60), .Text = "OK", .DialogResult = System.Windows.Forms.DialogResult.OK}
        Me.AcceptButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(284, 95)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblInfo, Me.btnOK})
        Me.Text = "About"
    End Sub

    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
