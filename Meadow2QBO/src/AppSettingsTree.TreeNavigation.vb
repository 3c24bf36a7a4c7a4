' Drives the settings form's tree navigation. Picking a first-level node in tvSettings shows one
' of three panels: the General shared-folder panel, the QB Files list, or the Entity editor. The
' handler then loads that panel's data from appSettings into working lists held in form fields.
' The Entity branch also reconnects to QuickBooks Online when the chosen entity's realm differs
' from the active one, saves any refreshed tokens, and copies the form's control values into
' currentEntity. On first entry it also copies them into initialEntity. The helpers rebind the QB
' files listbox, blank the QB file fields, build the inventory-adjustment cross-reference grid and
' browse for the shared folder. All of them share the initializing flag.
Imports System.Data.OleDb
Imports QuickBooksEngine
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.Exception
Imports Intuit.Ipp.LinqExtender
Imports System.Security.Cryptography
Imports ACSIEncryption
Imports APIHelper
Imports AppClassHelper
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports System.Drawing
Imports System.Management


Partial Public Class AppSettingsTree
    Inherits Form


    ''' <summary>
    ''' Builds the two-column grid that maps Meadow adjust reasons to QB accounts. The accounts come
    ''' from qbInvAdjustAccountList, and the rows come from the selected entity's saved
    ''' InvAdjustXref mappings.
    ''' </summary>
    Private Sub SetupQBOInvAdjustXrefGrid()
        ' Sorts the accounts by full name with String.CompareTo, which compares by culture, so the
        ' combo lists them alphabetically.
        If qbInvAdjustAccountList.Count > 1 Then
            qbInvAdjustAccountList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
        End If
        Dim blankAcct As Account = New Account() With {.Id = "", .FullyQualifiedName = "<None>"}
        ' As for the cash drop grid: the picked entity's saved mappings, none for a new entity.
        meadowInvAdjustXRefList = If(lbEntity.SelectedIndex >= 0, entitySettingsList(lbEntity.SelectedIndex).InvAdjustXref, New List(Of MeadowXref))
        dgvInvAdjustXref.AllowUserToAddRows = True
        dgvInvAdjustXref.AllowUserToDeleteRows = True

        ' Inserts the text column at position 0 and the combo column at position 1.
        CommonMethod.InsertGridTextColumn(dgvInvAdjustXref, 0, "Meadow Adjust Reason", "MeadowToFrom", False, True, 140, "Cell", "", True, "")
        CommonMethod.InsertGridComboBoxColumn(dgvInvAdjustXref, 1, "QB COGS Account", "QBItem", False, True, 30, "Fill", "", False)

        ' Reads the column indexes back from the grid by header name and keeps them in fields for
        ' the row loop below.
        meadowInvAdjustReasonIdx = dgvInvAdjustXref.Columns.IndexOf(dgvInvAdjustXref.Columns("Meadow Adjust Reason"))
        qbInvAdjustReasonAcctIdx = dgvInvAdjustXref.Columns.IndexOf(dgvInvAdjustXref.Columns("QB COGS Account"))
        ' Each combo cell stores an account Id and shows that account's FullyQualifiedName. Saved
        ' mappings are therefore matched and written by Id.
        DirectCast(dgvInvAdjustXref.Columns(qbInvAdjustReasonAcctIdx), DataGridViewComboBoxColumn).DisplayMember = "FullyQualifiedName"
        DirectCast(dgvInvAdjustXref.Columns(qbInvAdjustReasonAcctIdx), DataGridViewComboBoxColumn).ValueMember = "Id"

        DirectCast(dgvInvAdjustXref.Columns(qbInvAdjustReasonAcctIdx), DataGridViewComboBoxColumn).DataSource = qbInvAdjustAccountList

        ' Saves the caller's initializing value and restores it afterward rather than clearing it.
        ' A caller that had already raised the flag still has it raised on return.
        Dim controlInit As Boolean = initializing
        initializing = True

        If meadowInvAdjustXRefList.Count > 0 Then
            For Each adjXRef In meadowInvAdjustXRefList
                ' Adds one row per saved mapping, in the mapping list's order.
                Dim rowIdx As Integer = dgvInvAdjustXref.Rows.Add()
                dgvInvAdjustXref.Rows(rowIdx).Cells(meadowInvAdjustReasonIdx).Value = adjXRef.MeadowValue
                If (String.IsNullOrEmpty(adjXRef.QBListID)) Then
                    dgvInvAdjustXref.Rows(rowIdx).Cells(qbInvAdjustReasonAcctIdx).Value = blankAcct.Id
                Else
                    ' The stored QBListID is the account Id that the save took from the cell, the
                    ' combo's ValueMember.
                    Dim qbAssetAccountQuery = From acct In qbInvAdjustAccountList Where acct.Id = adjXRef.QBListID
                    ' Only an exact single match on Id is used. For example, a mapping holding
                    ' QBListID "84" selects the account whose Id is "84". If no account or more
                    ' than one account has that Id, the cell gets the blank account's Id instead.
                    If qbAssetAccountQuery.Count = 1 Then
                        dgvInvAdjustXref.Rows(rowIdx).Cells(qbInvAdjustReasonAcctIdx).Value = qbAssetAccountQuery.Single.Id
                    Else
                        dgvInvAdjustXref.Rows(rowIdx).Cells(qbInvAdjustReasonAcctIdx).Value = blankAcct.Id 'default to first row
                    End If
                End If
            Next
        Else
            ' With AllowUserToAddRows on and columns present, the grid always has its new-row
            ' placeholder at index 0. With no saved mappings, that placeholder row gets the blank
            ' account's Id.
            dgvInvAdjustXref.Rows(0).Cells(qbInvAdjustReasonAcctIdx).Value = blankAcct.Id 'default to first row
        End If
        initializing = controlInit
        ' Leaves no cell highlighted after the rows are filled.
        dgvInvAdjustXref.ClearSelection()

    End Sub

    Private Sub AdjustControlPositions()

    End Sub

    ''' <summary>
    ''' Acts only on first-level nodes and picks the panel by the node's text. Each branch hides the
    ''' other two panels, so only one is visible at a time.
    ''' </summary>
    Private Sub tvSettings_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvSettings.AfterSelect
        If e.Node.Level = 1 Then

            If e.Node.Text = "General" Then
                PanQBFiles.Visible = False
                panEntity.Visible = False
                panSharedFolder.Visible = True
                panSharedFolder.BringToFront()

            ElseIf e.Node.Text = "QB Files" Then
                panSharedFolder.Visible = False
                panEntity.Visible = False
                PanQBFiles.Visible = True
                PanQBFiles.BringToFront()

                lblStatus.Text = "Retrieving QB Files ..."
                lblStatus.Refresh()

                ' Rebuilds qbFileInfoList from appSettings on every visit to this node. Any
                ' unsaved changes in the working list are discarded here.
                qbFileInfoList = New List(Of QBFileInfo)
                If Not (IsNothing(appSettings.QBOFileInfoList)) Then
                    For Each qif In appSettings.QBOFileInfoList
                        qbFileInfoList.Add(qif)
                    Next
                    currentQBFileInfo = New QBFileInfo
                End If

                ResetQBFilesListbox()

                initializing = True
                ' Restores the listbox selection the user last had, kept in lbQBFileInfoLastIndex.
                ' A negative value leaves nothing selected. Delete and Save stay disabled after
                ' restoring.
                If lbQBFileInfoLastIndex >= 0 Then
                    lbQBFiles.SelectedIndex = lbQBFileInfoLastIndex
                Else
                    lbQBFiles.SelectedIndex = -1
                End If
                btnDelete.Enabled = False
                btnSaveQBFiles.Enabled = False
                initializing = False

                lblStatus.Text = ""
                lblStatus.Refresh()

            ElseIf e.Node.Text = "Entity" Then
                panSharedFolder.Visible = False
                PanQBFiles.Visible = False
                panEntity.Visible = True
                panEntity.BringToFront()

                ' Builds entitySettingsList and a fresh currentEntity only the first time this
                ' node is shown. Later visits reuse both, so edits held in them survive leaving
                ' and re-entering the node.
                If entitySettingsList Is Nothing Then
                    lblStatus.Text = "Retrieving data for Entity settings ..."
                    lblStatus.Refresh()

                    entitySettingsList = New List(Of MeadowEntity)
                    If Not appSettings.MeadowEntitySettings Is Nothing Then
                        For Each ent In appSettings.MeadowEntitySettings
                            entitySettingsList.Add(ent)
                        Next
                    End If
                    currentEntity = New MeadowEntity

                End If
                ResetEntityListbox()
                initializing = True
                If lbEntityLastIndex >= 0 Then
                    lbEntity.SelectedIndex = lbEntityLastIndex
                Else
                    lbEntity.SelectedIndex = -1
                End If
                initializing = False

                ' Rebuilds the entity's QB file combo list only when the shared list is missing or
                ' the combo has no data source. Each entry is a new QBFileInfo that carries the
                ' listed fields from the saved settings.
                If qbFileInfoList Is Nothing OrElse cmbEntityQBFile.DataSource Is Nothing Then
                    qbFileInfoList = New List(Of QBFileInfo)
                    If Not appSettings.QBOFileInfoList Is Nothing Then
                        For Each qif In appSettings.QBOFileInfoList
                            Dim currentFileInfo As QBFileInfo = New QBFileInfo
                            currentFileInfo.Id = qif.Id
                            currentFileInfo.QBCompanyname = qif.QBCompanyname
                            currentFileInfo.QBPathOrRealm = qif.QBPathOrRealm
                            currentFileInfo.QBVersion = qif.QBVersion
                            currentFileInfo.Active = qif.Active
                            currentFileInfo.ReportingUser = qif.ReportingUser
                            currentFileInfo.ReportingPassword = qif.ReportingPassword
                            currentFileInfo.AuthTicket = qif.AuthTicket
                            currentFileInfo.RefreshToken = qif.RefreshToken
                            qbFileInfoList.Add(currentFileInfo)
                        Next
                    End If

                    ' Sorts first and then inserts the "<None>" placeholder at index 0, unless an
                    ' entry already has that name. The placeholder therefore heads the list
                    ' whatever the sort order.
                    qbFileInfoList.Sort(Function(x, y) x.QBCompanyname.CompareTo(y.QBCompanyname))

                    If (From qb In qbFileInfoList Where qb.QBCompanyname = "<None>").Count = 0 Then
                        Dim emptyQBFile As QBFileInfo = New QBFileInfo
                        emptyQBFile.QBCompanyname = "<None>"
                        emptyQBFile.QBPathOrRealm = ""
                        qbFileInfoList.Insert(0, emptyQBFile)
                    End If
                    initializing = True
                    Dim selectedQBCoValue As String
                    If currentEntity.QBRealmID > "" Then
                        selectedQBCoValue = cmbEntityQBFile.SelectedValue
                    End If

                    ' Clears the data source before rebinding so the combo takes up the rebuilt
                    ' list. Values are realm strings taken from QBPathOrRealm.
                    cmbEntityQBFile.DataSource = Nothing
                    cmbEntityQBFile.DataSource = qbFileInfoList
                    cmbEntityQBFile.DisplayMember = "QBCompanyName"
                    cmbEntityQBFile.ValueMember = "QBPathOrRealm"

                    ' Selects the entity's saved realm if it has one; otherwise index 0, which is
                    ' the "<None>" placeholder.
                    If currentEntity.QBRealmID > "" Then
                        cmbEntityQBFile.SelectedValue = currentEntity.QBRealmID
                    Else
                        cmbEntityQBFile.SelectedIndex = 0
                    End If
                    initializing = False
                End If
                ' An empty name disables Add and Delete. A name with a previously selected list
                ' entry shows Update/Reset. A name for a new entity shows Add/Clear.
                If String.IsNullOrEmpty(txtEntityName.Text) Then
                    btnEntityAddUpdate.Enabled = False
                    btnEntityDelete.Enabled = False
                    btnEntityAddUpdate.Text = "Add"
                    btnEntityClear.Text = "Clear"
                Else
                    If lbEntityLastIndex >= 0 Then
                        btnEntityAddUpdate.Text = "Update"
                        btnEntityClear.Text = "Reset"
                    Else
                        btnEntityAddUpdate.Text = "Add"
                        btnEntityClear.Text = "Clear"
                    End If
                End If

                ' Runs the reconnect steps only when the entity has a realm and it differs from
                ' ActiveQBORealmID. A Nothing ActiveQBORealmID also counts as different. The
                ' status label is reset only when a realm was active.
                If Not currentEntity.QBRealmID Is Nothing Then
                    If Not currentEntity.QBRealmID.Equals(ActiveQBORealmID) Then
                        'changed
                        If Not String.IsNullOrEmpty(ActiveQBORealmID) Then
                            lblQBFileStatus.ForeColor = Color.Red
                            lblQBFileStatus.Text = "Closing Connection to " & currentEntity.EntityName
                            lblQBFileStatus.Refresh()
                            ActiveQBORealmID = ""
                            lblQBFileStatus.Text = "Not Connected"
                            lblQBFileStatus.Refresh()
                        End If
                        ' Starts a fresh ticket for the realm. Tokens are filled in only when
                        ' exactly one saved file has that realm in QBPathOrRealm.
                        _authTicketInfo = New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo
                        ' SelectedValue is the selected file's realm, or Nothing when the entity's
                        ' realm matches no file in the combo.
                        _authTicketInfo.realmId = cmbEntityQBFile.SelectedValue
                        Dim selectedQBFile = From qb In appSettings.QBOFileInfoList Where qb.QBPathOrRealm = _authTicketInfo.realmId
                        If selectedQBFile.Count = 1 Then
                            _authTicketInfo.refreshToken = selectedQBFile.Single.RefreshToken
                            _authTicketInfo.authTicket = selectedQBFile.Single.AuthTicket
                        End If

                        ' After UpdateQBOControls returns, the tokens now in _authTicketInfo are
                        ' copied back to the matching saved file and the settings are written out.
                        ' This keeps the stored tokens in step with the ones the call left behind.
                        UpdateQBOControls(Nothing)

                        If selectedQBFile.Count = 1 Then
                            selectedQBFile.Single.RefreshToken = _authTicketInfo.refreshToken
                            selectedQBFile.Single.AuthTicket = _authTicketInfo.authTicket

                            ' The settings file is "<ProductName>.XML" in the folder shown in
                            ' txtSharedFolder.
                            strXMLAppSettingsFullFileName = Path.Combine(txtSharedFolder.Text, My.Application.Info.ProductName & ".XML")
                            Try
                                appSettings.Save(strXMLAppSettingsFullFileName)
                            Catch ex As Exception
                                'should really never trap here since another instance may be running only wnat to load settings, not save them
                                Dim outMsg As String = "Error saving the updated Settings data" & vbLf & vbLf
                                ' The message shows the inner exception's text and stack when
                                ' there is one, else the outer exception's.
                                If ex.InnerException Is Nothing Then
                                    outMsg = outMsg & ex.Message & vbLf & vbLf & ex.StackTrace
                                Else
                                    outMsg = outMsg & ex.InnerException.Message & vbLf & vbLf & ex.InnerException.StackTrace
                                End If
                                System.Windows.Forms.MessageBox.Show(outMsg, "Settings File Save Error", MessageBoxButtons.OK)
                            End Try
                        End If
                    End If
                End If
                ' Records the realm the entity held on entering this node. The combo's current
                ' value is copied into currentEntity only further down.
                ActiveQBORealmID = currentEntity.QBRealmID
                currentEntity.EntityName = txtEntityName.Text.Trim
                Dim intMeadowID = 0
                ' Keeps MeadowID only when it parses as an integer above zero, and stores it in
                ' normalized form. For example, " 007" becomes "7", while "0", "-3" and "abc" all
                ' become "".
                If Int32.TryParse(txtMeadowID.Text.Trim, intMeadowID) Then
                    If intMeadowID > 0 Then
                        currentEntity.MeadowID = CInt(txtMeadowID.Text.Trim).ToString
                    Else
                        currentEntity.MeadowID = ""
                    End If
                Else
                    currentEntity.MeadowID = ""
                End If
                currentEntity.MeadowAPIClientKey = txtAPIClientKey.Text.Trim
                currentEntity.PartialEntityData = True
                currentEntity.ExciseInCOGS = cbExciseInCOGS.Checked
                currentEntity.DebitRoundUp = cbDebitRoundUp.Checked
                ' Empty text counts as an interval of 0. Any other text goes through CInt, so it
                ' must convert to an integer.
                If String.IsNullOrEmpty(txtDebitRoundUpInterval.Text) Then
                    currentEntity.DebitRoundUpInterval = 0
                Else
                    currentEntity.DebitRoundUpInterval = CInt(txtDebitRoundUpInterval.Text)
                End If

                currentEntity.ShowDiscount = cbShowDiscount.Checked
                currentEntity.ShowReturn = cbShowReturn.Checked
                currentEntity.DetailSalesCOGS = cbDetailSalesCOGS.Checked
                ' QBRealmID comes from the combo's SelectedValue, which is the QBPathOrRealm of
                ' the chosen file.
                currentEntity.QBRealmID = cmbEntityQBFile.SelectedValue
                currentEntity.ReceiptLastProcessed = dtReceiptLastProcessed.Value.Date
                currentEntity.QBClassID = cmbQBClass.SelectedValue
                currentEntity.QBDepartmentID = cmbQBDepartment.SelectedValue
                currentEntity.QBReceiptCustomerItemID = cmbSalesRecCustomer.SelectedValue
                currentEntity.QBLoyaltyItemID = cmbLoyaltyItem.SelectedValue
                currentEntity.QBFeesItemID = cmbFeesItem.SelectedValue
                currentEntity.QBCreditItemID = cmbCreditItem.SelectedValue
                currentEntity.QBAdjustmentItemID = cmbAdjustmentItem.SelectedValue
                currentEntity.QBTotalSalesOffsetItemID = cmbTotalSalesOffestItem.SelectedValue
                ' The discount and return items, and the adult-medical grouping, are copied only
                ' when their checkbox is ticked. Otherwise the entity keeps whatever value it
                ' already had.
                If cbShowDiscount.Checked Then currentEntity.QBDiscountItemID = cmbDiscountItem.SelectedValue
                If cbShowReturn.Checked Then currentEntity.QBReturnItemID = cmbReturnItem.SelectedValue
                currentEntity.BreakoutAdultMedical = cbBreakoutAdultMedical.Checked
                If cbBreakoutAdultMedical.Checked Then currentEntity.GroupAdultMedicalBy = cmbGroupAdultMedicalBy.SelectedItem
                currentEntity.QBInvAdjustInvAssetAccountID = cmbInvAssetAccount.SelectedValue
                currentEntity.QBInvAdjustCOGSAccountID = cmbCOGSAccount.SelectedValue
                ' Bill, vendor-credit, cash-drop and inventory-adjustment fields are copied only
                ' when their processing flag is set. Vendor credits are nested under bills.
                If processingBills Then
                    currentEntity.QBBillAPAccountID = cmbBillAPAccount.SelectedValue
                    currentEntity.QBBillExciseCOGSAccountID = cmbBillExciseCOGSAccount.SelectedValue
                    currentEntity.QBBillShipHandleAccountID = cmbBillShipHandleAccount.SelectedValue
                    currentEntity.BillMeadowIDRefNum = cbBillMeadowIDRefNum.Checked
                    currentEntity.BillUseVendorMap = cbBillUseVendorMap.Checked
                    currentEntity.BillLastProcessed = dtBillLastProcessed.Value.Date
                    If processingVendorCredits Then
                        currentEntity.BillCreditLastProcessed = dtBillCreditLastProcessed.Value.Date
                    End If

                End If
                If processingCashDrop Then
                    currentEntity.QBDropClearingAccountID = cmbDropClearingAccount.SelectedValue
                    currentEntity.DropLastProcessed = dtDropLastProcessed.Value.Date
                End If
                If processingInvAdjustment Then
                    currentEntity.InvAdjustLastProcessed = dtInvAdjustProcessed.Value.Date
                End If

                ' Takes a one-time snapshot of the form's values into initialEntity while it is
                ' Nothing. Later visits leave the snapshot unchanged.
                If initialEntity Is Nothing Then
                    lblEntityID.Text = ""
                    initialEntity = New MeadowEntity
                    initialEntity.EntityName = txtEntityName.Text.Trim
                    intMeadowID = 0
                    If Int32.TryParse(txtMeadowID.Text.Trim, intMeadowID) Then
                        If intMeadowID > 0 Then
                            initialEntity.MeadowID = CInt(txtMeadowID.Text.Trim).ToString
                        Else
                            initialEntity.MeadowID = ""
                        End If
                    Else
                        initialEntity.MeadowID = ""
                    End If
                    initialEntity.MeadowAPIClientKey = txtAPIClientKey.Text.Trim
                    initialEntity.PartialEntityData = True
                    initialEntity.ExciseInCOGS = cbExciseInCOGS.Checked
                    initialEntity.DebitRoundUp = cbDebitRoundUp.Checked
                    If String.IsNullOrEmpty(txtDebitRoundUpInterval.Text) Then
                        initialEntity.DebitRoundUpInterval = 0
                    Else
                        initialEntity.DebitRoundUpInterval = CInt(txtDebitRoundUpInterval.Text)
                    End If

                    initialEntity.ShowDiscount = cbShowDiscount.Checked
                    initialEntity.ShowReturn = cbShowReturn.Checked
                    initialEntity.DetailSalesCOGS = cbDetailSalesCOGS.Checked
                    initialEntity.QBRealmID = cmbEntityQBFile.SelectedValue
                    initialEntity.ReceiptLastProcessed = dtReceiptLastProcessed.Value.Date
                    initialEntity.QBClassID = cmbQBClass.SelectedValue
                    initialEntity.QBDepartmentID = cmbQBDepartment.SelectedValue
                    initialEntity.QBReceiptCustomerItemID = cmbSalesRecCustomer.SelectedValue
                    initialEntity.QBLoyaltyItemID = cmbLoyaltyItem.SelectedValue
                    initialEntity.QBFeesItemID = cmbFeesItem.SelectedValue
                    initialEntity.QBCreditItemID = cmbCreditItem.SelectedValue
                    initialEntity.QBAdjustmentItemID = cmbAdjustmentItem.SelectedValue
                    initialEntity.QBTotalSalesOffsetItemID = cmbTotalSalesOffestItem.SelectedValue
                    ' Unlike currentEntity, the snapshot takes the discount, return and grouping
                    ' values whenever the combo has a selection, whatever the checkbox state. With
                    ' no selection, they are set to "".
                    If cmbDiscountItem.SelectedIndex >= 0 Then
                        initialEntity.QBDiscountItemID = cmbDiscountItem.SelectedValue
                    Else
                        initialEntity.QBDiscountItemID = ""
                    End If
                    If cmbReturnItem.SelectedIndex >= 0 Then
                        initialEntity.QBReturnItemID = cmbReturnItem.SelectedValue
                    Else
                        initialEntity.QBReturnItemID = ""
                    End If

                    initialEntity.BreakoutAdultMedical = cbBreakoutAdultMedical.Checked
                    If cmbGroupAdultMedicalBy.SelectedIndex >= 0 Then
                        initialEntity.GroupAdultMedicalBy = cmbGroupAdultMedicalBy.SelectedItem
                    Else
                        initialEntity.GroupAdultMedicalBy = ""
                    End If

                    initialEntity.QBInvAdjustInvAssetAccountID = cmbInvAssetAccount.SelectedValue
                    initialEntity.QBInvAdjustCOGSAccountID = cmbCOGSAccount.SelectedValue
                    If processingBills Then
                        initialEntity.BillLastProcessed = dtBillLastProcessed.Value.Date
                        initialEntity.QBBillAPAccountID = cmbBillAPAccount.SelectedValue
                        initialEntity.QBBillExciseCOGSAccountID = cmbBillExciseCOGSAccount.SelectedValue
                        initialEntity.QBBillShipHandleAccountID = cmbBillShipHandleAccount.SelectedValue
                        initialEntity.BillMeadowIDRefNum = cbBillMeadowIDRefNum.Checked
                        initialEntity.BillUseVendorMap = cbBillUseVendorMap.Checked
                        If processingVendorCredits Then
                            initialEntity.BillCreditLastProcessed = dtBillCreditLastProcessed.Value.Date
                        End If
                    End If
                    If processingCashDrop Then
                        initialEntity.DropLastProcessed = dtDropLastProcessed.Value.Date
                        initialEntity.QBDropClearingAccountID = cmbDropClearingAccount.SelectedValue
                    End If
                    If processingInvAdjustment Then
                        initialEntity.InvAdjustLastProcessed = dtInvAdjustProcessed.Value.Date
                    End If
                End If
                lblStatus.Text = ""
                lblStatus.Refresh()
                txtEntityName.SelectAll()
                txtEntityName.Focus()
            End If
        Else
            ' Nodes at any other level leave all three panels hidden.
            panSharedFolder.Visible = False
            PanQBFiles.Visible = False
            panEntity.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Re-sorts the working list by company name and rebinds it. The listbox then reflects
    ''' additions, edits and removals, and ends with no selection.
    ''' </summary>
    Private Sub ResetQBFilesListbox()
        initializing = True
        If Not qbFileInfoList Is Nothing Then
            qbFileInfoList.Sort(Function(x, y) x.QBCompanyname.CompareTo(y.QBCompanyname))
        End If

        lbQBFiles.DataSource = Nothing
        ' After a removal the list's binding position can lie past its end; Mono selects that
        ' position on rebinding, so the position is brought back into range first.
        If qbFileInfoList IsNot Nothing Then CType(BindingContext(qbFileInfoList), CurrencyManager).Refresh()
        ' Sets DisplayMember and ValueMember after binding, so items show the company name and
        ' SelectedValue yields the file's Id.
        lbQBFiles.DataSource = qbFileInfoList
        lbQBFiles.DisplayMember = "QBCompanyname"
        lbQBFiles.ValueMember = "Id"
        lbQBFiles.SelectedIndex = -1
        initializing = False
    End Sub


    ''' <summary>
    ''' Blanks every QB file edit field, disables Save and Delete, and deselects the listbox, so no
    ''' file is left half-shown.
    ''' </summary>
    Private Sub ClearQBInfoFields()
        txtQBCompanyName.Text = ""
        txtQBPathOrRealm.Text = ""
        txtQBVersion.Text = ""
        TxtAuthTicket.Text = ""
        TxtRefreshToken.Text = ""
        btnSaveQBFiles.Enabled = False
        btnDelete.Enabled = False
        lbQBFiles.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Lets the user pick the shared folder and writes the result to txtSharedFolder. Any error is
    ''' reported in a message box instead of propagating.
    ''' </summary>
    Private Sub btnBrowseSharedFolder_Click(sender As Object, e As EventArgs) Handles btnBrowseSharedFolder.Click
        Try
            defaultSharedFolderPath = ""

            Dim MyDialog As New FolderBrowserDialog
            ' Starts browsing in the directory of qbPathAndFileName when one is known, otherwise
            ' in appFolder.
            If Not String.IsNullOrEmpty(qbPathAndFileName) Then
                MyDialog.SelectedPath = System.IO.Path.GetDirectoryName(qbPathAndFileName)
            Else
                MyDialog.SelectedPath = appFolder
            End If

            Try
                MyDialog.ShowNewFolderButton = True
                Dim RtnVal As DialogResult
                RtnVal = MyDialog.ShowDialog()
                If RtnVal = DialogResult.OK Then
                    defaultSharedFolderPath = MyDialog.SelectedPath
                Else
                    ' Cancelling the dialog keeps the earlier path.
                    defaultSharedFolderPath = txtSharedFolder.Text
                End If
                txtSharedFolder.Text = defaultSharedFolderPath
            Catch ex1 As AccessViolationException
                ' Both inner handlers rethrow a new exception whose message is the original stack
                ' trace. The outer handler's message therefore shows that trace text.
                Throw New Exception(ex1.StackTrace.ToString)
            Catch ex As Exception
                Throw New Exception(ex.StackTrace.ToString)

            End Try

        Catch ex As Exception

            ' An error before the dialog returns leaves defaultSharedFolderPath as "" and
            ' txtSharedFolder unchanged.
            Dim msg As String = "Error browsing for Shared Folder:" & vbLf & vbLf & ex.Message

            System.Windows.Forms.MessageBox.Show(msg, "Browse Directory Error", MessageBoxButtons.OK)

        End Try
    End Sub


End Class
