''' <summary>
''' Stand-in for a TMS320F28069 board, not a board. It serves one link at a time: it reads MimeTia
''' frames, checks their checksum, keeps a word-addressed flash image and the monitor's variables,
''' and answers as the board's monitor, downloader and flash API would. A link whose first byte is
''' "A" reaches the ROM serial boot loader first. It prints one line per command.
''' </summary>
Public Class Board
    Private Const STX As Byte = &H3C
    Private Const DLE As Byte = &H3D
    Private Const ETX As Byte = &H3E

    ' Flash sector n spans 16K words from &H3F4000 - n * &H4000: A = 0 at the top, H = 7.
    Private Const SECTOR_A As UInt32 = &H3F4000
    Private Const SECTOR_SIZE As UInt32 = &H4000

    ' The states MON_PING answers with.
    Public Const APP_RUN As Byte = 0
    Public Const BOOT_RUN_CHK_OK As Byte = 1
    Public Const BOOT_RUN_CHK_NOK As Byte = 2
    Public Const FLASHAPI_RUN As Byte = 3

    Public Flash As New Dictionary(Of UInt32, UInt16)
    Public Variables As New Dictionary(Of UInt32, UInt32)
    Public State As Byte = APP_RUN
    ''' <summary>
    ''' Every line printed, in order.
    ''' </summary>
    Public Log As New List(Of String)
    Private DownloaderRunning As Boolean
    Private ApiLoaded As Boolean

    Public Sub Run(ByVal listener As TcpListener)
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Try
                    Serve(client.GetStream())
                Catch ex As IOException
                End Try
            End Using
            ' The downloader starts the flash API it received once the link is opened anew.
            If DownloaderRunning And ApiLoaded Then
                State = FLASHAPI_RUN
                DownloaderRunning = False
            End If
            Print("link closed")
        Loop
    End Sub

    Private Sub Serve(ByVal link As Stream)
        Dim frame As New List(Of Byte)
        Dim inFrame As Boolean = False
        Dim escaped As Boolean = False
        Dim data As Integer = link.ReadByte()
        If data = &H41 Then
            link.WriteByte(&H41)
            DownloaderRunning = BootLoad(link)
            data = link.ReadByte()
        End If
        Do While data <> -1
            If data = STX Then
                frame.Clear()
                inFrame = True
                escaped = False
            ElseIf Not inFrame Then
            ElseIf escaped Then
                frame.Add(CByte(data Xor &H30))
                escaped = False
            ElseIf data = DLE Then
                escaped = True
            ElseIf data = ETX Then
                inFrame = False
                Handle(link, frame)
            Else
                frame.Add(CByte(data))
            End If
            data = link.ReadByte()
        Loop
    End Sub

    ''' <summary>
    ''' The ROM loader's stream, 16-bit words low byte first: key, eight reserved words, entry
    ''' point, then blocks of count, address and words up to a count of 0.
    ''' </summary>
    Private Function BootLoad(ByVal link As Stream) As Boolean
        If ReadWord(link) <> &H8AA Then
            Print("boot loader: wrong key")
            Return False
        End If
        For reserved As Integer = 1 To 8
            ReadWord(link)
        Next
        Dim entry As UInt32 = CUInt(ReadWord(link)) << 16
        entry = entry Or CUInt(ReadWord(link))
        Dim words As Integer = 0
        Dim count As Integer = ReadWord(link)
        Do While count <> 0
            Dim address As UInt32 = CUInt(ReadWord(link)) << 16
            address = address Or CUInt(ReadWord(link))
            For i As UInt32 = 0 To CUInt(count - 1)
                Flash(address + i) = CUShort(ReadWord(link))
            Next
            words += count
            count = ReadWord(link)
        Loop
        Print("boot loader: downloader of " & words & " words, entry 0x" & Hex(entry))
        Return True
    End Function

    Private Function ReadWord(ByVal link As Stream) As Integer
        Dim low As Integer = link.ReadByte()
        Dim high As Integer = link.ReadByte()
        If high < 0 Then Throw New IOException("link closed inside the boot stream")
        Return high * 256 + low
    End Function

    Private Sub Handle(ByVal link As Stream, ByVal frame As List(Of Byte))
        If frame.Count < 7 OrElse Crc(frame) <> 0 OrElse frame.Count <> 7 + frame(3) * 256 + frame(4) Then
            Print("frame dropped: bad checksum or length")
            Return
        End If
        Dim command As Byte = frame(1)
        Dim payload As List(Of Byte) = frame.GetRange(5, frame.Count - 7)
        Dim answer As New List(Of Byte)
        Select Case command
            Case &H99
                answer.Add(State)
                Print("MON_PING: state " & State)
            Case &H80
                ' No answer. The boot's check passes when the flash holds a program.
                State = If(Flash.Count > 0, BOOT_RUN_CHK_OK, BOOT_RUN_CHK_NOK)
                Print("MON_REBOOT")
                Return
            Case &H2
                If payload.Count = 0 Then
                    ' Start_API: no answer.
                    State = FLASHAPI_RUN
                    Print("Start_API")
                    Return
                End If
                ApiLoaded = True
                Store("BOOT_SEND_API", payload)
            Case &H5F
                Store("BOOT_PRGM", payload)
            Case &H53
                Dim first As UInt32 = SECTOR_A - payload(0) * SECTOR_SIZE
                For address As UInt32 = first To first + SECTOR_SIZE - 1UI
                    Flash.Remove(address)
                Next
                Print("BOOT_CLR_SECT: sector " & payload(0) & " at 0x" & Hex(first) & " erased")
            Case &H5A
                Dim address As UInt32 = Address32(payload)
                Dim count As Integer = payload(4) * 256 + payload(5)
                For i As UInt32 = 0 To CUInt(count - 1)
                    Dim word As UInt16 = &HFFFF
                    Flash.TryGetValue(address + i, word)
                    answer.Add(CByte(word >> 8))
                    answer.Add(CByte(word And &HFF))
                Next
                Print("BOOT_RD_FLASH: " & count & " words at 0x" & Hex(address))
            Case &H60
                Dim variable As UInt32 = payload(0) * 256UI + payload(1)
                Dim value As UInt32 = 0
                Variables.TryGetValue(variable, value)
                answer.AddRange({payload(0), payload(1), 2, CByte(value >> 24), CByte((value >> 16) And &HFF), CByte((value >> 8) And &HFF), CByte(value And &HFF)})
                Print("MON_MB_READ: variable 0x" & Hex(variable) & " = " & value)
            Case &H61
                For i As Integer = 0 To payload.Count - 7 Step 7
                    Dim variable As UInt32 = payload(i) * 256UI + payload(i + 1)
                    Variables(variable) = Address32(payload.GetRange(i + 3, 4))
                    Print("MON_MB_WRITE: variable 0x" & Hex(variable) & " = " & Variables(variable))
                Next
            Case Else
                Print("unknown command 0x" & Hex(command) & ": no answer")
                Return
        End Select
        Reply(link, frame, answer)
    End Sub

    ''' <summary>
    ''' A package: the address most significant byte first, then words high byte first.
    ''' </summary>
    Private Sub Store(ByVal name As String, ByVal payload As List(Of Byte))
        Dim address As UInt32 = Address32(payload)
        Dim words As Integer = (payload.Count - 4) \ 2
        For i As Integer = 0 To words - 1
            Flash(address + CUInt(i)) = CUShort(payload(4 + 2 * i) * 256 + payload(5 + 2 * i))
        Next
        Print(name & ": " & words & " words at 0x" & Hex(address))
    End Sub

    Private Function Address32(ByVal bytes As List(Of Byte)) As UInt32
        Return (CUInt(bytes(0)) << 24) Or (CUInt(bytes(1)) << 16) Or (CUInt(bytes(2)) << 8) Or bytes(3)
    End Function

    ''' <summary>
    ''' Answers with the DSP number's bit 7 set, the same command and packet number, and the
    ''' payload, escaped and closed by the checksum, low byte first.
    ''' </summary>
    Private Sub Reply(ByVal link As Stream, ByVal request As List(Of Byte), ByVal payload As List(Of Byte))
        Dim body As New List(Of Byte) From {CByte(request(0) Or &H80), request(1), request(2), CByte(payload.Count >> 8), CByte(payload.Count And &HFF)}
        body.AddRange(payload)
        Dim checksum As Integer = Crc(body)
        body.Add(CByte(checksum And &HFF))
        body.Add(CByte(checksum >> 8))
        Dim raw As New List(Of Byte) From {STX}
        For Each data As Byte In body
            If data = STX Or data = DLE Or data = ETX Then
                raw.Add(DLE)
                raw.Add(CByte(data Xor &H30))
            Else
                raw.Add(data)
            End If
        Next
        raw.Add(ETX)
        link.Write(raw.ToArray(), 0, raw.Count)
    End Sub

    ''' <summary>
    ''' CRC-16 with the reflected polynomial &amp;HA001 from &amp;HFFFF, bit by bit. Over a frame body
    ''' that ends in its own checksum it gives 0.
    ''' </summary>
    Private Function Crc(ByVal bytes As List(Of Byte)) As Integer
        Dim value As Integer = &HFFFF
        For Each data As Byte In bytes
            value = value Xor data
            For bit As Integer = 1 To 8
                If (value And 1) <> 0 Then
                    value = (value >> 1) Xor &HA001
                Else
                    value >>= 1
                End If
            Next
        Next
        Return value
    End Function

    Private Sub Print(ByVal line As String)
        SyncLock Log
            Log.Add(line)
        End SyncLock
        Console.WriteLine(line)
    End Sub
End Class
