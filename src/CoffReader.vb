Imports SW_Downloader.CoffReader

''' <summary>
''' Reads a COFF object file and flattens its global symbols into Variables, one VariableStruct per
''' scalar, pointer, array element or bitfield, each with a dotted or indexed name such as
''' "obj.member[2]". ReadCoffFile drives the work. It reads the headers, loads every symbol entry
''' and the string table into memory, and then walks the symbols. Structure, union and array symbols
''' go to ProcessStruct, ProcessUnion and ProcessArray, which recurse through that same in-memory
''' symbol array.
''' </summary>
Public Class CoffReader
    'Coff file data types
    Public Structure OptionalFileHeaderStruct
        ''' <summary>
        ''' Filled from consecutive offsets 0 to 24 of the 28-byte optional header, in declaration
        ''' order.
        ''' </summary>
        Dim MagicNumber As UShort
        Dim VersionStamp As UShort
        Dim ExecutableCodeSize As UInt32
        Dim InitializedDataSize As UInt32
        Dim UnInitializedDataSize As UInt32
        Dim EntryPoint As UInt32
        Dim ExecutableCodeBeginningAddress As UInt32
        Dim InitializedDataBeginningAddress As UInt32
    End Structure

    ''' <summary>
    ''' Mirrors the 22-byte file header. SectionNumber, OptionalHeaderLength,
    ''' SymbolTableStartAddress and SymbolTableEntryNumber steer how ReadCoffFile walks the rest of
    ''' the file.
    ''' </summary>
    Public Structure FileHeaderStruct
        Dim VersionID As UShort
        Dim SectionNumber As UShort
        Dim DateOfCreation As UInt32
        Dim SymbolTableStartAddress As UInt32
        Dim SymbolTableEntryNumber As UInt32
        Dim OptionalHeaderLength As UShort
        Dim Flags As UShort
        Dim TargetID As UShort
    End Structure

    ''' <summary>
    ''' Mirrors one 48-byte section header. Name holds the 8 raw name bytes decoded as ASCII, so any
    ''' NUL padding stays inside the string.
    ''' </summary>
    Public Structure SectionHeaderStruct
        Dim Name As String
        Dim PhysicalAddress As UInt32
        Dim VirtualAddress As UInt32
        Dim Size As UInt32
        Dim RawDataPointer As UInt32
        Dim RelocationPointer As UInt32
        Dim Reserved1 As UInt32
        Dim RelocationEntriesNumber As UInt32
        Dim LineNumberEntriesNumber As UInt32
        Dim Flags As UInt32
        Dim Reserved2 As UInt16
        Dim MemoryPageNumber As UInt16
    End Structure

    ''' <summary>
    ''' One 18-byte symbol table entry. Auxiliary entries are loaded into the same array with this
    ''' layout, so the processing code reads array sizes and tag indices from an auxiliary entry's
    ''' Name and Value fields.
    ''' </summary>
    Public Structure SymbolEntryStruct
        ''' <summary>
        ''' ReadSymbolEntry allocates 9 bytes but copies only 8, so the last byte stays 0 and ends
        ''' an 8-character inline name.
        ''' </summary>
        Dim Name() As Byte
        Dim Value As UInt32
        Dim SectionNumber As UInt16
        ''' <summary>
        ''' The low 4 bits hold the basic type, bits 4-5 a first derived type and bits 6-7 a second
        ''' one. GetTypeString and the two GetDerivedTypeSpec functions decode them.
        ''' </summary>
        Dim TypeSpecification As UInt16
        Dim StorageClass As Byte
        ''' <summary>
        ''' A nonzero count tells the processing code that the next array slot holds auxiliary data
        ''' for this symbol.
        ''' </summary>
        Dim AuxiliaryEntriesNumber As Byte
    End Structure

    ''' <summary>
    ''' Filled by ReadAuxiliaryEntry from the first 8 bytes of an auxiliary record. The symbol
    ''' processing below decodes auxiliary entries from SymbolEntryStruct instead.
    ''' </summary>
    Public Structure AuxiliaryEntryStruct
        Dim SectionLength As UInt32
        Dim RelocationEntriesNumber As UInt16
        Dim LineNumberEntriesNumber As UInt16
        Dim NotUsed() As Byte
    End Structure

    'Global variable list
    Public Variables As New List(Of VariableStruct)

    'First member indices of the structures and unions currently being expanded
    Private ActiveTags As New HashSet(Of UInt32)

    ''' <summary>
    ''' One flattened variable. Address is the symbol value plus any member and element offsets.
    ''' Type is a GetTypeString name, with "*" appended for pointers, or "B32" for a bitfield. Mask
    ''' is the bitfield's bit mask and 0 for every other kind.
    ''' </summary>
    Public Structure VariableStruct
        Dim Name As String
        Dim Address As UInt32
        Dim Type As String
        Dim Mask As UInt32
        Dim DisplayType As UInt32
    End Structure

    'File header
    Const FileHeaderPosition As Integer = 0
    ''' <summary>
    ''' Byte sizes of the fixed COFF records, each matching the offsets its Read* function decodes.
    ''' For example, the file header is 2+2+4+4+4+2+2+2 = 22 bytes.
    ''' </summary>
    Const FileHeaderLength As Integer = 22
    ''' <summary>
    ''' ReadCoffFile accepts an optional header only at this length, because ReadOptionalFileHeader
    ''' decodes exactly 2+2+6*4 = 28 bytes.
    ''' </summary>
    Const OptionalFileHeaderLength As Integer = 28
    Const SectionHeaderLength As Integer = 48
    ''' <summary>
    ''' Used both to read each entry and to locate the string table at SymbolTableStartAddress +
    ''' entry count * 18.
    ''' </summary>
    Const SymbolEntryLength As Integer = 18
    Const AuxiliaryEntryLength As Integer = 18

    'Flags of file header
    Const F_RELFLG As Integer = &H1   'Relocation info stripped from file
    Const F_EXEC As Integer = &H2   'File is executable  (i.e. no unresolved external references)
    Const F_LNNO As Integer = &H4   'Line numbers stripped from file
    Const F_LSYMS As Integer = &H8   'Local symbols stripped from file
    Const F_LITTLE As Integer = &H100    'Little endian byte ordering
    Const F_BIG As Integer = &H200    'Big endian byte ordering
    Const F_SYMMERGE As Integer = &H1000    'Symbol table is sorted and duplicate entries removed

    'Target IDs
    Const TMS470 As Integer = &H97 '151
    Const TMS320C5400 As Integer = &H98 '152
    Const TMS320C6000 As Integer = &H99 '153
    Const TMS320C5500 As Integer = &H9C '156
    Const TMS320C2800 As Integer = &H9D '157
    Const MSP430 As Integer = &HA0 '160
    Const TMS320C5500PLUS As Integer = &HA1 '161

    'Section header
    Const STYP_REG As Integer = &H0	'Regular section (allocated, relocated, loaded)
    Const STYP_DSECT As Integer = &H1	'Dummy section (not allocated, relocated, not loaded)
    Const STYP_NOLOAD As Integer = &H2	'Noload section (allocated, relocated, not loaded)
    Const STYP_GROUP As Integer = &H4	'Grouped section (formed from input sections)
    Const STYP_PAD As Integer = &H8	'Padding section (not allocated, not relocated, loaded)
    Const STYP_COPY As Integer = &H10	'Copy section (not allocated, relocated, loaded; reloc & lineno entries processed normally)
    Const STYP_TEXT As Integer = &H20	'Section contains executable code
    Const STYP_DATA As Integer = &H40	'Section contains initialized data
    Const STYP_BSS As Integer = &H80	'Section contains uninitialized data
    Const STYP_BLOCK As Integer = &H1000	'Alignment used as a blocking factor
    Const STYP_PASS As Integer = &H2000	'Section should pass through unchanged
    Const STYP_CLINK As Integer = &H4000	'Section requires conditional linking
    Const STYP_VECTOR As Integer = &H8000	'Section contains vector table
    Const STYP_PADDED As Integer = &H10000	'Section has been padded

    ''' <summary>
    ''' Decodes the file header at the reader's current position with BitConverter, which uses the
    ''' host byte order. It returns True after a message box on failure and False on success. A file
    ''' shorter than 22 bytes makes ReadBytes return a short array, BitConverter then throws, and
    ''' the catch turns that into True.
    ''' </summary>
    Private Function ReadFileHeader(ByVal objBinaryReader As System.IO.BinaryReader, ByRef FileHeader As FileHeaderStruct) As Boolean
        Dim bytes() As Byte

        Try
            'Read Coff File header
            bytes = objBinaryReader.ReadBytes(FileHeaderLength)
            FileHeader.VersionID = BitConverter.ToUInt16(bytes, 0)
            FileHeader.SectionNumber = BitConverter.ToUInt16(bytes, 2)
            FileHeader.DateOfCreation = BitConverter.ToUInt32(bytes, 4)
            FileHeader.SymbolTableStartAddress = BitConverter.ToUInt32(bytes, 8)
            FileHeader.SymbolTableEntryNumber = BitConverter.ToUInt32(bytes, 12)
            FileHeader.OptionalHeaderLength = BitConverter.ToUInt16(bytes, 16)
            FileHeader.Flags = BitConverter.ToUInt16(bytes, 18)
            FileHeader.TargetID = BitConverter.ToUInt16(bytes, 20)

        Catch e As Exception
            MsgBox("Error in ReadFileHeader")
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Must be called with the reader at offset 22, directly after ReadFileHeader, because it reads
    ''' from the current position without seeking. It uses the same True-on-failure convention.
    ''' </summary>
    Private Function ReadOptionalFileHeader(ByVal objBinaryReader As System.IO.BinaryReader, ByRef OptionalFileHeader As OptionalFileHeaderStruct) As Boolean
        Dim bytes() As Byte

        Try
            'Read Coff Optional File header
            bytes = objBinaryReader.ReadBytes(OptionalFileHeaderLength)
            OptionalFileHeader.MagicNumber = BitConverter.ToUInt16(bytes, 0)
            OptionalFileHeader.VersionStamp = BitConverter.ToUInt16(bytes, 2)
            OptionalFileHeader.ExecutableCodeSize = BitConverter.ToUInt32(bytes, 4)
            OptionalFileHeader.InitializedDataSize = BitConverter.ToUInt32(bytes, 8)
            OptionalFileHeader.UnInitializedDataSize = BitConverter.ToUInt32(bytes, 12)
            OptionalFileHeader.EntryPoint = BitConverter.ToUInt32(bytes, 16)
            OptionalFileHeader.ExecutableCodeBeginningAddress = BitConverter.ToUInt32(bytes, 20)
            OptionalFileHeader.InitializedDataBeginningAddress = BitConverter.ToUInt32(bytes, 24)
        Catch e As Exception
            MsgBox("Error in ReadOptionalFileHeader")
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Decodes one section header and advances the reader by 48 bytes, so calling it SectionNumber
    ''' times reads the whole table in sequence.
    ''' </summary>
    Private Function ReadSectionHeader(ByVal objBinaryReader As System.IO.BinaryReader, ByRef SectionHeader As SectionHeaderStruct) As Boolean
        Dim bytes() As Byte
        Try
            'Read Coff Section header
            bytes = objBinaryReader.ReadBytes(SectionHeaderLength)

            'Convert name to string
            SectionHeader.Name = System.Text.Encoding.ASCII.GetString(bytes, 0, 8)

            SectionHeader.PhysicalAddress = BitConverter.ToUInt32(bytes, 8)
            SectionHeader.VirtualAddress = BitConverter.ToUInt32(bytes, 12)
            SectionHeader.Size = BitConverter.ToUInt32(bytes, 16)
            SectionHeader.RawDataPointer = BitConverter.ToUInt32(bytes, 20)
            SectionHeader.RelocationPointer = BitConverter.ToUInt32(bytes, 24)
            SectionHeader.Reserved1 = BitConverter.ToUInt32(bytes, 28)
            SectionHeader.RelocationEntriesNumber = BitConverter.ToUInt32(bytes, 32)
            SectionHeader.LineNumberEntriesNumber = BitConverter.ToUInt32(bytes, 36)
            SectionHeader.Flags = BitConverter.ToUInt32(bytes, 40)
            SectionHeader.Reserved2 = BitConverter.ToUInt16(bytes, 44)
            SectionHeader.MemoryPageNumber = BitConverter.ToUInt16(bytes, 46)

        Catch e As Exception
            MsgBox("Error in ReadSectionHeader")
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads one entry in place. Auxiliary entries are read the same way, so an entry's array index
    ''' equals its symbol table index, which the tag indices stored in auxiliary entries depend on.
    ''' </summary>
    Private Function ReadSymbolEntry(ByVal objBinaryReader As System.IO.BinaryReader, ByRef SymbolEntry As SymbolEntryStruct) As Boolean
        Dim bytes() As Byte
        Try
            'Read Symbol entry
            bytes = objBinaryReader.ReadBytes(SymbolEntryLength)

            'Copy raw name bytes
            ReDim SymbolEntry.Name(8)
            ' ReDim with upper bound 8 gives 9 bytes. Copying only 8 leaves the last one 0, which
            ' GetSymbolName relies on to find the end of a full 8-character inline name.
            Array.Copy(bytes, 0, SymbolEntry.Name, 0, 8)

            SymbolEntry.Value = BitConverter.ToUInt32(bytes, 8)
            SymbolEntry.SectionNumber = BitConverter.ToUInt16(bytes, 12)
            SymbolEntry.TypeSpecification = BitConverter.ToUInt16(bytes, 14)
            ' The last two fields are single bytes, taken directly from the buffer.
            SymbolEntry.StorageClass = bytes(16)
            SymbolEntry.AuxiliaryEntriesNumber = bytes(17)

        Catch e As Exception
            MsgBox("Error in ReadSymbolEntry")
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Loads everything from StringTablePosition to the end of the file, so the offsets stored in
    ''' long-name entries index the returned array directly. The first seek only yields the file
    ''' length and the second positions the reader. No Return is executed, so the result is False.
    ''' </summary>
    Private Function ReadStringtable(ByVal objBinaryReader As System.IO.BinaryReader, ByRef Stringtable() As Byte, ByVal StringTablePosition As UInt32) As Boolean
        Dim FileLength As UInt32

        'Length of file
        FileLength = objBinaryReader.BaseStream.Seek(0, IO.SeekOrigin.End)

        'Set pointer and length
        objBinaryReader.BaseStream.Seek(StringTablePosition, IO.SeekOrigin.Begin)
        ' ReadCoffFile passes the position just after the last symbol entry, so this reads the
        ' remaining FileLength - StringTablePosition bytes.
        Stringtable = objBinaryReader.ReadBytes(FileLength - StringTablePosition)
    End Function

    ''' <summary>
    ''' Returns a symbol's name with one leading underscore removed. If the first 4 name bytes are
    ''' zero, bytes 4-7 are an offset into StringTable and the name runs to the next NUL; otherwise
    ''' the name is inline and ends at its first NUL. On a decoding error a message is shown and an
    ''' empty string is returned. For example, "_count" becomes "count" and "__x" becomes "_x".
    ''' </summary>
    Private Function GetSymbolName(ByVal SymbolEntry As SymbolEntryStruct, ByVal StringTable() As Byte) As String
        Dim ShortName As UInt32
        Dim LongName As UInt32
        Dim EndOfString As Integer
        Dim SymbolName As String = ""

        ShortName = BitConverter.ToUInt32(SymbolEntry.Name, 0)
        LongName = BitConverter.ToUInt32(SymbolEntry.Name, 4)

        'Decide name set is short name or long name
        If ShortName = 0 Then
            'Long name
            Try
                ' The search starts at the offset, so EndOfString - LongName is the name length.
                ' For example, offset 4 with the NUL at index 12 yields 8 characters.
                EndOfString = Array.IndexOf(StringTable, CByte(0), CInt(LongName))
                SymbolName = System.Text.Encoding.ASCII.GetString(StringTable, LongName, EndOfString - LongName)
            Catch ex As Exception
                MsgBox("Convert error!")
            End Try
        Else
            'Short name
            Try
                ' The 9th byte of Name is never overwritten, so a NUL is found even when all 8
                ' name bytes are used.
                EndOfString = Array.IndexOf(SymbolEntry.Name, CByte(0))
                SymbolName = System.Text.Encoding.ASCII.GetString(SymbolEntry.Name, 0, EndOfString)
            Catch ex As Exception
                MsgBox("Convert error!")
            End Try

        End If
        SymbolName.Trim()
        ' Only one underscore is stripped. ReadCoffFile relies on this to catch names that began
        ' with two underscores.
        If SymbolName.StartsWith("_") Then
            SymbolName = SymbolName.Substring(1)
        End If
        Return SymbolName
    End Function

    ''' <summary>
    ''' Decodes the first 8 bytes of an auxiliary record. The remaining 10 bytes of the 18-byte
    ''' record are consumed so the reader stays aligned, but they are not decoded.
    ''' </summary>
    Private Function ReadAuxiliaryEntry(ByVal objBinaryReader As System.IO.BinaryReader, ByRef AuxiliaryEntry As AuxiliaryEntryStruct) As Boolean
        Dim bytes() As Byte
        Try
            'Read auxiliary entry
            bytes = objBinaryReader.ReadBytes(AuxiliaryEntryLength)

            AuxiliaryEntry.SectionLength = BitConverter.ToUInt32(bytes, 0)
            AuxiliaryEntry.RelocationEntriesNumber = BitConverter.ToUInt16(bytes, 4)
            AuxiliaryEntry.LineNumberEntriesNumber = BitConverter.ToUInt16(bytes, 6)

        Catch e As Exception
            MsgBox("Error in ReadAuxiliaryEntry")
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Maps the low 4 bits of TypeSpecification to a type name. Codes 3 and 4 both give "S16",
    ''' codes 13 and 14 both give "U16", and code 1 falls through to "????". For example, &amp;H3D
    ''' has low nibble D and yields "U16".
    ''' </summary>
    Private Function GetTypeString(ByVal SymbolEntry As SymbolEntryStruct) As String
        Select Case (SymbolEntry.TypeSpecification And &HF)
            Case &H0
                GetTypeString = "VOID"
            Case &H2
                GetTypeString = "CHAR"
            Case &H3
                GetTypeString = "S16"
            Case &H4
                GetTypeString = "S16"
            Case &H5
                GetTypeString = "S32"
            Case &H6
                GetTypeString = "FLOAT"
            Case &H7
                GetTypeString = "DOUBLE"
            Case &H8
                GetTypeString = "STRUCT"
            Case &H9
                GetTypeString = "UNION"
            Case &HA
                GetTypeString = "ENUM"
            Case &HB
                GetTypeString = "MOE"
            Case &HC
                GetTypeString = "UCHAR"
            Case &HD
                GetTypeString = "U16"
            Case &HE
                GetTypeString = "U16"
            Case &HF
                GetTypeString = "U32"
            Case Else
                GetTypeString = "????"
        End Select
    End Function

    ''' <summary>
    ''' Decodes bits 4-5. For example, &amp;H3D And &amp;H30 is &amp;H30, which shifts to 3 and
    ''' gives "ARRAY". Callers branch on "PTR" and "ARRAY", and ReadCoffFile skips top-level symbols
    ''' whose value here is 2.
    ''' </summary>
    Private Function GetDerivedTypeSpec1(ByVal SymbolEntry As SymbolEntryStruct) As String
        Select Case (SymbolEntry.TypeSpecification And &H30) >> 4
            Case 0
                GetDerivedTypeSpec1 = ""
            Case 1
                GetDerivedTypeSpec1 = "PTR"
            Case 2
                GetDerivedTypeSpec1 = "FUNC"
            Case Else
                GetDerivedTypeSpec1 = "ARRAY"
        End Select
    End Function

    ''' <summary>
    ''' Decodes bits 6-7, which the array code treats as the element's own derived type. For
    ''' example, &amp;H7F gives "ARRAY" from bits 4-5 and "PTR" here, so ProcessArray emits "U32*"
    ''' elements.
    ''' </summary>
    Private Function GetDerivedTypeSpec2(ByVal SymbolEntry As SymbolEntryStruct) As String
        Select Case (SymbolEntry.TypeSpecification And &HC0) >> 6
            Case 0
                GetDerivedTypeSpec2 = ""
            Case 1
                GetDerivedTypeSpec2 = "PTR"
            Case 2
                GetDerivedTypeSpec2 = "FUNC"
            Case Else
                GetDerivedTypeSpec2 = "ARRAY"
        End Select
    End Function

    ''' <summary>
    ''' Appends one variable per element of a one-dimensional array, or one per [i][j] pair when
    ''' Dimension is nonzero, moving StartAddress by ElementSize per outer index. Elements whose
    ''' basic type is STRUCT or UNION add nothing. No Return is executed, so the result is False.
    ''' </summary>
    Private Function ProcessArray(ByVal ElementCount As UInt32, ByVal ElementSize As UInt32, ByVal SubIndex As UInt32, ByVal StartAddress As UInt32, ByVal BasicTypeString As String, ByVal DerivedTypeString As String, ByVal Symbolname As String, ByVal Dimension As UInt32) As Boolean
        Dim SubName As String = ""
        Dim TempVariable As VariableStruct
        Dim TempArrayAddress As UInt32
        ' TempArrayAddress tracks the inner [i][j] address, while StartAddress moves by one whole
        ' element per outer step.
        TempArrayAddress = StartAddress

        ' ElementCount comes from the low 16 bits of the array's auxiliary Value, as decoded by
        ' the callers.
        For i As UInt32 = 0 To ElementCount - 1
            SubName = Symbolname & "[" & i.ToString & "]"

            'Check if element is structure or union
            If BasicTypeString <> "STRUCT" AndAlso BasicTypeString <> "UNION" Then

                'One dimension
                If Dimension = 0 Then
                    'Check the element type (pointer array)
                    If DerivedTypeString = "PTR" Then
                        ' DerivedTypeString is the array symbol's second derived type, so "PTR"
                        ' makes each element a pointer to the basic type.
                        With TempVariable
                            .Name = SubName
                            .Address = StartAddress
                            .Type = BasicTypeString & "*"
                            .Mask = 0
                        End With
                        Variables.Add(TempVariable)
                    Else
                        With TempVariable
                            .Name = SubName
                            .Address = StartAddress
                            .Type = BasicTypeString
                            .Mask = 0
                        End With
                        Variables.Add(TempVariable)
                    End If
                    'Multyple dimension
                Else
                    ' Splits each outer element into Dimension equal parts. With ElementSize 8 and
                    ' Dimension 4, x[0][0] to x[0][3] sit at start, +2, +4 and +6, and x[1][0]
                    ' continues at +8.
                    For j As UInt32 = 0 To Dimension - 1
                        SubName = Symbolname & "[" & i.ToString & "][" & j.ToString & "]"
                        Dim TmpArrayVariable As VariableStruct
                        With TmpArrayVariable
                            .Name = SubName
                            .Address = TempArrayAddress
                            .Type = BasicTypeString
                            .Mask = 0
                        End With
                        Variables.Add(TmpArrayVariable)
                        'Overlap
                        TempArrayAddress += ElementSize / Dimension
                    Next
                End If
            End If
            ' When ElementSize divides evenly by Dimension, this keeps StartAddress equal to
            ' TempArrayAddress after the inner loop.
            StartAddress += ElementSize
        Next
    End Function

    ''' <summary>
    ''' Expands structure members starting at symbol index SubIndex, which is the first member
    ''' entry, prefixing each name with Symbolname (which already ends in "."). It handles either a
    ''' run of bitfield members (storage class 18) or a run of ordinary members (storage class 8).
    ''' Either run ends at the first entry with storage class 102. If the first entry is of neither
    ''' class, nothing is added.
    ''' </summary>
    Private Function ProcessStruct(ByVal Symbols() As SymbolEntryStruct, ByVal StringTable() As Byte, ByVal StartAddress As UInt32, ByVal Symbolname As String, ByVal SubIndex As UInt32) As Boolean
        Dim SubName As String
        Dim SubAddress As UInt32
        Dim Index As UInt32 = SubIndex
        ' TagIndex keeps the starting index for ActiveTags, because Index advances and SubIndex is
        ' reused below to hold nested tag indices.
        Dim TagIndex As UInt32 = SubIndex

        Dim ElementCount, ElementSize, Dimension As UInt32

        'A structure cannot contain itself, so each tag is expanded once per nesting path
        If Not ActiveTags.Add(TagIndex) Then
            ' Returns without the final Remove because the index belongs to the outer expansion
            ' that added it.
            Return False
        End If

        'Check if first storage class is bitfield
        If Symbols(Index).StorageClass = 18 Then
            ' Each bitfield member is taken to have exactly one auxiliary entry, hence the step of
            ' 2. Byte 4 of that entry's Name is the field width.
            Do
                SubName = Symbolname & GetSymbolName(Symbols(Index), StringTable)

                'Calculate bitmask
                Dim Count As Integer = 0
                Dim Mask As UInt32 = 0
                Do
                    Mask += 1
                    Count += 1
                    If Count >= Symbols(Index + 1).Name(4) Then
                        Exit Do
                    Else
                        Mask = Mask << 1
                    End If
                Loop While (True)

                'left shift
                Mask = Mask << Symbols(Index).Value

                'Create global variable
                Dim Variable As VariableStruct
                ' The member's Value serves as the bit offset, so width 3 at offset 4 gives &H70.
                ' Every field shares StartAddress and the type "B32", and only the mask tells them
                ' apart.
                With Variable
                    .Name = SubName
                    .Address = StartAddress
                    .Type = "B32"
                    .Mask = Mask
                End With
                Variables.Add(Variable)
                ' Moves past the member and its auxiliary entry. The loop test then checks the
                ' next entry for storage class 102.
                Index += 2
            Loop While (Not Symbols(Index).StorageClass = 102)
            'Check if first storage class is structure
        ElseIf Symbols(Index).StorageClass = 8 Then
            Do
                SubName = Symbolname & GetSymbolName(Symbols(Index), StringTable)
                ' Member offsets are divided by 16, so a Value of 64 places the member at
                ' StartAddress + 4.
                SubAddress = Symbols(Index).Value / 16
                ' Only the array branch uses this precomputed address; the other branches add the
                ' offset inline.
                Dim TmpFinalAddress = StartAddress + SubAddress
                Dim BasicTypeString As String = GetTypeString(Symbols(Index))
                Dim DerivedTypeString1 As String = GetDerivedTypeSpec1(Symbols(Index))
                Dim DerivedTypeString2 As String = GetDerivedTypeSpec2(Symbols(Index))

                'Check if element is pointer
                If DerivedTypeString1 = "PTR" Then
                    'create global variable
                    Dim Variable As VariableStruct
                    With Variable
                        .Name = SubName
                        .Address = StartAddress + SubAddress
                        .Type = BasicTypeString & "*"
                        .Mask = 0
                    End With
                    Variables.Add(Variable)

                    'Check if element is array
                ElseIf DerivedTypeString1 = "ARRAY" Then
                    Dim LocalBasicTypeString As String = ""
                    Dim LocalDerivedTypeString2 As String = ""

                    'Gather arrey informations (element count, element size, element type)
                    'if Symbols(Index).AuxiliaryEntriesNumber = 0 then ths is an array element
                    If Symbols(Index).AuxiliaryEntriesNumber <> 0 Then
                        ' The array member's auxiliary entry supplies the data. The low 16 bits of
                        ' Value are the element count and the high 16 bits the Dimension. Bytes
                        ' 4-7 of Name hold the total size, divided by 16 and then by the count.
                        ' For example, count 4 and size 256 give 256 / 16 / 4 = 4 per element.
                        ElementCount = Symbols(Index + 1).Value And &HFFFF
                        ElementSize = BitConverter.ToUInt32(Symbols(Index + 1).Name, 4) / 16 / ElementCount
                        SubIndex = BitConverter.ToUInt32(Symbols(Index + 1).Name, 0)
                        Dimension = (Symbols(Index + 1).Value And &HFFFF0000) >> 16
                        LocalBasicTypeString = BasicTypeString
                        LocalDerivedTypeString2 = DerivedTypeString2
                    Else
                        ' Without an auxiliary entry every value is 0 and both type strings stay
                        ' empty when ProcessArray is called.
                        ElementCount = 0
                        ElementSize = 0
                        SubIndex = 0
                        Dimension = 0
                    End If
                    ProcessArray(ElementCount, ElementSize, SubIndex, TmpFinalAddress, LocalBasicTypeString, LocalDerivedTypeString2, SubName, Dimension)

                    'Check if element is structure
                ElseIf BasicTypeString = "STRUCT" Then
                    ' Bytes 0-3 of the auxiliary entry give the index of the nested tag's entry.
                    ' Adding 2 steps past that entry and the one after it to the first member, so
                    ' tag index 40 leads to member index 42.
                    SubIndex = BitConverter.ToUInt32(Symbols(Index + 1).Name, 0) + 2
                    ' The nested prefix gets its own ".", so names come out as
                    ' "outer.inner.field".
                    ProcessStruct(Symbols, StringTable, StartAddress + SubAddress, SubName & ".", SubIndex)

                    'Check if element is union
                ElseIf BasicTypeString = "UNION" Then
                    SubIndex = BitConverter.ToUInt32(Symbols(Index + 1).Name, 0) + 2
                    ProcessUnion(Symbols, StringTable, StartAddress + SubAddress, SubName & ".", SubIndex)

                    'Simple type
                Else
                    'create global variable
                    Dim Variable As VariableStruct
                    With Variable
                        .Name = SubName
                        .Address = StartAddress + SubAddress
                        .Type = BasicTypeString
                        .Mask = 0
                    End With
                    Variables.Add(Variable)
                End If
                'A member is followed by its auxiliary entries, if it has any
                Index += 1 + Symbols(Index).AuxiliaryEntriesNumber
            Loop While (Not Symbols(Index).StorageClass = 102)
        End If

        ' Removes only the index this call added, so the same structure type can be expanded again
        ' under a sibling member.
        ActiveTags.Remove(TagIndex)
    End Function

    ''' <summary>
    ''' Walks a run of union members (storage class 11) like ProcessStruct does, but every member,
    ''' whether scalar, array or nested, is placed at StartAddress. Member offsets are never read.
    ''' Nested structures and unions look up their tag only when an auxiliary entry exists, and
    ''' otherwise start at entry 0.
    ''' </summary>
    Private Function ProcessUnion(ByVal Symbols() As SymbolEntryStruct, ByVal StringTable() As Byte, ByVal StartAddress As UInt32, ByVal Symbolname As String, ByVal SubIndex As UInt32) As Boolean
        Dim SubName As String
        Dim Index As UInt32 = SubIndex
        ' Kept apart from SubIndex, which is overwritten inside the loop.
        Dim TagIndex As UInt32 = SubIndex
        Dim ElementCount As UInt32 = 0
        Dim ElementSize As UInt32 = 0
        Dim Dimension As UInt32

        'A union cannot contain itself, so each tag is expanded once per nesting path
        If Not ActiveTags.Add(TagIndex) Then
            ' As in ProcessStruct, the outer expansion that added this index will remove it.
            Return False
        End If

        'Check if first symbol is a union member
        If Symbols(SubIndex).StorageClass = 11 Then
            ' Symbols(SubIndex) in the test above is still the first member, since SubIndex is
            ' reassigned only inside this loop.
            Do
                SubName = Symbolname & GetSymbolName(Symbols(Index), StringTable)
                Dim BasicTypeString As String = GetTypeString(Symbols(Index))
                Dim DerivedTypeString1 As String = GetDerivedTypeSpec1(Symbols(Index))
                Dim DerivedTypeString2 As String = GetDerivedTypeSpec2(Symbols(Index))

                'Check if element is pointer
                If DerivedTypeString1 = "PTR" Then
                    'create global variable
                    Dim Variable As VariableStruct
                    With Variable
                        .Name = SubName
                        ' Every union member shares the union's own address.
                        .Address = StartAddress
                        .Type = BasicTypeString & "*"
                        .Mask = 0
                    End With
                    Variables.Add(Variable)

                    'Check if element is array
                ElseIf DerivedTypeString1 = "ARRAY" Then
                    Dim LocalBasicTypeString As String = ""
                    Dim LocalDerivedTypeString2 As String = ""

                    'Gather arrey informations (element count, element size, element type)
                    'if Symbols(Index).AuxiliaryEntriesNumber = 0 then ths is an array element
                    If Symbols(Index).AuxiliaryEntriesNumber <> 0 Then
                        ' The same auxiliary decoding as in ProcessStruct, but the array starts at
                        ' the union's address rather than at an offset.
                        ElementCount = Symbols(Index + 1).Value And &HFFFF
                        ElementSize = BitConverter.ToUInt32(Symbols(Index + 1).Name, 4) / 16 / ElementCount
                        SubIndex = BitConverter.ToUInt32(Symbols(Index + 1).Name, 0)
                        Dimension = (Symbols(Index + 1).Value And &HFFFF0000) >> 16
                        LocalBasicTypeString = BasicTypeString
                        LocalDerivedTypeString2 = DerivedTypeString2
                    Else
                        ElementCount = 0
                        ElementSize = 0
                        SubIndex = 0
                        Dimension = 0
                    End If
                    ProcessArray(ElementCount, ElementSize, SubIndex, StartAddress, LocalBasicTypeString, LocalDerivedTypeString2, SubName, Dimension)

                    'Check if element is structure
                ElseIf BasicTypeString = "STRUCT" Then
                    ' Unlike in ProcessStruct, the tag lookup here is guarded: with no auxiliary
                    ' entry, the nested walk starts at entry 0.
                    If Symbols(Index).AuxiliaryEntriesNumber <> 0 Then
                        SubIndex = BitConverter.ToUInt32(Symbols(Index + 1).Name, 0) + 2
                    Else
                        SubIndex = 0
                    End If
                    ProcessStruct(Symbols, StringTable, StartAddress, SubName & ".", SubIndex)

                    'Check if element is union
                ElseIf BasicTypeString = "UNION" Then
                    If Symbols(Index).AuxiliaryEntriesNumber <> 0 Then
                        SubIndex = BitConverter.ToUInt32(Symbols(Index + 1).Name, 0) + 2
                    Else
                        SubIndex = 0
                    End If
                    ProcessUnion(Symbols, StringTable, StartAddress, SubName & ".", SubIndex)

                Else
                    'Simple type
                    Dim Variable As VariableStruct
                    With Variable
                        .Name = SubName
                        .Address = StartAddress
                        .Type = BasicTypeString
                        .Mask = 0
                    End With
                    Variables.Add(Variable)

                End If
                ' Steps past the member and its auxiliary entries, landing on the next member or
                ' on the storage class 102 entry that ends the loop.
                Index += 1 + Symbols(Index).AuxiliaryEntriesNumber
            Loop While (Not Symbols(Index).StorageClass = 102)
            ' Both exit paths remove the tag index. This one follows a completed member walk; the
            ' later one covers a first entry that is not a union member.
            ActiveTags.Remove(TagIndex)
            Return False
        End If
        ActiveTags.Remove(TagIndex)
    End Function

    ''' <summary>
    ''' Parses the file and appends its global variables to Variables, which this method does not
    ''' clear, so repeated calls accumulate entries. It returns False on success and True when the
    ''' file is missing, a header or the symbol table size is rejected, or any exception occurs. The
    ''' whole symbol table is loaded before processing because structure and union expansion jumps
    ''' to arbitrary indices.
    ''' </summary>
    Public Function ReadCoffFile(ByVal Path As String) As Boolean
        Dim SymbolName As String = ""
        Dim BasicTypeString As String = ""
        Dim DerivedTypeString1 As String = ""
        Dim DerivedTypeString2 As String = ""
        Dim ElementTypeString As String = ""
        Dim ElementDerivedTypeString As String = ""

        'Check if file exists
        If System.IO.File.Exists(Path) Then
            Dim objBinaryReader As System.IO.BinaryReader = Nothing
            Try
                ' Reset so that indices left by an expansion interrupted in an earlier call cannot
                ' block tags in this file.
                ActiveTags.Clear()
                objBinaryReader = New System.IO.BinaryReader(System.IO.File.OpenRead(Path))

                'Read Coff File header
                Dim FileHeader As FileHeaderStruct
                ' ReadFileHeader has already shown its own message when it returns True.
                If ReadFileHeader(objBinaryReader, FileHeader) Then
                    objBinaryReader.Close()
                    Return True
                End If

                'Check if there is optional file header and check the size.
                If FileHeader.OptionalHeaderLength <> 0 Then
                    ' A nonzero length other than 28 is rejected because only the 28-byte layout
                    ' is decoded. A length of 0 goes straight to the section headers.
                    If FileHeader.OptionalHeaderLength = OptionalFileHeaderLength Then
                        'Read opional file header
                        Dim OptionalFileHeader As OptionalFileHeaderStruct
                        ' Reading the optional header also moves the stream to where the section
                        ' headers begin.
                        ReadOptionalFileHeader(objBinaryReader, OptionalFileHeader)
                    Else
                        objBinaryReader.Close()
                        MsgBox("Wrong optional file header length!")
                        Return True
                    End If
                End If

                'Read Coff Section Headers
                Dim SectionHeaderData(FileHeader.SectionNumber - 1) As SectionHeaderStruct
                ' Section headers are read back to back from the current position. With
                ' SectionNumber 0 the array bound is -1 and this loop does not run.
                For i As Integer = 0 To FileHeader.SectionNumber - 1
                    ReadSectionHeader(objBinaryReader, SectionHeaderData(i))
                Next

                'Read symbol table
                'The symbol table has to fit inside the file
                If CLng(FileHeader.SymbolTableStartAddress) + CLng(FileHeader.SymbolTableEntryNumber) * SymbolEntryLength > objBinaryReader.BaseStream.Length Then
                    objBinaryReader.Close()
                    MsgBox("Wrong symbol table size!")
                    Return True
                End If
                Dim Symbols(FileHeader.SymbolTableEntryNumber - 1) As SymbolEntryStruct
                ' Seeks explicitly because the symbol table's position does not depend on where
                ' the section headers ended.
                objBinaryReader.BaseStream.Seek(FileHeader.SymbolTableStartAddress, IO.SeekOrigin.Begin)
                For i As Integer = 0 To FileHeader.SymbolTableEntryNumber - 1
                    ReadSymbolEntry(objBinaryReader, Symbols(i))
                Next

                'Read String table
                Dim StringTable() As Byte
                ' The string table starts right after the last symbol entry. The size check above
                ' keeps this sum within the file length.
                Dim StringTablePosition As UInt32 = FileHeader.SymbolTableStartAddress + FileHeader.SymbolTableEntryNumber * SymbolEntryLength
                ReadStringtable(objBinaryReader, StringTable, StringTablePosition)

                'process symbol table
                For i As Integer = 0 To FileHeader.SymbolTableEntryNumber - 1
                    'Skip section names and other non variable regions
                    If (Symbols(i).TypeSpecification And &HF) = 0 Or (Symbols(i).TypeSpecification And &H30) = &H20 Or Symbols(i).StorageClass = 103 Or Symbols(i).StorageClass = 6 Or Symbols(i).StorageClass = 3 Then
                        ' Skipped entries are void basic types, symbols whose bits 4-5 equal 2,
                        ' and storage classes 103, 6 and 3. Only one auxiliary entry is stepped
                        ' over here; the For loop's own increment then moves past the symbol
                        ' itself.
                        If Symbols(i).AuxiliaryEntriesNumber > 0 Then
                            i += 1
                        End If
                        Continue For
                    End If
                    ' One leading underscore is already gone at this point, so the StartsWith
                    ' check below matches names that began with two underscores.
                    SymbolName = GetSymbolName(Symbols(i), StringTable)

                    'Skip compiler generated symbols
                    If SymbolName.Contains("$$") Or SymbolName.StartsWith("_") Then
                        ' Skipped the same way as above, stepping over at most one auxiliary
                        ' entry.
                        If Symbols(i).AuxiliaryEntriesNumber > 0 Then
                            i += 1
                        End If
                        Continue For
                    End If

                    'Collect symbol informations
                    If Symbols(i).StorageClass = 2 Then

                        ' Only storage class 2 symbols become variables. Other classes fall
                        ' through to the auxiliary skip at the bottom.
                        BasicTypeString = GetTypeString(Symbols(i))
                        DerivedTypeString1 = GetDerivedTypeSpec1(Symbols(i))
                        DerivedTypeString2 = GetDerivedTypeSpec2(Symbols(i))

                        'Check if symbol is pointer
                        If DerivedTypeString1 = "PTR" Then
                            'create global variable
                            Dim Variable As VariableStruct
                            With Variable
                                .Name = SymbolName
                                ' A global's Value is used directly as its address, with no
                                ' division by 16 as is done for member offsets.
                                .Address = Symbols(i).Value
                                .Type = BasicTypeString & "*"
                                .Mask = 0
                            End With
                            Variables.Add(Variable)

                            'Check if symbol is array
                        ElseIf DerivedTypeString1 = "ARRAY" Then
                            Dim TempAddress As UInt32 = Symbols(i).Value
                            Dim ElementCount As UInt32 = 0
                            Dim ElementSize As UInt32 = 0
                            Dim ElementType As UInt32 = 0
                            Dim Dimension As UInt32 = 0
                            'Gather arrey informations (element count, element size, element type)
                            'if Symbols(Index).AuxiliaryEntriesNumber = 0 then ths is an array element
                            If Symbols(i).AuxiliaryEntriesNumber <> 0 Then
                                ' The auxiliary entry is the next array slot. For example, a Value
                                ' of 5 gives 5 elements with Dimension 0 (one-dimensional), and a
                                ' size of 160 gives 160 / 16 / 5 = 2 per element.
                                ElementCount = Symbols(i + 1).Value And &HFFFF
                                ElementSize = BitConverter.ToUInt32(Symbols(i + 1).Name, 4) / 16 / ElementCount
                                ElementType = BitConverter.ToUInt32(Symbols(i + 1).Name, 0)
                                Dimension = (Symbols(i + 1).Value And &HFFFF0000) >> 16
                                ElementTypeString = BasicTypeString
                                ElementDerivedTypeString = DerivedTypeString2
                            Else
                                ElementCount = 0
                                ElementSize = 0
                                ElementType = 0
                                Dimension = 0
                            End If
                            ProcessArray(ElementCount, ElementSize, ElementType, TempAddress, ElementTypeString, ElementDerivedTypeString, SymbolName, Dimension)

                            'Check if element is structure
                        ElseIf BasicTypeString = "STRUCT" Then
                            Dim TempAddress As UInt32 = Symbols(i).Value
                            Dim SubIndex As UInt32 = 0
                            If Symbols(i).AuxiliaryEntriesNumber <> 0 Then
                                ' As in ProcessStruct, bytes 0-3 of the auxiliary entry index the
                                ' tag entry, and adding 2 reaches its first member.
                                SubIndex = BitConverter.ToUInt32(Symbols(i + 1).Name, 0) + 2
                            Else
                                SubIndex = 0
                            End If
                            ProcessStruct(Symbols, StringTable, TempAddress, SymbolName & ".", SubIndex)

                            'Check if element is union
                        ElseIf BasicTypeString = "UNION" Then
                            Dim TempAddress As UInt32 = Symbols(i).Value
                            Dim SubIndex As UInt32 = 0
                            If Symbols(i).AuxiliaryEntriesNumber <> 0 Then
                                SubIndex = BitConverter.ToUInt32(Symbols(i + 1).Name, 0) + 2
                            Else
                                SubIndex = 0
                            End If
                            ProcessUnion(Symbols, StringTable, TempAddress, SymbolName & ".", SubIndex)

                        Else
                            'Create global variable
                            Dim Variable As VariableStruct
                            With Variable
                                .Name = SymbolName
                                .Address = Symbols(i).Value
                                .Type = BasicTypeString
                                .Mask = 0
                            End With
                            Variables.Add(Variable)
                        End If
                    End If

                    ' Every symbol that reaches this point steps over one auxiliary entry when it
                    ' has one, so the next iteration lands on a symbol entry and not on auxiliary
                    ' data.
                    If Symbols(i).AuxiliaryEntriesNumber > 0 Then
                        i += 1
                    End If
                Next
                ' Closed here on success; the catch below closes it on any failure after the
                ' reader was opened.
                objBinaryReader.Close()

            Catch e As Exception
                ' Any exception from decoding or recursion ends the read with True. Variables
                ' added before the failure remain in Variables.
                If objBinaryReader IsNot Nothing Then objBinaryReader.Close()
                MsgBox("Error at coff file reading.")
                Return True
            End Try
        Else
            ' A missing file returns True without showing a message.
            Return True
        End If
        Return False
    End Function
End Class
