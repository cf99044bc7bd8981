''' <summary>
''' The board link as the downloader sees it: it keeps what its callers set once (the DSP address,
''' the addressable size and the answer timeout) and hands every command on to MimeTiaProt, which
''' builds and reads the frames. Members return a failure instead of throwing, so a timeout, a bad
''' checksum or a dead link never leaves the download thread as an exception.
''' </summary>
Public Class MUCIProtocol

    Public Enum PingAnswers_t
        MON_PING_APP_RUN = MimeTiaProt.MON_PING_APP_RUN
        MON_PING_BOOT_RUN_CHK_OK = MimeTiaProt.MON_PING_BOOT_RUN_CHK_OK
        MON_PING_BOOT_RUN_CHK_NOK = MimeTiaProt.MON_PING_BOOT_RUN_CHK_NOK
        MON_PING_FLASHAPI_RUN = MimeTiaProt.MON_PING_FLASHAPI_RUN
    End Enum

    Public Enum DownloadType_t
        DLT_API_SEND = MimeTiaProt.API_SEND
        DLT_SW_SEND = MimeTiaProt.SW_SEND
    End Enum

    ''' <summary>
    ''' Modbus address of the board's BRB trigger variable.
    ''' </summary>
    Public Const BRB_TRIGGER_ADDRESS As UInt32 = &H100

    ''' <summary>
    ''' Bits per address: 16 for the DSPs' word-addressed flash, 8 for a byte image.
    ''' </summary>
    Private AddressableSize As UInt32 = 16

    Public Sub Set_DSP_Address(ByVal Address As UInt32)
        MimeTiaProt.MimeTia_DSP_nr = Address
    End Sub

    Public Sub Set_AddressableSize(ByVal Size As UInt32)
        AddressableSize = Size
    End Sub

    ''' <summary>
    ''' Milliseconds to wait for an answer.
    ''' </summary>
    Public Sub Set_Timeout(ByVal Timeout As UInt32)
        MimeTiaProt.Receive_timeout = Timeout
    End Sub

    ''' <summary>
    ''' Returns 0 and the board's state in Status when it answers, and 1 when it does not.
    ''' </summary>
    Public Function Ping(ByRef Status As PingAnswers_t) As UInt32
        Try
            Status = MimeTiaProt.Ping(MimeTiaProt.MimeTia_DSP_nr)
            Return 0
        Catch ex As Exception
            Return 1
        End Try
    End Function

    Public Function Reboot() As Boolean
        Try
            Return MimeTiaProt.Reboot(MimeTiaProt.MimeTia_DSP_nr)
        Catch ex As Exception
            Return True
        End Try
    End Function

    Public Function Start_API() As Boolean
        Try
            Return MimeTiaProt.Start_API(MimeTiaProt.MimeTia_DSP_nr)
        Catch ex As Exception
            Return True
        End Try
    End Function

    Public Function Erase_Flash(ByVal Sector As UInt32) As Boolean
        Try
            Return MimeTiaProt.Erase_Flash(MimeTiaProt.MimeTia_DSP_nr, Sector)
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Sends one package of Count units from Data() at Address and reads its answer. True on
    ''' failure.
    ''' </summary>
    Public Function Send_PRG(ByVal Address As UInt32, ByVal Count As UInt32, ByVal PackageNumber As UInt32, ByVal Data() As UInt16, ByVal Type As DownloadType_t) As Boolean
        Try
            Return MimeTiaProt.Send_Package(MimeTiaProt.MimeTia_DSP_nr, Type, Address, Count, PackageNumber, Data, AddressableSize \ 8)
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Reads StartAddress..EndAddress from the board in packages of PACKAGE_SIZE words into
    ''' Memory.Buffer and adds the range to Memory's blocks. True on failure.
    ''' </summary>
    Public Function Read_PRG(ByVal DSP_nr As UInt32, ByVal Memory As DSP_Memory, ByVal StartAddress As UInt32, ByVal EndAddress As UInt32) As Boolean
        Try
            For address As UInt32 = StartAddress To EndAddress Step MimeTiaProt.PACKAGE_SIZE
                Dim words() As UInt32 = MimeTiaProt.Read_Flash(DSP_nr, address, Math.Min(MimeTiaProt.PACKAGE_SIZE, EndAddress - address + 1))
                For i As Integer = 0 To words.Length - 1
                    Memory.Buffer(address + i) = words(i)
                Next
            Next
            Memory.Start_Addresses.Add(StartAddress)
            Memory.End_Addresses.Add(EndAddress)
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Writes 1 to the board's BRB trigger variable with a Modbus write. True on failure.
    ''' </summary>
    Public Function BRB_Trigger() As Boolean
        Try
            MimeTiaProt.MB_Write(MimeTiaProt.MimeTia_DSP_nr, New UInt32() {BRB_TRIGGER_ADDRESS}, New UInt32() {1}, 1)
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

End Class
