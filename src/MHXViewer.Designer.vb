<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MHXViewer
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
        Me.MainMenu = New System.Windows.Forms.MenuStrip
        Me.FájlToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MegnyitásMHX1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MegnyitásMHX2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MentésMHX1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MentésMHX2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.BTN_Refresh = New System.Windows.Forms.Button
        Me.SW_Reader = New System.Windows.Forms.OpenFileDialog
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.TXT_ProductTime = New System.Windows.Forms.MaskedTextBox
        Me.NUD_SerialNumber = New System.Windows.Forms.NumericUpDown
        Me.TXT_HWRev = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.TXT_Password = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.TXT_Date = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.TXT_Option = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.TXT_Power = New System.Windows.Forms.TextBox
        Me.TXT_PKGType = New System.Windows.Forms.TextBox
        Me.TXT_SWVersion = New System.Windows.Forms.TextBox
        Me.TXT_INVType = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.RB_Data_Readed = New System.Windows.Forms.RadioButton
        Me.RB_Data_Downloaded = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.RB_Space_None = New System.Windows.Forms.RadioButton
        Me.RB_Space_Semicolon = New System.Windows.Forms.RadioButton
        Me.RB_Space_Space = New System.Windows.Forms.RadioButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.RB_Format_DEC = New System.Windows.Forms.RadioButton
        Me.RB_Format_HEX = New System.Windows.Forms.RadioButton
        Me.MainMenu.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.NUD_SerialNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FájlToolStripMenuItem})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Size = New System.Drawing.Size(1088, 24)
        Me.MainMenu.TabIndex = 0
        Me.MainMenu.Text = "Menu"
        '
        'FájlToolStripMenuItem
        '
        Me.FájlToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MegnyitásMHX1ToolStripMenuItem, Me.MegnyitásMHX2ToolStripMenuItem, Me.MentésMHX1ToolStripMenuItem, Me.MentésMHX2ToolStripMenuItem})
        Me.FájlToolStripMenuItem.Name = "FájlToolStripMenuItem"
        Me.FájlToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FájlToolStripMenuItem.Text = "Fájl"
        '
        'MegnyitásMHX1ToolStripMenuItem
        '
        Me.MegnyitásMHX1ToolStripMenuItem.Name = "MegnyitásMHX1ToolStripMenuItem"
        Me.MegnyitásMHX1ToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.MegnyitásMHX1ToolStripMenuItem.Text = "Megnyitás MHX1"
        '
        'MegnyitásMHX2ToolStripMenuItem
        '
        Me.MegnyitásMHX2ToolStripMenuItem.Name = "MegnyitásMHX2ToolStripMenuItem"
        Me.MegnyitásMHX2ToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.MegnyitásMHX2ToolStripMenuItem.Text = "Megnyitás MHX2"
        '
        'MentésMHX1ToolStripMenuItem
        '
        Me.MentésMHX1ToolStripMenuItem.Name = "MentésMHX1ToolStripMenuItem"
        Me.MentésMHX1ToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.MentésMHX1ToolStripMenuItem.Text = "Mentés MHX1"
        '
        'MentésMHX2ToolStripMenuItem
        '
        Me.MentésMHX2ToolStripMenuItem.Name = "MentésMHX2ToolStripMenuItem"
        Me.MentésMHX2ToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.MentésMHX2ToolStripMenuItem.Text = "Mentés MHX2"
        '
        'RichTextBox1
        '
        Me.RichTextBox1.AcceptsTab = True
        Me.RichTextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.RichTextBox1.Location = New System.Drawing.Point(13, 126)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(808, 268)
        Me.RichTextBox1.TabIndex = 1
        Me.RichTextBox1.Text = ""
        '
        'BTN_Refresh
        '
        Me.BTN_Refresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BTN_Refresh.Location = New System.Drawing.Point(630, 33)
        Me.BTN_Refresh.Name = "BTN_Refresh"
        Me.BTN_Refresh.Size = New System.Drawing.Size(75, 85)
        Me.BTN_Refresh.TabIndex = 2
        Me.BTN_Refresh.Text = "Frissítés"
        Me.BTN_Refresh.UseVisualStyleBackColor = True
        '
        'SW_Reader
        '
        Me.SW_Reader.FileName = "OpenFileDialog1"
        '
        'GroupBox6
        '
        Me.GroupBox6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox6.Controls.Add(Me.TXT_ProductTime)
        Me.GroupBox6.Controls.Add(Me.NUD_SerialNumber)
        Me.GroupBox6.Controls.Add(Me.TXT_HWRev)
        Me.GroupBox6.Controls.Add(Me.Label14)
        Me.GroupBox6.Controls.Add(Me.Label13)
        Me.GroupBox6.Controls.Add(Me.Label12)
        Me.GroupBox6.Controls.Add(Me.Label10)
        Me.GroupBox6.Controls.Add(Me.Label6)
        Me.GroupBox6.Controls.Add(Me.Label11)
        Me.GroupBox6.Controls.Add(Me.Label15)
        Me.GroupBox6.Controls.Add(Me.TXT_Password)
        Me.GroupBox6.Controls.Add(Me.Label7)
        Me.GroupBox6.Controls.Add(Me.TXT_Date)
        Me.GroupBox6.Controls.Add(Me.Label8)
        Me.GroupBox6.Controls.Add(Me.TXT_Option)
        Me.GroupBox6.Controls.Add(Me.Label9)
        Me.GroupBox6.Controls.Add(Me.TXT_Power)
        Me.GroupBox6.Controls.Add(Me.TXT_PKGType)
        Me.GroupBox6.Controls.Add(Me.TXT_SWVersion)
        Me.GroupBox6.Controls.Add(Me.TXT_INVType)
        Me.GroupBox6.Location = New System.Drawing.Point(827, 28)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(249, 278)
        Me.GroupBox6.TabIndex = 28
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Paraméterek"
        '
        'TXT_ProductTime
        '
        Me.TXT_ProductTime.Location = New System.Drawing.Point(140, 122)
        Me.TXT_ProductTime.Mask = "0000"
        Me.TXT_ProductTime.Name = "TXT_ProductTime"
        Me.TXT_ProductTime.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.TXT_ProductTime.ReadOnly = True
        Me.TXT_ProductTime.Size = New System.Drawing.Size(96, 20)
        Me.TXT_ProductTime.TabIndex = 54
        Me.TXT_ProductTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'NUD_SerialNumber
        '
        Me.NUD_SerialNumber.Location = New System.Drawing.Point(140, 172)
        Me.NUD_SerialNumber.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.NUD_SerialNumber.Name = "NUD_SerialNumber"
        Me.NUD_SerialNumber.ReadOnly = True
        Me.NUD_SerialNumber.Size = New System.Drawing.Size(96, 20)
        Me.NUD_SerialNumber.TabIndex = 30
        Me.NUD_SerialNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NUD_SerialNumber.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'TXT_HWRev
        '
        Me.TXT_HWRev.Location = New System.Drawing.Point(140, 95)
        Me.TXT_HWRev.Name = "TXT_HWRev"
        Me.TXT_HWRev.ReadOnly = True
        Me.TXT_HWRev.Size = New System.Drawing.Size(96, 20)
        Me.TXT_HWRev.TabIndex = 53
        Me.TXT_HWRev.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(21, 98)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(98, 13)
        Me.Label14.TabIndex = 52
        Me.Label14.Text = "Hardver azonosító:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(22, 125)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(98, 13)
        Me.Label13.TabIndex = 51
        Me.Label13.Text = "Gyártási idő (ééhh):"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(22, 150)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(96, 13)
        Me.Label12.TabIndex = 50
        Me.Label12.Text = "Teljesítmény (kW):"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(22, 176)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(70, 13)
        Me.Label10.TabIndex = 49
        Me.Label10.Text = "Sorozatszám:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(21, 202)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(38, 13)
        Me.Label6.TabIndex = 48
        Me.Label6.Text = "Opció:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(21, 254)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(39, 13)
        Me.Label11.TabIndex = 43
        Me.Label11.Text = "Jelszó:"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(21, 227)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(41, 13)
        Me.Label15.TabIndex = 40
        Me.Label15.Text = "Dátum:"
        '
        'TXT_Password
        '
        Me.TXT_Password.Location = New System.Drawing.Point(140, 250)
        Me.TXT_Password.Name = "TXT_Password"
        Me.TXT_Password.ReadOnly = True
        Me.TXT_Password.Size = New System.Drawing.Size(96, 20)
        Me.TXT_Password.TabIndex = 38
        Me.TXT_Password.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(21, 72)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(101, 13)
        Me.Label7.TabIndex = 33
        Me.Label7.Text = "Tokozás azonosító:"
        '
        'TXT_Date
        '
        Me.TXT_Date.Location = New System.Drawing.Point(140, 224)
        Me.TXT_Date.Name = "TXT_Date"
        Me.TXT_Date.ReadOnly = True
        Me.TXT_Date.Size = New System.Drawing.Size(96, 20)
        Me.TXT_Date.TabIndex = 37
        Me.TXT_Date.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(21, 46)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(110, 13)
        Me.Label8.TabIndex = 32
        Me.Label8.Text = "Szoftver verziószáma:"
        '
        'TXT_Option
        '
        Me.TXT_Option.Location = New System.Drawing.Point(140, 199)
        Me.TXT_Option.MaxLength = 8
        Me.TXT_Option.Name = "TXT_Option"
        Me.TXT_Option.ReadOnly = True
        Me.TXT_Option.Size = New System.Drawing.Size(96, 20)
        Me.TXT_Option.TabIndex = 36
        Me.TXT_Option.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(21, 21)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(113, 13)
        Me.Label9.TabIndex = 30
        Me.Label9.Text = "Frekvenciaváltó típus:"
        '
        'TXT_Power
        '
        Me.TXT_Power.Location = New System.Drawing.Point(140, 147)
        Me.TXT_Power.Name = "TXT_Power"
        Me.TXT_Power.ReadOnly = True
        Me.TXT_Power.Size = New System.Drawing.Size(96, 20)
        Me.TXT_Power.TabIndex = 34
        Me.TXT_Power.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_PKGType
        '
        Me.TXT_PKGType.Location = New System.Drawing.Point(140, 69)
        Me.TXT_PKGType.Name = "TXT_PKGType"
        Me.TXT_PKGType.ReadOnly = True
        Me.TXT_PKGType.Size = New System.Drawing.Size(96, 20)
        Me.TXT_PKGType.TabIndex = 32
        Me.TXT_PKGType.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_SWVersion
        '
        Me.TXT_SWVersion.Location = New System.Drawing.Point(140, 43)
        Me.TXT_SWVersion.Name = "TXT_SWVersion"
        Me.TXT_SWVersion.ReadOnly = True
        Me.TXT_SWVersion.Size = New System.Drawing.Size(96, 20)
        Me.TXT_SWVersion.TabIndex = 31
        Me.TXT_SWVersion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_INVType
        '
        Me.TXT_INVType.Location = New System.Drawing.Point(140, 18)
        Me.TXT_INVType.Name = "TXT_INVType"
        Me.TXT_INVType.ReadOnly = True
        Me.TXT_INVType.Size = New System.Drawing.Size(96, 20)
        Me.TXT_INVType.TabIndex = 30
        Me.TXT_INVType.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RB_Data_Readed)
        Me.GroupBox1.Controls.Add(Me.RB_Data_Downloaded)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 27)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(200, 90)
        Me.GroupBox1.TabIndex = 30
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Adat"
        '
        'RB_Data_Readed
        '
        Me.RB_Data_Readed.AutoSize = True
        Me.RB_Data_Readed.Checked = True
        Me.RB_Data_Readed.Location = New System.Drawing.Point(6, 43)
        Me.RB_Data_Readed.Name = "RB_Data_Readed"
        Me.RB_Data_Readed.Size = New System.Drawing.Size(133, 17)
        Me.RB_Data_Readed.TabIndex = 1
        Me.RB_Data_Readed.TabStop = True
        Me.RB_Data_Readed.Text = "Visszaolvasott program"
        Me.RB_Data_Readed.UseVisualStyleBackColor = True
        '
        'RB_Data_Downloaded
        '
        Me.RB_Data_Downloaded.AutoSize = True
        Me.RB_Data_Downloaded.Location = New System.Drawing.Point(6, 22)
        Me.RB_Data_Downloaded.Name = "RB_Data_Downloaded"
        Me.RB_Data_Downloaded.Size = New System.Drawing.Size(132, 17)
        Me.RB_Data_Downloaded.TabIndex = 0
        Me.RB_Data_Downloaded.Text = "Letöltött program (mhx)"
        Me.RB_Data_Downloaded.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RB_Space_None)
        Me.GroupBox2.Controls.Add(Me.RB_Space_Semicolon)
        Me.GroupBox2.Controls.Add(Me.RB_Space_Space)
        Me.GroupBox2.Location = New System.Drawing.Point(218, 28)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(200, 89)
        Me.GroupBox2.TabIndex = 31
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Elválasztó karakter"
        '
        'RB_Space_None
        '
        Me.RB_Space_None.AutoSize = True
        Me.RB_Space_None.Location = New System.Drawing.Point(6, 65)
        Me.RB_Space_None.Name = "RB_Space_None"
        Me.RB_Space_None.Size = New System.Drawing.Size(50, 17)
        Me.RB_Space_None.TabIndex = 4
        Me.RB_Space_None.Text = "nincs"
        Me.RB_Space_None.UseVisualStyleBackColor = True
        '
        'RB_Space_Semicolon
        '
        Me.RB_Space_Semicolon.AutoSize = True
        Me.RB_Space_Semicolon.Location = New System.Drawing.Point(6, 42)
        Me.RB_Space_Semicolon.Name = "RB_Space_Semicolon"
        Me.RB_Space_Semicolon.Size = New System.Drawing.Size(90, 17)
        Me.RB_Space_Semicolon.TabIndex = 3
        Me.RB_Space_Semicolon.Text = "pontosvessző"
        Me.RB_Space_Semicolon.UseVisualStyleBackColor = True
        '
        'RB_Space_Space
        '
        Me.RB_Space_Space.AutoSize = True
        Me.RB_Space_Space.Checked = True
        Me.RB_Space_Space.Location = New System.Drawing.Point(6, 21)
        Me.RB_Space_Space.Name = "RB_Space_Space"
        Me.RB_Space_Space.Size = New System.Drawing.Size(58, 17)
        Me.RB_Space_Space.TabIndex = 2
        Me.RB_Space_Space.TabStop = True
        Me.RB_Space_Space.Text = "szóköz"
        Me.RB_Space_Space.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.RB_Format_DEC)
        Me.GroupBox3.Controls.Add(Me.RB_Format_HEX)
        Me.GroupBox3.Location = New System.Drawing.Point(424, 28)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(200, 89)
        Me.GroupBox3.TabIndex = 31
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Formátum"
        '
        'RB_Format_DEC
        '
        Me.RB_Format_DEC.AutoSize = True
        Me.RB_Format_DEC.Location = New System.Drawing.Point(6, 42)
        Me.RB_Format_DEC.Name = "RB_Format_DEC"
        Me.RB_Format_DEC.Size = New System.Drawing.Size(47, 17)
        Me.RB_Format_DEC.TabIndex = 3
        Me.RB_Format_DEC.Text = "DEC"
        Me.RB_Format_DEC.UseVisualStyleBackColor = True
        '
        'RB_Format_HEX
        '
        Me.RB_Format_HEX.AutoSize = True
        Me.RB_Format_HEX.Checked = True
        Me.RB_Format_HEX.Location = New System.Drawing.Point(6, 21)
        Me.RB_Format_HEX.Name = "RB_Format_HEX"
        Me.RB_Format_HEX.Size = New System.Drawing.Size(47, 17)
        Me.RB_Format_HEX.TabIndex = 2
        Me.RB_Format_HEX.TabStop = True
        Me.RB_Format_HEX.Text = "HEX"
        Me.RB_Format_HEX.UseVisualStyleBackColor = True
        '
        'MHXViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1088, 406)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.BTN_Refresh)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.MainMenu)
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "MHXViewer"
        Me.Text = "MHXViewer"
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.NUD_SerialNumber, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents FájlToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MegnyitásMHX1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MegnyitásMHX2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MentésMHX1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MentésMHX2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents BTN_Refresh As System.Windows.Forms.Button
    Friend WithEvents SW_Reader As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents TXT_ProductTime As System.Windows.Forms.MaskedTextBox
    Friend WithEvents NUD_SerialNumber As System.Windows.Forms.NumericUpDown
    Friend WithEvents TXT_HWRev As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TXT_Password As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TXT_Date As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TXT_Option As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TXT_Power As System.Windows.Forms.TextBox
    Friend WithEvents TXT_PKGType As System.Windows.Forms.TextBox
    Friend WithEvents TXT_SWVersion As System.Windows.Forms.TextBox
    Friend WithEvents TXT_INVType As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RB_Data_Readed As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Data_Downloaded As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RB_Space_None As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Space_Semicolon As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Space_Space As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents RB_Format_DEC As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Format_HEX As System.Windows.Forms.RadioButton
End Class
