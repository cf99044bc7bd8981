' Converts between Intel HEX text and a DSP_Memory image. The reader is a character-level state
' machine that walks each record field by field and keeps a running checksum. It stores data bytes
' in Memory.Buffer at their full 32-bit address and records each contiguous run as an index-paired
' entry in Start_Addresses and End_Addresses. The writer walks those same paired ranges back out
' as records. Both return False on success and True on failure, and the reader reports its
' failures in a message box.
Imports System.IO

Module IntelHEXTool
    ' Record content
    Const RECORD_DATA_RECORD = "00"
    Const RECORD_END_OF_FILE_RECORD = "01"
    Const RECORD_EXTENDED_SEGMENT_ADDRESS_RECORD = "02"
    Const RECORD_START_SEGMENT_ADDRESS_RECORD = "03"
    Const RECORD_EXTENDED_LINEAR_ADDRESS_RECORD = "04"
    Const RECORD_START_LINEAR_ADDRESS_RECORD = "05"

    ' Record reading
    Const STATE_GET_STARTCHAR = 0
    Const STATE_GET_BYTE_COUNT = 1
    Const STATE_GET_ADDRESS = 2
    Const STATE_GET_RECORD_TYPE = 3
    Const STATE_GET_DATA = 4
    Const STATE_GET_CHECKSUM = 5
    Const STATE_GET_EXTENDED_ADDRESS = 6

    Public Function IntelHEXTool_Reader(ByVal objReader As StreamReader, ByVal Memory As DSP_Memory) As Boolean
        ' Address of the next data byte: the upper 16 bits come from the last extended linear
        ' address record and the lower 16 bits from the record's address field.
        Dim Address_32 As UInt32
        Dim Extended_Address As UInt32
        Dim Next_Address As UInt32
        Dim RecordType As Byte
        Dim States As Integer = STATE_GET_STARTCHAR
        Dim strLine As String
        Dim NumBytesToRead As UInt16 = 1
        Dim strCharacter As String
        Dim ByteCount As UInt16 = 0
        Dim Record_Address As UInt16
        Dim RecordData As Byte
        Dim CheckSum As UInt32
        ' True until the first data record, which clears Memory and opens the first block.
        Dim firstTime As Boolean = True
        Dim Line_position As UInt32 = 0
        Try

            While (objReader.Peek() <> -1)
                strLine = objReader.ReadLine()
                ' Mid is 1-based, so reading starts at the first character. The loop stops once
                ' the position reaches the line length, which still reads the final field because
                ' every record ends with a two-character checksum.
                Line_position = 1
                ' Read line
                While (Line_position < strLine.Length)
                    strCharacter = Mid(strLine, CInt(Line_position), NumBytesToRead)
                    Line_position = Line_position + NumBytesToRead
                    Select Case States
                        Case STATE_GET_STARTCHAR
                            ' ascii : 
                            If (":" <> strCharacter) Then
                                MsgBox("Not valid row start: " & strCharacter)
                                Return True
                            End If
                            NumBytesToRead = 2
                            CheckSum = 0
                            States = STATE_GET_BYTE_COUNT
                            Exit Select
                        Case STATE_GET_BYTE_COUNT

                            ' Length of the data field in bytes; STATE_GET_DATA counts it down to
                            ' zero.
                            ByteCount = Convert.ToUInt16(CDec("&h" & strCharacter))

                            CheckSum += ByteCount
                            NumBytesToRead = 4
                            States = STATE_GET_ADDRESS
                            Exit Select
                        Case STATE_GET_ADDRESS
                            Record_Address = Convert.ToUInt16(CDec("&h" & strCharacter))
                            ' The checksum adds every byte separately, so the 16-bit address
                            ' contributes its high and low bytes.
                            CheckSum += (Record_Address >> 8 And &HFF)
                            CheckSum += Record_Address And &HFF
                            ' Uses whatever extended address is current. For example, after an
                            ' extended address of 0x0001, a record address of 0x0010 gives
                            ' Address_32 = 0x10010.
                            Address_32 = CUInt(Extended_Address * CDbl(65536) + Record_Address)

                            NumBytesToRead = 2
                            States = STATE_GET_RECORD_TYPE
                            Exit Select
                        Case STATE_GET_RECORD_TYPE
                            RecordType = Convert.ToByte(CDec("&h" & strCharacter))
                            CheckSum += RecordType
                            Select Case RecordType
                                Case RECORD_DATA_RECORD

                                    ' The first data record clears Memory and opens the first
                                    ' block. A record that does not start exactly where the last
                                    ' data ended closes that block at Next_Address - 1 and opens a
                                    ' new one. For example, data ending before 0x1000 followed by
                                    ' a record at 0x2000 gives end 0x0FFF and start 0x2000.
                                    If firstTime Then
                                        Memory.Clear_memory()
                                        Memory.Start_Addresses.Add(Address_32)
                                        firstTime = False
                                    ElseIf (Not (Address_32 = Next_Address)) Then
                                        Memory.End_Addresses.Add(Next_Address - 1)
                                        Memory.Start_Addresses.Add(Address_32)
                                    End If

                                    NumBytesToRead = 2
                                    States = STATE_GET_DATA
                                    Exit Select
                                ' End-of-file carries no data, so parsing goes straight to the
                                ' checksum; success is returned only after that checksum passes.
                                Case RECORD_END_OF_FILE_RECORD

                                    NumBytesToRead = 2
                                    States = STATE_GET_CHECKSUM
                                    Exit Select
                                ' Only extended linear address records set upper address bits;
                                ' segment and start address types reach Case Else and abort.
                                Case RECORD_EXTENDED_LINEAR_ADDRESS_RECORD

                                    NumBytesToRead = 4
                                    States = STATE_GET_EXTENDED_ADDRESS
                                    Exit Select
                                Case Else
                                    MsgBox("Not supported record type: " & RecordType.ToString)
                                    Return True
                            End Select
                            Exit Select
                        Case STATE_GET_DATA

                            RecordData = Convert.ToByte(CDec("&h" & strCharacter))
                            CheckSum += RecordData
                            ' Buffer is indexed by the full 32-bit address, with one entry per
                            ' byte.
                            Memory.Buffer(Address_32) = RecordData
                            Address_32 += 1
                            ByteCount -= 1
                            If (ByteCount = 0) Then
                                ' Next_Address is one past the last byte written. It is used both
                                ' to detect gaps and to set block end addresses.
                                Next_Address = Address_32
                                NumBytesToRead = 2
                                States = STATE_GET_CHECKSUM
                            End If
                            Exit Select
                        Case STATE_GET_EXTENDED_ADDRESS

                            ' The four hex digits set the upper 16 bits for every following data
                            ' record until the next such record.
                            Extended_Address = Convert.ToUInt32(CDec("&h" & strCharacter))


                            CheckSum += (Extended_Address >> 8 And &HFF)
                            CheckSum += (Extended_Address And &HFF)
                            NumBytesToRead = 2
                            States = STATE_GET_CHECKSUM
                            Exit Select
                        Case STATE_GET_CHECKSUM

                            ' Adding the checksum byte must bring the low byte of the total to
                            ' zero. For ':00000001FF' the sum is 0x01 + 0xFF = 0x100.
                            CheckSum = Convert.ToUInt32(CheckSum + CDec("&h" & strCharacter))


                            If ((CheckSum And &HFF) = 0) Then
                                If (RECORD_END_OF_FILE_RECORD = RecordType) Then
                                    ' Closes the last open block before returning success.
                                    Memory.End_Addresses.Add(Next_Address - 1)
                                    Return False
                                End If
                                NumBytesToRead = 1
                                States = STATE_GET_STARTCHAR
                            Else
                                MsgBox("Bad row checksum:" & (CheckSum And &HFF))
                                Return True
                            End If
                            Exit Select
                    End Select
                End While
            End While
            ' Reached when the stream ends without an end-of-file record; the last block is closed
            ' the same way.
            Memory.End_Addresses.Add(Next_Address - 1)

        Catch ex As Exception
            ' Malformed hex digits make the conversions throw, which lands here and is reported as
            ' failure.
            MsgBox("Other exception: " & ex.ToString)
            Return True
        End Try

        Return False
    End Function


    ''' <summary>
    ''' Writes Memory's blocks as Intel HEX, the reader's inverse: one byte per address (the low byte
    ''' of each Buffer word), data records of up to 16 bytes that never cross a 64K boundary, an
    ''' extended linear address record wherever the upper 16 address bits change, and the end-of-
    ''' file record. The writer is not closed here. Returns True only when an exception is thrown.
    ''' </summary>
    Public Function IntelHEXTool_Writer(ByVal objWriter As StreamWriter, ByRef Memory As DSP_Memory) As Boolean
        ' Starts at 0, so addresses below 0x10000 get no extended record, matching the reader's
        ' default upper bits of zero.
        Dim Extended_Address As UInt32 = 0
        Dim Address_32 As UInt32
        Dim ByteCount As UInt32
        Dim CheckSum As UInt32
        Dim strLine As String
        Try
            For block As Integer = 0 To Memory.Start_Addresses.Count - 1
                Address_32 = Memory.Start_Addresses(block)
                ' Start_Addresses(i) and End_Addresses(i) bound block i inclusively.
                Do While Address_32 <= Memory.End_Addresses(block)
                    If (Address_32 >> 16) <> Extended_Address Then
                        Extended_Address = Address_32 >> 16
                        ' Checksum of the extended record: count 2 plus type 4 plus the two
                        ' address bytes, then the two's complement. For upper bits 0x0001 the sum
                        ' is 2+4+0+1 = 7, and 256-7 = 0xF9, giving ':020000040001F9'.
                        CheckSum = 2 + 4 + (Extended_Address >> 8) + (Extended_Address And &HFF)
                        objWriter.WriteLine(":02000004" & Extended_Address.ToString("X4") & ((256 - (CheckSum And &HFF)) And &HFF).ToString("X2"))
                    End If
                    ' Example: at 0xFFF8 with a block end of 0x1000F, the three limits are 16,
                    ' 0x18 and 8. Eight bytes are written, and the next record at 0x10000 triggers
                    ' a new extended record.
                    ByteCount = Math.Min(Math.Min(16, Memory.End_Addresses(block) - Address_32 + 1), &H10000 - (Address_32 And &HFFFF))
                    ' Seeds the sum with the count and both address bytes; record type 00 adds
                    ' nothing.
                    CheckSum = ByteCount + ((Address_32 >> 8) And &HFF) + (Address_32 And &HFF)
                    strLine = ":" & ByteCount.ToString("X2") & (Address_32 And &HFFFF).ToString("X4") & RECORD_DATA_RECORD
                    For index As UInt32 = Address_32 To Address_32 + ByteCount - 1
                        CheckSum += Memory.Buffer(index) And &HFF
                        strLine &= (Memory.Buffer(index) And &HFF).ToString("X2")
                    Next
                    ' The final And &HFF turns 256 into 0 when the sum is already a multiple of
                    ' 256.
                    objWriter.WriteLine(strLine & ((256 - (CheckSum And &HFF)) And &HFF).ToString("X2"))
                    Address_32 += ByteCount
                Loop
            Next
            ' Fixed end-of-file record: count 0, address 0, type 01, checksum 0xFF.
            objWriter.WriteLine(":00000001FF")
        Catch ex As Exception
            ' No message is shown here; the caller has to act on the True result.
            Return True
        End Try
        Return False
    End Function

End Module
