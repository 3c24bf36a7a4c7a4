' Handlers behind the entity settings panel of the settings form. Most handlers copy a control's
' value into currentEntity only when the initializing flag is clear, and many also show or hide
' dependent controls. panEntity_Validating compares initialEntity with currentEntity, including
' six cross-reference lists compared one element at a time; if anything differs it asks whether to
' add or update, validates, replaces the entry in entitySettingsList, re-sorts, resets the panel
' and saves. Changing the QuickBooks file combo switches AppMethodHelper.ActiveQBORealmID, carries
' that file's stored tokens through UpdateQBOControls and writes the application settings XML into
' the shared folder.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Windows.Forms
Imports QBOnlineHelper
Imports MeadowAPIHelper
Imports APIHelper

Partial Public Class AppSettingsTree
    Inherits Form


    ''' <summary>
    ''' Runs when focus leaves the entity panel. The result starts from a comparison of the two
    ''' entities with the six cross-reference list names excluded; each list is then checked on its
    ''' own in the same order, and each block runs only while no difference has been found. When
    ''' everything matches, nothing happens and focus leaves freely. The Add/Update button caption
    ''' decides both the wording of the prompt and whether the selected entry is replaced or a new
    ''' one is appended.
    ''' </summary>
    Private Sub panEntity_Validating(sender As Object, e As CancelEventArgs) Handles panEntity.Validating
        Dim bolCompareEntities As Boolean = False
        Dim strOperation As String = ""

        ' The caption is the only signal of whether the panel holds a new entity or an existing
        ' one. It is reused at the save step below.
        If btnEntityAddUpdate.Text = "Add" Then
            strOperation = "add"
        Else
            strOperation = "update"
        End If

        ' These six lists are handled by the blocks below, because their order can differ between
        ' the two entities without the content having changed.
        Dim ignoredObjectList As New List(Of String)
        ignoredObjectList.Add("ProductXref")
        ignoredObjectList.Add("PaymentItemXref")
        ignoredObjectList.Add("TaxItemXref")
        ignoredObjectList.Add("VendorXref")
        ignoredObjectList.Add("CashDropXref")
        ignoredObjectList.Add("InvAdjustXref")

        bolCompareEntities = AppMethodHelper.CompareObjects(initialEntity, currentEntity, ignoredObjectList)

        If bolCompareEntities Then
            ' Rules for a list pair: both Nothing counts as equal, and Nothing against an empty
            ' list also counts as equal. Nothing against a list with items counts as changed, as
            ' do two lists of different length. Otherwise the lists are sorted and compared pair
            ' by pair.
            If initialEntity.ProductXref Is Nothing AndAlso currentEntity.ProductXref Is Nothing Then
                'They match perfectly, do nothing
            ElseIf initialEntity.ProductXref Is Nothing Or currentEntity.ProductXref Is Nothing Then
                If initialEntity.ProductXref Is Nothing Then
                    If currentEntity.ProductXref.Count > 0 Then
                        bolCompareEntities = False
                    End If
                Else
                    If initialEntity.ProductXref.Count > 0 Then
                        bolCompareEntities = False
                    End If
                End If
            Else
                If initialEntity.ProductXref.Count <> currentEntity.ProductXref.Count Then
                    bolCompareEntities = False
                Else
                    ' Both lists are sorted in place on the trimmed, upper-cased MeadowValue, so
                    ' order alone never counts as a change. For example, [B, A] against [a, B]
                    ' both become A, B before the pairwise compare. This also reorders the lists
                    ' held by initialEntity and currentEntity.
                    initialEntity.ProductXref.Sort(Function(x, y) x.MeadowValue.Trim.ToUpper.CompareTo(y.MeadowValue.Trim.ToUpper))
                    currentEntity.ProductXref.Sort(Function(x, y) x.MeadowValue.Trim.ToUpper.CompareTo(y.MeadowValue.Trim.ToUpper))
                    For itemIx As Integer = 0 To initialEntity.ProductXref.Count - 1
                        ' Each iteration overwrites the flag, and Exit For stops on the first
                        ' false. The flag therefore ends true only if every pair matched.
                        bolCompareEntities = AppMethodHelper.CompareObjects(initialEntity.ProductXref(itemIx), currentEntity.ProductXref(itemIx), Nothing)
                        If Not bolCompareEntities Then Exit For        'we've found a difference, we're done
                    Next
                End If
            End If
        End If

        If bolCompareEntities Then
            ' Same Nothing, empty, count and sorted pairwise rules as for ProductXref, applied to
            ' PaymentItemXref.
            If initialEntity.PaymentItemXref Is Nothing AndAlso currentEntity.PaymentItemXref Is Nothing Then
                'They match perfectly, do nothing
            ElseIf initialEntity.PaymentItemXref Is Nothing Or currentEntity.PaymentItemXref Is Nothing Then
                If initialEntity.PaymentItemXref Is Nothing Then
                    If currentEntity.PaymentItemXref.Count > 0 Then
                        bolCompareEntities = False
                    End If
                Else
                    If initialEntity.PaymentItemXref.Count > 0 Then
                        bolCompareEntities = False
                    End If
                End If
            Else
                If initialEntity.PaymentItemXref.Count <> currentEntity.PaymentItemXref.Count Then
                    bolCompareEntities = False
                Else
                    ' The in-place sort makes the pairwise compare ignore order, and it leaves
                    ' both entities' lists reordered.
                    initialEntity.PaymentItemXref.Sort(Function(x, y) x.MeadowValue.Trim.ToUpper.CompareTo(y.MeadowValue.Trim.ToUpper))
                    currentEntity.PaymentItemXref.Sort(Function(x, y) x.MeadowValue.Trim.ToUpper.CompareTo(y.MeadowValue.Trim.ToUpper))
                    For itemIx As Integer = 0 To initialEntity.PaymentItemXref.Count - 1
                        bolCompareEntities = AppMethodHelper.CompareObjects(initialEntity.PaymentItemXref(itemIx), currentEntity.PaymentItemXref(itemIx), Nothing)
                        If Not bolCompareEntities Then Exit For        'we've found a difference, we're done
                    Next
                End If
            End If
        End If

        If bolCompareEntities Then
            ' Same rules applied to TaxItemXref.
            If initialEntity.TaxItemXref Is Nothing AndAlso currentEntity.TaxItemXref Is Nothing Then
                'They match perfectly, do nothing
            ElseIf initialEntity.TaxItemXref Is Nothing Or currentEntity.TaxItemXref Is Nothing Then
                If initialEntity.TaxItemXref Is Nothing Then
                    If currentEntity.TaxItemXref.Count > 0 Then
                        bolCompareEntities = False
                    End If
                Else
                    If initialEntity.TaxItemXref.Count > 0 Then
                        bolCompareEntities = False
                    End If
                End If
            Else
                If initialEntity.TaxItemXref.Count <> currentEntity.TaxItemXref.Count Then
                    bolCompareEntities = False
                Else
                    ' The sort key is the trimmed, upper-cased MeadowValue, so order differences
                    ' are ignored.
                    initialEntity.TaxItemXref.Sort(Function(x, y) x.MeadowValue.Trim.ToUpper.CompareTo(y.MeadowValue.Trim.ToUpper))
                    currentEntity.TaxItemXref.Sort(Function(x, y) x.MeadowValue.Trim.ToUpper.CompareTo(y.MeadowValue.Trim.ToUpper))
                    For itemIx As Integer = 0 To initialEntity.TaxItemXref.Count - 1
                        bolCompareEntities = AppMethodHelper.CompareObjects(initialEntity.TaxItemXref(itemIx), currentEntity.TaxItemXref(itemIx), Nothing)
                        If Not bolCompareEntities Then Exit For        'we've found a difference, we're done
                    Next
                End If
            End If
        End If

        If bolCompareEntities Then
            ' Same rules applied to VendorXref.
            If initialEntity.VendorXref Is Nothing AndAlso currentEntity.VendorXref Is Nothing Then
                'They match perfectly, do nothing
            ElseIf initialEntity.VendorXref Is Nothing Or currentEntity.VendorXref Is Nothing Then
                If initialEntity.VendorXref Is Nothing Then
                    If currentEntity.VendorXref.Count > 0 Then
                        bolCompareEntities = False
                    End If
                Else
                    If initialEntity.VendorXref.Count > 0 Then
                        bolCompareEntities = False
                    End If
                End If
            Else
                If initialEntity.VendorXref.Count <> currentEntity.VendorXref.Count Then
                    bolCompareEntities = False
                Else
                    ' Sorting both lists first lines up matching entries, so order differences are
                    ' ignored.
                    initialEntity.VendorXref.Sort(Function(x, y) x.MeadowValue.Trim.ToUpper.CompareTo(y.MeadowValue.Trim.ToUpper))
                    currentEntity.VendorXref.Sort(Function(x, y) x.MeadowValue.Trim.ToUpper.CompareTo(y.MeadowValue.Trim.ToUpper))
                    For itemIx As Integer = 0 To initialEntity.VendorXref.Count - 1
                        bolCompareEntities = AppMethodHelper.CompareObjects(initialEntity.VendorXref(itemIx), currentEntity.VendorXref(itemIx), Nothing)
                        If Not bolCompareEntities Then Exit For        'we've found a difference, we're done
                    Next
                End If
            End If
        End If

        If bolCompareEntities Then
            ' Same rules applied to CashDropXref.
            If initialEntity.CashDropXref Is Nothing AndAlso currentEntity.CashDropXref Is Nothing Then
                'They match perfectly, do nothing
            ElseIf initialEntity.CashDropXref Is Nothing Or currentEntity.CashDropXref Is Nothing Then
                If initialEntity.CashDropXref Is Nothing Then
                    If currentEntity.CashDropXref.Count > 0 Then
                        bolCompareEntities = False
                    End If
                Else
                    If initialEntity.CashDropXref.Count > 0 Then
                        bolCompareEntities = False
                    End If
                End If
            Else
                If initialEntity.CashDropXref.Count <> currentEntity.CashDropXref.Count Then
                    bolCompareEntities = False
                Else
                    ' The in-place sort aligns entries before the element-by-element compare.
                    initialEntity.CashDropXref.Sort(Function(x, y) x.MeadowValue.Trim.ToUpper.CompareTo(y.MeadowValue.Trim.ToUpper))
                    currentEntity.CashDropXref.Sort(Function(x, y) x.MeadowValue.Trim.ToUpper.CompareTo(y.MeadowValue.Trim.ToUpper))
                    For itemIx As Integer = 0 To initialEntity.CashDropXref.Count - 1
                        bolCompareEntities = AppMethodHelper.CompareObjects(initialEntity.CashDropXref(itemIx), currentEntity.CashDropXref(itemIx), Nothing)
                        If Not bolCompareEntities Then Exit For        'we've found a difference, we're done
                    Next
                End If
            End If
        End If

        If bolCompareEntities Then
            ' Same rules applied to InvAdjustXref, which is the last list checked.
            If initialEntity.InvAdjustXref Is Nothing AndAlso currentEntity.InvAdjustXref Is Nothing Then
                'They match perfectly, do nothing
            ElseIf initialEntity.InvAdjustXref Is Nothing Or currentEntity.InvAdjustXref Is Nothing Then
                If initialEntity.InvAdjustXref Is Nothing Then
                    If currentEntity.InvAdjustXref.Count > 0 Then
                        bolCompareEntities = False
                    End If
                Else
                    If initialEntity.InvAdjustXref.Count > 0 Then
                        bolCompareEntities = False
                    End If
                End If
            Else
                If initialEntity.InvAdjustXref.Count <> currentEntity.InvAdjustXref.Count Then
                    bolCompareEntities = False
                Else
                    ' Both lists are sorted in place on the same key before comparing.
                    initialEntity.InvAdjustXref.Sort(Function(x, y) x.MeadowValue.Trim.ToUpper.CompareTo(y.MeadowValue.Trim.ToUpper))
                    currentEntity.InvAdjustXref.Sort(Function(x, y) x.MeadowValue.Trim.ToUpper.CompareTo(y.MeadowValue.Trim.ToUpper))
                    For itemIx As Integer = 0 To initialEntity.InvAdjustXref.Count - 1
                        bolCompareEntities = AppMethodHelper.CompareObjects(initialEntity.InvAdjustXref(itemIx), currentEntity.InvAdjustXref(itemIx), Nothing)
                        If Not bolCompareEntities Then Exit For        'we've found a difference, we're done
                    Next
                End If
            End If
        End If

        If bolCompareEntities = False Then
            ' Answering No discards the edits through ResetEntity. Answering Yes saves only if
            ' ValidateSettings returns an empty or Nothing message.
            If MessageBox.Show("Entity changes have been made. Do you want to " & strOperation & "  the changes?", "Unsaved changes", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                Dim strError As String = ValidateSettings("Entity")
                If String.IsNullOrEmpty(strError) Then
                    ' For an update, the old entry is removed by the list box's selected index
                    ' before the edited entity is appended. This relies on lbEntity's order
                    ' matching entitySettingsList, which the sort and ResetEntityListbox below
                    ' keep in step.
                    If btnEntityAddUpdate.Text = "Update" Then
                        entitySettingsList.RemoveAt(lbEntity.SelectedIndex)
                    End If

                    ' A new entity, or one whose Id is empty, gets a fresh Guid before it is
                    ' stored.
                    If currentEntity.Id Is Nothing OrElse currentEntity.Id = Guid.Empty Then currentEntity.Id = Guid.NewGuid
                    currentEntity.PartialEntityData = False

                    entitySettingsList.Add(currentEntity)
                    ' Keeping the list sorted by EntityName is what lets the list box index line
                    ' up with the list position on the next update.
                    entitySettingsList.Sort(Function(x, y) x.EntityName.CompareTo(y.EntityName))

                    ' The list box is rebuilt first, then the panel is cleared, then the settings
                    ' are persisted.
                    ResetEntityListbox()
                    ResetEntity()
                    SaveSettings()
                Else
                    MessageBox.Show("Please correct the following validation issues:" & vbLf & vbLf & strError)
                    ' Cancelling the event keeps focus in the panel until the validation problems
                    ' are fixed or the user declines to save.
                    e.Cancel = True
                End If
            Else
                ResetEntity()
            End If
        End If

    End Sub

    ''' <summary>
    ''' An empty box is allowed. Any other text must parse as an integer of at least 1, so "0", "-3"
    ''' and "abc" are rejected, while " 12 " is accepted.
    ''' </summary>
    Private Sub txtMeadowID_Validating(sender As Object, e As CancelEventArgs) Handles txtMeadowID.Validating
        Dim intMeadowID As Integer = 0
        If Not String.IsNullOrEmpty(txtMeadowID.Text.Trim) Then
            If Integer.TryParse(txtMeadowID.Text.Trim, intMeadowID) Then
                If intMeadowID < 1 Then
                    MessageBox.Show("The Meadow ID must be greater than 0", "Invalid Meadow ID", MessageBoxButtons.OK)
                    e.Cancel = True
                End If
            Else
                MessageBox.Show("The Meadow ID must be an integer", "Invalid Meadow ID", MessageBoxButtons.OK)
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' WinForms raises Validated only when Validating was not cancelled, so the text here is empty
    ''' or a positive integer.
    ''' </summary>
    Private Sub txtMeadowID_Validated(sender As Object, e As EventArgs) Handles txtMeadowID.Validated
        If Not String.IsNullOrEmpty(txtMeadowID.Text.Trim) Then
            'We've already done the validation in the previous routine
            txtMeadowID.Text = CInt(txtMeadowID.Text).ToString
        End If
        currentEntity.MeadowID = txtMeadowID.Text
    End Sub

    ''' <summary>
    ''' While initializing, the key is not written to the entity, but the test button visibility is
    ''' still recomputed.
    ''' </summary>
    Private Sub txtAPIClientKey_TextChanged(sender As Object, e As EventArgs) Handles txtAPIClientKey.TextChanged
        If Not initializing Then
            currentEntity.MeadowAPIClientKey = txtAPIClientKey.Text.Trim
        End If
        UpdateMeadowTestButton()
    End Sub

    ''' <summary>
    ''' During initialization the test button is always shown. Otherwise it is shown only when the
    ''' client key box holds non-blank text.
    ''' </summary>
    Private Sub UpdateMeadowTestButton()
        Dim bolTestAvailable As Boolean = True

        If Not initializing Then
            If String.IsNullOrEmpty(txtAPIClientKey.Text.Trim) Then
                bolTestAvailable = False
            End If
        End If

        If bolTestAvailable Then
            btnTestAPIConnection.Visible = True
        Else
            btnTestAPIConnection.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Like the other simple handlers below, this one skips the write while initializing is set.
    ''' Loading controls from an entity therefore does not change the entity.
    ''' </summary>
    Private Sub cbExciseInCOGS_CheckedChanged(sender As Object, e As EventArgs) Handles cbExciseInCOGS.CheckedChanged
        If Not initializing Then
            currentEntity.ExciseInCOGS = cbExciseInCOGS.Checked
        End If
    End Sub

    ''' <summary>
    ''' Switching the selected QuickBooks file closes the previous active realm, reloads the
    ''' dependent controls and records the new realm as active. Nothing runs while initializing.
    ''' </summary>
    Private Sub cmbEntityQBFile_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEntityQBFile.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBRealmID = cmbEntityQBFile.SelectedValue

            ' The "closing" status is shown only when a different realm was active. Selecting the
            ' already-active realm skips this step.
            If Not currentEntity.QBRealmID.Equals(AppMethodHelper.ActiveQBORealmID) Then
                If Not String.IsNullOrEmpty(AppMethodHelper.ActiveQBORealmID) Then

                    lblQBFileStatus.ForeColor = Color.Red
                    lblQBFileStatus.Text = "Closing Connection to " & System.IO.Path.GetFileName(AppMethodHelper.ActiveQBORealmID)
                    ' Refresh forces the label to repaint at once, because the handler keeps the
                    ' UI thread busy until it returns.
                    lblQBFileStatus.Refresh()

                    AppMethodHelper.ActiveQBORealmID = ""

                    lblQBFileStatus.Text = "Not Connected"
                    lblQBFileStatus.Refresh()

                End If
            End If

            ' An empty selected value means the combo was cleared, so the whole panel is reset
            ' instead of loading a file.
            If String.IsNullOrEmpty(cmbEntityQBFile.SelectedValue) Then
                'We've reset the entity and are clearing it
                ResetEntity()
            Else
                Dim curAuthTicket As New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo
                curAuthTicket.realmId = cmbEntityQBFile.SelectedItem.QBPathOrRealm
                ' The query is deferred, so each Count and Single call re-enumerates
                ' QBOFileInfoList. Tokens are copied only on exactly one match, which also keeps
                ' Single from throwing on zero or several matches.
                Dim curQBFileInfo = From MeadowFileInfo In AppMethodHelper.appSettings.QBOFileInfoList Where MeadowFileInfo.QBPathOrRealm = curAuthTicket.realmId

                If curQBFileInfo.Count = 1 Then
                    curAuthTicket.refreshToken = curQBFileInfo.Single.RefreshToken
                    curAuthTicket.authTicket = curQBFileInfo.Single.AuthTicket
                End If

                ' The controls tied to the selected file are refreshed before the stored tokens
                ' are written back.
                UpdateQBOControls(Nothing)

                If curQBFileInfo.Count = 1 Then
                    curQBFileInfo.Single.RefreshToken = curAuthTicket.refreshToken
                    curQBFileInfo.Single.AuthTicket = curAuthTicket.authTicket

                    ' The settings file path is the shared-folder text box joined with the
                    ' application's product name plus ".XML". That path is stored in
                    ' AppMethodHelper before saving.
                    AppMethodHelper.strXMLAppSettingsFullFileName = System.IO.Path.Combine(txtSharedFolder.Text, My.Application.Info.ProductName & ".XML")
                    Try
                        AppMethodHelper.appSettings.Save(AppMethodHelper.strXMLAppSettingsFullFileName)
                    Catch ex As Exception
                        Dim strMessage As String = "Error saving the updated Settings data" & vbLf & vbLf

                        ' The inner exception's message and stack trace are shown when present,
                        ' because they usually carry the real cause of a save failure.
                        If ex.InnerException Is Nothing Then
                            strMessage &= ex.Message & vbLf & vbLf & ex.StackTrace
                        Else
                            strMessage &= ex.InnerException.Message & vbLf & vbLf & ex.InnerException.StackTrace
                        End If

                        MessageBox.Show(strMessage, "Settings File Save Error",
                                   MessageBoxButtons.OK)
                    End Try
                End If
            End If

            ' This runs in both branches, so after a reset the active realm follows whatever
            ' QBRealmID currentEntity then holds.
            AppMethodHelper.ActiveQBORealmID = currentEntity.QBRealmID
        End If
    End Sub

    Private Sub cmbQBClass_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbQBClass.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBClassID = cmbQBClass.SelectedValue
        End If
    End Sub

    Private Sub cmbQBDepartment_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbQBDepartment.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBDepartmentID = cmbQBDepartment.SelectedValue
        End If
    End Sub

    Private Sub dtReceiptLastProcessed_ValueChanged(sender As Object, e As EventArgs) Handles dtReceiptLastProcessed.ValueChanged
        If Not initializing Then
            ' Only the date part is stored. A picker value of 3:45 PM on a given day is saved as
            ' midnight of that day. The other last-processed pickers below follow the same rule.
            currentEntity.ReceiptLastProcessed = (dtReceiptLastProcessed.Value).Date
        End If
    End Sub

    Private Sub dtBillLastProcessed_ValueChanged(sender As Object, e As EventArgs) Handles dtBillLastProcessed.ValueChanged
        If Not initializing Then
            currentEntity.BillLastProcessed = (dtBillLastProcessed.Value).Date
        End If
    End Sub

    Private Sub dtBillCreditLastProcessed_ValueChanged(sender As Object, e As EventArgs) Handles dtBillCreditLastProcessed.ValueChanged
        If Not initializing Then
            currentEntity.BillCreditLastProcessed = (dtBillCreditLastProcessed.Value).Date
        End If
    End Sub
    Private Sub dtDropLastProcessed_ValueChanged(sender As Object, e As EventArgs) Handles dtDropLastProcessed.ValueChanged
        If Not initializing Then
            currentEntity.DropLastProcessed = (dtDropLastProcessed.Value).Date
        End If
    End Sub

    Private Sub dtInvAdjustProcessed_ValueChanged(sender As Object, e As EventArgs) Handles dtInvAdjustProcessed.ValueChanged
        If Not initializing Then
            currentEntity.InvAdjustLastProcessed = (dtInvAdjustProcessed.Value).Date
        End If
    End Sub

    Private Sub cmbSalesRecCustomer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSalesRecCustomer.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBReceiptCustomerItemID = cmbSalesRecCustomer.SelectedValue
        End If
    End Sub

    Private Sub cmbSubtotalItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSubtotalItem.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBSubtotalItemID = cmbSubtotalItem.SelectedValue
        End If
    End Sub

    Private Sub cmbLoyaltyItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLoyaltyItem.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBLoyaltyItemID = cmbLoyaltyItem.SelectedValue
        End If
    End Sub

    Private Sub cmbFeesItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFeesItem.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBFeesItemID = cmbFeesItem.SelectedValue
        End If
    End Sub
    Private Sub cmbCreditItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCreditItem.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBCreditItemID = cmbCreditItem.SelectedValue
        End If
    End Sub

    Private Sub cmbAdjustmentItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAdjustmentItem.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBAdjustmentItemID = cmbAdjustmentItem.SelectedValue
        End If
    End Sub

    ''' <summary>
    ''' This handler is wired to cmbTotalSalesOffestItem and fills QBTotalSalesOffsetItemID.
    ''' </summary>
    Private Sub cmbSalesTaxOffestItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTotalSalesOffestItem.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBTotalSalesOffsetItemID = cmbTotalSalesOffestItem.SelectedValue
        End If
    End Sub

    ''' <summary>
    ''' Unchecking clears both the interval text and the stored interval to 0. The interval label
    ''' and box are then shown only while the option is checked.
    ''' </summary>
    Private Sub cbDebitRoundUp_CheckedChanged(sender As Object, e As EventArgs) Handles cbDebitRoundUp.CheckedChanged
        If Not initializing Then
            If Not cbDebitRoundUp.Checked Then
                txtDebitRoundUpInterval.Text = ""
                currentEntity.DebitRoundUpInterval = 0
            End If

            currentEntity.DebitRoundUp = cbDebitRoundUp.Checked
            lblDebitRoundUpInterval.Visible = cbDebitRoundUp.Checked
            txtDebitRoundUpInterval.Visible = cbDebitRoundUp.Checked
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the Meadow ID box: empty is allowed, otherwise the text must be an integer of
    ''' at least 1.
    ''' </summary>
    Private Sub txtDebitRoundUpInterval_Validating(sender As Object, e As CancelEventArgs) Handles txtDebitRoundUpInterval.Validating
        Dim intRoundUp As Integer = 0

        If Not String.IsNullOrEmpty(txtDebitRoundUpInterval.Text.Trim) Then
            If Integer.TryParse(txtDebitRoundUpInterval.Text.Trim, intRoundUp) Then
                If intRoundUp < 1 Then
                    MessageBox.Show("The Debit Round Up Interval must be greater than 0", "Invalid Debit Round Up", MessageBoxButtons.OK)
                    e.Cancel = True
                End If
            Else
                MessageBox.Show("The Debit Round Up Interval must be an integer", "Invalid Debit Round Up", MessageBoxButtons.OK)
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empty text becomes "0", so a cleared box stores an interval of 0. Other text is normalised,
    ''' so "05" becomes "5" before it is assigned to DebitRoundUpInterval.
    ''' </summary>
    Private Sub txtDebitRoundUpInterval_Validated(sender As Object, e As EventArgs) Handles txtDebitRoundUpInterval.Validated
        If Not String.IsNullOrEmpty(txtDebitRoundUpInterval.Text.Trim) Then
            'We've already done the validation in the previous routine
            txtDebitRoundUpInterval.Text = CInt(txtDebitRoundUpInterval.Text).ToString
        Else
            txtDebitRoundUpInterval.Text = "0"
        End If

        currentEntity.DebitRoundUpInterval = txtDebitRoundUpInterval.Text
    End Sub

    ''' <summary>
    ''' Turning the option on with no discount items in qbDiscountItemList is refused. Setting
    ''' Checked back to False re-raises this handler, which runs the unchecked path once more.
    ''' </summary>
    Private Sub cbShowDiscount_CheckedChanged(sender As Object, e As EventArgs) Handles cbShowDiscount.CheckedChanged
        If Not initializing Then
            If qbDiscountItemList.Count = 0 And cbShowDiscount.Checked Then
                cbShowDiscount.Checked = False
                MessageBox.Show("Discounts cannot be shown." & vbLf & "QuickBooks does not have an active Discount item.", "Show Discounts", MessageBoxButtons.OK)
            End If

            If cbShowDiscount.Checked = False Then
                ' Setting the index raises cmbDiscountItem_SelectedIndexChanged, which stores that
                ' row's value. The empty assignment after it must come second so the stored ID
                ' ends empty. Index 0 requires the combo to hold at least one row.
                cmbDiscountItem.SelectedIndex = 0
                currentEntity.QBDiscountItemID = ""
            End If

            currentEntity.ShowDiscount = cbShowDiscount.Checked
            lblDiscountItem.Visible = cbShowDiscount.Checked
            cmbDiscountItem.Visible = cbShowDiscount.Checked
        End If
    End Sub

    ''' <summary>
    ''' A selected index of -1, meaning no row is selected, stores an empty ID rather than the
    ''' combo's SelectedValue.
    ''' </summary>
    Private Sub cmbDiscountItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDiscountItem.SelectedIndexChanged
        If Not initializing Then
            If cmbDiscountItem.SelectedIndex >= 0 Then
                currentEntity.QBDiscountItemID = cmbDiscountItem.SelectedValue
            Else
                currentEntity.QBDiscountItemID = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the discount handler, using qbReturnItemList and the return item combo.
    ''' </summary>
    Private Sub cbShowReturn_CheckedChanged(sender As Object, e As EventArgs) Handles cbShowReturn.CheckedChanged
        If Not initializing Then
            If qbReturnItemList.Count = 0 And cbShowReturn.Checked Then
                cbShowReturn.Checked = False
                MessageBox.Show("Returns cannot be shown." & vbLf & "QuickBooks does not have an active Other Charge item.", "Show Returns", MessageBoxButtons.OK)
            End If

            If cbShowReturn.Checked = False Then
                ' The empty ID is assigned after the index change so that the handler raised by
                ' the index change cannot leave an ID behind.
                cmbReturnItem.SelectedIndex = 0
                currentEntity.QBReturnItemID = ""
            End If

            currentEntity.ShowReturn = cbShowReturn.Checked
            lblReturnItem.Visible = cbShowReturn.Checked
            cmbReturnItem.Visible = cbShowReturn.Checked
        End If
    End Sub

    ''' <summary>
    ''' An index of -1 stores an empty return item ID.
    ''' </summary>
    Private Sub cmbReturnItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbReturnItem.SelectedIndexChanged
        If Not initializing Then
            If cmbReturnItem.SelectedIndex >= 0 Then
                currentEntity.QBReturnItemID = cmbReturnItem.SelectedValue
            Else
                currentEntity.QBReturnItemID = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' The account combos are enabled from the checkbox state even during initialization, so
    ''' loading an entity also syncs them. When detailed sales COGS is on, both the inventory asset
    ''' and COGS account combos are disabled.
    ''' </summary>
    Private Sub cbDetailSalesCOGS_CheckedChanged(sender As Object, e As EventArgs) Handles cbDetailSalesCOGS.CheckedChanged
        If Not initializing Then
            currentEntity.DetailSalesCOGS = cbDetailSalesCOGS.Checked
            cmbInvAssetAccount.Enabled = False
        End If

        cmbInvAssetAccount.Enabled = Not cbDetailSalesCOGS.Checked
        cmbCOGSAccount.Enabled = Not cbDetailSalesCOGS.Checked
    End Sub

    ''' <summary>
    ''' Unchecking sets the index to -1, which raises the group-by handler with no selected item.
    ''' The empty string written afterwards leaves GroupAdultMedicalBy empty.
    ''' </summary>
    Private Sub cbBreakoutAdultMedical_CheckedChanged(sender As Object, e As EventArgs) Handles cbBreakoutAdultMedical.CheckedChanged
        If Not initializing Then
            If cbBreakoutAdultMedical.Checked = False Then
                cmbGroupAdultMedicalBy.SelectedIndex = -1
                currentEntity.GroupAdultMedicalBy = ""
            End If

            currentEntity.BreakoutAdultMedical = cbBreakoutAdultMedical.Checked
            lblMedicalGroupBy.Visible = cbBreakoutAdultMedical.Checked
            cmbGroupAdultMedicalBy.Visible = cbBreakoutAdultMedical.Checked
        End If
    End Sub

    ''' <summary>
    ''' This stores the selected item itself, not a SelectedValue as the other combos do. With no
    ''' selection it stores Nothing.
    ''' </summary>
    Private Sub cmbGroupAdultMedicalBy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbGroupAdultMedicalBy.SelectedIndexChanged
        If Not initializing Then
            currentEntity.GroupAdultMedicalBy = cmbGroupAdultMedicalBy.SelectedItem
        End If
    End Sub

    Private Sub cmbBillAPAccount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBillAPAccount.SelectedIndexChanged
        If Not initializing Then
            currentEntity.QBBillAPAccountID = cmbBillAPAccount.SelectedValue
        End If
    End Sub

End Class
