''' <summary>
''' Stand-in for the DSP board, not a board: started as "DspStandIn.exe &lt;TCP port&gt;", it
''' listens on 127.0.0.1 at that port, where the downloader reaches it through its "TCP/IP" port.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("DSP stand-in listening on 127.0.0.1:" & args(0))
        Call New Board().Run(listener)
    End Sub
End Module
