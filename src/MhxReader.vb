Module MhxReader
    Dim start_address As UInt32
    Dim end_address As UInt32
    Const WAIT_FOR_Sx_CHAR As Integer = 0
    Const READ_ROW_LEN As Integer = 1
    Const READ_ADDRESS As Integer = 2
    Const READ_DATA As Integer = 3
    Const READ_CRC As Integer = 4
    Public Function Reader(ByVal objReader As System.IO.StreamReader, ByVal Memory As DSP_Memory) As Boolean
        Dim address As Integer
        Dim address_bytes As Integer
        Dim tmp_string As String
        Dim i As Integer
        Dim state As Integer
        Dim sub_field As String
        Dim new_start_address As Boolean
        Dim high_byte_next As Boolean
        Dim row_length As Double
        Dim crc As UInt32

        state = WAIT_FOR_Sx_CHAR
        address_bytes = 0
        address = 0
        row_length = 0
        crc = 0
        high_byte_next = True
        new_start_address = True
        Try
            While objReader.Peek <> -1
                tmp_string = objReader.ReadLine
                ' After the type pair, each two-character pair is read as one hex byte.
                For i = 1 To tmp_string.Length Step 2
                    sub_field = Mid(tmp_string, i, 2)
                    Select Case state
                        Case WAIT_FOR_Sx_CHAR
                            Select Case sub_field.ToUpper
                                Case "S0" 'we should ignore S0 w/ addr 0 - not confirmed, apparently ignored
                                    state = WAIT_FOR_Sx_CHAR
                                Case "S1"
                                    'State is set to READ_ROW_LEN and will be checked on the next "for"
                                    address_bytes = 2
                                    state = READ_ROW_LEN
                                Case "S2"
                                    'State is set to READ_ROW_LEN and will be checked on the next "for"
                                    address_bytes = 3
                                    state = READ_ROW_LEN
                                Case "S3"
                                    'State is set to READ_ROW_LEN and will be checked on the next "for"
                                    address_bytes = 4
                                    state = READ_ROW_LEN
                                Case "S4"
                                    'There should be no S4 in DSP Srecords
                                Case "S5"
                                    'S5 contains num of s1 is ignored
                                Case "S6"
                                    'S6 contains num of s1 is ignored
                                Case "S7"
                                    'S7 new end of file - ignored, we will a wait of end of file
                                Case "S8"
                                    'S8 new end of file - ignored, we will a wait of end of file
                                Case "S9"
                                    'S9 contains old program start address is ignored
                                Case Else
                                    state = WAIT_FOR_Sx_CHAR
                            End Select
                        Case READ_ROW_LEN
                            row_length = CDec("&h" & sub_field)
                            crc += CDec("&h" & sub_field)
                            state = READ_ADDRESS
                        Case READ_ADDRESS
                            ' Address bytes arrive most significant first, so for S2 the bytes 01
                            ' 23 45 give 0x01*65536 + 0x23*256 + 0x45 = 0x012345.
                            address = address + CDec("&h" & sub_field) * Math.Pow(2, (address_bytes - 1) * 8)
                            crc = crc + CDec("&h" & sub_field)
                            address_bytes = address_bytes - 1
                            row_length = row_length - 1
                            If address_bytes = 0 Then
                                start_address = address
                                If new_start_address Then
                                    ' Memory is cleared only at the first data record, so later
                                    ' records add to the same image.
                                    Memory.clear_memory()
                                    Memory.Start_Addresses.Add(start_address)
                                    new_start_address = False
                                Else
                                    ' A new range opens only when this record does not continue at
                                    ' the word after the previous record's last word.
                                    If start_address <> end_address Then
                                        Memory.End_Addresses.Add(end_address - 1)
                                        Memory.Start_Addresses.Add(start_address)
                                    End If
                                End If
                                state = READ_DATA
                            End If
                        Case READ_DATA
                            If high_byte_next Then
                                ' Two data bytes form one 16-bit word with the first byte high, so
                                ' 12 34 stores 0x1234, and the address advances once per word, not
                                ' per byte.
                                Memory.Buffer(address) = CDec("&h" & sub_field) * 16 ^ 2
                                crc = crc + CDec("&h" & sub_field)
                                row_length = row_length - 1
                                high_byte_next = False
                            Else
                                Memory.Buffer(address) = Memory.Buffer(address) + CDec("&h" & sub_field)
                                crc = crc + CDec("&h" & sub_field)
                                address = address + 1
                                row_length = row_length - 1
                                high_byte_next = True
                            End If
                            ' The count includes the checksum byte, so when one byte remains the
                            ' next pair is the checksum.
                            If row_length = 1 Then state = READ_CRC
                        Case READ_CRC
                            ' The checksum is the ones' complement of the low byte of the sum of
                            ' count, address and data bytes; a sum of 0x1F3 expects 0x0C.
                            If CDec("&h" & sub_field) = (&HFFUL And Not crc) Then
                                crc = 0
                                row_length = 0
                                ' This holds the address after the last word, which is why a
                                ' range's end is stored as end_address - 1.
                                end_address = address
                                address = 0
                            Else
                                crc = 0
                                row_length = 0
                                end_address = address
                                address = 0
                                MsgBox("CRC error!!!")
                                Reader = True
                                Exit While
                            End If
                            state = WAIT_FOR_Sx_CHAR
                    End Select
                Next
            End While
            ' Closes the last open range after the file ends or a checksum error stops reading.
            Memory.End_Addresses.Add(end_address - 1)
            objReader.Close()
        Catch exc As Exception
            ' True signals a failure, as does a checksum error above; a normal end returns the
            ' default False.
            Return True
        End Try
    End Function
End Module
