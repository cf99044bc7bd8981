' Shows a memory image as rows of 16 values in a rich text box. The image comes either from a
' buffer filled by parsing an .mhx file picked in a dialog, or from the downloader's read-back
' buffer. Radio buttons only set the shared fields for source, number format and separator. Those
' settings take effect when Refresh is pressed, which picks the buffer and passes its address span
' to the formatter.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.IO
Imports System.Windows.Forms
Imports SW_Downloader.GlobalVariables

Public Class MHXViewer

    ''' <summary>
    ''' Filled by the .mhx loader and displayed only while the source is SW_BUFFER.
    ''' </summary>
    Private SW_buffer As New DSP_Memory

    Private objReader As StreamReader
    Private SWLoaded As Boolean = False

    ''' <summary>
    ''' Values per row, so row addresses advance by 16 (0x10).
    ''' </summary>
    Private Const DataInOneLine = &H10

    ''' <summary>
    ''' Goes between values in a row, never before the first or after the last.
    ''' </summary>
    Public SpaceHolder As String = " "
    Public ViewFormat As ViewFormat_t = ViewFormat_t.HEX
    ''' <summary>
    ''' Starts on the read-back buffer until the other radio button is chosen.
    ''' </summary>
    Private MemorySource As MemorySource_t = MemorySource_t.DSP_BUFFER

    Public Enum ViewFormat_t
        HEX = 0
        DEC = 1
    End Enum

    Public Enum MemorySource_t
        SW_BUFFER = 0
        DSP_BUFFER = 1
    End Enum

    Private Sub BTN_Refresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_Refresh.Click
        Dim Source As DSP_Memory = Nothing
        Select Case MemorySource
            Case MemorySource_t.DSP_BUFFER
                ' What the downloader read back from the board.
                Source = MimeTia_Downloader.ReadOut_buffer
            Case MemorySource_t.SW_BUFFER
                Source = SW_buffer
            Case Else

        End Select
        ' Shown from the first block's start to the last block's end; an empty source shows nothing.
        If Source IsNot Nothing AndAlso Source.Start_Addresses.Count > 0 Then
            ' Every address between blocks is printed too, with whatever the buffer holds there.
            FillTextBoxFromMHX(RichTextBox1, Source, Source.Start_Addresses(0), Source.End_Addresses(Source.End_Addresses.Count - 1))
        Else
            RichTextBox1.Clear()
        End If
    End Sub

    Public Sub FillTextBoxFromMHX(ByRef TextBox As RichTextBox, ByRef DSPMemory As DSP_Memory, ByVal StartAddress As UInt32, ByVal EndAddress As UInt32)
        Dim tempstring As String
        Dim aktstring As String = ""

        TextBox.Clear()

        ' Each row starts at StartAddress plus a multiple of 16 and reads 16 entries from there.
        ' For example, 0x100 to 0x11F gives rows 0x100 and 0x110, and a row starting just below
        ' EndAddress still reads all 16 entries.
        For Internal_address As UInt32 = StartAddress To EndAddress Step DataInOneLine
            aktstring = "0x" & Hex(Internal_address) & ": "

            For DataInOneLineCtr As UInt16 = 0 To DataInOneLine - 1
                ' With SpaceHolder empty, the values run together with no gap.
                If 0 < DataInOneLineCtr Then aktstring = aktstring & SpaceHolder

                Select Case ViewFormat
                    Case ViewFormat_t.HEX
                        ' Values are padded to four hex digits, so 0x2A becomes "2A" and then
                        ' "002A", keeping the columns aligned.
                        tempstring = Convert.ToString(CInt(DSPMemory.Buffer(Internal_address + DataInOneLineCtr)), 16).ToUpper
                        Select Case tempstring.Length
                            Case 1
                                aktstring = aktstring & "000" & tempstring
                            Case 2
                                aktstring = aktstring & "00" & tempstring
                            Case 3
                                aktstring = aktstring & "0" & tempstring
                            Case 4
                                aktstring = aktstring & tempstring
                        End Select
                    Case ViewFormat_t.DEC
                        ' Decimal values are not padded, so the columns can differ in width.
                        aktstring = aktstring & DSPMemory.Buffer(Internal_address + DataInOneLineCtr).ToString
                End Select
            Next DataInOneLineCtr
            aktstring = aktstring & Environment.NewLine
            TextBox.AppendText(aktstring)
        Next Internal_address
    End Sub

    Private Sub MegnyitásMHX1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MegnyitásMHX1ToolStripMenuItem.Click
        ' Clearing the name first means a cancelled dialog leaves it empty and skips loading.
        SW_Reader.FileName = ""
        SW_Reader.Filter = "Motorola S File Record (*.mhx)|*.mhx"
        SW_Reader.CheckFileExists = True
        SW_Reader.ShowDialog()

        If SW_Reader.FileName <> "" Then
            objReader = New StreamReader(SW_Reader.FileName)
            ' A True result from the reader is treated as failure and leaves SWLoaded False.
            If MotorolaHEXTool.Reader(objReader, SW_buffer) Then
                SWLoaded = False
                Status_messages.Add("Nem lehet megnyitni (" & SW_Reader.FileName & ")!")
            Else
                SWLoaded = True
                Status_messages.Add("MHX fájl beolvasva!")
            End If
        End If
    End Sub

    Private Sub RB_Data_Downloaded_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Data_Downloaded.CheckedChanged
        ' These handlers only change fields, so the text box changes on the next Refresh.
        If RB_Data_Downloaded.Checked Then MemorySource = MemorySource_t.SW_BUFFER
    End Sub

    Private Sub RB_Data_Readed_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Data_Readed.CheckedChanged
        If RB_Data_Readed.Checked Then MemorySource = MemorySource_t.DSP_BUFFER
    End Sub

    Private Sub RB_Space_Space_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Space_Space.CheckedChanged
        If RB_Space_Space.Checked Then SpaceHolder = " "
    End Sub

    Private Sub RB_Space_Semicolon_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Space_Semicolon.CheckedChanged
        If RB_Space_Semicolon.Checked Then SpaceHolder = ";"
    End Sub

    Private Sub RB_Space_None_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Space_None.CheckedChanged
        If RB_Space_None.Checked Then SpaceHolder = ""
    End Sub

    Private Sub RB_Format_HEX_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Format_HEX.CheckedChanged
        If RB_Format_HEX.Checked Then ViewFormat = ViewFormat_t.HEX
    End Sub

    Private Sub RB_Format_DEC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Format_DEC.CheckedChanged
        If RB_Format_DEC.Checked Then ViewFormat = ViewFormat_t.DEC
    End Sub
End Class
