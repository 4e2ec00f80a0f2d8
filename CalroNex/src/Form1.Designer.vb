Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.connectionGroupBox = New System.Windows.Forms.GroupBox()
        Me.BinToTextButton = New System.Windows.Forms.Button()
        Me.connectButton = New System.Windows.Forms.Button()
        Me.portHelpLabel = New System.Windows.Forms.Label()
        Me.portTextBox = New System.Windows.Forms.TextBox()
        Me.selectPortLabel = New System.Windows.Forms.Label()
        Me.adapterComboBox = New System.Windows.Forms.ComboBox()
        Me.selectAdapterLabel = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ibuttonGroupBox = New System.Windows.Forms.GroupBox()
        Me.IgnoreOwnerLabel = New System.Windows.Forms.Label()
        Me.IgnoreOwnerCheckBox = New System.Windows.Forms.CheckBox()
        Me.KeyAutoEraseLabel = New System.Windows.Forms.Label()
        Me.KeyAutoEraseCheckBox = New System.Windows.Forms.CheckBox()
        Me.WriteBinDataButton = New System.Windows.Forms.Button()
        Me.quickFormatButton = New System.Windows.Forms.Button()
        Me.SaveBinDataButton = New System.Windows.Forms.Button()
        Me.cleariButtonButton = New System.Windows.Forms.Button()
        Me.readiButtonButton = New System.Windows.Forms.Button()
        Me.addextrainfoLabel = New System.Windows.Forms.Label()
        Me.addExtraInfoCheckBox = New System.Windows.Forms.CheckBox()
        Me.closePreviousShiftLabel = New System.Windows.Forms.Label()
        Me.closePreviousShiftCheckBox = New System.Windows.Forms.CheckBox()
        Me.collectDataLabel = New System.Windows.Forms.Label()
        Me.keyTypeLabel = New System.Windows.Forms.Label()
        Me.collectDataCheckBox = New System.Windows.Forms.CheckBox()
        Me.driverKeyRadioButton = New System.Windows.Forms.RadioButton()
        Me.ownerKeyRadioButton = New System.Windows.Forms.RadioButton()
        Me.infoLabel = New System.Windows.Forms.Label()
        Me.ibuttonInfoLabel = New System.Windows.Forms.Label()
        Me.programButton = New System.Windows.Forms.Button()
        Me.driverIdTextBox = New System.Windows.Forms.TextBox()
        Me.driverNameTextBox = New System.Windows.Forms.TextBox()
        Me.companyIdTextBox = New System.Windows.Forms.TextBox()
        Me.companyNameTextBox = New System.Windows.Forms.TextBox()
        Me.driverNameLabel = New System.Windows.Forms.Label()
        Me.companyIdLabel = New System.Windows.Forms.Label()
        Me.driverIdLabel = New System.Windows.Forms.Label()
        Me.companyNameLabel = New System.Windows.Forms.Label()
        Me.ibuttonComboBox = New System.Windows.Forms.ComboBox()
        Me.selectiButtonLabel = New System.Windows.Forms.Label()
        Me.actionPanel = New System.Windows.Forms.Panel()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.ActionLabel = New System.Windows.Forms.Label()
        Me.ibuttonBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.totalPanel = New System.Windows.Forms.Panel()
        Me.ApiTabControl = New System.Windows.Forms.TabControl()
        Me.ibuttonTabPage = New System.Windows.Forms.TabPage()
        Me.NFC_RFID_TabPage = New System.Windows.Forms.TabPage()
        Me.RFID_GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RFID_DeviceVersionLabel2 = New System.Windows.Forms.Label()
        Me.RFID_DeviceNameLabel2 = New System.Windows.Forms.Label()
        Me.RFID_DeviceVersionLabel = New System.Windows.Forms.Label()
        Me.RFID_DeviceNameLabel = New System.Windows.Forms.Label()
        Me.NFC_RFID_ConnectButton = New System.Windows.Forms.Button()
        Me.RFID_GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RFID_ImportButton = New System.Windows.Forms.Button()
        Me.RFID_ExportButton = New System.Windows.Forms.Button()
        Me.RFID_EraseButton = New System.Windows.Forms.Button()
        Me.RFID_SaveButton = New System.Windows.Forms.Button()
        Me.RFID_Card_ReadButton = New System.Windows.Forms.Button()
        Me.RFID_Card_SerialLabel2 = New System.Windows.Forms.Label()
        Me.RFID_Card_SerialLabel = New System.Windows.Forms.Label()
        Me.RFID_IgnoreOwnerCodeLabel = New System.Windows.Forms.Label()
        Me.RFID_IgnoreOwnerCodeCheckBox = New System.Windows.Forms.CheckBox()
        Me.RFID_AutoEraseLabel = New System.Windows.Forms.Label()
        Me.RFID_AutoEraseCheckBox = New System.Windows.Forms.CheckBox()
        Me.RFID_ExtraInfoLabel = New System.Windows.Forms.Label()
        Me.RFID_ExtraInfoCheckBox = New System.Windows.Forms.CheckBox()
        Me.RFID_CanClosePreviousLabel = New System.Windows.Forms.Label()
        Me.RFID_CanClosePreviousCheckBox = New System.Windows.Forms.CheckBox()
        Me.RFID_CollectDataLabel = New System.Windows.Forms.Label()
        Me.RFID_KeyTypeLabel = New System.Windows.Forms.Label()
        Me.RFID_CollectDataCheckBox = New System.Windows.Forms.CheckBox()
        Me.RFID_DriverRadioButton = New System.Windows.Forms.RadioButton()
        Me.RFID_OwnerRadioButton = New System.Windows.Forms.RadioButton()
        Me.RFID_FormatButton = New System.Windows.Forms.Button()
        Me.RFID_DriverIdTextBox = New System.Windows.Forms.TextBox()
        Me.RFID_DriverNameTextBox = New System.Windows.Forms.TextBox()
        Me.RFID_OwnerIdTextBox = New System.Windows.Forms.TextBox()
        Me.RFID_CompanyNameTextBox = New System.Windows.Forms.TextBox()
        Me.RFID_DriverNameLabel = New System.Windows.Forms.Label()
        Me.RFID_OwnerIdLabel = New System.Windows.Forms.Label()
        Me.RFID_DriverIdLabel = New System.Windows.Forms.Label()
        Me.RFID_CompanyNameLabel = New System.Windows.Forms.Label()
        Me.gprsTabPage = New System.Windows.Forms.TabPage()
        Me.createTxtCheckBox = New System.Windows.Forms.CheckBox()
        Me.downloadButton = New System.Windows.Forms.Button()
        Me.dataFilterGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.toDateMaskedTextBox = New System.Windows.Forms.MaskedTextBox()
        Me.fromDateMaskedTextBox = New System.Windows.Forms.MaskedTextBox()
        Me.toDateLabel = New System.Windows.Forms.Label()
        Me.fromDateLabel = New System.Windows.Forms.Label()
        Me.serialNumberTextBox = New System.Windows.Forms.TextBox()
        Me.SerialNumberLabel = New System.Windows.Forms.Label()
        Me.withoutTimCardRadioButton = New System.Windows.Forms.RadioButton()
        Me.dataTypeLabel = New System.Windows.Forms.Label()
        Me.WithTimCardRadioButton = New System.Windows.Forms.RadioButton()
        Me.tpidnoTextBox = New System.Windows.Forms.TextBox()
        Me.tpidTextBox = New System.Windows.Forms.TextBox()
        Me.tpidnoLabel = New System.Windows.Forms.Label()
        Me.tpidLabel = New System.Windows.Forms.Label()
        Me.UserCredentialsGroupBox = New System.Windows.Forms.GroupBox()
        Me.passwordTextBox = New System.Windows.Forms.TextBox()
        Me.userNameTextBox = New System.Windows.Forms.TextBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.userNameLabel = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.gprsBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.LanguageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnglishToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeutschToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.connectionGroupBox.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.ibuttonGroupBox.SuspendLayout()
        Me.actionPanel.SuspendLayout()
        Me.totalPanel.SuspendLayout()
        Me.ApiTabControl.SuspendLayout()
        Me.ibuttonTabPage.SuspendLayout()
        Me.NFC_RFID_TabPage.SuspendLayout()
        Me.RFID_GroupBox1.SuspendLayout()
        Me.RFID_GroupBox2.SuspendLayout()
        Me.gprsTabPage.SuspendLayout()
        Me.dataFilterGroupBox.SuspendLayout()
        Me.UserCredentialsGroupBox.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'connectionGroupBox
        '
        Me.connectionGroupBox.Controls.Add(Me.BinToTextButton)
        Me.connectionGroupBox.Controls.Add(Me.connectButton)
        Me.connectionGroupBox.Controls.Add(Me.portHelpLabel)
        Me.connectionGroupBox.Controls.Add(Me.portTextBox)
        Me.connectionGroupBox.Controls.Add(Me.selectPortLabel)
        Me.connectionGroupBox.Controls.Add(Me.adapterComboBox)
        Me.connectionGroupBox.Controls.Add(Me.selectAdapterLabel)
        Me.connectionGroupBox.Location = New System.Drawing.Point(8, 8)
        Me.connectionGroupBox.Name = "connectionGroupBox"
        Me.connectionGroupBox.Size = New System.Drawing.Size(430, 121)
        Me.connectionGroupBox.TabIndex = 0
        Me.connectionGroupBox.TabStop = False
        Me.connectionGroupBox.Text = "Connection"
        '
        'BinToTextButton
        '
        Me.BinToTextButton.BackgroundImage = My.Resources.Resources.download
        Me.BinToTextButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.BinToTextButton.Location = New System.Drawing.Point(384, 87)
        Me.BinToTextButton.Name = "BinToTextButton"
        Me.BinToTextButton.Size = New System.Drawing.Size(25, 25)
        Me.BinToTextButton.TabIndex = 30
        Me.ToolTip1.SetToolTip(Me.BinToTextButton, "Convert binary data to text")
        Me.BinToTextButton.UseVisualStyleBackColor = True
        '
        'connectButton
        '
        Me.connectButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.connectButton.Location = New System.Drawing.Point(180, 89)
        Me.connectButton.Name = "connectButton"
        Me.connectButton.Size = New System.Drawing.Size(105, 23)
        Me.connectButton.TabIndex = 3
        Me.connectButton.Text = "Connect"
        Me.connectButton.UseVisualStyleBackColor = True
        '
        'portHelpLabel
        '
        Me.portHelpLabel.AutoSize = True
        Me.portHelpLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.portHelpLabel.Location = New System.Drawing.Point(265, 52)
        Me.portHelpLabel.Name = "portHelpLabel"
        Me.portHelpLabel.Size = New System.Drawing.Size(126, 16)
        Me.portHelpLabel.TabIndex = 0
        Me.portHelpLabel.Text = "(ex. USB1 or COM1)"
        '
        'portTextBox
        '
        Me.portTextBox.Location = New System.Drawing.Point(180, 51)
        Me.portTextBox.MaxLength = 4
        Me.portTextBox.Name = "portTextBox"
        Me.portTextBox.Size = New System.Drawing.Size(79, 20)
        Me.portTextBox.TabIndex = 2
        '
        'selectPortLabel
        '
        Me.selectPortLabel.AutoSize = True
        Me.selectPortLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.selectPortLabel.Location = New System.Drawing.Point(15, 52)
        Me.selectPortLabel.Name = "selectPortLabel"
        Me.selectPortLabel.Size = New System.Drawing.Size(88, 16)
        Me.selectPortLabel.TabIndex = 0
        Me.selectPortLabel.Text = "Select Port:"
        '
        'adapterComboBox
        '
        Me.adapterComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.adapterComboBox.FormattingEnabled = True
        Me.adapterComboBox.Location = New System.Drawing.Point(180, 24)
        Me.adapterComboBox.Name = "adapterComboBox"
        Me.adapterComboBox.Size = New System.Drawing.Size(136, 21)
        Me.adapterComboBox.TabIndex = 1
        '
        'selectAdapterLabel
        '
        Me.selectAdapterLabel.AutoSize = True
        Me.selectAdapterLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.selectAdapterLabel.Location = New System.Drawing.Point(15, 25)
        Me.selectAdapterLabel.Name = "selectAdapterLabel"
        Me.selectAdapterLabel.Size = New System.Drawing.Size(115, 16)
        Me.selectAdapterLabel.TabIndex = 0
        Me.selectAdapterLabel.Text = "Select Adapter:"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 539)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(464, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(45, 17)
        Me.ToolStripStatusLabel1.Text = "Status: "
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(91, 17)
        Me.ToolStripStatusLabel2.Text = "Not Connected"
        '
        'ibuttonGroupBox
        '
        Me.ibuttonGroupBox.Controls.Add(Me.IgnoreOwnerLabel)
        Me.ibuttonGroupBox.Controls.Add(Me.IgnoreOwnerCheckBox)
        Me.ibuttonGroupBox.Controls.Add(Me.KeyAutoEraseLabel)
        Me.ibuttonGroupBox.Controls.Add(Me.KeyAutoEraseCheckBox)
        Me.ibuttonGroupBox.Controls.Add(Me.WriteBinDataButton)
        Me.ibuttonGroupBox.Controls.Add(Me.quickFormatButton)
        Me.ibuttonGroupBox.Controls.Add(Me.SaveBinDataButton)
        Me.ibuttonGroupBox.Controls.Add(Me.cleariButtonButton)
        Me.ibuttonGroupBox.Controls.Add(Me.readiButtonButton)
        Me.ibuttonGroupBox.Controls.Add(Me.addextrainfoLabel)
        Me.ibuttonGroupBox.Controls.Add(Me.addExtraInfoCheckBox)
        Me.ibuttonGroupBox.Controls.Add(Me.closePreviousShiftLabel)
        Me.ibuttonGroupBox.Controls.Add(Me.closePreviousShiftCheckBox)
        Me.ibuttonGroupBox.Controls.Add(Me.collectDataLabel)
        Me.ibuttonGroupBox.Controls.Add(Me.keyTypeLabel)
        Me.ibuttonGroupBox.Controls.Add(Me.collectDataCheckBox)
        Me.ibuttonGroupBox.Controls.Add(Me.driverKeyRadioButton)
        Me.ibuttonGroupBox.Controls.Add(Me.ownerKeyRadioButton)
        Me.ibuttonGroupBox.Controls.Add(Me.infoLabel)
        Me.ibuttonGroupBox.Controls.Add(Me.ibuttonInfoLabel)
        Me.ibuttonGroupBox.Controls.Add(Me.programButton)
        Me.ibuttonGroupBox.Controls.Add(Me.driverIdTextBox)
        Me.ibuttonGroupBox.Controls.Add(Me.driverNameTextBox)
        Me.ibuttonGroupBox.Controls.Add(Me.companyIdTextBox)
        Me.ibuttonGroupBox.Controls.Add(Me.companyNameTextBox)
        Me.ibuttonGroupBox.Controls.Add(Me.driverNameLabel)
        Me.ibuttonGroupBox.Controls.Add(Me.companyIdLabel)
        Me.ibuttonGroupBox.Controls.Add(Me.driverIdLabel)
        Me.ibuttonGroupBox.Controls.Add(Me.companyNameLabel)
        Me.ibuttonGroupBox.Controls.Add(Me.ibuttonComboBox)
        Me.ibuttonGroupBox.Controls.Add(Me.selectiButtonLabel)
        Me.ibuttonGroupBox.Enabled = False
        Me.ibuttonGroupBox.Location = New System.Drawing.Point(8, 135)
        Me.ibuttonGroupBox.Name = "ibuttonGroupBox"
        Me.ibuttonGroupBox.Size = New System.Drawing.Size(430, 332)
        Me.ibuttonGroupBox.TabIndex = 0
        Me.ibuttonGroupBox.TabStop = False
        Me.ibuttonGroupBox.Text = "i-Button"
        '
        'IgnoreOwnerLabel
        '
        Me.IgnoreOwnerLabel.AutoSize = True
        Me.IgnoreOwnerLabel.Location = New System.Drawing.Point(210, 257)
        Me.IgnoreOwnerLabel.Name = "IgnoreOwnerLabel"
        Me.IgnoreOwnerLabel.Size = New System.Drawing.Size(102, 13)
        Me.IgnoreOwnerLabel.TabIndex = 29
        Me.IgnoreOwnerLabel.Text = "Ignore Owner Code:"
        '
        'IgnoreOwnerCheckBox
        '
        Me.IgnoreOwnerCheckBox.AutoSize = True
        Me.IgnoreOwnerCheckBox.Location = New System.Drawing.Point(398, 257)
        Me.IgnoreOwnerCheckBox.Name = "IgnoreOwnerCheckBox"
        Me.IgnoreOwnerCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.IgnoreOwnerCheckBox.TabIndex = 28
        Me.ToolTip1.SetToolTip(Me.IgnoreOwnerCheckBox, "Taximeter accept the ibutton key regardless the programmed owner code.")
        Me.IgnoreOwnerCheckBox.UseVisualStyleBackColor = True
        '
        'KeyAutoEraseLabel
        '
        Me.KeyAutoEraseLabel.AutoSize = True
        Me.KeyAutoEraseLabel.Location = New System.Drawing.Point(210, 234)
        Me.KeyAutoEraseLabel.Name = "KeyAutoEraseLabel"
        Me.KeyAutoEraseLabel.Size = New System.Drawing.Size(117, 13)
        Me.KeyAutoEraseLabel.TabIndex = 27
        Me.KeyAutoEraseLabel.Text = "Key Auto Erase on Full:"
        '
        'KeyAutoEraseCheckBox
        '
        Me.KeyAutoEraseCheckBox.AutoSize = True
        Me.KeyAutoEraseCheckBox.Location = New System.Drawing.Point(398, 234)
        Me.KeyAutoEraseCheckBox.Name = "KeyAutoEraseCheckBox"
        Me.KeyAutoEraseCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.KeyAutoEraseCheckBox.TabIndex = 26
        Me.ToolTip1.SetToolTip(Me.KeyAutoEraseCheckBox, "When key is full, it automatically being erased and starts storing data from the b" & _
        "eginning of its memory. The old data are inaccessible.")
        Me.KeyAutoEraseCheckBox.UseVisualStyleBackColor = True
        '
        'WriteBinDataButton
        '
        Me.WriteBinDataButton.BackgroundImage = My.Resources.Resources.download
        Me.WriteBinDataButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.WriteBinDataButton.Location = New System.Drawing.Point(384, 48)
        Me.WriteBinDataButton.Name = "WriteBinDataButton"
        Me.WriteBinDataButton.Size = New System.Drawing.Size(25, 25)
        Me.WriteBinDataButton.TabIndex = 25
        Me.ToolTip1.SetToolTip(Me.WriteBinDataButton, "Import binary data.")
        Me.WriteBinDataButton.UseVisualStyleBackColor = True
        Me.WriteBinDataButton.Visible = False
        '
        'quickFormatButton
        '
        Me.quickFormatButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.quickFormatButton.Location = New System.Drawing.Point(310, 279)
        Me.quickFormatButton.Name = "quickFormatButton"
        Me.quickFormatButton.Size = New System.Drawing.Size(108, 41)
        Me.quickFormatButton.TabIndex = 24
        Me.quickFormatButton.Text = "Quick " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Format"
        Me.quickFormatButton.UseVisualStyleBackColor = True
        Me.quickFormatButton.Visible = False
        '
        'SaveBinDataButton
        '
        Me.SaveBinDataButton.BackgroundImage = My.Resources.Resources.upload
        Me.SaveBinDataButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.SaveBinDataButton.Location = New System.Drawing.Point(354, 48)
        Me.SaveBinDataButton.Name = "SaveBinDataButton"
        Me.SaveBinDataButton.Size = New System.Drawing.Size(25, 25)
        Me.SaveBinDataButton.TabIndex = 23
        Me.ToolTip1.SetToolTip(Me.SaveBinDataButton, "Export binary data.")
        Me.SaveBinDataButton.UseVisualStyleBackColor = True
        Me.SaveBinDataButton.Visible = False
        '
        'cleariButtonButton
        '
        Me.cleariButtonButton.BackgroundImage = My.Resources.Resources.images
        Me.cleariButtonButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.cleariButtonButton.Location = New System.Drawing.Point(385, 20)
        Me.cleariButtonButton.Name = "cleariButtonButton"
        Me.cleariButtonButton.Size = New System.Drawing.Size(25, 25)
        Me.cleariButtonButton.TabIndex = 22
        Me.ToolTip1.SetToolTip(Me.cleariButtonButton, "Erase shift and trip data from i-Button")
        Me.cleariButtonButton.UseVisualStyleBackColor = True
        '
        'readiButtonButton
        '
        Me.readiButtonButton.BackgroundImage = My.Resources.Resources.saveHS
        Me.readiButtonButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.readiButtonButton.Location = New System.Drawing.Point(354, 20)
        Me.readiButtonButton.Name = "readiButtonButton"
        Me.readiButtonButton.Size = New System.Drawing.Size(25, 25)
        Me.readiButtonButton.TabIndex = 21
        Me.ToolTip1.SetToolTip(Me.readiButtonButton, "Save data from i-Button to file.")
        Me.readiButtonButton.UseVisualStyleBackColor = True
        '
        'addextrainfoLabel
        '
        Me.addextrainfoLabel.AutoSize = True
        Me.addextrainfoLabel.Location = New System.Drawing.Point(15, 152)
        Me.addextrainfoLabel.Name = "addextrainfoLabel"
        Me.addextrainfoLabel.Size = New System.Drawing.Size(77, 13)
        Me.addextrainfoLabel.TabIndex = 20
        Me.addextrainfoLabel.Text = "Add Extra Info:"
        '
        'addExtraInfoCheckBox
        '
        Me.addExtraInfoCheckBox.AutoSize = True
        Me.addExtraInfoCheckBox.Location = New System.Drawing.Point(180, 152)
        Me.addExtraInfoCheckBox.Name = "addExtraInfoCheckBox"
        Me.addExtraInfoCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.addExtraInfoCheckBox.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.addExtraInfoCheckBox, "Add extra Driver Info.")
        Me.addExtraInfoCheckBox.UseVisualStyleBackColor = True
        '
        'closePreviousShiftLabel
        '
        Me.closePreviousShiftLabel.AutoSize = True
        Me.closePreviousShiftLabel.Location = New System.Drawing.Point(15, 234)
        Me.closePreviousShiftLabel.Name = "closePreviousShiftLabel"
        Me.closePreviousShiftLabel.Size = New System.Drawing.Size(104, 13)
        Me.closePreviousShiftLabel.TabIndex = 18
        Me.closePreviousShiftLabel.Text = "Close Previous Shift:"
        '
        'closePreviousShiftCheckBox
        '
        Me.closePreviousShiftCheckBox.AutoSize = True
        Me.closePreviousShiftCheckBox.Location = New System.Drawing.Point(180, 234)
        Me.closePreviousShiftCheckBox.Name = "closePreviousShiftCheckBox"
        Me.closePreviousShiftCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.closePreviousShiftCheckBox.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.closePreviousShiftCheckBox, "Next driver can close an open shift of a previous driver without collecting the d" & _
        "ata.")
        Me.closePreviousShiftCheckBox.UseVisualStyleBackColor = True
        '
        'collectDataLabel
        '
        Me.collectDataLabel.AutoSize = True
        Me.collectDataLabel.Location = New System.Drawing.Point(15, 258)
        Me.collectDataLabel.Name = "collectDataLabel"
        Me.collectDataLabel.Size = New System.Drawing.Size(68, 13)
        Me.collectDataLabel.TabIndex = 16
        Me.collectDataLabel.Text = "Collect Data:"
        '
        'keyTypeLabel
        '
        Me.keyTypeLabel.AutoSize = True
        Me.keyTypeLabel.Location = New System.Drawing.Point(15, 213)
        Me.keyTypeLabel.Name = "keyTypeLabel"
        Me.keyTypeLabel.Size = New System.Drawing.Size(55, 13)
        Me.keyTypeLabel.TabIndex = 15
        Me.keyTypeLabel.Text = "Key Type:"
        '
        'collectDataCheckBox
        '
        Me.collectDataCheckBox.AutoSize = True
        Me.collectDataCheckBox.Location = New System.Drawing.Point(180, 258)
        Me.collectDataCheckBox.Name = "collectDataCheckBox"
        Me.collectDataCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.collectDataCheckBox.TabIndex = 14
        Me.ToolTip1.SetToolTip(Me.collectDataCheckBox, "Collect shift and trip data from taximeter to iButton or use it just as a key.")
        Me.collectDataCheckBox.UseVisualStyleBackColor = True
        '
        'driverKeyRadioButton
        '
        Me.driverKeyRadioButton.AutoSize = True
        Me.driverKeyRadioButton.Checked = True
        Me.driverKeyRadioButton.Location = New System.Drawing.Point(310, 211)
        Me.driverKeyRadioButton.Name = "driverKeyRadioButton"
        Me.driverKeyRadioButton.Size = New System.Drawing.Size(74, 17)
        Me.driverKeyRadioButton.TabIndex = 13
        Me.driverKeyRadioButton.TabStop = True
        Me.driverKeyRadioButton.Text = "Driver Key"
        Me.driverKeyRadioButton.UseVisualStyleBackColor = True
        '
        'ownerKeyRadioButton
        '
        Me.ownerKeyRadioButton.AutoSize = True
        Me.ownerKeyRadioButton.Location = New System.Drawing.Point(180, 211)
        Me.ownerKeyRadioButton.Name = "ownerKeyRadioButton"
        Me.ownerKeyRadioButton.Size = New System.Drawing.Size(77, 17)
        Me.ownerKeyRadioButton.TabIndex = 12
        Me.ownerKeyRadioButton.Text = "Owner Key"
        Me.ownerKeyRadioButton.UseVisualStyleBackColor = True
        '
        'infoLabel
        '
        Me.infoLabel.AutoSize = True
        Me.infoLabel.Location = New System.Drawing.Point(177, 54)
        Me.infoLabel.MaximumSize = New System.Drawing.Size(210, 13)
        Me.infoLabel.MinimumSize = New System.Drawing.Size(210, 13)
        Me.infoLabel.Name = "infoLabel"
        Me.infoLabel.Size = New System.Drawing.Size(210, 13)
        Me.infoLabel.TabIndex = 11
        '
        'ibuttonInfoLabel
        '
        Me.ibuttonInfoLabel.AutoSize = True
        Me.ibuttonInfoLabel.Location = New System.Drawing.Point(15, 54)
        Me.ibuttonInfoLabel.Name = "ibuttonInfoLabel"
        Me.ibuttonInfoLabel.Size = New System.Drawing.Size(66, 13)
        Me.ibuttonInfoLabel.TabIndex = 10
        Me.ibuttonInfoLabel.Text = "i-Button info:"
        '
        'programButton
        '
        Me.programButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.programButton.Location = New System.Drawing.Point(180, 290)
        Me.programButton.Name = "programButton"
        Me.programButton.Size = New System.Drawing.Size(105, 30)
        Me.programButton.TabIndex = 9
        Me.programButton.Text = "Format"
        Me.programButton.UseVisualStyleBackColor = True
        '
        'driverIdTextBox
        '
        Me.driverIdTextBox.Location = New System.Drawing.Point(180, 126)
        Me.driverIdTextBox.MaxLength = 6
        Me.driverIdTextBox.Name = "driverIdTextBox"
        Me.driverIdTextBox.Size = New System.Drawing.Size(105, 20)
        Me.driverIdTextBox.TabIndex = 8
        '
        'driverNameTextBox
        '
        Me.driverNameTextBox.Enabled = False
        Me.driverNameTextBox.Location = New System.Drawing.Point(180, 172)
        Me.driverNameTextBox.MaxLength = 50
        Me.driverNameTextBox.Multiline = True
        Me.driverNameTextBox.Name = "driverNameTextBox"
        Me.driverNameTextBox.Size = New System.Drawing.Size(229, 33)
        Me.driverNameTextBox.TabIndex = 7
        '
        'companyIdTextBox
        '
        Me.companyIdTextBox.Location = New System.Drawing.Point(180, 100)
        Me.companyIdTextBox.MaxLength = 6
        Me.companyIdTextBox.Name = "companyIdTextBox"
        Me.companyIdTextBox.Size = New System.Drawing.Size(105, 20)
        Me.companyIdTextBox.TabIndex = 6
        '
        'companyNameTextBox
        '
        Me.companyNameTextBox.Location = New System.Drawing.Point(180, 74)
        Me.companyNameTextBox.MaxLength = 10
        Me.companyNameTextBox.Name = "companyNameTextBox"
        Me.companyNameTextBox.Size = New System.Drawing.Size(105, 20)
        Me.companyNameTextBox.TabIndex = 5
        '
        'driverNameLabel
        '
        Me.driverNameLabel.AutoSize = True
        Me.driverNameLabel.Location = New System.Drawing.Point(15, 174)
        Me.driverNameLabel.Name = "driverNameLabel"
        Me.driverNameLabel.Size = New System.Drawing.Size(69, 13)
        Me.driverNameLabel.TabIndex = 0
        Me.driverNameLabel.Text = "Driver Name:"
        '
        'companyIdLabel
        '
        Me.companyIdLabel.AutoSize = True
        Me.companyIdLabel.Location = New System.Drawing.Point(15, 101)
        Me.companyIdLabel.Name = "companyIdLabel"
        Me.companyIdLabel.Size = New System.Drawing.Size(133, 13)
        Me.companyIdLabel.TabIndex = 0
        Me.companyIdLabel.Text = "Company ID (owner code):"
        '
        'driverIdLabel
        '
        Me.driverIdLabel.AutoSize = True
        Me.driverIdLabel.Location = New System.Drawing.Point(15, 129)
        Me.driverIdLabel.Name = "driverIdLabel"
        Me.driverIdLabel.Size = New System.Drawing.Size(52, 13)
        Me.driverIdLabel.TabIndex = 0
        Me.driverIdLabel.Text = "Driver ID:"
        '
        'companyNameLabel
        '
        Me.companyNameLabel.AutoSize = True
        Me.companyNameLabel.Location = New System.Drawing.Point(15, 77)
        Me.companyNameLabel.Name = "companyNameLabel"
        Me.companyNameLabel.Size = New System.Drawing.Size(85, 13)
        Me.companyNameLabel.TabIndex = 0
        Me.companyNameLabel.Text = "Company Name:"
        '
        'ibuttonComboBox
        '
        Me.ibuttonComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ibuttonComboBox.FormattingEnabled = True
        Me.ibuttonComboBox.Location = New System.Drawing.Point(180, 23)
        Me.ibuttonComboBox.Name = "ibuttonComboBox"
        Me.ibuttonComboBox.Size = New System.Drawing.Size(136, 21)
        Me.ibuttonComboBox.TabIndex = 4
        '
        'selectiButtonLabel
        '
        Me.selectiButtonLabel.AutoSize = True
        Me.selectiButtonLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.selectiButtonLabel.Location = New System.Drawing.Point(15, 24)
        Me.selectiButtonLabel.Name = "selectiButtonLabel"
        Me.selectiButtonLabel.Size = New System.Drawing.Size(112, 16)
        Me.selectiButtonLabel.TabIndex = 0
        Me.selectiButtonLabel.Text = "Select i-Button:"
        '
        'actionPanel
        '
        Me.actionPanel.BackColor = System.Drawing.Color.LightSteelBlue
        Me.actionPanel.Controls.Add(Me.ProgressBar1)
        Me.actionPanel.Controls.Add(Me.ActionLabel)
        Me.actionPanel.Location = New System.Drawing.Point(82, 229)
        Me.actionPanel.Name = "actionPanel"
        Me.actionPanel.Size = New System.Drawing.Size(250, 80)
        Me.actionPanel.TabIndex = 2
        Me.actionPanel.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(34, 38)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(180, 23)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBar1.TabIndex = 1
        Me.ProgressBar1.Value = 20
        '
        'ActionLabel
        '
        Me.ActionLabel.AutoSize = True
        Me.ActionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.ActionLabel.Location = New System.Drawing.Point(25, 19)
        Me.ActionLabel.MaximumSize = New System.Drawing.Size(200, 16)
        Me.ActionLabel.MinimumSize = New System.Drawing.Size(200, 16)
        Me.ActionLabel.Name = "ActionLabel"
        Me.ActionLabel.Size = New System.Drawing.Size(200, 16)
        Me.ActionLabel.TabIndex = 0
        Me.ActionLabel.Text = "Label9"
        Me.ActionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ibuttonBackgroundWorker
        '
        Me.ibuttonBackgroundWorker.WorkerReportsProgress = True
        Me.ibuttonBackgroundWorker.WorkerSupportsCancellation = True
        '
        'totalPanel
        '
        Me.totalPanel.Controls.Add(Me.ApiTabControl)
        Me.totalPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.totalPanel.Location = New System.Drawing.Point(0, 0)
        Me.totalPanel.Name = "totalPanel"
        Me.totalPanel.Size = New System.Drawing.Size(464, 561)
        Me.totalPanel.TabIndex = 3
        '
        'ApiTabControl
        '
        Me.ApiTabControl.Controls.Add(Me.ibuttonTabPage)
        Me.ApiTabControl.Controls.Add(Me.NFC_RFID_TabPage)
        Me.ApiTabControl.Controls.Add(Me.gprsTabPage)
        Me.ApiTabControl.Location = New System.Drawing.Point(5, 30)
        Me.ApiTabControl.Name = "ApiTabControl"
        Me.ApiTabControl.SelectedIndex = 0
        Me.ApiTabControl.Size = New System.Drawing.Size(455, 500)
        Me.ApiTabControl.TabIndex = 1
        '
        'ibuttonTabPage
        '
        Me.ibuttonTabPage.Controls.Add(Me.connectionGroupBox)
        Me.ibuttonTabPage.Controls.Add(Me.ibuttonGroupBox)
        Me.ibuttonTabPage.Location = New System.Drawing.Point(4, 22)
        Me.ibuttonTabPage.Name = "ibuttonTabPage"
        Me.ibuttonTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.ibuttonTabPage.Size = New System.Drawing.Size(447, 474)
        Me.ibuttonTabPage.TabIndex = 0
        Me.ibuttonTabPage.Text = "i-Button"
        Me.ibuttonTabPage.UseVisualStyleBackColor = True
        '
        'NFC_RFID_TabPage
        '
        Me.NFC_RFID_TabPage.Controls.Add(Me.RFID_GroupBox1)
        Me.NFC_RFID_TabPage.Controls.Add(Me.RFID_GroupBox2)
        Me.NFC_RFID_TabPage.Location = New System.Drawing.Point(4, 22)
        Me.NFC_RFID_TabPage.Name = "NFC_RFID_TabPage"
        Me.NFC_RFID_TabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.NFC_RFID_TabPage.Size = New System.Drawing.Size(447, 474)
        Me.NFC_RFID_TabPage.TabIndex = 2
        Me.NFC_RFID_TabPage.Text = "NFC/RFID"
        Me.NFC_RFID_TabPage.UseVisualStyleBackColor = True
        '
        'RFID_GroupBox1
        '
        Me.RFID_GroupBox1.Controls.Add(Me.RFID_DeviceVersionLabel2)
        Me.RFID_GroupBox1.Controls.Add(Me.RFID_DeviceNameLabel2)
        Me.RFID_GroupBox1.Controls.Add(Me.RFID_DeviceVersionLabel)
        Me.RFID_GroupBox1.Controls.Add(Me.RFID_DeviceNameLabel)
        Me.RFID_GroupBox1.Controls.Add(Me.NFC_RFID_ConnectButton)
        Me.RFID_GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.RFID_GroupBox1.Name = "RFID_GroupBox1"
        Me.RFID_GroupBox1.Size = New System.Drawing.Size(430, 97)
        Me.RFID_GroupBox1.TabIndex = 1
        Me.RFID_GroupBox1.TabStop = False
        Me.RFID_GroupBox1.Text = "Connection"
        '
        'RFID_DeviceVersionLabel2
        '
        Me.RFID_DeviceVersionLabel2.AutoSize = True
        Me.RFID_DeviceVersionLabel2.Location = New System.Drawing.Point(177, 40)
        Me.RFID_DeviceVersionLabel2.Name = "RFID_DeviceVersionLabel2"
        Me.RFID_DeviceVersionLabel2.Size = New System.Drawing.Size(10, 13)
        Me.RFID_DeviceVersionLabel2.TabIndex = 7
        Me.RFID_DeviceVersionLabel2.Text = "-"
        '
        'RFID_DeviceNameLabel2
        '
        Me.RFID_DeviceNameLabel2.AutoSize = True
        Me.RFID_DeviceNameLabel2.Location = New System.Drawing.Point(177, 20)
        Me.RFID_DeviceNameLabel2.Name = "RFID_DeviceNameLabel2"
        Me.RFID_DeviceNameLabel2.Size = New System.Drawing.Size(10, 13)
        Me.RFID_DeviceNameLabel2.TabIndex = 6
        Me.RFID_DeviceNameLabel2.Text = "-"
        '
        'RFID_DeviceVersionLabel
        '
        Me.RFID_DeviceVersionLabel.AutoSize = True
        Me.RFID_DeviceVersionLabel.Location = New System.Drawing.Point(15, 40)
        Me.RFID_DeviceVersionLabel.Name = "RFID_DeviceVersionLabel"
        Me.RFID_DeviceVersionLabel.Size = New System.Drawing.Size(76, 13)
        Me.RFID_DeviceVersionLabel.TabIndex = 5
        Me.RFID_DeviceVersionLabel.Text = "Device Model:"
        '
        'RFID_DeviceNameLabel
        '
        Me.RFID_DeviceNameLabel.AutoSize = True
        Me.RFID_DeviceNameLabel.Location = New System.Drawing.Point(15, 20)
        Me.RFID_DeviceNameLabel.Name = "RFID_DeviceNameLabel"
        Me.RFID_DeviceNameLabel.Size = New System.Drawing.Size(75, 13)
        Me.RFID_DeviceNameLabel.TabIndex = 4
        Me.RFID_DeviceNameLabel.Text = "Device Name:"
        '
        'NFC_RFID_ConnectButton
        '
        Me.NFC_RFID_ConnectButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.NFC_RFID_ConnectButton.Location = New System.Drawing.Point(174, 65)
        Me.NFC_RFID_ConnectButton.Name = "NFC_RFID_ConnectButton"
        Me.NFC_RFID_ConnectButton.Size = New System.Drawing.Size(105, 23)
        Me.NFC_RFID_ConnectButton.TabIndex = 3
        Me.NFC_RFID_ConnectButton.Text = "Connect"
        Me.NFC_RFID_ConnectButton.UseVisualStyleBackColor = True
        '
        'RFID_GroupBox2
        '
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_ImportButton)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_ExportButton)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_EraseButton)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_SaveButton)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_Card_ReadButton)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_Card_SerialLabel2)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_Card_SerialLabel)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_IgnoreOwnerCodeLabel)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_IgnoreOwnerCodeCheckBox)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_AutoEraseLabel)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_AutoEraseCheckBox)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_ExtraInfoLabel)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_ExtraInfoCheckBox)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_CanClosePreviousLabel)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_CanClosePreviousCheckBox)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_CollectDataLabel)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_KeyTypeLabel)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_CollectDataCheckBox)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_DriverRadioButton)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_OwnerRadioButton)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_FormatButton)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_DriverIdTextBox)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_DriverNameTextBox)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_OwnerIdTextBox)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_CompanyNameTextBox)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_DriverNameLabel)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_OwnerIdLabel)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_DriverIdLabel)
        Me.RFID_GroupBox2.Controls.Add(Me.RFID_CompanyNameLabel)
        Me.RFID_GroupBox2.Enabled = False
        Me.RFID_GroupBox2.Location = New System.Drawing.Point(8, 111)
        Me.RFID_GroupBox2.Name = "RFID_GroupBox2"
        Me.RFID_GroupBox2.Size = New System.Drawing.Size(430, 356)
        Me.RFID_GroupBox2.TabIndex = 2
        Me.RFID_GroupBox2.TabStop = False
        Me.RFID_GroupBox2.Text = "NFC/RFID"
        '
        'RFID_ImportButton
        '
        Me.RFID_ImportButton.BackgroundImage = My.Resources.Resources.download
        Me.RFID_ImportButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.RFID_ImportButton.Location = New System.Drawing.Point(389, 104)
        Me.RFID_ImportButton.Name = "RFID_ImportButton"
        Me.RFID_ImportButton.Size = New System.Drawing.Size(25, 25)
        Me.RFID_ImportButton.TabIndex = 36
        Me.ToolTip1.SetToolTip(Me.RFID_ImportButton, "Import binary data.")
        Me.RFID_ImportButton.UseVisualStyleBackColor = True
        Me.RFID_ImportButton.Visible = False
        '
        'RFID_ExportButton
        '
        Me.RFID_ExportButton.BackgroundImage = My.Resources.Resources.upload
        Me.RFID_ExportButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.RFID_ExportButton.Location = New System.Drawing.Point(359, 104)
        Me.RFID_ExportButton.Name = "RFID_ExportButton"
        Me.RFID_ExportButton.Size = New System.Drawing.Size(25, 25)
        Me.RFID_ExportButton.TabIndex = 35
        Me.ToolTip1.SetToolTip(Me.RFID_ExportButton, "Export binary data.")
        Me.RFID_ExportButton.UseVisualStyleBackColor = True
        Me.RFID_ExportButton.Visible = False
        '
        'RFID_EraseButton
        '
        Me.RFID_EraseButton.BackgroundImage = My.Resources.Resources.images
        Me.RFID_EraseButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.RFID_EraseButton.Location = New System.Drawing.Point(390, 76)
        Me.RFID_EraseButton.Name = "RFID_EraseButton"
        Me.RFID_EraseButton.Size = New System.Drawing.Size(25, 25)
        Me.RFID_EraseButton.TabIndex = 34
        Me.ToolTip1.SetToolTip(Me.RFID_EraseButton, "Erase shift and trip data from NFC/RFID")
        Me.RFID_EraseButton.UseVisualStyleBackColor = True
        '
        'RFID_SaveButton
        '
        Me.RFID_SaveButton.BackgroundImage = My.Resources.Resources.saveHS
        Me.RFID_SaveButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.RFID_SaveButton.Location = New System.Drawing.Point(359, 76)
        Me.RFID_SaveButton.Name = "RFID_SaveButton"
        Me.RFID_SaveButton.Size = New System.Drawing.Size(25, 25)
        Me.RFID_SaveButton.TabIndex = 33
        Me.ToolTip1.SetToolTip(Me.RFID_SaveButton, "Save data from NFC/RFID to file.")
        Me.RFID_SaveButton.UseVisualStyleBackColor = True
        '
        'RFID_Card_ReadButton
        '
        Me.RFID_Card_ReadButton.BackgroundImage = My.Resources.Resources.refresh
        Me.RFID_Card_ReadButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.RFID_Card_ReadButton.Location = New System.Drawing.Point(359, 20)
        Me.RFID_Card_ReadButton.Name = "RFID_Card_ReadButton"
        Me.RFID_Card_ReadButton.Size = New System.Drawing.Size(50, 50)
        Me.RFID_Card_ReadButton.TabIndex = 32
        Me.ToolTip1.SetToolTip(Me.RFID_Card_ReadButton, "Save data from i-Button to file.")
        Me.RFID_Card_ReadButton.UseVisualStyleBackColor = True
        '
        'RFID_Card_SerialLabel2
        '
        Me.RFID_Card_SerialLabel2.AutoSize = True
        Me.RFID_Card_SerialLabel2.Location = New System.Drawing.Point(177, 20)
        Me.RFID_Card_SerialLabel2.Name = "RFID_Card_SerialLabel2"
        Me.RFID_Card_SerialLabel2.Size = New System.Drawing.Size(10, 13)
        Me.RFID_Card_SerialLabel2.TabIndex = 31
        Me.RFID_Card_SerialLabel2.Text = "-"
        '
        'RFID_Card_SerialLabel
        '
        Me.RFID_Card_SerialLabel.AutoSize = True
        Me.RFID_Card_SerialLabel.Location = New System.Drawing.Point(15, 20)
        Me.RFID_Card_SerialLabel.Name = "RFID_Card_SerialLabel"
        Me.RFID_Card_SerialLabel.Size = New System.Drawing.Size(115, 13)
        Me.RFID_Card_SerialLabel.TabIndex = 30
        Me.RFID_Card_SerialLabel.Text = "NFC/RFID Card Serial:"
        '
        'RFID_IgnoreOwnerCodeLabel
        '
        Me.RFID_IgnoreOwnerCodeLabel.AutoSize = True
        Me.RFID_IgnoreOwnerCodeLabel.Location = New System.Drawing.Point(210, 240)
        Me.RFID_IgnoreOwnerCodeLabel.Name = "RFID_IgnoreOwnerCodeLabel"
        Me.RFID_IgnoreOwnerCodeLabel.Size = New System.Drawing.Size(102, 13)
        Me.RFID_IgnoreOwnerCodeLabel.TabIndex = 29
        Me.RFID_IgnoreOwnerCodeLabel.Text = "Ignore Owner Code:"
        '
        'RFID_IgnoreOwnerCodeCheckBox
        '
        Me.RFID_IgnoreOwnerCodeCheckBox.AutoSize = True
        Me.RFID_IgnoreOwnerCodeCheckBox.Location = New System.Drawing.Point(398, 240)
        Me.RFID_IgnoreOwnerCodeCheckBox.Name = "RFID_IgnoreOwnerCodeCheckBox"
        Me.RFID_IgnoreOwnerCodeCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.RFID_IgnoreOwnerCodeCheckBox.TabIndex = 28
        Me.ToolTip1.SetToolTip(Me.RFID_IgnoreOwnerCodeCheckBox, "Taximeter accept the ibutton key regardless the programmed owner code.")
        Me.RFID_IgnoreOwnerCodeCheckBox.UseVisualStyleBackColor = True
        '
        'RFID_AutoEraseLabel
        '
        Me.RFID_AutoEraseLabel.AutoSize = True
        Me.RFID_AutoEraseLabel.Location = New System.Drawing.Point(210, 217)
        Me.RFID_AutoEraseLabel.Name = "RFID_AutoEraseLabel"
        Me.RFID_AutoEraseLabel.Size = New System.Drawing.Size(117, 13)
        Me.RFID_AutoEraseLabel.TabIndex = 27
        Me.RFID_AutoEraseLabel.Text = "Key Auto Erase on Full:"
        '
        'RFID_AutoEraseCheckBox
        '
        Me.RFID_AutoEraseCheckBox.AutoSize = True
        Me.RFID_AutoEraseCheckBox.Location = New System.Drawing.Point(398, 217)
        Me.RFID_AutoEraseCheckBox.Name = "RFID_AutoEraseCheckBox"
        Me.RFID_AutoEraseCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.RFID_AutoEraseCheckBox.TabIndex = 26
        Me.ToolTip1.SetToolTip(Me.RFID_AutoEraseCheckBox, "When key is full, it automatically being erased and starts storing data from the b" & _
        "eginning of its memory. The old data are inaccessible.")
        Me.RFID_AutoEraseCheckBox.UseVisualStyleBackColor = True
        '
        'RFID_ExtraInfoLabel
        '
        Me.RFID_ExtraInfoLabel.AutoSize = True
        Me.RFID_ExtraInfoLabel.Location = New System.Drawing.Point(15, 120)
        Me.RFID_ExtraInfoLabel.Name = "RFID_ExtraInfoLabel"
        Me.RFID_ExtraInfoLabel.Size = New System.Drawing.Size(77, 13)
        Me.RFID_ExtraInfoLabel.TabIndex = 20
        Me.RFID_ExtraInfoLabel.Text = "Add Extra Info:"
        '
        'RFID_ExtraInfoCheckBox
        '
        Me.RFID_ExtraInfoCheckBox.AutoSize = True
        Me.RFID_ExtraInfoCheckBox.Location = New System.Drawing.Point(180, 120)
        Me.RFID_ExtraInfoCheckBox.Name = "RFID_ExtraInfoCheckBox"
        Me.RFID_ExtraInfoCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.RFID_ExtraInfoCheckBox.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.RFID_ExtraInfoCheckBox, "Add extra Driver Info.")
        Me.RFID_ExtraInfoCheckBox.UseVisualStyleBackColor = True
        '
        'RFID_CanClosePreviousLabel
        '
        Me.RFID_CanClosePreviousLabel.AutoSize = True
        Me.RFID_CanClosePreviousLabel.Location = New System.Drawing.Point(15, 217)
        Me.RFID_CanClosePreviousLabel.Name = "RFID_CanClosePreviousLabel"
        Me.RFID_CanClosePreviousLabel.Size = New System.Drawing.Size(104, 13)
        Me.RFID_CanClosePreviousLabel.TabIndex = 18
        Me.RFID_CanClosePreviousLabel.Text = "Close Previous Shift:"
        '
        'RFID_CanClosePreviousCheckBox
        '
        Me.RFID_CanClosePreviousCheckBox.AutoSize = True
        Me.RFID_CanClosePreviousCheckBox.Location = New System.Drawing.Point(180, 217)
        Me.RFID_CanClosePreviousCheckBox.Name = "RFID_CanClosePreviousCheckBox"
        Me.RFID_CanClosePreviousCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.RFID_CanClosePreviousCheckBox.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.RFID_CanClosePreviousCheckBox, "Next driver can close an open shift of a previous driver without collecting the d" & _
        "ata.")
        Me.RFID_CanClosePreviousCheckBox.UseVisualStyleBackColor = True
        '
        'RFID_CollectDataLabel
        '
        Me.RFID_CollectDataLabel.AutoSize = True
        Me.RFID_CollectDataLabel.Location = New System.Drawing.Point(15, 241)
        Me.RFID_CollectDataLabel.Name = "RFID_CollectDataLabel"
        Me.RFID_CollectDataLabel.Size = New System.Drawing.Size(68, 13)
        Me.RFID_CollectDataLabel.TabIndex = 16
        Me.RFID_CollectDataLabel.Text = "Collect Data:"
        '
        'RFID_KeyTypeLabel
        '
        Me.RFID_KeyTypeLabel.AutoSize = True
        Me.RFID_KeyTypeLabel.Location = New System.Drawing.Point(15, 196)
        Me.RFID_KeyTypeLabel.Name = "RFID_KeyTypeLabel"
        Me.RFID_KeyTypeLabel.Size = New System.Drawing.Size(55, 13)
        Me.RFID_KeyTypeLabel.TabIndex = 15
        Me.RFID_KeyTypeLabel.Text = "Key Type:"
        '
        'RFID_CollectDataCheckBox
        '
        Me.RFID_CollectDataCheckBox.AutoSize = True
        Me.RFID_CollectDataCheckBox.Location = New System.Drawing.Point(180, 241)
        Me.RFID_CollectDataCheckBox.Name = "RFID_CollectDataCheckBox"
        Me.RFID_CollectDataCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.RFID_CollectDataCheckBox.TabIndex = 14
        Me.ToolTip1.SetToolTip(Me.RFID_CollectDataCheckBox, "Collect shift and trip data from taximeter to iButton or use it just as a key.")
        Me.RFID_CollectDataCheckBox.UseVisualStyleBackColor = True
        '
        'RFID_DriverRadioButton
        '
        Me.RFID_DriverRadioButton.AutoSize = True
        Me.RFID_DriverRadioButton.Checked = True
        Me.RFID_DriverRadioButton.Location = New System.Drawing.Point(310, 194)
        Me.RFID_DriverRadioButton.Name = "RFID_DriverRadioButton"
        Me.RFID_DriverRadioButton.Size = New System.Drawing.Size(74, 17)
        Me.RFID_DriverRadioButton.TabIndex = 13
        Me.RFID_DriverRadioButton.TabStop = True
        Me.RFID_DriverRadioButton.Text = "Driver Key"
        Me.RFID_DriverRadioButton.UseVisualStyleBackColor = True
        '
        'RFID_OwnerRadioButton
        '
        Me.RFID_OwnerRadioButton.AutoSize = True
        Me.RFID_OwnerRadioButton.Location = New System.Drawing.Point(180, 194)
        Me.RFID_OwnerRadioButton.Name = "RFID_OwnerRadioButton"
        Me.RFID_OwnerRadioButton.Size = New System.Drawing.Size(77, 17)
        Me.RFID_OwnerRadioButton.TabIndex = 12
        Me.RFID_OwnerRadioButton.Text = "Owner Key"
        Me.RFID_OwnerRadioButton.UseVisualStyleBackColor = True
        '
        'RFID_FormatButton
        '
        Me.RFID_FormatButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.RFID_FormatButton.Location = New System.Drawing.Point(180, 290)
        Me.RFID_FormatButton.Name = "RFID_FormatButton"
        Me.RFID_FormatButton.Size = New System.Drawing.Size(105, 30)
        Me.RFID_FormatButton.TabIndex = 9
        Me.RFID_FormatButton.Text = "Format"
        Me.RFID_FormatButton.UseVisualStyleBackColor = True
        '
        'RFID_DriverIdTextBox
        '
        Me.RFID_DriverIdTextBox.Location = New System.Drawing.Point(180, 94)
        Me.RFID_DriverIdTextBox.MaxLength = 6
        Me.RFID_DriverIdTextBox.Name = "RFID_DriverIdTextBox"
        Me.RFID_DriverIdTextBox.Size = New System.Drawing.Size(105, 20)
        Me.RFID_DriverIdTextBox.TabIndex = 8
        '
        'RFID_DriverNameTextBox
        '
        Me.RFID_DriverNameTextBox.Enabled = False
        Me.RFID_DriverNameTextBox.Location = New System.Drawing.Point(180, 140)
        Me.RFID_DriverNameTextBox.MaxLength = 128
        Me.RFID_DriverNameTextBox.Multiline = True
        Me.RFID_DriverNameTextBox.Name = "RFID_DriverNameTextBox"
        Me.RFID_DriverNameTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.RFID_DriverNameTextBox.Size = New System.Drawing.Size(229, 48)
        Me.RFID_DriverNameTextBox.TabIndex = 7
        '
        'RFID_OwnerIdTextBox
        '
        Me.RFID_OwnerIdTextBox.Location = New System.Drawing.Point(180, 68)
        Me.RFID_OwnerIdTextBox.MaxLength = 6
        Me.RFID_OwnerIdTextBox.Name = "RFID_OwnerIdTextBox"
        Me.RFID_OwnerIdTextBox.Size = New System.Drawing.Size(105, 20)
        Me.RFID_OwnerIdTextBox.TabIndex = 6
        '
        'RFID_CompanyNameTextBox
        '
        Me.RFID_CompanyNameTextBox.Location = New System.Drawing.Point(180, 42)
        Me.RFID_CompanyNameTextBox.MaxLength = 10
        Me.RFID_CompanyNameTextBox.Name = "RFID_CompanyNameTextBox"
        Me.RFID_CompanyNameTextBox.Size = New System.Drawing.Size(105, 20)
        Me.RFID_CompanyNameTextBox.TabIndex = 5
        '
        'RFID_DriverNameLabel
        '
        Me.RFID_DriverNameLabel.AutoSize = True
        Me.RFID_DriverNameLabel.Location = New System.Drawing.Point(15, 142)
        Me.RFID_DriverNameLabel.Name = "RFID_DriverNameLabel"
        Me.RFID_DriverNameLabel.Size = New System.Drawing.Size(69, 13)
        Me.RFID_DriverNameLabel.TabIndex = 0
        Me.RFID_DriverNameLabel.Text = "Driver Name:"
        '
        'RFID_OwnerIdLabel
        '
        Me.RFID_OwnerIdLabel.AutoSize = True
        Me.RFID_OwnerIdLabel.Location = New System.Drawing.Point(15, 69)
        Me.RFID_OwnerIdLabel.Name = "RFID_OwnerIdLabel"
        Me.RFID_OwnerIdLabel.Size = New System.Drawing.Size(133, 13)
        Me.RFID_OwnerIdLabel.TabIndex = 0
        Me.RFID_OwnerIdLabel.Text = "Company ID (owner code):"
        '
        'RFID_DriverIdLabel
        '
        Me.RFID_DriverIdLabel.AutoSize = True
        Me.RFID_DriverIdLabel.Location = New System.Drawing.Point(15, 97)
        Me.RFID_DriverIdLabel.Name = "RFID_DriverIdLabel"
        Me.RFID_DriverIdLabel.Size = New System.Drawing.Size(52, 13)
        Me.RFID_DriverIdLabel.TabIndex = 0
        Me.RFID_DriverIdLabel.Text = "Driver ID:"
        '
        'RFID_CompanyNameLabel
        '
        Me.RFID_CompanyNameLabel.AutoSize = True
        Me.RFID_CompanyNameLabel.Location = New System.Drawing.Point(15, 45)
        Me.RFID_CompanyNameLabel.Name = "RFID_CompanyNameLabel"
        Me.RFID_CompanyNameLabel.Size = New System.Drawing.Size(85, 13)
        Me.RFID_CompanyNameLabel.TabIndex = 0
        Me.RFID_CompanyNameLabel.Text = "Company Name:"
        '
        'gprsTabPage
        '
        Me.gprsTabPage.Controls.Add(Me.createTxtCheckBox)
        Me.gprsTabPage.Controls.Add(Me.downloadButton)
        Me.gprsTabPage.Controls.Add(Me.dataFilterGroupBox)
        Me.gprsTabPage.Controls.Add(Me.UserCredentialsGroupBox)
        Me.gprsTabPage.Location = New System.Drawing.Point(4, 22)
        Me.gprsTabPage.Name = "gprsTabPage"
        Me.gprsTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.gprsTabPage.Size = New System.Drawing.Size(447, 474)
        Me.gprsTabPage.TabIndex = 1
        Me.gprsTabPage.Text = "GPRS"
        Me.gprsTabPage.UseVisualStyleBackColor = True
        '
        'createTxtCheckBox
        '
        Me.createTxtCheckBox.AutoSize = True
        Me.createTxtCheckBox.Location = New System.Drawing.Point(229, 292)
        Me.createTxtCheckBox.Name = "createTxtCheckBox"
        Me.createTxtCheckBox.Size = New System.Drawing.Size(70, 17)
        Me.createTxtCheckBox.TabIndex = 6
        Me.createTxtCheckBox.Text = "create txt"
        Me.createTxtCheckBox.UseVisualStyleBackColor = True
        Me.createTxtCheckBox.Visible = False
        '
        'downloadButton
        '
        Me.downloadButton.Location = New System.Drawing.Point(148, 288)
        Me.downloadButton.Name = "downloadButton"
        Me.downloadButton.Size = New System.Drawing.Size(75, 23)
        Me.downloadButton.TabIndex = 5
        Me.downloadButton.Text = "Download"
        Me.downloadButton.UseVisualStyleBackColor = True
        '
        'dataFilterGroupBox
        '
        Me.dataFilterGroupBox.Controls.Add(Me.Label2)
        Me.dataFilterGroupBox.Controls.Add(Me.Label1)
        Me.dataFilterGroupBox.Controls.Add(Me.toDateMaskedTextBox)
        Me.dataFilterGroupBox.Controls.Add(Me.fromDateMaskedTextBox)
        Me.dataFilterGroupBox.Controls.Add(Me.toDateLabel)
        Me.dataFilterGroupBox.Controls.Add(Me.fromDateLabel)
        Me.dataFilterGroupBox.Controls.Add(Me.serialNumberTextBox)
        Me.dataFilterGroupBox.Controls.Add(Me.SerialNumberLabel)
        Me.dataFilterGroupBox.Controls.Add(Me.withoutTimCardRadioButton)
        Me.dataFilterGroupBox.Controls.Add(Me.dataTypeLabel)
        Me.dataFilterGroupBox.Controls.Add(Me.WithTimCardRadioButton)
        Me.dataFilterGroupBox.Controls.Add(Me.tpidnoTextBox)
        Me.dataFilterGroupBox.Controls.Add(Me.tpidTextBox)
        Me.dataFilterGroupBox.Controls.Add(Me.tpidnoLabel)
        Me.dataFilterGroupBox.Controls.Add(Me.tpidLabel)
        Me.dataFilterGroupBox.Location = New System.Drawing.Point(6, 96)
        Me.dataFilterGroupBox.Name = "dataFilterGroupBox"
        Me.dataFilterGroupBox.Size = New System.Drawing.Size(378, 186)
        Me.dataFilterGroupBox.TabIndex = 4
        Me.dataFilterGroupBox.TabStop = False
        Me.dataFilterGroupBox.Text = "Data Filter"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(171, 158)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "(dd/MM/yyyy)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(171, 132)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 13)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "(dd/MM/yyyy)"
        '
        'toDateMaskedTextBox
        '
        Me.toDateMaskedTextBox.Location = New System.Drawing.Point(97, 155)
        Me.toDateMaskedTextBox.Mask = "00/00/0000"
        Me.toDateMaskedTextBox.Name = "toDateMaskedTextBox"
        Me.toDateMaskedTextBox.Size = New System.Drawing.Size(68, 20)
        Me.toDateMaskedTextBox.TabIndex = 12
        Me.toDateMaskedTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'fromDateMaskedTextBox
        '
        Me.fromDateMaskedTextBox.Location = New System.Drawing.Point(97, 129)
        Me.fromDateMaskedTextBox.Mask = "00/00/0000"
        Me.fromDateMaskedTextBox.Name = "fromDateMaskedTextBox"
        Me.fromDateMaskedTextBox.Size = New System.Drawing.Size(68, 20)
        Me.fromDateMaskedTextBox.TabIndex = 11
        Me.fromDateMaskedTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'toDateLabel
        '
        Me.toDateLabel.AutoSize = True
        Me.toDateLabel.Location = New System.Drawing.Point(6, 158)
        Me.toDateLabel.Name = "toDateLabel"
        Me.toDateLabel.Size = New System.Drawing.Size(47, 13)
        Me.toDateLabel.TabIndex = 10
        Me.toDateLabel.Text = "To date:"
        '
        'fromDateLabel
        '
        Me.fromDateLabel.AutoSize = True
        Me.fromDateLabel.Location = New System.Drawing.Point(6, 132)
        Me.fromDateLabel.Name = "fromDateLabel"
        Me.fromDateLabel.Size = New System.Drawing.Size(57, 13)
        Me.fromDateLabel.TabIndex = 9
        Me.fromDateLabel.Text = "From date:"
        '
        'serialNumberTextBox
        '
        Me.serialNumberTextBox.Location = New System.Drawing.Point(97, 103)
        Me.serialNumberTextBox.MaxLength = 8
        Me.serialNumberTextBox.Name = "serialNumberTextBox"
        Me.serialNumberTextBox.Size = New System.Drawing.Size(100, 20)
        Me.serialNumberTextBox.TabIndex = 8
        '
        'SerialNumberLabel
        '
        Me.SerialNumberLabel.AutoSize = True
        Me.SerialNumberLabel.Location = New System.Drawing.Point(6, 106)
        Me.SerialNumberLabel.Name = "SerialNumberLabel"
        Me.SerialNumberLabel.Size = New System.Drawing.Size(74, 13)
        Me.SerialNumberLabel.TabIndex = 7
        Me.SerialNumberLabel.Text = "Serial number:"
        '
        'withoutTimCardRadioButton
        '
        Me.withoutTimCardRadioButton.AutoSize = True
        Me.withoutTimCardRadioButton.Checked = True
        Me.withoutTimCardRadioButton.Location = New System.Drawing.Point(196, 28)
        Me.withoutTimCardRadioButton.Name = "withoutTimCardRadioButton"
        Me.withoutTimCardRadioButton.Size = New System.Drawing.Size(108, 17)
        Me.withoutTimCardRadioButton.TabIndex = 6
        Me.withoutTimCardRadioButton.TabStop = True
        Me.withoutTimCardRadioButton.Text = "Without TIM card"
        Me.withoutTimCardRadioButton.UseVisualStyleBackColor = True
        '
        'dataTypeLabel
        '
        Me.dataTypeLabel.AutoSize = True
        Me.dataTypeLabel.Location = New System.Drawing.Point(6, 30)
        Me.dataTypeLabel.Name = "dataTypeLabel"
        Me.dataTypeLabel.Size = New System.Drawing.Size(60, 13)
        Me.dataTypeLabel.TabIndex = 5
        Me.dataTypeLabel.Text = "Data Type:"
        '
        'WithTimCardRadioButton
        '
        Me.WithTimCardRadioButton.AutoSize = True
        Me.WithTimCardRadioButton.Location = New System.Drawing.Point(97, 28)
        Me.WithTimCardRadioButton.Name = "WithTimCardRadioButton"
        Me.WithTimCardRadioButton.Size = New System.Drawing.Size(93, 17)
        Me.WithTimCardRadioButton.TabIndex = 4
        Me.WithTimCardRadioButton.Text = "With TIM card"
        Me.WithTimCardRadioButton.UseVisualStyleBackColor = True
        '
        'tpidnoTextBox
        '
        Me.tpidnoTextBox.Enabled = False
        Me.tpidnoTextBox.Location = New System.Drawing.Point(97, 77)
        Me.tpidnoTextBox.MaxLength = 3
        Me.tpidnoTextBox.Name = "tpidnoTextBox"
        Me.tpidnoTextBox.Size = New System.Drawing.Size(37, 20)
        Me.tpidnoTextBox.TabIndex = 3
        Me.tpidnoTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tpidTextBox
        '
        Me.tpidTextBox.Enabled = False
        Me.tpidTextBox.Location = New System.Drawing.Point(97, 51)
        Me.tpidTextBox.MaxLength = 50
        Me.tpidTextBox.Name = "tpidTextBox"
        Me.tpidTextBox.Size = New System.Drawing.Size(207, 20)
        Me.tpidTextBox.TabIndex = 2
        '
        'tpidnoLabel
        '
        Me.tpidnoLabel.AutoSize = True
        Me.tpidnoLabel.Location = New System.Drawing.Point(6, 80)
        Me.tpidnoLabel.Name = "tpidnoLabel"
        Me.tpidnoLabel.Size = New System.Drawing.Size(73, 13)
        Me.tpidnoLabel.TabIndex = 1
        Me.tpidnoLabel.Text = "TPID number:"
        '
        'tpidLabel
        '
        Me.tpidLabel.AutoSize = True
        Me.tpidLabel.Location = New System.Drawing.Point(6, 54)
        Me.tpidLabel.Name = "tpidLabel"
        Me.tpidLabel.Size = New System.Drawing.Size(35, 13)
        Me.tpidLabel.TabIndex = 0
        Me.tpidLabel.Text = "TPID:"
        '
        'UserCredentialsGroupBox
        '
        Me.UserCredentialsGroupBox.Controls.Add(Me.passwordTextBox)
        Me.UserCredentialsGroupBox.Controls.Add(Me.userNameTextBox)
        Me.UserCredentialsGroupBox.Controls.Add(Me.PasswordLabel)
        Me.UserCredentialsGroupBox.Controls.Add(Me.userNameLabel)
        Me.UserCredentialsGroupBox.Location = New System.Drawing.Point(6, 6)
        Me.UserCredentialsGroupBox.Name = "UserCredentialsGroupBox"
        Me.UserCredentialsGroupBox.Size = New System.Drawing.Size(378, 84)
        Me.UserCredentialsGroupBox.TabIndex = 0
        Me.UserCredentialsGroupBox.TabStop = False
        Me.UserCredentialsGroupBox.Text = "User Credentials"
        '
        'passwordTextBox
        '
        Me.passwordTextBox.Location = New System.Drawing.Point(97, 53)
        Me.passwordTextBox.MaxLength = 50
        Me.passwordTextBox.Name = "passwordTextBox"
        Me.passwordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.passwordTextBox.Size = New System.Drawing.Size(100, 20)
        Me.passwordTextBox.TabIndex = 3
        '
        'userNameTextBox
        '
        Me.userNameTextBox.Location = New System.Drawing.Point(97, 23)
        Me.userNameTextBox.MaxLength = 50
        Me.userNameTextBox.Name = "userNameTextBox"
        Me.userNameTextBox.Size = New System.Drawing.Size(100, 20)
        Me.userNameTextBox.TabIndex = 2
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(6, 56)
        Me.PasswordLabel.Name = "PasswordLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(56, 13)
        Me.PasswordLabel.TabIndex = 1
        Me.PasswordLabel.Text = "Password:"
        '
        'userNameLabel
        '
        Me.userNameLabel.AutoSize = True
        Me.userNameLabel.Location = New System.Drawing.Point(6, 26)
        Me.userNameLabel.Name = "userNameLabel"
        Me.userNameLabel.Size = New System.Drawing.Size(63, 13)
        Me.userNameLabel.TabIndex = 0
        Me.userNameLabel.Text = "User Name:"
        '
        'gprsBackgroundWorker
        '
        Me.gprsBackgroundWorker.WorkerReportsProgress = True
        Me.gprsBackgroundWorker.WorkerSupportsCancellation = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LanguageToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(464, 24)
        Me.MenuStrip1.TabIndex = 4
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'LanguageToolStripMenuItem
        '
        Me.LanguageToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EnglishToolStripMenuItem, Me.DeutschToolStripMenuItem})
        Me.LanguageToolStripMenuItem.Name = "LanguageToolStripMenuItem"
        Me.LanguageToolStripMenuItem.Size = New System.Drawing.Size(71, 20)
        Me.LanguageToolStripMenuItem.Text = "Language"
        '
        'EnglishToolStripMenuItem
        '
        Me.EnglishToolStripMenuItem.Checked = True
        Me.EnglishToolStripMenuItem.CheckOnClick = True
        Me.EnglishToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.EnglishToolStripMenuItem.Name = "EnglishToolStripMenuItem"
        Me.EnglishToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.EnglishToolStripMenuItem.Text = "English"
        '
        'DeutschToolStripMenuItem
        '
        Me.DeutschToolStripMenuItem.CheckOnClick = True
        Me.DeutschToolStripMenuItem.Name = "DeutschToolStripMenuItem"
        Me.DeutschToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.DeutschToolStripMenuItem.Text = "Deutsch"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(464, 561)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.totalPanel)
        Me.Controls.Add(Me.actionPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Milavio i-Button - NFC/RFID"
        Me.connectionGroupBox.ResumeLayout(False)
        Me.connectionGroupBox.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ibuttonGroupBox.ResumeLayout(False)
        Me.ibuttonGroupBox.PerformLayout()
        Me.actionPanel.ResumeLayout(False)
        Me.actionPanel.PerformLayout()
        Me.totalPanel.ResumeLayout(False)
        Me.ApiTabControl.ResumeLayout(False)
        Me.ibuttonTabPage.ResumeLayout(False)
        Me.NFC_RFID_TabPage.ResumeLayout(False)
        Me.RFID_GroupBox1.ResumeLayout(False)
        Me.RFID_GroupBox1.PerformLayout()
        Me.RFID_GroupBox2.ResumeLayout(False)
        Me.RFID_GroupBox2.PerformLayout()
        Me.gprsTabPage.ResumeLayout(False)
        Me.gprsTabPage.PerformLayout()
        Me.dataFilterGroupBox.ResumeLayout(False)
        Me.dataFilterGroupBox.PerformLayout()
        Me.UserCredentialsGroupBox.ResumeLayout(False)
        Me.UserCredentialsGroupBox.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
