''' <summary>
''' Builds tiny COFF and ELF files byte by byte and checks the variable list each reader makes from
''' them, including array elements and structure and union members. It also writes and reads back an
''' XML variable file. It checks that the tool forms leave files alone when the dialog is cancelled
''' or the file is unreadable, and that Resource.SaveToDisk writes only a resource whose name
''' matches. DialogHelper gathers the texts of dialogs shown inside its Using block, so an empty
''' Texts means no message appeared.
''' </summary>
Public Class FileReaderTests

    ''' <summary>
    ''' One 18-byte COFF symbol entry, or with no name an auxiliary entry whose first eight bytes
    ''' are tag and size and whose value is the element count.
    ''' </summary>
    Private Function Entry(ByVal name As String, ByVal value As UInt32, ByVal type As UInt16, ByVal storage As Byte, ByVal aux As Byte, Optional ByVal tag As UInt32 = 0, Optional ByVal size As UInt32 = 0) As Byte()
        ' Byte layout of an entry: name in bytes 0 to 7, value in 8 to 11, bytes 12 and 13 left
        ' zero, type in 14 and 15, storage class in 16, and auxiliary count in 17. BitConverter
        ' writes each number little-endian on the usual hosts.
        Dim bytes(17) As Byte
        If name <> "" Then Text.Encoding.ASCII.GetBytes(name).CopyTo(bytes, 0) Else BitConverter.GetBytes(tag).CopyTo(bytes, 0)
        If name = "" Then BitConverter.GetBytes(size).CopyTo(bytes, 4)
        BitConverter.GetBytes(value).CopyTo(bytes, 8)
        BitConverter.GetBytes(type).CopyTo(bytes, 14)
        bytes(16) = storage
        bytes(17) = aux
        Return bytes
    End Function

    <Fact>
    Public Sub CoffReaderListsVariablesArrayElementsAndStructureMembers()
        NewFolder()
        Dim coff As New List(Of Byte)
        Dim header(21) As Byte
        ' A 22-byte header holding the symbol table offset (22, right after the header) at byte 8
        ' and the entry count (33, auxiliary entries included) at byte 12.
        BitConverter.GetBytes(22UI).CopyTo(header, 8)
        BitConverter.GetBytes(33UI).CopyTo(header, 12)
        coff.AddRange(header)
        ' Storage class 2 is external, 8 a structure member, 10 a structure tag, 11 a union
        ' member, 12 a union tag and 102 the end of a member list. Type &HD reads as U16, 5 as
        ' S32, &H3D as an array of U16 and &H1D as U16*.
        coff.AddRange(Entry("_counter", &H8000, &HD, 2, 0))
        coff.AddRange(Entry("_table", &H8010, &H3D, 2, 1))
        ' The array's auxiliary entry has value 4, so four elements: table[0] to table[3] at
        ' &H8010 to &H8013.
        coff.AddRange(Entry("", 4, 0, 0, 0, 0, 64))
        coff.AddRange(Entry("_status", &H8020, 8, 2, 1))
        ' Tag 5 is the index of the .fake entry, counting from _counter as 0, so the reader must
        ' follow the tag to find status's members.
        coff.AddRange(Entry("", 0, 0, 0, 0, 5))
        coff.AddRange(Entry(".fake", 0, 8, 10, 1))
        coff.AddRange(Entry("", 0, 0, 0, 0))
        coff.AddRange(Entry("_mode", 0, &HD, 8, 1))
        coff.AddRange(Entry("", 0, 0, 0, 0))
        ' A member's value is a bit offset: 32 bits is two 16-bit words, so speed lands at &H8020
        ' + 2 = &H8022.
        coff.AddRange(Entry("_speed", 32, 5, 8, 1))
        coff.AddRange(Entry("", 0, 0, 0, 0))
        coff.AddRange(Entry(".eos", 0, 0, 102, 1))
        coff.AddRange(Entry("", 0, 0, 0, 0))
        ' A structure whose first member has no auxiliary entry and whose array member lies one
        ' word in, then a union of an array, a pointer and a member with no auxiliary entry.
        coff.AddRange(Entry("_config", &H8040, 8, 2, 1))
        ' Tag 15 points at .cfg, and tag 24 further down points at .shr.
        coff.AddRange(Entry("", 0, 0, 0, 0, 15))
        coff.AddRange(Entry(".cfg", 0, 8, 10, 1))
        coff.AddRange(Entry("", 0, 0, 0, 0))
        ' An auxiliary count of 0 means the next entry, _list, follows directly; its offset of 16
        ' bits puts list[0] at &H8041.
        coff.AddRange(Entry("_flag", 0, &HD, 8, 0))
        coff.AddRange(Entry("_list", 16, &H3D, 8, 1))
        coff.AddRange(Entry("", 2, 0, 0, 0, 0, 32))
        coff.AddRange(Entry(".eos", 0, 0, 102, 1))
        coff.AddRange(Entry("", 0, 0, 0, 0))
        coff.AddRange(Entry("_shared", &H8050, 9, 2, 1))
        coff.AddRange(Entry("", 0, 0, 0, 0, 24))
        coff.AddRange(Entry(".shr", 0, 9, 12, 1))
        coff.AddRange(Entry("", 0, 0, 0, 0))
        ' Every union member has offset 0, so raw, ptr and word all start at &H8050.
        coff.AddRange(Entry("_raw", 0, &H3D, 11, 1))
        coff.AddRange(Entry("", 2, 0, 0, 0, 0, 32))
        coff.AddRange(Entry("_ptr", 0, &H1D, 11, 1))
        coff.AddRange(Entry("", 0, 0, 0, 0))
        coff.AddRange(Entry("_word", 0, &HD, 11, 0))
        coff.AddRange(Entry(".eos", 0, 0, 102, 1))
        coff.AddRange(Entry("", 0, 0, 0, 0))
        File.WriteAllBytes("small.out", coff.ToArray())

        Dim reader As New CoffReader
        Using dialogs As New DialogHelper
            Assert.False(reader.ReadCoffFile("small.out"))
            Assert.Empty(dialogs.Texts)
        End Using
        Dim found As List(Of String) = reader.Variables.Select(Function(v) v.Name & "@" & Hex(v.Address) & ":" & v.Type).ToList()
        Assert.Equal({"counter@8000:U16", "table[0]@8010:U16", "table[1]@8011:U16", "table[2]@8012:U16", "table[3]@8013:U16",
                      "status.mode@8020:U16", "status.speed@8022:S32", "config.flag@8040:U16", "config.list[0]@8041:U16", "config.list[1]@8042:U16",
                      "shared.raw[0]@8050:U16", "shared.raw[1]@8051:U16", "shared.ptr@8050:U16*", "shared.word@8050:U16"}, found)
    End Sub

    <Fact>
    Public Sub ElfReaderListsTheDataObjects()
        NewFolder()
        ' Both string tables start with a null byte. The section names sit at offsets 1, 11 and
        ' 19, and the symbol names at 1 (speed), 7 (main) and 12 (limit).
        Dim names As Byte() = Text.Encoding.ASCII.GetBytes(vbNullChar & ".shstrtab" & vbNullChar & ".symtab" & vbNullChar & ".strtab" & vbNullChar)
        Dim symbolNames As Byte() = Text.Encoding.ASCII.GetBytes(vbNullChar & "speed" & vbNullChar & "main" & vbNullChar & "limit" & vbNullChar)
        Dim symbols(63) As Byte
        ' Each row is index, name offset, value, size and info. Info &H11 and &H1 mark data
        ' objects, while &H12, for main, marks a function, which the expected list leaves out.
        For Each symbol As UInt32() In {New UInt32() {1, 1, &H8000, 4, &H11}, New UInt32() {2, 7, &H100, 10, &H12}, New UInt32() {3, 12, &H8004, 2, &H1}}
            BitConverter.GetBytes(symbol(1)).CopyTo(symbols, symbol(0) * 16)
            BitConverter.GetBytes(symbol(2)).CopyTo(symbols, symbol(0) * 16 + 4)
            BitConverter.GetBytes(symbol(3)).CopyTo(symbols, symbol(0) * 16 + 8)
            symbols(symbol(0) * 16 + 12) = CByte(symbol(4))
        Next
        ' Layout: a 52-byte header, the section names at 52, the symbol names at 84, four 16-byte
        ' symbols at 116 (entry 0 left zero), then four 40-byte section headers at 180.
        Dim elf(52 + 32 + 32 + 64 + 4 * 40 - 1) As Byte
        elf(0) = &H7F
        Text.Encoding.ASCII.GetBytes("ELF").CopyTo(elf, 1)
        ' The header fields set are the section header offset 180 at byte 32, the section count 4
        ' at byte 48 and the name table's section index 1 at byte 50.
        BitConverter.GetBytes(180UI).CopyTo(elf, 32)
        BitConverter.GetBytes(4US).CopyTo(elf, 48)
        BitConverter.GetBytes(1US).CopyTo(elf, 50)
        names.CopyTo(elf, 52)
        symbolNames.CopyTo(elf, 84)
        symbols.CopyTo(elf, 116)
        ' Section headers: name, offset and size of .shstrtab, .symtab and .strtab after the null one.
        For Each section As UInt32() In {New UInt32() {1, 1, 52, names.Length}, New UInt32() {2, 11, 116, 64}, New UInt32() {3, 19, 84, symbolNames.Length}}
            ' Only each header's name offset (byte 0), file offset (byte 16) and size (byte 20)
            ' are filled in.
            BitConverter.GetBytes(section(1)).CopyTo(elf, 180 + section(0) * 40)
            BitConverter.GetBytes(section(2)).CopyTo(elf, 180 + section(0) * 40 + 16)
            BitConverter.GetBytes(section(3)).CopyTo(elf, 180 + section(0) * 40 + 20)
        Next
        File.WriteAllBytes("small.elf", elf)

        Dim reader As New ElfReader
        Using dialogs As New DialogHelper
            reader.ReadElfFile("small.elf")
            Assert.Equal({"end"}, dialogs.Texts)
        End Using
        ' Type shows each symbol's size, 4 and 2, and an object's value is its address.
        Assert.Equal({"speed@8000:4", "limit@8004:2"}, reader.Variables.Select(Function(v) v.Name & "@" & Hex(v.Address) & ":" & v.Type))
    End Sub

    <Fact>
    Public Sub XmlReaderReadsBackTheWrittenRows()
        NewFolder()
        Dim writer As New XMLReader
        ' A fresh XMLReader writes its default rows, which read back as Alma at 0 and Korte at 1.
        Assert.False(writer.WriteXMLFile("variables.xml"))
        Dim reader As New XMLReader
        Assert.False(reader.ReadXMLFile("variables.xml"))
        Assert.Equal({"Alma@0:U16", "Korte@1:U16"}, reader.Variables.Select(Function(v) v.Name & "@" & v.Address & ":" & v.Type))
    End Sub

    <Fact>
    Public Sub ToolFormsLeaveACancelledOrUnreadableFileAlone()
        NewFolder()
        File.WriteAllText("bad.mcs", "x0" & vbCrLf)
        Dim intel As New IntelHEXTest
        intel.Show()
        Using dialogs As New DialogHelper
            ' With no path given, the dialog is cancelled and no message appears.
            intel.Button1.PerformClick()
        End Using
        Using dialogs As New DialogHelper(Path.GetFullPath("bad.mcs"))
            intel.Button1.PerformClick()
            ' "x0" fails at its first character, which is not a valid row start.
            Assert.Equal({"Not valid row start: x"}, dialogs.Texts)
        End Using
        intel.Close()

        File.WriteAllText("kept.xml", "kept")
        Dim xml As New XMLReaderTest
        xml.Show()
        ' The save dialog is cancelled, so kept.xml must keep its text even though its path was
        ' preset.
        xml.SaveFileDialog1.FileName = Path.GetFullPath("kept.xml")
        Using dialogs As New DialogHelper
            xml.Button2.PerformClick()
            Assert.Empty(dialogs.Texts)
        End Using
        Assert.Equal("kept", File.ReadAllText("kept.xml"))
        xml.Close()
    End Sub

    <Fact>
    Public Sub ResourceIsWrittenOnlyWhenItsNameMatches()
        NewFolder()
        Resource.SaveToDisk("MimeTia_Downloader", "form.resources")
        Assert.True(New FileInfo("form.resources").Length > 0)
        Resource.SaveToDisk("NoSuchResource", "none.resources")
        ' An unmatched name creates no file at all, not even an empty one.
        Assert.False(File.Exists("none.resources"))
    End Sub
End Class
