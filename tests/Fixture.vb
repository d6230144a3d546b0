Imports System.IO
Imports Dark_Souls_Part_2

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Test data in the stand-ins' layouts, and a way to answer the program's dialogs.</summary>
Module Fixture
    Public Const SlotLength As Integer = &H200 + 4 * &H40 + 16

    ''' <summary>A slot file: the name "Hero" at 236, a few stats, four item records from &H200
    ''' (Dagger, Small Shield, an unknown ID, an empty one) and a 16-byte checksum.</summary>
    Function MakeSlot() As Byte()
        Dim data(SlotLength - 1) As Byte
        Text.Encoding.ASCII.GetBytes("Hero").CopyTo(data, 236)
        data(&H10E) = 40
        data(&H58) = 3
        data(&H5C) = 4
        BitConverter.GetBytes(CShort(1000)).CopyTo(data, &HD6)
        BitConverter.GetBytes(5000UI).CopyTo(data, &HD8)
        Dim items = {"00A10000", "00B10000", "12345678", "00000000"}
        For i = 0 To 3
            For b = 0 To 3
                data(&H200 + i * &H40 + b) = Convert.ToByte(items(i).Substring(b * 2, 2), 16)
            Next
            BitConverter.GetBytes(CUInt(i + 3)).CopyTo(data, &H200 + i * &H40 + 4)
            BitConverter.GetBytes(CUInt(100 - i)).CopyTo(data, &H200 + i * &H40 + 20)
        Next
        Return data
    End Function

    ''' <summary>A package in the X360 stand-in's layout: folder "Saves" with SLOT0 and SLOT1.</summary>
    Function MakePackage() As String
        Dim path = IO.Path.GetTempFileName()
        Dim data(&HCFFF) As Byte
        Dim records = {("Saves", 1, -1, 0), ("SLOT0", 0, 0, &HB000), ("SLOT1", 0, 0, &HC000)}
        For i = 0 To 2
            Dim r = &HA000 + i * &H40
            Text.Encoding.ASCII.GetBytes(records(i).Item1).CopyTo(data, r)
            data(r + &H28) = CByte(records(i).Item2)
            data(r + &H2A) = CByte(records(i).Item3 >> 8 And &HFF)
            data(r + &H2B) = CByte(records(i).Item3 And &HFF)
            If i = 0 Then Continue For
            data(r + &H2E) = CByte(records(i).Item4 >> 8)
            data(r + &H33) = CByte(SlotLength And &HFF)
            data(r + &H32) = CByte(SlotLength >> 8)
            MakeSlot().CopyTo(data, records(i).Item4)
        Next
        File.WriteAllBytes(path, data)
        Return path
    End Function

    Function NewMain() As Main
        Global.Dark_Souls_Part_2.My.MyProject.Forms.Main = Nothing
        Dim m = Global.Dark_Souls_Part_2.My.MyProject.Forms.Main
        m.Show()
        Application.DoEvents()
        Return m
    End Function

    ''' <summary>A main window with SLOT1 of a new package picked through File > Select slot.</summary>
    Function OpenSlot() As Main
        Dim m = NewMain()
        m.FilePath = MakePackage()
        m.LocalSTFS = New X360.STFS.STFSPackage(m.FilePath, Nothing)
        Answer(Sub() m.SelectSlotToolStripMenuItem.PerformClick(),
               Sub(f)
                   Dim s = DirectCast(f, SlotSelect)
                   s.lstSlots.SelectedIndex = 1
                   s.btnOK.PerformClick()
               End Sub)
        Return m
    End Function

    ''' <summary>Runs action while each modal window that opens, on any thread, is handed to
    ''' handler on its own thread; message boxes are answered with reply. Returns how many.</summary>
    Function Answer(ByVal action As Action, Optional ByVal handler As Action(Of Form) = Nothing, Optional ByVal reply As DialogResult = DialogResult.Yes) As Integer
        Dim seen As New HashSet(Of Form)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   If f.Modal AndAlso seen.Add(f) Then
                                       f.BeginInvoke(Sub() If handler Is Nothing OrElse f.GetType().Name = "MessageBoxForm" Then f.DialogResult = reply Else handler(f))
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Dispose()
        End Try
        Return seen.Count
    End Function

    ''' <summary>Saves through the Save button and waits for the worker; returns the messages shown.</summary>
    Function Save(ByVal m As Main) As Integer
        Return Answer(Sub()
                          m.ButtonSave.PerformClick()
                          WaitFor(Function() m.Button10.Enabled AndAlso Not m.SlaveThread.IsAlive)
                      End Sub)
    End Function

    ''' <summary>Pumps messages until done() holds, for at most ten seconds.</summary>
    Sub WaitFor(ByVal done As Func(Of Boolean))
        Dim until = Now.AddSeconds(10)
        While Not done() AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.True(done())
    End Sub
End Module
