' Prepares the settings form for one company and fills the vendor and cash-drop cross-reference
' grids that map Meadow values to QuickBooks Online records. LoadSettings sets the title and
' status labels, the shared folder, log retention and last-processed dates, and removes or hides
' entity tabs according to the processing flags. It raises the shared initializing flag while it
' sets control values, and the two grid routines save and restore that flag rather than clearing
' it. Each grid routine sorts a QuickBooks list, puts placeholder entries at its head, binds it to
' a combobox column and fills one row per saved mapping, falling back to the blank-Id placeholder.
Imports System.ComponentModel
Imports System.IO
Imports System.Management
Imports System.Runtime
Imports System.Security.Cryptography.X509Certificates
Imports ZALROVIO.Components.Utility

Imports AppClassHelper.SettingTypes
Imports Intuit.Ipp.Data
Imports QBOnlineHelper

Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' passedComp becomes compName and is shown in the title when not empty; with
    ''' generalSetupComplete False the settings tree is cut back before the rest of the form is set.
    ''' </summary>
    Friend Sub LoadSettings(ByVal passedComp As String, Optional ByVal generalSetupComplete As Boolean = True)

        Try
            compName = passedComp

            ' Gives 1 January of the current year, such as 1 January 2025 when run in 2025; the
            ' day and month are both 01, so the culture's date order cannot change the result.
            defaultProcessDate = CDate("01/01/" + Date.Now.Year.ToString)

            Me.Text = My.Application.Info.Title & " Settings"
            If Not String.IsNullOrEmpty(compName) Then
                Me.Text = Me.Text & " (" & compName & ")"
            End If

            lblStatus.Text = ""
            lblQBFileStatus.Text = ""

            dataChanged = False
            initializing = True

            txtSharedFolder.Text = ""
            ' An empty CommonDataFolder setting falls back to appFolder.
            If String.IsNullOrEmpty(My.Settings.CommonDataFolder) Then
                txtSharedFolder.Text = appFolder
            Else
                txtSharedFolder.Text = My.Settings.CommonDataFolder
            End If

            ' Both loops run from the last index down to 1, so removals do not shift the nodes
            ' still to be visited and index 0 is always kept. Only the first root node stays, and
            ' under it the first child plus any child whose text is "General".
            If generalSetupComplete = False Then
                ' always redo tree view
                Dim i As Integer

                If tvSettings.Nodes.Count > 0 Then
                    For i = tvSettings.Nodes.Count - 1 To 1 Step -1
                        tvSettings.Nodes(i).Remove()
                    Next
                End If

                For i = tvSettings.Nodes(0).Nodes.Count - 1 To 1 Step -1
                    With tvSettings.Nodes(0).Nodes(i)
                        If .Text <> "General" Then
                            .Remove()
                        End If
                    End With
                Next
            End If

            initializing = False
            SetControlsSizeAndLocaton()

            ' A retention of 0 counts as unset and shows the AppMethodHelper.LogFileRetention
            ' value instead.
            If appSettings.LogFileRetention = 0 Then
                txtLogRetention.Text = AppMethodHelper.LogFileRetention.ToString
            Else
                txtLogRetention.Text = appSettings.LogFileRetention.ToString
            End If

            ' -1 marks that no item of the entity or QB file lists has been chosen yet.
            lbEntityLastIndex = -1
            lbQBFileInfoLastIndex = -1

            initializing = True

            dtReceiptLastProcessed.Value = defaultProcessDate

            If processingBills Then
                dtBillLastProcessed.Value = defaultProcessDate
                dtBillCreditLastProcessed.Value = defaultProcessDate

                lblVendorXref.Visible = cbBillUseVendorMap.Checked
                dgvVendorXref.Visible = cbBillUseVendorMap.Checked

            Else
                ' With bills off, the whole Bills tab is taken out of tcEntity; the Cash Drop and
                ' Inventory Adjustment tabs follow the same rule below.
                tcEntity.TabPages.Remove(tcEntityBills)
            End If

            ' Vendor credits share the Bills tab, so when they are off only their label and date
            ' picker are hidden and the tab stays.
            If processingVendorCredits Then
                dtBillCreditLastProcessed.Value = defaultProcessDate
            Else
                lblBillCreditLastProcessed.Visible = False
                dtBillCreditLastProcessed.Visible = False
            End If

            If processingCashDrop Then
                dtDropLastProcessed.Value = defaultProcessDate
            Else
                tcEntity.TabPages.Remove(tcEntityCashDrop)
            End If

            If processingInvAdjustment Then
                dtInvAdjustProcessed.Value = defaultProcessDate
            Else
                tcEntity.TabPages.Remove(tcEntityInvAdjust)
            End If

            'Application Settings
            btnTestAPIConnection.Visible = False

            'QBo File Info
            btnDelete.Enabled = False

            'Entity Mapping
            lnkMapProducts.Enabled = False

            lnkMapPayments.Enabled = False
            lnkMapTaxes.Enabled = False

            initializing = False

            ' Records appFolder as it stood when the form loaded.
            origAppFolder = appFolder

            AdjustControlPositions()

        Catch ex As Exception
            ' An exception skips every later step, so controls further down keep the state they
            ' had, and the message shows only ex.Message.
            MessageBox.Show("Error Initializing AppSettingsTree Form: " & vbLf & vbLf & ex.Message, "Initialize Error", MessageBoxButtons.OK)
        End Try

    End Sub

    Private Sub WaitCursor()
        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        ' DoEvents lets the cursor change paint before the caller starts work on the UI thread;
        ' NormalCursor undoes both settings the same way.
        Application.DoEvents()
    End Sub

    Private Sub NormalCursor()
        Me.UseWaitCursor = False
        Me.Cursor = Cursors.Default
        Application.DoEvents()
    End Sub

    Private Sub SetControlsSizeAndLocaton()
        tvSettings.ExpandAll()
    End Sub

    ''' <summary>
    ''' Binds qbVendorList to the QB Vendor combobox column, whose cells store a Vendor Id and show
    ''' its DisplayName.
    ''' </summary>
    Private Sub SetupVendorXrefGrid()
        Dim vend As Vendor

        'first get the xref list and sort and insert a "blank" at the start and mark as <None>
        If qbVendorList Is Nothing Then
            qbVendorList = New List(Of Vendor)
        End If

        If qbVendorList.Count > 1 Then
            ' Sorting uses String.CompareTo on DisplayName, which is culture-aware and
            ' case-insensitive in ordering.
            qbVendorList.Sort(Function(x As Vendor, y As Vendor) x.DisplayName.CompareTo(y.DisplayName))
        End If

        vend = New Vendor
        vend.Id = ""
        vend.DisplayName = "<None>"
        ' The <None> placeholder with Id "" is added only when there are vendors, so an empty list
        ' yields an empty combobox while cells can still be given "".
        If qbVendorList.Count > 0 Then
            qbVendorList.Insert(0, vend)
        End If

        'next the actual xref list variable
        meadowVendorList = New List(Of MeadowXref)

        ' Columns are created only on the first call; later calls reuse them and the indexes
        ' stored then.
        If dgvVendorXref.Columns.Count = 0 Then
            dgvVendorXref.AutoGenerateColumns = False
            dgvVendorXref.AllowUserToAddRows = False
            dgvVendorXref.AllowUserToDeleteRows = True
            'First the text column - Meadow Data
            CommonMethod.InsertGridTextColumn(dgvVendorXref, 0, "Meadow Vendor", "MeadowVendor",
                                                False, True, 140,
                                                "Fill", "", True, "")

            'Now the combobox column - QBO Data
            CommonMethod.InsertGridComboBoxColumn(dgvVendorXref, 1, "QB Vendor", "QBVendor",
                                                False, True, 30,
                                                "Fill", "", False)

            ' Indexes are looked up by header name after insertion instead of assuming the
            ' positions 0 and 1 passed above.
            meadowVendorIdx = dgvVendorXref.Columns.IndexOf(dgvVendorXref.Columns("Meadow Vendor"))
            qbVendorIdx = dgvVendorXref.Columns.IndexOf(dgvVendorXref.Columns("QB Vendor"))

        End If

        CType(dgvVendorXref.Columns(qbVendorIdx), DataGridViewComboBoxColumn).DisplayMember = "DisplayName"
        CType(dgvVendorXref.Columns(qbVendorIdx), DataGridViewComboBoxColumn).ValueMember = "Id"
        CType(dgvVendorXref.Columns(qbVendorIdx), DataGridViewComboBoxColumn).DataSource = qbVendorList

        ' determine if we just changed the row index to the current record
        Dim orgInit As Boolean

        ' Saving and restoring the flag keeps the caller's value, so a call made during
        ' LoadSettings does not end its initializing phase early.
        orgInit = initializing
        initializing = True

        If meadowVendorList IsNot Nothing AndAlso meadowVendorList.Count > 0 Then
            For Each meadowVendor As MeadowXref In meadowVendorList
                Dim rowIdx As Integer

                rowIdx = dgvVendorXref.Rows.Add()

                dgvVendorXref.Rows(rowIdx).Cells(meadowVendorIdx).Value = meadowVendor.MeadowValue

                'If we have a blank entry, then the selected row will just be 0
                If String.IsNullOrEmpty(meadowVendor.QBListID) Then
                    dgvVendorXref.Rows(rowIdx).Cells(qbVendorIdx).Value = vend.Id
                Else
                    Dim vendorList As IEnumerable(Of Vendor)

                    ' A vendor is chosen only when exactly one has the saved Id; for QBListID "57"
                    ' and one vendor with Id "57" the cell gets "57", while zero or several
                    ' matches give "".
                    vendorList = qbVendorList.Where(Function(x) x.Id = meadowVendor.QBListID)

                    If vendorList.Count = 1 Then
                        dgvVendorXref.Rows(rowIdx).Cells(qbVendorIdx).Value = vendorList.Single.Id
                    Else
                        dgvVendorXref.Rows(rowIdx).Cells(qbVendorIdx).Value = vend.Id
                    End If

                End If

            Next
        Else
            If dgvVendorXref.Rows.Count > 0 Then
                dgvVendorXref.Rows(0).Cells(qbVendorIdx).Value = vend.Id
            End If
        End If

        initializing = orgInit

        ' Leaves no row highlighted after filling.
        dgvVendorXref.ClearSelection()

    End Sub

    Private Sub SetupQBOCashDropXrefGrid()
        Dim acct As Account

        ' first get the xref list and sort and insert a "blank" at the start and mark as <None>
        If qbCashDropAccountList.Count > 1 Then qbCashDropAccountList.Sort(Function(x As Account, y As Account) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))

        ' Two placeholders head the account list when it is not empty: Id "" shown as <None> and
        ' Id "1" shown as <Exclude from Cash Drop>, so they sit at indexes 0 and 1.
        acct = New Account With {.Id = "", .FullyQualifiedName = "<None>"}
        Dim acctNoDrop As New Account With {.Id = "1", .FullyQualifiedName = "<Exclude from Cash Drop>"}
        If qbCashDropAccountList.Count > 0 Then
            qbCashDropAccountList.Insert(0, acct)
            qbCashDropAccountList.Insert(1, acctNoDrop)
        End If

        ' next the actual xref list variable: the saved mappings of the entity picked in lbEntity,
        ' which is bound to entitySettingsList, and none for a new entity.
        meadowCashDropXRefList = If(lbEntity.SelectedIndex >= 0, entitySettingsList(lbEntity.SelectedIndex).CashDropXref, New List(Of MeadowXref))


        ' Allowing added rows keeps the grid's new-row row present, which gives the else branch
        ' below a Rows(0) to set even when no mappings exist.
        dgvDropXref.AllowUserToAddRows = True

        dgvDropXref.AllowUserToDeleteRows = True

        'First the text column - Meadow Data
        CommonMethod.InsertGridTextColumn(dgvDropXref, 0, "Meadow To/From", "MeadowToFrom",
                                            False, True, 140,
                                            "Cell", "", True, "")

        'Now the combobox column - QBO Data
        CommonMethod.InsertGridComboBoxColumn(dgvDropXref, 1, "QB G/L Account", "QBItem",
                                            False, True, 30,
                                            "Fill", "", False)

        ' Indexes come from the header names of the columns inserted just above.
        meadowCashDropToFromIdx = dgvDropXref.Columns.IndexOf(dgvDropXref.Columns("Meadow To/From"))
        qbCashDropAcctIdx = dgvDropXref.Columns.IndexOf(dgvDropXref.Columns("QB G/L Account"))


        CType(dgvDropXref.Columns(qbCashDropAcctIdx), DataGridViewComboBoxColumn).DisplayMember = "FullyQualifiedName"
        CType(dgvDropXref.Columns(qbCashDropAcctIdx), DataGridViewComboBoxColumn).ValueMember = "Id"
        CType(dgvDropXref.Columns(qbCashDropAcctIdx), DataGridViewComboBoxColumn).DataSource = qbCashDropAccountList

        ' determine if we just changed the row index to the current record
        Dim orgInit As Boolean

        orgInit = initializing
        initializing = True

        If meadowCashDropXRefList.Count > 0 Then
            For Each xitem As MeadowXref In meadowCashDropXRefList
                Dim rowIdx As Integer

                rowIdx = dgvDropXref.Rows.Add()

                dgvDropXref.Rows(rowIdx).Cells(meadowCashDropToFromIdx).Value = xitem.MeadowValue

                'If we have a blank entry, then the selected row will just be 0
                If String.IsNullOrEmpty(xitem.QBListID) Then
                    dgvDropXref.Rows(rowIdx).Cells(qbCashDropAcctIdx).Value = acct.Id
                Else
                    Dim dropAcctList As IEnumerable(Of Account)

                    dropAcctList = qbCashDropAccountList.Where(Function(x) x.Id = xitem.QBListID)

                    ' Same rule as the vendor grid: one account with the saved Id is selected, and
                    ' otherwise the cell falls back to the <None> Id "".
                    If dropAcctList.Count = 1 Then
                        dgvDropXref.Rows(rowIdx).Cells(qbCashDropAcctIdx).Value = dropAcctList.Single.Id
                    Else
                        dgvDropXref.Rows(rowIdx).Cells(qbCashDropAcctIdx).Value = acct.Id
                    End If

                End If

            Next

        Else
            ' With no saved mappings, the first row, which is the new-row row here, starts on
            ' <None>.
            dgvDropXref.Rows(0).Cells(qbCashDropAcctIdx).Value = acct.Id

        End If

        initializing = orgInit
        dgvDropXref.ClearSelection()

    End Sub

End Class
