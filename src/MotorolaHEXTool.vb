''' <summary>
''' Converts between Motorola S-record text and a DSP_Memory image whose Buffer holds one 16-bit
''' word per record address, with each contiguous run of words listed as a Start_Addresses and
''' End_Addresses pair. Reader feeds each line two characters at a time through a state machine that
''' rebuilds the words and the run list. Writer walks the runs back out as S2 records between fixed
''' header and trailer lines, formatting fields through CreateHexString. Both public functions
''' return True on failure.
''' </summary>
Module MotorolaHEXTool
    ''' <summary>
    ''' Shared between records in Reader: end_address holds the slot just past the previous record's
    ''' last word, so the next record's address can be compared with it.
    ''' </summary>
    Private start_address As UInt32
    Private end_address As UInt32
    Private Const WAIT_FOR_Sx_CHAR As Integer = 0
    Private Const READ_ROW_LEN As Integer = 1
    Private Const READ_ADDRESS As Integer = 2
    Private Const READ_DATA As Integer = 3
    Private Const READ_CRC As Integer = 4
    Private Const WRITE_HRD As Integer = 0
    Private Const WRITE_DATA As Integer = 1
    Private Const WRITE_ENDOFBLOCK As Integer = 2
    Private Const WRITE_END As Integer = 3
    ''' <summary>
    ''' Words per full data record, that is 30 data bytes.
    ''' </summary>
    Private Const WRITE_ROW_WIDTH As Integer = 15

    ''' <summary>
    ''' Returns True when an exception is thrown or a record's checksum is wrong. Consecutive
    ''' records are merged into one block, stored as a Start/End address pair with an inclusive end.
    ''' </summary>
    Public Function Reader(ByVal objReader As System.IO.StreamReader, ByVal Memory As DSP_Memory) As Boolean
        Dim actual_substring, actual_text As String
        Dim state As Integer = WAIT_FOR_Sx_CHAR
        Dim data_slot, S_number As Integer
        Dim row_length As Double
        Dim crc As UInt32
        Dim high_byte_next, first_address As Boolean
        high_byte_next = True
        first_address = True
        Try
            While objReader.Peek <> -1
                actual_text = objReader.ReadLine
                For counter As Integer = 1 To actual_text.Length Step 2
                    actual_substring = Mid(actual_text, counter, 2)
                    Select Case state
                        Case WAIT_FOR_Sx_CHAR
                            ' S1, S2 and S3 set S_number to the count of address bytes that
                            ' follow, 2, 3 or 4; any other pair, including the S0 and S5 to S9
                            ' types, keeps the reader waiting.
                            Select Case actual_substring.ToUpper
                                Case "S0"
                                    state = WAIT_FOR_Sx_CHAR
                                Case "S1"
                                    S_number = 2
                                    state = READ_ROW_LEN
                                Case "S2"
                                    S_number = 3
                                    state = READ_ROW_LEN
                                Case "S3"
                                    S_number = 4
                                    state = READ_ROW_LEN
                                Case "S4"
                                Case "S5"
                                Case "S6"
                                Case "S7"
                                Case "S8"
                                Case "S9"
                                Case Else
                                    state = WAIT_FOR_Sx_CHAR
                            End Select
                        Case READ_ROW_LEN
                            ' The count covers address, data and checksum bytes; each address and
                            ' data byte takes one off, so a value of 1 marks the next pair as the
                            ' checksum.
                            row_length = CDec("&h" & actual_substring)
                            crc += CDec("&h" & actual_substring)
                            state = READ_ADDRESS
                        Case READ_ADDRESS
                            ' Address bytes come most significant first, each weighted by 256 to
                            ' the power of the bytes still to come; for S2 address 000100 the
                            ' pairs add 0, 256 and 0, giving word slot 256.
                            data_slot += CDec("&h" & actual_substring) * (2 ^ ((S_number - 1) * 8))
                            crc += CDec("&h" & actual_substring)
                            S_number -= 1
                            row_length -= 1
                            ' The file's first record clears the memory and opens a run; a later
                            ' record starting anywhere but end_address closes the previous run at
                            ' end_address minus 1 and opens a new one, while a record starting at
                            ' end_address extends the current run.
                            If S_number = 0 Then
                                start_address = CUInt(data_slot)
                                If first_address Then
                                    Memory.Clear_memory()
                                    Memory.Start_Addresses.Add(start_address)
                                    first_address = False
                                Else
                                    If start_address <> end_address Then
                                        Memory.End_Addresses.Add(end_address - 1)
                                        Memory.Start_Addresses.Add(start_address)
                                    End If
                                End If
                                state = READ_DATA
                            End If
                        Case READ_DATA
                            ' high_byte_next alternates between the high and low byte of a word. It is
                            ' not reset per line, so the pairing carries on across record boundaries.
                            If high_byte_next Then
                                ' data_slot advances only after the low byte, so a word is always
                                ' completed in place before the next slot is used.
                                Memory.Buffer(data_slot) = CDec("&h" & actual_substring) * 256
                                crc += CDec("&h" & actual_substring)
                                row_length -= 1
                                high_byte_next = False
                            Else
                                Memory.Buffer(data_slot) = Memory.Buffer(data_slot) + CDec("&h" & actual_substring)
                                crc += CDec("&h" & actual_substring)
                                data_slot += 1
                                row_length -= 1
                                high_byte_next = True
                            End If
                            ' With count 08, address 000100 and data 12 34 56 78, the count falls
                            ' to 5 after the address, then to 1 after the fourth data byte,
                            ' leaving Buffer(256) = &H1234, Buffer(257) = &H5678 and data_slot at
                            ' 258.
                            If row_length = 1 Then state = READ_CRC
                        Case READ_CRC
                            ' The expected checksum is 255 minus the low byte of the summed count,
                            ' address and data bytes; above, the sum is &H11D, so the record must
                            ' end in E2. Both outcomes reset the sums and move data_slot into
                            ' end_address.
                            If CDec("&h" & actual_substring) = (255 - (crc And &HFF)) Then
                                '' CRC ok
                                crc = 0
                                ' data_slot and crc must start from zero, because the next
                                ' record's address is summed into data_slot.
                                row_length = 0
                                end_address = data_slot
                                data_slot = 0
                            Else
                                ''Mistakes in the crc computation
                                crc = 0
                                row_length = 0
                                end_address = data_slot
                                data_slot = 0
                                ' A mismatch marks the result as failed and stops reading, but
                                ' execution still reaches the lines that close the last run and
                                ' the reader.
                                MsgBox("CRC error!!!")
                                Reader = True
                                Exit While
                            End If
                            state = WAIT_FOR_Sx_CHAR
                    End Select
                Next
            End While
            Memory.End_Addresses.Add(end_address - 1)
            objReader.Close()
        Catch ex As Exception
            objReader.Close()
            Return True
        End Try
        Return Reader
    End Function

    Public Function Writer(ByVal objWriter As System.IO.StreamWriter, ByRef Memory As DSP_Memory) As Boolean
        Dim state As UInt16 = WRITE_HRD
        Dim end_data_slot As UInt32
        Dim row_length As UInt16 = 0
        Dim crc As UInt32 = 0
        Try
            While True
                Select Case state
                    Case WRITE_HRD
                        objWriter.WriteLine("S00600004844521B")
                        state = WRITE_DATA
                    Case WRITE_DATA
                        For blocks As Integer = 0 To Memory.Start_Addresses.Count - 1
                            Dim start_data_slot As UInt32 = Memory.Start_Addresses(blocks)
                            end_data_slot = Memory.End_Addresses(blocks)
                            ' Each run is cut into rows of WRITE_ROW_WIDTH words, a row being full
                            ' only while data_slot + 15 stays within the inclusive end; a run from
                            ' 0 to 20 gives words 0 to 14, then a shorter row with 15 to 20.
                            For data_slot As UInt32 = start_data_slot To end_data_slot Step WRITE_ROW_WIDTH
                                If data_slot + WRITE_ROW_WIDTH <= end_data_slot Then
                                    objWriter.Write("S2")
                                    crc = 0
                                    ' 34 counts 3 address bytes, 30 data bytes and the checksum
                                    ' byte; the address written is the word slot itself, matching
                                    ' how Reader places words.
                                    row_length = 2 * WRITE_ROW_WIDTH + 4
                                    crc += row_length
                                    objWriter.Write(CreateHexString(row_length, 2))
                                    ' The checksum sums the count, the address bytes and both
                                    ' bytes of every word, then takes 255 minus the low byte, as
                                    ' Reader checks.
                                    crc += (data_slot >> 24) And (&HFF)
                                    crc += (data_slot >> 16) And (&HFF)
                                    crc += (data_slot >> 8) And (&HFF)
                                    crc += (data_slot) And (&HFF)
                                    objWriter.Write(CreateHexString(data_slot, 6))
                                    Dim index As UInt32
                                    For index = 0 To WRITE_ROW_WIDTH - 1
                                        objWriter.Write(CreateHexString(Memory.Buffer(data_slot + index), 4))
                                        crc += ((Memory.Buffer(data_slot + index) >> 8) And (&HFF))
                                        crc += (Memory.Buffer(data_slot + index) And (&HFF))
                                    Next
                                    objWriter.WriteLine(CreateHexString(255 - (crc And (&HFF)), 2))
                                Else
                                    objWriter.Write("S2")
                                    crc = 0
                                    ' For words 15 to 20 this is 1 + 2 + 12 + 1 = 16: three
                                    ' address bytes, two bytes per word and the checksum.
                                    row_length = 1 + 2 + (((end_data_slot - data_slot) + 1) * 2) + 1
                                    crc += row_length
                                    objWriter.Write(CreateHexString(row_length, 2))
                                    crc += (data_slot >> 24) And (&HFF)
                                    crc += (data_slot >> 16) And (&HFF)
                                    crc += (data_slot >> 8) And (&HFF)
                                    crc += (data_slot) And (&HFF)
                                    objWriter.Write(CreateHexString(data_slot, 6))
                                    For index As UInt32 = 0 To (end_data_slot - data_slot)
                                        objWriter.Write(CreateHexString(Memory.Buffer(data_slot + index), 4))
                                        crc += ((Memory.Buffer(data_slot + index) >> 8) And (&HFF))
                                        crc += (Memory.Buffer(data_slot + index) And (&HFF))
                                    Next
                                    objWriter.WriteLine(CreateHexString(255 - (crc And (&HFF)), 2))
                                End If
                            Next
                        Next
                        state = WRITE_ENDOFBLOCK
                    Case WRITE_ENDOFBLOCK
                        objWriter.WriteLine("S804000000FB")
                        state = WRITE_END
                    Case WRITE_END
                        Exit While
                End Select
            End While


            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Left-pads the upper-case hex text with zeros to exactly DigitNumber characters, so &amp;H1A3
    ''' with 6 digits gives 0001A3; a value needing more digits shows a message and returns an empty
    ''' string.
    ''' </summary>
    Private Function CreateHexString(ByVal Value As UInt32, ByVal DigitNumber As UInt16) As String
        Dim Text As String = Convert.ToString(Value, 16).ToUpper
        Dim strHex As String = ""
        If Text.Length > DigitNumber Then
            MsgBox("HexDigit is higher than the limit!")
            Return ""
        Else
            For index As Integer = 0 To DigitNumber - Text.Length - 1
                strHex += "0"
            Next
            strHex += Text
            Return strHex
        End If
    End Function

End Module
