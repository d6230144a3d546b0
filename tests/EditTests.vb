Imports System.IO
Imports Dark_Souls_Part_2

Public Class EditTests
    Private Shared Function Column(ByVal list As ListView, ByVal c As Integer) As String()
        Return list.Items.Cast(Of ListViewItem).Select(Function(r) r.SubItems(c).Text).ToArray()
    End Function

    <Fact>
    Public Sub SetItemEditsTheSelectedRowOfTheActiveSlotOnly()
        Dim m = OpenSlot()
        m.ListView1.Items(3).Selected = True
        m.TextBox1.Text = "Torch"
        m.TextBox2.Text = "7"
        m.TextBox3.Text = "50"
        m.ComboBox1.SelectedIndex = 0
        Assert.Equal(1, Answer(Sub() m.Button10.PerformClick()))
        Assert.Equal("", m.ListView1.Items(3).Text)
        m.ComboBox1.SelectedIndex = 1
        m.Button10.PerformClick()
        Assert.Equal({"Torch", "00C10000", "7", "2C0", "50"}, m.ListView1.Items(3).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
        Assert.Equal({"4", "0"}, {m.Label4.Text, m.Label6.Text})
        m.Close()
    End Sub

    <Fact>
    Public Sub ValuesForAllRowsAreWrittenAtEachOffset()
        Dim m = OpenSlot()
        m.TextBox2.Text = "9"
        m.Button12.PerformClick()
        m.TextBox3.Text = "1"
        m.Button15.PerformClick()
        Assert.Equal({"9", "9", "9", "9"}, Column(m.ListView1, 2))
        Assert.Equal(1, Answer(Sub() m.WriteItemsToolStripMenuItem.PerformClick()))
        Dim data = File.ReadAllBytes(m.save)
        For i = 0 To 2
            Dim offset = &H200 + i * &H40
            Assert.Equal(MakeSlot().Skip(offset).Take(4), data.Skip(offset).Take(4))
            Assert.Equal(9UI, BitConverter.ToUInt32(data, offset + 4))
            Assert.Equal(1UI, BitConverter.ToUInt32(data, offset + 20))
        Next
        ' Rows past the used count only get their ID zeroed.
        Assert.Equal(6UI, BitConverter.ToUInt32(data, &H2C4))
        ' A write that fails is shown.
        File.Delete(m.save)
        Assert.Equal(1, Answer(Sub() m.WriteItemsToolStripMenuItem.PerformClick()))
        m.Close()
    End Sub

    <Fact>
    Public Sub ResetFromListTakesTheItemsInOrder()
        Dim m = OpenSlot()
        m.TextBox2.Text = "2"
        Assert.Equal(1, Answer(Sub() m.Button16.PerformClick()))
        Assert.Equal({"Dagger", "Longsword", "Small Shield", "Torch"}, Column(m.ListView1, 0))
        Assert.Equal({"00A10000", "00A20000", "00B10000", "00C10000"}, Column(m.ListView1, 1))
        Assert.Equal({"2", "2", "2", "2"}, Column(m.ListView1, 2))
        m.Close()
    End Sub

    <Fact>
    Public Sub SelectingASlotRowClearsItButItsOffset()
        Dim m = OpenSlot()
        m.AppTabs.SelectedIndex = 1
        m.lstSaveSlots.Items(0).Selected = True
        Application.DoEvents()
        Assert.Equal({"", "", "", "200", ""}, m.lstSaveSlots.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
        Assert.Equal({"2", "1", "2"}, {m.lblGetChrName.Text, m.lblGetChrLvl.Text, m.lblGetChrT.Text})
        m.Close()
    End Sub

    <Fact>
    Public Sub StartRefreshesTheViewUntilStop()
        Dim m = OpenSlot()
        m.AppTabs.SelectedIndex = 2
        m.lstItems.Items.Clear()
        m.btnStart.PerformClick()
        Assert.Equal("Stop", m.btnStart.Text)
        WaitFor(Function() m.lstItems.Items.Count = 4)
        m.btnStart.PerformClick()
        WaitFor(Function() m.btnStart.Text = "Start")
        m.Close()
    End Sub

    <Fact>
    Public Sub StatsAreReadFromTheSlotClampedAndMaxed()
        Dim m = OpenSlot()
        Dim read As Decimal() = Nothing
        Answer(Sub() m.StatsToolStripMenuItem.PerformClick(),
               Sub(f)
                   Dim s = DirectCast(f, Statics)
                   s.btnLoad.PerformClick()
                   read = {s.nHP.Value, s.nDark_Scrolls.Value, s.nCash.Value, s.nCharisma.Value, s.nIntelligence.Value}
                   Assert.Equal("Hero", s.txtCharacterName.Text)
                   s.btnMaxAll.PerformClick()
                   Assert.Equal(999999999D, s.nCash.Value)
                   s.Close()
               End Sub)
        Assert.Equal({40D, 792D, 5000D, 3D, 4D}, read)
        m.Close()
    End Sub
End Class
