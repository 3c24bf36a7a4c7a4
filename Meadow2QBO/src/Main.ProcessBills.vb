Imports Intuit.Ipp.Data
Imports System.Runtime.InteropServices
Imports System.Diagnostics

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Private Async Function Bills() As Task

        Dim billStartDate As Date
        Dim billCutoffDate As Date

        entity = DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity)

        ' When the saved settings hold exactly one entity with the selected Id, it replaces the
        ' combo item, so BillLastProcessed comes from settings; otherwise the combo item's own
        ' values are used.
        Dim filteredEntities = AppMethodHelper.appSettings.MeadowEntitySettings.Where(Function(x) x.Id = DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity).Id)

        If filteredEntities.Count = 1 Then
            entity = filteredEntities.Single
        End If

        If cbCutoffDate.Checked And (dtCutoffDate.Value.Date <= entity.BillLastProcessed) Then
            If hideGUI = True Then
                CommonMethod.LogEntry(AppMethodHelper.logFile, "Cutoff date is before the last processed date", True)
            Else
                MessageBox.Show("Cutoff date is on or before the last processed date (" & entity.BillLastProcessed.ToShortDateString & ")")
                dbErrMessage = "Cutoff date is on or before the last processed date (" & entity.BillLastProcessed.ToShortDateString & ")"
            End If
        Else
            ' The range begins the day after the last processed date, e.g. last processed on day
            ' 10 gives a start of day 11.
            billStartDate = entity.BillLastProcessed.AddDays(1)
            ' The default end is yesterday, so the current day is never imported.
            billCutoffDate = DateTime.Now.AddDays(-1)

            'If the cutoffdate is set earlier than the current date, then use the cutoff date
            If cbCutoffDate.Checked And (dtCutoffDate.Value.Date < billCutoffDate) Then billCutoffDate = dtCutoffDate.Value.Date

            'Only use the DTPicker to set a range if the user has made a change and DTPicker is visible
            If dtBills.Checked And dtBills.Visible Then
                ' A single chosen day overrides both ends of the range and ignores the last
                ' processed date.
                billStartDate = dtBills.Value.Date
                billCutoffDate = billStartDate
            End If

            Try
                ' A failed fetch is shown and empties POList, so no bill is posted from a partial
                ' list.
                meadowData.PurchaseOrderData(entity, billStartDate, billCutoffDate)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Exception Error", MessageBoxButtons.OK)
                meadowData.POList.Clear()
            Finally
                lblStatus.Text = ""
                lblStatus.Refresh()
            End Try

            Try
                'Only do something if there are purchase orders to process
                If meadowData.POList.Count > 0 Then
                    Await ProcessBills(billStartDate, billCutoffDate)
                Else
                    CommonMethod.LogEntry(AppMethodHelper.logFile, "** No bills to process in the selected date range **", False)
                End If
            Catch ex As Exception
                Dim ExceptionError As String
                ExceptionError = "Exception error while processing Bills." & vbLf & vbLf & "Message: " & ex.Message & vbLf & vbLf & "Stack Trace: " & ex.StackTrace
                MessageBox.Show(ExceptionError, "Exception Error", MessageBoxButtons.OK)
            Finally
                lblStatus.Text = ""
                lblStatus.Refresh()
                ' Runs after success or failure, so every run ends disconnected from QuickBooks
                ' and the next run must reconnect.
                AppMethodHelper.ActiveQBORealmID = ""
                lblQBFileStatus.ForeColor = Color.Red
                lblQBFileStatus.Text = "Not connected to QuickBooks"
                lblQBFileStatus.Refresh()
            End Try

        End If

    End Function

    ''' <summary>
    ''' Posts meadowData.POList to the entity's company as bills, one day at a time from
    ''' nextBillProcessDate to lastBillProcessDate. The vendor comes through the vendor map when it is
    ''' on, else through AdjustVendorName, and is added from the purchase order when the company lacks
    ''' it. Each purchase order line goes to its product type's inventory asset account. Once every
    ''' bill of a day is added, BillLastProcessed moves to that day and the settings file is saved.
    ''' </summary>
    Private Async Function ProcessBills(ByVal nextBillProcessDate As Date, ByVal lastBillProcessDate As Date) As Task
        Dim billDate As Date = nextBillProcessDate.Date
        Dim allBillsCreated As Boolean = True
        Dim someBillsCreated As Boolean = False
        Dim vendorList As New List(Of Vendor)

        Try
            CommonMethod.LogEntry(logFile, "-- Bill Processing is started --", False)
            lblQBFileStatus.ForeColor = Color.Red
            lblQBFileStatus.Text = "Connecting to " & entity.EntityName
            lblQBFileStatus.Refresh()
            _qBOnlineHelper = New QBOnlineHelper.QBOnlineHelper(qboConnection.ClientID, qboConnection.ClientSecret, qboConnection.RedirectURL,
                                                                qboEnvironment, qboConnection.QueryBaseURL, "", "")
            qboFileInfoList = appSettings.QBOFileInfoList
            Dim FIL = From x In qboFileInfoList Where x.QBPathOrRealm = entity.QBRealmID
            QBORealmID = ""
            If FIL.Count = 1 Then
                _authTicketInfo = New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo With {.realmId = FIL.Single.QBPathOrRealm,
                    .refreshToken = FIL.Single.RefreshToken, .authTicket = FIL.Single.AuthTicket}
                Await ConnectToQBO(qboFileInfoList, FIL)
            End If
            If String.IsNullOrEmpty(QBORealmID) Then
                CommonMethod.LogEntry(logFile, "Not connected to QuickBooks. " & entity.EntityName & " Bills are not added.", True)
                Exit Function
            End If
            ActiveQBORealmID = entity.QBRealmID
            lblQBFileStatus.ForeColor = Color.Green
            lblQBFileStatus.Text = FIL.Single.QBCompanyname
            lblQBFileStatus.Refresh()

            'Class tracking, per transaction or per line, needs a class on the entity
            companyPreferences = _qBOnlineHelper.GetQBOCompanyPreferences(_authTicketInfo)
            classTrackingEnabled = Not String.IsNullOrEmpty(entity.QBClassID) AndAlso companyPreferences IsNot Nothing AndAlso
                companyPreferences.AccountingInfoPrefs IsNot Nothing AndAlso
                (companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxn OrElse companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxnLine)

            Do While billDate <= lastBillProcessDate.Date
                lblStatus.Text = "Processing " & entity.EntityName & " Bills for " & billDate.ToShortDateString
                lblStatus.Refresh()
                Dim dayBillsCreated As Boolean = True
                For Each po In meadowData.POList.Where(Function(x) x.BillDate = billDate)
                    Dim validBillItems As Boolean = True
                    Dim vendorName As String = AdjustVendorName(po.VendorName)
                    If entity.BillUseVendorMap IsNot Nothing AndAlso entity.BillUseVendorMap Then
                        Dim vendorMap = entity.VendorXref.Find(Function(x) x.MeadowValue.Trim.ToUpper = po.VendorName.Trim.ToUpper)
                        If vendorMap IsNot Nothing Then
                            vendorList = _qBOnlineHelper.GetList(Of Vendor)("SELECT * FROM Vendor WHERE Id = '" & vendorMap.QBListID & "'", _authTicketInfo, "")
                            If vendorList.Count = 1 Then vendorName = vendorList(0).DisplayName
                        End If
                    End If
                    vendorList = _qBOnlineHelper.GetList(Of Vendor)("SELECT * FROM Vendor WHERE DisplayName = '" & _qBOnlineHelper.EscapeText(vendorName) & "'", _authTicketInfo, "")
                    Dim vendor As Vendor = If(vendorList.Count > 0, vendorList(0), AddVendor(_authTicketInfo, _qBOnlineHelper, vendorName, po.VendorRow))
                    If vendor Is Nothing Then
                        dayBillsCreated = False
                        Continue For
                    End If

                    Dim bill As New Bill
                    bill.VendorRef = New ReferenceType With {.Value = vendor.Id, .name = vendorName}
                    If Not String.IsNullOrEmpty(entity.QBBillAPAccountID) Then bill.APAccountRef = New ReferenceType With {.Value = entity.QBBillAPAccountID}
                    bill.DocNumber = If(entity.BillMeadowIDRefNum IsNot Nothing AndAlso entity.BillMeadowIDRefNum, po.PurchaseOrderID, po.ExternalInvoiceNumber)
                    bill.TxnDate = billDate
                    bill.TxnDateSpecified = True

                    'A bill with the same reference for the vendor on the day is not added again
                    Dim existingBills = _qBOnlineHelper.GetList(Of Bill)("SELECT * FROM Bill WHERE DocNumber = '" & _qBOnlineHelper.EscapeText(bill.DocNumber) & "' AND TxnDate = '" & billDate.ToString("yyyy-MM-dd") & "'", _authTicketInfo, "")
                    If existingBills.Exists(Function(x) x.VendorRef IsNot Nothing AndAlso x.VendorRef.Value = vendor.Id) Then
                        CommonMethod.LogEntry(logFile, "Bill Ref " & bill.DocNumber & " for Vendor " & vendorName & " already exists for " & billDate.ToShortDateString & ". New Bill is not added.", False)
                        Continue For
                    End If

                    Dim billLines As New List(Of Line)
                    Dim lineExciseTaxAmount As Decimal = 0
                    For Each poLine In po.Lines
                        Dim productMap = entity.ProductXref.Find(Function(p) p.MeadowValue = poLine.ProductType)
                        If productMap Is Nothing OrElse String.IsNullOrEmpty(productMap.QBInventoryAssetListID) Then
                            CommonMethod.LogEntry(logFile, "Product Type '" & poLine.ProductType & "' has no QuickBooks Inventory Asset account. Bill Ref " & bill.DocNumber & " is not added", True)
                            CommonMethod.LogEntry(logErrorFile, "Product Type '" & poLine.ProductType & "' has no QuickBooks Inventory Asset account. Bill Ref " & bill.DocNumber & " is not added", True)
                            validBillItems = False
                            Exit For
                        End If
                        lineExciseTaxAmount += poLine.Excise
                        Dim lineAmount = poLine.Cost
                        If entity.ExciseInCOGS IsNot Nothing AndAlso entity.ExciseInCOGS Then lineAmount += poLine.Excise
                        If lineAmount = 0 Then Continue For
                        Dim lineDetail As New AccountBasedExpenseLineDetail With {.AccountRef = New ReferenceType With {.Value = productMap.QBInventoryAssetListID}}
                        If classTrackingEnabled Then lineDetail.ClassRef = New ReferenceType With {.Value = entity.QBClassID}
                        billLines.Add(New Line With {.DetailType = LineDetailTypeEnum.AccountBasedExpenseLineDetail, .DetailTypeSpecified = True,
                            .Amount = lineAmount, .AmountSpecified = True, .Description = "Meadow " & poLine.ProductType, .AnyIntuitObject = lineDetail})
                    Next
                    If validBillItems Then
                        ' AddBillToQB takes the total excise ByRef and may reduce it; the purchase order keeps its own.
                        Dim totalExciseTaxAmount As Decimal = po.TotalExcise
                        AddBillToQB(billDate, bill, billLines, Nothing, vendorList, validBillItems, dayBillsCreated, someBillsCreated,
                                    lineExciseTaxAmount, totalExciseTaxAmount, po.ShipHandle, _authTicketInfo, _qBOnlineHelper)
                    Else
                        dayBillsCreated = False
                    End If
                Next

                ' As for receipts, one failed day stops the saved date for the rest of the run, and a
                ' single chosen day never moves it.
                allBillsCreated = allBillsCreated And dayBillsCreated
                If allBillsCreated And (Not dtBills.Checked Or Not dtBills.Visible) Then
                    Dim tmpEntities = From x In appSettings.MeadowEntitySettings Where x.Id = entity.Id
                    If tmpEntities.Count = 1 Then
                        tmpEntities.Single.BillLastProcessed = billDate
                        strXMLAppSettingsFullFileName = System.IO.Path.Combine(My.Settings.CommonDataFolder, My.Application.Info.ProductName & ".XML")
                        Try
                            appSettings.Save(strXMLAppSettingsFullFileName)
                            appSettings = New AppClassHelper.AppSettings(My.Settings.CommonDataFolder)
                            CommonMethod.LogEntry(logFile, "Last Bills Processed Date is updated to " & billDate.ToShortDateString, False)
                        Catch ex As Exception
                            CommonMethod.LogEntry(logErrorFile, "Exception while updating Last Process Date: " & ex.Message, True)
                            If Not hideGUI Then MessageBox.Show("Error saving the updated Settings data", "Settings File Save Error", MessageBoxButtons.OK)
                        End Try
                    End If
                End If
                billDate = billDate.AddDays(1)
            Loop
            CommonMethod.LogEntry(logFile, entity.EntityName & " Bill processing completed.", False)
        Catch ex As Exception
            CommonMethod.LogEntry(logErrorFile, "Exception while processing Bills: " & ex.Message, True)
            If Not hideGUI Then MessageBox.Show("Error processing Bills:" & vbLf & vbLf & ex.Message)
        End Try

    End Function

End Class
