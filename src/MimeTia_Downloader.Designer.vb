<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MimeTia_Downloader
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MimeTia_Downloader))
        Me.API_Reader = New System.Windows.Forms.OpenFileDialog()
        Me.Port_List = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DSP_nr = New System.Windows.Forms.ComboBox()
        Me.Program_Label = New System.Windows.Forms.Label()
        Me.SW_file = New System.Windows.Forms.TextBox()
        Me.SW_file_browser_BTN = New System.Windows.Forms.Button()
        Me.SW_Reader = New System.Windows.Forms.OpenFileDialog()
        Me.BTN_Start = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.IP_Address = New System.Windows.Forms.TextBox()
        Me.IP_Port = New System.Windows.Forms.TextBox()
        Me.IP_Port_Label = New System.Windows.Forms.Label()
        Me.IP_Address_Label = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CB_VerifyProgram = New System.Windows.Forms.CheckBox()
        Me.RB_ProgramType_Program = New System.Windows.Forms.RadioButton()
        Me.RB_ProgramType_Boot = New System.Windows.Forms.RadioButton()
        Me.RB_ProgramType_BootJumper = New System.Windows.Forms.RadioButton()
        Me.SerialNumber_Label = New System.Windows.Forms.Label()
        Me.SerialNumber = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Overall_progressbar = New System.Windows.Forms.ProgressBar()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Status_box = New System.Windows.Forms.ListBox()
        Me.Downloader_Reader = New System.Windows.Forms.OpenFileDialog()
        Me.Refresh_Timer = New System.Windows.Forms.Timer(Me.components)
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.CB_ProjectList = New System.Windows.Forms.ComboBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'API_Reader
        '
        Me.API_Reader.FileName = "OpenFileDialog1"
        '
        'Port_List
        '
        Me.Port_List.FormattingEnabled = True
        Me.Port_List.Location = New System.Drawing.Point(81, 19)
        Me.Port_List.Name = "Port_List"
        Me.Port_List.Size = New System.Drawing.Size(96, 21)
        Me.Port_List.Sorted = True
        Me.Port_List.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Port:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 99)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "DSP nr.:"
        '
        'DSP_nr
        '
        Me.DSP_nr.FormattingEnabled = True
        Me.DSP_nr.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.DSP_nr.Location = New System.Drawing.Point(81, 96)
        Me.DSP_nr.Name = "DSP_nr"
        Me.DSP_nr.Size = New System.Drawing.Size(96, 21)
        Me.DSP_nr.Sorted = True
        Me.DSP_nr.TabIndex = 6
        '
        'Program_Label
        '
        Me.Program_Label.AutoSize = True
        Me.Program_Label.Location = New System.Drawing.Point(6, 109)
        Me.Program_Label.Name = "Program_Label"
        Me.Program_Label.Size = New System.Drawing.Size(65, 13)
        Me.Program_Label.TabIndex = 8
        Me.Program_Label.Text = "Program file:"
        '
        'SW_file
        '
        Me.SW_file.Location = New System.Drawing.Point(9, 125)
        Me.SW_file.Name = "SW_file"
        Me.SW_file.Size = New System.Drawing.Size(146, 20)
        Me.SW_file.TabIndex = 11
        '
        'SW_file_browser_BTN
        '
        Me.SW_file_browser_BTN.Location = New System.Drawing.Point(161, 123)
        Me.SW_file_browser_BTN.Name = "SW_file_browser_BTN"
        Me.SW_file_browser_BTN.Size = New System.Drawing.Size(24, 23)
        Me.SW_file_browser_BTN.TabIndex = 12
        Me.SW_file_browser_BTN.Text = "..."
        Me.SW_file_browser_BTN.UseVisualStyleBackColor = True
        '
        'SW_Reader
        '
        Me.SW_Reader.FileName = "OpenFileDialog1"
        '
        'BTN_Start
        '
        Me.BTN_Start.Location = New System.Drawing.Point(59, 177)
        Me.BTN_Start.Name = "BTN_Start"
        Me.BTN_Start.Size = New System.Drawing.Size(75, 23)
        Me.BTN_Start.TabIndex = 18
        Me.BTN_Start.Text = "Start"
        Me.BTN_Start.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.IP_Address)
        Me.GroupBox1.Controls.Add(Me.IP_Port)
        Me.GroupBox1.Controls.Add(Me.IP_Port_Label)
        Me.GroupBox1.Controls.Add(Me.IP_Address_Label)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.Port_List)
        Me.GroupBox1.Controls.Add(Me.DSP_nr)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 125)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(200, 133)
        Me.GroupBox1.TabIndex = 20
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Communication"
        '
        'IP_Address
        '
        Me.IP_Address.Enabled = False
        Me.IP_Address.Location = New System.Drawing.Point(81, 44)
        Me.IP_Address.Name = "IP_Address"
        Me.IP_Address.Size = New System.Drawing.Size(96, 20)
        Me.IP_Address.TabIndex = 26
        Me.IP_Address.Text = "192.168.1.47"
        Me.IP_Address.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'IP_Port
        '
        Me.IP_Port.Enabled = False
        Me.IP_Port.Location = New System.Drawing.Point(81, 70)
        Me.IP_Port.Name = "IP_Port"
        Me.IP_Port.Size = New System.Drawing.Size(96, 20)
        Me.IP_Port.TabIndex = 25
        Me.IP_Port.Text = "1413"
        Me.IP_Port.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'IP_Port_Label
        '
        Me.IP_Port_Label.AutoSize = True
        Me.IP_Port_Label.Enabled = False
        Me.IP_Port_Label.Location = New System.Drawing.Point(11, 73)
        Me.IP_Port_Label.Name = "IP_Port_Label"
        Me.IP_Port_Label.Size = New System.Drawing.Size(29, 13)
        Me.IP_Port_Label.TabIndex = 23
        Me.IP_Port_Label.Text = "Port:"
        '
        'IP_Address_Label
        '
        Me.IP_Address_Label.AutoSize = True
        Me.IP_Address_Label.Enabled = False
        Me.IP_Address_Label.Location = New System.Drawing.Point(11, 47)
        Me.IP_Address_Label.Name = "IP_Address_Label"
        Me.IP_Address_Label.Size = New System.Drawing.Size(20, 13)
        Me.IP_Address_Label.TabIndex = 22
        Me.IP_Address_Label.Text = "IP:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(206, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(200, 100)
        Me.GroupBox3.TabIndex = 21
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "GroupBox3"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CB_VerifyProgram)
        Me.GroupBox2.Controls.Add(Me.RB_ProgramType_Program)
        Me.GroupBox2.Controls.Add(Me.RB_ProgramType_Boot)
        Me.GroupBox2.Controls.Add(Me.RB_ProgramType_BootJumper)
        Me.GroupBox2.Controls.Add(Me.SerialNumber_Label)
        Me.GroupBox2.Controls.Add(Me.SerialNumber)
        Me.GroupBox2.Controls.Add(Me.Program_Label)
        Me.GroupBox2.Controls.Add(Me.SW_file)
        Me.GroupBox2.Controls.Add(Me.SW_file_browser_BTN)
        Me.GroupBox2.Controls.Add(Me.BTN_Start)
        Me.GroupBox2.Location = New System.Drawing.Point(13, 264)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(200, 209)
        Me.GroupBox2.TabIndex = 21
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Programming data"
        '
        'CB_VerifyProgram
        '
        Me.CB_VerifyProgram.AutoSize = True
        Me.CB_VerifyProgram.Location = New System.Drawing.Point(13, 89)
        Me.CB_VerifyProgram.Name = "CB_VerifyProgram"
        Me.CB_VerifyProgram.Size = New System.Drawing.Size(120, 17)
        Me.CB_VerifyProgram.TabIndex = 32
        Me.CB_VerifyProgram.Text = "Read program back"
        Me.CB_VerifyProgram.UseVisualStyleBackColor = True
        '
        'RB_ProgramType_Program
        '
        Me.RB_ProgramType_Program.AutoSize = True
        Me.RB_ProgramType_Program.Location = New System.Drawing.Point(13, 65)
        Me.RB_ProgramType_Program.Name = "RB_ProgramType_Program"
        Me.RB_ProgramType_Program.Size = New System.Drawing.Size(132, 17)
        Me.RB_ProgramType_Program.TabIndex = 31
        Me.RB_ProgramType_Program.TabStop = True
        Me.RB_ProgramType_Program.Text = "USER program update"
        Me.RB_ProgramType_Program.UseVisualStyleBackColor = True
        '
        'RB_ProgramType_Boot
        '
        Me.RB_ProgramType_Boot.AutoSize = True
        Me.RB_ProgramType_Boot.Location = New System.Drawing.Point(13, 43)
        Me.RB_ProgramType_Boot.Name = "RB_ProgramType_Boot"
        Me.RB_ProgramType_Boot.Size = New System.Drawing.Size(132, 17)
        Me.RB_ProgramType_Boot.TabIndex = 30
        Me.RB_ProgramType_Boot.TabStop = True
        Me.RB_ProgramType_Boot.Text = "BOOT program update"
        Me.RB_ProgramType_Boot.UseVisualStyleBackColor = True
        '
        'RB_ProgramType_BootJumper
        '
        Me.RB_ProgramType_BootJumper.AutoSize = True
        Me.RB_ProgramType_BootJumper.Location = New System.Drawing.Point(13, 20)
        Me.RB_ProgramType_BootJumper.Name = "RB_ProgramType_BootJumper"
        Me.RB_ProgramType_BootJumper.Size = New System.Drawing.Size(156, 17)
        Me.RB_ProgramType_BootJumper.TabIndex = 29
        Me.RB_ProgramType_BootJumper.TabStop = True
        Me.RB_ProgramType_BootJumper.Text = "Program with BOOT Jumper"
        Me.RB_ProgramType_BootJumper.UseVisualStyleBackColor = True
        '
        'SerialNumber_Label
        '
        Me.SerialNumber_Label.AutoSize = True
        Me.SerialNumber_Label.Location = New System.Drawing.Point(6, 154)
        Me.SerialNumber_Label.Name = "SerialNumber_Label"
        Me.SerialNumber_Label.Size = New System.Drawing.Size(51, 13)
        Me.SerialNumber_Label.TabIndex = 26
        Me.SerialNumber_Label.Text = "Serial nr.:"
        '
        'SerialNumber
        '
        Me.SerialNumber.Location = New System.Drawing.Point(59, 151)
        Me.SerialNumber.Name = "SerialNumber"
        Me.SerialNumber.Size = New System.Drawing.Size(126, 20)
        Me.SerialNumber.TabIndex = 27
        Me.SerialNumber.Text = "0"
        Me.SerialNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.ProgressBar1)
        Me.GroupBox4.Controls.Add(Me.Overall_progressbar)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Controls.Add(Me.Status_box)
        Me.GroupBox4.Location = New System.Drawing.Point(218, 12)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(210, 461)
        Me.GroupBox4.TabIndex = 22
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Status"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(6, 400)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(194, 23)
        Me.ProgressBar1.TabIndex = 4
        '
        'Overall_progressbar
        '
        Me.Overall_progressbar.Location = New System.Drawing.Point(6, 429)
        Me.Overall_progressbar.Name = "Overall_progressbar"
        Me.Overall_progressbar.Size = New System.Drawing.Size(194, 23)
        Me.Overall_progressbar.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 384)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(51, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Progress:"
        '
        'Status_box
        '
        Me.Status_box.FormattingEnabled = True
        Me.Status_box.Location = New System.Drawing.Point(6, 19)
        Me.Status_box.Name = "Status_box"
        Me.Status_box.Size = New System.Drawing.Size(194, 355)
        Me.Status_box.TabIndex = 0
        '
        'Downloader_Reader
        '
        Me.Downloader_Reader.FileName = "OpenFileDialog1"
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(50, 50)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 24
        Me.PictureBox2.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Cooper Black", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(66, 31)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(143, 24)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "Downloader"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.CB_ProjectList)
        Me.GroupBox5.Location = New System.Drawing.Point(13, 69)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(200, 50)
        Me.GroupBox5.TabIndex = 27
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Project"
        '
        'CB_ProjectList
        '
        Me.CB_ProjectList.FormattingEnabled = True
        Me.CB_ProjectList.Location = New System.Drawing.Point(6, 18)
        Me.CB_ProjectList.Name = "CB_ProjectList"
        Me.CB_ProjectList.Size = New System.Drawing.Size(183, 21)
        Me.CB_ProjectList.Sorted = True
        Me.CB_ProjectList.TabIndex = 27
        '
        'MimeTia_Downloader
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(440, 480)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MimeTia_Downloader"
        Me.Text = "PVC2 Downloader v0.31"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents API_Reader As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Port_List As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DSP_nr As System.Windows.Forms.ComboBox
    Friend WithEvents Program_Label As System.Windows.Forms.Label
    Friend WithEvents SW_file As System.Windows.Forms.TextBox
    Friend WithEvents SW_file_browser_BTN As System.Windows.Forms.Button
    Friend WithEvents SW_Reader As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BTN_Start As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Status_box As System.Windows.Forms.ListBox
    Friend WithEvents Overall_progressbar As System.Windows.Forms.ProgressBar
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents IP_Port As System.Windows.Forms.TextBox
    Friend WithEvents IP_Port_Label As System.Windows.Forms.Label
    Friend WithEvents IP_Address_Label As System.Windows.Forms.Label
    Friend WithEvents IP_Address As System.Windows.Forms.TextBox
    Friend WithEvents Downloader_Reader As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SerialNumber_Label As System.Windows.Forms.Label
    Friend WithEvents SerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents Refresh_Timer As System.Windows.Forms.Timer
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents CB_ProjectList As System.Windows.Forms.ComboBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents RB_ProgramType_Program As System.Windows.Forms.RadioButton
    Friend WithEvents RB_ProgramType_Boot As System.Windows.Forms.RadioButton
    Friend WithEvents RB_ProgramType_BootJumper As System.Windows.Forms.RadioButton
    Friend WithEvents CB_VerifyProgram As System.Windows.Forms.CheckBox

End Class
