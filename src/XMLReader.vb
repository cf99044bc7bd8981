Public Class XMLReader
    Public Variables As New List(Of CoffReader.VariableStruct)
    ''' <summary>
    ''' Returns False on success and True when the file is missing or cannot be read.
    ''' </summary>
    Public Function ReadXMLFile(ByVal Path As String) As Boolean

        Dim smth As New DataTable
        ' ReadXml matches rows by this table name, so it must equal the name WriteXMLFile writes.
        smth.TableName = "ModBus_Variables"

        smth.Columns.Add("Name", GetType(String))
        smth.Columns.Add("Address", GetType(UInteger))
        smth.Columns.Add("Type", GetType(String))
        smth.Columns.Add("Mask", GetType(UInteger))
        smth.Columns.Add("DisplayType", GetType(UInteger))
        Dim temp As CoffReader.VariableStruct
        If IO.File.Exists(Path) Then
            Try
                smth.ReadXml(Path)
                For Each r As DataRow In smth.Rows
                    ' An absent element gives DBNull, which fails conversion; variables added from
                    ' earlier rows stay in Variables.
                    temp.Name = CStr(r.Item("Name"))
                    temp.Address = CUInt(r.Item("Address"))
                    temp.Type = CStr(r.Item("Type"))
                    temp.Mask = CUInt(r.Item("Mask"))
                    temp.DisplayType = CUInt(r.Item("DisplayType"))

                    Variables.Add(temp)
                Next

            Catch ex As Exception
                MsgBox(ex.ToString)
                MsgBox("Error at XML file reading.")
                Return True
            End Try
        Else
            Return True
        End If


        Return False

    End Function
    ''' <summary>
    ''' Writes two fixed sample rows; False is returned even when writing fails.
    ''' </summary>
    Public Function WriteXMLFile(ByVal Path As String) As Boolean

        Dim smth As New DataTable
        smth.TableName = "ModBus_Variables"

        smth.Columns.Add("Name", GetType(String))
        smth.Columns.Add("Address", GetType(UInteger))
        smth.Columns.Add("Type", GetType(String))
        smth.Columns.Add("Mask", GetType(UInteger))
        smth.Columns.Add("DisplayType", GetType(UInteger))
        smth.Rows.Add("Alma", 0, "U16", 0, 0)
        smth.Rows.Add("Korte", 1, "U16", 0, 0)

        Try
            smth.WriteXml(Path)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        Return False

    End Function

End Class
