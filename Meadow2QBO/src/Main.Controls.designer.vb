Partial Class Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents HelpAboutMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents panSelection As System.Windows.Forms.Panel
    Friend WithEvents dtInvAdjustment As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtCashDrop As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtVendorCredits As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtBills As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblSingleDate As System.Windows.Forms.Label
    Friend WithEvents dtReceipts As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnProcessSelected As System.Windows.Forms.Button
    Friend WithEvents cbProcessSelected As System.Windows.Forms.CheckBox
    Friend WithEvents cbInvAdjustment As System.Windows.Forms.CheckBox
    Friend WithEvents cbCashDrop As System.Windows.Forms.CheckBox
    Friend WithEvents cbProcessVendorCredits As System.Windows.Forms.CheckBox
    Friend WithEvents cbProcessBills As System.Windows.Forms.CheckBox
    Friend WithEvents cbProcessReceipts As System.Windows.Forms.CheckBox
    Friend WithEvents lblInvAdjustmentProcessed As System.Windows.Forms.Label
    Friend WithEvents btnInvAdjustment As System.Windows.Forms.Button
    Friend WithEvents lblVendorCreditsProcessed As System.Windows.Forms.Label
    Friend WithEvents btnProcessVendorCredits As System.Windows.Forms.Button
    Friend WithEvents lblDropProcessed As System.Windows.Forms.Label
    Friend WithEvents lblBillsProcessed As System.Windows.Forms.Label
    Friend WithEvents lblReceiptsProcessed As System.Windows.Forms.Label
    Friend WithEvents lblLastProcessed As System.Windows.Forms.Label
    Friend WithEvents btnCashDrop As System.Windows.Forms.Button
    Friend WithEvents btnProcessBills As System.Windows.Forms.Button
    Friend WithEvents lblQBFileStatus As System.Windows.Forms.Label
    Friend WithEvents btnProcessReceipts As System.Windows.Forms.Button
    Friend WithEvents cmbSelectLocation As System.Windows.Forms.ComboBox
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblExcelStatus As System.Windows.Forms.Label
    Friend WithEvents HelpReleaseNoteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbSingleDate As System.Windows.Forms.CheckBox
    Friend WithEvents btnDisconnectQBO As Button
    Friend WithEvents HelpViewLogsMenuItem As ToolStripMenuItem
    Friend WithEvents lnkViewLogs As LinkLabel
    Friend WithEvents pbStatus As ProgressBar
    Friend WithEvents cbCutoffDate As CheckBox
    Friend WithEvents lblCutoffDate As Label
    Friend WithEvents dtCutoffDate As DateTimePicker
    Friend WithEvents txtAdjustTime As TextBox
    Friend WithEvents lblAdjustTime As Label
    Friend WithEvents lblAdjustTimeNote As Label
End Class
