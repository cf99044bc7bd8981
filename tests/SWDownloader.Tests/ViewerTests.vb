''' <summary>
''' Runs MHXViewer on a loaded file and on the main form's read-out buffer, and checks the text that
''' Refresh writes. Each line holds 16 words and starts at the first block's start.
''' </summary>
Public Class ViewerTests

    <Fact>
    Public Sub RefreshShowsTheOpenedFileInHexSeparatedBySpaces()
        NewFolder()
        Dim viewer As New MHXViewer
        viewer.Show()
        Assert.True(viewer.FájlToolStripMenuItem.Enabled)
        ' DialogHelper answers the open dialog with the full path of prog.mhx, and leaving the
        ' Using block waits for its watcher to stop.
        Using dialogs As New DialogHelper(Path.GetFullPath("prog.mhx"))
            viewer.MegnyitásMHX1ToolStripMenuItem.PerformClick()
        End Using
        viewer.RB_Data_Downloaded.Checked = True
        viewer.BTN_Refresh.PerformClick()

        Dim lines As String() = viewer.RichTextBox1.Text.Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("0x3D8000: 3C3D 3D3E 3E3F 3F40 4041 4142 4243 4344 4445 4546 4647 4748 4849 494A 4A4B 4B4C", lines(0))
        ' From the first block's start to the last block's end, &H3E012B, the gap read as erased.
        Assert.StartsWith("0x3D8030: FFFF FFFF", lines(3))
        ' &H3E012B - &H3D8000 is 33067, and 33067 \ 16 + 1 gives 2067 lines.
        Assert.Equal((&H3E012B - &H3D8000) \ 16 + 1, lines.Length)
        viewer.Close()
    End Sub

    <Fact>
    Public Sub RefreshShowsWhatWasReadBackInDecimalAndEmptiesForAnEmptySource()
        Dim viewer As New MHXViewer
        viewer.Show()
        Dim readOut As DSP_Memory = SW_Downloader.My.MyProject.Forms.MimeTia_Downloader.ReadOut_buffer
        readOut.Clear_memory()
        readOut.Buffer(&H10UI) = 42
        readOut.Buffer(&H11UI) = 7
        readOut.Start_Addresses.Add(&H10UI)
        readOut.End_Addresses.Add(&H11UI)
        viewer.RB_Data_Readed.Checked = True
        viewer.RB_Format_DEC.Checked = True
        viewer.RB_Space_Semicolon.Checked = True
        viewer.BTN_Refresh.PerformClick()
        ' Words past the block end at &H11 read as 65535, erased flash. In hex with no separator
        ' each word takes four digits, so 42 shows as 002A.
        Assert.StartsWith("0x10: 42;7;65535;65535;", viewer.RichTextBox1.Text)

        viewer.RB_Space_None.Checked = True
        viewer.RB_Format_HEX.Checked = True
        viewer.BTN_Refresh.PerformClick()
        Assert.StartsWith("0x10: 002A0007FFFF", viewer.RichTextBox1.Text)

        readOut.Clear_memory()
        viewer.BTN_Refresh.PerformClick()
        Assert.Equal("", viewer.RichTextBox1.Text)
        viewer.Close()
    End Sub
End Class
