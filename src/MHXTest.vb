''' <summary>
''' Test form that reads a flash image from a fixed .mhx path into a shared DSP_Memory and writes it
''' back out in Motorola hex format; a second button opens COM6 at 57600 baud, erases flash through
''' the DSP and closes the port.
''' </summary>
Public Class MHXTest
    Dim FLASH_Memory As New DSP_Memory
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' ReadFLASHFile returns True on failure, so nothing is written then.
        If ReadFLASHFile("d:\sw280049boot.mhx", FLASH_Memory) Then Return
        Dim writer As New IO.StreamWriter("D:\Test.mhx")
        MotorolaHEXTool.Writer(writer, FLASH_Memory)
        writer.Close()
    End Sub

    Private Function ReadFLASHFile(ByVal FilePath As String, ByRef Memory As DSP_Memory) As Boolean
        Dim Result As Boolean = True
        Dim reader As New IO.StreamReader(FilePath)


        ' The parser is chosen by the lower-cased extension; for .bin or any other extension no
        ' reader runs and Result stays True, which counts as failure.
        Select Case IO.Path.GetExtension(FilePath).ToLower
            Case ".mhx"
                Result = MotorolaHEXTool.Reader(reader, Memory)
            Case ".mcs"
                Result = IntelHEXTool.IntelHEXTool_Reader(reader, Memory)
            Case ".bin"
        End Select

        reader.Close()
        Return Result

    End Function

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        GlobalVariables.Port.Port = "COM6"
        GlobalVariables.Port.BaudRate = 57600
        GlobalVariables.Port.DataBits = 8
        GlobalVariables.Port.Parity = IO.Ports.Parity.None
        GlobalVariables.Port.StopBits = IO.Ports.StopBits.One
        GlobalVariables.Port.open()
        GlobalVariables.DSP.Erase_Flash(0)
        GlobalVariables.Port.close()
    End Sub
End Class
