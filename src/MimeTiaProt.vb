Module MimeTiaProt
    '-- The 256 byte array sequence for low bytes of protocol checksum result ---'
    Private ReadOnly auchCRCLo As Byte() = New Byte(255) {&H0, &HC0, &HC1, &H1, &HC3, &H3, &H2, _
                                                           &HC2, &HC6, &H6, &H7, &HC7, &H5, _
                                                           &HC5, &HC4, &H4, &HCC, &HC, &HD, _
                                                           &HCD, &HF, &HCF, &HCE, &HE, &HA, _
                                                           &HCA, &HCB, &HB, &HC9, &H9, &H8, _
                                                           &HC8, &HD8, &H18, &H19, &HD9, &H1B, _
                                                           &HDB, &HDA, &H1A, &H1E, &HDE, &HDF, &H1F, _
                                                           &HDD, &H1D, &H1C, &HDC, &H14, &HD4, _
                                                           &HD5, &H15, &HD7, &H17, &H16, &HD6, &HD2, _
                                                           &H12, &H13, &HD3, &H11, &HD1, &HD0, &H10, _
                                                           &HF0, &H30, &H31, &HF1, &H33, &HF3, &HF2, _
                                                           &H32, &H36, &HF6, &HF7, &H37, &HF5, &H35, _
                                                           &H34, &HF4, &H3C, &HFC, &HFD, &H3D, _
                                                           &HFF, &H3F, &H3E, &HFE, &HFA, &H3A, &H3B, _
                                                           &HFB, &H39, &HF9, &HF8, &H38, &H28, &HE8, _
                                                           &HE9, &H29, &HEB, &H2B, &H2A, &HEA, &HEE, _
                                                           &H2E, &H2F, &HEF, &H2D, &HED, &HEC, &H2C, _
                                                           &HE4, &H24, &H25, &HE5, &H27, &HE7, &HE6, _
                                                           &H26, &H22, &HE2, &HE3, &H23, &HE1, &H21, _
                                                           &H20, &HE0, &HA0, &H60, &H61, &HA1, _
                                                           &H63, &HA3, &HA2, &H62, &H66, &HA6, &HA7, _
                                                           &H67, &HA5, &H65, &H64, &HA4, &H6C, &HAC, _
                                                           &HAD, &H6D, &HAF, &H6F, &H6E, &HAE, &HAA, _
                                                           &H6A, &H6B, &HAB, &H69, &HA9, &HA8, &H68, _
                                                           &H78, &HB8, &HB9, &H79, &HBB, &H7B, _
                                                           &H7A, &HBA, &HBE, &H7E, &H7F, &HBF, &H7D, _
                                                           &HBD, &HBC, &H7C, &HB4, &H74, &H75, _
                                                           &HB5, &H77, &HB7, &HB6, &H76, &H72, &HB2, _
                                                           &HB3, &H73, &HB1, &H71, &H70, &HB0, &H50, _
                                                           &H90, &H91, &H51, &H93, &H53, &H52, &H92, _
                                                           &H96, &H56, &H57, &H97, &H55, &H95, &H94, _
                                                           &H54, &H9C, &H5C, &H5D, &H9D, &H5F, &H9F, _
                                                           &H9E, &H5E, &H5A, &H9A, &H9B, &H5B, &H99, _
                                                           &H59, &H58, &H98, &H88, &H48, &H49, &H89, _
                                                           &H4B, &H8B, &H8A, &H4A, &H4E, &H8E, &H8F, _
                                                           &H4F, &H8D, &H4D, &H4C, &H8C, &H44, &H84, _
                                                           &H85, &H45, &H87, &H47, &H46, &H86, &H82, _
                                                           &H42, &H43, &H83, &H41, &H81, &H80, &H40}

    '-- The 256 byte array sequence for high bytes of protocol checksum result --'

    Private ReadOnly auchCRCHi As Byte() = New Byte(255) {&H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                           &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                           &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                           &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                           &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                           &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                           &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                           &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                           &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                           &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                           &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                           &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                           &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                           &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                           &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                           &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40}

    ''' <summary>
    ''' 1025 bytes, indices 0..1024, shared by every outgoing frame and the incoming reply.
    ''' MimeTia_address is the fill level.
    ''' </summary>
    Public MimeTia_buffer(1024) As Byte
    Public MimeTia_address As Integer = 0
    ''' <summary>
    ''' Running checksum. Every frame resets it to &amp;HFFFF before its first byte.
    ''' </summary>
    Public MimeTia_chksum As Integer = &HFFFF
    Public MimeTia_key As Byte = 0
    Public MimeTia_DSP_nr As Integer
    ''' <summary>
    ''' How long receive waits for a whole answer, in milliseconds.
    ''' </summary>
    Public Receive_timeout As UInt32 = 5500

    '#######################################################################
    Public Const STX As Integer = &H3C
    ''' <summary>
    ''' XDT is the Xor mask for escaped bytes. None of the escaped results &amp;H0C, &amp;H0D and
    ''' &amp;H0E is itself a framing byte.
    ''' </summary>
    Public Const DLE As Integer = &H3D
    Public Const ETX As Integer = &H3E
    Public Const XDT As Integer = &H30

    Public Const BOOT_SEND_API As Integer = &H2

    Public Const BOOT_RD As Integer = &H16
    Public Const BOOT_WR As Integer = &H20
    Public Const BOOT_CLR_SECT As Integer = &H53
    Public Const BOOT_CLR_EEP As Integer = &H58
    Public Const BOOT_RD_FLASH As Integer = &H5A
    Public Const BOOT_PRGM As Integer = &H5F

    Public Const MON_MB_READ As Integer = &H60
    Public Const MON_MB_WRITE As Integer = &H61

    Public Const MON_REBOOT As Integer = &H80
    Public Const MON_PING As Integer = &H99
    Public Const MON_PING_APP_RUN As Integer = &H0
    Public Const MON_PING_BOOT_RUN_CHK_OK As Integer = &H1
    Public Const MON_PING_BOOT_RUN_CHK_NOK As Integer = &H2
    Public Const MON_PING_FLASHAPI_RUN As Integer = &H3

    Public Const BOOT_AUTOBAUD As Integer = &H41
    Public Const BOOT_KEY As Integer = &H8AA
    '#######################################################################


    Public Const API_SEND As Integer = 0
    Public Const SW_SEND As Integer = 1

    ''' <summary>
    ''' Packet size in 16-bit words, so a full packet carries 512 data bytes.
    ''' </summary>
    Public Const PACKAGE_SIZE As Integer = &H100

    ''' <summary>
    ''' Raw write with no escaping and no checksum update. It is used for the STX and ETX markers
    ''' and by receive. There is no bounds check, so MimeTia_address must stay below 1025, the length
    ''' of MimeTia_buffer.
    ''' </summary>
    Public Sub push_data(ByVal data As Byte)
        MimeTia_buffer(MimeTia_address) = data And &HFF
        MimeTia_address += 1
    End Sub

    ''' <summary>
    ''' Escapes STX, ETX and DLE as DLE followed by the byte Xor &amp;H30, e.g. &amp;H3C becomes
    ''' &amp;H3D &amp;H0C. These three bytes then never appear inside a frame body. The checksum
    ''' always covers the unescaped byte.
    ''' </summary>
    Public Sub push_datadle(ByVal data As Byte)
        Select Case data
            Case STX
                push_data(DLE)
                push_data(data Xor XDT)
            Case ETX
                push_data(DLE)
                push_data(data Xor XDT)
            Case DLE
                push_data(DLE)
                push_data(data Xor XDT)
            Case Else
                push_data(data)
        End Select
        calc_chksum(MimeTia_chksum, data)
    End Sub

    ''' <summary>
    ''' One table-driven step of the 16-bit checksum. sbyte1 is bits 8..15 and sbyte2 is bits 0..7,
    ''' e.g. &amp;H1234 splits into &amp;H12 and &amp;H34. Every frame starts from &amp;HFFFF.
    ''' </summary>
    Public Sub calc_chksum(ByRef chksum As Integer, ByVal data As Byte)
        Dim sbyte1 As Byte = CType((chksum >> 8) And &HFF, Byte)
        Dim sbyte2 As Byte = CType(chksum And &HFF, Byte)
        Dim ui As Byte = 0

        ui = sbyte2 Xor data
        sbyte2 = sbyte1 Xor auchCRCHi(ui)
        sbyte1 = auchCRCLo(ui)
        chksum = sbyte1 * 256 + sbyte2

    End Sub


    ''' <summary>
    ''' Sends every memory segment whose start address is at or above offset, in packets of up to
    ''' 256 16-bit words. Each word goes high byte first. Returns True at the first packet that
    ''' fails and False once all packets are answered.
    ''' </summary>
    Public Function Send_PRG(ByVal DSP_nr As UInt32, ByVal Type As UInt32, ByVal Memory As DSP_Memory, ByVal offset As UInt32) As Boolean
        Dim ending As UInt32
        Dim packnumber As UInt32 = 0

        For i As Integer = 0 To Memory.Start_Addresses.Count - 1
            Dim act_addr As UInt32 = Memory.Start_Addresses(i)
            ending = Memory.End_Addresses(i)

            ' A segment starting below offset is skipped whole, not trimmed.
            If act_addr >= offset Then
                For j As UInt32 = act_addr To ending Step PACKAGE_SIZE
                    ' Full packages of 256 words, and the rest in the last one.
                    Dim count As UInt32 = ending - j + 1
                    If j + PACKAGE_SIZE <= ending Then count = PACKAGE_SIZE
                    Dim data(count - 1) As UInt16
                    For cnt As UInt32 = 0 To count - 1
                        data(cnt) = Memory.Buffer(j + cnt)
                    Next
                    ' Only the low byte of the packet counter is sent, so it wraps after 255. The
                    ' counter keeps running across segments.
                    If Send_Package(DSP_nr, Type, j, count, packnumber, data, 2) Then
                        Return True
                    End If
                    packnumber += 1
                Next

            End If

        Next
    End Function

    ''' <summary>
    ''' Sends one package of count units from data() at address and reads its answer. Each unit
    ''' goes high byte first in unit_bytes bytes: 2 for the DSPs' 16-bit words, 1 for a byte image.
    ''' Returns True when the send or the answer fails.
    ''' </summary>
    Public Function Send_Package(ByVal DSP_nr As UInt32, ByVal Type As UInt32, ByVal address As UInt32, ByVal count As UInt32, ByVal packnumber As UInt32, ByVal data() As UInt16, ByVal unit_bytes As UInt32) As Boolean
        ' Length is four address bytes plus the units: 256 words give &H0204 = 516, 64 words give
        ' 4 + 128 = 132, sent as &H00 &H84.
        Dim lnt As UInt32 = 4 + count * unit_bytes

        MimeTia_address = 0
        MimeTia_chksum = &HFFFF

        push_data(STX)
        push_datadle(CType(DSP_nr And &HFF, Byte))

        Select Case Type

            Case API_SEND
                push_datadle(BOOT_SEND_API)

            Case SW_SEND
                push_datadle(BOOT_PRGM)
        End Select

        push_datadle(CType((packnumber And &HFF), Byte))
        push_datadle(CType((lnt >> 8) And &HFF, Byte))
        push_datadle(CType(lnt And &HFF, Byte))

        ' Word address, most significant byte first.
        push_datadle(CType((address >> 24) And &HFF, Byte))
        push_datadle(CType((address >> 16) And &HFF, Byte))
        push_datadle(CType((address >> 8) And &HFF, Byte))
        push_datadle(CType((address >> 0) And &HFF, Byte))

        For cnt As UInt32 = 0 To count - 1
            If unit_bytes = 2 Then push_datadle(CType((data(cnt) >> 8) And &HFF, Byte))
            push_datadle(CType(data(cnt) And &HFF, Byte))
        Next

        ' Copy the checksum before appending it. push_datadle keeps feeding MimeTia_chksum, so
        ' reading it after the first byte would send a different value. The low byte goes first,
        ' which is the order the receiver's zero check relies on.
        Dim chksum As UInt32 = MimeTia_chksum
        push_datadle(CType(chksum And &HFF, Byte))
        push_datadle(CType((chksum >> 8) And &HFF, Byte))

        push_data(ETX)
        ' True means failure. OrElse reads no reply after a failed send. receive(0) is the first
        ' element of the reply array, which MSG_Handler leaves at zero for a program packet.
        Return send() OrElse (receive(0) <> 0)
    End Function

    ''' <summary>
    ''' Reads count words from address with BOOT_RD_FLASH. The request carries the address most
    ''' significant byte first and the word count high byte first; the answer carries the words.
    ''' </summary>
    Public Function Read_Flash(ByVal DSP_nr As UInt32, ByVal address As UInt32, ByVal count As UInt32) As UInt32()
        MimeTia_chksum = &HFFFF
        MimeTia_address = 0
        push_data(STX)
        push_datadle(CType(DSP_nr And &HFF, Byte))
        push_datadle(BOOT_RD_FLASH)
        ' Packet number 0, then length 0006: four address bytes and two count bytes.
        push_datadle(0)
        push_datadle(0)
        push_datadle(6)
        push_datadle(CType((address >> 24) And &HFF, Byte))
        push_datadle(CType((address >> 16) And &HFF, Byte))
        push_datadle(CType((address >> 8) And &HFF, Byte))
        push_datadle(CType(address And &HFF, Byte))
        push_datadle(CType((count >> 8) And &HFF, Byte))
        push_datadle(CType(count And &HFF, Byte))

        Dim chksum As UInt32 = MimeTia_chksum
        push_datadle(CType(chksum And &HFF, Byte))
        push_datadle(CType((chksum >> 8) And &HFF, Byte))
        push_data(ETX)
        If send() Then
            Throw New IO.IOException("Error in sending !")
        End If
        Return receive()
    End Function

    Public Function Erase_Flash(ByVal DSP_nr As UInt32, ByVal sector As UInt32) As Boolean
        MimeTia_chksum = &HFFFF
        MimeTia_address = 0
        push_data(STX)
        push_datadle(CType(DSP_nr And &HFF, Byte))
        push_datadle(BOOT_CLR_SECT)
        ' Packet number 0, then length 0001: one payload byte, the sector number.
        push_datadle(0)
        push_datadle(0)
        push_datadle(1)
        push_datadle(CType(sector And &HFF, Byte))

        ' Captured before appending, for the same reason as in Send_PRG.
        Dim chksum As UInt32 = MimeTia_chksum
        push_datadle(CType(chksum And &HFF, Byte))
        push_datadle(CType((chksum >> 8) And &HFF, Byte))
        push_data(ETX)
        If send() OrElse (receive(0) <> 0) Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function Ping(ByVal DSP_nr As UInt32) As UInt32
        MimeTia_chksum = &HFFFF
        MimeTia_address = 0
        push_data(STX)
        push_datadle(CType(DSP_nr And &HFF, Byte))
        push_datadle(MON_PING)
        ' Packet number 0 and length 0: no payload.
        push_datadle(0)
        push_datadle(0)
        push_datadle(0)

        Dim chksum As UInt32 = MimeTia_chksum
        push_datadle(CType(chksum And &HFF, Byte))
        push_datadle(CType((chksum >> 8) And &HFF, Byte))
        push_data(ETX)
        If send() Then
            Throw New IO.IOException("Error in sending !")
        Else
            ' Returns the ping status byte. A ping reply whose length is not 1 throws in
            ' MSG_Handler.
            Return receive(0)
        End If

    End Function
    Public Function Reboot(ByVal DSP_nr As UInt32) As Boolean
        MimeTia_chksum = &HFFFF
        MimeTia_address = 0
        push_data(STX)
        push_datadle(CType(DSP_nr And &HFF, Byte))
        push_datadle(MON_REBOOT)
        push_datadle(0)
        push_datadle(0)
        push_datadle(0)

        Dim chksum As UInt32 = MimeTia_chksum
        push_datadle(CType(chksum And &HFF, Byte))
        push_datadle(CType((chksum >> 8) And &HFF, Byte))
        push_data(ETX)
        If send() Then
            Return True
        End If
        ' No reply is read. The 1 s pause happens only after a successful send.
        System.Threading.Thread.Sleep(1000)
        Return False
    End Function
    Public Function Start_API(ByVal DSP_nr As UInt32) As Boolean
        MimeTia_chksum = &HFFFF
        MimeTia_address = 0
        push_data(STX)

        push_datadle(CType(DSP_nr, Byte))
        push_datadle(BOOT_SEND_API)

        push_datadle(0)
        push_datadle(0)
        push_datadle(0)

        Dim chksum As UInt32 = MimeTia_chksum
        push_datadle(CType(chksum And &HFF, Byte))
        push_datadle(CType((chksum >> 8) And &HFF, Byte))
        push_data(ETX)
        If send() Then
            Return True
        Else
            System.Threading.Thread.Sleep(1000)
            Return False
        End If
    End Function

    Public Function MB_Read(ByVal DSP_nr As UInt32, ByVal MB_addresses() As UInt32, ByVal Count As UInt32) As UInt32()
        ' Payload length 3: two address bytes and one count byte. Only MB_addresses(0) is sent.
        Dim lnt As Integer = 3

        MimeTia_chksum = &HFFFF
        MimeTia_address = 0
        push_data(STX)
        push_datadle(CType(DSP_nr, Byte))
        push_datadle(MON_MB_READ)
        push_datadle(0)
        push_datadle(CType((lnt >> 8) And &HFF, Byte))
        push_datadle(CType((lnt) And &HFF, Byte))

        push_datadle(CType((MB_addresses(0) >> 8) And &HFF, Byte))
        push_datadle(CType((MB_addresses(0)) And &HFF, Byte))
        push_datadle(CType(Count, Byte))

        Dim chksum As UInt32 = MimeTia_chksum
        push_datadle(CType(chksum And &HFF, Byte))
        push_datadle(CType((chksum >> 8) And &HFF, Byte))
        push_data(ETX)

        If send() Then
            Throw New IO.IOException("Error in sending !")

        End If
        Return receive()
    End Function

    Public Function MB_Write(ByVal DSP_nr As UInt32, ByVal MB_addresses() As UInt32, ByVal MB_datas() As UInt32, ByVal Count As UInt32) As UInt32()
        ' Seven payload bytes per register: two address bytes, the constant 2 and four data bytes,
        ' so Count = 3 gives 21. MB_addresses and MB_datas need at least Count entries.
        Dim lnt As Integer = Count * 7

        MimeTia_chksum = &HFFFF
        MimeTia_address = 0
        push_data(STX)
        push_datadle(CType(DSP_nr, Byte))
        push_datadle(MON_MB_WRITE)
        push_datadle(0)
        push_datadle(CType((lnt >> 8) And &HFF, Byte))
        push_datadle(CType((lnt) And &HFF, Byte))

        For i As Integer = 0 To Count - 1
            push_datadle(CType((MB_addresses(i) >> 8) And &HFF, Byte))
            push_datadle(CType((MB_addresses(i)) And &HFF, Byte))
            push_datadle(2)
            ' Data value, most significant byte first.
            push_datadle(CType((MB_datas(i) >> 24) And &HFF, Byte))
            push_datadle(CType((MB_datas(i) >> 16) And &HFF, Byte))
            push_datadle(CType((MB_datas(i) >> 8) And &HFF, Byte))
            push_datadle(CType((MB_datas(i)) And &HFF, Byte))
        Next
        Dim chksum As UInt32 = MimeTia_chksum
        push_datadle(CType(chksum And &HFF, Byte))
        push_datadle(CType((chksum >> 8) And &HFF, Byte))
        push_data(ETX)

        If send() Then
            Throw New IO.IOException("Error in sending !")

        End If
        Return receive()
    End Function

    Public Function Read() As UInt32()
        MimeTia_chksum = &HFFFF
        MimeTia_address = 0
        push_data(STX)
        push_datadle(0)
        push_datadle(&H10)
        push_datadle(0)
        push_datadle(0)
        push_datadle(5)
        push_datadle(0)
        push_datadle(0)
        push_datadle(0)
        push_datadle(&H88)
        push_datadle(2)

        Dim chksum As UInt32 = MimeTia_chksum
        push_datadle(CType(chksum And &HFF, Byte))
        push_datadle(CType((chksum >> 8) And &HFF, Byte))
        push_data(ETX)
        If send() Then
            Throw New IO.IOException("Error in sending !")

        End If
        Return receive()


    End Function
    Private Function send() As Boolean

        ' Callers treat True as a send error. When Write does not return True this function
        ' returns False.
        If GlobalVariables.Port.Write(MimeTia_buffer, 0, MimeTia_address) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Reads one reply frame into MimeTia_buffer, overwriting the frame just sent, and returns what
    ''' MSG_Handler returns. The loop is left only by that Return or by an exception: bad checksum,
    ''' frame over 1025 bytes, or timeout.
    ''' </summary>
    Private Function receive() As UInt32()
        Dim tmp(1000) As Byte, count As Integer
        Dim seq As Integer = 0, dle As Boolean = False, time As UInt32
        Dim End_of_data As Boolean

        '-------------------------------------------------------
        End_of_data = False
        time = 0
        count = 0


        Do

            ' Bytes are processed only if count is nonzero after this call.
            count = 0
            GlobalVariables.Port.Read(tmp, 0, count)

            For i As Integer = 0 To count - 1

                ' State 0 discards everything up to an STX. State 1 collects bytes until an
                ' unescaped ETX. An STX seen in state 1 is stored as data and does not restart the
                ' frame.
                Select Case seq
                    Case 0
                        If (tmp(i) = STX) Then
                            MimeTia_address = 0
                            MimeTia_chksum = &HFFFF
                            dle = False
                            seq = 1
                        End If
                    Case 1
                        If dle Then
                            If MimeTia_address >= MimeTia_buffer.Length Then
                                Throw New IO.IOException("Received frame too long!")
                            End If
                            push_data(CType((tmp(i) Xor XDT), Byte))
                            calc_chksum(MimeTia_chksum, CType((tmp(i) Xor XDT), Byte))
                            dle = False
                        Else
                            ' The local dle hides the constant DLE, so the constant is named in full.
                            If (MimeTiaProt.DLE = tmp(i)) Then
                                dle = True
                            Else
                                ' A valid frame ends with its own checksum, low byte first. Run
                                ' through calc_chksum, those two bytes bring the running value to
                                ' zero, so zero here means the frame arrived intact.
                                If (ETX = tmp(i)) Then
                                    'calculate checksum
                                    If (MimeTia_chksum = 0) Then

                                        Return MSG_Handler()

                                    Else
                                        Throw New ArgumentException("Not valid CRC !")
                                    End If
                                Else
                                    If MimeTia_address >= MimeTia_buffer.Length Then
                                        Throw New IO.IOException("Received frame too long!")
                                    End If
                                    push_data(tmp(i))
                                    calc_chksum(MimeTia_chksum, tmp(i))
                                End If
                            End If
                        End If
                End Select

            Next
            time = time + 1
            System.Threading.Thread.Sleep(50)
            ' UI events run during the wait. A command started from one of them would overwrite
            ' MimeTia_buffer and MimeTia_chksum while this receive is still using them.
            My.Application.DoEvents()
            ' Each pass sleeps 50 ms, so the timeout fires once Receive_timeout ms have passed
            ' without a complete frame.
            If time * 50 > Receive_timeout Then
                Throw New IO.IOException("Receive timeout!")
            End If
        Loop While Not (End_of_data = True)

    End Function


    ''' <summary>
    ''' The Select dispatches on byte 1, bit 7 of byte 0 is masked off, bytes 3..4 give the payload
    ''' length high byte first, and the payload starts at byte 5. The two received checksum bytes
    ''' are also still in the buffer.
    ''' </summary>
    Private Function MSG_Handler() As UInt32()

        Dim tmp(0) As UInt32
        Dim addr As Integer = 0
        Dim DSP_nr As Integer
        Dim command As Integer
        Dim lnt As Integer
        Dim cnt As UInt16
        DSP_nr = MimeTia_buffer(0) And &H7F
        command = MimeTia_buffer(2)

        lnt = MimeTia_buffer(3) * 256 + MimeTia_buffer(4)

        If DSP_nr <> (CType(GlobalVariables.DSP_nr_text, Long) Or &H80) Then
            'DSP return message not correct
        End If

        ' Commands without a body return a one-element array holding 0, which Send_PRG and
        ' Erase_Flash read as success.
        Select Case MimeTia_buffer(1)
            Case BOOT_SEND_API
            Case BOOT_RD
            Case BOOT_WR
            Case MON_REBOOT
            Case MON_PING
                ' A ping reply must carry exactly one status byte, one of the MON_PING_* values,
                ' at offset 5.
                If lnt = 1 Then
                    ReDim tmp(lnt - 1)
                    tmp(0) = MimeTia_buffer(5)
                Else : Throw New ArgumentException("Too many byte received in PING command!")
                End If
            Case BOOT_CLR_SECT
            Case BOOT_CLR_EEP
            Case BOOT_RD_FLASH
                ' The payload is the words read, each high byte first.
                ReDim tmp(lnt \ 2 - 1)
                For addr = 0 To lnt \ 2 - 1
                    tmp(addr) = MimeTia_buffer(5 + 2 * addr) * 256 + MimeTia_buffer(6 + 2 * addr)
                Next
            Case BOOT_PRGM
            Case MON_MB_READ
                ReDim tmp(1)

                ' Byte 7 selects a 16-bit value (1) or a 32-bit value, most significant byte
                ' first. Double arithmetic keeps the 32-bit case from overflowing Integer when
                ' byte 8 is &H80 or more, and the sum never exceeds UInt32.MaxValue. Only the
                ' first value is decoded.
                If MimeTia_buffer(7) = 1 Then
                    tmp(0) = CType(MimeTia_buffer(8) * 256 + MimeTia_buffer(9), UInt32)
                Else : tmp(0) = CType(MimeTia_buffer(8) * 16777216.0 + MimeTia_buffer(9) * 65536.0 + MimeTia_buffer(10) * 256.0 + MimeTia_buffer(11), UInt32)
                End If
            Case MON_MB_WRITE

            Case Else
                ' The message box blocks until it is dismissed, and only then is the exception
                ' raised.
                MsgBox("Rossz parancs!")
                Throw New ArgumentException("Invalid command received!")

        End Select
        Return tmp

    End Function

    ''' <summary>
    ''' How Send_PRG_boot hands the API on: block by block.
    ''' </summary>
    Public Enum DL_type
        Block
    End Enum

    ''' <summary>
    ''' Sends the downloader image to the DSP's ROM serial boot loader, which runs while the boot
    ''' jumper is set. The autobaud character "A" goes first and must come back as its echo. Then
    ''' follows the loader's stream of 16-bit words, each low byte first: the key &amp;H08AA, eight
    ''' reserved words of 0, the entry point (the first block's start, high word then low word),
    ''' every block as its word count, its address (high word, low word) and its words, and a word
    ''' count of 0 at the end. Returns True on failure.
    ''' </summary>
    Public Function boot_send(ByVal Memory As DSP_Memory) As Boolean
        Dim stream As New List(Of Byte)
        Dim echo As Byte = 0
        Dim time As UInt32 = 0
        Try
            GlobalVariables.Port.Clear()
            If GlobalVariables.Port.Write(New Byte() {BOOT_AUTOBAUD}, 0, 1) Then Return True
            ' Read1byte gives 0 while nothing has come, so the loop waits for the first byte.
            Do While echo = 0
                If time * 50 > Receive_timeout Then Return True
                System.Threading.Thread.Sleep(50)
                time += 1
                echo = GlobalVariables.Port.Read1byte()
            Loop
            If echo <> BOOT_AUTOBAUD Then Return True

            push_boot_word(stream, BOOT_KEY)
            For reserved As Integer = 1 To 8
                push_boot_word(stream, 0)
            Next
            push_boot_word(stream, Memory.Start_Addresses(0) >> 16)
            push_boot_word(stream, Memory.Start_Addresses(0) And &HFFFF)
            For i As Integer = 0 To Memory.Start_Addresses.Count - 1
                push_boot_word(stream, Memory.End_Addresses(i) - Memory.Start_Addresses(i) + 1)
                push_boot_word(stream, Memory.Start_Addresses(i) >> 16)
                push_boot_word(stream, Memory.Start_Addresses(i) And &HFFFF)
                For address As UInt32 = Memory.Start_Addresses(i) To Memory.End_Addresses(i)
                    push_boot_word(stream, Memory.Buffer(address))
                Next
            Next
            push_boot_word(stream, 0)
            Return GlobalVariables.Port.Write(stream.ToArray, 0, stream.Count)
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' One word of the boot loader's stream, low byte first.
    ''' </summary>
    Private Sub push_boot_word(ByVal stream As List(Of Byte), ByVal word As UInt32)
        stream.Add(CType(word And &HFF, Byte))
        stream.Add(CType((word >> 8) And &HFF, Byte))
    End Sub

    ''' <summary>
    ''' Hands the API to the downloader that runs after boot_send: every block from offset up as
    ''' API packages, through Send_PRG. Returns True on failure.
    ''' </summary>
    Public Function Send_PRG_boot(ByVal Memory As DSP_Memory, ByVal offset As UInt32, ByVal Type As DL_type) As Boolean
        Try
            Return Send_PRG(MimeTia_DSP_nr, API_SEND, Memory, offset)
        Catch ex As Exception
            Return True
        End Try
    End Function

End Module
