' Loads a character from the save file at Main.save into this form's controls and can fill them
' with preset large values. LoadSaveFile reads the character name as a big-endian, zero-terminated
' ASCII string at offset 0xEC. It then reopens the file little-endian and reads each numeric field
' from its own fixed offset. Most counters pass through SetClampedValue so that out-of-range data
' is pulled into the control's range. If both the name and the dark scroll count come back empty,
' the form warns and closes itself.
Imports System.IO
Imports class1
Imports Holders

Partial Public NotInheritable Class Statics
    Inherits Form

    ''' <summary>
    ''' Every value assigned here must lie within the matching control's Minimum and Maximum,
    ''' because NumericUpDown raises an exception for out-of-range values.
    ''' </summary>
    Private Sub OnMaxAllClicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        nCash.Value = 999999999
        nDark_Scrolls.Value = 792
        nCharisma.Value = 999999
        nIntelligence.Value = 999999
        nFaith.Value = 999999
        nAttunement.Value = 999999
        nGreen_Blossoms.Value = 999
        nBlue_Blossoms.Value = 999
        nSmoldering_Lumps.Value = 999
        nSorcerer_Scrolls.Value = 999
        nMiracle_Scrolls.Value = 999
        nPyromancy_Scrolls.Value = 999
        nLightning_Scrolls.Value = 999
        nDragon_Scrolls.Value = 999
        nOld_Hexagon_Scrolls.Value = 999
    End Sub

    Private Sub OnLoadClicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LoadSaveFile()
    End Sub

    ''' <summary>
    ''' Pins value into the control's range, for example 1200 against Maximum 999 gives 999, and -5
    ''' against Minimum 0 gives 0.
    ''' </summary>
    Private Sub SetClampedValue(ByVal control As NumericUpDown, ByVal value As Integer)
        control.Value = CDec(IIf(value > control.Maximum, control.Maximum, CDec(IIf(value < control.Minimum, control.Minimum, value))))
    End Sub

    Private Sub LoadSaveFile()
        Try
            Dim nameLength As Integer
            Dim io As EndianIO = New EndianIO(Main.save, EndianType.BigEndian)
            io.Open()
            ' Counts bytes up to the first zero to get the name length, then rewinds to 0xEC,
            ' because the scan has already consumed the name.
            io.In.BaseStream.Position = &HEC
            nameLength = 0
            While (io.In.ReadByte() <> 0)
                nameLength += 1
            End While
            io.In.BaseStream.Position = &HEC
            txtCharacterName.Text = io.In.ReadAsciiString(nameLength)
            io.Close()
            Dim r As New PackageIO.Reader(Main.save, PackageIO.Endian.Little, 0, FileAccess.Read, FileShare.ReadWrite)
            r.Position = &H10E
            ' These byte fields (0 to 255) are assigned without clamping, so a byte above a
            ' control's Maximum ends the load through the Catch block.
            nHP.Value = r.ReadByte
            r.Position = &H112
            nSTA.Value = r.ReadByte
            r.Position = &H114
            nEquip_Load.Value = r.ReadByte
            r.Position = &H113
            nMind.Value = r.ReadByte
            r.Position = &H157
            nVitality.Value = r.ReadByte
            r.Position = &HD8
            SetClampedValue(nCash, CInt(r.ReadUInt32))
            r.Position = &HD6
            ' A negative Int16 is raised to the control's Minimum by the clamp.
            SetClampedValue(nDark_Scrolls, r.ReadInt16)
            r.Position = &H58
            SetClampedValue(nCharisma, CInt(r.ReadUInt32))
            r.Position = &H5C
            SetClampedValue(nIntelligence, CInt(r.ReadUInt32))
            r.Position = &H74
            SetClampedValue(nFaith, CInt(r.ReadUInt32))
            r.Position = &H78
            SetClampedValue(nAttunement, CInt(r.ReadUInt32))
            r.Position = &H84
            SetClampedValue(nGreen_Blossoms, CInt(r.ReadUInt32))
            r.Position = &H8C
            SetClampedValue(nBlue_Blossoms, CInt(r.ReadUInt32))
            r.Position = &H94
            SetClampedValue(nSmoldering_Lumps, CInt(r.ReadUInt32))
            r.Position = &H9C
            SetClampedValue(nSorcerer_Scrolls, CInt(r.ReadUInt32))
            r.Position = &HA4
            SetClampedValue(nMiracle_Scrolls, CInt(r.ReadUInt32))
            r.Position = &HCC
            SetClampedValue(nPyromancy_Scrolls, CInt(r.ReadUInt32))
            r.Position = &HAC
            SetClampedValue(nLightning_Scrolls, CInt(r.ReadUInt32))
            r.Position = &HB4
            SetClampedValue(nDragon_Scrolls, CInt(r.ReadUInt32))
            r.Position = &HC8
            SetClampedValue(nOld_Hexagon_Scrolls, CInt(r.ReadUInt32))
            r.Close(True, False)
            ' A zero scroll count together with an empty name is taken to mean no usable character
            ' data.
            If (nDark_Scrolls.Value = 0) And (txtCharacterName.Text = "") Then
                MessageBox.Show(ResourceStrings.GetString(12992), ResourceStrings.GetString(4755), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.Close()
            End If
        Catch ex As Exception
            ' Any failure only shows its message, and controls filled before the failure keep
            ' their new values.
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
