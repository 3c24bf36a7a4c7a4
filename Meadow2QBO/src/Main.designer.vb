Partial Class Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
    Me.AppMenuStrip = New System.Windows.Forms.MenuStrip()
    Me.menuFile = New System.Windows.Forms.ToolStripMenuItem()
    Me.menuFileSettingsTree = New System.Windows.Forms.ToolStripMenuItem()
    Me.menuFileDeleteTransactions = New System.Windows.Forms.ToolStripMenuItem()
    Me.menuFileExit = New System.Windows.Forms.ToolStripMenuItem()
    Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.HelpReleaseNoteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.HelpViewLogsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.HelpAboutMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.panSelection = New System.Windows.Forms.Panel()
    Me.lblAdjustTimeNote = New System.Windows.Forms.Label()
    Me.txtAdjustTime = New System.Windows.Forms.TextBox()
    Me.lblAdjustTime = New System.Windows.Forms.Label()
    Me.cbCutoffDate = New System.Windows.Forms.CheckBox()
    Me.lblCutoffDate = New System.Windows.Forms.Label()
    Me.dtCutoffDate = New System.Windows.Forms.DateTimePicker()
    Me.pbStatus = New System.Windows.Forms.ProgressBar()
    Me.lnkViewLogs = New System.Windows.Forms.LinkLabel()
    Me.btnDisconnectQBO = New System.Windows.Forms.Button()
    Me.cbSingleDate = New System.Windows.Forms.CheckBox()
    Me.lblExcelStatus = New System.Windows.Forms.Label()
    Me.dtInvAdjustment = New System.Windows.Forms.DateTimePicker()
    Me.dtCashDrop = New System.Windows.Forms.DateTimePicker()
    Me.dtVendorCredits = New System.Windows.Forms.DateTimePicker()
    Me.dtBills = New System.Windows.Forms.DateTimePicker()
    Me.lblSingleDate = New System.Windows.Forms.Label()
    Me.dtReceipts = New System.Windows.Forms.DateTimePicker()
    Me.btnProcessSelected = New System.Windows.Forms.Button()
    Me.cbProcessSelected = New System.Windows.Forms.CheckBox()
    Me.cbInvAdjustment = New System.Windows.Forms.CheckBox()
    Me.cbCashDrop = New System.Windows.Forms.CheckBox()
    Me.cbProcessVendorCredits = New System.Windows.Forms.CheckBox()
    Me.cbProcessBills = New System.Windows.Forms.CheckBox()
    Me.cbProcessReceipts = New System.Windows.Forms.CheckBox()
    Me.lblInvAdjustmentProcessed = New System.Windows.Forms.Label()
    Me.btnInvAdjustment = New System.Windows.Forms.Button()
    Me.lblVendorCreditsProcessed = New System.Windows.Forms.Label()
    Me.btnProcessVendorCredits = New System.Windows.Forms.Button()
    Me.lblDropProcessed = New System.Windows.Forms.Label()
    Me.lblBillsProcessed = New System.Windows.Forms.Label()
    Me.lblReceiptsProcessed = New System.Windows.Forms.Label()
    Me.lblLastProcessed = New System.Windows.Forms.Label()
    Me.btnCashDrop = New System.Windows.Forms.Button()
    Me.btnProcessBills = New System.Windows.Forms.Button()
    Me.lblQBFileStatus = New System.Windows.Forms.Label()
    Me.btnProcessReceipts = New System.Windows.Forms.Button()
    Me.cmbSelectLocation = New System.Windows.Forms.ComboBox()
    Me.btnExit = New System.Windows.Forms.Button()
    Me.lblStatus = New System.Windows.Forms.Label()
    Me.AppMenuStrip.SuspendLayout
    Me.panSelection.SuspendLayout
    Me.SuspendLayout
    '
    'AppMenuStrip
    '
    Me.AppMenuStrip.BackColor = System.Drawing.SystemColors.Window
    Me.AppMenuStrip.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    Me.AppMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFile, Me.HelpToolStripMenuItem})
    Me.AppMenuStrip.Location = New System.Drawing.Point(0, 0)
    Me.AppMenuStrip.Name = "AppMenuStrip"
    Me.AppMenuStrip.Padding = New System.Windows.Forms.Padding(7, 2, 0, 2)
    Me.AppMenuStrip.Size = New System.Drawing.Size(598, 24)
    Me.AppMenuStrip.TabIndex = 85
    Me.AppMenuStrip.Text = "MenuStrip1"
    '
    'menuFile
    '
    Me.menuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFileSettingsTree, Me.menuFileDeleteTransactions, Me.menuFileExit})
    Me.menuFile.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    Me.menuFile.Name = "menuFile"
    Me.menuFile.Size = New System.Drawing.Size(37, 20)
    Me.menuFile.Text = "&File"
    '
    'menuFileSettingsTree
    '
    Me.menuFileSettingsTree.Name = "menuFileSettingsTree"
    Me.menuFileSettingsTree.Size = New System.Drawing.Size(175, 22)
    Me.menuFileSettingsTree.Text = "&Settings"
    '
    'menuFileDeleteTransactions
    '
    Me.menuFileDeleteTransactions.Name = "menuFileDeleteTransactions"
    Me.menuFileDeleteTransactions.Size = New System.Drawing.Size(175, 22)
    Me.menuFileDeleteTransactions.Text = "&Delete Transactions"
    '
    'menuFileExit
    '
    Me.menuFileExit.Name = "menuFileExit"
    Me.menuFileExit.Size = New System.Drawing.Size(175, 22)
    Me.menuFileExit.Text = "E&xit"
    '
    'HelpToolStripMenuItem
    '
    Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpReleaseNoteMenuItem, Me.HelpViewLogsMenuItem, Me.HelpAboutMenuItem})
    Me.HelpToolStripMenuItem.Font = New System.Drawing.Font("Segoe UI", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
    Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
    Me.HelpToolStripMenuItem.Text = "&Help"
    '
    'HelpReleaseNoteMenuItem
    '
    Me.HelpReleaseNoteMenuItem.Name = "HelpReleaseNoteMenuItem"
    Me.HelpReleaseNoteMenuItem.Size = New System.Drawing.Size(164, 22)
    Me.HelpReleaseNoteMenuItem.Text = "View Users Guide"
    '
    'HelpViewLogsMenuItem
    '
    Me.HelpViewLogsMenuItem.Name = "HelpViewLogsMenuItem"
    Me.HelpViewLogsMenuItem.Size = New System.Drawing.Size(164, 22)
    Me.HelpViewLogsMenuItem.Text = "View Logs"
    '
    'HelpAboutMenuItem
    '
    Me.HelpAboutMenuItem.Name = "HelpAboutMenuItem"
    Me.HelpAboutMenuItem.Size = New System.Drawing.Size(164, 22)
    Me.HelpAboutMenuItem.Text = "&About..."
    '
    'panSelection
    '
    Me.panSelection.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
    Me.panSelection.Controls.Add(Me.lblAdjustTimeNote)
    Me.panSelection.Controls.Add(Me.txtAdjustTime)
    Me.panSelection.Controls.Add(Me.lblAdjustTime)
    Me.panSelection.Controls.Add(Me.cbCutoffDate)
    Me.panSelection.Controls.Add(Me.lblCutoffDate)
    Me.panSelection.Controls.Add(Me.dtCutoffDate)
    Me.panSelection.Controls.Add(Me.pbStatus)
    Me.panSelection.Controls.Add(Me.lnkViewLogs)
    Me.panSelection.Controls.Add(Me.btnDisconnectQBO)
    Me.panSelection.Controls.Add(Me.cbSingleDate)
    Me.panSelection.Controls.Add(Me.lblExcelStatus)
    Me.panSelection.Controls.Add(Me.dtInvAdjustment)
    Me.panSelection.Controls.Add(Me.dtCashDrop)
    Me.panSelection.Controls.Add(Me.dtVendorCredits)
    Me.panSelection.Controls.Add(Me.dtBills)
    Me.panSelection.Controls.Add(Me.lblSingleDate)
    Me.panSelection.Controls.Add(Me.dtReceipts)
    Me.panSelection.Controls.Add(Me.btnProcessSelected)
    Me.panSelection.Controls.Add(Me.cbProcessSelected)
    Me.panSelection.Controls.Add(Me.cbInvAdjustment)
    Me.panSelection.Controls.Add(Me.cbCashDrop)
    Me.panSelection.Controls.Add(Me.cbProcessVendorCredits)
    Me.panSelection.Controls.Add(Me.cbProcessBills)
    Me.panSelection.Controls.Add(Me.cbProcessReceipts)
    Me.panSelection.Controls.Add(Me.lblInvAdjustmentProcessed)
    Me.panSelection.Controls.Add(Me.btnInvAdjustment)
    Me.panSelection.Controls.Add(Me.lblVendorCreditsProcessed)
    Me.panSelection.Controls.Add(Me.btnProcessVendorCredits)
    Me.panSelection.Controls.Add(Me.lblDropProcessed)
    Me.panSelection.Controls.Add(Me.lblBillsProcessed)
    Me.panSelection.Controls.Add(Me.lblReceiptsProcessed)
    Me.panSelection.Controls.Add(Me.lblLastProcessed)
    Me.panSelection.Controls.Add(Me.btnCashDrop)
    Me.panSelection.Controls.Add(Me.btnProcessBills)
    Me.panSelection.Controls.Add(Me.lblQBFileStatus)
    Me.panSelection.Controls.Add(Me.btnProcessReceipts)
    Me.panSelection.Controls.Add(Me.cmbSelectLocation)
    Me.panSelection.Controls.Add(Me.btnExit)
    Me.panSelection.Controls.Add(Me.lblStatus)
    Me.panSelection.Location = New System.Drawing.Point(14, 27)
    Me.panSelection.Name = "panSelection"
    Me.panSelection.Size = New System.Drawing.Size(570, 361)
    Me.panSelection.TabIndex = 98
    '
    'lblAdjustTimeNote
    '
    Me.lblAdjustTimeNote.AutoSize = true
    Me.lblAdjustTimeNote.Location = New System.Drawing.Point(389, 6)
    Me.lblAdjustTimeNote.Name = "lblAdjustTimeNote"
    Me.lblAdjustTimeNote.Size = New System.Drawing.Size(147, 13)
    Me.lblAdjustTimeNote.TabIndex = 1045
    Me.lblAdjustTimeNote.Text = "(+ is West and - is East of AZ)"
    Me.lblAdjustTimeNote.Visible = false
    '
    'txtAdjustTime
    '
    Me.txtAdjustTime.Location = New System.Drawing.Point(355, 3)
    Me.txtAdjustTime.Name = "txtAdjustTime"
    Me.txtAdjustTime.Size = New System.Drawing.Size(28, 20)
    Me.txtAdjustTime.TabIndex = 1044
    Me.txtAdjustTime.Text = "0"
    Me.txtAdjustTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    Me.txtAdjustTime.Visible = false
    '
    'lblAdjustTime
    '
    Me.lblAdjustTime.AutoSize = true
    Me.lblAdjustTime.Location = New System.Drawing.Point(241, 6)
    Me.lblAdjustTime.Name = "lblAdjustTime"
    Me.lblAdjustTime.Size = New System.Drawing.Size(62, 13)
    Me.lblAdjustTime.TabIndex = 1043
    Me.lblAdjustTime.Text = "Adjust Time"
    Me.lblAdjustTime.Visible = false
    '
    'cbCutoffDate
    '
    Me.cbCutoffDate.AutoSize = true
    Me.cbCutoffDate.Location = New System.Drawing.Point(12, 138)
    Me.cbCutoffDate.Name = "cbCutoffDate"
    Me.cbCutoffDate.Size = New System.Drawing.Size(102, 17)
    Me.cbCutoffDate.TabIndex = 1042
    Me.cbCutoffDate.Text = "Use Cutoff Date"
    Me.cbCutoffDate.UseVisualStyleBackColor = true
    '
    'lblCutoffDate
    '
    Me.lblCutoffDate.AutoSize = true
    Me.lblCutoffDate.Location = New System.Drawing.Point(241, 139)
    Me.lblCutoffDate.Name = "lblCutoffDate"
    Me.lblCutoffDate.Size = New System.Drawing.Size(61, 13)
    Me.lblCutoffDate.TabIndex = 1041
    Me.lblCutoffDate.Text = "Cutoff Date"
    Me.lblCutoffDate.Visible = false
    '
    'dtCutoffDate
    '
    Me.dtCutoffDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
    Me.dtCutoffDate.Location = New System.Drawing.Point(355, 136)
    Me.dtCutoffDate.Name = "dtCutoffDate"
    Me.dtCutoffDate.Size = New System.Drawing.Size(118, 20)
    Me.dtCutoffDate.TabIndex = 1040
    Me.dtCutoffDate.Visible = false
    '
    'pbStatus
    '
    Me.pbStatus.Location = New System.Drawing.Point(44, 325)
    Me.pbStatus.Name = "pbStatus"
    Me.pbStatus.Size = New System.Drawing.Size(429, 23)
    Me.pbStatus.TabIndex = 1039
    Me.pbStatus.Visible = false
    '
    'lnkViewLogs
    '
    Me.lnkViewLogs.Location = New System.Drawing.Point(44, 28)
    Me.lnkViewLogs.Name = "lnkViewLogs"
    Me.lnkViewLogs.Size = New System.Drawing.Size(166, 21)
    Me.lnkViewLogs.TabIndex = 1036
    Me.lnkViewLogs.TabStop = true
    Me.lnkViewLogs.Text = "View Logs and Summaries"
    Me.lnkViewLogs.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'btnDisconnectQBO
    '
    Me.btnDisconnectQBO.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
    Me.btnDisconnectQBO.Location = New System.Drawing.Point(355, 269)
    Me.btnDisconnectQBO.Name = "btnDisconnectQBO"
    Me.btnDisconnectQBO.Size = New System.Drawing.Size(118, 27)
    Me.btnDisconnectQBO.TabIndex = 1021
    Me.btnDisconnectQBO.TabStop = false
    Me.btnDisconnectQBO.Text = "Disconnect QBO"
    Me.btnDisconnectQBO.UseVisualStyleBackColor = true
    '
    'cbSingleDate
    '
    Me.cbSingleDate.AutoSize = true
    Me.cbSingleDate.Location = New System.Drawing.Point(358, 33)
    Me.cbSingleDate.Name = "cbSingleDate"
    Me.cbSingleDate.Size = New System.Drawing.Size(15, 14)
    Me.cbSingleDate.TabIndex = 1020
    Me.cbSingleDate.UseVisualStyleBackColor = true
    '
    'lblExcelStatus
    '
    Me.lblExcelStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
    Me.lblExcelStatus.AutoSize = true
    Me.lblExcelStatus.Location = New System.Drawing.Point(41, 226)
    Me.lblExcelStatus.Name = "lblExcelStatus"
    Me.lblExcelStatus.Size = New System.Drawing.Size(79, 13)
    Me.lblExcelStatus.TabIndex = 1013
    Me.lblExcelStatus.Text = "Not Connected"
    '
    'dtInvAdjustment
    '
    Me.dtInvAdjustment.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
    Me.dtInvAdjustment.Location = New System.Drawing.Point(355, 243)
    Me.dtInvAdjustment.Name = "dtInvAdjustment"
    Me.dtInvAdjustment.ShowCheckBox = true
    Me.dtInvAdjustment.Size = New System.Drawing.Size(118, 20)
    Me.dtInvAdjustment.TabIndex = 1012
    '
    'dtCashDrop
    '
    Me.dtCashDrop.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
    Me.dtCashDrop.Location = New System.Drawing.Point(355, 226)
    Me.dtCashDrop.Name = "dtCashDrop"
    Me.dtCashDrop.ShowCheckBox = true
    Me.dtCashDrop.Size = New System.Drawing.Size(118, 20)
    Me.dtCashDrop.TabIndex = 1011
    '
    'dtVendorCredits
    '
    Me.dtVendorCredits.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
    Me.dtVendorCredits.Location = New System.Drawing.Point(355, 200)
    Me.dtVendorCredits.Name = "dtVendorCredits"
    Me.dtVendorCredits.ShowCheckBox = true
    Me.dtVendorCredits.Size = New System.Drawing.Size(118, 20)
    Me.dtVendorCredits.TabIndex = 1010
    '
    'dtBills
    '
    Me.dtBills.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
    Me.dtBills.Location = New System.Drawing.Point(355, 96)
    Me.dtBills.Name = "dtBills"
    Me.dtBills.ShowCheckBox = true
    Me.dtBills.Size = New System.Drawing.Size(118, 20)
    Me.dtBills.TabIndex = 1009
    '
    'lblSingleDate
    '
    Me.lblSingleDate.AutoSize = true
    Me.lblSingleDate.Location = New System.Drawing.Point(376, 32)
    Me.lblSingleDate.Name = "lblSingleDate"
    Me.lblSingleDate.Size = New System.Drawing.Size(62, 13)
    Me.lblSingleDate.TabIndex = 1008
    Me.lblSingleDate.Text = "Single Date"
    '
    'dtReceipts
    '
    Me.dtReceipts.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
    Me.dtReceipts.Location = New System.Drawing.Point(355, 56)
    Me.dtReceipts.Name = "dtReceipts"
    Me.dtReceipts.ShowCheckBox = true
    Me.dtReceipts.Size = New System.Drawing.Size(118, 20)
    Me.dtReceipts.TabIndex = 1007
    '
    'btnProcessSelected
    '
    Me.btnProcessSelected.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    Me.btnProcessSelected.Location = New System.Drawing.Point(44, 187)
    Me.btnProcessSelected.Name = "btnProcessSelected"
    Me.btnProcessSelected.Size = New System.Drawing.Size(166, 27)
    Me.btnProcessSelected.TabIndex = 1006
    Me.btnProcessSelected.Text = "Process Selected"
    Me.btnProcessSelected.UseVisualStyleBackColor = true
    '
    'cbProcessSelected
    '
    Me.cbProcessSelected.AutoSize = true
    Me.cbProcessSelected.Location = New System.Drawing.Point(12, 194)
    Me.cbProcessSelected.Name = "cbProcessSelected"
    Me.cbProcessSelected.Size = New System.Drawing.Size(15, 14)
    Me.cbProcessSelected.TabIndex = 1005
    Me.cbProcessSelected.UseVisualStyleBackColor = true
    '
    'cbInvAdjustment
    '
    Me.cbInvAdjustment.AutoSize = true
    Me.cbInvAdjustment.Location = New System.Drawing.Point(276, 249)
    Me.cbInvAdjustment.Name = "cbInvAdjustment"
    Me.cbInvAdjustment.Size = New System.Drawing.Size(15, 14)
    Me.cbInvAdjustment.TabIndex = 1004
    Me.cbInvAdjustment.UseVisualStyleBackColor = true
    '
    'cbCashDrop
    '
    Me.cbCashDrop.AutoSize = true
    Me.cbCashDrop.Location = New System.Drawing.Point(276, 227)
    Me.cbCashDrop.Name = "cbCashDrop"
    Me.cbCashDrop.Size = New System.Drawing.Size(15, 14)
    Me.cbCashDrop.TabIndex = 1003
    Me.cbCashDrop.UseVisualStyleBackColor = true
    '
    'cbProcessVendorCredits
    '
    Me.cbProcessVendorCredits.AutoSize = true
    Me.cbProcessVendorCredits.Location = New System.Drawing.Point(276, 207)
    Me.cbProcessVendorCredits.Name = "cbProcessVendorCredits"
    Me.cbProcessVendorCredits.Size = New System.Drawing.Size(15, 14)
    Me.cbProcessVendorCredits.TabIndex = 1002
    Me.cbProcessVendorCredits.UseVisualStyleBackColor = true
    '
    'cbProcessBills
    '
    Me.cbProcessBills.AutoSize = true
    Me.cbProcessBills.Location = New System.Drawing.Point(12, 99)
    Me.cbProcessBills.Name = "cbProcessBills"
    Me.cbProcessBills.Size = New System.Drawing.Size(15, 14)
    Me.cbProcessBills.TabIndex = 1001
    Me.cbProcessBills.UseVisualStyleBackColor = true
    '
    'cbProcessReceipts
    '
    Me.cbProcessReceipts.AutoSize = true
    Me.cbProcessReceipts.Location = New System.Drawing.Point(12, 59)
    Me.cbProcessReceipts.Name = "cbProcessReceipts"
    Me.cbProcessReceipts.Size = New System.Drawing.Size(15, 14)
    Me.cbProcessReceipts.TabIndex = 1000
    Me.cbProcessReceipts.UseVisualStyleBackColor = true
    '
    'lblInvAdjustmentProcessed
    '
    Me.lblInvAdjustmentProcessed.AutoSize = true
    Me.lblInvAdjustmentProcessed.Location = New System.Drawing.Point(336, 248)
    Me.lblInvAdjustmentProcessed.Name = "lblInvAdjustmentProcessed"
    Me.lblInvAdjustmentProcessed.Size = New System.Drawing.Size(80, 13)
    Me.lblInvAdjustmentProcessed.TabIndex = 115
    Me.lblInvAdjustmentProcessed.Text = "Last Processed"
    '
    'btnInvAdjustment
    '
    Me.btnInvAdjustment.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    Me.btnInvAdjustment.Location = New System.Drawing.Point(297, 241)
    Me.btnInvAdjustment.Name = "btnInvAdjustment"
    Me.btnInvAdjustment.Size = New System.Drawing.Size(33, 27)
    Me.btnInvAdjustment.TabIndex = 60
    Me.btnInvAdjustment.Text = "Inventory Adjustments"
    Me.btnInvAdjustment.UseVisualStyleBackColor = true
    '
    'lblVendorCreditsProcessed
    '
    Me.lblVendorCreditsProcessed.AutoSize = true
    Me.lblVendorCreditsProcessed.Location = New System.Drawing.Point(336, 200)
    Me.lblVendorCreditsProcessed.Name = "lblVendorCreditsProcessed"
    Me.lblVendorCreditsProcessed.Size = New System.Drawing.Size(80, 13)
    Me.lblVendorCreditsProcessed.TabIndex = 113
    Me.lblVendorCreditsProcessed.Text = "Last Processed"
    '
    'btnProcessVendorCredits
    '
    Me.btnProcessVendorCredits.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    Me.btnProcessVendorCredits.Location = New System.Drawing.Point(297, 200)
    Me.btnProcessVendorCredits.Name = "btnProcessVendorCredits"
    Me.btnProcessVendorCredits.Size = New System.Drawing.Size(33, 27)
    Me.btnProcessVendorCredits.TabIndex = 40
    Me.btnProcessVendorCredits.Text = "Vendor Credits"
    Me.btnProcessVendorCredits.UseVisualStyleBackColor = true
    '
    'lblDropProcessed
    '
    Me.lblDropProcessed.AutoSize = true
    Me.lblDropProcessed.Location = New System.Drawing.Point(336, 226)
    Me.lblDropProcessed.Name = "lblDropProcessed"
    Me.lblDropProcessed.Size = New System.Drawing.Size(80, 13)
    Me.lblDropProcessed.TabIndex = 111
    Me.lblDropProcessed.Text = "Last Processed"
    '
    'lblBillsProcessed
    '
    Me.lblBillsProcessed.AutoSize = true
    Me.lblBillsProcessed.Location = New System.Drawing.Point(241, 99)
    Me.lblBillsProcessed.Name = "lblBillsProcessed"
    Me.lblBillsProcessed.Size = New System.Drawing.Size(80, 13)
    Me.lblBillsProcessed.TabIndex = 110
    Me.lblBillsProcessed.Text = "Last Processed"
    '
    'lblReceiptsProcessed
    '
    Me.lblReceiptsProcessed.AutoSize = true
    Me.lblReceiptsProcessed.Location = New System.Drawing.Point(241, 59)
    Me.lblReceiptsProcessed.Name = "lblReceiptsProcessed"
    Me.lblReceiptsProcessed.Size = New System.Drawing.Size(80, 13)
    Me.lblReceiptsProcessed.TabIndex = 109
    Me.lblReceiptsProcessed.Text = "Last Processed"
    '
    'lblLastProcessed
    '
    Me.lblLastProcessed.AutoSize = true
    Me.lblLastProcessed.Location = New System.Drawing.Point(241, 32)
    Me.lblLastProcessed.Name = "lblLastProcessed"
    Me.lblLastProcessed.Size = New System.Drawing.Size(80, 13)
    Me.lblLastProcessed.TabIndex = 108
    Me.lblLastProcessed.Text = "Last Processed"
    '
    'btnCashDrop
    '
    Me.btnCashDrop.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    Me.btnCashDrop.Location = New System.Drawing.Point(297, 220)
    Me.btnCashDrop.Name = "btnCashDrop"
    Me.btnCashDrop.Size = New System.Drawing.Size(33, 27)
    Me.btnCashDrop.TabIndex = 50
    Me.btnCashDrop.Text = "Cash Movements"
    Me.btnCashDrop.UseVisualStyleBackColor = true
    '
    'btnProcessBills
    '
    Me.btnProcessBills.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    Me.btnProcessBills.Location = New System.Drawing.Point(44, 93)
    Me.btnProcessBills.Name = "btnProcessBills"
    Me.btnProcessBills.Size = New System.Drawing.Size(166, 27)
    Me.btnProcessBills.TabIndex = 30
    Me.btnProcessBills.Text = "Bills"
    Me.btnProcessBills.UseVisualStyleBackColor = true
    '
    'lblQBFileStatus
    '
    Me.lblQBFileStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
    Me.lblQBFileStatus.AutoSize = true
    Me.lblQBFileStatus.Location = New System.Drawing.Point(41, 251)
    Me.lblQBFileStatus.Name = "lblQBFileStatus"
    Me.lblQBFileStatus.Size = New System.Drawing.Size(151, 13)
    Me.lblQBFileStatus.TabIndex = 105
    Me.lblQBFileStatus.Text = "Not connected to QuickBooks"
    '
    'btnProcessReceipts
    '
    Me.btnProcessReceipts.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    Me.btnProcessReceipts.Location = New System.Drawing.Point(44, 53)
    Me.btnProcessReceipts.Name = "btnProcessReceipts"
    Me.btnProcessReceipts.Size = New System.Drawing.Size(166, 27)
    Me.btnProcessReceipts.TabIndex = 20
    Me.btnProcessReceipts.Text = "Receipts"
    Me.btnProcessReceipts.UseVisualStyleBackColor = true
    '
    'cmbSelectLocation
    '
    Me.cmbSelectLocation.FormattingEnabled = true
    Me.cmbSelectLocation.Location = New System.Drawing.Point(44, 3)
    Me.cmbSelectLocation.Name = "cmbSelectLocation"
    Me.cmbSelectLocation.Size = New System.Drawing.Size(166, 21)
    Me.cmbSelectLocation.TabIndex = 10
    '
    'btnExit
    '
    Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
    Me.btnExit.Location = New System.Drawing.Point(44, 269)
    Me.btnExit.Name = "btnExit"
    Me.btnExit.Size = New System.Drawing.Size(166, 27)
    Me.btnExit.TabIndex = 999
    Me.btnExit.Text = "Exit"
    Me.btnExit.UseVisualStyleBackColor = true
    '
    'lblStatus
    '
    Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
    Me.lblStatus.AutoSize = true
    Me.lblStatus.Location = New System.Drawing.Point(41, 304)
    Me.lblStatus.Name = "lblStatus"
    Me.lblStatus.Size = New System.Drawing.Size(57, 13)
    Me.lblStatus.TabIndex = 96
    Me.lblStatus.Text = "Status text"
    '
    'Main
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Window
    Me.ClientSize = New System.Drawing.Size(598, 402)
    Me.Controls.Add(Me.panSelection)
    Me.Controls.Add(Me.AppMenuStrip)
    Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
    Me.MaximizeBox = false
    Me.Name = "Main"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Meadow to QuickBooks Integrator"
    Me.AppMenuStrip.ResumeLayout(false)
    Me.AppMenuStrip.PerformLayout
    Me.panSelection.ResumeLayout(false)
    Me.panSelection.PerformLayout
    Me.ResumeLayout(false)
    Me.PerformLayout

End Sub
    Friend WithEvents AppMenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents menuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFileSettingsTree As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFileDeleteTransactions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
