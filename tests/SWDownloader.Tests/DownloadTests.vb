Public Class DownloadTests

    <Fact>
    Public Sub CommandLineDownloadLoadsTheProfileAndFlashesTheFile()
        Dim folder As String = NewFolder()
        Dim port As Integer
        Dim board As DspStandIn.Board = StartStandIn(port)
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(OutputFolder, "SWDownloader.exe") & """ TCP/IP 127.0.0.1 " & port & " 0 0 prog.mhx START")
        start.WorkingDirectory = folder
        start.UseShellExecute = False
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(start)
            Dim waited As Integer = 0
            Do Until board.Log.Contains("MON_REBOOT") OrElse waited > 60000
                Threading.Thread.Sleep(200)
                waited += 200
            Loop
            program.Kill()
        End Using

        ' The sw28069 profile: its sectors erased, the file in the program range, the checksum
        ' of that range at its CRC address, then the reboot.
        Assert.Contains("BOOT_CLR_SECT: sector 7 at 0x3D8000 erased", board.Log)
        Dim file As DSP_Memory = ReadMemory("prog.mhx")
        AssertHolds(board, file)
        file.SW_start_address = 4030464
        file.SW_end_address = 4145150
        file.Calculate_CRC()
        Assert.Equal(file.FlashCRC, board.Flash(4145151UI))
    End Sub

    ''' <summary>
    ''' The main form as Form1_Load leaves it with the given profile chosen; the download itself
    ''' then runs on the test's thread.
    ''' </summary>
    Private Function Prepare(ByVal project As String, ByVal port As Integer, ByVal file As String, ByVal serial As String) As MimeTia_Downloader
        ProjectManager.ProjectStore.Tables.Clear()
        Assert.False(ProjectManager.LoadAvailableProjects())
        Dim form As New MimeTia_Downloader
        form.CB_ProjectList.Items.Add(project)
        form.CB_ProjectList.SelectedItem = project
        GlobalVariables.Port.Port = "TCP/IP"
        GlobalVariables.Port.IP_Address = "127.0.0.1"
        GlobalVariables.Port.IP_Port = port
        DSP_nr_text = "0"
        SW_file_path = file
        SerialNumber_text = serial
        SWVERIFY_is_checked = False
        Status_messages.Clear()
        Return form
    End Function

    Private Sub AssertInOrder(ByVal expected As String())
        Dim at As Integer = 0
        For Each message As String In expected
            Dim found As Integer = Status_messages.IndexOf(message, at)
            Assert.True(found >= 0, message & " missing after " & String.Join(" | ", Status_messages.Cast(Of String)))
            at = found + 1
        Next
    End Sub

    <Fact>
    Public Sub BootJumperDownloadSendsDownloaderApiProgramAndSerial()
        NewFolder()
        File.Copy("jumper.xml", "Projects/jumper.xml")
        File.Copy("downloader.mhx", "Projects/downloader.mhx")
        File.Copy("api.mhx", "Projects/api.mhx")
        Dim port As Integer
        Dim board As DspStandIn.Board = StartStandIn(port)
        Dim form As MimeTia_Downloader = Prepare("JUMPER", port, "boot.mhx", "305419896")
        BOOTJUMPER_is_checked = True
        BOOT_is_checked = False
        form.Program_Download()
        BOOTJUMPER_is_checked = False

        AssertInOrder({"Port opened!", "Downloader file readed!", "Downloader sent!", "API file readed!", "API sent!",
                       "Flash sector 1 erased!", "Flash sector 0 erased!", "Program file readed!", "Program sent!",
                       "Serial added = 305419896", "Serial written!", "Done!", "Port closed!"})
        AssertHolds(board, ReadMemory("downloader.mhx"))
        AssertHolds(board, ReadMemory("api.mhx"))
        AssertHolds(board, ReadMemory("boot.mhx"))
        Assert.Equal(&H5678US, board.Flash(4161406UI))
        Assert.Equal(&H1234US, board.Flash(4161407UI))
    End Sub

    <Fact>
    Public Sub ReadBackEqualsWhatWasSent()
        NewFolder()
        ' The read-back is also written to D:\Test.mhx, which Mono keeps in a folder "D:".
        Directory.CreateDirectory("D:")
        Dim port As Integer
        StartStandIn(port)
        Dim form As MimeTia_Downloader = Prepare("TMS320F28069", port, "prog.mhx", "")
        SWVERIFY_is_checked = True
        form.Program_Download()

        AssertInOrder({"Program sent!", "CRC written!", "Program readed successful!", "Done!"})
        AssertSameImage(form.SW_buffer, form.ReadOut_buffer)
    End Sub

    <Fact>
    Public Sub DownloadStopsAtABadSerialAndAtAClosedPort()
        NewFolder()
        Dim form As MimeTia_Downloader = Prepare("TMS320F28069", FreePort(), "prog.mhx", "abc")
        BOOT_is_checked = True
        form.Program_Download()
        BOOT_is_checked = False
        AssertInOrder({"Serial must be between 0 and 4294967295!", "--== Downloading Ended @! ==--"})
        Assert.DoesNotContain("Port opened!", Status_messages.Cast(Of String))

        Status_messages.Clear()
        form.Program_Download()
        AssertInOrder({"Error in port opening!", "--== Downloading Ended @! ==--"})
    End Sub
End Class
