' Handles two events of the settings form: choosing an entity in the list box, and adding a
' QuickBooks Online company by signing in. Choosing an entity copies that entity's stored settings
' into the form's controls and checks its Meadow API key. It then connects to the entity's
' QuickBooks Online realm using the tokens stored in appSettings, and saves any refreshed tokens
' back to the settings XML. Form-wide state ties the steps together: the initializing flag,
' lbEntityLastIndex, and the QBORealmID and ActiveQBORealmID values. Signing in reads the
' company's CompanyInfo and hands it to UpdateOnLineScreenFields, unless that realm is already in
' qbFileInfoList.
Imports System.IO
Imports APIHelper
Imports QBOnlineHelper
Imports MeadowAPIHelper
Imports Intuit.Ipp.Data

Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    Private Async Sub lbEntity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lbEntity.SelectedIndexChanged
        ' The flag lets the code change SelectedIndex itself without this handler running again,
        ' as the cancel branch below does.
        If initializing = True Then Exit Sub
        ' Warns when a new entity is being entered (the button reads "Add" and is enabled) or when
        ' the selection moves away from an earlier pick. The value -1 marks the first selection,
        ' which never prompts unless an Add is pending.
        If (btnEntityAddUpdate.Enabled And btnEntityAddUpdate.Text = "Add") Or (lbEntityLastIndex <> lbEntity.SelectedIndex And lbEntityLastIndex <> -1) Then
            If MessageBox.Show("Any unsaved changes will be lost.", "Lost Data", MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.Cancel Then
                initializing = True
                ' On Cancel, the previous index is restored while the flag is raised, so the
                ' restore does not prompt again or reload anything.
                lbEntity.SelectedIndex = lbEntityLastIndex
                initializing = False
                Exit Sub
            End If
        End If
        ' Runs on every selection that gets past the prompt, even when the same item is picked
        ' again and nothing else is loaded.
        Call EmptyLists()
        If lbEntityLastIndex <> lbEntity.SelectedIndex Then
            ' When the name box already shows this entity, ignoring case and surrounding spaces,
            ' the fields are not reloaded.
            If lbEntity.Text.ToUpper = txtEntityName.Text.Trim.ToUpper Then
            Else
                txtEntityName.Text = lbEntity.Text
                ' A deferred query. Each Count or Single call below scans entitySettingsList
                ' again.
                Dim oMeadowEntities = From x In entitySettingsList
                                          Where x.EntityName = lbEntity.Text

                ' Fields load only for exactly one match. With no match or a duplicate name, only
                ' the name box has changed.
                If oMeadowEntities.Count = 1 Then
                    initializing = True
                    ' Nullable settings map to empty text or an unchecked box. This keeps blank
                    ' values from an older settings file from throwing when they reach a control.
                    If oMeadowEntities.Single.Id Is Nothing Then
                        lblEntityID.Text = ""
                    Else
                        lblEntityID.Text = oMeadowEntities.Single.Id.ToString
                    End If
                    If String.IsNullOrEmpty(oMeadowEntities.Single.MeadowID) Then
                        txtMeadowID.Text = ""
                    Else
                        txtMeadowID.Text = oMeadowEntities.Single.MeadowID
                    End If
                    If String.IsNullOrEmpty(oMeadowEntities.Single.MeadowAPIClientKey) Then
                        txtAPIClientKey.Text = ""
                    Else
                        txtAPIClientKey.Text = oMeadowEntities.Single.MeadowAPIClientKey
                    End If
                    If oMeadowEntities.Single.ExciseInCOGS Is Nothing Then
                        cbExciseInCOGS.Checked = False
                    Else
                        cbExciseInCOGS.Checked = oMeadowEntities.Single.ExciseInCOGS
                    End If

                    If oMeadowEntities.Single.QBRealmID IsNot Nothing Then
                        cmbEntityQBFile.SelectedValue = oMeadowEntities.Single.QBRealmID
                    End If
                    ' Date.MinValue means never processed, so the picker shows defaultProcessDate
                    ' instead.
                    If oMeadowEntities.Single.ReceiptLastProcessed = Date.MinValue Then
                        dtReceiptLastProcessed.Value = defaultProcessDate
                    Else
                        dtReceiptLastProcessed.Value = oMeadowEntities.Single.ReceiptLastProcessed
                    End If
                    ' Bill dates and options load only when bill processing is on. Otherwise those
                    ' controls keep whatever they already showed.
                    If processingBills Then
                        If oMeadowEntities.Single.BillLastProcessed = Date.MinValue Then
                            dtBillLastProcessed.Value = defaultProcessDate
                        Else
                            dtBillLastProcessed.Value = oMeadowEntities.Single.BillLastProcessed
                        End If
                        If oMeadowEntities.Single.BillMeadowIDRefNum Is Nothing Then
                            cbBillMeadowIDRefNum.Checked = False
                        Else
                            cbBillMeadowIDRefNum.Checked = oMeadowEntities.Single.BillMeadowIDRefNum
                        End If
                        If oMeadowEntities.Single.BillUseVendorMap Is Nothing Then
                            cbBillUseVendorMap.Checked = False
                        Else
                            cbBillUseVendorMap.Checked = oMeadowEntities.Single.BillUseVendorMap
                        End If
                        ' The vendor cross-reference grid is shown only when the vendor map is on.
                        lblVendorXref.Visible = cbBillUseVendorMap.Checked
                        dgvVendorXref.Visible = cbBillUseVendorMap.Checked
                        If oMeadowEntities.Single.BillCreditLastProcessed = Date.MinValue Then
                            dtBillCreditLastProcessed.Value = defaultProcessDate
                        Else
                            dtBillCreditLastProcessed.Value = oMeadowEntities.Single.BillCreditLastProcessed
                        End If
                    End If
                    If oMeadowEntities.Single.InvAdjustLastProcessed = Date.MinValue Then
                        dtInvAdjustProcessed.Value = defaultProcessDate
                    Else
                        dtInvAdjustProcessed.Value = oMeadowEntities.Single.InvAdjustLastProcessed
                    End If
                    ' With no round-up setting, the interval shows 0. The interval box and its
                    ' label are hidden unless round-up is checked.
                    If oMeadowEntities.Single.DebitRoundUp Is Nothing Then
                        cbDebitRoundUp.Checked = False
                        txtDebitRoundUpInterval.Text = 0
                    Else
                        cbDebitRoundUp.Checked = oMeadowEntities.Single.DebitRoundUp
                        txtDebitRoundUpInterval.Text = oMeadowEntities.Single.DebitRoundUpInterval.Value.ToString
                    End If
                    lblDebitRoundUpInterval.Visible = cbDebitRoundUp.Checked
                    txtDebitRoundUpInterval.Visible = cbDebitRoundUp.Checked
                    If oMeadowEntities.Single.ShowDiscount Is Nothing Then
                        cbShowDiscount.Checked = False
                    Else
                        cbShowDiscount.Checked = oMeadowEntities.Single.ShowDiscount
                    End If
                    lblDiscountItem.Visible = cbShowDiscount.Checked
                    cmbDiscountItem.Visible = cbShowDiscount.Checked
                    If oMeadowEntities.Single.ShowReturn Is Nothing Then
                        cbShowReturn.Checked = False
                    Else
                        cbShowReturn.Checked = oMeadowEntities.Single.ShowReturn
                    End If
                    lblReturnItem.Visible = cbShowReturn.Checked
                    cmbReturnItem.Visible = cbShowReturn.Checked
                    If oMeadowEntities.Single.DetailSalesCOGS Is Nothing Then
                        cbDetailSalesCOGS.Checked = False
                    Else
                        cbDetailSalesCOGS.Checked = oMeadowEntities.Single.DetailSalesCOGS
                    End If
                    If oMeadowEntities.Single.BreakoutAdultMedical Is Nothing Then
                        cbBreakoutAdultMedical.Checked = False
                    Else
                        cbBreakoutAdultMedical.Checked = oMeadowEntities.Single.BreakoutAdultMedical
                    End If
                    ' The grouping choice is shown only when the adult/medical breakout is
                    ' checked.
                    cmbGroupAdultMedicalBy.Visible = cbBreakoutAdultMedical.Checked
                    ' The cash drop date loads only when cash drop processing is on, in the same
                    ' way as the bill dates.
                    If processingCashDrop Then
                        If oMeadowEntities.Single.DropLastProcessed = Date.MinValue Then
                            dtDropLastProcessed.Value = defaultProcessDate
                        Else
                            dtDropLastProcessed.Value = oMeadowEntities.Single.DropLastProcessed
                        End If
                    End If

                    ' If another realm is active, its status is reset to "Not Connected" and
                    ' ActiveQBORealmID is cleared. If none is active, or it matches this entity's
                    ' realm, nothing changes.
                    If String.Equals(oMeadowEntities.Single.QBRealmID, ActiveQBORealmID) Then
                    Else
                        If String.IsNullOrEmpty(ActiveQBORealmID) Then
                        Else
                            lblQBFileStatus.ForeColor = Color.Red
                            lblQBFileStatus.Text = "Closing Connection to " & System.IO.Path.GetFileName(ActiveQBORealmID)
                            lblQBFileStatus.Refresh()
                            ActiveQBORealmID = ""
                            lblQBFileStatus.Text = "Not Connected"
                            lblQBFileStatus.Refresh()
                        End If
                    End If
                    ' The Meadow API is tested only when a client key is present. A failed check
                    ' or an exception shows a message, but loading goes on.
                    If Not String.IsNullOrEmpty(txtAPIClientKey.Text.Trim) Then
                        Dim sMsg As String = ""
                        Try
                            MeadowAPI = New MeadowAPI(txtAPIClientKey.Text.Trim, isMeadowSandbox)
                            If Not MeadowAPI.isValidMeadowAPIConnection(txtMeadowID.Text.Trim) Then
                                sMsg = "Connection to Meadow API database failed or are invaild for Organization " & txtMeadowID.Text.Trim & ". Verify the Consumer and Client Keys."
                                MessageBox.Show(sMsg, "Settings Data Error", MessageBoxButtons.OK)
                            End If
                        Catch ex As Exception
                            sMsg = "Connection to Meadow API database failed. " & ex.Message
                            MessageBox.Show(sMsg, "Settings Data Error", MessageBoxButtons.OK)
                        End Try

                    End If

                    Try
                        ' A fresh ticket and helper are built each time, so an earlier entity's
                        ' tokens never carry over.
                        _authTicketInfo = New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo()
                        _qBOnlineHelper = New QBOnlineHelper.QBOnlineHelper(qboConnection.ClientID, qboConnection.ClientSecret, qboConnection.RedirectURL, qboEnvironment, qboConnection.QueryBaseURL, "", "")
                        Dim _strQBRealmID As String = oMeadowEntities.Single.QBRealmID
                        Dim _qbfileinfo = appSettings.QBOFileInfoList
                        ' Stored tokens are used only when exactly one saved file entry has this
                        ' realm. ConnectToQBO is awaited with that entry.
                        Dim oQBoFileInfo = From x In _qbfileinfo
                                           Where x.QBPathOrRealm = _strQBRealmID
                        If oQBoFileInfo.Count = 1 Then
                            _authTicketInfo.realmId = oQBoFileInfo.Single.QBPathOrRealm
                            _authTicketInfo.refreshToken = oQBoFileInfo.Single.RefreshToken
                            _authTicketInfo.authTicket = oQBoFileInfo.Single.AuthTicket
                            Await ConnectToQBO(_qbfileinfo, oQBoFileInfo)
                        Else
                            QBORealmID = ""
                        End If
                        ' After the lookup, QBORealmID takes whatever realm the ticket holds.
                        QBORealmID = _authTicketInfo.realmId
                        If oQBoFileInfo.Count = 1 Then
                            ' The ticket's tokens, which the connection may have refreshed, are
                            ' written back into the matching entry. The whole settings object is
                            ' then saved as ProductName.XML in the shared folder.
                            oQBoFileInfo.Single.RefreshToken = _authTicketInfo.refreshToken
                            oQBoFileInfo.Single.AuthTicket = _authTicketInfo.authTicket
                            strXMLAppSettingsFullFileName = Path.Combine(txtSharedFolder.Text, My.Application.Info.ProductName & ".XML")
                            Try
                                appSettings.Save(strXMLAppSettingsFullFileName)
                            Catch ex As Exception
                                Dim sMsg As String = "Error saving the updated Settings data" & vbLf & vbLf
                                ' The inner exception is shown when there is one, because it
                                ' usually names the real cause of a save failure.
                                If ex.InnerException Is Nothing Then
                                    sMsg = sMsg & ex.Message & vbLf & vbLf & ex.StackTrace
                                Else
                                    sMsg = sMsg & ex.InnerException.Message & vbLf & vbLf & ex.InnerException.StackTrace
                                End If
                                MessageBox.Show(sMsg, "Settings File Save Error", MessageBoxButtons.OK)
                            End Try
                        End If
                    Catch ex As Exception
                        ' Any failure while connecting leaves the entity treated as not connected.
                        QBORealmID = ""
                    End Try

                    ' The QuickBooks controls are updated before the realm is recorded as active,
                    ' so the next selection can compare against it.
                    Call UpdateQBOControls(oMeadowEntities)
                    ActiveQBORealmID = QBORealmID
                Else 'test for one object returned
                    'Multiple hits/lines the same name
                End If
            End If
            ' The last index is recorded only when the selection changed. That stored index is
            ' what the unsaved-changes prompt compares against.
            lbEntityLastIndex = lbEntity.SelectedIndex
            btnEntityDelete.Enabled = True
        Else
            'Same item selected again
        End If
    End Sub

    Private Async Sub btnQBOnLine_Click(sender As Object, e As EventArgs) Handles btnQBOnLine.Click
        ' Does nothing unless a QuickBooks Online client ID is configured.
        If Not String.IsNullOrEmpty(qboConnection.ClientID) Then

            Dim oAuthTicketInfo As New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo()
            Try
                ' A local helper that hides the form-level field of the same name. The form's
                ' field is left unchanged.
                Dim _qBOnlineHelper As New QBOnlineHelper.QBOnlineHelper(qboConnection.ClientID, qboConnection.ClientSecret, qboConnection.RedirectURL, qboEnvironment, qboConnection.QueryBaseURL, "", "")
                ' Interactive sign-in. An empty realmId afterwards leaves the form untouched.
                oAuthTicketInfo = Await _qBOnlineHelper.getAuthTicketInfoFromLogin(qboEnvironment)
                If Not String.IsNullOrEmpty(oAuthTicketInfo.realmId) Then
                    Dim filter As String = "SELECT * FROM CompanyInfo  "
                    ' Reads the signed-in company's CompanyInfo records with the new ticket,
                    ' before any duplicate check.
                    Dim list As List(Of Intuit.Ipp.Data.CompanyInfo) = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.CompanyInfo)(filter, oAuthTicketInfo, "CompanyInfo")
                    ' A realm already in qbFileInfoList is rejected. When that list is Nothing,
                    ' there is nothing to compare against, so the company is added without a
                    ' check.
                    If Not IsNothing(qbFileInfoList) Then
                        Dim oQBFiles = From x In qbFileInfoList
                                       Where x.QBPathOrRealm = oAuthTicketInfo.realmId
                        If oQBFiles.Count > 0 Then
                            MessageBox.Show("The selected QuickBooks file has already been added.")
                        Else
                            Call UpdateOnLineScreenFields(oAuthTicketInfo, list)
                        End If
                    Else
                        Call UpdateOnLineScreenFields(oAuthTicketInfo, list)
                    End If
                    Me.Refresh()
                End If
            Catch ex As Exception
                ' Errors from sign-in or the query are shown here rather than thrown out of the
                ' async event handler.
                MessageBox.Show("There was an error accessing QuickBooks Online " & vbLf & vbLf & ex.Message, "File Selection", MessageBoxButtons.OK)
            End Try
        End If

    End Sub

End Class
