Partial Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("General")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("QB Files")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Entity")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Settings", New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3})
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AppSettingsTree))
        Me.scSettings = New System.Windows.Forms.SplitContainer()
        Me.tvSettings = New System.Windows.Forms.TreeView()
        Me.panEntity = New System.Windows.Forms.Panel()
        Me.btnTestAPIConnection = New System.Windows.Forms.Button()
        Me.txtAPIClientKey = New System.Windows.Forms.TextBox()
        Me.lblClientID = New System.Windows.Forms.Label()
        Me.cmbQBDepartment = New System.Windows.Forms.ComboBox()
        Me.lblQBDepartment = New System.Windows.Forms.Label()
        Me.dtBillCreditLastProcessed = New System.Windows.Forms.DateTimePicker()
        Me.lblBillCreditLastProcessed = New System.Windows.Forms.Label()
        Me.txtMeadowID = New System.Windows.Forms.TextBox()
        Me.lblMeadowID = New System.Windows.Forms.Label()
        Me.lblSummarySalesCOGS = New System.Windows.Forms.Label()
        Me.cbDetailSalesCOGS = New System.Windows.Forms.CheckBox()
        Me.lblExciseInCOGS = New System.Windows.Forms.Label()
        Me.cbExciseInCOGS = New System.Windows.Forms.CheckBox()
        Me.tcEntity = New System.Windows.Forms.TabControl()
        Me.tcEntitySalesReceipts = New System.Windows.Forms.TabPage()
        Me.gbSalesReceipts = New System.Windows.Forms.GroupBox()
        Me.lblMedicalGroupBy = New System.Windows.Forms.Label()
        Me.cmbGroupAdultMedicalBy = New System.Windows.Forms.ComboBox()
        Me.lblAdultMedical = New System.Windows.Forms.Label()
        Me.cbBreakoutAdultMedical = New System.Windows.Forms.CheckBox()
        Me.lblDebitRoundUpInterval = New System.Windows.Forms.Label()
        Me.txtDebitRoundUpInterval = New System.Windows.Forms.TextBox()
        Me.lblDebitRoundUp = New System.Windows.Forms.Label()
        Me.cbDebitRoundUp = New System.Windows.Forms.CheckBox()
        Me.lnkMapProducts = New System.Windows.Forms.LinkLabel()
        Me.cmbCOGSAccount = New System.Windows.Forms.ComboBox()
        Me.lblInvAdjustCOGSAccount = New System.Windows.Forms.Label()
        Me.cmbInvAssetAccount = New System.Windows.Forms.ComboBox()
        Me.lblInvAssetAccount = New System.Windows.Forms.Label()
        Me.cmbLoyaltyItem = New System.Windows.Forms.ComboBox()
        Me.lblLoyaltyItem = New System.Windows.Forms.Label()
        Me.cmbAdjustmentItem = New System.Windows.Forms.ComboBox()
        Me.lblAdjustmentItem = New System.Windows.Forms.Label()
        Me.cmbCreditItem = New System.Windows.Forms.ComboBox()
        Me.lblCreditItem = New System.Windows.Forms.Label()
        Me.cmbFeesItem = New System.Windows.Forms.ComboBox()
        Me.lblFeesItem = New System.Windows.Forms.Label()
        Me.lnkMapPayments = New System.Windows.Forms.LinkLabel()
        Me.lnkMapTaxes = New System.Windows.Forms.LinkLabel()
        Me.cmbReturnItem = New System.Windows.Forms.ComboBox()
        Me.lblReturnItem = New System.Windows.Forms.Label()
        Me.lblShowReturns = New System.Windows.Forms.Label()
        Me.cbShowReturn = New System.Windows.Forms.CheckBox()
        Me.cmbDiscountItem = New System.Windows.Forms.ComboBox()
        Me.lblDiscountItem = New System.Windows.Forms.Label()
        Me.cbShowDiscount = New System.Windows.Forms.CheckBox()
        Me.lblShowDiscount = New System.Windows.Forms.Label()
        Me.cmbTotalSalesOffestItem = New System.Windows.Forms.ComboBox()
        Me.lblTotalSalesOffsetItem = New System.Windows.Forms.Label()
        Me.cmbSubtotalItem = New System.Windows.Forms.ComboBox()
        Me.lblSubtotalItem = New System.Windows.Forms.Label()
        Me.cmbSalesRecCustomer = New System.Windows.Forms.ComboBox()
        Me.lblSalesRecCustomer = New System.Windows.Forms.Label()
        Me.dtReceiptLastProcessed = New System.Windows.Forms.DateTimePicker()
        Me.lblReceiptLastProcessed = New System.Windows.Forms.Label()
        Me.tcEntityBills = New System.Windows.Forms.TabPage()
        Me.gbBills = New System.Windows.Forms.GroupBox()
        Me.lblVendorXref = New System.Windows.Forms.Label()
        Me.dgvVendorXref = New System.Windows.Forms.DataGridView()
        Me.lblBillUseVendorMap = New System.Windows.Forms.Label()
        Me.cbBillUseVendorMap = New System.Windows.Forms.CheckBox()
        Me.lblBillMeadowIDRefNum = New System.Windows.Forms.Label()
        Me.cbBillMeadowIDRefNum = New System.Windows.Forms.CheckBox()
        Me.cmbBillShipHandleAccount = New System.Windows.Forms.ComboBox()
        Me.lblShipHandleAccount = New System.Windows.Forms.Label()
        Me.cmbBillExciseCOGSAccount = New System.Windows.Forms.ComboBox()
        Me.lblExciseCOGSAccount = New System.Windows.Forms.Label()
        Me.cmbBillAPAccount = New System.Windows.Forms.ComboBox()
        Me.lblBillAPAccount = New System.Windows.Forms.Label()
        Me.lblBillLastProcessed = New System.Windows.Forms.Label()
        Me.dtBillLastProcessed = New System.Windows.Forms.DateTimePicker()
        Me.tcEntityCashDrop = New System.Windows.Forms.TabPage()
        Me.gbCashDrop = New System.Windows.Forms.GroupBox()
        Me.cmbDropClearingAccount = New System.Windows.Forms.ComboBox()
        Me.lblDropClearingAccount = New System.Windows.Forms.Label()
        Me.lblDropXref = New System.Windows.Forms.Label()
        Me.dgvDropXref = New System.Windows.Forms.DataGridView()
        Me.lblDropLastProcessed = New System.Windows.Forms.Label()
        Me.dtDropLastProcessed = New System.Windows.Forms.DateTimePicker()
        Me.tcEntityInvAdjust = New System.Windows.Forms.TabPage()
        Me.cbInvAdjust = New System.Windows.Forms.GroupBox()
        Me.lblInvAdjustXref = New System.Windows.Forms.Label()
        Me.dgvInvAdjustXref = New System.Windows.Forms.DataGridView()
        Me.lblInvAdjustProcessed = New System.Windows.Forms.Label()
        Me.dtInvAdjustProcessed = New System.Windows.Forms.DateTimePicker()
        Me.cmbQBClass = New System.Windows.Forms.ComboBox()
        Me.lblQBClass = New System.Windows.Forms.Label()
        Me.lblEntityID = New System.Windows.Forms.Label()
        Me.btnEntityClear = New System.Windows.Forms.Button()
        Me.cmbEntityQBFile = New System.Windows.Forms.ComboBox()
        Me.txtEntityName = New System.Windows.Forms.TextBox()
        Me.lblEntityQBFile = New System.Windows.Forms.Label()
        Me.lblEntityName = New System.Windows.Forms.Label()
        Me.btnEntityDelete = New System.Windows.Forms.Button()
        Me.btnEntityAddUpdate = New System.Windows.Forms.Button()
        Me.lbEntity = New System.Windows.Forms.ListBox()
        Me.panSharedFolder = New System.Windows.Forms.Panel()
        Me.txtLogRetention = New System.Windows.Forms.TextBox()
        Me.lblLogRetention = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnBrowseSharedFolder = New System.Windows.Forms.Button()
        Me.txtSharedFolder = New System.Windows.Forms.TextBox()
        Me.lblSharedFolder = New System.Windows.Forms.Label()
        Me.PanQBFiles = New System.Windows.Forms.Panel()
        Me.TxtRefreshToken = New System.Windows.Forms.TextBox()
        Me.TxtAuthTicket = New System.Windows.Forms.TextBox()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnQBOnLine = New System.Windows.Forms.Button()
        Me.cbInactive = New System.Windows.Forms.CheckBox()
        Me.lblQBVersion = New System.Windows.Forms.Label()
        Me.txtQBVersion = New System.Windows.Forms.TextBox()
        Me.lblQBPathOrRealm = New System.Windows.Forms.Label()
        Me.txtQBPathOrRealm = New System.Windows.Forms.TextBox()
        Me.btnSaveQBFiles = New System.Windows.Forms.Button()
        Me.lblQBCompanyFile = New System.Windows.Forms.Label()
        Me.txtQBCompanyName = New System.Windows.Forms.TextBox()
        Me.lbQBFiles = New System.Windows.Forms.ListBox()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblQBFileStatus = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.scSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scSettings.Panel1.SuspendLayout()
        Me.scSettings.Panel2.SuspendLayout()
        Me.scSettings.SuspendLayout()
        Me.panEntity.SuspendLayout()
        Me.tcEntity.SuspendLayout()
        Me.tcEntitySalesReceipts.SuspendLayout()
        Me.gbSalesReceipts.SuspendLayout()
        Me.tcEntityBills.SuspendLayout()
        Me.gbBills.SuspendLayout()
        CType(Me.dgvVendorXref, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcEntityCashDrop.SuspendLayout()
        Me.gbCashDrop.SuspendLayout()
        CType(Me.dgvDropXref, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcEntityInvAdjust.SuspendLayout()
        Me.cbInvAdjust.SuspendLayout()
        CType(Me.dgvInvAdjustXref, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panSharedFolder.SuspendLayout()
        Me.PanQBFiles.SuspendLayout()
        Me.SuspendLayout()
        '
        'scSettings
        '
        Me.scSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.scSettings.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.scSettings.Location = New System.Drawing.Point(14, 5)
        Me.scSettings.Name = "scSettings"
        '
        'scSettings.Panel1
        '
        Me.scSettings.Panel1.Controls.Add(Me.tvSettings)
        '
        'scSettings.Panel2
        '
        Me.scSettings.Panel2.Controls.Add(Me.panEntity)
        Me.scSettings.Panel2.Controls.Add(Me.panSharedFolder)
        Me.scSettings.Panel2.Controls.Add(Me.PanQBFiles)
        Me.scSettings.Size = New System.Drawing.Size(975, 615)
        Me.scSettings.SplitterDistance = 171
        Me.scSettings.SplitterWidth = 5
        Me.scSettings.TabIndex = 0
        '
        'tvSettings
        '
        Me.tvSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tvSettings.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvSettings.Location = New System.Drawing.Point(3, 3)
        Me.tvSettings.Name = "tvSettings"
        TreeNode1.Name = "Child1SharedFolder"
        TreeNode1.Text = "General"
        TreeNode2.Name = "Child1Entity"
        TreeNode2.Text = "QB Files"
        TreeNode3.Name = "Child2Entity"
        TreeNode3.Text = "Entity"
        TreeNode4.Name = "Node0Settings"
        TreeNode4.Text = "Settings"
        Me.tvSettings.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode4})
        Me.tvSettings.Size = New System.Drawing.Size(163, 580)
        Me.tvSettings.TabIndex = 0
        '
        'panEntity
        '
        Me.panEntity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.panEntity.Controls.Add(Me.btnTestAPIConnection)
        Me.panEntity.Controls.Add(Me.txtAPIClientKey)
        Me.panEntity.Controls.Add(Me.lblClientID)
        Me.panEntity.Controls.Add(Me.cmbQBDepartment)
        Me.panEntity.Controls.Add(Me.lblQBDepartment)
        Me.panEntity.Controls.Add(Me.dtBillCreditLastProcessed)
        Me.panEntity.Controls.Add(Me.lblBillCreditLastProcessed)
        Me.panEntity.Controls.Add(Me.txtMeadowID)
        Me.panEntity.Controls.Add(Me.lblMeadowID)
        Me.panEntity.Controls.Add(Me.lblSummarySalesCOGS)
        Me.panEntity.Controls.Add(Me.cbDetailSalesCOGS)
        Me.panEntity.Controls.Add(Me.lblExciseInCOGS)
        Me.panEntity.Controls.Add(Me.cbExciseInCOGS)
        Me.panEntity.Controls.Add(Me.tcEntity)
        Me.panEntity.Controls.Add(Me.cmbQBClass)
        Me.panEntity.Controls.Add(Me.lblQBClass)
        Me.panEntity.Controls.Add(Me.lblEntityID)
        Me.panEntity.Controls.Add(Me.btnEntityClear)
        Me.panEntity.Controls.Add(Me.cmbEntityQBFile)
        Me.panEntity.Controls.Add(Me.txtEntityName)
        Me.panEntity.Controls.Add(Me.lblEntityQBFile)
        Me.panEntity.Controls.Add(Me.lblEntityName)
        Me.panEntity.Controls.Add(Me.btnEntityDelete)
        Me.panEntity.Controls.Add(Me.btnEntityAddUpdate)
        Me.panEntity.Controls.Add(Me.lbEntity)
        Me.panEntity.Location = New System.Drawing.Point(5, 5)
        Me.panEntity.Name = "panEntity"
        Me.panEntity.Size = New System.Drawing.Size(778, 605)
        Me.panEntity.TabIndex = 2
        '
        'btnTestAPIConnection
        '
        Me.btnTestAPIConnection.Location = New System.Drawing.Point(608, 156)
        Me.btnTestAPIConnection.Name = "btnTestAPIConnection"
        Me.btnTestAPIConnection.Size = New System.Drawing.Size(162, 23)
        Me.btnTestAPIConnection.TabIndex = 2146
        Me.btnTestAPIConnection.Text = "Test Connection"
        Me.btnTestAPIConnection.UseVisualStyleBackColor = True
        '
        'txtAPIClientKey
        '
        Me.txtAPIClientKey.Location = New System.Drawing.Point(297, 156)
        Me.txtAPIClientKey.Name = "txtAPIClientKey"
        Me.txtAPIClientKey.Size = New System.Drawing.Size(305, 23)
        Me.txtAPIClientKey.TabIndex = 57
        '
        'lblClientID
        '
        Me.lblClientID.AutoSize = True
        Me.lblClientID.Location = New System.Drawing.Point(177, 159)
        Me.lblClientID.Name = "lblClientID"
        Me.lblClientID.Size = New System.Drawing.Size(61, 15)
        Me.lblClientID.TabIndex = 2144
        Me.lblClientID.Text = "Client Key"
        '
        'cmbQBDepartment
        '
        Me.cmbQBDepartment.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbQBDepartment.FormattingEnabled = True
        Me.cmbQBDepartment.Location = New System.Drawing.Point(297, 96)
        Me.cmbQBDepartment.Name = "cmbQBDepartment"
        Me.cmbQBDepartment.Size = New System.Drawing.Size(165, 24)
        Me.cmbQBDepartment.TabIndex = 40
        '
        'lblQBDepartment
        '
        Me.lblQBDepartment.AutoSize = True
        Me.lblQBDepartment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblQBDepartment.Location = New System.Drawing.Point(177, 99)
        Me.lblQBDepartment.Name = "lblQBDepartment"
        Me.lblQBDepartment.Size = New System.Drawing.Size(90, 15)
        Me.lblQBDepartment.TabIndex = 2141
        Me.lblQBDepartment.Text = "QB Department"
        '
        'dtBillCreditLastProcessed
        '
        Me.dtBillCreditLastProcessed.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtBillCreditLastProcessed.Location = New System.Drawing.Point(3, 403)
        Me.dtBillCreditLastProcessed.MinDate = New Date(2018, 1, 1, 0, 0, 0, 0)
        Me.dtBillCreditLastProcessed.Name = "dtBillCreditLastProcessed"
        Me.dtBillCreditLastProcessed.Size = New System.Drawing.Size(165, 23)
        Me.dtBillCreditLastProcessed.TabIndex = 250
        '
        'lblBillCreditLastProcessed
        '
        Me.lblBillCreditLastProcessed.AutoSize = True
        Me.lblBillCreditLastProcessed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBillCreditLastProcessed.Location = New System.Drawing.Point(15, 385)
        Me.lblBillCreditLastProcessed.Name = "lblBillCreditLastProcessed"
        Me.lblBillCreditLastProcessed.Size = New System.Drawing.Size(99, 15)
        Me.lblBillCreditLastProcessed.TabIndex = 234
        Me.lblBillCreditLastProcessed.Text = "Credit Processed"
        '
        'txtMeadowID
        '
        Me.txtMeadowID.Location = New System.Drawing.Point(297, 126)
        Me.txtMeadowID.Name = "txtMeadowID"
        Me.txtMeadowID.Size = New System.Drawing.Size(165, 23)
        Me.txtMeadowID.TabIndex = 50
        '
        'lblMeadowID
        '
        Me.lblMeadowID.AutoSize = True
        Me.lblMeadowID.Location = New System.Drawing.Point(177, 129)
        Me.lblMeadowID.Name = "lblMeadowID"
        Me.lblMeadowID.Size = New System.Drawing.Size(77, 15)
        Me.lblMeadowID.TabIndex = 242
        Me.lblMeadowID.Text = "Meadow Org"
        '
        'lblSummarySalesCOGS
        '
        Me.lblSummarySalesCOGS.AutoSize = True
        Me.lblSummarySalesCOGS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSummarySalesCOGS.Location = New System.Drawing.Point(487, 99)
        Me.lblSummarySalesCOGS.Name = "lblSummarySalesCOGS"
        Me.lblSummarySalesCOGS.Size = New System.Drawing.Size(201, 15)
        Me.lblSummarySalesCOGS.TabIndex = 241
        Me.lblSummarySalesCOGS.Text = "Group Sales COGS by Product Type?"
        '
        'cbDetailSalesCOGS
        '
        Me.cbDetailSalesCOGS.AutoSize = True
        Me.cbDetailSalesCOGS.Location = New System.Drawing.Point(754, 100)
        Me.cbDetailSalesCOGS.Name = "cbDetailSalesCOGS"
        Me.cbDetailSalesCOGS.Size = New System.Drawing.Size(15, 14)
        Me.cbDetailSalesCOGS.TabIndex = 63
        Me.cbDetailSalesCOGS.UseVisualStyleBackColor = True
        '
        'lblExciseInCOGS
        '
        Me.lblExciseInCOGS.AutoSize = True
        Me.lblExciseInCOGS.Location = New System.Drawing.Point(487, 69)
        Me.lblExciseInCOGS.Name = "lblExciseInCOGS"
        Me.lblExciseInCOGS.Size = New System.Drawing.Size(159, 15)
        Me.lblExciseInCOGS.TabIndex = 237
        Me.lblExciseInCOGS.Text = "Include Excise Tax in COGS?"
        '
        'cbExciseInCOGS
        '
        Me.cbExciseInCOGS.AutoSize = True
        Me.cbExciseInCOGS.Location = New System.Drawing.Point(754, 70)
        Me.cbExciseInCOGS.Name = "cbExciseInCOGS"
        Me.cbExciseInCOGS.Size = New System.Drawing.Size(15, 14)
        Me.cbExciseInCOGS.TabIndex = 60
        Me.cbExciseInCOGS.UseVisualStyleBackColor = True
        '
        'tcEntity
        '
        Me.tcEntity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tcEntity.Controls.Add(Me.tcEntitySalesReceipts)
        Me.tcEntity.Controls.Add(Me.tcEntityBills)
        Me.tcEntity.Controls.Add(Me.tcEntityCashDrop)
        Me.tcEntity.Controls.Add(Me.tcEntityInvAdjust)
        Me.tcEntity.Location = New System.Drawing.Point(172, 222)
        Me.tcEntity.Name = "tcEntity"
        Me.tcEntity.SelectedIndex = 0
        Me.tcEntity.Size = New System.Drawing.Size(603, 380)
        Me.tcEntity.TabIndex = 230
        '
        'tcEntitySalesReceipts
        '
        Me.tcEntitySalesReceipts.Controls.Add(Me.gbSalesReceipts)
        Me.tcEntitySalesReceipts.Location = New System.Drawing.Point(4, 24)
        Me.tcEntitySalesReceipts.Name = "tcEntitySalesReceipts"
        Me.tcEntitySalesReceipts.Padding = New System.Windows.Forms.Padding(3)
        Me.tcEntitySalesReceipts.Size = New System.Drawing.Size(595, 352)
        Me.tcEntitySalesReceipts.TabIndex = 0
        Me.tcEntitySalesReceipts.Text = "Invoice/Payments"
        Me.tcEntitySalesReceipts.UseVisualStyleBackColor = True
        '
        'gbSalesReceipts
        '
        Me.gbSalesReceipts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbSalesReceipts.Controls.Add(Me.lblMedicalGroupBy)
        Me.gbSalesReceipts.Controls.Add(Me.cmbGroupAdultMedicalBy)
        Me.gbSalesReceipts.Controls.Add(Me.lblAdultMedical)
        Me.gbSalesReceipts.Controls.Add(Me.cbBreakoutAdultMedical)
        Me.gbSalesReceipts.Controls.Add(Me.lblDebitRoundUpInterval)
        Me.gbSalesReceipts.Controls.Add(Me.txtDebitRoundUpInterval)
        Me.gbSalesReceipts.Controls.Add(Me.lblDebitRoundUp)
        Me.gbSalesReceipts.Controls.Add(Me.cbDebitRoundUp)
        Me.gbSalesReceipts.Controls.Add(Me.lnkMapProducts)
        Me.gbSalesReceipts.Controls.Add(Me.cmbCOGSAccount)
        Me.gbSalesReceipts.Controls.Add(Me.lblInvAdjustCOGSAccount)
        Me.gbSalesReceipts.Controls.Add(Me.cmbInvAssetAccount)
        Me.gbSalesReceipts.Controls.Add(Me.lblInvAssetAccount)
        Me.gbSalesReceipts.Controls.Add(Me.cmbLoyaltyItem)
        Me.gbSalesReceipts.Controls.Add(Me.lblLoyaltyItem)
        Me.gbSalesReceipts.Controls.Add(Me.cmbAdjustmentItem)
        Me.gbSalesReceipts.Controls.Add(Me.lblAdjustmentItem)
        Me.gbSalesReceipts.Controls.Add(Me.cmbCreditItem)
        Me.gbSalesReceipts.Controls.Add(Me.lblCreditItem)
        Me.gbSalesReceipts.Controls.Add(Me.cmbFeesItem)
        Me.gbSalesReceipts.Controls.Add(Me.lblFeesItem)
        Me.gbSalesReceipts.Controls.Add(Me.lnkMapPayments)
        Me.gbSalesReceipts.Controls.Add(Me.lnkMapTaxes)
        Me.gbSalesReceipts.Controls.Add(Me.cmbReturnItem)
        Me.gbSalesReceipts.Controls.Add(Me.lblReturnItem)
        Me.gbSalesReceipts.Controls.Add(Me.lblShowReturns)
        Me.gbSalesReceipts.Controls.Add(Me.cbShowReturn)
        Me.gbSalesReceipts.Controls.Add(Me.cmbDiscountItem)
        Me.gbSalesReceipts.Controls.Add(Me.lblDiscountItem)
        Me.gbSalesReceipts.Controls.Add(Me.cbShowDiscount)
        Me.gbSalesReceipts.Controls.Add(Me.lblShowDiscount)
        Me.gbSalesReceipts.Controls.Add(Me.cmbTotalSalesOffestItem)
        Me.gbSalesReceipts.Controls.Add(Me.lblTotalSalesOffsetItem)
        Me.gbSalesReceipts.Controls.Add(Me.cmbSubtotalItem)
        Me.gbSalesReceipts.Controls.Add(Me.lblSubtotalItem)
        Me.gbSalesReceipts.Controls.Add(Me.cmbSalesRecCustomer)
        Me.gbSalesReceipts.Controls.Add(Me.lblSalesRecCustomer)
        Me.gbSalesReceipts.Controls.Add(Me.dtReceiptLastProcessed)
        Me.gbSalesReceipts.Controls.Add(Me.lblReceiptLastProcessed)
        Me.gbSalesReceipts.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gbSalesReceipts.Location = New System.Drawing.Point(6, 6)
        Me.gbSalesReceipts.Name = "gbSalesReceipts"
        Me.gbSalesReceipts.Size = New System.Drawing.Size(590, 340)
        Me.gbSalesReceipts.TabIndex = 225
        Me.gbSalesReceipts.TabStop = False
        Me.gbSalesReceipts.Text = "Sales Receipts"
        '
        'lblMedicalGroupBy
        '
        Me.lblMedicalGroupBy.AutoSize = True
        Me.lblMedicalGroupBy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMedicalGroupBy.Location = New System.Drawing.Point(5, 263)
        Me.lblMedicalGroupBy.Name = "lblMedicalGroupBy"
        Me.lblMedicalGroupBy.Size = New System.Drawing.Size(57, 15)
        Me.lblMedicalGroupBy.TabIndex = 2151
        Me.lblMedicalGroupBy.Text = "Group by"
        '
        'cmbGroupAdultMedicalBy
        '
        Me.cmbGroupAdultMedicalBy.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbGroupAdultMedicalBy.FormattingEnabled = True
        Me.cmbGroupAdultMedicalBy.Location = New System.Drawing.Point(125, 260)
        Me.cmbGroupAdultMedicalBy.Name = "cmbGroupAdultMedicalBy"
        Me.cmbGroupAdultMedicalBy.Size = New System.Drawing.Size(165, 24)
        Me.cmbGroupAdultMedicalBy.TabIndex = 2148
        '
        'lblAdultMedical
        '
        Me.lblAdultMedical.AutoSize = True
        Me.lblAdultMedical.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAdultMedical.Location = New System.Drawing.Point(5, 233)
        Me.lblAdultMedical.Name = "lblAdultMedical"
        Me.lblAdultMedical.Size = New System.Drawing.Size(118, 15)
        Me.lblAdultMedical.TabIndex = 2150
        Me.lblAdultMedical.Text = "Show Adult\Medical"
        '
        'cbBreakoutAdultMedical
        '
        Me.cbBreakoutAdultMedical.AutoSize = True
        Me.cbBreakoutAdultMedical.Location = New System.Drawing.Point(275, 234)
        Me.cbBreakoutAdultMedical.Name = "cbBreakoutAdultMedical"
        Me.cbBreakoutAdultMedical.Size = New System.Drawing.Size(15, 14)
        Me.cbBreakoutAdultMedical.TabIndex = 2149
        Me.cbBreakoutAdultMedical.UseVisualStyleBackColor = True
        '
        'lblDebitRoundUpInterval
        '
        Me.lblDebitRoundUpInterval.AutoSize = True
        Me.lblDebitRoundUpInterval.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDebitRoundUpInterval.Location = New System.Drawing.Point(472, 83)
        Me.lblDebitRoundUpInterval.Name = "lblDebitRoundUpInterval"
        Me.lblDebitRoundUpInterval.Size = New System.Drawing.Size(68, 15)
        Me.lblDebitRoundUpInterval.TabIndex = 2143
        Me.lblDebitRoundUpInterval.Text = "Interval ($)"
        Me.lblDebitRoundUpInterval.Visible = False
        '
        'txtDebitRoundUpInterval
        '
        Me.txtDebitRoundUpInterval.Location = New System.Drawing.Point(546, 79)
        Me.txtDebitRoundUpInterval.Name = "txtDebitRoundUpInterval"
        Me.txtDebitRoundUpInterval.Size = New System.Drawing.Size(41, 23)
        Me.txtDebitRoundUpInterval.TabIndex = 123
        Me.txtDebitRoundUpInterval.Visible = False
        '
        'lblDebitRoundUp
        '
        Me.lblDebitRoundUp.AutoSize = True
        Me.lblDebitRoundUp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDebitRoundUp.Location = New System.Drawing.Point(305, 83)
        Me.lblDebitRoundUp.Name = "lblDebitRoundUp"
        Me.lblDebitRoundUp.Size = New System.Drawing.Size(115, 15)
        Me.lblDebitRoundUp.TabIndex = 2141
        Me.lblDebitRoundUp.Text = "Use Debit Round Up"
        '
        'cbDebitRoundUp
        '
        Me.cbDebitRoundUp.AutoSize = True
        Me.cbDebitRoundUp.Location = New System.Drawing.Point(422, 84)
        Me.cbDebitRoundUp.Name = "cbDebitRoundUp"
        Me.cbDebitRoundUp.Size = New System.Drawing.Size(15, 14)
        Me.cbDebitRoundUp.TabIndex = 122
        Me.cbDebitRoundUp.UseVisualStyleBackColor = True
        '
        'lnkMapProducts
        '
        Me.lnkMapProducts.AutoSize = True
        Me.lnkMapProducts.Location = New System.Drawing.Point(305, 53)
        Me.lnkMapProducts.Name = "lnkMapProducts"
        Me.lnkMapProducts.Size = New System.Drawing.Size(56, 15)
        Me.lnkMapProducts.TabIndex = 2139
        Me.lnkMapProducts.TabStop = True
        Me.lnkMapProducts.Text = "Products"
        '
        'cmbCOGSAccount
        '
        Me.cmbCOGSAccount.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbCOGSAccount.FormattingEnabled = True
        Me.cmbCOGSAccount.Location = New System.Drawing.Point(422, 140)
        Me.cmbCOGSAccount.Name = "cmbCOGSAccount"
        Me.cmbCOGSAccount.Size = New System.Drawing.Size(165, 24)
        Me.cmbCOGSAccount.TabIndex = 170
        '
        'lblInvAdjustCOGSAccount
        '
        Me.lblInvAdjustCOGSAccount.AutoSize = True
        Me.lblInvAdjustCOGSAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInvAdjustCOGSAccount.Location = New System.Drawing.Point(305, 143)
        Me.lblInvAdjustCOGSAccount.Name = "lblInvAdjustCOGSAccount"
        Me.lblInvAdjustCOGSAccount.Size = New System.Drawing.Size(84, 15)
        Me.lblInvAdjustCOGSAccount.TabIndex = 421
        Me.lblInvAdjustCOGSAccount.Text = "COGS Account"
        '
        'cmbInvAssetAccount
        '
        Me.cmbInvAssetAccount.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbInvAssetAccount.FormattingEnabled = True
        Me.cmbInvAssetAccount.Location = New System.Drawing.Point(422, 110)
        Me.cmbInvAssetAccount.Name = "cmbInvAssetAccount"
        Me.cmbInvAssetAccount.Size = New System.Drawing.Size(165, 24)
        Me.cmbInvAssetAccount.TabIndex = 165
        '
        'lblInvAssetAccount
        '
        Me.lblInvAssetAccount.AutoSize = True
        Me.lblInvAssetAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInvAssetAccount.Location = New System.Drawing.Point(305, 113)
        Me.lblInvAssetAccount.Name = "lblInvAssetAccount"
        Me.lblInvAssetAccount.Size = New System.Drawing.Size(103, 15)
        Me.lblInvAssetAccount.TabIndex = 411
        Me.lblInvAssetAccount.Text = "Inv Asset Account"
        '
        'cmbLoyaltyItem
        '
        Me.cmbLoyaltyItem.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbLoyaltyItem.FormattingEnabled = True
        Me.cmbLoyaltyItem.Location = New System.Drawing.Point(125, 50)
        Me.cmbLoyaltyItem.Name = "cmbLoyaltyItem"
        Me.cmbLoyaltyItem.Size = New System.Drawing.Size(165, 24)
        Me.cmbLoyaltyItem.TabIndex = 130
        '
        'lblLoyaltyItem
        '
        Me.lblLoyaltyItem.AutoSize = True
        Me.lblLoyaltyItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLoyaltyItem.Location = New System.Drawing.Point(5, 53)
        Me.lblLoyaltyItem.Name = "lblLoyaltyItem"
        Me.lblLoyaltyItem.Size = New System.Drawing.Size(73, 15)
        Me.lblLoyaltyItem.TabIndex = 253
        Me.lblLoyaltyItem.Text = "Loyalty Item"
        '
        'cmbAdjustmentItem
        '
        Me.cmbAdjustmentItem.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbAdjustmentItem.FormattingEnabled = True
        Me.cmbAdjustmentItem.Location = New System.Drawing.Point(125, 140)
        Me.cmbAdjustmentItem.Name = "cmbAdjustmentItem"
        Me.cmbAdjustmentItem.Size = New System.Drawing.Size(165, 24)
        Me.cmbAdjustmentItem.TabIndex = 145
        '
        'lblAdjustmentItem
        '
        Me.lblAdjustmentItem.AutoSize = True
        Me.lblAdjustmentItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAdjustmentItem.Location = New System.Drawing.Point(5, 143)
        Me.lblAdjustmentItem.Name = "lblAdjustmentItem"
        Me.lblAdjustmentItem.Size = New System.Drawing.Size(96, 15)
        Me.lblAdjustmentItem.TabIndex = 251
        Me.lblAdjustmentItem.Text = "Adjustment Item"
        '
        'cmbCreditItem
        '
        Me.cmbCreditItem.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbCreditItem.FormattingEnabled = True
        Me.cmbCreditItem.Location = New System.Drawing.Point(125, 110)
        Me.cmbCreditItem.Name = "cmbCreditItem"
        Me.cmbCreditItem.Size = New System.Drawing.Size(165, 24)
        Me.cmbCreditItem.TabIndex = 140
        '
        'lblCreditItem
        '
        Me.lblCreditItem.AutoSize = True
        Me.lblCreditItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCreditItem.Location = New System.Drawing.Point(5, 113)
        Me.lblCreditItem.Name = "lblCreditItem"
        Me.lblCreditItem.Size = New System.Drawing.Size(67, 15)
        Me.lblCreditItem.TabIndex = 249
        Me.lblCreditItem.Text = "Credit Item"
        '
        'cmbFeesItem
        '
        Me.cmbFeesItem.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbFeesItem.FormattingEnabled = True
        Me.cmbFeesItem.Location = New System.Drawing.Point(125, 80)
        Me.cmbFeesItem.Name = "cmbFeesItem"
        Me.cmbFeesItem.Size = New System.Drawing.Size(165, 24)
        Me.cmbFeesItem.TabIndex = 135
        '
        'lblFeesItem
        '
        Me.lblFeesItem.AutoSize = True
        Me.lblFeesItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFeesItem.Location = New System.Drawing.Point(5, 83)
        Me.lblFeesItem.Name = "lblFeesItem"
        Me.lblFeesItem.Size = New System.Drawing.Size(58, 15)
        Me.lblFeesItem.TabIndex = 247
        Me.lblFeesItem.Text = "Fees Item"
        '
        'lnkMapPayments
        '
        Me.lnkMapPayments.AutoSize = True
        Me.lnkMapPayments.Location = New System.Drawing.Point(402, 53)
        Me.lnkMapPayments.Name = "lnkMapPayments"
        Me.lnkMapPayments.Size = New System.Drawing.Size(87, 15)
        Me.lnkMapPayments.TabIndex = 120
        Me.lnkMapPayments.TabStop = True
        Me.lnkMapPayments.Text = "Payment Items"
        '
        'lnkMapTaxes
        '
        Me.lnkMapTaxes.AutoSize = True
        Me.lnkMapTaxes.Location = New System.Drawing.Point(530, 53)
        Me.lnkMapTaxes.Name = "lnkMapTaxes"
        Me.lnkMapTaxes.Size = New System.Drawing.Size(58, 15)
        Me.lnkMapTaxes.TabIndex = 125
        Me.lnkMapTaxes.TabStop = True
        Me.lnkMapTaxes.Text = "Tax Items"
        '
        'cmbReturnItem
        '
        Me.cmbReturnItem.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbReturnItem.FormattingEnabled = True
        Me.cmbReturnItem.Location = New System.Drawing.Point(422, 260)
        Me.cmbReturnItem.Name = "cmbReturnItem"
        Me.cmbReturnItem.Size = New System.Drawing.Size(165, 24)
        Me.cmbReturnItem.TabIndex = 190
        Me.cmbReturnItem.Visible = False
        '
        'lblReturnItem
        '
        Me.lblReturnItem.AutoSize = True
        Me.lblReturnItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReturnItem.Location = New System.Drawing.Point(305, 263)
        Me.lblReturnItem.Name = "lblReturnItem"
        Me.lblReturnItem.Size = New System.Drawing.Size(76, 15)
        Me.lblReturnItem.TabIndex = 245
        Me.lblReturnItem.Text = "Returns Item"
        Me.lblReturnItem.Visible = False
        '
        'lblShowReturns
        '
        Me.lblShowReturns.AutoSize = True
        Me.lblShowReturns.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShowReturns.Location = New System.Drawing.Point(305, 233)
        Me.lblShowReturns.Name = "lblShowReturns"
        Me.lblShowReturns.Size = New System.Drawing.Size(138, 15)
        Me.lblShowReturns.TabIndex = 244
        Me.lblShowReturns.Text = "Show Separate Returns?"
        '
        'cbShowReturn
        '
        Me.cbShowReturn.AutoSize = True
        Me.cbShowReturn.Location = New System.Drawing.Point(571, 234)
        Me.cbShowReturn.Name = "cbShowReturn"
        Me.cbShowReturn.Size = New System.Drawing.Size(15, 14)
        Me.cbShowReturn.TabIndex = 185
        Me.cbShowReturn.UseVisualStyleBackColor = True
        '
        'cmbDiscountItem
        '
        Me.cmbDiscountItem.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDiscountItem.FormattingEnabled = True
        Me.cmbDiscountItem.Location = New System.Drawing.Point(422, 200)
        Me.cmbDiscountItem.Name = "cmbDiscountItem"
        Me.cmbDiscountItem.Size = New System.Drawing.Size(165, 24)
        Me.cmbDiscountItem.TabIndex = 180
        Me.cmbDiscountItem.Visible = False
        '
        'lblDiscountItem
        '
        Me.lblDiscountItem.AutoSize = True
        Me.lblDiscountItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDiscountItem.Location = New System.Drawing.Point(305, 203)
        Me.lblDiscountItem.Name = "lblDiscountItem"
        Me.lblDiscountItem.Size = New System.Drawing.Size(83, 15)
        Me.lblDiscountItem.TabIndex = 241
        Me.lblDiscountItem.Text = "Discount Item"
        '
        'cbShowDiscount
        '
        Me.cbShowDiscount.AutoSize = True
        Me.cbShowDiscount.Location = New System.Drawing.Point(571, 174)
        Me.cbShowDiscount.Name = "cbShowDiscount"
        Me.cbShowDiscount.Size = New System.Drawing.Size(15, 14)
        Me.cbShowDiscount.TabIndex = 175
        Me.cbShowDiscount.UseVisualStyleBackColor = True
        '
        'lblShowDiscount
        '
        Me.lblShowDiscount.AutoSize = True
        Me.lblShowDiscount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShowDiscount.Location = New System.Drawing.Point(305, 173)
        Me.lblShowDiscount.Name = "lblShowDiscount"
        Me.lblShowDiscount.Size = New System.Drawing.Size(151, 15)
        Me.lblShowDiscount.TabIndex = 239
        Me.lblShowDiscount.Text = "Show Separate Discounts?"
        '
        'cmbTotalSalesOffestItem
        '
        Me.cmbTotalSalesOffestItem.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbTotalSalesOffestItem.FormattingEnabled = True
        Me.cmbTotalSalesOffestItem.Location = New System.Drawing.Point(125, 200)
        Me.cmbTotalSalesOffestItem.Name = "cmbTotalSalesOffestItem"
        Me.cmbTotalSalesOffestItem.Size = New System.Drawing.Size(165, 24)
        Me.cmbTotalSalesOffestItem.TabIndex = 160
        '
        'lblTotalSalesOffsetItem
        '
        Me.lblTotalSalesOffsetItem.AutoSize = True
        Me.lblTotalSalesOffsetItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTotalSalesOffsetItem.Location = New System.Drawing.Point(5, 203)
        Me.lblTotalSalesOffsetItem.Name = "lblTotalSalesOffsetItem"
        Me.lblTotalSalesOffsetItem.Size = New System.Drawing.Size(118, 15)
        Me.lblTotalSalesOffsetItem.TabIndex = 178
        Me.lblTotalSalesOffsetItem.Text = "Tot Sales Offset Item"
        '
        'cmbSubtotalItem
        '
        Me.cmbSubtotalItem.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSubtotalItem.FormattingEnabled = True
        Me.cmbSubtotalItem.Location = New System.Drawing.Point(125, 170)
        Me.cmbSubtotalItem.Name = "cmbSubtotalItem"
        Me.cmbSubtotalItem.Size = New System.Drawing.Size(165, 24)
        Me.cmbSubtotalItem.TabIndex = 155
        Me.cmbSubtotalItem.Visible = False
        '
        'lblSubtotalItem
        '
        Me.lblSubtotalItem.AutoSize = True
        Me.lblSubtotalItem.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSubtotalItem.Location = New System.Drawing.Point(5, 173)
        Me.lblSubtotalItem.Name = "lblSubtotalItem"
        Me.lblSubtotalItem.Size = New System.Drawing.Size(80, 15)
        Me.lblSubtotalItem.TabIndex = 31
        Me.lblSubtotalItem.Text = "Subtotal Item"
        Me.lblSubtotalItem.Visible = False
        '
        'cmbSalesRecCustomer
        '
        Me.cmbSalesRecCustomer.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSalesRecCustomer.FormattingEnabled = True
        Me.cmbSalesRecCustomer.Location = New System.Drawing.Point(125, 20)
        Me.cmbSalesRecCustomer.Name = "cmbSalesRecCustomer"
        Me.cmbSalesRecCustomer.Size = New System.Drawing.Size(165, 24)
        Me.cmbSalesRecCustomer.TabIndex = 110
        '
        'lblSalesRecCustomer
        '
        Me.lblSalesRecCustomer.AutoSize = True
        Me.lblSalesRecCustomer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSalesRecCustomer.Location = New System.Drawing.Point(5, 23)
        Me.lblSalesRecCustomer.Name = "lblSalesRecCustomer"
        Me.lblSalesRecCustomer.Size = New System.Drawing.Size(102, 15)
        Me.lblSalesRecCustomer.TabIndex = 15
        Me.lblSalesRecCustomer.Text = "Invoice Customer"
        '
        'dtReceiptLastProcessed
        '
        Me.dtReceiptLastProcessed.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtReceiptLastProcessed.Location = New System.Drawing.Point(422, 20)
        Me.dtReceiptLastProcessed.MinDate = New Date(2018, 1, 1, 0, 0, 0, 0)
        Me.dtReceiptLastProcessed.Name = "dtReceiptLastProcessed"
        Me.dtReceiptLastProcessed.Size = New System.Drawing.Size(165, 23)
        Me.dtReceiptLastProcessed.TabIndex = 115
        '
        'lblReceiptLastProcessed
        '
        Me.lblReceiptLastProcessed.AutoSize = True
        Me.lblReceiptLastProcessed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReceiptLastProcessed.Location = New System.Drawing.Point(305, 23)
        Me.lblReceiptLastProcessed.Name = "lblReceiptLastProcessed"
        Me.lblReceiptLastProcessed.Size = New System.Drawing.Size(106, 15)
        Me.lblReceiptLastProcessed.TabIndex = 7
        Me.lblReceiptLastProcessed.Text = "Invoice Processed"
        '
        'tcEntityBills
        '
        Me.tcEntityBills.Controls.Add(Me.gbBills)
        Me.tcEntityBills.Location = New System.Drawing.Point(4, 22)
        Me.tcEntityBills.Name = "tcEntityBills"
        Me.tcEntityBills.Padding = New System.Windows.Forms.Padding(3)
        Me.tcEntityBills.Size = New System.Drawing.Size(595, 354)
        Me.tcEntityBills.TabIndex = 1
        Me.tcEntityBills.Text = "Bills"
        Me.tcEntityBills.UseVisualStyleBackColor = True
        '
        'gbBills
        '
        Me.gbBills.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbBills.Controls.Add(Me.lblVendorXref)
        Me.gbBills.Controls.Add(Me.dgvVendorXref)
        Me.gbBills.Controls.Add(Me.lblBillUseVendorMap)
        Me.gbBills.Controls.Add(Me.cbBillUseVendorMap)
        Me.gbBills.Controls.Add(Me.lblBillMeadowIDRefNum)
        Me.gbBills.Controls.Add(Me.cbBillMeadowIDRefNum)
        Me.gbBills.Controls.Add(Me.cmbBillShipHandleAccount)
        Me.gbBills.Controls.Add(Me.lblShipHandleAccount)
        Me.gbBills.Controls.Add(Me.cmbBillExciseCOGSAccount)
        Me.gbBills.Controls.Add(Me.lblExciseCOGSAccount)
        Me.gbBills.Controls.Add(Me.cmbBillAPAccount)
        Me.gbBills.Controls.Add(Me.lblBillAPAccount)
        Me.gbBills.Controls.Add(Me.lblBillLastProcessed)
        Me.gbBills.Controls.Add(Me.dtBillLastProcessed)
        Me.gbBills.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gbBills.Location = New System.Drawing.Point(6, 6)
        Me.gbBills.Name = "gbBills"
        Me.gbBills.Size = New System.Drawing.Size(590, 338)
        Me.gbBills.TabIndex = 226
        Me.gbBills.TabStop = False
        Me.gbBills.Text = "Bills and Bill Credits"
        '
        'lblVendorXref
        '
        Me.lblVendorXref.AutoSize = True
        Me.lblVendorXref.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVendorXref.Location = New System.Drawing.Point(5, 106)
        Me.lblVendorXref.Name = "lblVendorXref"
        Me.lblVendorXref.Size = New System.Drawing.Size(218, 15)
        Me.lblVendorXref.TabIndex = 435
        Me.lblVendorXref.Text = "Meadow Vendor to QuickBooks Vendor"
        '
        'dgvVendorXref
        '
        Me.dgvVendorXref.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgvVendorXref.BackgroundColor = System.Drawing.SystemColors.ControlLight
        Me.dgvVendorXref.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvVendorXref.GridColor = System.Drawing.SystemColors.ActiveCaption
        Me.dgvVendorXref.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.dgvVendorXref.Location = New System.Drawing.Point(8, 124)
        Me.dgvVendorXref.MultiSelect = False
        Me.dgvVendorXref.Name = "dgvVendorXref"
        Me.dgvVendorXref.Size = New System.Drawing.Size(577, 206)
        Me.dgvVendorXref.TabIndex = 436
        '
        'lblBillUseVendorMap
        '
        Me.lblBillUseVendorMap.AutoSize = True
        Me.lblBillUseVendorMap.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBillUseVendorMap.Location = New System.Drawing.Point(6, 82)
        Me.lblBillUseVendorMap.Name = "lblBillUseVendorMap"
        Me.lblBillUseVendorMap.Size = New System.Drawing.Size(125, 15)
        Me.lblBillUseVendorMap.TabIndex = 434
        Me.lblBillUseVendorMap.Text = "Use Vendor mapping?"
        '
        'cbBillUseVendorMap
        '
        Me.cbBillUseVendorMap.AutoSize = True
        Me.cbBillUseVendorMap.Location = New System.Drawing.Point(275, 82)
        Me.cbBillUseVendorMap.Name = "cbBillUseVendorMap"
        Me.cbBillUseVendorMap.Size = New System.Drawing.Size(15, 14)
        Me.cbBillUseVendorMap.TabIndex = 235
        Me.cbBillUseVendorMap.UseVisualStyleBackColor = True
        '
        'lblBillMeadowIDRefNum
        '
        Me.lblBillMeadowIDRefNum.AutoSize = True
        Me.lblBillMeadowIDRefNum.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBillMeadowIDRefNum.Location = New System.Drawing.Point(305, 83)
        Me.lblBillMeadowIDRefNum.Name = "lblBillMeadowIDRefNum"
        Me.lblBillMeadowIDRefNum.Size = New System.Drawing.Size(199, 15)
        Me.lblBillMeadowIDRefNum.TabIndex = 430
        Me.lblBillMeadowIDRefNum.Text = "Use Meadow PO ID as Ref Number?"
        '
        'cbBillMeadowIDRefNum
        '
        Me.cbBillMeadowIDRefNum.AutoSize = True
        Me.cbBillMeadowIDRefNum.Location = New System.Drawing.Point(572, 83)
        Me.cbBillMeadowIDRefNum.Name = "cbBillMeadowIDRefNum"
        Me.cbBillMeadowIDRefNum.Size = New System.Drawing.Size(15, 14)
        Me.cbBillMeadowIDRefNum.TabIndex = 245
        Me.cbBillMeadowIDRefNum.UseVisualStyleBackColor = True
        '
        'cmbBillShipHandleAccount
        '
        Me.cmbBillShipHandleAccount.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbBillShipHandleAccount.FormattingEnabled = True
        Me.cmbBillShipHandleAccount.Location = New System.Drawing.Point(426, 50)
        Me.cmbBillShipHandleAccount.Name = "cmbBillShipHandleAccount"
        Me.cmbBillShipHandleAccount.Size = New System.Drawing.Size(160, 24)
        Me.cmbBillShipHandleAccount.TabIndex = 225
        '
        'lblShipHandleAccount
        '
        Me.lblShipHandleAccount.AutoSize = True
        Me.lblShipHandleAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShipHandleAccount.Location = New System.Drawing.Point(305, 53)
        Me.lblShipHandleAccount.Name = "lblShipHandleAccount"
        Me.lblShipHandleAccount.Size = New System.Drawing.Size(122, 15)
        Me.lblShipHandleAccount.TabIndex = 427
        Me.lblShipHandleAccount.Text = "Ship/Handle Account"
        '
        'cmbBillExciseCOGSAccount
        '
        Me.cmbBillExciseCOGSAccount.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbBillExciseCOGSAccount.FormattingEnabled = True
        Me.cmbBillExciseCOGSAccount.Location = New System.Drawing.Point(125, 50)
        Me.cmbBillExciseCOGSAccount.Name = "cmbBillExciseCOGSAccount"
        Me.cmbBillExciseCOGSAccount.Size = New System.Drawing.Size(165, 24)
        Me.cmbBillExciseCOGSAccount.TabIndex = 220
        '
        'lblExciseCOGSAccount
        '
        Me.lblExciseCOGSAccount.AutoSize = True
        Me.lblExciseCOGSAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExciseCOGSAccount.Location = New System.Drawing.Point(5, 53)
        Me.lblExciseCOGSAccount.Name = "lblExciseCOGSAccount"
        Me.lblExciseCOGSAccount.Size = New System.Drawing.Size(121, 15)
        Me.lblExciseCOGSAccount.TabIndex = 229
        Me.lblExciseCOGSAccount.Text = "Excise COGS Account"
        '
        'cmbBillAPAccount
        '
        Me.cmbBillAPAccount.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbBillAPAccount.FormattingEnabled = True
        Me.cmbBillAPAccount.Location = New System.Drawing.Point(125, 20)
        Me.cmbBillAPAccount.Name = "cmbBillAPAccount"
        Me.cmbBillAPAccount.Size = New System.Drawing.Size(165, 24)
        Me.cmbBillAPAccount.TabIndex = 210
        '
        'lblBillAPAccount
        '
        Me.lblBillAPAccount.AutoSize = True
        Me.lblBillAPAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBillAPAccount.Location = New System.Drawing.Point(5, 23)
        Me.lblBillAPAccount.Name = "lblBillAPAccount"
        Me.lblBillAPAccount.Size = New System.Drawing.Size(73, 15)
        Me.lblBillAPAccount.TabIndex = 225
        Me.lblBillAPAccount.Text = "A/P Account"
        '
        'lblBillLastProcessed
        '
        Me.lblBillLastProcessed.AutoSize = True
        Me.lblBillLastProcessed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBillLastProcessed.Location = New System.Drawing.Point(305, 23)
        Me.lblBillLastProcessed.Name = "lblBillLastProcessed"
        Me.lblBillLastProcessed.Size = New System.Drawing.Size(85, 15)
        Me.lblBillLastProcessed.TabIndex = 222
        Me.lblBillLastProcessed.Text = "Bill Processed"
        '
        'dtBillLastProcessed
        '
        Me.dtBillLastProcessed.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtBillLastProcessed.Location = New System.Drawing.Point(426, 20)
        Me.dtBillLastProcessed.MinDate = New Date(2018, 1, 1, 0, 0, 0, 0)
        Me.dtBillLastProcessed.Name = "dtBillLastProcessed"
        Me.dtBillLastProcessed.Size = New System.Drawing.Size(160, 23)
        Me.dtBillLastProcessed.TabIndex = 215
        '
        'tcEntityCashDrop
        '
        Me.tcEntityCashDrop.Controls.Add(Me.gbCashDrop)
        Me.tcEntityCashDrop.Location = New System.Drawing.Point(4, 22)
        Me.tcEntityCashDrop.Name = "tcEntityCashDrop"
        Me.tcEntityCashDrop.Size = New System.Drawing.Size(595, 354)
        Me.tcEntityCashDrop.TabIndex = 2
        Me.tcEntityCashDrop.Text = "Cash Drop"
        Me.tcEntityCashDrop.UseVisualStyleBackColor = True
        '
        'gbCashDrop
        '
        Me.gbCashDrop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbCashDrop.Controls.Add(Me.cmbDropClearingAccount)
        Me.gbCashDrop.Controls.Add(Me.lblDropClearingAccount)
        Me.gbCashDrop.Controls.Add(Me.lblDropXref)
        Me.gbCashDrop.Controls.Add(Me.dgvDropXref)
        Me.gbCashDrop.Controls.Add(Me.lblDropLastProcessed)
        Me.gbCashDrop.Controls.Add(Me.dtDropLastProcessed)
        Me.gbCashDrop.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gbCashDrop.Location = New System.Drawing.Point(6, 6)
        Me.gbCashDrop.Name = "gbCashDrop"
        Me.gbCashDrop.Size = New System.Drawing.Size(590, 340)
        Me.gbCashDrop.TabIndex = 227
        Me.gbCashDrop.TabStop = False
        Me.gbCashDrop.Text = "Cash Drop"
        '
        'cmbDropClearingAccount
        '
        Me.cmbDropClearingAccount.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDropClearingAccount.FormattingEnabled = True
        Me.cmbDropClearingAccount.Location = New System.Drawing.Point(125, 20)
        Me.cmbDropClearingAccount.Name = "cmbDropClearingAccount"
        Me.cmbDropClearingAccount.Size = New System.Drawing.Size(165, 24)
        Me.cmbDropClearingAccount.TabIndex = 331
        '
        'lblDropClearingAccount
        '
        Me.lblDropClearingAccount.AutoSize = True
        Me.lblDropClearingAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDropClearingAccount.Location = New System.Drawing.Point(5, 23)
        Me.lblDropClearingAccount.Name = "lblDropClearingAccount"
        Me.lblDropClearingAccount.Size = New System.Drawing.Size(100, 15)
        Me.lblDropClearingAccount.TabIndex = 235
        Me.lblDropClearingAccount.Text = "Clearing Account"
        '
        'lblDropXref
        '
        Me.lblDropXref.AutoSize = True
        Me.lblDropXref.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDropXref.Location = New System.Drawing.Point(5, 53)
        Me.lblDropXref.Name = "lblDropXref"
        Me.lblDropXref.Size = New System.Drawing.Size(299, 15)
        Me.lblDropXref.TabIndex = 234
        Me.lblDropXref.Text = "Meadow To/From Account to QuickBooks G/L Account"
        '
        'dgvDropXref
        '
        Me.dgvDropXref.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dgvDropXref.BackgroundColor = System.Drawing.SystemColors.ControlLight
        Me.dgvDropXref.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDropXref.GridColor = System.Drawing.SystemColors.ActiveCaption
        Me.dgvDropXref.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.dgvDropXref.Location = New System.Drawing.Point(8, 71)
        Me.dgvDropXref.MultiSelect = False
        Me.dgvDropXref.Name = "dgvDropXref"
        Me.dgvDropXref.Size = New System.Drawing.Size(575, 263)
        Me.dgvDropXref.TabIndex = 330
        '
        'lblDropLastProcessed
        '
        Me.lblDropLastProcessed.AutoSize = True
        Me.lblDropLastProcessed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDropLastProcessed.Location = New System.Drawing.Point(305, 23)
        Me.lblDropLastProcessed.Name = "lblDropLastProcessed"
        Me.lblDropLastProcessed.Size = New System.Drawing.Size(93, 15)
        Me.lblDropLastProcessed.TabIndex = 232
        Me.lblDropLastProcessed.Text = "Drop Processed"
        '
        'dtDropLastProcessed
        '
        Me.dtDropLastProcessed.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtDropLastProcessed.Location = New System.Drawing.Point(422, 20)
        Me.dtDropLastProcessed.MinDate = New Date(2018, 1, 1, 0, 0, 0, 0)
        Me.dtDropLastProcessed.Name = "dtDropLastProcessed"
        Me.dtDropLastProcessed.Size = New System.Drawing.Size(165, 23)
        Me.dtDropLastProcessed.TabIndex = 320
        '
        'tcEntityInvAdjust
        '
        Me.tcEntityInvAdjust.Controls.Add(Me.cbInvAdjust)
        Me.tcEntityInvAdjust.Location = New System.Drawing.Point(4, 22)
        Me.tcEntityInvAdjust.Name = "tcEntityInvAdjust"
        Me.tcEntityInvAdjust.Size = New System.Drawing.Size(595, 354)
        Me.tcEntityInvAdjust.TabIndex = 3
        Me.tcEntityInvAdjust.Text = "Inv Adjust"
        Me.tcEntityInvAdjust.UseVisualStyleBackColor = True
        '
        'cbInvAdjust
        '
        Me.cbInvAdjust.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cbInvAdjust.Controls.Add(Me.lblInvAdjustXref)
        Me.cbInvAdjust.Controls.Add(Me.dgvInvAdjustXref)
        Me.cbInvAdjust.Controls.Add(Me.lblInvAdjustProcessed)
        Me.cbInvAdjust.Controls.Add(Me.dtInvAdjustProcessed)
        Me.cbInvAdjust.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.cbInvAdjust.Location = New System.Drawing.Point(6, 6)
        Me.cbInvAdjust.Name = "cbInvAdjust"
        Me.cbInvAdjust.Size = New System.Drawing.Size(590, 338)
        Me.cbInvAdjust.TabIndex = 228
        Me.cbInvAdjust.TabStop = False
        Me.cbInvAdjust.Text = "Inventory Adjustments"
        '
        'lblInvAdjustXref
        '
        Me.lblInvAdjustXref.AutoSize = True
        Me.lblInvAdjustXref.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInvAdjustXref.Location = New System.Drawing.Point(5, 23)
        Me.lblInvAdjustXref.Name = "lblInvAdjustXref"
        Me.lblInvAdjustXref.Size = New System.Drawing.Size(297, 15)
        Me.lblInvAdjustXref.TabIndex = 234
        Me.lblInvAdjustXref.Text = "Meadow Adjust Reason to QuickBooks COGS Account"
        '
        'dgvInvAdjustXref
        '
        Me.dgvInvAdjustXref.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dgvInvAdjustXref.BackgroundColor = System.Drawing.SystemColors.ControlLight
        Me.dgvInvAdjustXref.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvInvAdjustXref.GridColor = System.Drawing.SystemColors.ActiveCaption
        Me.dgvInvAdjustXref.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.dgvInvAdjustXref.Location = New System.Drawing.Point(8, 49)
        Me.dgvInvAdjustXref.MultiSelect = False
        Me.dgvInvAdjustXref.Name = "dgvInvAdjustXref"
        Me.dgvInvAdjustXref.Size = New System.Drawing.Size(579, 283)
        Me.dgvInvAdjustXref.TabIndex = 440
        '
        'lblInvAdjustProcessed
        '
        Me.lblInvAdjustProcessed.AutoSize = True
        Me.lblInvAdjustProcessed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInvAdjustProcessed.Location = New System.Drawing.Point(305, 23)
        Me.lblInvAdjustProcessed.Name = "lblInvAdjustProcessed"
        Me.lblInvAdjustProcessed.Size = New System.Drawing.Size(83, 15)
        Me.lblInvAdjustProcessed.TabIndex = 232
        Me.lblInvAdjustProcessed.Text = "Inv Processed"
        '
        'dtInvAdjustProcessed
        '
        Me.dtInvAdjustProcessed.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtInvAdjustProcessed.Location = New System.Drawing.Point(422, 20)
        Me.dtInvAdjustProcessed.MinDate = New Date(2018, 1, 1, 0, 0, 0, 0)
        Me.dtInvAdjustProcessed.Name = "dtInvAdjustProcessed"
        Me.dtInvAdjustProcessed.Size = New System.Drawing.Size(165, 23)
        Me.dtInvAdjustProcessed.TabIndex = 430
        '
        'cmbQBClass
        '
        Me.cmbQBClass.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbQBClass.FormattingEnabled = True
        Me.cmbQBClass.Location = New System.Drawing.Point(297, 66)
        Me.cmbQBClass.Name = "cmbQBClass"
        Me.cmbQBClass.Size = New System.Drawing.Size(165, 24)
        Me.cmbQBClass.TabIndex = 30
        '
        'lblQBClass
        '
        Me.lblQBClass.AutoSize = True
        Me.lblQBClass.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblQBClass.Location = New System.Drawing.Point(177, 69)
        Me.lblQBClass.Name = "lblQBClass"
        Me.lblQBClass.Size = New System.Drawing.Size(105, 15)
        Me.lblQBClass.TabIndex = 228
        Me.lblQBClass.Text = "QuickBooks Class"
        '
        'lblEntityID
        '
        Me.lblEntityID.AutoSize = True
        Me.lblEntityID.Location = New System.Drawing.Point(294, 7)
        Me.lblEntityID.Name = "lblEntityID"
        Me.lblEntityID.Size = New System.Drawing.Size(43, 15)
        Me.lblEntityID.TabIndex = 14
        Me.lblEntityID.Text = "Label1"
        Me.lblEntityID.Visible = False
        '
        'btnEntityClear
        '
        Me.btnEntityClear.Location = New System.Drawing.Point(180, 3)
        Me.btnEntityClear.Name = "btnEntityClear"
        Me.btnEntityClear.Size = New System.Drawing.Size(64, 23)
        Me.btnEntityClear.TabIndex = 220
        Me.btnEntityClear.Text = "Clear"
        Me.btnEntityClear.UseVisualStyleBackColor = True
        '
        'cmbEntityQBFile
        '
        Me.cmbEntityQBFile.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbEntityQBFile.FormattingEnabled = True
        Me.cmbEntityQBFile.Location = New System.Drawing.Point(608, 36)
        Me.cmbEntityQBFile.Name = "cmbEntityQBFile"
        Me.cmbEntityQBFile.Size = New System.Drawing.Size(160, 24)
        Me.cmbEntityQBFile.TabIndex = 20
        '
        'txtEntityName
        '
        Me.txtEntityName.Location = New System.Drawing.Point(297, 36)
        Me.txtEntityName.Name = "txtEntityName"
        Me.txtEntityName.Size = New System.Drawing.Size(165, 23)
        Me.txtEntityName.TabIndex = 10
        '
        'lblEntityQBFile
        '
        Me.lblEntityQBFile.AutoSize = True
        Me.lblEntityQBFile.Location = New System.Drawing.Point(487, 39)
        Me.lblEntityQBFile.Name = "lblEntityQBFile"
        Me.lblEntityQBFile.Size = New System.Drawing.Size(95, 15)
        Me.lblEntityQBFile.TabIndex = 7
        Me.lblEntityQBFile.Text = "QuickBooks File"
        '
        'lblEntityName
        '
        Me.lblEntityName.AutoSize = True
        Me.lblEntityName.Location = New System.Drawing.Point(177, 39)
        Me.lblEntityName.Name = "lblEntityName"
        Me.lblEntityName.Size = New System.Drawing.Size(38, 15)
        Me.lblEntityName.TabIndex = 5
        Me.lblEntityName.Text = "Name"
        '
        'btnEntityDelete
        '
        Me.btnEntityDelete.Location = New System.Drawing.Point(100, 3)
        Me.btnEntityDelete.Name = "btnEntityDelete"
        Me.btnEntityDelete.Size = New System.Drawing.Size(64, 23)
        Me.btnEntityDelete.TabIndex = 210
        Me.btnEntityDelete.Text = "Remove"
        Me.btnEntityDelete.UseVisualStyleBackColor = True
        '
        'btnEntityAddUpdate
        '
        Me.btnEntityAddUpdate.Location = New System.Drawing.Point(12, 3)
        Me.btnEntityAddUpdate.Name = "btnEntityAddUpdate"
        Me.btnEntityAddUpdate.Size = New System.Drawing.Size(64, 23)
        Me.btnEntityAddUpdate.TabIndex = 200
        Me.btnEntityAddUpdate.Text = "Add"
        Me.btnEntityAddUpdate.UseVisualStyleBackColor = True
        '
        'lbEntity
        '
        Me.lbEntity.FormattingEnabled = True
        Me.lbEntity.ItemHeight = 15
        Me.lbEntity.Location = New System.Drawing.Point(12, 36)
        Me.lbEntity.Name = "lbEntity"
        Me.lbEntity.Size = New System.Drawing.Size(152, 244)
        Me.lbEntity.TabIndex = 0
        Me.lbEntity.TabStop = False
        '
        'panSharedFolder
        '
        Me.panSharedFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.panSharedFolder.Controls.Add(Me.txtLogRetention)
        Me.panSharedFolder.Controls.Add(Me.lblLogRetention)
        Me.panSharedFolder.Controls.Add(Me.btnSave)
        Me.panSharedFolder.Controls.Add(Me.btnBrowseSharedFolder)
        Me.panSharedFolder.Controls.Add(Me.txtSharedFolder)
        Me.panSharedFolder.Controls.Add(Me.lblSharedFolder)
        Me.panSharedFolder.Location = New System.Drawing.Point(5, 5)
        Me.panSharedFolder.Name = "panSharedFolder"
        Me.panSharedFolder.Size = New System.Drawing.Size(778, 620)
        Me.panSharedFolder.TabIndex = 6
        '
        'txtLogRetention
        '
        Me.txtLogRetention.Location = New System.Drawing.Point(180, 66)
        Me.txtLogRetention.Name = "txtLogRetention"
        Me.txtLogRetention.Size = New System.Drawing.Size(64, 23)
        Me.txtLogRetention.TabIndex = 123
        '
        'lblLogRetention
        '
        Me.lblLogRetention.AutoSize = True
        Me.lblLogRetention.Location = New System.Drawing.Point(12, 69)
        Me.lblLogRetention.Name = "lblLogRetention"
        Me.lblLogRetention.Size = New System.Drawing.Size(102, 15)
        Me.lblLogRetention.TabIndex = 122
        Me.lblLogRetention.Text = "Log File Retention"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(12, 3)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(64, 23)
        Me.btnSave.TabIndex = 102
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnBrowseSharedFolder
        '
        Me.btnBrowseSharedFolder.Location = New System.Drawing.Point(636, 35)
        Me.btnBrowseSharedFolder.Name = "btnBrowseSharedFolder"
        Me.btnBrowseSharedFolder.Size = New System.Drawing.Size(87, 23)
        Me.btnBrowseSharedFolder.TabIndex = 119
        Me.btnBrowseSharedFolder.Text = "Browse..."
        Me.btnBrowseSharedFolder.UseVisualStyleBackColor = True
        '
        'txtSharedFolder
        '
        Me.txtSharedFolder.Location = New System.Drawing.Point(180, 36)
        Me.txtSharedFolder.Name = "txtSharedFolder"
        Me.txtSharedFolder.Size = New System.Drawing.Size(450, 23)
        Me.txtSharedFolder.TabIndex = 118
        '
        'lblSharedFolder
        '
        Me.lblSharedFolder.AutoSize = True
        Me.lblSharedFolder.Location = New System.Drawing.Point(9, 39)
        Me.lblSharedFolder.Name = "lblSharedFolder"
        Me.lblSharedFolder.Size = New System.Drawing.Size(112, 15)
        Me.lblSharedFolder.TabIndex = 117
        Me.lblSharedFolder.Text = "Shared Data Folder"
        '
        'PanQBFiles
        '
        Me.PanQBFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.PanQBFiles.Controls.Add(Me.TxtRefreshToken)
        Me.PanQBFiles.Controls.Add(Me.TxtAuthTicket)
        Me.PanQBFiles.Controls.Add(Me.btnDelete)
        Me.PanQBFiles.Controls.Add(Me.btnQBOnLine)
        Me.PanQBFiles.Controls.Add(Me.cbInactive)
        Me.PanQBFiles.Controls.Add(Me.lblQBVersion)
        Me.PanQBFiles.Controls.Add(Me.txtQBVersion)
        Me.PanQBFiles.Controls.Add(Me.lblQBPathOrRealm)
        Me.PanQBFiles.Controls.Add(Me.txtQBPathOrRealm)
        Me.PanQBFiles.Controls.Add(Me.btnSaveQBFiles)
        Me.PanQBFiles.Controls.Add(Me.lblQBCompanyFile)
        Me.PanQBFiles.Controls.Add(Me.txtQBCompanyName)
        Me.PanQBFiles.Controls.Add(Me.lbQBFiles)
        Me.PanQBFiles.Location = New System.Drawing.Point(5, 5)
        Me.PanQBFiles.Name = "PanQBFiles"
        Me.PanQBFiles.Size = New System.Drawing.Size(778, 620)
        Me.PanQBFiles.TabIndex = 8
        '
        'TxtRefreshToken
        '
        Me.TxtRefreshToken.Location = New System.Drawing.Point(134, 543)
        Me.TxtRefreshToken.Name = "TxtRefreshToken"
        Me.TxtRefreshToken.Size = New System.Drawing.Size(100, 23)
        Me.TxtRefreshToken.TabIndex = 231
        Me.TxtRefreshToken.Visible = False
        '
        'TxtAuthTicket
        '
        Me.TxtAuthTicket.Location = New System.Drawing.Point(27, 543)
        Me.TxtAuthTicket.Name = "TxtAuthTicket"
        Me.TxtAuthTicket.Size = New System.Drawing.Size(100, 23)
        Me.TxtAuthTicket.TabIndex = 230
        Me.TxtAuthTicket.Visible = False
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(660, 22)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(116, 23)
        Me.btnDelete.TabIndex = 18
        Me.btnDelete.Text = "Remove"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnQBOnLine
        '
        Me.btnQBOnLine.Location = New System.Drawing.Point(307, 22)
        Me.btnQBOnLine.Name = "btnQBOnLine"
        Me.btnQBOnLine.Size = New System.Drawing.Size(116, 23)
        Me.btnQBOnLine.TabIndex = 15
        Me.btnQBOnLine.TabStop = False
        Me.btnQBOnLine.Text = "Connect to QBO"
        Me.btnQBOnLine.UseVisualStyleBackColor = True
        '
        'cbInactive
        '
        Me.cbInactive.AutoSize = True
        Me.cbInactive.Location = New System.Drawing.Point(410, 141)
        Me.cbInactive.Name = "cbInactive"
        Me.cbInactive.Size = New System.Drawing.Size(69, 19)
        Me.cbInactive.TabIndex = 16
        Me.cbInactive.Text = "Inactive"
        Me.cbInactive.UseVisualStyleBackColor = True
        Me.cbInactive.Visible = False
        '
        'lblQBVersion
        '
        Me.lblQBVersion.AutoSize = True
        Me.lblQBVersion.Location = New System.Drawing.Point(304, 115)
        Me.lblQBVersion.Name = "lblQBVersion"
        Me.lblQBVersion.Size = New System.Drawing.Size(48, 15)
        Me.lblQBVersion.TabIndex = 9
        Me.lblQBVersion.Text = "Version"
        '
        'txtQBVersion
        '
        Me.txtQBVersion.Location = New System.Drawing.Point(410, 112)
        Me.txtQBVersion.Name = "txtQBVersion"
        Me.txtQBVersion.ReadOnly = True
        Me.txtQBVersion.Size = New System.Drawing.Size(366, 23)
        Me.txtQBVersion.TabIndex = 8
        '
        'lblQBPathOrRealm
        '
        Me.lblQBPathOrRealm.AutoSize = True
        Me.lblQBPathOrRealm.Location = New System.Drawing.Point(304, 85)
        Me.lblQBPathOrRealm.Name = "lblQBPathOrRealm"
        Me.lblQBPathOrRealm.Size = New System.Drawing.Size(69, 15)
        Me.lblQBPathOrRealm.TabIndex = 7
        Me.lblQBPathOrRealm.Text = "QBO Realm"
        '
        'txtQBPathOrRealm
        '
        Me.txtQBPathOrRealm.Location = New System.Drawing.Point(410, 82)
        Me.txtQBPathOrRealm.Name = "txtQBPathOrRealm"
        Me.txtQBPathOrRealm.ReadOnly = True
        Me.txtQBPathOrRealm.Size = New System.Drawing.Size(366, 23)
        Me.txtQBPathOrRealm.TabIndex = 6
        '
        'btnSaveQBFiles
        '
        Me.btnSaveQBFiles.Location = New System.Drawing.Point(483, 22)
        Me.btnSaveQBFiles.Name = "btnSaveQBFiles"
        Me.btnSaveQBFiles.Size = New System.Drawing.Size(116, 23)
        Me.btnSaveQBFiles.TabIndex = 17
        Me.btnSaveQBFiles.Text = "Save"
        Me.btnSaveQBFiles.UseVisualStyleBackColor = True
        '
        'lblQBCompanyFile
        '
        Me.lblQBCompanyFile.AutoSize = True
        Me.lblQBCompanyFile.Location = New System.Drawing.Point(304, 55)
        Me.lblQBCompanyFile.Name = "lblQBCompanyFile"
        Me.lblQBCompanyFile.Size = New System.Drawing.Size(100, 15)
        Me.lblQBCompanyFile.TabIndex = 3
        Me.lblQBCompanyFile.Text = "QB Company File"
        '
        'txtQBCompanyName
        '
        Me.txtQBCompanyName.Location = New System.Drawing.Point(410, 52)
        Me.txtQBCompanyName.Name = "txtQBCompanyName"
        Me.txtQBCompanyName.ReadOnly = True
        Me.txtQBCompanyName.Size = New System.Drawing.Size(366, 23)
        Me.txtQBCompanyName.TabIndex = 2
        '
        'lbQBFiles
        '
        Me.lbQBFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lbQBFiles.FormattingEnabled = True
        Me.lbQBFiles.ItemHeight = 15
        Me.lbQBFiles.Location = New System.Drawing.Point(27, 22)
        Me.lbQBFiles.Name = "lbQBFiles"
        Me.lbQBFiles.Size = New System.Drawing.Size(262, 484)
        Me.lbQBFiles.TabIndex = 1
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.Location = New System.Drawing.Point(897, 676)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(87, 27)
        Me.btnExit.TabIndex = 103
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(15, 647)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(41, 15)
        Me.lblStatus.TabIndex = 6
        Me.lblStatus.Text = "Status"
        '
        'lblQBFileStatus
        '
        Me.lblQBFileStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblQBFileStatus.AutoSize = True
        Me.lblQBFileStatus.Location = New System.Drawing.Point(15, 623)
        Me.lblQBFileStatus.Name = "lblQBFileStatus"
        Me.lblQBFileStatus.Size = New System.Drawing.Size(86, 15)
        Me.lblQBFileStatus.TabIndex = 104
        Me.lblQBFileStatus.Text = "Not Connected"
        '
        'AppSettingsTree
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(999, 711)
        Me.Controls.Add(Me.lblQBFileStatus)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.scSettings)
        Me.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AppSettingsTree"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Meadow To QuickBooks Settings"
        Me.scSettings.Panel1.ResumeLayout(False)
        Me.scSettings.Panel2.ResumeLayout(False)
        CType(Me.scSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scSettings.ResumeLayout(False)
        Me.panEntity.ResumeLayout(False)
        Me.panEntity.PerformLayout()
        Me.tcEntity.ResumeLayout(False)
        Me.tcEntitySalesReceipts.ResumeLayout(False)
        Me.gbSalesReceipts.ResumeLayout(False)
        Me.gbSalesReceipts.PerformLayout()
        Me.tcEntityBills.ResumeLayout(False)
        Me.gbBills.ResumeLayout(False)
        Me.gbBills.PerformLayout()
        CType(Me.dgvVendorXref, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcEntityCashDrop.ResumeLayout(False)
        Me.gbCashDrop.ResumeLayout(False)
        Me.gbCashDrop.PerformLayout()
        CType(Me.dgvDropXref, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcEntityInvAdjust.ResumeLayout(False)
        Me.cbInvAdjust.ResumeLayout(False)
        Me.cbInvAdjust.PerformLayout()
        CType(Me.dgvInvAdjustXref, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panSharedFolder.ResumeLayout(False)
        Me.panSharedFolder.PerformLayout()
        Me.PanQBFiles.ResumeLayout(False)
        Me.PanQBFiles.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
