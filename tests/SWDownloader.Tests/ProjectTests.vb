''' <summary>
''' Checks project profiles, the XML validator and the settings file, each test in a fresh working
''' folder made by NewFolder. ProjectManager.ProjectStore is shared state, so the tests clear its
''' tables before each load. DialogHelper closes the message boxes the code opens and keeps their
''' text for the assertions.
''' </summary>
Public Class ProjectTests

    ''' <summary>
    ''' A profile with the older field names, such as cDownloader_file_name, SW_SERIAL_address and
    ''' Clear_Sector_From, and with no Addressable_size or SW_CRC_required, which the loader must
    ''' map or fill in.
    ''' </summary>
    Private Const OldProfile As String = "<NewDataSet><Project><Project_name>OLD</Project_name>" &
        "<cDownloader_file_name>downloader.mhx</cDownloader_file_name><cAPI_file_name>api.mhx</cAPI_file_name>" &
        "<API_start_address>36864</API_start_address><API_end_address>40959</API_end_address>" &
        "<BOOT_start_address>4145152</BOOT_start_address><BOOT_end_address>4161535</BOOT_end_address>" &
        "<SW_SERIAL_address>4161406</SW_SERIAL_address><SW_start_address>4030464</SW_start_address>" &
        "<SW_end_address>4145150</SW_end_address><SW_CRC_address>4145151</SW_CRC_address>" &
        "<Clear_Sector_From>1</Clear_Sector_From><Clear_Sector_To>7</Clear_Sector_To></Project></NewDataSet>"

    <Fact>
    Public Sub OldProfileIsRewrittenAsV110AndCanBeChosenAtTheNextStart()
        NewFolder()
        File.WriteAllText("Projects/old.xml", OldProfile)
        Dim shipped As String = File.ReadAllText("Projects/sw28069.xml")
        ' The store is emptied first so the table count after this load reflects this load alone;
        ' this first load rewrites old.xml and reports it as ok.
        ProjectManager.ProjectStore.Tables.Clear()
        Using dialogs As New DialogHelper
            ProjectManager.LoadAvailableProjects()
            Assert.Contains("Project " & Path.GetFullPath("Projects/old.xml") & " ok!", dialogs.Texts)
        End Using
        Assert.Equal(1, ProjectManager.ProjectStore.Tables.Count)

        ' The second load reads the rewritten file: choosing OLD sets the form title from the
        ' profile and raises no message box, so no second rewrite took place.
        ProjectManager.ProjectStore.Tables.Clear()
        Using dialogs As New DialogHelper
            ProjectManager.LoadAvailableProjects()
            Dim form As New MimeTia_Downloader
            form.CB_ProjectList.Items.Add("OLD")
            form.CB_ProjectList.SelectedItem = "OLD"
            Assert.Equal("OLD downloader 0.51", form.Text)
            Assert.Empty(dialogs.Texts)
        End Using
        Dim migrated As DataRow = ProjectManager.ProjectStore.Tables("old.xml").Rows(0)
        ' Each old field arrives under its new name, e.g. SW_SERIAL_address 4161406 becomes
        ' BOOT_serial_address; the absent Addressable_size and SW_CRC_required come out as 16 and
        ' True. The shipped profile stays byte for byte the same.
        Assert.Equal("4161406", migrated("BOOT_serial_address"))
        Assert.Equal("1", migrated("SW_Sector_From"))
        Assert.Equal("7", migrated("SW_Sector_To"))
        Assert.Equal("api.mhx", migrated("API_file_name"))
        Assert.Equal("16", migrated("Addressable_size"))
        Assert.Equal("True", migrated("SW_CRC_required"))
        Assert.Equal(shipped, File.ReadAllText("Projects/sw28069.xml"))
    End Sub

    <Fact>
    Public Sub ValidatorPassesTheShippedProfileAndShowsEachSchemaError()
        NewFolder()
        Assert.False(ProjectManager.CreateprojectSchema_v110())
        Dim validator As New XMLValidator
        validator.Show()
        Using dialogs As New DialogHelper
            validator.Button1.PerformClick()
            ' The watcher polls every 100 ms, so this pause gives it time to catch any box the
            ' first click raised before the test asserts there was none.
            Threading.Thread.Sleep(300)
            Assert.Empty(dialogs.Texts)

            ' An element the schema does not know, inserted before SW_BaudRate, must be named in a
            ' reported error.
            File.WriteAllText("Projects/sw28069.xml", File.ReadAllText("Projects/sw28069.xml").Replace("<SW_BaudRate>", "<Colour>red</Colour><SW_BaudRate>"))
            validator.Button1.PerformClick()
            Assert.Contains("Colour", dialogs.AllTexts())
        End Using
        validator.Close()
    End Sub

    <Fact>
    Public Sub SettingsSavedFromTheMainFormComeBack()
        NewFolder()
        Dim form As MimeTia_Downloader = SW_Downloader.My.MyProject.Forms.MimeTia_Downloader
        form.Port_List.Items.AddRange({"COM1", "TCP/IP"})
        form.Port_List.SelectedItem = "TCP/IP"
        form.IP_Address.Text = "127.0.0.2"
        form.IP_Port.Text = "2000"
        form.DSP_nr.SelectedItem = "3"
        form.SW_file.Text = "prog.mhx"
        Settings_save()

        ' Every field is overwritten before Settings_load, so each assertion sees only what came
        ' back through the settings file.
        form.Port_List.SelectedItem = "COM1"
        form.IP_Address.Text = ""
        form.IP_Port.Text = "1"
        form.DSP_nr.SelectedItem = "0"
        form.SW_file.Text = ""
        Settings_load()
        Assert.Equal("TCP/IP", form.Port_List.SelectedItem)
        Assert.Equal("127.0.0.2", form.IP_Address.Text)
        Assert.Equal("2000", form.IP_Port.Text)
        Assert.Equal("3", form.DSP_nr.SelectedItem)
        Assert.Equal("prog.mhx", form.SW_file.Text)

        ' A cleared port field is no number.
        form.IP_Port.Text = ""
        Assert.Equal(0, GlobalVariables.Port.IP_Port)
    End Sub
End Class
