Imports System.Xml
Imports System.IO
Module ProjectManager

    ''' <summary>
    ''' Values give the order of the migration steps, and Migrate_End must stay last.
    ''' </summary>
    Private Enum MigrationSteps
        Migrate_v100_to_v110 = 1
        Migrate_End = 2
    End Enum

    ''' <summary>
    ''' Holds one table per loaded project file, each named after its file.
    ''' </summary>
    Public ProjectStore As New DataSet

    Public Function LoadAvailableProjects() As Boolean
        ' src : http://www.codeproject.com/Articles/85667/How-To-Load-and-Save-XML-Data-Using-Visual-Basic

        If My.Computer.FileSystem.FileExists("Projects\Project_v1.1.0.xsd") = False Then
            ' This returns True on failure, so the message shows only when the schema could not be
            ' written.
            If CreateprojectSchema_v110() = True Then
                MsgBox("Cannot create project schema")
            End If
        End If

        If My.Computer.FileSystem.FileExists("Projects\Project_v1.0.0.xsd") = False Then
            If CreateprojectSchema_v100() = True Then
                MsgBox("Cannot create project schema")
            End If
        End If

        ' A validating reader throws on any element the v1.1.0 schema lacks; ReadXml alone would
        ' ignore it.
        Dim ProjectReaderSettings As New XmlReaderSettings
        ProjectReaderSettings.ValidationType = ValidationType.Schema
        ProjectReaderSettings.Schemas.Add("", "Projects\Project_v1.1.0.xsd")

        ' The Projects folder must exist under the working directory, or GetFiles throws.
        Dim DirInfo As New DirectoryInfo("Projects")

        For Each FileInfo As FileInfo In DirInfo.GetFiles
            ' The extension comparison is case-sensitive, so ".XML" files are not loaded.
            If FileInfo.Extension = ".xml" Then
                Dim TempDtTable As New DataTable    'Tem table for each found file in project folder 
                Try
                    ' read schema 
                    TempDtTable.ReadXmlSchema("Projects\Project_v1.1.0.xsd")
                    ' read xml
                    Using ProjectReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(FileInfo.FullName, ProjectReaderSettings)
                        TempDtTable.ReadXml(ProjectReader)
                    End Using
                    ' use file name as table name
                    TempDtTable.TableName = FileInfo.Name
                    ' add all available configs in our dataset
                    ProjectStore.Tables.Add(TempDtTable)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                    ' Any failure to read against the v1.1.0 schema is treated as an old-format
                    ' file. The migrated file is rewritten on disk but not added to ProjectStore
                    ' in this pass.
                    MigrateProject(FileInfo.FullName)
                End Try
            End If
        Next

    End Function

    Private Function MigrateProject(ByVal Path As String) As Boolean

        Dim Project_v100 As New DataTable
        Dim Project_v110 As New DataTable

        Dim MigrateState As MigrationSteps = MigrationSteps.Migrate_v100_to_v110
        ' Each case must move MigrateState forward or the loop never ends. A new format step goes
        ' before Migrate_End.
        While MigrateState <> MigrationSteps.Migrate_End
            Select Case MigrateState
                Case MigrationSteps.Migrate_v100_to_v110
                    Try
                        ' Needs Project_v1.0.0.xsd in Projects. If it is missing, the read throws
                        ' and the file is left as it is.
                        Project_v100.ReadXmlSchema("Projects\Project_v1.0.0.xsd")
                        Project_v110.ReadXmlSchema("Projects\Project_v1.1.0.xsd")

                        Project_v100.ReadXml(Path)

                        Dim TempRow As DataRow = Project_v110.NewRow

                        ' Keeps the old table name so the rewritten XML uses the same element
                        ' name.
                        Project_v110.TableName = Project_v100.TableName

                        ' Only row 0 of the old file is carried over. A file with no rows throws
                        ' here and ends in the catch below.
                        TempRow.Item("Project_name") = Project_v100.Rows(0).Item("Project_name")
                        ' Fields new in v1.1.0 get fixed defaults: 16 for Addressable_size, True
                        ' for API_required, SW_CRC_required, Downloader_required and BOOT_required,
                        ' 32 for Address_size, the old fixed 5.5 s answer wait for both timeouts,
                        ' False for ProgramWholeMemory and 57600 baud throughout. The old sector
                        ' range is the only one, so it serves the program and the boot sectors.
                        TempRow.Item("Addressable_size") = 16
                        TempRow.Item("API_required") = True
                        TempRow.Item("API_start_address") = Project_v100.Rows(0).Item("API_start_address")
                        TempRow.Item("API_end_address") = Project_v100.Rows(0).Item("API_end_address")
                        TempRow.Item("API_file_name") = Project_v100.Rows(0).Item("cAPI_file_name")
                        TempRow.Item("BOOT_start_address") = Project_v100.Rows(0).Item("BOOT_start_address")
                        TempRow.Item("BOOT_end_address") = Project_v100.Rows(0).Item("BOOT_end_address")
                        TempRow.Item("BOOT_serial_address") = Project_v100.Rows(0).Item("SW_SERIAL_address")
                        TempRow.Item("SW_start_address") = Project_v100.Rows(0).Item("SW_start_address")
                        TempRow.Item("SW_end_address") = Project_v100.Rows(0).Item("SW_end_address")
                        TempRow.Item("SW_CRC_required") = True
                        TempRow.Item("SW_CRC_address") = Project_v100.Rows(0).Item("SW_CRC_address")
                        TempRow.Item("Downloader_file_name") = Project_v100.Rows(0).Item("cDownloader_file_name")
                        TempRow.Item("SW_Sector_From") = Project_v100.Rows(0).Item("Clear_Sector_From")
                        TempRow.Item("SW_Sector_To") = Project_v100.Rows(0).Item("Clear_Sector_To")
                        TempRow.Item("BOOT_Sector_From") = Project_v100.Rows(0).Item("Clear_Sector_From")
                        TempRow.Item("BOOT_Sector_To") = Project_v100.Rows(0).Item("Clear_Sector_To")
                        TempRow.Item("Address_size") = 32
                        TempRow.Item("Command_timeout") = 5500
                        TempRow.Item("Erase_timeout") = 5500
                        TempRow.Item("ProgramWholeMemory") = False
                        TempRow.Item("Downloader_required") = True
                        TempRow.Item("BOOT_required") = True
                        TempRow.Item("Downloader_BaudRate") = 57600
                        TempRow.Item("API_BaudRate") = 57600
                        TempRow.Item("BOOT_BaudRate") = 57600
                        TempRow.Item("SW_BaudRate") = 57600

                        Project_v110.Rows.Add(TempRow)
                        ' In a data set the table is written under the schema's root element.
                        Call New DataSet().Tables.Add(Project_v110)
                        ' Overwrites the source file in place, and only after every field has been
                        ' copied, so an earlier failure leaves the old file untouched.
                        Project_v110.WriteXml(Path)
                        MsgBox("Project " & Path & " ok!")
                    Catch ex As Exception
                        MsgBox("Project Convert error")
                    End Try
                    MigrateState = MigrationSteps.Migrate_End
                Case MigrationSteps.Migrate_End

                ' Forces an exit for any state that has no handler.
                Case Else
                    MigrateState = MigrationSteps.Migrate_End
            End Select
        End While

    End Function

    Public Function CreateprojectSchema_v110() As Boolean


        ' Columns added by name only are String columns, so numbers and flags in project files are
        ' read and written as text.
        Dim ProjectSchemaTable As New DataTable
        ProjectSchemaTable.TableName = "Project"    'Microsoft XML Schema (XSD)

        'Build table columns 
        ProjectSchemaTable.Columns.Add("Project_name")      '1 project name 
        ProjectSchemaTable.Columns.Add("Address_size")      '2 address size, 
        ProjectSchemaTable.Columns.Add("Addressable_size")
        ProjectSchemaTable.Columns.Add("Command_timeout")   '3 command timeout 
        ProjectSchemaTable.Columns.Add("Erase_timeout")     '4 erase sector timeout 
        ProjectSchemaTable.Columns.Add("ProgramWholeMemory")    '5 we will program whole memory 
        ProjectSchemaTable.Columns.Add("Downloader_required")   '6 downloaderapigroup 
        ProjectSchemaTable.Columns.Add("Downloader_file_name")  '7 downloader file name 
        ProjectSchemaTable.Columns.Add("Downloader_BaudRate")   '8 downloader baud rate
        ProjectSchemaTable.Columns.Add("API_required")      '6 API 
        ProjectSchemaTable.Columns.Add("API_start_address")     '9 API start address 
        ProjectSchemaTable.Columns.Add("API_end_address")       '10 API end address
        ProjectSchemaTable.Columns.Add("API_file_name")     '7 API file name 
        ProjectSchemaTable.Columns.Add("API_BaudRate")      '8 API baud rate
        ProjectSchemaTable.Columns.Add("BOOT_required")     '6 Boot group 
        ProjectSchemaTable.Columns.Add("BOOT_start_address")    '11 boot start address 
        ProjectSchemaTable.Columns.Add("BOOT_end_address")      '12 boot end address 
        ProjectSchemaTable.Columns.Add("BOOT_Sector_From")      '13 BOOT_Sector_From
        ProjectSchemaTable.Columns.Add("BOOT_Sector_To")    '14 BOOT_Sector_To
        ProjectSchemaTable.Columns.Add("BOOT_serial_address")   '15 serial number
        ProjectSchemaTable.Columns.Add("BOOT_BaudRate")     '16 downloader baud rate
        ProjectSchemaTable.Columns.Add("SW_start_address")  '13 software start 
        ProjectSchemaTable.Columns.Add("SW_end_address")    '14 software end 
        ProjectSchemaTable.Columns.Add("SW_CRC_required")   'we will not use 
        ProjectSchemaTable.Columns.Add("SW_CRC_address")    '17 SW CRC 
        ProjectSchemaTable.Columns.Add("SW_Sector_From")    '18 clear sector from 
        ProjectSchemaTable.Columns.Add("SW_Sector_To")      '19 clear sector to 
        ProjectSchemaTable.Columns.Add("SW_BaudRate")       '20 downloader baud rate
        Try
            'Write schema
            ProjectSchemaTable.WriteXmlSchema("Projects\Project_v1.1.0.xsd")
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return True
        End Try
        Return False

    End Function


    Public Function CreateprojectSchema_v100() As Boolean


        Dim ProjectSchemaTable As New DataTable
        ' Uses the same table name "Project" as the v1.1.0 schema, so both versions share the same
        ' element name.
        ProjectSchemaTable.TableName = "Project"    'Microsoft XML Schema (XSD)

        'Build table columns 
        ProjectSchemaTable.Columns.Add("Project_name")  '1 project name 
        ProjectSchemaTable.Columns.Add("cDownloader_file_name") '2 downloader file name 
        ProjectSchemaTable.Columns.Add("cAPI_file_name")    '3 Downloader serial port configuration file name 
        ProjectSchemaTable.Columns.Add("API_start_address") '4 API ADDRESS 
        ProjectSchemaTable.Columns.Add("API_end_address") 'API ADDRESS END
        ProjectSchemaTable.Columns.Add("BOOT_start_address")    '5 BOOT VECTOR
        ProjectSchemaTable.Columns.Add("BOOT_end_address")  'BOOT VECTOR END
        ProjectSchemaTable.Columns.Add("SW_SERIAL_address")   '6 serial number
        ProjectSchemaTable.Columns.Add("SW_start_address")  '7 software start 
        ProjectSchemaTable.Columns.Add("SW_end_address")    '8 software end 
        ProjectSchemaTable.Columns.Add("SW_CRC_address")    '8 crc 
        ProjectSchemaTable.Columns.Add("Clear_Sector_From") '9 clear sector from 
        ProjectSchemaTable.Columns.Add("Clear_Sector_To")   '10 clear sector to 

        Try
            'Write schema
            ProjectSchemaTable.WriteXmlSchema("Projects\Project_v1.0.0.xsd")
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return True
        End Try
        Return False
    End Function

End Module
