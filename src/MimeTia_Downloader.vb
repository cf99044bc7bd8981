' A Windows Forms front end that writes a program file into a target DSP over a serial or TCP/IP
' port, following the selected project profile. Picking a project copies the profile's sizes,
' timeouts, baud rates, address ranges and sector numbers into the fields below. Download_Start
' copies the form's inputs into shared values and runs Program_Download on a worker thread, which
' walks a state machine: check the files and serial, open the port, load a downloader or API when
' needed, erase sectors, send the program, add a serial or CRC, verify if asked, reboot and close.
' Status text goes into Status_messages, and Refresh_Timer moves it into the list box one line per
' tick, while Send_PRG and SendRange cut a buffer into numbered packages.
Imports System.IO
Imports System.Threading
Public Class MimeTia_Downloader

    ''' <summary>
    ''' Profile values that CB_ProjectList_SelectedIndexChanged fills from row 0 of the chosen
    ''' project's table; until a project is selected they keep their defaults of zero, False or
    ''' Nothing.
    ''' </summary>
    Dim Address_size As UInteger
    Dim Addressable_size As UInteger
    Dim Command_timeout As UInteger
    Dim Erase_timeout As UInteger
    Dim ProgramWholeMemory As Boolean

    ''' <summary>
    ''' Used only on the boot jumper path: the downloader file is looked up under the Projects
    ''' folder and sent at Downloader_BaudRate.
    ''' </summary>
    Dim Downloader_required As Boolean
    Dim Downloader_file_name As String
    Dim Downloader_BaudRate As UInteger

    ''' <summary>
    ''' The API range limits which blocks of the API file Send_PRG passes on, and API_BaudRate is
    ''' used when the boot jumper path reopens the port.
    ''' </summary>
    Dim API_required As Boolean
    Dim API_offset As UInteger
    Dim API_start_address As UInteger
    Dim API_end_address As UInteger
    Dim API_file_name As String
    Dim API_BaudRate As UInteger

    ''' <summary>
    ''' The boot range and sectors replace the program range for the two boot program types, and
    ''' BOOT_serial_address receives the serial as two 16-bit words.
    ''' </summary>
    Dim BOOT_required As Boolean
    Dim BOOT_start_address As UInteger
    Dim BOOT_end_address As UInteger
    Dim BOOT_Sector_From As UInteger
    Dim BOOT_Sector_To As UInteger
    Dim BOOT_serial_address As UInteger
    Dim BOOT_BaudRate As UInteger

    ''' <summary>
    ''' Program range, erase sectors and the single CRC word used for the plain program type.
    ''' </summary>
    Dim SW_start_address As UInteger
    Dim SW_end_address As UInteger
    Dim SW_CRC_required As Boolean
    Dim SW_CRC_address As UInteger
    Dim SW_Sector_From As UInteger
    Dim SW_Sector_To As UInteger
    Dim SW_BaudRate As UInteger

    ''' <summary>
    ''' Filled with the project name when a project is selected, and shown in the window title.
    ''' </summary>
    Dim cHeader As String
    Const cVersion As String = "0.51"
    Dim Program_Download_Thread As Thread
    ''' <summary>
    ''' Replaced in the Load handler by a padded copy, so later indexes up to 6 exist even with few
    ''' arguments.
    ''' </summary>
    Private CommandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Application.CommandLineArgs

    ''' <summary>
    ''' Buffers filled by ReadFLASHFile on the worker thread; SW_buffer also gets the serial or CRC
    ''' word appended as an extra block, and ReadOut_buffer holds the words read back when
    ''' verifying.
    ''' </summary>
    Dim Downloader_buffer As New DSP_Memory
    Dim API_buffer As New DSP_Memory
    Public SW_buffer As New DSP_Memory
    Public DSP_buffer As New DSP_Memory
    Public ReadOut_buffer As New DSP_Memory

    ''' <summary>
    ''' Counts the packages sent by one Send_PRG call; Send_PRG resets it and SendRange increments
    ''' it after each package.
    ''' </summary>
    Dim package_number As UInteger = 0

#Region "Window control"
    ''' <summary>
    ''' Fills the project list, prepares the controls and the port list, loads saved settings, and
    ''' then applies any command-line arguments, which can start a download at once.
    ''' </summary>
    Private Sub MimeTia_Downloader_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = cHeader & " " & cVersion
        ' Setting SelectedIndex and the text of controls below fires their change handlers; while
        ' this flag is True those handlers skip Settings_save, so the settings are not rewritten
        ' during loading.
        settings_loading = True
        ' False is read as success here, and only then are the project names listed; selecting
        ' index 0 at once runs the project handler, which fills the profile fields.
        If ProjectManager.LoadAvailableProjects = False Then
            For Each ProjectFromStore As DataTable In ProjectManager.ProjectStore.Tables
                Me.CB_ProjectList.Items.Add(ProjectFromStore.Rows(0).Item("Project_name"))
            Next
            If CB_ProjectList.Items.Count > 0 Then CB_ProjectList.SelectedIndex = 0
        End If

        Port_List.Enabled = True
        IP_Address.Enabled = True
        IP_Port.Enabled = True
        DSP_nr.Enabled = True
        SW_file.Enabled = True
        SW_file_browser_BTN.Enabled = True
        SerialNumber.Enabled = True
        BTN_Start.Enabled = True

        ' Selecting index 0 fires Port_List_SelectedIndexChanged, which sets Port.Port before
        ' Settings_load may choose another port.
        Port.Generate_List(Port_List, False, True)
        Port_List.SelectedIndex = 0
        DSP_nr.SelectedIndex = 0
        SerialNumber_Label.Enabled = False
        SerialNumber.Enabled = False
        Program_Label.Text = "Program file:"
        Settings_load()
        settings_loading = False

        ' Expected order for a serial port is port, DSP number, a flag, file path and START, for
        ' example COM3 1 0 C:\p.mhx START; for TCP/IP the address and the TCP port come after the
        ' port name, which moves the later items up by two.
        If CommandLineArgs.Count <> 0 Then
            ' Arguments left out read as empty text, so they fail their checks below.
            Dim Given As New List(Of String)(CommandLineArgs)
            Given.AddRange({"", "", "", "", "", ""})
            CommandLineArgs = Given.AsReadOnly
            ' The argument is uppercased before the lookup, so a match needs the list entry to be
            ' stored in upper case.
            If Port_List.Items.Contains(CommandLineArgs(0).ToUpper) = True Then
                Port_List.SelectedItem = CommandLineArgs(0).ToUpper
                If CommandLineArgs(0).ToUpper = "TCP/IP" Then
                    If System.Net.IPAddress.TryParse(CommandLineArgs(1), Nothing) Then
                        IP_Address.Text = CommandLineArgs(1).ToUpper
                        ' IsNumeric lets the implicit numeric comparisons run; only 1 to 65534 is
                        ' accepted, so 0 and 65535 both give the port error.
                        If IsNumeric(CommandLineArgs(2)) AndAlso CommandLineArgs(2) > 0 AndAlso CommandLineArgs(2) < 65535 Then
                            IP_Port.Text = CommandLineArgs(2).ToUpper
                            If DSP_nr.Items.Contains(CommandLineArgs(3).ToUpper) = True Then
                                DSP_nr.SelectedItem = CommandLineArgs(3).ToUpper
                                If CommandLineArgs(4).ToUpper = "0" Then
                                    If File.Exists(CommandLineArgs(5)) Then
                                        SW_file.Text = CommandLineArgs(5)
                                        ' Only the exact word START, in any case, starts the
                                        ' download; without it the form is just filled in.
                                        If CommandLineArgs(6).ToUpper = "START" Then Download_Start()
                                    Else
                                        MsgBox("Invalid File name in command parameter!")
                                    End If
                                Else
                                    If File.Exists(CommandLineArgs(5)) Then
                                        SW_file.Text = CommandLineArgs(5)
                                        If CommandLineArgs(6).ToUpper = "START" Then Download_Start()
                                    Else
                                        MsgBox("Invalid File name in command parameter!")
                                    End If
                                End If
                            Else
                                MsgBox("Invalid DSP number in command parameter!")
                            End If
                        Else
                            MsgBox("Wrong Port number!")
                        End If
                    Else
                        MsgBox("Wrong IP address!")
                    End If
                Else
                    If DSP_nr.Items.Contains(CommandLineArgs(1).ToUpper) = True Then
                        DSP_nr.SelectedItem = CommandLineArgs(1).ToUpper
                        If CommandLineArgs(2).ToUpper = "0" Then
                            If File.Exists(CommandLineArgs(3)) Then
                                SW_file.Text = CommandLineArgs(3)
                                If CommandLineArgs(4).ToUpper = "START" Then Download_Start()
                            Else
                                MsgBox("Invalid File name in command parameter!")
                            End If
                        Else
                            If File.Exists(CommandLineArgs(3)) Then
                                SW_file.Text = CommandLineArgs(3)
                                If CommandLineArgs(4).ToUpper = "START" Then Download_Start()
                            Else
                                MsgBox("Invalid File name in command parameter!")
                            End If
                        End If
                    Else
                        MsgBox("Invalid DSP number in command parameter!")
                    End If
                End If
            Else
                MsgBox("Invalid Port name in command parameter!")
            End If
        End If

        ' Started only here, so status lines queued by a download started from the command line
        ' stay in Status_messages until this point and then appear one per tick.
        Refresh_Timer.Enabled = True
    End Sub

    Private Sub BTN_Start_Click(sender As Object, e As EventArgs) Handles BTN_Start.Click
        Download_Start()
    End Sub

    ''' <summary>
    ''' Copies every input the worker thread needs into shared values first, because the worker
    ''' thread must not read WinForms controls; a second start while Download_Running is True only
    ''' shows a message.
    ''' </summary>
    Private Sub Download_Start()
        If Download_Running = False Then
            Status_box.Items.Clear()
            Overall_progressbar.Value = 0
            DSP_nr_text = DSP_nr.SelectedItem.ToString
            BOOTJUMPER_is_checked = Me.RB_ProgramType_BootJumper.Checked
            BOOT_is_checked = Me.RB_ProgramType_Boot.Checked
            SW_file_path = SW_file.Text
            SerialNumber_text = SerialNumber.Text
            SWVERIFY_is_checked = CB_VerifyProgram.Checked

            ' Set here, so a second click before the thread runs finds it.
            Download_Running = True
            Program_Download_Thread = New Thread(AddressOf Program_Download)
            Program_Download_Thread.Start()
        Else
            MsgBox("Download is running!")
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Each pass of the loop handles the step in Download_State and sets
    ''' the next one, with a 1 ms sleep between passes. A True result from a port, file or DSP call
    ''' is read as failure: once the port is open, a failure goes to DL_CLOSE_COM_PORT, and before
    ''' that straight to DL_IDLE, which is the only exit.
    ''' </summary>
    Public Sub Program_Download()
        Dim DLPingStatus As MUCIProtocol.PingAnswers_t

        Download_State = DownloaderSteps.DL_WRITE_HEADER
        Download_Running = True

        DSP.Set_DSP_Address(DSP_nr_text)
        DSP.Set_AddressableSize(Addressable_size)
        DSP.Set_Timeout(Command_timeout)

        Do
            Select Case Download_State

                Case DownloaderSteps.DL_WRITE_HEADER
                    Status_messages.Add("--== Downloading Started @! ==--")
                    Status_messages.Add(Now.ToString)
                    Status_messages.Add("--== Downloading Started @! ==--")

                    Download_State = DownloaderSteps.DL_CHECK_FILES

                Case DownloaderSteps.DL_CHECK_FILES
                    ' Or evaluates both sides, so File.Exists also runs on an empty name. The
                    ' lookup uses the Projects folder relative to the current directory, the same
                    ' place ReadFLASHFile opens later.
                    If Downloader_required = True AndAlso (Downloader_file_name = "" Or File.Exists(Path.Combine("Projects", Downloader_file_name)) = False) Then
                        Status_messages.Add("Downloader file not found!")
                        Download_State = DownloaderSteps.DL_IDLE
                    ElseIf API_required = True AndAlso (API_file_name = "" Or File.Exists(Path.Combine("Projects", API_file_name)) = False) Then
                        Status_messages.Add("API file not found!")
                        Download_State = DownloaderSteps.DL_IDLE
                    ElseIf SW_file_path = "" Or File.Exists(SW_file_path) = False Then
                        Status_messages.Add("Program file not found!")
                        Download_State = DownloaderSteps.DL_IDLE
                    Else
                        Download_State = DownloaderSteps.DL_CHECK_SERIAL
                    End If

                Case DownloaderSteps.DL_CHECK_SERIAL
                    ' Only the two boot program types need a serial; the plain program type skips
                    ' this check.
                    If BOOTJUMPER_is_checked = True Or BOOT_is_checked = True Then
                        If Not IsNumeric(SerialNumber_text) Then
                            Status_messages.Add("Serial must be between 0 and 4294967295!")
                            Download_State = DownloaderSteps.DL_IDLE
                            Exit Select
                        End If

                        ' Compared as Decimal, so a value such as 4294967296 is rejected here
                        ' instead of overflowing the 32-bit range. IsNumeric also lets through
                        ' text such as 12.5, which is inside the range.
                        If CDec(SerialNumber_text) >= 0 And CDec(SerialNumber_text) <= UInt32.MaxValue Then
                            Status_messages.Add("Serialnumber OK!")
                        Else
                            Status_messages.Add("Serial must be between 0 and 4294967295!")
                            Download_State = DownloaderSteps.DL_IDLE
                            Exit Select
                        End If
                    End If
                    Download_State = DownloaderSteps.DL_OPEN_PORT

                Case DownloaderSteps.DL_OPEN_PORT
                    ' The boot jumper path first talks to the target at the downloader's baud
                    ' rate, and DL_START_API later switches the port to API_BaudRate; the other
                    ' types use SW_BaudRate for the whole run.
                    If BOOTJUMPER_is_checked = True Then
                        Port.BaudRate = Downloader_BaudRate
                    Else
                        Port.BaudRate = SW_BaudRate
                    End If
                    If Port.open Then
                        Status_messages.Add("Error in port opening!")
                        Download_State = DownloaderSteps.DL_IDLE
                    Else
                        Status_messages.Add("Port opened!")
                        ' Only the boot jumper path sends the downloader; the others first ping
                        ' the target to learn what it is running.
                        If BOOTJUMPER_is_checked Then
                            Download_State = DownloaderSteps.DL_READ_DOWNLOADER
                        Else
                            Download_State = DownloaderSteps.DL_PING_DEVICE
                        End If
                    End If

                Case DownloaderSteps.DL_READ_DOWNLOADER
                    If ReadFLASHFile("Projects\" & Downloader_file_name, Downloader_buffer) Then
                        Status_messages.Add("Can't open (" & Downloader_file_name & ") !")
                        Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                    Else
                        Status_messages.Add("Downloader file readed!")
                        Download_State = DownloaderSteps.DL_SEND_DOWNLOADER
                    End If

                Case DownloaderSteps.DL_SEND_DOWNLOADER
                    If boot_send(Downloader_buffer) Then
                        Status_messages.Add("Error in sending Downloader!")
                        Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                    Else
                        Status_messages.Add("Downloader sent!")
                        ' Pauses one second before the next step talks to the target.
                        Thread.Sleep(1000)
                        ' As after the ping, a profile that needs no API goes on to erase.
                        Download_State = If(API_required, DownloaderSteps.DL_READ_API, DownloaderSteps.DL_ERASE_FLASH)
                    End If

                ' A missing answer closes the port at once; a known status is only logged here,
                ' and the code below picks the next step from it.
                Case DownloaderSteps.DL_PING_DEVICE
                    If DSP.Ping(DLPingStatus) = 0 Then
                        Select Case DLPingStatus
                            Case MUCIProtocol.PingAnswers_t.MON_PING_APP_RUN
                                Status_messages.Add("Ping DSP: APP running!")
                            Case MUCIProtocol.PingAnswers_t.MON_PING_BOOT_RUN_CHK_OK
                                Status_messages.Add("Ping DSP: BOOT running, CHK OK!")
                            Case MUCIProtocol.PingAnswers_t.MON_PING_BOOT_RUN_CHK_NOK
                                Status_messages.Add("Ping DSP: BOOT running, CHK NOK!")
                            Case MUCIProtocol.PingAnswers_t.MON_PING_FLASHAPI_RUN
                                Status_messages.Add("Ping DSP: FlashAPI running!")
                            Case Else
                                Status_messages.Add("Ping DSP: Unknown state!")
                                Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                        End Select
                    Else
                        Status_messages.Add("Ping DSP: NO answer!")
                        Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                        Exit Select
                    End If

                    ' An unknown status closes the port. A ping status of 0 leads to a reboot and
                    ' then the API. Either boot-running status leads straight to the API, and the
                    ' FlashAPI status skips the API and goes to erase. When no API is required,
                    ' the flow always goes to erase.
                    If Download_State = DownloaderSteps.DL_CLOSE_COM_PORT Then Exit Select
                    If API_required = True Then
                        If DLPingStatus = 0 Then
                            Download_State = DownloaderSteps.DL_RESET_DSP1
                        ElseIf DLPingStatus = MUCIProtocol.PingAnswers_t.MON_PING_BOOT_RUN_CHK_OK _
                            Or DLPingStatus = MUCIProtocol.PingAnswers_t.MON_PING_BOOT_RUN_CHK_NOK Then
                            Download_State = DownloaderSteps.DL_READ_API
                        Else
                            Download_State = DownloaderSteps.DL_ERASE_FLASH
                        End If
                    Else
                        Download_State = DownloaderSteps.DL_ERASE_FLASH
                    End If

                Case DownloaderSteps.DL_RESET_DSP1
                    If DSP.Reboot() Then
                        Status_messages.Add("Error in Reboot sending!")
                        Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                    Else
                        Status_messages.Add("Reboot DSP:" & DSP_nr_text)
                        Download_State = DownloaderSteps.DL_READ_API
                    End If

                Case DownloaderSteps.DL_READ_API
                    If ReadFLASHFile("Projects\" & API_file_name, API_buffer) Then
                        Status_messages.Add("Can't open (" & API_file_name & ") !")
                        Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                    Else
                        Status_messages.Add("API file readed!")
                        Download_State = DownloaderSteps.DL_SEND_API
                    End If

                Case DownloaderSteps.DL_SEND_API
                    ' With the boot jumper the API goes through Send_PRG_boot with offset 0;
                    ' otherwise Send_PRG sends only the API blocks lying wholly inside
                    ' API_start_address to API_end_address.
                    If BOOTJUMPER_is_checked = True Then
                        If Send_PRG_boot(API_buffer, 0, DL_type.Block) Then
                            Status_messages.Add("Error in sending API!")
                            Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                        Else
                            Status_messages.Add("API sent!")
                            Download_State = DownloaderSteps.DL_START_API
                        End If
                    Else
                        If Send_PRG(API_start_address, API_end_address, API_buffer, MUCIProtocol.DownloadType_t.DLT_API_SEND) Then
                            Status_messages.Add("Error in sending API!")
                            Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                        Else
                            Status_messages.Add("API sent!")
                            Download_State = DownloaderSteps.DL_START_API
                        End If
                    End If

                Case DownloaderSteps.DL_START_API
                    If BOOTJUMPER_is_checked Then
                        ' The port is closed, the thread waits one second, and the port is
                        ' reopened at API_BaudRate. A failed reopen goes straight to DL_IDLE,
                        ' since no port is open to close.
                        Port.close()
                        Thread.Sleep(1000)
                        Port.BaudRate = API_BaudRate
                        If Port.open Then
                            Status_messages.Add("Error in port opening!")
                            Download_State = DownloaderSteps.DL_IDLE
                        Else
                            Download_State = DownloaderSteps.DL_ERASE_FLASH
                        End If
                    Else
                        If DSP.Start_API() Then
                            Status_messages.Add("Error in starting API!")
                            Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                        Else
                            Status_messages.Add("API started!")
                            Download_State = DownloaderSteps.DL_ERASE_FLASH
                        End If
                    End If

                Case DownloaderSteps.DL_ERASE_FLASH
                    ' Erasing uses the longer Erase_timeout, and the normal command timeout is put
                    ' back once both loops are done, whatever their result.
                    DSP.Set_Timeout(Erase_timeout)
                    ' Sectors are erased from the highest number down to the lowest; if
                    ' SW_Sector_To is less than SW_Sector_From the loop runs zero times, and with
                    ' From 2 and To 5 it erases 5, 4, 3 and 2.
                    For i As Integer = SW_Sector_To To SW_Sector_From Step -1
                        If DSP.Erase_Flash(i) Then
                            Status_messages.Add("Error in Flash sector " & i.ToString & " erasing!")
                            Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                            Exit For
                        Else
                            Status_messages.Add("Flash sector " & i.ToString & " erased!")
                            My.Application.DoEvents()
                        End If
                    Next
                    ' The two boot program types also erase the boot sectors, in the same
                    ' descending order.
                    If BOOTJUMPER_is_checked = True Or BOOT_is_checked = True Then
                        For i As Integer = BOOT_Sector_To To BOOT_Sector_From Step -1
                            If DSP.Erase_Flash(i) Then
                                Status_messages.Add("Error in Flash sector " & i.ToString & " erasing!")
                                Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                                Exit For
                            Else
                                Status_messages.Add("Flash sector " & i.ToString & " erased!")
                                My.Application.DoEvents()
                            End If
                        Next
                    End If
                    DSP.Set_Timeout(Command_timeout)
                    ' Moves on only when no erase failed; a failure keeps DL_CLOSE_COM_PORT.
                    If Download_State <> DownloaderSteps.DL_CLOSE_COM_PORT Then Download_State = DownloaderSteps.DL_READ_SW

                Case DownloaderSteps.DL_READ_SW
                    If ReadFLASHFile(SW_file_path, SW_buffer) Then
                        Status_messages.Add("Can't open (" & SW_file_path & ") !")
                        Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                    Else
                        Status_messages.Add("Program file readed!")
                        Download_State = DownloaderSteps.DL_SEND_SW
                    End If

                Case DownloaderSteps.DL_SEND_SW
                    ' Both boot types write only the blocks inside the boot range and then add the
                    ' serial; the program type writes the program range and then the CRC, and both
                    ' paths end in verification.
                    If BOOTJUMPER_is_checked = True Or BOOT_is_checked = True Then
                        If Send_PRG(BOOT_start_address, BOOT_end_address, SW_buffer, MUCIProtocol.DownloadType_t.DLT_SW_SEND) Then
                            Status_messages.Add("Error in sending Program!")
                            Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                        Else
                            Status_messages.Add("Program sent!")
                            Download_State = DownloaderSteps.DL_WRITE_BOOT_SERIAL
                        End If
                    Else
                        If Send_PRG(SW_start_address, SW_end_address, SW_buffer, MUCIProtocol.DownloadType_t.DLT_SW_SEND) Then
                            Status_messages.Add("Error in sending Program!")
                            Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                        Else
                            Status_messages.Add("Program sent!")
                            Download_State = DownloaderSteps.DL_WRITE_SW_CRC
                        End If
                    End If

                Case DownloaderSteps.DL_WRITE_BOOT_SERIAL
                    ' The serial is split into two 16-bit words, low word first. For 70000, which
                    ' is 65536 + 4464, the word at BOOT_serial_address becomes 4464 (hex 1170) and
                    ' the next word becomes 1.
                    SW_buffer.Buffer(BOOT_serial_address) = Convert.ToInt64(CDec(SerialNumber_text)) And &HFFFF
                    SW_buffer.Buffer(BOOT_serial_address + 1) = ((Convert.ToInt64(CDec(SerialNumber_text)) >> 16) And &HFFFF)
                    ' Recording the two words as a block of their own lets Send_PRG find them
                    ' inside its range and makes the verify step read them back.
                    SW_buffer.Start_Addresses.Add(BOOT_serial_address)
                    SW_buffer.End_Addresses.Add(BOOT_serial_address + 1)
                    Status_messages.Add("Serial added = " & CDec(SerialNumber_text))
                    If Send_PRG(BOOT_serial_address, BOOT_serial_address + 1, SW_buffer, MUCIProtocol.DownloadType_t.DLT_SW_SEND) Then
                        Status_messages.Add("Error in writing serial!")
                        Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                    Else
                        Status_messages.Add("Serial written!")
                        Download_State = DownloaderSteps.DL_VERIFY_SW
                    End If

                Case DownloaderSteps.DL_WRITE_SW_CRC
                    If SW_CRC_required Then
                        ' The CRC is computed over the program range set on the buffer, stored at
                        ' SW_CRC_address and added as a one-word block, so only that word is sent
                        ' and later read back.
                        SW_buffer.SW_start_address = SW_start_address
                        SW_buffer.SW_end_address = SW_end_address
                        SW_buffer.Calculate_CRC()
                        SW_buffer.Buffer(SW_CRC_address) = SW_buffer.FlashCRC
                        SW_buffer.Start_Addresses.Add(SW_CRC_address)
                        SW_buffer.End_Addresses.Add(SW_CRC_address)
                        Status_messages.Add("Calculated SW CRC = " & Hex(SW_buffer.FlashCRC))
                        If Send_PRG(SW_CRC_address, SW_CRC_address, SW_buffer, MUCIProtocol.DownloadType_t.DLT_SW_SEND) Then
                            Status_messages.Add("Error in writing CRC!")
                            Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                        Else
                            Status_messages.Add("CRC written!")
                            Download_State = DownloaderSteps.DL_VERIFY_SW
                        End If
                    Else
                        Download_State = DownloaderSteps.DL_VERIFY_SW
                    End If

                Case DownloaderSteps.DL_VERIFY_SW
                    If SWVERIFY_is_checked Then
                        ReadOut_buffer.Clear_memory()
                        ' Reads back every block of SW_buffer, including any serial or CRC block
                        ' added above, into a cleared ReadOut_buffer, and compares every word with
                        ' SW_buffer. The loop stops at the first read that returns True.
                        For i = 0 To SW_buffer.Start_Addresses.Count - 1 Step 1
                            ' Several statements sit on this line after Then: a failed read sets
                            ' the close state and leaves the loop, so the remaining blocks are not
                            ' read.
                            If (DSP.Read_PRG(DSP_nr_text, ReadOut_buffer, SW_buffer.Start_Addresses(i), SW_buffer.End_Addresses(i))) Then Download_State = DownloaderSteps.DL_CLOSE_COM_PORT : Exit For
                            For address As UInteger = SW_buffer.Start_Addresses(i) To SW_buffer.End_Addresses(i)
                                ' A mismatch sets the close state but the comparison continues
                                ' through the rest of the block and the following blocks.
                                If ReadOut_buffer.Buffer(address) <> SW_buffer.Buffer(address) Then Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                            Next
                        Next
                        If Download_State = DownloaderSteps.DL_CLOSE_COM_PORT Then
                            Status_messages.Add("Error in program verifying!")
                        Else
                            Status_messages.Add("Program readed successful!")
                            Download_State = DownloaderSteps.DL_RESET_DSP2
                        End If
                        ' Both buffers are written as Motorola S-record files to fixed paths for
                        ' comparison; if writing fails only a message is added and Download_State
                        ' is not changed.
                        Try
                            Dim objWriter As New System.IO.StreamWriter("D:\Test.mhx")
                            MotorolaHEXTool.Writer(objWriter, ReadOut_buffer)
                            objWriter.Close()
                            Dim objWriter2 As New System.IO.StreamWriter("D:\Test2.mhx")
                            MotorolaHEXTool.Writer(objWriter2, SW_buffer)
                            objWriter2.Close()
                        Catch ex As Exception
                            Status_messages.Add("Can't write the read back files!")
                        End Try

                    Else
                        Download_State = DownloaderSteps.DL_RESET_DSP2
                    End If

                Case DownloaderSteps.DL_RESET_DSP2
                    ' After the final reboot both outcomes close the port; a successful run logs
                    ' Done! first.
                    If DSP.Reboot() Then
                        Status_messages.Add("Error in Reboot sending!")
                        Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                    Else
                        Status_messages.Add("Reboot DSP:" & DSP_nr_text)
                        Status_messages.Add("Done!")
                        Download_State = DownloaderSteps.DL_CLOSE_COM_PORT
                    End If

                Case DownloaderSteps.DL_CLOSE_COM_PORT
                    ' Whether or not closing works, the run ends through DL_IDLE.
                    If Port.close() Then
                        Status_messages.Add("Error in port closing!")
                    Else
                        Status_messages.Add("Port closed!")
                    End If
                    Download_State = DownloaderSteps.DL_IDLE

                ' Logs the end banner and leaves the loop; Download_Running is cleared only after
                ' the loop, so a new download can start only then.
                Case DownloaderSteps.DL_IDLE
                    Status_messages.Add("--== Downloading Ended @! ==--")
                    Status_messages.Add(Now.ToString)
                    Status_messages.Add("--== Downloading Ended @! ==--")
                    Exit Do
            End Select
            Thread.Sleep(1)
        Loop

        ' Clearing this lets Download_Start accept a new run.
        Download_Running = False
    End Sub

#End Region

#Region "Port interface"

    Private Sub Port_List_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Port_List.SelectedIndexChanged
        ' The address and port fields matter only for TCP/IP, so they are enabled only for that
        ' entry.
        If Port_List.SelectedItem = "TCP/IP" Then
            IP_Address.Enabled = True
            IP_Port.Enabled = True
            IP_Address_Label.Enabled = True
            IP_Port_Label.Enabled = True
        Else
            IP_Address.Enabled = False
            IP_Port.Enabled = False
            IP_Address_Label.Enabled = False
            IP_Port_Label.Enabled = False
        End If
        ' Every change of the port choice is passed to Port at once, and also saved unless
        ' settings are being loaded.
        Port.Port = Port_List.SelectedItem
        If settings_loading = False Then Settings_save()
    End Sub

    Private Sub IP_Address_TextChanged(sender As Object, e As EventArgs) Handles IP_Address.TextChanged
        ' Saved on every text change, so each typed character rewrites the settings.
        Port.IP_Address = IP_Address.Text
        If settings_loading = False Then Settings_save()
    End Sub

    Private Sub IP_Port_TextChanged(sender As Object, e As EventArgs) Handles IP_Port.TextChanged
        ' Text that is no port number gives port 0, which no connection opens.
        Integer.TryParse(IP_Port.Text, Port.IP_Port)
        If settings_loading = False Then Settings_save()
    End Sub

#End Region

#Region "DSP_number"

    Private Sub DSP_nr_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DSP_nr.SelectedIndexChanged
        If settings_loading = False Then Settings_save()
    End Sub

#End Region

#Region "Program File browse"

    Private Sub SW_file_TextChanged(sender As Object, e As EventArgs) Handles SW_file.TextChanged
        ' An empty path is not saved, so clearing the box keeps the last saved file.
        If Not settings_loading And SW_file.Text <> "" Then Settings_save()
    End Sub

#End Region

#Region "Refresh"

    ''' <summary>
    ''' Moves at most one queued line per tick from the shared list into the list box, so a burst of
    ''' messages from the worker thread shows up over several ticks.
    ''' </summary>
    Private Sub Refresh_Timer_Tick(sender As Object, e As EventArgs) Handles Refresh_Timer.Tick
        If Status_messages.Count <> 0 Then
            Status_box.Items.Add(Status_messages.Item(0))
            Status_messages.RemoveAt(0)
        End If
        ' The bar follows the numeric value of the current step, times five.
        Overall_progressbar.Value = Download_State * 5
    End Sub

#End Region

#Region "Program file browsing"

    Private Sub SW_file_browser_BTN_Click(sender As Object, e As EventArgs) Handles SW_file_browser_BTN.Click
        ' Clearing the name first means that closing the dialog without a choice leaves the name
        ' empty, so SW_file keeps its text.
        SW_Reader.FileName = ""

        SW_Reader.Filter = "All supported file types (*.mhx, *.mcs, *.bin)|*.mhx;*.mcs;*.bin"
        SW_Reader.Filter += "|Motorola S File Record (*.mhx)|*.mhx"
        SW_Reader.Filter += "|Xilinx MCS (IntelHEX) (*.mcs)|*.mcs"
        SW_Reader.Filter += "|Xilinx BIN (*.bin)|*.bin"

        SW_Reader.CheckFileExists = True
        SW_Reader.ShowDialog()
        If SW_Reader.FileName <> "" Then
            SW_file.Text = SW_Reader.FileName
        End If

    End Sub

#End Region

#Region "Project layer"

    ''' <summary>
    ''' Finds each table whose row 0 has the selected project name and copies its columns into the
    ''' profile fields; if several tables match, the last one applied wins.
    ''' </summary>
    Private Sub CB_ProjectList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_ProjectList.SelectedIndexChanged
        For Each ProjectFromStore As DataTable In ProjectManager.ProjectStore.Tables

            If ProjectFromStore.Rows(0).Item("Project_name") = CB_ProjectList.SelectedItem.ToString Then
                ' The values are converted implicitly, so a missing column or a value that does
                ' not convert ends up in the Catch; fields set before the failing column keep
                ' their new values, and Settings_save is skipped.
                Try
                    cHeader = ProjectFromStore.Rows(0).Item("Project_name")
                    Me.Text = cHeader & " downloader " & cVersion

                    Address_size = ProjectFromStore.Rows(0).Item("Address_size")
                    Addressable_size = ProjectFromStore.Rows(0).Item("Addressable_size")
                    Command_timeout = ProjectFromStore.Rows(0).Item("Command_timeout")
                    Erase_timeout = ProjectFromStore.Rows(0).Item("Erase_timeout")
                    ProgramWholeMemory = ProjectFromStore.Rows(0).Item("ProgramWholeMemory")

                    Downloader_required = ProjectFromStore.Rows(0).Item("Downloader_required")
                    Downloader_file_name = ProjectFromStore.Rows(0).Item("Downloader_file_name")
                    Downloader_BaudRate = ProjectFromStore.Rows(0).Item("Downloader_BaudRate")

                    API_required = ProjectFromStore.Rows(0).Item("API_required")
                    API_start_address = ProjectFromStore.Rows(0).Item("API_start_address")
                    API_end_address = ProjectFromStore.Rows(0).Item("API_end_address")
                    API_file_name = ProjectFromStore.Rows(0).Item("API_file_name")
                    API_BaudRate = ProjectFromStore.Rows(0).Item("API_BaudRate")

                    BOOT_required = ProjectFromStore.Rows(0).Item("BOOT_required")
                    BOOT_start_address = ProjectFromStore.Rows(0).Item("BOOT_start_address")
                    BOOT_end_address = ProjectFromStore.Rows(0).Item("BOOT_end_address")
                    BOOT_Sector_From = ProjectFromStore.Rows(0).Item("BOOT_Sector_From")
                    BOOT_Sector_To = ProjectFromStore.Rows(0).Item("BOOT_Sector_To")
                    BOOT_serial_address = ProjectFromStore.Rows(0).Item("BOOT_serial_address")
                    BOOT_BaudRate = ProjectFromStore.Rows(0).Item("BOOT_BaudRate")

                    SW_start_address = ProjectFromStore.Rows(0).Item("SW_start_address")
                    SW_end_address = ProjectFromStore.Rows(0).Item("SW_end_address")
                    SW_CRC_required = ProjectFromStore.Rows(0).Item("SW_CRC_required")
                    SW_CRC_address = ProjectFromStore.Rows(0).Item("SW_CRC_address")
                    SW_Sector_From = ProjectFromStore.Rows(0).Item("SW_Sector_From")
                    SW_Sector_To = ProjectFromStore.Rows(0).Item("SW_Sector_To")
                    SW_BaudRate = ProjectFromStore.Rows(0).Item("SW_BaudRate")


                Catch ex As Exception
                    MsgBox("Error in project descriptor!")
                    Exit Sub
                End Try
            End If

        Next

        If settings_loading = False Then Settings_save()
    End Sub

#End Region

#Region "Program type selection"

    Private Sub RB_ProgramType_BootJumper_CheckedChanged(sender As Object, e As EventArgs) Handles RB_ProgramType_BootJumper.CheckedChanged
        SerialNumber_Label.Enabled = True
        SerialNumber.Enabled = True
        Program_Label.Text = "Boot program file:"
    End Sub

    Private Sub RB_ProgramType_Boot_CheckedChanged(sender As Object, e As EventArgs) Handles RB_ProgramType_Boot.CheckedChanged
        SerialNumber_Label.Enabled = True
        SerialNumber.Enabled = True
        Program_Label.Text = "Boot program file:"
    End Sub

    Private Sub RB_ProgramType_Program_CheckedChanged(sender As Object, e As EventArgs) Handles RB_ProgramType_Program.CheckedChanged
        SerialNumber_Label.Enabled = False
        SerialNumber.Enabled = False
        Program_Label.Text = "Program file:"
    End Sub

#End Region

#Region "FileFunctions"

    ''' <summary>
    ''' Returns True on failure like the other helpers here: the result starts as True and only the
    ''' Motorola or Intel reader call can change it, chosen by the file extension in any case.
    ''' </summary>
    Private Function ReadFLASHFile(ByVal FilePath As String, ByRef Memory As DSP_Memory) As Boolean
        ReadFLASHFile = True
        ' The reader is opened before the extension is checked, and it is closed after any of the
        ' cases.
        Dim objReader As New StreamReader(FilePath)
        Select Case System.IO.Path.GetExtension(FilePath).ToLower

            Case ".mhx"
                ReadFLASHFile = MotorolaHEXTool.Reader(objReader, Memory)
            Case ".mcs"
                ReadFLASHFile = IntelHEXTool.IntelHEXTool_Reader(objReader, Memory)
            Case ".bin"
        End Select
        objReader.Close()
    End Function

#End Region

#Region "Send Program"
    ''' <summary>
    ''' Only buffer blocks that lie wholly inside start_address..end_address are sent, or with
    ''' ProgramWholeMemory the part of the whole buffer inside it. A block that crosses either bound
    ''' is skipped without any message. package_number is reset once per call, so packages are
    ''' numbered one after another across every block sent in this call.
    ''' </summary>
    Public Function Send_PRG(ByVal start_address As UInteger, ByVal end_address As UInteger, ByVal Memory As DSP_Memory, ByVal Type As MUCIProtocol.DownloadType_t) As Boolean
        package_number = 0
        Dim block_start_address As UInteger
        Dim block_end_address As UInteger
        ' Treats the buffer as one range, from the first block's start to the last block's end,
        ' gaps included, cut to start_address..end_address. This needs at least one block, and it
        ' expects the blocks to be stored in ascending address order.
        If ProgramWholeMemory = True Then
            ' Start is the larger of the first block's start and start_address, and end the
            ' smaller of the last block's end and end_address. With blocks 100-1FF and 300-3FF and
            ' a range of 180-37F, one range 180-37F is sent, including the words between the
            ' blocks.
            block_start_address = Math.Max(Memory.Start_Addresses(0), start_address)
            block_end_address = Math.Min(Memory.End_Addresses(Memory.Start_Addresses.Count - 1), end_address)
            ' If the blocks do not overlap the range the start ends up past the end, SendRange
            ' sends nothing, and the call returns False.
            If block_start_address >= start_address And block_end_address <= end_address AndAlso SendRange(block_start_address, block_end_address, Memory, Type) Then Return True
        Else
            ' With a range of 100-1FF, a block 100-17F is sent, while a block 180-27F is skipped
            ' because it ends past 1FF.
            For block_number As Integer = 0 To Memory.Start_Addresses.Count - 1 Step 1
                block_start_address = Memory.Start_Addresses(block_number)
                block_end_address = Memory.End_Addresses(block_number)
                ' Returns True at the first failed range; when it falls off the end the result is
                ' the default False, which the callers read as success.
                If block_start_address >= start_address And block_end_address <= end_address AndAlso SendRange(block_start_address, block_end_address, Memory, Type) Then Return True
            Next
        End If
    End Function

    ''' <summary>
    ''' Sends one address range in packages of PACKAGE_SIZE words, and only the last package may be
    ''' shorter. If PACKAGE_SIZE is 4 and the range is 10 to 19, the packages are 10-13 (14 &lt;=
    ''' 19), 14-17 (18 &lt;= 19) and then 18-19, which is 19 - 18 + 1 = 2 words. A range of 10 to
    ''' 14 gives 10-13 and then 14-14.
    ''' </summary>
    Public Function SendRange(ByVal start_address As UInteger, ByVal end_address As UInteger, ByVal Memory As DSP_Memory, ByVal Type As MUCIProtocol.DownloadType_t) As Boolean
        ' current_addr takes the UInteger type of start_address, so the address arithmetic below
        ' stays unsigned.
        Dim current_addr = start_address
        Dim Data_part() As UInt16

        Do While current_addr <= end_address
            ' A full package is taken only if at least one word remains after it; otherwise the
            ' rest, from 1 to PACKAGE_SIZE words, goes through the shorter path below.
            If current_addr + PACKAGE_SIZE <= end_address Then
                ReDim Data_part(PACKAGE_SIZE)
                For i As UInteger = 0 To PACKAGE_SIZE - 1 Step 1
                    Data_part(i) = Memory.Buffer(current_addr + i)
                Next
                If DSP.Send_PRG(current_addr, PACKAGE_SIZE, package_number, Data_part, Type) Then Return True
            Else
                ' Also reached when the rest is exactly PACKAGE_SIZE words: with size 4 and range
                ' 10 to 17, the second package starts at 14, 18 is past 17, and 17 - 14 + 1 = 4
                ' words are sent here.
                ReDim Data_part(end_address - current_addr + 1)
                For i As UInteger = 0 To end_address - current_addr Step 1
                    Data_part(i) = Memory.Buffer(current_addr + i)
                Next
                ' Returns True at the first failed package; package_number is not advanced for it.
                If DSP.Send_PRG(current_addr, end_address - current_addr + 1, package_number, Data_part, Type) Then Return True
            End If
            package_number += 1
            ' Steps by a full package even after the last short one, which moves current_addr past
            ' end_address and ends the loop.
            current_addr = current_addr + PACKAGE_SIZE
        Loop
    End Function

#End Region

End Class
