''' <summary>
''' Holds program-wide shared state that any code in the project reads and writes directly: one
''' Connection and one MUCIProtocol instance created when the module loads, a list of status
''' messages, the current downloader step, option flags and input text.
''' </summary>
Module GlobalVariables
    Public Port As New Connection
    Public DSP As New MUCIProtocol
    Public Status_messages As New ArrayList
    Public Download_State As DownloaderSteps
    Public BOOTJUMPER_is_checked As Boolean = False
    Public BOOT_is_checked As Boolean = False
    Public SWVERIFY_is_checked As Boolean = False
    Public Download_Running As Boolean = False
    Public SW_file_path As String
    Public DSP_nr_text As String
    Public SerialNumber_text As String
    Public Enum DownloaderSteps
        DL_WRITE_HEADER = 0
        DL_CHECK_FILES = 1
        DL_CHECK_SERIAL = 2
        DL_OPEN_PORT = 3
        DL_READ_DOWNLOADER = 4
        DL_SEND_DOWNLOADER = 5
        DL_PING_DEVICE = 6
        DL_RESET_DSP1 = 7
        DL_READ_API = 8
        DL_SEND_API = 9
        DL_START_API = 10
        DL_ERASE_FLASH = 11
        DL_READ_SW = 12
        DL_SEND_SW = 13
        DL_WRITE_BOOT_SERIAL = 14
        DL_WRITE_SW_CRC = 15
        DL_VERIFY_SW = 16
        DL_RESET_DSP2 = 17
        DL_CLOSE_COM_PORT = 18
        DL_IDLE = 19
        ''' <summary>
        ''' DL_STATE_COUNT is one more than DL_IDLE, so it equals the number of steps numbered 0
        ''' through 19.
        ''' </summary>
        DL_STATE_COUNT = 20

    End Enum

End Module
