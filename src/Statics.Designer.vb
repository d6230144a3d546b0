<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Statics
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.txtCharacterName = New System.Windows.Forms.TextBox()
        Me.btnLoad = New System.Windows.Forms.Button()
        Me.btnMaxAll = New System.Windows.Forms.Button()
        Me.nHP = New System.Windows.Forms.NumericUpDown()
        Me.nSTA = New System.Windows.Forms.NumericUpDown()
        Me.nEquip_Load = New System.Windows.Forms.NumericUpDown()
        Me.nMind = New System.Windows.Forms.NumericUpDown()
        Me.nVitality = New System.Windows.Forms.NumericUpDown()
        Me.nCash = New System.Windows.Forms.NumericUpDown()
        Me.nDark_Scrolls = New System.Windows.Forms.NumericUpDown()
        Me.nCharisma = New System.Windows.Forms.NumericUpDown()
        Me.nIntelligence = New System.Windows.Forms.NumericUpDown()
        Me.nFaith = New System.Windows.Forms.NumericUpDown()
        Me.nAttunement = New System.Windows.Forms.NumericUpDown()
        Me.nGreen_Blossoms = New System.Windows.Forms.NumericUpDown()
        Me.nBlue_Blossoms = New System.Windows.Forms.NumericUpDown()
        Me.nSmoldering_Lumps = New System.Windows.Forms.NumericUpDown()
        Me.nSorcerer_Scrolls = New System.Windows.Forms.NumericUpDown()
        Me.nMiracle_Scrolls = New System.Windows.Forms.NumericUpDown()
        Me.nPyromancy_Scrolls = New System.Windows.Forms.NumericUpDown()
        Me.nLightning_Scrolls = New System.Windows.Forms.NumericUpDown()
        Me.nDragon_Scrolls = New System.Windows.Forms.NumericUpDown()
        Me.nOld_Hexagon_Scrolls = New System.Windows.Forms.NumericUpDown()
        Me.SuspendLayout()
        Me.nHP.Maximum = New Decimal(255)
        Me.nSTA.Maximum = New Decimal(255)
        Me.nEquip_Load.Maximum = New Decimal(255)
        Me.nMind.Maximum = New Decimal(255)
        Me.nVitality.Maximum = New Decimal(255)
        Me.nCash.Maximum = New Decimal(999999999)
        Me.nDark_Scrolls.Maximum = New Decimal(792)
        Me.nCharisma.Maximum = New Decimal(999999)
        Me.nIntelligence.Maximum = New Decimal(999999)
        Me.nFaith.Maximum = New Decimal(999999)
        Me.nAttunement.Maximum = New Decimal(999999)
        Me.nGreen_Blossoms.Maximum = New Decimal(999)
        Me.nBlue_Blossoms.Maximum = New Decimal(999)
        Me.nSmoldering_Lumps.Maximum = New Decimal(999)
        Me.nSorcerer_Scrolls.Maximum = New Decimal(999)
        Me.nMiracle_Scrolls.Maximum = New Decimal(999)
        Me.nPyromancy_Scrolls.Maximum = New Decimal(999)
        Me.nLightning_Scrolls.Maximum = New Decimal(999)
        Me.nDragon_Scrolls.Maximum = New Decimal(999)
        Me.nOld_Hexagon_Scrolls.Maximum = New Decimal(999)
        Me.txtCharacterName.Size = New System.Drawing.Size(200, 20)
        Me.btnLoad.Text = "Load"
        Me.btnMaxAll.Text = "Max all"
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtCharacterName, Me.btnLoad, Me.btnMaxAll, Me.nHP, Me.nSTA, Me.nEquip_Load, Me.nMind, Me.nVitality, Me.nCash, Me.nDark_Scrolls, Me.nCharisma, Me.nIntelligence, Me.nFaith, Me.nAttunement, Me.nGreen_Blossoms, Me.nBlue_Blossoms, Me.nSmoldering_Lumps, Me.nSorcerer_Scrolls, Me.nMiracle_Scrolls, Me.nPyromancy_Scrolls, Me.nLightning_Scrolls, Me.nDragon_Scrolls, Me.nOld_Hexagon_Scrolls})
        '
        'Statics
        '
        Me.ClientSize = New System.Drawing.Size(400, 260)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Text = "Stats"
        AddHandler Me.btnLoad.Click, AddressOf Me.OnLoadClicked
        AddHandler Me.btnMaxAll.Click, AddressOf Me.OnMaxAllClicked
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents txtCharacterName As System.Windows.Forms.TextBox
    Friend WithEvents btnLoad, btnMaxAll As System.Windows.Forms.Button
    Friend WithEvents nHP, nSTA, nEquip_Load, nMind, nVitality, nCash, nDark_Scrolls, nCharisma, nIntelligence, nFaith, nAttunement, nGreen_Blossoms, nBlue_Blossoms, nSmoldering_Lumps, nSorcerer_Scrolls, nMiracle_Scrolls, nPyromancy_Scrolls, nLightning_Scrolls, nDragon_Scrolls, nOld_Hexagon_Scrolls As System.Windows.Forms.NumericUpDown
End Class
