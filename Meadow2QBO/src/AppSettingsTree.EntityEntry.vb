' Resets the entity-entry form to a blank "Add" state, builds `MeadowEntity` objects from the
' form's controls, and handles deleting an entity and rebinding the entity list. `ResetEntity`
' sets the shared `initializing` flag, disconnects from the active QuickBooks Online realm, blanks
' every control and emptied combo, discards the cached `Intuit.Ipp.Data` lists, and then lowers
' the flag. It then calls `SetEntityFromEntry` twice to seed `currentEntity` and `initialEntity`
' from the now-empty controls. The `processingBills`, `processingCashDrop` and
' `processingInvAdjustment` flags decide which control groups are cleared and read. Deleting
' removes the selected entry from `entitySettingsList`, rebinds the listbox, and then resets the
' entry fields.
Imports System.IO
Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Puts the form back to a new-entity state. Controls are changed while `initializing` is True,
    ''' and the entity snapshots are built only after it is lowered again.
    ''' </summary>
    Private Sub ResetEntity()

        initializing = True

        lblQBFileStatus.ForeColor = Color.Red
        ' The status label is repainted with the realm name before `ActiveQBORealmID` is blanked,
        ' so the name is still available for the closing message.
        lblQBFileStatus.Text = "Closing Connection to " & Path.GetFileName(ActiveQBORealmID)
        lblQBFileStatus.Refresh()
        ActiveQBORealmID = ""

        lblQBFileStatus.Text = "Not Connected"
        lblQBFileStatus.Refresh()

        lnkMapProducts.Enabled = False
        lnkMapPayments.Enabled = False
        lnkMapTaxes.Enabled = False
        cbDebitRoundUp.Checked = False
        txtDebitRoundUpInterval.Text = 0
        lblDebitRoundUpInterval.Visible = False
        txtDebitRoundUpInterval.Visible = False
        lblEntityID.Text = ""
        txtEntityName.Text = ""
        txtMeadowID.Text = ""
        txtAPIClientKey.Text = ""
        btnTestAPIConnection.Visible = False
        cbExciseInCOGS.Checked = False
        cbShowDiscount.Checked = False
        ' Each dependent label and combo takes its visibility from the checkbox just unchecked, so
        ' all of them end up hidden.
        lblDiscountItem.Visible = cbShowDiscount.Checked
        cmbDiscountItem.Visible = cbShowDiscount.Checked
        cbShowReturn.Checked = False
        lblReturnItem.Visible = cbShowReturn.Checked
        cmbReturnItem.Visible = cbShowReturn.Checked
        cbBreakoutAdultMedical.Checked = False
        lblMedicalGroupBy.Visible = cbBreakoutAdultMedical.Checked
        cmbGroupAdultMedicalBy.Visible = cbBreakoutAdultMedical.Checked
        cbDetailSalesCOGS.Checked = False
        lbEntity.SelectedIndex = -1

        ' With nothing selected in `lbEntity`, the remembered index becomes -1.
        lbEntityLastIndex = lbEntity.SelectedIndex
        ' Selecting index 0 needs `cmbEntityQBFile` to hold at least one item; on an empty list
        ' this assignment throws.
        cmbEntityQBFile.SelectedIndex = 0
        ' Each last-processed date is set to its picker's `MinDate`, which the picker accepts as
        ' its lowest allowed value.
        dtReceiptLastProcessed.Value = dtReceiptLastProcessed.MinDate
        dtBillLastProcessed.Value = dtBillLastProcessed.MinDate
        dtBillCreditLastProcessed.Value = dtBillCreditLastProcessed.MinDate
        dtDropLastProcessed.Value = dtDropLastProcessed.MinDate
        dtInvAdjustProcessed.Value = dtInvAdjustProcessed.MinDate

        btnEntityAddUpdate.Text = "Add"
        btnEntityClear.Text = "Clear"
        btnEntityDelete.Enabled = False

        ClearComboBox(cmbSalesRecCustomer)
        ClearComboBox(cmbQBClass)

        ClearComboBox(cmbQBDepartment)
        ClearComboBox(cmbSubtotalItem)

        ClearComboBox(cmbLoyaltyItem)

        ClearComboBox(cmbFeesItem)

        ClearComboBox(cmbCreditItem)

        ClearComboBox(cmbAdjustmentItem)
        ClearComboBox(cmbTotalSalesOffestItem)

        ClearComboBox(cmbDiscountItem)
        ClearComboBox(cmbReturnItem)

        ClearComboBox(cmbInvAssetAccount)
        ClearComboBox(cmbCOGSAccount)

        ' The bill-only combos and checkboxes are cleared only when bill processing is on,
        ' matching the fields `SetEntityFromEntry` reads under the same flag.
        If processingBills Then
            ClearComboBox(cmbBillAPAccount)
            ClearComboBox(cmbBillExciseCOGSAccount)

            ClearComboBox(cmbBillShipHandleAccount)
            cbBillMeadowIDRefNum.Checked = False

            cbBillUseVendorMap.Checked = False
            lblVendorXref.Visible = cbBillUseVendorMap.Checked
            dgvVendorXref.Visible = cbBillUseVendorMap.Checked

        End If

        ' After `Columns.Clear` and unbinding, the column count is zero, so `SetupVendorXrefGrid`
        ' rebuilds the grid's columns. `qbVendorList` is also replaced with a new empty list.
        dgvVendorXref.Columns.Clear()
        dgvVendorXref.DataSource = Nothing
        qbVendorList = Nothing
        qbVendorList = New List(Of Intuit.Ipp.Data.Vendor)
        If dgvVendorXref.Columns.Count < 1 Then
            SetupVendorXrefGrid()
        End If

        EmptyLists()
        initializing = False

        ' Both snapshots are built from the same cleared controls but as separate objects. Each
        ' then gets its own new, empty cross-reference lists, so no list instance is shared
        ' between them.
        currentEntity = SetEntityFromEntry()
        initialEntity = SetEntityFromEntry()

        currentEntity.ProductXref = New List(Of ProductXref)
        initialEntity.ProductXref = New List(Of ProductXref)

        currentEntity.PaymentItemXref = New List(Of PaymentXref)
        initialEntity.PaymentItemXref = New List(Of PaymentXref)

        currentEntity.TaxItemXref = New List(Of MeadowXref)
        initialEntity.TaxItemXref = New List(Of MeadowXref)

        txtEntityName.SelectAll()
        txtEntityName.Focus()

    End Sub

    ''' <summary>
    ''' Empties a combo whether it was filled by hand or bound. A bound combo is first unbound, then
    ''' an item is added and cleared, which leaves `Items` empty and `SelectedIndex` at -1.
    ''' </summary>
    Private Sub ClearComboBox(ByRef comboBox As ComboBox)
        If comboBox.DataSource Is Nothing Then
            comboBox.Items.Clear()
        Else
            comboBox.DataSource = Nothing
            comboBox.Items.Add("")
            comboBox.Items.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Replaces every cached QuickBooks Online lookup list with a new empty list, rather than
    ''' clearing the existing instances.
    ''' </summary>
    Private Sub EmptyLists()
        qbCustomerList = New List(Of Intuit.Ipp.Data.Customer)
        qbClassList = New List(Of Intuit.Ipp.Data.Class)
        qbDepartmentList = New List(Of Intuit.Ipp.Data.Department)
        qbAllServiceItemList = New List(Of Intuit.Ipp.Data.Item)
        qbAllAccountList = New List(Of Intuit.Ipp.Data.Account)

        qbSalesTaxItemList = New List(Of Intuit.Ipp.Data.Item)
        qbPaymentMethodList = New List(Of Intuit.Ipp.Data.PaymentMethod)
        qbDepositAccountList = New List(Of Intuit.Ipp.Data.Account)
        qbCMPaymentItemList = New List(Of Intuit.Ipp.Data.Item)
        qbCMPaymentOffsetItemList = New List(Of Intuit.Ipp.Data.Item)

        qbLoyaltyItemList = New List(Of Intuit.Ipp.Data.Item)
        qbFeesItemList = New List(Of Intuit.Ipp.Data.Item)
        qbCreditItemList = New List(Of Intuit.Ipp.Data.Item)
        qbAdjustmentItemList = New List(Of Intuit.Ipp.Data.Item)
        qbTotalSalesOffsetItemList = New List(Of Intuit.Ipp.Data.Item)
        qbDiscountItemList = New List(Of Intuit.Ipp.Data.Item)
        qbReturnItemList = New List(Of Intuit.Ipp.Data.Item)

        qboNonInventoryItemList = New List(Of Intuit.Ipp.Data.Item)
        qbBillAPAccountList = New List(Of Intuit.Ipp.Data.Account)
        qbBillExciseCOGSAccountList = New List(Of Intuit.Ipp.Data.Account)
        qbVendorList = New List(Of Intuit.Ipp.Data.Vendor)
        qbDropClearingAccountList = New List(Of Intuit.Ipp.Data.Account)
        qbCashDropAccountList = New List(Of Intuit.Ipp.Data.Account)
        qbInvAdjustAccountList = New List(Of Intuit.Ipp.Data.Account)
        qbInvAssetAccountList = New List(Of Intuit.Ipp.Data.Account)
        qbCOGSAccountList = New List(Of Intuit.Ipp.Data.Account)
    End Sub

    ''' <summary>
    ''' Builds a fresh `MeadowEntity` from the current control values and marks it as partial data.
    ''' Text fields are trimmed, and unselected combos give Nothing from `SelectedValue` or "" where
    ''' an index check is made.
    ''' </summary>
    Private Function SetEntityFromEntry() As MeadowEntity
        Dim newEntity As New MeadowEntity
        ' An empty ID label means a new entity with no ID. Otherwise the text must parse as a
        ' `Guid`, or `Guid.Parse` throws.
        If String.IsNullOrEmpty(lblEntityID.Text) Then
            newEntity.Id = Nothing
        Else
            newEntity.Id = Guid.Parse(lblEntityID.Text)
        End If
        newEntity.EntityName = txtEntityName.Text.Trim
        newEntity.PartialEntityData = True
        newEntity.MeadowID = txtMeadowID.Text.Trim
        newEntity.MeadowAPIClientKey = txtAPIClientKey.Text.Trim
        newEntity.ExciseInCOGS = cbExciseInCOGS.Checked

        newEntity.QBRealmID = cmbEntityQBFile.SelectedValue
        newEntity.QBClassID = cmbQBClass.SelectedValue
        newEntity.QBDepartmentID = cmbQBDepartment.SelectedValue

        newEntity.DebitRoundUp = cbDebitRoundUp.Checked
        ' An empty interval becomes 0. Otherwise `CInt` converts the text, for example "15" gives
        ' 15, and text that is not numeric throws.
        If String.IsNullOrEmpty(txtDebitRoundUpInterval.Text) Then
            newEntity.DebitRoundUpInterval = 0
        Else
            newEntity.DebitRoundUpInterval = CInt(txtDebitRoundUpInterval.Text)
        End If
        newEntity.ShowDiscount = cbShowDiscount.Checked
        newEntity.ShowReturn = cbShowReturn.Checked
        newEntity.DetailSalesCOGS = cbDetailSalesCOGS.Checked

        newEntity.ReceiptLastProcessed = dtReceiptLastProcessed.Value.Date
        newEntity.BillLastProcessed = dtBillLastProcessed.Value.Date
        newEntity.BillCreditLastProcessed = dtBillCreditLastProcessed.Value.Date
        newEntity.DropLastProcessed = dtDropLastProcessed.Value.Date
        newEntity.InvAdjustLastProcessed = dtInvAdjustProcessed.Value.Date

        newEntity.QBReceiptCustomerItemID = cmbSalesRecCustomer.SelectedValue
        newEntity.QBSubtotalItemID = cmbSubtotalItem.SelectedValue
        newEntity.QBLoyaltyItemID = cmbLoyaltyItem.SelectedValue
        newEntity.QBFeesItemID = cmbFeesItem.SelectedValue
        newEntity.QBCreditItemID = cmbCreditItem.SelectedValue
        newEntity.QBAdjustmentItemID = cmbAdjustmentItem.SelectedValue
        newEntity.QBTotalSalesOffsetItemID = cmbTotalSalesOffestItem.SelectedValue

        ' The discount, return, grouping and inventory-adjustment fields are stored as "" when
        ' nothing is selected, instead of Nothing.
        If cmbDiscountItem.SelectedIndex >= 0 Then
            newEntity.QBDiscountItemID = cmbDiscountItem.SelectedValue
        Else
            newEntity.QBDiscountItemID = ""
        End If
        If cmbReturnItem.SelectedIndex >= 0 Then
            newEntity.QBReturnItemID = cmbReturnItem.SelectedValue
        Else
            newEntity.QBReturnItemID = ""
        End If

        newEntity.BreakoutAdultMedical = cbBreakoutAdultMedical.Checked
        If cmbGroupAdultMedicalBy.SelectedIndex >= 0 Then
            ' Grouping stores the selected item itself, not a `SelectedValue`.
            newEntity.GroupAdultMedicalBy = cmbGroupAdultMedicalBy.SelectedItem
        Else
            newEntity.GroupAdultMedicalBy = ""
        End If

        If cmbInvAssetAccount.SelectedIndex >= 0 Then
            newEntity.QBInvAdjustInvAssetAccountID = cmbInvAssetAccount.SelectedValue
        Else
            newEntity.QBInvAdjustInvAssetAccountID = ""
        End If
        If cmbCOGSAccount.SelectedIndex >= 0 Then
            newEntity.QBInvAdjustCOGSAccountID = cmbCOGSAccount.SelectedValue
        Else
            newEntity.QBInvAdjustCOGSAccountID = ""
        End If


        If processingBills Then
            newEntity.QBBillAPAccountID = cmbBillAPAccount.SelectedValue
            newEntity.QBBillExciseCOGSAccountID = cmbBillExciseCOGSAccount.SelectedValue

            newEntity.QBBillShipHandleAccountID = cmbBillShipHandleAccount.SelectedValue
            newEntity.BillMeadowIDRefNum = cbBillMeadowIDRefNum.Checked

            newEntity.BillUseVendorMap = cbBillUseVendorMap.Checked
            Dim vendorMap As New List(Of MeadowXref)
            ' The grid's blank new-entry row is skipped. Every committed row needs both cells
            ' filled, since `ToString` is called on each cell's `Value`.
            For Each vendorRow As DataGridViewRow In dgvVendorXref.Rows
                If Not vendorRow.IsNewRow Then
                    Dim newVendorXref As New MeadowXref
                    ' Only the Meadow side is trimmed; the QuickBooks ID is copied as it appears
                    ' in the cell.
                    newVendorXref.MeadowValue = vendorRow.Cells(meadowVendorIdx).Value.ToString.Trim
                    newVendorXref.QBListID = vendorRow.Cells(qbVendorIdx).Value.ToString
                    vendorMap.Add(newVendorXref)
                End If
            Next
            ' Sorts the map case-insensitively on the Meadow value by comparing upper-cased text,
            ' so "apple" sorts before "Banana".
            If vendorMap.Count > 1 Then vendorMap.Sort(Function(x, y) x.MeadowValue.ToUpper.CompareTo(y.MeadowValue.ToUpper))
            newEntity.VendorXref = vendorMap

        End If

        ' Cash-drop mappings are collected the same way as vendors, from `dgvDropXref` with their
        ' own column indexes, and only when cash-drop processing is on.
        If processingCashDrop Then
            newEntity.QBDropClearingAccountID = cmbDropClearingAccount.SelectedValue
            Dim cashDropMap As New List(Of MeadowXref)
            For Each cashDropRow As DataGridViewRow In dgvDropXref.Rows
                If Not cashDropRow.IsNewRow Then
                    Dim newCashDropXref As New MeadowXref
                    newCashDropXref.MeadowValue = cashDropRow.Cells(meadowCashDropToFromIdx).Value.ToString.Trim
                    newCashDropXref.QBListID = cashDropRow.Cells(qbCashDropAcctIdx).Value.ToString
                    cashDropMap.Add(newCashDropXref)
                End If
            Next
            If cashDropMap.Count > 1 Then cashDropMap.Sort(Function(x, y) x.MeadowValue.ToUpper.CompareTo(y.MeadowValue.ToUpper))
            newEntity.CashDropXref = cashDropMap
        End If

        ' Inventory-adjustment reasons follow the same pattern: rows other than the new-entry row
        ' are trimmed, collected and sorted by Meadow value.
        If processingInvAdjustment Then
            Dim invAdjustMap As New List(Of MeadowXref)
            For Each adjRow As DataGridViewRow In dgvInvAdjustXref.Rows
                If Not adjRow.IsNewRow Then
                    Dim newAdjXref As New MeadowXref
                    newAdjXref.MeadowValue = adjRow.Cells(meadowInvAdjustReasonIdx).Value.ToString.Trim
                    newAdjXref.QBListID = adjRow.Cells(qbInvAdjustReasonAcctIdx).Value.ToString
                    invAdjustMap.Add(newAdjXref)
                End If
            Next
            If invAdjustMap.Count > 1 Then invAdjustMap.Sort(Function(x, y) x.MeadowValue.ToUpper.CompareTo(y.MeadowValue.ToUpper))
            newEntity.InvAdjustXref = invAdjustMap
        End If

        Return newEntity

    End Function

    ''' <summary>
    ''' Removes the entry at the listbox's selected index, so a selection is needed. `ResetEntity`
    ''' disables this button, which stops it being used while nothing is selected. The list is
    ''' rebound before the fields are reset, so the listbox no longer shows the removed entry.
    ''' </summary>
    Private Sub btnEntityDelete_Click(sender As Object, e As EventArgs) Handles btnEntityDelete.Click
        entitySettingsList.RemoveAt(lbEntity.SelectedIndex)

        ResetEntityListbox()

        ResetEntity()
    End Sub

    Private Sub ResetEntityListbox()
        ' The listbox is unbound and rebound while `initializing` is True. `DisplayMember` and
        ' `ValueMember` are set again after `DataSource`, because the data source was just
        ' replaced.
        initializing = True
        lbEntity.DataSource = Nothing
        ' As for the QB Files list: the position is brought back into range before rebinding.
        CType(BindingContext(entitySettingsList), CurrencyManager).Refresh()
        lbEntity.DataSource = entitySettingsList
        lbEntity.DisplayMember = "EntityName"
        lbEntity.ValueMember = "Id"
        initializing = False

    End Sub

End Class
