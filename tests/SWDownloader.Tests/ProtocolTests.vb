Public Class ProtocolTests

    ''' <summary>
    ''' Opens the program's link to a fake board that the test plays itself.
    ''' </summary>
    Private Function OpenFakeBoard() As NetworkStream
        ' Listening on port 0 yields a free loopback port, which is handed to the program before
        ' it connects. After one connection is accepted the listener is stopped. The 300 ms
        ' timeout keeps the unanswered requests quick.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        GlobalVariables.Port.Port = "TCP/IP"
        GlobalVariables.Port.IP_Address = "127.0.0.1"
        GlobalVariables.Port.IP_Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        Assert.False(GlobalVariables.Port.open())
        OpenFakeBoard = listener.AcceptTcpClient().GetStream()
        listener.Stop()
        DSP.Set_DSP_Address(0)
        DSP.Set_Timeout(300)
    End Function

    Private Function ReadAll(ByVal link As NetworkStream) As Byte()
        Dim received As New List(Of Byte)
        ' The pause lets the program's bytes arrive; only bytes already buffered are taken, which
        ' also clears leftovers before the next exchange.
        Threading.Thread.Sleep(200)
        Do While link.DataAvailable
            received.Add(CByte(link.ReadByte()))
        Loop
        Return received.ToArray()
    End Function

    <Fact>
    Public Sub FramesAreEscapedAndAnswersNeedTheirChecksum()
        Dim board As NetworkStream = OpenFakeBoard()
        Try
            ' No answer: a failure, not an exception. The sector &H3C goes out escaped, and the
            ' checksum of 00 53 00 00 01 3C is &H9685, low byte first.
            Assert.True(DSP.Erase_Flash(&H3C))
            ' &H3C and &H3E bracket the frame, and the sector byte &H3C inside it goes out as the
            ' pair &H3D &HC.
            Assert.Equal(New Byte() {&H3C, 0, &H53, 0, 0, 1, &H3D, &HC, &H85, &H96, &H3E}, ReadAll(board))

            ' An answer with a wrong checksum fails.
            board.Write({&H3C, &H80, &H53, 0, 0, 0, &H34, &H9B, &H3E}, 0, 9)
            Assert.True(DSP.Erase_Flash(1))
            ReadAll(board)

            ' The right one passes, its zero bytes read as data.
            board.Write({&H3C, &H80, &H53, 0, 0, 0, &H34, &H9A, &H3E}, 0, 9)
            Assert.False(DSP.Erase_Flash(1))
            ReadAll(board)

            Dim status As MUCIProtocol.PingAnswers_t
            ' A ping answer carrying status byte 3 yields MON_PING_FLASHAPI_RUN and a zero result.
            ' The second ping gets no answer, times out and returns non-zero.
            board.Write({&H3C, &H80, &H99, 0, 0, 1, 3, &H42, &H56, &H3E}, 0, 10)
            Assert.Equal(0UI, DSP.Ping(status))
            Assert.Equal(MUCIProtocol.PingAnswers_t.MON_PING_FLASHAPI_RUN, status)
            ReadAll(board)
            Assert.NotEqual(0UI, DSP.Ping(status))
        Finally
            GlobalVariables.Port.close()
        End Try
    End Sub

    <Fact>
    Public Sub BootStreamCarriesKeyEntryAndBlocksLowByteFirst()
        Dim board As NetworkStream = OpenFakeBoard()
        Try
            Dim downloader As New DSP_Memory
            downloader.Buffer(&H8000UI) = &H1234
            downloader.Buffer(&H8001UI) = &H5678
            downloader.Start_Addresses.Add(&H8000UI)
            downloader.End_Addresses.Add(&H8001UI)
            downloader.Buffer(&H12345UI) = &HABCD
            downloader.Start_Addresses.Add(&H12345UI)
            downloader.End_Addresses.Add(&H12345UI)

            ' The ROM loader gives no echo: a failure.
            Assert.True(MimeTiaProt.boot_send(downloader))
            ' Only the first byte, &H41, goes out before boot_send gives up waiting for its echo.
            Assert.Equal(New Byte() {&H41}, ReadAll(board))

            ' This thread plays the ROM loader by echoing the one byte it reads. Because it
            ' consumes that &H41, the bytes read afterwards start with &HAA &H8.
            Dim loader As New Threading.Thread(Sub() board.WriteByte(CByte(board.ReadByte())))
            loader.Start()
            Assert.False(MimeTiaProt.boot_send(downloader))
            loader.Join()
            ' Traced from this image: two key bytes, 16 zero bytes, then the entry &H8000 as
            ' 0,0,0,&H80, high word first and each word low byte first. Each block follows as its
            ' word count, its address in the same order, and its words; e.g. &H12345 becomes
            ' 1,0,&H45,&H23. A zero count ends the stream.
            Dim expected As New List(Of Byte) From {&HAA, &H8}
            expected.AddRange(New Byte(15) {})
            expected.AddRange({0, 0, 0, &H80})
            expected.AddRange({2, 0, 0, 0, 0, &H80, &H34, &H12, &H78, &H56})
            expected.AddRange({1, 0, 1, 0, &H45, &H23, &HCD, &HAB})
            expected.AddRange({0, 0})
            Assert.Equal(expected.ToArray(), ReadAll(board))
        Finally
            GlobalVariables.Port.close()
        End Try
    End Sub

    <Fact>
    Public Sub ModbusReadGivesBackWhatWriteWrote()
        Dim port As Integer
        StartStandIn(port)
        GlobalVariables.Port.Port = "TCP/IP"
        GlobalVariables.Port.IP_Address = "127.0.0.1"
        GlobalVariables.Port.IP_Port = port
        Assert.False(GlobalVariables.Port.open())
        Try
            DSP.Set_Timeout(2000)
            MimeTiaProt.MB_Write(0, {&H20UI}, {&H12345678UI}, 1)
            Assert.Equal(&H12345678UI, MimeTiaProt.MB_Read(0, {&H20UI}, 1)(0))
        Finally
            GlobalVariables.Port.close()
        End Try
    End Sub

    <Fact>
    Public Sub ModbusTestTriggersTheBoardWhereTheSettingsPoint()
        NewFolder()
        Dim port As Integer
        Dim board As DspStandIn.Board = StartStandIn(port)
        File.WriteAllText("SW_Downloader.ini", "IP=127.0.0.1" & vbCrLf & "IP_PORT=" & port & vbCrLf)
        Dim form As New ModbusTest
        form.Show()
        form.Button1.PerformClick()
        Assert.Equal(1UI, board.Variables(MUCIProtocol.BRB_TRIGGER_ADDRESS))

        ' With nothing listening the click comes back without a throw.
        File.WriteAllText("SW_Downloader.ini", "IP=127.0.0.1" & vbCrLf & "IP_PORT=" & FreePort() & vbCrLf)
        form.Button1.PerformClick()
        Assert.True(DSP.BRB_Trigger())
        form.Close()
    End Sub
End Class
