' Handles the settings form's controls for QuickBooks account pickers, three Meadow-to-QuickBooks
' cross-reference grids, the list of saved QuickBooks company files, the mapping dialogs and the
' connection test. Most handlers first check the shared initializing flag, so code that fills
' controls can set them without writing back into currentEntity. Each cross-reference grid follows
' the same cycle. RowEnter pre-fills a new row, RowValidating rejects blank or duplicate Meadow
' values, and a validated handler rebuilds a sorted List(Of MeadowXref) from every committed row
' and stores it on currentEntity. Company-file edits go through qbFileInfoList, the lbQBFiles list
' box, and SaveSettings.
Imports Meadow2QBO.AppClassHelper
Imports QBOnlineHelper
Imports QBOnlineHelper.QBOnlineHelper

Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The combo-box and check-box handlers from here down copy the selected account ID or checked
    ''' state straight into currentEntity, so the setting changes as soon as the user picks it, with
    ''' no separate apply step.
    ''' </summary>
    Private Sub cmbBillExciseCOGSAccount_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbBillExciseCOGSAccount.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBBillExciseCOGSAccountID = cmbBillExciseCOGSAccount.SelectedValue
        End If
    End Sub
    Private Sub cmbBillShipHandleAccount_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbBillShipHandleAccount.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBBillShipHandleAccountID = cmbBillShipHandleAccount.SelectedValue
        End If
    End Sub
    Private Sub cbBillMeadowIDRefNum_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbBillMeadowIDRefNum.CheckedChanged
        If Not initializing Then
            currentEntity.BillMeadowIDRefNum = cbBillMeadowIDRefNum.Checked
        End If
    End Sub
    Private Sub cbBillUseVendorMap_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbBillUseVendorMap.CheckedChanged
        If Not initializing Then
            currentEntity.BillUseVendorMap = cbBillUseVendorMap.Checked
            ' The vendor grid and its label are shown only while vendor mapping is on. During
            ' initialization this handler skips the visibility change as well as the stored flag.
            lblVendorXref.Visible = cbBillUseVendorMap.Checked
            dgvVendorXref.Visible = cbBillUseVendorMap.Checked
        End If
    End Sub
    ''' <summary>
    ''' Row check for the vendor grid. Setting e.Cancel keeps the user on the row until it has a
    ''' Meadow vendor, a QuickBooks vendor, and a Meadow value not used by any other committed row.
    ''' </summary>
    Private Sub dgvVendorXref_RowValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvVendorXref.RowValidating
        If Not initializing Then
            ' The blank placeholder row at the bottom of the grid is not a real entry, so it is
            ' never validated.
            If dgvVendorXref.Rows(e.RowIndex).IsNewRow Then Return
            ' The Meadow side is compared trimmed and upper-cased, so " abc " and "ABC" count as
            ' the same vendor in the duplicate check below.
            Dim _newXref = dgvVendorXref.Rows(e.RowIndex).Cells(meadowVendorIdx).FormattedValue.ToString.Trim.ToUpper
            Dim _newVendor = ""
            ' The QuickBooks cell can still be Nothing if RowEnter never blanked it. That case is
            ' treated as empty, not dereferenced.
            If dgvVendorXref.Rows(e.RowIndex).Cells(qbVendorIdx).Value IsNot Nothing Then
                _newVendor = dgvVendorXref.Rows(e.RowIndex).Cells(qbVendorIdx).Value.ToString.Trim.ToUpper
            End If
            ' When both values are blank, only the Meadow message is shown, because that test
            ' comes first. Either way the row edit is cancelled.
            If String.IsNullOrEmpty(_newXref) Or String.IsNullOrEmpty(_newVendor) Then
                If String.IsNullOrEmpty(_newXref) Then
                    MessageBox.Show("The Meadow Vendor cannot be blank")
                Else
                    MessageBox.Show("Please select a QuickBooks Vendor")
                End If
                e.Cancel = True
                Return
            End If
            ' look for dups
            Dim _rowCount As Integer = 0
            ' _rowCount follows each row's index as the rows are enumerated, so the row being
            ' validated can be skipped. For example, if row 0 holds "ABC" and row 2 is edited to "
            ' abc ", the normalized "ABC" matches and the edit is cancelled. The loop does not
            ' stop at the first match, so each matching row produces its own message.
            For Each _row As DataGridViewRow In dgvVendorXref.Rows
                If Not _row.IsNewRow And Not e.RowIndex = _rowCount Then
                    If _row.Cells(meadowVendorIdx).FormattedValue.ToString.Trim.ToUpper = _newXref Then
                        MessageBox.Show("Meadow Vendor '" & _row.Cells(meadowVendorIdx).FormattedValue.ToString.Trim & "' is already in the cross reference table.")
                        e.Cancel = True
                    End If
                End If
                _rowCount += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' The vendor list is rebuilt only when focus leaves the whole grid, not after every row as in
    ''' the other two grids.
    ''' </summary>
    Private Sub dgvVendorXref_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles dgvVendorXref.Validated
        If Not initializing Then
            currentEntity.VendorXref = RefreshVendorXref()
        End If
    End Sub
    ''' <summary>
    ''' Builds the vendor cross-reference from every row except the placeholder. It keeps the
    ''' trimmed Meadow text as typed and the QuickBooks cell value as the list ID. It sorts
    ''' case-insensitively by Meadow value, so "beta", "Alpha" becomes "Alpha", "beta". A list with
    ''' zero or one entry is returned unsorted.
    ''' </summary>
    Private Function RefreshVendorXref() As List(Of MeadowXref)
        Dim _vendorXref As New List(Of MeadowXref)
        For Each _row As DataGridViewRow In dgvVendorXref.Rows
            If Not _row.IsNewRow Then
                Dim _xrefEntry As New MeadowXref
                _xrefEntry.MeadowValue = _row.Cells(meadowVendorIdx).Value.ToString.Trim
                _xrefEntry.QBListID = _row.Cells(qbVendorIdx).Value.ToString
                _vendorXref.Add(_xrefEntry)
            End If
        Next
        If _vendorXref.Count > 1 Then
            _vendorXref.Sort(Function(x, y) x.MeadowValue.ToUpper.CompareTo(y.MeadowValue.ToUpper))
        End If
        Return _vendorXref
    End Function
    ''' <summary>
    ''' Setting the QuickBooks cell of the new row to "" means later code reads an empty string, not
    ''' Nothing. RowValidating then shows "Please select" if no vendor is chosen.
    ''' </summary>
    Private Sub dgvVendorXref_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvVendorXref.RowEnter
        If Not initializing Then
            If dgvVendorXref.Rows(e.RowIndex).IsNewRow Then
                dgvVendorXref.Rows(e.RowIndex).Cells(qbVendorIdx).Value = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same validation rules as the vendor grid, applied to the cash-drop To/From value and its G/L
    ''' account column.
    ''' </summary>
    Private Sub dgvDropXref_RowValidating(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvDropXref.RowValidating
        If Not initializing Then
            If dgvDropXref.Rows(e.RowIndex).IsNewRow Then Return
            Dim _meadowToFrom = dgvDropXref.Rows(e.RowIndex).Cells(meadowCashDropToFromIdx).FormattedValue.ToString.Trim.ToUpper
            Dim _acct = ""
            If dgvDropXref.Rows(e.RowIndex).Cells(qbCashDropAcctIdx).Value IsNot Nothing Then
                _acct = dgvDropXref.Rows(e.RowIndex).Cells(qbCashDropAcctIdx).Value.ToString.Trim.ToUpper
            End If
            If String.IsNullOrEmpty(_meadowToFrom) Or String.IsNullOrEmpty(_acct) Then
                If String.IsNullOrEmpty(_meadowToFrom) Then
                    MessageBox.Show("The Meadow To/From value cannot be blank")
                Else
                    MessageBox.Show("Please select a QuickBooks G/L Account")
                End If
                e.Cancel = True
                Return
            End If
            ' look for dups
            Dim _rowCount As Integer = 0
            For Each _row As DataGridViewRow In dgvDropXref.Rows
                If Not _row.IsNewRow And Not e.RowIndex = _rowCount Then
                    If _row.Cells(meadowCashDropToFromIdx).FormattedValue.ToString.Trim.ToUpper = _meadowToFrom Then
                        MessageBox.Show("The Meadow To/From value '" & _row.Cells(meadowCashDropToFromIdx).FormattedValue.ToString.Trim & "' is already in the cross reference table.")
                        e.Cancel = True
                    End If
                End If
                _rowCount += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs after each committed row and replaces currentEntity.CashDropXref with a fresh list of
    ''' all rows, sorted case-insensitively by Meadow value. Because RowValidating already cancels
    ''' blank rows, the cells read here have values.
    ''' </summary>
    Private Sub dgvDropXref_RowValidated(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvDropXref.RowValidated
        If Not initializing Then
            Dim _DropXref As New List(Of MeadowXref)
            For Each _row As DataGridViewRow In dgvDropXref.Rows
                If Not _row.IsNewRow Then
                    Dim _xrefEntry As New MeadowXref
                    _xrefEntry.MeadowValue = _row.Cells(meadowCashDropToFromIdx).Value.ToString.Trim
                    _xrefEntry.QBListID = _row.Cells(qbCashDropAcctIdx).Value.ToString
                    _DropXref.Add(_xrefEntry)
                End If
            Next
            If _DropXref.Count > 1 Then
                _DropXref.Sort(Function(x, y) x.MeadowValue.ToUpper.CompareTo(y.MeadowValue.ToUpper))
            End If
            currentEntity.CashDropXref = _DropXref
        End If
    End Sub
    ''' <summary>
    ''' Pre-fills the account cell of the new row with "", the same way the vendor grid does.
    ''' </summary>
    Private Sub dgvDropXref_RowEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvDropXref.RowEnter
        If Not initializing Then
            If dgvDropXref.Rows(e.RowIndex).IsNewRow Then
                dgvDropXref.Rows(e.RowIndex).Cells(qbCashDropAcctIdx).Value = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' The clearing, inventory asset and COGS account pickers store the selected value's ID on
    ''' currentEntity under the inventory-adjust and cash-drop settings.
    ''' </summary>
    Private Sub cmbDropClearingAccount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDropClearingAccount.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBDropClearingAccountID = cmbDropClearingAccount.SelectedValue
        End If
    End Sub
    Private Sub cmbInvAssetAccount_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbInvAssetAccount.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBInvAdjustInvAssetAccountID = cmbInvAssetAccount.SelectedValue
        End If
    End Sub
    Private Sub cmbCOGSAccount_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCOGSAccount.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBInvAdjustCOGSAccountID = cmbCOGSAccount.SelectedValue
        End If
    End Sub

    ''' <summary>
    ''' Same validation rules as the other grids, keyed on the inventory adjust reason. A second row
    ''' with the same reason, ignoring case and surrounding spaces, is rejected.
    ''' </summary>
    Private Sub dgvInvAdjustXref_RowValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvInvAdjustXref.RowValidating
        If Not initializing Then
            If dgvInvAdjustXref.Rows(e.RowIndex).IsNewRow Then Return
            Dim _newAdjustReason = dgvInvAdjustXref.Rows(e.RowIndex).Cells(meadowInvAdjustReasonIdx).FormattedValue.ToString.Trim.ToUpper
            Dim _newinvAcct = ""
            If dgvInvAdjustXref.Rows(e.RowIndex).Cells(qbInvAdjustReasonAcctIdx).Value IsNot Nothing Then
                _newinvAcct = dgvInvAdjustXref.Rows(e.RowIndex).Cells(qbInvAdjustReasonAcctIdx).Value.ToString.Trim.ToUpper
            End If
            If String.IsNullOrEmpty(_newAdjustReason) Or String.IsNullOrEmpty(_newinvAcct) Then
                If String.IsNullOrEmpty(_newAdjustReason) Then
                    MessageBox.Show("The Meadow Inv Adjust Reason value cannot be blank")
                Else
                    MessageBox.Show("Please select a QuickBooks COGS Account")
                End If
                e.Cancel = True
                Return
            End If
            ' look for dups
            Dim _rowCount As Integer = 0
            For Each _row As DataGridViewRow In dgvInvAdjustXref.Rows
                If Not _row.IsNewRow And Not e.RowIndex = _rowCount Then
                    If _row.Cells(meadowInvAdjustReasonIdx).FormattedValue.ToString.Trim.ToUpper = _newAdjustReason Then
                        MessageBox.Show("The Meadow Inventory Adjust value '" & _row.Cells(meadowInvAdjustReasonIdx).FormattedValue.ToString.Trim & "' is already in the cross reference table.")
                        e.Cancel = True
                    End If
                End If
                _rowCount += 1
            Next
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds currentEntity.InvAdjustXref from all committed rows after each row validates. It
    ''' uses the same case-insensitive sort by reason.
    ''' </summary>
    Private Sub dgvInvAdjustXref_RowValidated(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvInvAdjustXref.RowValidated
        If Not initializing Then
            Dim _InvAdjustXref As New List(Of MeadowXref)
            For Each _row As DataGridViewRow In dgvInvAdjustXref.Rows
                If Not _row.IsNewRow Then
                    Dim _xrefEntry As New MeadowXref
                    _xrefEntry.MeadowValue = _row.Cells(meadowInvAdjustReasonIdx).Value.ToString.Trim
                    _xrefEntry.QBListID = _row.Cells(qbInvAdjustReasonAcctIdx).Value.ToString
                    _InvAdjustXref.Add(_xrefEntry)
                End If
            Next
            If _InvAdjustXref.Count > 1 Then
                _InvAdjustXref.Sort(Function(x, y) x.MeadowValue.ToUpper.CompareTo(y.MeadowValue.ToUpper))
            End If
            currentEntity.InvAdjustXref = _InvAdjustXref
        End If
    End Sub
    ''' <summary>
    ''' Blanks the account cell of a new row so validation and the list rebuild see an empty string.
    ''' </summary>
    Private Sub dgvInvAdjustXref_RowEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvInvAdjustXref.RowEnter
        If Not initializing Then
            If dgvInvAdjustXref.Rows(e.RowIndex).IsNewRow Then
                dgvInvAdjustXref.Rows(e.RowIndex).Cells(qbInvAdjustReasonAcctIdx).Value = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the company-file fields. The selected entry is removed and a new entry built from the
    ''' text boxes is appended, so an edited file moves to the end of qbFileInfoList. With a blank
    ''' company name the list is left unchanged, but SaveSettings still runs.
    ''' </summary>
    Private Sub btnSaveQBFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveQBFiles.Click
        changemode = True
        If txtQBCompanyName.Text = "" Then
        Else
            If Not lbQBFiles.SelectedIndex < 0 Then
                qbFileInfoList.RemoveAt(lbQBFiles.SelectedIndex)
            End If
            UpdateCurrentLBQBFile()
        End If
        SaveSettings()

        btnDelete.Enabled = False
    End Sub
    ''' <summary>
    ''' Builds a fresh QBFileInfo from the text boxes and appends it to qbFileInfoList. The entry
    ''' gets a new Guid whenever its Id is Nothing or empty. The Inactive check box is stored
    ''' inverted as Active.
    ''' </summary>
    Private Sub UpdateCurrentLBQBFile()
        currentQBFileInfo = New AppClassHelper.QBFileInfo
        If currentQBFileInfo.Id Is Nothing OrElse currentQBFileInfo.Id = Guid.Empty Then
            currentQBFileInfo.Id = Guid.NewGuid
        End If
        currentQBFileInfo.QBCompanyname = txtQBCompanyName.Text
        currentQBFileInfo.QBPathOrRealm = txtQBPathOrRealm.Text
        currentQBFileInfo.QBVersion = txtQBVersion.Text
        currentQBFileInfo.AuthTicket = TxtAuthTicket.Text
        currentQBFileInfo.RefreshToken = TxtRefreshToken.Text
        If cbInactive.Checked = True Then
            currentQBFileInfo.Active = False
        Else
            currentQBFileInfo.Active = True
        End If
        qbFileInfoList.Add(currentQBFileInfo)
    End Sub
    ''' <summary>
    ''' Removes the entry at the list box's selected index. This relies on qbFileInfoList being in
    ''' the same order as lbQBFiles. The handler then saves, rebuilds the list box and clears the
    ''' fields. Nothing happens when no item is selected.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If Not lbQBFiles.SelectedIndex < 0 Then
            qbFileInfoList.RemoveAt(lbQBFiles.SelectedIndex)
            changemode = False
            SaveSettings()
            ResetQBFilesListbox()
            ClearQBInfoFields()
            btnDelete.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Loads a newly selected company file into the edit fields. First it compares
    ''' initialQBFileInfo with currentQBFileInfo, ignoring ValidTransferAccounts. If they differ and
    ''' the user declines to discard the changes, the previous selection is put back.
    ''' </summary>
    Private Sub lbQBFiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbQBFiles.SelectedIndexChanged
        If Not initializing Then
            btnDelete.Enabled = True
            btnSaveQBFiles.Enabled = True
            Dim _ignorePropList As New List(Of String)
            _ignorePropList.Add("ValidTransferAccounts")
            If Not AppMethodHelper.CompareObjects(initialQBFileInfo, currentQBFileInfo, _ignorePropList) Then
                If MessageBox.Show("Cancel current changes?", "Pending Changes", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                    ' initializing is raised around the programmatic reselection, so this same
                    ' handler skips the re-entrant SelectedIndexChanged it triggers.
                    initializing = True
                    lbQBFiles.SelectedIndex = lbQBFileInfoLastIndex
                    initializing = False
                    Return
                End If
            End If
            If lbQBFiles.SelectedIndex >= 0 Then
                currentQBFileInfo = New AppClassHelper.QBFileInfo
                ' Settings are reloaded from the common data folder, so the fields show the stored
                ' copy of the file, not the in-memory list.
                AppMethodHelper.appSettings = New AppClassHelper.AppSettings(My.Settings.CommonDataFolder)
                ' The fields are refilled only when the selected item's text differs from the
                ' company name already in the text box. A stored entry with a blank company name
                ' leaves the fields untouched.
                If lbQBFiles.Text.ToUpper <> txtQBCompanyName.Text.Trim.ToUpper Then
                    Dim _qbFileInfo As QBFileInfo = AppMethodHelper.appSettings.GetQBFile(lbQBFiles.SelectedItem.Id)
                    If Not String.IsNullOrEmpty(_qbFileInfo.QBCompanyname) Then
                        ' Filling the fields under initializing keeps other change handlers from
                        ' treating these assignments as user edits.
                        initializing = True
                        If _qbFileInfo.Id Is Nothing Then
                            lbQBFiles.Text = ""
                        Else
                            lbQBFiles.Text = _qbFileInfo.Id.ToString
                        End If
                        txtQBCompanyName.Text = _qbFileInfo.QBCompanyname
                        txtQBPathOrRealm.Text = _qbFileInfo.QBPathOrRealm
                        txtQBVersion.Text = _qbFileInfo.QBVersion
                        TxtAuthTicket.Text = _qbFileInfo.AuthTicket
                        TxtRefreshToken.Text = _qbFileInfo.RefreshToken
                        If _qbFileInfo.Active = True Then
                            cbInactive.Checked = False
                        Else
                            cbInactive.Checked = True
                        End If
                        initializing = False
                    End If
                End If
                ' The index is remembered so a later declined discard can return to this item.
                lbQBFileInfoLastIndex = lbQBFiles.SelectedIndex
            Else
                btnSaveQBFiles.Enabled = False
                btnDelete.Enabled = False
            End If
            If lbQBFiles.SelectedIndex < 0 Then
                btnDelete.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills the fields from a QuickBooks Online authorization. The list must hold at least one
    ''' CompanyInfo, because only the first one's name and domain are used. The domain goes into the
    ''' version field, and the path label is renamed to show a realm ID.
    ''' </summary>
    Private Sub UpdateOnLineScreenFields(ByVal _authTicketInfo As AuthTicketInfo, ByVal compInfoList As List(Of Intuit.Ipp.Data.CompanyInfo))
        txtQBCompanyName.Text = compInfoList(0).CompanyName
        lblQBPathOrRealm.Text = "QBO Realm"
        txtQBPathOrRealm.Text = _authTicketInfo.realmId
        txtQBVersion.Text = compInfoList(0).domain
        TxtAuthTicket.Text = _authTicketInfo.authTicket
        TxtRefreshToken.Text = _authTicketInfo.refreshToken
        btnSaveQBFiles.Enabled = True
    End Sub
    Private Sub txtQBPathOrRealm_MouseHover(sender As Object, e As EventArgs) Handles txtQBPathOrRealm.MouseHover

    End Sub

    ''' <summary>
    ''' Each mapping link opens its dialog modally and passes this form through LoadSettings. The
    ''' link is marked visited after the dialog closes.
    ''' </summary>
    Private Sub lnkMapProducts_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkMapProducts.LinkClicked
        Dim frm As New ProductItemMap
        frm.LoadSettings(Me)
        frm.ShowDialog()
        lnkMapProducts.LinkVisited = True
    End Sub
    Private Sub lnkMapPayments_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkMapPayments.LinkClicked
        Dim frm As New PaymentItemMap
        frm.LoadSettings(Me)
        frm.ShowDialog()
        lnkMapPayments.LinkVisited = True
    End Sub
    Private Sub lnkMapTaxes_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkMapTaxes.LinkClicked
        Dim frm As New TaxItemMap
        frm.LoadSettings(Me)
        frm.ShowDialog()
        lnkMapTaxes.LinkVisited = True
    End Sub
    ''' <summary>
    ''' Owner-draw handler shared by the listed combo boxes. It paints each visible item's text and
    ''' shows that text as a 2-second tooltip, so long account names can be read in full. Negative
    ''' indexes are skipped; with an empty selection they carry no item.
    ''' </summary>
    Private Sub cmbEntityQBFile_DrawItem(ByVal sender As System.Object, _
    ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbEntityQBFile.DrawItem, _
                cmbSalesRecCustomer.DrawItem, _
                cmbBillAPAccount.DrawItem, _
                cmbBillExciseCOGSAccount.DrawItem, _
                cmbQBClass.DrawItem, _
                cmbTotalSalesOffestItem.DrawItem, _
                cmbDiscountItem.DrawItem, _
                cmbReturnItem.DrawItem, _
                cmbFeesItem.DrawItem, _
                cmbAdjustmentItem.DrawItem, _
                cmbCreditItem.DrawItem, _
                cmbLoyaltyItem.DrawItem, _
                cmbCOGSAccount.DrawItem, _
                cmbInvAssetAccount.DrawItem, _
                cmbDropClearingAccount.DrawItem, _
                cmbBillShipHandleAccount.DrawItem, _
                cmbGroupAdultMedicalBy.DrawItem, _
                cmbQBDepartment.DrawItem

        ' Draw the background of the ComboBox control for each item.
        If e.Index >= 0 Then
            Dim _combo As ComboBox = TryCast(sender, ComboBox)
            Dim comboItem As Object = _combo.Items(e.Index)
            Dim s As String = _combo.GetItemText(comboItem)
            e.DrawBackground()
            Using myBrush As New SolidBrush(e.ForeColor)
                ' Draw the current item text based on the current Font 
                ' and the custom brush settings.
                e.Graphics.DrawString(s, e.Font, myBrush, e.Bounds)
            End Using
            ToolTip1.Show(s, _combo, 2000)
        End If
    End Sub
    ''' <summary>
    ''' Hides the tooltip left by DrawItem once the drop-down closes, for every combo that shares
    ''' the draw handler.
    ''' </summary>
    Private Sub cmbEntityQBFile_DropDownClosed(sender As Object, e As EventArgs) Handles cmbEntityQBFile.DropDownClosed, _
                cmbSalesRecCustomer.DropDownClosed, _
                cmbBillAPAccount.DropDownClosed, _
                cmbBillExciseCOGSAccount.DropDownClosed, _
                cmbQBClass.DropDownClosed, _
                cmbTotalSalesOffestItem.DropDownClosed, _
                cmbDiscountItem.DropDownClosed, _
                cmbReturnItem.DropDownClosed, _
                cmbFeesItem.DropDownClosed, _
                cmbAdjustmentItem.DropDownClosed, _
                cmbCreditItem.DropDownClosed, _
                cmbLoyaltyItem.DropDownClosed, _
                cmbCOGSAccount.DropDownClosed, _
                cmbInvAssetAccount.DropDownClosed, _
                cmbDropClearingAccount.DropDownClosed, _
                cmbBillShipHandleAccount.DropDownClosed, _
                cmbGroupAdultMedicalBy.DropDownClosed, _
                cmbQBDepartment.DropDownClosed

        Dim _combo As ComboBox = TryCast(sender, ComboBox)
        ToolTip1.Hide(_combo)
    End Sub

    Private Sub btnTestAPIConnection_Click(sender As Object, e As EventArgs) Handles btnTestAPIConnection.Click
        '' Test all the configuration settings to be sure that we can connect to the selected API
        Dim _message As String = ""
        Try
            ' ValidateAPIConnection returns an empty string on success, or the failure reason,
            ' which is shown under the failure heading.
            _message = ValidateAPIConnection()

            If String.IsNullOrEmpty(_message) Then
                MessageBox.Show("Connection to Meadow was successful.", "Test Meadow Connection", MessageBoxButtons.OK)
            Else
                MessageBox.Show("Connection to Meadow failed." & vbLf & vbLf & _message, "Test Meadow Connection", MessageBoxButtons.OK)
            End If

        Catch _ex As Exception

            ' Exceptions from the test are shown to the user rather than passed on, so the
            ' settings form stays open.
            MessageBox.Show("Exception error while testing Meadow Connection:" & vbLf & vbLf &
                            _ex.Message, "Test Meadow Connection", MessageBoxButtons.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Cancels closing when Me.Validate fails, for example when a grid's RowValidating has
    ''' cancelled the current row, so the user must correct or leave the row first.
    ''' </summary>
    Private Sub AppSettingsTree_FormClosing(sender As Object, e As FormClosingEventArgs)
        If Not Me.Validate Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' On a vendor grid data error, the offending cell is replaced with "". That clears the error,
    ''' and RowValidating's blank check then asks the user to fill it in again.
    ''' </summary>
    Private Sub dgvVendorXref_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvVendorXref.DataError
        dgvVendorXref.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
    End Sub

    Private Sub txtMeadowID_TextChanged(sender As Object, e As EventArgs) Handles txtMeadowID.TextChanged

    End Sub

    Private Sub lblClientID_Click(sender As Object, e As EventArgs) Handles lblClientID.Click

    End Sub

    Private Sub lblMeadowID_Click(sender As Object, e As EventArgs) Handles lblMeadowID.Click

    End Sub
End Class
