Imports System.IO
Imports Dark_Souls_Part_2

Public Class StartTests
    <Fact>
    Public Sub StartShowsTheItemList()
        Dim m = NewMain()
        Assert.Equal(5, m.ListView2.Items.Count)
        ' Items is zero-based, so this reads the fourth row's second column, after the row's own
        ' text.
        Assert.Equal("00C10000", m.ListView2.Items(3).SubItems(1).Text)
        Assert.Equal("Dagger", m.cbAshes.Text)
        m.Close()
    End Sub

    <Fact>
    Public Sub PickingASlotExtractsItAndListsItsEntries()
        Dim m = OpenSlot()
        ' The file at m.save must match MakeSlot's bytes exactly.
        Assert.Equal(MakeSlot(), File.ReadAllBytes(m.save))
        Assert.Equal("Hero", m.charactername)
        Assert.Contains("SLOT1", m.LootBox2.Text)
        Assert.Equal({"Dagger", "Small Shield", "12345678", ""}, m.ListView1.Items.Cast(Of ListViewItem).Select(Function(r) r.Text))
        ' Reads columns 1 through 4 of the first save-slot row, skipping column 0.
        Assert.Equal({"00A10000", "3", "200", "100"}, {1, 2, 3, 4}.Select(Function(c) m.lstSaveSlots.Items(0).SubItems(c).Text))
        Assert.Equal(4, m.lstItems.Items.Count)
        Assert.Equal("SLOT1", m.ComboBox1.Text)
        ' One array comparison reports all three label texts on mismatch.
        Assert.Equal({"3", "1", "4"}, {m.Label4.Text, m.Label6.Text, m.Label8.Text})
        m.Close()
    End Sub
End Class
