Imports System.Text

''' <summary>
''' Parses a 32-bit ELF file in one pass and appends each STT_OBJECT symbol to Variables. Multi-byte
''' fields are decoded with BitConverter in the host byte order, which is little-endian on Windows
''' PCs, so the file is read as ELFDATA2LSB. e_ident is copied but never checked against that.
''' </summary>
Public Class ElfReader

#Region "ELF HEADER CONSTANTS"

    Private Const EI_NIDENT As Integer = 16
    ''' <summary>
    ''' 52 = 16 (e_ident) + 2 + 2 + 4 + 4 + 4 + 4 + 4 + 6 × 2. ReadFileHeader reads each field at
    ''' its offset inside this block.
    ''' </summary>
    Private Const Elf32_EhdrLength As Integer = 52
    ''' <summary>
    ''' 40 = ten 4-byte fields. Entries are read back to back at this size; e_shentsize is not
    ''' consulted.
    ''' </summary>
    Private Const Elf32_ShdrLength As Integer = 40
    ''' <summary>
    ''' 16 = st_name 4 + st_value 4 + st_size 4 + st_info 1 + st_other 1 + st_shndx 2.
    ''' </summary>
    Private Const Elf32_SymbolEntryLength As Integer = 16

#End Region

#Region "ELF FILE HEADER"

    ''' <summary>
    ''' Only e_shoff, e_shnum and e_shstrndx are used later to locate the sections.
    ''' </summary>
    Public Structure Elf32_Ehdr
        Dim e_ident() As Byte '16 byte
        'At the moment no interpret
        'If e_ident(EI_CLASS)=ELFCLASS32 then it is 32 bit object
        'If e_ident(EI_CLASS)=ELFCLASS64 then it is 64 bit object

        'If e_ident(EI_DATA)=ELFDATA2LSB then littel endian
        'If e_ident(EI_DATA)=ELFDATA2MSB then big endian

        Dim e_type As UInt16 '2 byte
        'Object file type. See ELF object file type constans for possible values.

        Dim e_machine As UInt16 '2 byte
        'Determines the required architecture for an individual file.

        Dim e_version As UInt32 '4 byte
        'Object file version. Currently, the only defined value in EV_CURRENT.

        Dim e_entry As UInt32 '4 byte
        'Virtual address to which the system first transfers control, thus starting the process. If the file has no associated entry point, this member holds zero.


        Dim e_phoff As UInt32 '4 byte
        'Program header table’s file offset in bytes. If the file has no program header table, this member holds zero.

        Dim e_shoff As UInt32 '4 byte
        'Section header table’s file offset in bytes. If the file has no section header table, this member holds zero.

        Dim e_flags As UInt32 '4 byte
        'Processor-specific flags associated with the file. Flag names take the form EF_machine_flag. This value is always zero.

        Dim e_ehsize As UInt16 '2 byte
        'ELF header’s size in bytes.

        Dim e_phentsize As UInt16 '2 byte
        'Size in bytes of one entry in the file’s program header table; all entries are the same size.

        Dim e_phnum As UInt16 '2 byte
        'Number of entries in the program header table. Thus the product of e_phentsize and e_phnum gives the table’s size in bytes. If a file has no program header, e_phnum holds the value zero.

        Dim e_shentsize As UInt16 '2 byte
        'Section header’s size in bytes. A section header is one entry in the section header table; all entries are the same size.

        Dim e_shnum As UInt16 '2 byte
        'Number of entries in the section header table. Thus the product of e_shentsize and e_shnum gives the section header table’s size in bytes. If a file has no section header table, e_shnum holds the value zero.

        Dim e_shstrndx As UInt16 '2 byte
        'Section header table index of the entry associated with the section name string table. If the file has no section name string table, this member holds the value SHN_UNDEF. See "Sections" and "String Table" below.


    End Structure

#End Region

#Region "SECTION HEADER"
    Public Structure Elf32_Shdr
        Dim sh_name As UInt32 '4 byte
        'This member specifies the name of the section. Its value is an index into the section header string table section [see "String Table" below], giving the location of a null-terminated string.

        Dim name As String
        'The name of the section extracted from the ElfFile

        Dim sh_type As UInt32 '4 byte
        'Section Type
        'sh_type holds one of the following values:

        Dim sh_flags As UInt32 '4 byte
        'Sections support 1-bit flags that describe miscellaneous attributes. Flag definitions appear later in this section.

        Dim sh_addr As UInt32 '4 byte
        'If the section will appear in the memory image of a process, this member gives the address at which the section’s first byte should reside. Otherwise, the member contains zero.

        Dim sh_offset As UInt32 '4 byte
        'This member’s value holds the byte offset from the beginning of the file to the first byte in the section. One section type, SHT_NOBITS described below, occupies no space in the file, and its sh_offset member locates the conceptual placement in the file.

        Dim sh_size As UInt32 '4 byte
        'This member gives the section’s size in bytes. Unless the section type is SHT_NOBITS, the section occupies sh_size bytes in the file. A section of type SHT_NOBITS may have a non-zero size, but it occupies no space in the file.


        Dim sh_link As UInt32 '4 byte
        'This member holds a section header table index link, whose interpretation depends on the section type.

        Dim sh_info As UInt32 '4 byte
        'This member holds extra information, whose interpretation depends on the section type.

        Dim sh_addralign As UInt32 '4 byte
        'Some sections have address alignment constraints. For example, if a section holds a doubleword, the system must ensure doubleword alignment for the entire section. That is, the value of sh_addr must be congruent to zero, modulo the value of sh_addralign. Currently, only 0 and positive integral powers of two are allowed. Values 0 and 1 mean the section has no alignment constraints.

        Dim sh_entsize As UInt32 '4 byte
        'Some sections hold a table of fixed-size entries, such as a symbol table. For such a section, this member gives the size in bytes of each entry. The member contains 0 if the section does not hold a table of fixed-size entries.

    End Structure

#End Region

#Region "STRING TABLE"
    'The object file’s string table holds null-terminated character strings, most commonly to represent names associated with symbol table entries. An ELF object file may have one or more string table sections (see section header’s sh_type).
    'Index 0 holds a null byte ('\0') which makes the string tables first byte 0 and holds the empty string "" as well as any string table index with the value 0. A string whose index is 0 has to be an empty string.
#End Region

#Region "CONSTANT DEFINITIONS FOR SECTION HEADERS sh_type Member"

    'SHT_NULL (0): This value marks the section header as inactive; it does not have an associated section. Other members of the section header have undefined values.
    'SHT_PROGBITS (1): The section holds information defined by the program, whose format and meaning are determined solely by the program.
    'SHT_SYMTAB (2): This section holds a symbol table. Typically, SHT_SYMTAB provides symbols for link editing, though it may also be used for dynamic linking. As a complete symbol table, it may contain many symbols unnecessary for dynamic linking. Consequently, an object file may also contain a SHT_DYNSYM section, which holds a minimal set of dynamic linking symbols, to save space.
    'SHT_STRTAB (3): The section holds a string table.
    'SHT_RELA (4): The section holds relocation entries with explicit addends. An object file may have multiple relocation sections.
    'SHT_HASH (5): The section holds a symbol hash table.
    'SHT_DYNAMIC (6): The section holds information for dynamic linking.
    'SHT_NOTE (7): This section holds information that marks the file in some way .
    'SHT_NOBITS (8): A section of this type occupies no space in the file but otherwise resembles SHT_PROGBITS. Although this section contains no bytes, the sh_offset member contains the conceptual file offset.
    'SHT_REL (9): The section holds relocation entries without explicit addends. An object file may have multiple relocation sections.
    'SHT_SHLIB (10): This section type is reserved but has unspecified semantics.
    'SHT_DYNSYM (11): This section holds a minimal set of dynamic linking symbols. An object file can also contain a SHT_SYMTAB section.
    'SHT_LOPROC (0x70000000): This value up to and including SHT_HIPROC (0x7fffffff) through reserved for processor-specific semantics.
    'SHT_HIPROC (0x7fffffff): see SHT_LOPROC
    'SHT_LOUSER (0x80000000): This value specifies the lower bound of the range of indexes reserved for application programs.
    'SHT_HIUSER (0xffffffff): This value specifies the upper bound of the range of indexes reserved for application programs. Between this values indexes may be used by applications, without conflicting with current or future system-defined section types.

#End Region

#Region "CONSTANT DEFINITIONS FOR SECTION HEADERS sh_flags MEMBER"

    'SHF_WRITE (0x1): The section contains data that should be writable during process execution.
    'SHF_ALLOC (0x2): The section occupies memory during process execution. Some control sections do not reside in the memory image of an object file; this attribute is off for those sections.
    'SHF_EXECINSTR (0x4): The section contains executable machine instructions.
    'SHF_MASKPROC (0xf0000000): All bits included in this mask are reserved for processor-specific semantics.

#End Region

#Region "SYMBOL TABLE"

    ''' <summary>
    ''' name is not part of the 16 bytes on disk. It is filled in afterwards from .strtab using
    ''' st_name.
    ''' </summary>
    Public Structure Elf32_Sym
        Dim st_name As UInt32 '4 byte
        'This member holds an index into the object file’s symbol string table, which holds the character representations of the symbol names. If the value is non-zero, it represents a string table index that gives the symbol name. Otherwise, the symbol  table entry has no name.

        Dim name As String
        'The Elf32_sym extracted symbol name

        Dim st_value As UInt32 '4 byte
        'This member gives the value of the associated symbol.

        Dim st_size As UInt32 '4 byte
        'Many symbols have associated sizes. For example, a data object’s size is the number of bytes contained in the object. This member holds 0 if the symbol has no size or an unknown size.

        Dim st_info As Byte '1 byte
        'This member specifies the symbol’s type and binding attributes.
        'st_info := (ELF32_ST_BIND(st_info) << 4) +(ELF32_ST_TYPE(st_info) & that means (And) 0xf)

        Dim st_other As Byte '1 byte
        'This member currently holds 0 and has no defined meaning.

        Dim st_shndx As UInt16 '2 byte
        'Every symbol table entry is ‘‘defined’’ in relation to some section; this member holds the relevant section header table index.
    End Structure

    Public Enum Elf32_ST_BIND
        STB_LOCAL = 0 '0 Local symbol
        STB_GLOBAL = 1 '1 Global symbol
        STB_WEAK = 2 '2 Weak symbol
        STB_LOPROC = 13 '13 lowest value of the range reserved for processor-specific usage
        STB_HIPROC = 15 '15 highest value of the range reserved for processor-specific usage
    End Enum

    Public Enum Elf32_ST_TYPE
        '0 No type specified
        STT_NOTYPE = 0

        '1 A data object
        STT_OBJECT = 1

        '2 Function entry point
        STT_FUNC = 2

        '3 Usually associated with the STB_LOCAL binding attribute
        STT_SECTION = 3

        '4 Usually the symbol’s name is the file name
        STT_FILE = 4

        '13 In support of specific processor needs
        STT_LOPROC = 13

        '15 In support of specific processor needs
        STT_HIPROC = 15

    End Enum

#End Region

#Region "These have no use but maybe yes"
    Public Structure Elf32_Phdr
        '28 byte The purpose of the program header
        Dim p_type As UInt32 '4 byte
        Dim p_offset As UInt32 '4 byte
        Dim p_vaddr As UInt32 '4 byte
        Dim p_paddr As UInt32 '4 byte
        Dim p_filesz As UInt32 '4 byte
        Dim p_memsz As UInt32 '4 byte
        Dim p_flags As UInt32 '4 byte
        Dim p_align As UInt32 '4 byte
    End Structure
    Public Structure Elf32_Rel '8 uint8
        Dim r_offset As UInt32 '4 uint8
        Dim r_info As UInt32 '4 uint8
    End Structure
    Public Structure Elf32_Rela '12 uint8
        Dim r_offset As UInt32 '4 uint8
        Dim r_info As UInt32 '4 uint8
        Dim r_addend As Integer '4 uint8
    End Structure
    Public Structure Elf32_HashTable
        Dim nBuckets As UInt32
        Dim nChains As UInt32
        Dim bucket() As UInt32 'di UInt32[nBuckets];
        Dim chain() As UInt32 'di UInt32[nChains];
    End Structure
#End Region

#Region "Variables"
    ''' <summary>
    ''' Entries are only ever added, so calling ReadElfFile again appends the new file's symbols
    ''' after the old ones.
    ''' </summary>
    Public Variables As New List(Of VariableStruct)

#End Region

#Region "VARIABLE STRUCT"
    ''' <summary>
    ''' ReadElfFile fills Name from the symbol name and Address from st_value. Type receives
    ''' st_size, and Mask is set to 0. DisplayType is never assigned there and stays 0.
    ''' </summary>
    Public Structure VariableStruct
        Dim Name As String
        Dim Address As UInt32 '4 byte
        Dim Type As String
        Dim Mask As UInt32 '4 byte
        Dim DisplayType As UInt32 '4 byte
    End Structure
#End Region

#Region "Functions"

#Region "Read Header Functions"

    ''' <summary>
    ''' Expects the stream at offset 0. Exceptions are shown and thrown on, so ReadElfFile's Catch
    ''' ends the read.
    ''' </summary>
    Private Function ReadFileHeader(ByVal objBinaryReader As System.IO.BinaryReader, ByRef FileHeader As Elf32_Ehdr) As Boolean
        Try
            Dim MidBuffer() As Byte
            MidBuffer = objBinaryReader.ReadBytes(Elf32_EhdrLength)

            ReDim FileHeader.e_ident(EI_NIDENT)
            Array.Copy(MidBuffer, FileHeader.e_ident, EI_NIDENT)

            ' Fields start at 16, right after the EI_NIDENT identification bytes.
            FileHeader.e_type = BitConverter.ToUInt16(MidBuffer, 16) '2 byte

            FileHeader.e_machine = BitConverter.ToUInt16(MidBuffer, 18) '2 byte

            FileHeader.e_version = BitConverter.ToUInt32(MidBuffer, 20) '4 byte

            FileHeader.e_entry = BitConverter.ToUInt32(MidBuffer, 24) '4 byte


            FileHeader.e_phoff = BitConverter.ToUInt32(MidBuffer, 28) '4 byte

            FileHeader.e_shoff = BitConverter.ToUInt32(MidBuffer, 32) '4 byte

            FileHeader.e_flags = BitConverter.ToUInt32(MidBuffer, 36) '4 byte

            FileHeader.e_ehsize = BitConverter.ToUInt16(MidBuffer, 40) '2 byte

            FileHeader.e_phentsize = BitConverter.ToUInt16(MidBuffer, 42) '2 byte

            FileHeader.e_phnum = BitConverter.ToUInt16(MidBuffer, 44) '2 byte

            FileHeader.e_shentsize = BitConverter.ToUInt16(MidBuffer, 46) '2 byte

            FileHeader.e_shnum = BitConverter.ToUInt16(MidBuffer, 48) '2 byte

            FileHeader.e_shstrndx = BitConverter.ToUInt16(MidBuffer, 50) '2 byte

        Catch ex As Exception
            MsgBox("Error in Elf file header reading.")
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Reads the next 40 bytes from the current position. The caller must seek to e_shoff first and
    ''' call this once per entry in order.
    ''' </summary>
    Private Function ReadSectionHeader(ByVal objBinaryReader As System.IO.BinaryReader, ByRef SectionHeader As Elf32_Shdr) As Boolean
        Try

            Dim MidBuffer() As Byte
            MidBuffer = objBinaryReader.ReadBytes(Elf32_ShdrLength)

            SectionHeader.sh_name = BitConverter.ToUInt32(MidBuffer, 0) '4 byte

            SectionHeader.sh_type = BitConverter.ToUInt32(MidBuffer, 4) '4 byte

            SectionHeader.sh_flags = BitConverter.ToUInt32(MidBuffer, 8) '4 byte

            SectionHeader.sh_addr = BitConverter.ToUInt32(MidBuffer, 12) '4 byte

            SectionHeader.sh_offset = BitConverter.ToUInt32(MidBuffer, 16) '4 byte

            SectionHeader.sh_size = BitConverter.ToUInt32(MidBuffer, 20) '4 byte

            SectionHeader.sh_link = BitConverter.ToUInt32(MidBuffer, 24) '4 byte

            SectionHeader.sh_info = BitConverter.ToUInt32(MidBuffer, 28) '4 byte

            SectionHeader.sh_addralign = BitConverter.ToUInt32(MidBuffer, 32) '4 byte

            SectionHeader.sh_entsize = BitConverter.ToUInt32(MidBuffer, 36) '4 byte

        Catch ex As Exception
            MsgBox("Error in Elf file section header reading.")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Does not seek; the caller positions the stream at sh_offset before calling.
    ''' </summary>
    Private Function ReadSectionHeaderString(ByVal objBinaryReader As System.IO.BinaryReader, ByVal length As UInt32, ByRef SectionHeaderStringByte() As Byte) As Boolean
        Try
            SectionHeaderStringByte = objBinaryReader.ReadBytes(length)
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns True on failure and False on success, the reverse of the usual convention.
    ''' </summary>
    Private Function ReadSymbolEntry(ByVal objBinaryReader As System.IO.BinaryReader, ByRef SymbolEntry As Elf32_Sym)
        Try
            Dim MidBuffer() As Byte
            MidBuffer = objBinaryReader.ReadBytes(Elf32_SymbolEntryLength)

            SymbolEntry.st_name = BitConverter.ToUInt32(MidBuffer, 0) '4 byte

            SymbolEntry.st_value = BitConverter.ToUInt32(MidBuffer, 4) '4 byte

            SymbolEntry.st_size = BitConverter.ToUInt32(MidBuffer, 8) '4 byte

            ' st_info packs binding in the high nibble and type in the low nibble. Decode it with
            ' GetElf32_ST_BIND and GetElf32_ST_TYPE.
            SymbolEntry.st_info = MidBuffer(12)  '1 byte

            SymbolEntry.st_other = MidBuffer(13) '1 byte

            SymbolEntry.st_shndx = BitConverter.ToUInt16(MidBuffer, 14) '2 byte

        Catch ex As Exception
            MsgBox("Error in ReadSymbolEntry")
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Seeks on its own, unlike ReadSectionHeaderString, so it does not depend on the current
    ''' position.
    ''' </summary>
    Private Function ReadStringtable(ByVal objBinaryReader As System.IO.BinaryReader, ByRef Stringtable() As Byte, ByVal StringTablePosition As UInt32, ByVal StringTableLength As UInt32) As Boolean
        objBinaryReader.BaseStream.Seek(StringTablePosition, IO.SeekOrigin.Begin)
        Stringtable = objBinaryReader.ReadBytes(StringTableLength)

    End Function
#End Region

#Region "Get Value Functions"

    Private Function GetElf32_ST_BIND(ByVal st_info As Byte) As Elf32_ST_BIND
        ' High nibble: st_info 0x12 gives 1 (STB_GLOBAL).
        Return st_info >> 4
    End Function

    Private Function GetElf32_ST_TYPE(ByVal st_info As Byte) As Elf32_ST_TYPE
        ' Low nibble: st_info 0x11 gives 1 (STT_OBJECT).
        Return st_info And 15
    End Function

    Private Sub CheckSectionInFile(ByVal objBinaryReader As System.IO.BinaryReader, ByVal Section As Elf32_Shdr)
        ' Summed as Long because offset + size can exceed UInt32.MaxValue. For example, 0xFFFFFFF0
        ' + 0x20 would overflow instead of failing the comparison. The thrown exception is caught
        ' by ReadElfFile, which then returns True.
        If CLng(Section.sh_offset) + CLng(Section.sh_size) > objBinaryReader.BaseStream.Length Then
            Throw New System.IO.InvalidDataException("Section exceeds file length.")
        End If
    End Sub

#End Region





#Region "Read Elf32 File"
    ''' <summary>
    ''' Returns True if the file does not exist or any step throws. A completed read falls through
    ''' and returns the default False.
    ''' </summary>
    Public Function ReadElfFile(ByVal Path As String) As Boolean

        If IO.File.Exists(Path) Then
            Dim objBinaryReader As System.IO.BinaryReader = Nothing
            Try
                'Going to start reading from a file
                objBinaryReader = New System.IO.BinaryReader(System.IO.File.OpenRead(Path))


                'Read Header
                Dim FileHeader As Elf32_Ehdr
                ' Must come first, since the header is read from the stream's starting position
                ' and supplies the section table offset and count.
                ReadFileHeader(objBinaryReader, FileHeader)


                'Seek to begin of Section Header Table
                objBinaryReader.BaseStream.Seek(FileHeader.e_shoff, IO.SeekOrigin.Begin)

                'Create a section header array
                Dim SectionHeader(FileHeader.e_shnum) As Elf32_Shdr

                'Read section header table entries
                For i As UInt32 = 0 To FileHeader.e_shnum - 1
                    ' Relies on the stream advancing by exactly 40 bytes per call, so the entries
                    ' are read consecutively from e_shoff.
                    ReadSectionHeader(objBinaryReader, SectionHeader(i))
                Next


                'Read Section Header String Table 
                'Here is the section header table index of the entry associated with the section name string table given at 1E FileHeader.e_shstrndx

                Dim SectionHeaderString() As Byte 'store Section Header Table elements section names


                'Read a section from the string table into the SectionHeaderString array

                'Seek at SectionHeaderString table
                CheckSectionInFile(objBinaryReader, SectionHeader(FileHeader.e_shstrndx))
                ' Bounds are checked before seeking, so an out-of-file name table ends the read
                ' with True rather than a short buffer.
                objBinaryReader.BaseStream.Seek(SectionHeader(FileHeader.e_shstrndx).sh_offset, IO.SeekOrigin.Begin)
                ' Section names must be resolved before searching for ".symtab" and ".strtab",
                ' because those lookups compare by name.
                ReadSectionHeaderString(objBinaryReader, SectionHeader(FileHeader.e_shstrndx).sh_size, SectionHeaderString)


                For i As UInt32 = 0 To FileHeader.e_shnum - 1
                    Dim EndOfField As Integer 'store the position of the byte which marks the end of the field
                    ' The name runs from sh_name up to the next zero byte. With the table
                    ' "\0.text\0" and sh_name 1, EndOfField is 6 and the name is the 5 bytes
                    ' ".text".
                    EndOfField = Array.IndexOf(SectionHeaderString, CByte(0), CInt(SectionHeader(i).sh_name))
                    ' If EndOfField is below the start, the count is negative and GetString
                    ' throws. The whole read then fails in the outer Catch.
                    SectionHeader(i).name = Encoding.ASCII.GetString(SectionHeaderString, SectionHeader(i).sh_name, EndOfField - SectionHeader(i).sh_name)
                Next


                'Read symbol table

                'First read the symbol table from file whose name is symtab
                'Lets decode the symbols and read addresses in it which are elements of ElfGlobalVariables

                Dim SymbolTable() As Elf32_Sym

                ' Each matching section re-dimensions SymbolTable, so only the last ".symtab"
                ' survives. If none exists, SymbolTable stays Nothing and SymbolTable.Length below
                ' throws.
                For i As UInt32 = 0 To FileHeader.e_shnum - 1
                    If SectionHeader(i).name = ".symtab" Then
                        CheckSectionInFile(objBinaryReader, SectionHeader(i))
                        ' The array upper bound is count - 1. For example, sh_size 160 gives 160 /
                        ' 16 - 1 = 9, that is 10 entries.
                        ReDim SymbolTable(SectionHeader(i).sh_size / Elf32_SymbolEntryLength - 1)
                        objBinaryReader.BaseStream.Seek(SectionHeader(i).sh_offset, IO.SeekOrigin.Begin)

                        ' Entries are read sequentially from sh_offset, 16 bytes each, in table
                        ' order, so index j matches symbol index j.
                        For j As Integer = 0 To SectionHeader(i).sh_size / Elf32_SymbolEntryLength - 1
                            ReadSymbolEntry(objBinaryReader, SymbolTable(j))
                        Next
                    End If
                Next

                'Read String Name Table

                Dim stringTable() As Byte

                For i As UInt32 = 0 To FileHeader.e_shnum - 1
                    If SectionHeader(i).name = ".strtab" Then
                        CheckSectionInFile(objBinaryReader, SectionHeader(i))
                        ' Symbol names index into .strtab, not into the section-name table read
                        ' earlier. As with .symtab, a later match overwrites an earlier one.
                        ReadStringtable(objBinaryReader, stringTable, SectionHeader(i).sh_offset, SectionHeader(i).sh_size)
                    End If
                Next

                'Add SymbolTable string names

                For i = 0 To SymbolTable.Length - 1
                    Dim EndOfField As Integer 'store the position of the byte which marks the end of the field
                    ' An st_name of 0 points at the table's leading null byte and yields an empty
                    ' name.
                    EndOfField = Array.IndexOf(stringTable, CByte(0), CInt(SymbolTable(i).st_name))
                    SymbolTable(i).name = Encoding.ASCII.GetString(stringTable, SymbolTable(i).st_name, EndOfField - SymbolTable(i).st_name)
                Next


                'Here will be inserted all variables from elf file
                For i = 0 To SymbolTable.Length - 1

                    ' Only data objects are kept, whatever their binding (local, global or weak).
                    ' Functions, sections and file symbols are skipped.
                    If GetElf32_ST_TYPE(SymbolTable(i).st_info) = Elf32_ST_TYPE.STT_OBJECT Then
                        Dim Var As VariableStruct
                        Var.Name = SymbolTable(i).name
                        Var.Address = SymbolTable(i).st_value
                        Var.Type = SymbolTable(i).st_size
                        Var.Mask = 0
                        Variables.Add(Var)
                    End If


                Next


                MsgBox("end")


            Catch ex As Exception
                MsgBox("Error at elf file reading.")
                Return True
            Finally
                If objBinaryReader IsNot Nothing Then objBinaryReader.Close()
            End Try

        Else
            Return True 'Can not find such file
        End If

    End Function
#End Region

#End Region

End Class
