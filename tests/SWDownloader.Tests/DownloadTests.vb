''' <summary>
''' Runs whole downloads against a DspStandIn.Board on loopback, then checks the board's Log lines
''' and its Flash dictionary. A download runs in one of two ways: as a separate SWDownloader.exe
''' process driven by command-line arguments, or in-process through Prepare. Prepare sets the shared
''' globals that Program_Download reads and clears Status_messages, so AssertInOrder sees only the
''' new run's messages. Flags that Prepare does not set back, such as BOOT_is_checked and
''' BOOTJUMPER_is_checked, are reset by the test after its run.
''' </summary>
Public Class DownloadTests

    <Fact>
    Public Sub CommandLineDownloadLoadsTheProfileAndFlashesTheFile()
        Dim folder As String = NewFolder()
        Dim port As Integer
        Dim board As DspStandIn.Board = StartStandIn(port)
        ' The process runs under mono with MONO_IOMAP=all and with the new folder as its working
        ' folder. The arguments name the TCP/IP port, the board's loopback address and port,
        ' prog.mhx and START.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(OutputFolder, "SWDownloader.exe") & """ TCP/IP 127.0.0.1 " & port & " 0 0 prog.mhx START")
        start.WorkingDirectory = folder
        start.UseShellExecute = False
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(start)
            Dim waited As Integer = 0
            ' The process reports nothing back, so the test polls the board's log every 200 ms for
            ' the reboot, the last step. It gives up after just over 60 s and then kills the
            ' process either way.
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
        ' 4030464 is &H3D8000 and 4145150 is &H3F3FFE, so the checksum word lands one past the
        ' range, at 4145151 (&H3F3FFF). The file's CRC can equal the board's only because both
        ' read unwritten addresses as &HFFFF.
        file.SW_start_address = 4030464
        file.SW_end_address = 4145150
        file.Calculate_CRC()
        Assert.Equal(file.FlashCRC, board.Flash(4145151UI))
    End Sub

    ''' <summary>
    ''' The main form as MimeTia_Downloader_Load leaves it with the given profile chosen; the
    ''' download itself then runs on the test's thread.
    ''' </summary>
    Private Function Prepare(ByVal project As String, ByVal port As Integer, ByVal file As String, ByVal serial As String) As MimeTia_Downloader
        ' Clearing the store first lets every Prepare load the profiles afresh; Assert.False
        ' expects the load to succeed.
        ProjectManager.ProjectStore.Tables.Clear()
        Assert.False(ProjectManager.LoadAvailableProjects())
        Dim form As New MimeTia_Downloader
        ' Adding and selecting the name directly gives the combo box a chosen profile without
        ' showing the form.
        form.CB_ProjectList.Items.Add(project)
        form.CB_ProjectList.SelectedItem = project
        GlobalVariables.Port.Port = "TCP/IP"
        GlobalVariables.Port.IP_Address = "127.0.0.1"
        GlobalVariables.Port.IP_Port = port
        ' The DSP number and the serial are set as text, the way they would be typed, so a serial
        ' like "abc" reaches the download's own check.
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
            ' The search starts one past the previous match. Other messages may therefore come in
            ' between, and a repeated expected message cannot match the same entry twice.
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
        ' With the jumper on and BOOT off, the run sends downloader.mhx, then api.mhx, then erases
        ' sectors 1 and 0 before sending the program.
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
        ' Serial 305419896 is &H12345678: its low word &H5678 is stored at &H3F7F7E and its high
        ' word &H1234 at &H3F7F7F.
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
        ' Verifying makes the run read the flash back into ReadOut_buffer, which must match
        ' SW_buffer word for word.
        SWVERIFY_is_checked = True
        form.Program_Download()

        AssertInOrder({"Program sent!", "CRC written!", "Program readed successful!", "Done!"})
        AssertSameImage(form.SW_buffer, form.ReadOut_buffer)

        ' Where the copies can't be written the download still ends and can run again.
        NewFolder()
        form = Prepare("TMS320F28069", port, "prog.mhx", "")
        SWVERIFY_is_checked = True
        form.Program_Download()
        AssertInOrder({"Program readed successful!", "Can't write the read back files!", "Done!", "Port closed!"})
        ' The flag being False after the failed copy shows the run's end still cleared it.
        Assert.False(Download_Running)

        ' A file outside the profile's program range is not sent, so the flash differs from it.
        form = Prepare("TMS320F28069", port, "boot.mhx", "")
        SWVERIFY_is_checked = True
        form.Program_Download()
        AssertInOrder({"Program sent!", "Error in program verifying!", "Port closed!"})
        Assert.DoesNotContain("Done!", Status_messages.Cast(Of String))
    End Sub

    <Fact>
    Public Sub WholeMemoryProfileSendsTheGapAndTheChecksumWord()
        NewFolder()
        ' The profile is sw28069.xml with its name and ProgramWholeMemory changed by text
        ' replacement.
        File.WriteAllText("Projects/whole.xml", File.ReadAllText("Projects/sw28069.xml").Replace("TMS320F28069", "WHOLE").Replace("<ProgramWholeMemory>False", "<ProgramWholeMemory>True"))
        Dim memory As New DSP_Memory
        ' Two one-word blocks at &H3D8000 and &H3D8003 leave a two-word gap, at &H3D8001 and
        ' &H3D8002, that was never written.
        memory.Buffer(&H3D8000UI) = 1
        memory.Buffer(&H3D8003UI) = 2
        memory.Start_Addresses.AddRange({&H3D8000UI, &H3D8003UI})
        memory.End_Addresses.AddRange({&H3D8000UI, &H3D8003UI})
        Dim writer As New StreamWriter("whole.mhx")
        MotorolaHEXTool.Writer(writer, memory)
        writer.Close()
        Dim port As Integer
        Dim board As DspStandIn.Board = StartStandIn(port)
        Prepare("WHOLE", port, "whole.mhx", "").Program_Download()

        ' The Dictionary indexer throws on a missing key, so this passes only if the gap was
        ' actually sent as &HFFFF words.
        Assert.Equal(&HFFFFUS, board.Flash(&H3D8001UI))
        memory.SW_start_address = 4030464
        memory.SW_end_address = 4145150
        memory.Calculate_CRC()
        Assert.True(board.Flash.ContainsKey(4145151UI), "no checksum word")
        Assert.Equal(memory.FlashCRC, board.Flash(4145151UI))
    End Sub

    <Fact>
    Public Sub PackagesHoldAtMostAPackageAndAnUnansweredOneFails()
        NewFolder()
        Dim port As Integer
        Dim board As DspStandIn.Board = StartStandIn(port)
        Dim form As MimeTia_Downloader = Prepare("TMS320F28069", port, "prog.mhx", "")
        ' One block of a package and one word.
        Dim memory As New DSP_Memory
        ' The loop's bound is inclusive, so the block holds PACKAGE_SIZE + 1 words, each equal to
        ' its address's low 16 bits, so a word in the wrong place shows.
        For address As UInt32 = &H3D8000UI To &H3D8000UI + MimeTiaProt.PACKAGE_SIZE
            memory.Buffer(address) = CUShort(address And &HFFFF)
        Next
        memory.Start_Addresses.Add(&H3D8000UI)
        memory.End_Addresses.Add(&H3D8000UI + MimeTiaProt.PACKAGE_SIZE)
        ' Without Program_Download, the test sets the DSP address and timeout itself and opens the
        ' port; open returns False on success.
        DSP.Set_DSP_Address(0)
        DSP.Set_Timeout(2000)
        Assert.False(GlobalVariables.Port.open())
        Try
            Assert.False(form.Send_PRG(&H3D8000UI, &H3F3FFEUI, memory, MUCIProtocol.DownloadType_t.DLT_SW_SEND))
            Assert.False(MimeTiaProt.Send_PRG_boot(memory, 0, MimeTiaProt.DL_type.Block))
        Finally
            ' Closing in Finally frees the port even when an assertion fails, so it can be pointed
            ' at the silent listener below.
            GlobalVariables.Port.close()
        End Try
        ' The 256-word first package ending at &H3D8100 shows the split into one full package and
        ' one word, both for program and API sends.
        Assert.Equal({"BOOT_PRGM: 256 words at 0x3D8000", "BOOT_PRGM: 1 words at 0x3D8100", "BOOT_SEND_API: 256 words at 0x3D8000", "BOOT_SEND_API: 1 words at 0x3D8100"}, board.Log.Where(Function(line) line.Contains(" words at ")))
        AssertHolds(board, memory)

        ' A package the board does not answer fails the send.
        Dim silent As New TcpListener(IPAddress.Loopback, 0)
        silent.Start()
        GlobalVariables.Port.IP_Port = CType(silent.LocalEndpoint, IPEndPoint).Port
        Assert.False(GlobalVariables.Port.open())
        ' The short timeout makes the unanswered package fail quickly.
        DSP.Set_Timeout(300)
        Assert.True(form.Send_PRG(&H3D8000UI, &H3F3FFEUI, memory, MUCIProtocol.DownloadType_t.DLT_SW_SEND))
        GlobalVariables.Port.close()
        silent.Stop()
    End Sub

    <Fact>
    Public Sub DownloadStopsAtABadSerialAndAtAClosedPort()
        NewFolder()
        ' The serial "abc" is refused before the port is opened.
        Dim form As MimeTia_Downloader = Prepare("TMS320F28069", FreePort(), "prog.mhx", "abc")
        BOOT_is_checked = True
        form.Program_Download()
        BOOT_is_checked = False
        AssertInOrder({"Serial must be between 0 and 4294967295!", "--== Downloading Ended @! ==--"})
        Assert.DoesNotContain("Port opened!", Status_messages.Cast(Of String))

        Status_messages.Clear()
        ' BOOT is off again, so the serial is no longer checked; the run reaches the port, where
        ' no board was started.
        form.Program_Download()
        AssertInOrder({"Error in port opening!", "--== Downloading Ended @! ==--"})

        ' A board in a state the ping does not know is left alone.
        Dim port As Integer
        Dim board As DspStandIn.Board = StartStandIn(port)
        ' State 7 is none of the four states the ping knows (0 to 3).
        board.State = 7
        form = Prepare("TMS320F28069", port, "prog.mhx", "")
        form.Program_Download()
        AssertInOrder({"Ping DSP: Unknown state!", "Port closed!"})
        Assert.DoesNotContain(board.Log, Function(line) line.StartsWith("BOOT_CLR_SECT"))
    End Sub
End Class
