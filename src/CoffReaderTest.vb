''' <summary>
''' Lets the user pick a file, reads it with CoffReader, and copies each variable's name, address,
''' type and mask into the Variables table of DataSet2.
''' </summary>
Public Class CoffReaderTest

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim myCoffReader As New CoffReader
        OpenFileDialog1.ShowDialog()
        myCoffReader.ReadCoffFile(OpenFileDialog1.FileName)

        ' Rows are appended without clearing the table first, so each click adds to earlier
        ' results.
        For i As Integer = 0 To myCoffReader.Variables.Count - 1 Step 1
            Dim newRow As DataRow
            newRow = DataSet2.Tables("Variables").NewRow
            newRow("Name") = myCoffReader.Variables(i).Name
            newRow("Address") = myCoffReader.Variables(i).Address
            newRow("Type") = myCoffReader.Variables(i).Type
            newRow("Mask") = myCoffReader.Variables(i).Mask
            DataSet2.Tables("Variables").Rows.Add(newRow)
        Next

    End Sub
End Class
