''' <summary>
''' Two button handlers exercise XMLReader. The first reads a file chosen in an open dialog and
''' copies each variable's name, address, type and mask into DataSet2's Variables table, ignoring
''' the read result and the display type. The second writes the sample file to a path picked in a
''' save dialog, but only when that dialog returns OK.
''' </summary>
Public Class XMLReaderTest
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim Reader As New XMLReader()
        Dim Counter As Integer


        OpenFileDialog1.ShowDialog()

        Reader.ReadXMLFile(OpenFileDialog1.FileName)

        For Counter = 0 To Reader.Variables.Count - 1
            Dim Row As DataRow
            Row = DataSet2.Tables("Variables").NewRow()
            Row.Item("Name") = Reader.Variables(Counter).Name
            Row.Item("Address") = Reader.Variables(Counter).Address
            Row.Item("Type") = Reader.Variables(Counter).Type
            Row.Item("Mask") = Reader.Variables(Counter).Mask
            DataSet2.Tables("Variables").Rows.Add(Row)

        Next

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim Reader As New XMLReader()

        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Return

        Reader.WriteXMLFile(SaveFileDialog1.FileName)
    End Sub
End Class
