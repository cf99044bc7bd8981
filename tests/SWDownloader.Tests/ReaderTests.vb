''' <summary>
''' Reads the test data files into DSP_Memory through ReadMemory, writes them back with the
''' program's writers and compares block lists and words. It also checks that a bad record checksum
''' fails both Motorola readers, and that the flash CRC depends on each word in its range.
''' </summary>
Public Class ReaderTests

    <Fact>
    Public Sub MotorolaFileWrittenAndReadBackKeepsWordsAndBlocks()
        NewFolder()
        Dim original As DSP_Memory = ReadMemory("prog.mhx")
        Assert.Equal({&H3D8000UI, &H3E0000UI}, original.Start_Addresses)
        Assert.Equal({&H3D8027UI, &H3E012BUI}, original.End_Addresses)
        Assert.Equal(&H3C3DUS, original.Buffer(&H3D8000UI))

        ' The copy is read back both by MotorolaHEXTool and by MhxReader, and both images must
        ' match the original in blocks and words.
        Dim writer As New StreamWriter("copy.mhx")
        Assert.False(MotorolaHEXTool.Writer(writer, original))
        writer.Close()
        Dim copy As DSP_Memory = ReadMemory("copy.mhx")
        Dim other As New DSP_Memory
        Assert.False(MhxReader.Reader(New StreamReader("copy.mhx"), other))

        AssertSameImage(original, copy)
        AssertSameImage(original, other)

        ' A record whose checksum is wrong fails the read.
        File.WriteAllText("bad.mhx", File.ReadAllText("prog.mhx").Replace("4A4B37", "4A4B38"))
        Using dialogs As New DialogHelper
            Assert.True(MotorolaHEXTool.Reader(New StreamReader("bad.mhx"), New DSP_Memory))
            Assert.True(MhxReader.Reader(New StreamReader("bad.mhx"), New DSP_Memory))
            Assert.Equal({"CRC error!!!", "CRC error!!!"}, dialogs.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub IntelHexBytesStandAtTheirAddressesAndAGapOpensABlock()
        NewFolder()
        Dim memory As DSP_Memory = ReadMemory("prog.mcs")
        ' The extended address record joins &H1FFFF and &H20000 into one block.
        Assert.Equal({&H0UI, &H100UI, &H1FFF8UI}, memory.Start_Addresses)
        Assert.Equal({&H13UI, &H107UI, &H20002UI}, memory.End_Addresses)
        ' Each Intel byte fills the word at its own address, so the first byte, &H30, stands at
        ' address 0 as &H0030.
        Assert.Equal(&H30US, memory.Buffer(0))
        Assert.Equal(&H3EUS, memory.Buffer(&H12))
        Assert.Equal(8US, memory.Buffer(&H107))
        Assert.Equal(&HB2US, memory.Buffer(&H20002))
        ' A gap reads as erased flash.
        Assert.Equal(&HFFFFUS, memory.Buffer(&H50))
    End Sub

    <Fact>
    Public Sub IntelHexWrittenAndReadBackKeepsBytesAndBlocks()
        NewFolder()
        Dim original As DSP_Memory = ReadMemory("prog.mcs")
        Dim writer As New StreamWriter("copy.mcs")
        Assert.False(IntelHEXTool.IntelHEXTool_Writer(writer, original))
        writer.Close()
        AssertSameImage(original, ReadMemory("copy.mcs"))
    End Sub

    <Fact>
    Public Sub ChecksumChangesWithOneWordOfItsRange()
        NewFolder()
        Dim memory As DSP_Memory = ReadMemory("prog.mhx")
        memory.SW_start_address = &H3D8000UI
        memory.SW_end_address = &H3E0000UI
        memory.Calculate_CRC()
        Dim first As UInt16 = memory.FlashCRC
        ' &H3D9000 lies in the gap between the blocks, after &H3D8027 and before &H3E0000. So the
        ' CRC covers every word from SW_start_address to SW_end_address, gap words included.
        memory.Buffer(&H3D9000UI) = 0
        memory.Calculate_CRC()
        Assert.NotEqual(first, memory.FlashCRC)
    End Sub
End Class
