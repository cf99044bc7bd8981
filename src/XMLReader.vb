''' <summary>
''' Moves variable lists, each entry holding a name, address, type, mask and display type, between
''' XML files and the public Variables list by way of a DataTable with five fixed columns.
''' ReadXMLFile loads the file into that table and appends one VariableStruct per row to Variables,
''' which it never clears, so repeated reads accumulate. ReadXMLFile returns True when the file is
''' missing or reading fails and False otherwise. WriteXMLFile writes a table holding two fixed
''' sample rows and always returns False.
''' </summary>
Public Class XMLReader
    Public Variables As New List(Of CoffReader.VariableStruct)
    Public Function ReadXMLFile(ByVal Path As String) As Boolean

        Dim VariableTable As New DataTable
        VariableTable.TableName = "ModBus_Variables"

        VariableTable.Columns.Add("Name", GetType(String))
        VariableTable.Columns.Add("Address", GetType(UInteger))
        VariableTable.Columns.Add("Type", GetType(String))
        VariableTable.Columns.Add("Mask", GetType(UInteger))
        VariableTable.Columns.Add("DisplayType", GetType(UInteger))
        Dim Variable As CoffReader.VariableStruct
        If IO.File.Exists(Path) Then
            Try
                VariableTable.ReadXml(Path)
                For Each r As DataRow In VariableTable.Rows
                    Variable.Name = CStr(r.Item("Name"))
                    ' A row whose value cannot be converted throws into the Catch below, and the
                    ' rows read before it stay in Variables.
                    Variable.Address = CUInt(r.Item("Address"))
                    Variable.Type = CStr(r.Item("Type"))
                    Variable.Mask = CUInt(r.Item("Mask"))
                    Variable.DisplayType = CUInt(r.Item("DisplayType"))

                    Variables.Add(Variable)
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
    Public Function WriteXMLFile(ByVal Path As String) As Boolean

        Dim VariableTable As New DataTable
        VariableTable.TableName = "ModBus_Variables"

        VariableTable.Columns.Add("Name", GetType(String))
        VariableTable.Columns.Add("Address", GetType(UInteger))
        VariableTable.Columns.Add("Type", GetType(String))
        VariableTable.Columns.Add("Mask", GetType(UInteger))
        VariableTable.Columns.Add("DisplayType", GetType(UInteger))
        VariableTable.Rows.Add("Alma", 0, "U16", 0, 0)
        VariableTable.Rows.Add("Korte", 1, "U16", 0, 0)

        Try
            VariableTable.WriteXml(Path)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        Return False

    End Function

End Class
