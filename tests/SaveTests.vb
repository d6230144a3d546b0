Imports System.IO
Imports System.Security.Cryptography
Imports Dark_Souls_Part_2

Public Class SaveTests
    <Fact>
    Public Sub SaveWritesHeadersReplacesTheSlotRehashesAndSigns()
        Dim m = OpenSlot()
        Dim package = m.FilePath
        ' A header write that fails is shown, leaves the package as it was and unlocks the window.
        Dim slotFile = m.save
        Dim before = File.ReadAllBytes(package)
        m.save = slotFile & ".missing"
        Assert.Equal(1, Save(m))
        Assert.Equal(before, File.ReadAllBytes(package))
        m.save = slotFile
        Assert.Equal(1, Save(m))
        Assert.Equal(New Byte(16383) {}, File.ReadAllBytes(m.KeyVaultPath))
        m.Close()
        Dim data = File.ReadAllBytes(package)
        Dim slot = data.Skip(&HC000).Take(SlotLength).ToArray()
        Assert.Equal("Dagger", Text.Encoding.ASCII.GetString(slot, &H220, 6))
        Assert.Equal("[8114][8131]", Text.Encoding.ASCII.GetString(slot, &H22C, 12))
        Assert.Equal("[8148]", Text.Encoding.ASCII.GetString(slot, &H2E0, 6))
        Assert.Equal(MD5.Create().ComputeHash(slot, 0, SlotLength - 16), slot.Skip(SlotLength - 16))
        Dim signed = New HMACSHA1(New Byte(16383) {}).ComputeHash(data, &H22C, data.Length - &H22C)
        Assert.Equal(signed, data.Skip(4).Take(20))
    End Sub

    <Fact>
    Public Sub SaveSendsThePackageBackToTheDrive()
        Dim folder = Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Devices", "SaveDrive", "[1150]P[1177]"))
        File.WriteAllText(Path.Combine(folder.FullName, "SAVE1"), "old")
        Dim m = OpenSlot()
        m.SelectedDrive = CLKsFATXLib.Drive.GetDrives().Single(Function(d) d.Name = "SaveDrive")
        m.Profile = "P"
        m.SaveName = "SAVE1"
        m.driveon = True
        Assert.Equal(1, Save(m))
        Dim package = m.FilePath
        m.Close()
        Assert.Equal(File.ReadAllBytes(package), File.ReadAllBytes(Path.Combine(folder.FullName, "SAVE1")))
        Assert.Single(folder.GetFiles())
    End Sub

    <Fact>
    Public Sub CloseEmptiesTheSaveAndReleasesTheDrive()
        Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Devices", "CloseDrive"))
        Dim m = OpenSlot()
        m.CloseToolStripMenuItem.PerformClick()
        Assert.Null(m.FilePath)
        Assert.Equal(0, m.ListView1.Items.Count + m.lstItems.Items.Count + m.ComboBox1.Items.Count)
        Assert.False(m.Button10.Enabled)
        m.SelectedDrive = CLKsFATXLib.Drive.GetDrives()(0)
        m.ReloadDriveToolStripMenuItem.PerformClick()
        WaitFor(Function() m.SelectedDrive Is Nothing)
        m.Close()
    End Sub
End Class
