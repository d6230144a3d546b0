<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Main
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
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("File")
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Open...")
        Me.OpenFtpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Open from FTP...")
        Me.OpenDriveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Open from drive...")
        Me.SelectSlotToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Select slot...")
        Me.SaveFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Save")
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Close")
        Me.ReloadDriveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Reload drive")
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Exit")
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Tools")
        Me.StatsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Stats...")
        Me.WriteItemsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Write items")
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Help")
        Me.HelpTopicsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Help")
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("About...")
        Me.AboutToolToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("About this tool")
        Me.WebsiteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Website")
        Me.ForumToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Forum")
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.LootBox2 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.AppTabs = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage("Items")
        Me.TabPage2 = New System.Windows.Forms.TabPage("Slots")
        Me.TabPage3 = New System.Windows.Forms.TabPage("View")
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.FlowLayoutPanel3 = New System.Windows.Forms.FlowLayoutPanel()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ListView2 = New System.Windows.Forms.ListView()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lstSaveSlots = New System.Windows.Forms.ListView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnReload = New System.Windows.Forms.ToolStripMenuItem("Clear rows")
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Reset rows from item list")
        Me.UnloadSaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Unselect")
        Me.BitUnlockerToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem("Unlock")
        Me.cmbSlot = New System.Windows.Forms.ComboBox()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.txtInfo = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.lblGetChrName = New System.Windows.Forms.Label()
        Me.lblGetChrLvl = New System.Windows.Forms.Label()
        Me.lblGetChrT = New System.Windows.Forms.Label()
        Me.txtCopySource = New System.Windows.Forms.TextBox()
        Me.txtCopyTarget = New System.Windows.Forms.TextBox()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.lstItems = New System.Windows.Forms.ListBox()
        Me.cbAshes = New System.Windows.Forms.ComboBox()
        Me.cbArmor = New System.Windows.Forms.CheckBox()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.ItemListBox = New System.Windows.Forms.ListBox()
        Me.ValueBox1 = New System.Windows.Forms.TextBox()
        Me.ValueBox2 = New System.Windows.Forms.TextBox()
        Me.ValueBox3 = New System.Windows.Forms.TextBox()
        Me.ValueBox4 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.OpenFtpToolStripMenuItem, Me.OpenDriveToolStripMenuItem, Me.SelectSlotToolStripMenuItem, Me.SaveFileToolStripMenuItem, Me.CloseToolStripMenuItem, Me.ReloadDriveToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatsToolStripMenuItem, Me.WriteItemsToolStripMenuItem})
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpTopicsToolStripMenuItem, Me.AboutToolStripMenuItem, Me.AboutToolToolStripMenuItem, Me.WebsiteToolStripMenuItem, Me.ForumToolStripMenuItem})
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.HelpToolStripMenuItem})
        '
        'StatusLabel, LootBox2, LinkLabel1
        '
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LootBox2.Location = New System.Drawing.Point(12, 30)
        Me.LootBox2.Size = New System.Drawing.Size(500, 20)
        Me.LinkLabel1.Location = New System.Drawing.Point(620, 30)
        Me.LinkLabel1.Text = "Website"
        '
        'AppTabs
        '
        Me.AppTabs.Location = New System.Drawing.Point(12, 55)
        Me.AppTabs.Size = New System.Drawing.Size(736, 440)
        Me.AppTabs.TabPages.AddRange(New System.Windows.Forms.TabPage() {Me.TabPage1, Me.TabPage2, Me.TabPage3})
        Me.TabPage1.Controls.Add(Me.FlowLayoutPanel1)
        Me.TabPage2.Controls.Add(Me.FlowLayoutPanel2)
        Me.TabPage3.Controls.Add(Me.FlowLayoutPanel3)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'TabPage1
        '
        For Each list As System.Windows.Forms.ListView In {Me.ListView1, Me.ListView2, Me.lstSaveSlots}
            list.View = System.Windows.Forms.View.Details
            list.FullRowSelect = True
            list.HideSelection = False
            list.Size = New System.Drawing.Size(460, 300)
        Next
        Me.ListView1.Columns.Add("Name", 150)
        Me.ListView1.Columns.Add("ID", 80)
        Me.ListView1.Columns.Add("Amount", 70)
        Me.ListView1.Columns.Add("Offset", 60)
        Me.ListView1.Columns.Add("Durability", 70)
        Me.ListView2.Size = New System.Drawing.Size(240, 300)
        Me.ListView2.Columns.Add("Name", 140)
        Me.ListView2.Columns.Add("ID", 80)
        Me.TextBox1.Size = New System.Drawing.Size(200, 20)
        Me.Button10.Text = "Set item"
        Me.Button12.Text = "Amount for all"
        Me.Button15.Text = "Durability for all"
        Me.Button16.Text = "Reset from list"
        Me.ButtonSave.Text = "Save"
        For Each button As System.Windows.Forms.Button In {Me.Button10, Me.Button12, Me.Button15, Me.Button16, Me.ButtonSave, Me.btnSave, Me.btnCopy, Me.btnStart}
            button.AutoSize = True
        Next
        Me.FlowLayoutPanel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.ListView1, Me.ListView2, Me.ComboBox1, Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.Button10, Me.Button12, Me.Button15, Me.Button16, Me.ButtonSave, Me.Label4, Me.Label6, Me.Label8})
        '
        'TabPage2
        '
        Me.lstSaveSlots.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lstSaveSlots.Columns.Add("Name", 150)
        Me.lstSaveSlots.Columns.Add("ID", 80)
        Me.lstSaveSlots.Columns.Add("Amount", 70)
        Me.lstSaveSlots.Columns.Add("Offset", 60)
        Me.lstSaveSlots.Columns.Add("Durability", 70)
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnReload, Me.SaveToolStripMenuItem, Me.UnloadSaveToolStripMenuItem, Me.BitUnlockerToolStripMenuItem1})
        Me.btnSave.Text = "Save"
        Me.btnCopy.Text = "Copy"
        Me.FlowLayoutPanel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstSaveSlots, Me.cmbSlot, Me.txtValue, Me.txtInfo, Me.btnSave, Me.lblGetChrName, Me.lblGetChrLvl, Me.lblGetChrT, Me.txtCopySource, Me.txtCopyTarget, Me.btnCopy})
        '
        'TabPage3
        '
        Me.lstItems.Size = New System.Drawing.Size(460, 300)
        Me.cbAshes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbArmor.Text = "Skip list check"
        Me.btnStart.Text = "Start"
        Me.FlowLayoutPanel3.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstItems, Me.cbAshes, Me.cbArmor, Me.btnStart, Me.ItemListBox, Me.ValueBox1, Me.ValueBox2, Me.ValueBox3, Me.ValueBox4})
        '
        'Main
        '
        Me.AllowDrop = True
        Me.ClientSize = New System.Drawing.Size(760, 520)
        Me.Controls.Add(Me.AppTabs)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.LootBox2)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Text = "Save Editor"
        AddHandler Me.Load, AddressOf Me.OnMainLoad
        AddHandler Me.DragEnter, AddressOf Me.OnFileDragEnter
        AddHandler Me.DragDrop, AddressOf Me.OnFileDrop
        AddHandler Me.FormClosed, AddressOf Me.OnMainClosed
        AddHandler Me.OpenToolStripMenuItem.Click, AddressOf Me.OnOpenClick
        AddHandler Me.OpenFtpToolStripMenuItem.Click, AddressOf Me.OnOpenFromFtpClick
        AddHandler Me.OpenDriveToolStripMenuItem.Click, AddressOf Me.OpenSaveFile
        AddHandler Me.SelectSlotToolStripMenuItem.Click, AddressOf Me.OnSlotSelectClicked
        AddHandler Me.SaveFileToolStripMenuItem.Click, AddressOf Me.OnSaveClicked
        AddHandler Me.CloseToolStripMenuItem.Click, AddressOf Me.OnCloseDriveClicked
        AddHandler Me.ReloadDriveToolStripMenuItem.Click, AddressOf Me.OnReloadDriveClicked
        AddHandler Me.ExitToolStripMenuItem.Click, AddressOf Me.OnConfirmClose
        AddHandler Me.StatsToolStripMenuItem.Click, AddressOf Me.OnStatsClick
        AddHandler Me.WriteItemsToolStripMenuItem.Click, AddressOf Me.OnWriteItemsClicked
        AddHandler Me.HelpTopicsToolStripMenuItem.Click, AddressOf Me.OnHelpClick
        AddHandler Me.AboutToolStripMenuItem.Click, AddressOf Me.OnAboutClick
        AddHandler Me.AboutToolToolStripMenuItem.Click, AddressOf Me.OnAboutClicked
        AddHandler Me.WebsiteToolStripMenuItem.Click, AddressOf Me.OnOpenLinkClicked
        AddHandler Me.ForumToolStripMenuItem.Click, AddressOf Me.OnOpenForumClicked
        AddHandler Me.LinkLabel1.LinkClicked, AddressOf Me.OnLinkClicked
        AddHandler Me.Button10.Click, AddressOf Me.ApplyToSelectedRow
        AddHandler Me.Button12.Click, AddressOf Me.SetAmountOfAllRows
        AddHandler Me.Button15.Click, AddressOf Me.SetDurabilityOfAllRows
        AddHandler Me.Button16.Click, AddressOf Me.FillRowsFromItemList
        AddHandler Me.ButtonSave.Click, AddressOf Me.OnSaveClicked
        AddHandler Me.lstSaveSlots.SelectedIndexChanged, AddressOf Me.OnSelectionChanged
        AddHandler Me.ContextMenuStrip1.Opening, AddressOf Me.OnMenuOpening
        AddHandler Me.btnReload.Click, AddressOf Me.OnClearSelectedRowsClick
        AddHandler Me.SaveToolStripMenuItem.Click, AddressOf Me.OnImportAllClick
        AddHandler Me.UnloadSaveToolStripMenuItem.Click, AddressOf Me.OnClearSelectionClick
        AddHandler Me.btnSave.Click, AddressOf Me.OnSaveClicked
        AddHandler Me.btnCopy.Click, AddressOf Me.OnCopyClick
        AddHandler Me.btnStart.Click, AddressOf Me.OnStartClicked
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem, OpenToolStripMenuItem, OpenFtpToolStripMenuItem, OpenDriveToolStripMenuItem, SelectSlotToolStripMenuItem, SaveFileToolStripMenuItem, CloseToolStripMenuItem, ReloadDriveToolStripMenuItem, ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem, StatsToolStripMenuItem, WriteItemsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem, HelpTopicsToolStripMenuItem, AboutToolStripMenuItem, AboutToolToolStripMenuItem, WebsiteToolStripMenuItem, ForumToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusLabel, LootBox2, Label4, Label6, Label8, lblGetChrName, lblGetChrLvl, lblGetChrT As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents AppTabs As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1, TabPage2, TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents FlowLayoutPanel1, FlowLayoutPanel2, FlowLayoutPanel3 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ListView1, ListView2, lstSaveSlots As System.Windows.Forms.ListView
    Friend WithEvents ComboBox1, cmbSlot, cbAshes As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox1, TextBox2, TextBox3, txtValue, txtInfo, txtCopySource, txtCopyTarget, ValueBox1, ValueBox2, ValueBox3, ValueBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Button10, Button12, Button15, Button16, ButtonSave, btnSave, btnCopy, btnStart As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnReload, SaveToolStripMenuItem, UnloadSaveToolStripMenuItem, BitUnlockerToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lstItems, ItemListBox As System.Windows.Forms.ListBox
    Friend WithEvents cbArmor As System.Windows.Forms.CheckBox
End Class
