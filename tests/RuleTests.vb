Imports System.IO
Imports Dark_Souls_Part_2

Public Class RuleTests
    <Fact>
    Public Sub DrivePathsFindFilesAndFoldersIgnoringCase()
        Dim root = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Devices", "PathDrive")
        Directory.CreateDirectory(Path.Combine(root, "Content", "P1"))
        File.WriteAllText(Path.Combine(root, "Content", "P1", "SAVE"), "")
        Dim m = NewMain()
        m.SelectedDrive = CLKsFATXLib.Drive.GetDrives().Single(Function(d) d.Name = "PathDrive")
        Assert.Equal("SAVE", m.FileFromPath("content\p1\save").Name)
        Assert.Null(m.FileFromPath("Content\P1\MISSING"))
        Assert.ThrowsAny(Of Exception)(Function() m.FileFromPath("Content\Nope\SAVE"))
        Assert.ThrowsAny(Of Exception)(Function() m.FolderFromPath("Nope\P1"))
        Assert.ThrowsAny(Of Exception)(Function() m.FolderFromPath("Content\Nope"))
        Assert.Equal("Content", m.FolderFromPath("Content\").Name)
        Assert.Equal("P1", m.FolderFromPath("Content\P1").Name)
        m.Close()
    End Sub

    <Fact>
    Public Sub BackupIsMadeOnceThenReplacedOnlyOnYes()
        Dim m = NewMain()
        m.SaveName = Path.GetRandomFileName()
        m.FilePath = Path.GetTempFileName()
        Dim backup = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ArmoredCoreBackups", m.SaveName)
        File.WriteAllText(m.FilePath, "first")
        Assert.Equal(1, Answer(Sub() m.BackupSave()))
        File.WriteAllText(m.FilePath, "second")
        Answer(Sub() m.BackupSave())
        Assert.Equal("second", File.ReadAllText(backup))
        File.WriteAllText(m.FilePath, "third")
        Answer(Sub() m.BackupSave(), reply:=DialogResult.No)
        Assert.Equal("second", File.ReadAllText(backup))
        m.Close()
    End Sub

    <Fact>
    Public Sub FileNamesAndRandomIndexes()
        Dim m = NewMain()
        Assert.Equal("SAVE", m.GetNameBeforeDot("SAVE.DAT"))
        Assert.InRange(m.GetRandomIndex(3), 0, 2)
        Assert.Equal(0, m.GetRandomIndex(0))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() m.GetRandomIndex(-1))
        m.Close()
    End Sub
End Class
