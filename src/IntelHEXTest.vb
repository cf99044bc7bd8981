''' <summary>
''' Lets the user pick an Intel HEX file, parses it into a DSP_Memory image and dumps that image as
''' raw bytes to a fixed binary file, then shows a message.
''' </summary>
Public Class IntelHEXTest
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim FLASH_Memory As New DSP_Memory

        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Return
        Dim reader As New IO.StreamReader(OpenFileDialog1.FileName)
        Dim Failed As Boolean = IntelHEXTool.IntelHEXTool_Reader(reader, FLASH_Memory)
        reader.Close()
        ' The reader has shown why it failed.
        If Failed Then Return

        Using fs As New IO.BinaryWriter(IO.File.Open("d:\Test.bin", IO.FileMode.Create))
            ' Writes addresses 0 through the last entry of End_Addresses inclusive, keeping only
            ' the low byte of each buffer entry.
            For i As Integer = 0 To FLASH_Memory.End_Addresses.Item(FLASH_Memory.End_Addresses.Count - 1)
                fs.Write(Convert.ToByte(FLASH_Memory.Buffer(i) And 255))
            Next
        End Using

        MsgBox("Vege")
    End Sub
End Class
