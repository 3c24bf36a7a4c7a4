' Posts a location's daily Meadow sales to QuickBooks Online one business day at a time. Each day
' becomes an invoice, the payments or credit memos that settle it, and a cost-of-goods-sold
' journal entry. The single async method first connects to the realm of the location chosen on the
' form and reads company preferences to decide how classes and departments are stamped. It then
' walks an inclusive date range, reconnecting each day and building lines from meadowData's sales
' and payment summaries. Form fields carry state between steps, and the location's last-processed
' date is saved only when the day's success flags allow it.
Imports System.IO
Imports AppClassHelper
Imports AppHelper
Imports QBOnlineHelper
Imports APIHelper

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs from nextReceiptProcessDate through lastReceiptProcessDate, comparing date parts only.
    ''' _authTicketInfo is filled from the matching QBOFileInfo entry and handed to the
    ''' _qBOnlineHelper calls. Most queries and adds are guarded on a non-blank realmId and are
    ''' skipped when it is blank. Errors inside one day are caught by a day-level handler so the
    ''' loop moves on to the next date. Errors outside the loop are logged, and shown unless hideGUI
    ''' is set.
    ''' </summary>
    Private Async Function ProcessReceipts(ByVal nextReceiptProcessDate As Date,
                                           ByVal lastReceiptProcessDate As Date,
                                           ByVal _authTicketInfo As QBOnlineHelper.QBOnlineHelper.AuthTicketInfo,
                                           ByVal _qBOnlineHelper As QBOnlineHelper.QBOnlineHelper) As Task
        ' Cursor for the day loop. It moves forward one day at the bottom of each pass, or earlier
        ' in the two paths that leave with Continue Do, so each day is visited once.
        Dim receiptDate As Date = nextReceiptProcessDate
        Dim invoice As Intuit.Ipp.Data.Invoice = Nothing
        ' Reset to True at the start of each day's build. Any failed product item lookup clears
        ' it, and when it is False at the check after the sales-row loop, the day's invoice is not
        ' posted.
        Dim created As Boolean = True
        ' Gates the saved-date update at the end of each day. It starts True, and nothing in the
        ' method sets it back to True. After one failing day, no later day in the same call moves
        ' the saved date.
        Dim okToLink As Boolean = True
        Dim receiptCreated As Boolean = False
        Dim exists As Boolean = False
        ' These flags are reset near the start of each day's Try. linked becomes True when a
        ' matching invoice is found or a new one is added. Together with paymentsOK and
        ' journalPosted, it decides whether the day counts as finished.
        Dim linked As Boolean = False
        Dim paymentsOK As Boolean = False
        Dim payExists As Boolean = False
        Dim qboDeposited As Boolean = False
        Dim journalPosted As Boolean = False
        ' These day totals are reset at the top of each pass. reportTotalSales sums the lines that
        ' count as sales. netPayments sums the same lines plus any shown discount lines and then
        ' has every payment subtracted. A non-zero netPayments after the payments is the open
        ' balance that the offset line clears.
        Dim reportTotalSales As Decimal = 0
        Dim totalPayments As Decimal = 0
        Dim netPayments As Nullable(Of Decimal) = 0
        ' Collects the day's DebitRoundUpAmount values from the payments. It is reset only when
        ' the day has sales rows, which is also the only path that reads it.
        Dim qboDebitTotal As Decimal = 0
        Dim salesDiscount As Decimal = 0
        Dim totalCOGS As Decimal = 0
        'Has P and L account to use in JournalEntryLine Detail Account attribute
        Dim classList As New List(Of Intuit.Ipp.Data.Class)
        ' Ends up holding the active Cost of Goods Sold accounts followed by the active Other
        ' Current Asset accounts read further down.
        Dim plAccountList As New List(Of Intuit.Ipp.Data.Account)

        ' entity is taken from the location combo on each call. Later steps use both entity and
        ' Me.entity, which name the same field.
        entity = DirectCast(Me.cmbSelectLocation.SelectedItem, MeadowEntity)
        Try
            CommonMethod.LogEntry(logFile, "-- Invoice Processing is started --", False)
            ' When a realm from an earlier run differs from the selected location's realm, it is
            ' shown as closing and then forgotten. This keeps the label and ActiveQBORealmID from
            ' holding another location's realm.
            If Not String.Equals(entity.QBRealmID, ActiveQBORealmID) Then
                Me.lblQBFileStatus.ForeColor = Color.Red
                Me.lblQBFileStatus.Text = "Closing Connection to " & Path.GetFileName(ActiveQBORealmID)
                Me.lblQBFileStatus.Refresh()
                ActiveQBORealmID = ""
            End If
            ' A location with no realm skips all posting. Only the status line is cleared at the
            ' end.
            If Not String.IsNullOrEmpty(entity.QBRealmID) Then
                Me.lblQBFileStatus.ForeColor = Color.Red
                Me.lblQBFileStatus.Text = "Connecting to " & Path.GetFileName(entity.QBRealmID)
                Me.lblQBFileStatus.Refresh()
                ' Kept for the per-day reconnect inside the loop, which repeats the same settings
                ' lookup.
                Dim selectedRealmID As String = DirectCast(Me.cmbSelectLocation.SelectedItem, MeadowEntity).QBRealmID
                ' The per-day lookup reads this variable, not appSettings. It was set once here,
                ' before the loop.
                qboFileInfoList = appSettings.QBOFileInfoList
                ' Connection settings are matched on QBPathOrRealm equal to the location's
                ' realm value. Anything other than exactly one match leaves the method
                ' unconnected.
                Dim FIL = From x In qboFileInfoList Where x.QBPathOrRealm = selectedRealmID
                If FIL.Count = 1 Then
                    ' The ticket fields are loaded from the single settings entry before
                    ' connecting. Any exception from ConnectToQBO or from the activity call below
                    ' lands in the catch. That catch clears QBORealmID.
                    _authTicketInfo.realmId = FIL.Single.QBPathOrRealm
                    _authTicketInfo.refreshToken = FIL.Single.RefreshToken
                    _authTicketInfo.authTicket = FIL.Single.AuthTicket
                    Try
                        Await ConnectToQBO(qboFileInfoList, FIL)
                        ' When the location has a MeadowID, an activity call follows the connect.
                        ' Only a True result sets checkedIn, and a False result does not stop
                        ' processing.
                        If Not Me.entity.MeadowID Is Nothing Then
                            Dim siResp As String = "Meadow - " & Me.entity.MeadowID
                            If CheckinModule.GeneralProductActivity(siResp, CInt("57"), isTestWebAPI, My.Settings.ACSIUserName, "https://vendor.example") Then
                                Me.checkedIn = True
                            End If
                        End If
                    Catch ex As Exception
                        ' Builds one message from the outer exception text and, when present, the
                        ' inner exception text. QBORealmID is then cleared, so the check below
                        ' reports the location as not connected.
                        Dim errmsg As String
                        errmsg = "There was an error accessing QuickBooks Online " & vbLf & vbLf & ex.Message
                        If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                            errmsg &= vbLf & vbLf & "Inner Exception: " & ex.InnerException.Message
                        End If
                        MessageBox.Show(errmsg, "File Selection", MessageBoxButtons.OK)
                        QBORealmID = ""
                    End Try
                Else
                    QBORealmID = ""
                End If
                ' QBORealmID chooses the branch. The catch and the no-match path both clear it, so
                ' either ends the run here with only a label update.
                If String.IsNullOrEmpty(QBORealmID) Then
                    Me.lblQBFileStatus.ForeColor = Color.Red
                    Me.lblQBFileStatus.Text = "Not connected to QuickBooks"
                    Me.lblQBFileStatus.Refresh()
                Else
                    ' Marks this realm as active so the closing label after the loop can name it.
                    ActiveQBORealmID = entity.QBRealmID
                    'Get company name
                    Dim companyName As String = ""
                    ' Here the company name is found by QBPathOrRealm, the same key as
                    ' the lookup above. A miss just leaves the label blank.
                    Dim activeFileInfo = From x In appSettings.QBOFileInfoList Where x.QBPathOrRealm = ActiveQBORealmID
                    ' The company name comes from the saved settings entry, not from a QuickBooks
                    ' query.
                    If activeFileInfo.Count = 1 Then companyName = activeFileInfo.Single.QBCompanyname
                    Me.lblQBFileStatus.ForeColor = Color.Green
                    Me.lblQBFileStatus.Text = companyName
                    Me.lblQBFileStatus.Refresh()
                    'Get company preferences
                    Me.companyPreferences = _qBOnlineHelper.GetQBOCompanyPreferences(_authTicketInfo)
                    ' Preferences are fetched once per run, without the realmId guard used
                    ' elsewhere. When none come back, the tracking fields keep the off values set
                    ' just below.
                    If Me.companyPreferences Is Nothing Then
                        CommonMethod.LogEntry(logFile, "QB Company Preferences not found. Class Tracking and Discounts will not be enabled.", False)
                    End If
                    ' All class and department fields are cleared before they are chosen again.
                    ' This stops values from an earlier location carrying over.
                    Me.classTrackingEnabled = False
                    Me.classTrackingPerTxn = False
                    Me.classTrackingPerLine = False
                    Me.classID = ""
                    Me.departmentTrackingEnabled = False
                    Me.departmentLabel = ""
                    Me.departmentID = ""
                    If Me.companyPreferences IsNot Nothing AndAlso Me.companyPreferences.AccountingInfoPrefs IsNot Nothing Then
                        Try
                            If Not String.IsNullOrEmpty(Me.entity.QBClassID) Then
                                ' Per-transaction class tracking wins over per-line tracking. The
                                ' line setting is checked only when the transaction setting is
                                ' missing or off. Either mode needs the location to have a
                                ' QBClassID, and with neither mode, classTrackingEnabled stays
                                ' False.
                                If Me.companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxnSpecified And Me.companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxn = True Then
                                    Me.classTrackingEnabled = True
                                    Me.classTrackingPerTxn = True
                                    Me.classID = Me.entity.QBClassID
                                Else
                                    If Me.companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxnLineSpecified And Me.companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxnLine = True Then
                                        Me.classTrackingEnabled = True
                                        Me.classTrackingPerLine = True
                                        Me.classID = Me.entity.QBClassID
                                    End If
                                End If
                            End If
                            If Not String.IsNullOrEmpty(Me.entity.QBDepartmentID) Then
                                ' Departments are used only when the location has a department id
                                ' and the company tracks departments. The company's own term for
                                ' them is kept in departmentLabel.
                                If Me.companyPreferences.AccountingInfoPrefs.TrackDepartmentsSpecified And Me.companyPreferences.AccountingInfoPrefs.TrackDepartments = True Then
                                    Me.departmentTrackingEnabled = True
                                    Me.departmentLabel = Me.companyPreferences.AccountingInfoPrefs.DepartmentTerminology
                                    Me.departmentID = Me.entity.QBDepartmentID
                                End If
                            End If

                        Catch ex As Exception
                            ' A failure while reading preferences turns class and department
                            ' tracking off. classID, departmentID and the per-mode flags may
                            ' already be set, and they are left as they are.
                            MessageBox.Show("There was an error accessing QuickBooks Online Company Preferences" & vbLf & vbLf & ex.Message, "Company Preferences", MessageBoxButtons.OK)
                            Me.classTrackingEnabled = False
                            Me.departmentTrackingEnabled = False
                        End Try
                    End If
                    ' Active accounts of two types are read and merged into plAccountList, with
                    ' the COGS accounts first. A failure here is outside the day loop and ends the
                    ' run through the outer catch.
                    If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                        Dim acctList As String = "SELECT * FROM Account WHERE AccountType = 'Cost of Goods Sold' AND Active = true"
                        plAccountList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Account)(acctList, _authTicketInfo, "Account")
                    End If

                    Dim otherAccountList As New List(Of Intuit.Ipp.Data.Account)
                    If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                        Dim acctList1 As String = "SELECT * FROM Account WHERE AccountType = 'Other Current Asset' AND Active = true"
                        otherAccountList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Account)(acctList1, _authTicketInfo, "Account")
                    End If
                    For Each act In otherAccountList
                        plAccountList.Add(act)
                    Next

                    ' Day loop, inclusive at both ends by date part. A start of day 1 and an end
                    ' of day 3 gives three passes. A start after the end gives none, and the
                    ' method then only logs completion and resets the connection label.
                    Do While receiptDate.Date <= lastReceiptProcessDate.Date
                        reportTotalSales = 0
                        totalPayments = 0
                        netPayments = 0
                        totalCOGS = 0
                        ' Numbers every line the day builds, including subtotal lines, in build
                        ' order. It also advances for lines that are later dropped for a zero
                        ' amount, so numbers can skip.
                        Dim recLineNumber As Integer = 0

                        CommonMethod.LogEntry(logFile, "Processing " & Me.entity.EntityName & " Sales Receipt for " & receiptDate.ToShortDateString, False)
                        Me.lblStatus.Text = "Processing " & Me.entity.EntityName & " Sales Receipt for " & receiptDate.ToShortDateString
                        Me.lblStatus.Refresh()

                        ' Track the Adult/Medical group being built and its running subtotal. Both
                        ' start blank each day, so with the breakout on, the first sales row opens
                        ' a group.
                        Dim currentTenderHead As String = ""
                        Dim currentTenderBreakout As Decimal = 0
                        ' Reconnects at the start of every day using the same lookup as before the
                        ' loop. A failure here clears QBORealmID but does not leave the loop. The
                        ' day goes on with the ticket fields just loaded.
                        FIL = From x In qboFileInfoList Where x.QBPathOrRealm = selectedRealmID
                        If FIL.Count = 1 Then
                            _authTicketInfo.realmId = FIL.Single.QBPathOrRealm
                            _authTicketInfo.refreshToken = FIL.Single.RefreshToken
                            _authTicketInfo.authTicket = FIL.Single.AuthTicket
                            Try
                                Await ConnectToQBO(qboFileInfoList, FIL)
                                If Not Me.entity.MeadowID Is Nothing Then
                                    Dim siResp As String = "Meadow - " & Me.entity.MeadowID
                                    If CheckinModule.GeneralProductActivity(siResp, CInt("57"), isTestWebAPI, My.Settings.ACSIUserName, "https://vendor.example") Then
                                        Me.checkedIn = True
                                    End If
                                End If
                            Catch ex As Exception
                                Dim errmsg As String
                                errmsg = "There was an error accessing QuickBooks Online " & vbLf & vbLf & ex.Message
                                If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                    errmsg &= vbLf & vbLf & "Inner Exception: " & ex.InnerException.Message
                                End If
                                MessageBox.Show(errmsg, "File Selection", MessageBoxButtons.OK)
                                QBORealmID = ""
                            End Try
                        Else
                            QBORealmID = ""
                        End If

                        Try

                            Dim invoiceExists As Boolean = False
                            Dim existingInvoiceId As String = ""
                            Dim docnumber As String = ""
                            ' Per-day outcome flags start unset. The exception is paymentsOK,
                            ' which starts True and is cleared only by a failed payment add.
                            linked = False
                            paymentsOK = True
                            qboDeposited = False
                            journalPosted = False
                            ' The location's class id. It is used to pick out existing invoices,
                            ' credit memos and journal entries whose class matches this location.
                            Dim txID As String = entity.QBClassID
                            Dim txName As String = ""
                            ' Starts as the location's class id. With the breakout off, the tender
                            ' head stays blank and never changes, so product lines keep this
                            ' value. With the breakout on, each new group replaces it.
                            Dim refID As New Intuit.Ipp.Data.ReferenceType
                            refID.Value = entity.QBClassID

                            'Check if the Invoice exists already
                            Dim eList As New List(Of Intuit.Ipp.Data.Invoice)
                            Try
                                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                    ' Existing invoices are found by the receipt customer and the
                                    ' day's date, which is written as yyyy-MM-dd for the query.
                                    Dim invFil As String = "SELECT * FROM Invoice WHERE CustomerRef = '" & Me.entity.QBReceiptCustomerItemID & "' AND TxnDate = '" & receiptDate.ToString("yyyy-MM-dd") & "'"
                                    eList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Invoice)(invFil, _authTicketInfo, "")
                                    ' With class tracking off, the first invoice returned for the
                                    ' customer and date counts as the day's invoice. With it on,
                                    ' an invoice counts only when its header class
                                    ' (per-transaction mode) or one of its sales lines' class
                                    ' (per-line mode) equals txID.
                                    If eList.Count > 0 Then
                                        If Me.classTrackingEnabled Then
                                            'Invoice has transaction class defined
                                            For Each existingInvoice As Intuit.Ipp.Data.Invoice In eList
                                                ' In per-transaction mode the first matching invoice
                                                ' is kept. In per-line mode the Exit For below
                                                ' leaves only the line loop, so a later matching
                                                ' invoice overwrites existingInvoiceId and docnumber.
                                                If Me.classTrackingPerTxn Then
                                                    If existingInvoice.ClassRef?.Value = txID Then
                                                        invoiceExists = True
                                                        linked = True
                                                        existingInvoiceId = existingInvoice.Id
                                                        docnumber = existingInvoice.DocNumber
                                                        Exit For
                                                    End If
                                                Else
                                                    'One of the Invoice's ItemDetail has the Class Name
                                                    For Each line As Intuit.Ipp.Data.Line In existingInvoice.Line
                                                        If line.DetailType = Intuit.Ipp.Data.LineDetailTypeEnum.SalesItemLineDetail Then
                                                            ' The DetailType test comes first, so the DirectCast
                                                            ' only sees sales-item details. A line without a
                                                            ' class yields Nothing through the ?. operator.
                                                            If DirectCast(line.AnyIntuitObject, Intuit.Ipp.Data.SalesItemLineDetail).ClassRef?.Value = txID Then
                                                                invoiceExists = True
                                                                linked = True
                                                                existingInvoiceId = existingInvoice.Id
                                                                docnumber = existingInvoice.DocNumber
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        Else
                                            invoiceExists = True
                                            linked = True
                                            existingInvoiceId = eList(0).Id
                                            docnumber = eList(0).DocNumber
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                ' A failed lookup ends the day before anything is posted twice, and the
                                ' saved date stops here.
                                okToLink = False
                                Throw
                            End Try

                            ' Only builds the log text of matching document numbers, using the
                            ' same class rules as the lookup. Two matches numbered 1001 and 1002
                            ' log as "Invoices 1001, 1002", and one match logs as "Invoice 1001".
                            ' The invoice is still built below, because its amounts drive the
                            ' payments.
                            If invoiceExists = True Then
                                Dim existingInvoiceNumbers As String = ""
                                Dim existingInvoiceCount As Integer = 0
                                For Each existingInvoice As Intuit.Ipp.Data.Invoice In eList
                                    If Me.classTrackingEnabled Then
                                        'Invoice has transaction class defined
                                        If Me.classTrackingPerTxn Then
                                            If existingInvoice.ClassRef?.Value = txID Then
                                                If Not String.IsNullOrEmpty(existingInvoiceNumbers) Then
                                                    existingInvoiceNumbers += ", "
                                                End If
                                                existingInvoiceNumbers &= existingInvoice.DocNumber
                                                existingInvoiceCount += 1
                                            End If
                                        Else
                                            'One of the Invoice's ItemDetail has the Class Name
                                            For Each line As Intuit.Ipp.Data.Line In existingInvoice.Line
                                                If line.DetailType = Intuit.Ipp.Data.LineDetailTypeEnum.SalesItemLineDetail Then
                                                    If DirectCast(line.AnyIntuitObject, Intuit.Ipp.Data.SalesItemLineDetail).ClassRef?.Value = txID Then
                                                        If Not String.IsNullOrEmpty(existingInvoiceNumbers) Then
                                                            existingInvoiceNumbers += ", "
                                                        End If
                                                        existingInvoiceNumbers &= existingInvoice.DocNumber
                                                        existingInvoiceCount += 1
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    Else
                                        If Not String.IsNullOrEmpty(existingInvoiceNumbers) Then
                                            existingInvoiceNumbers += ", "
                                        End If
                                        existingInvoiceNumbers &= existingInvoice.DocNumber
                                        existingInvoiceCount += 1
                                    End If
                                Next
                                If existingInvoiceCount > 1 Then
                                    existingInvoiceNumbers = "Invoices " & existingInvoiceNumbers
                                Else
                                    existingInvoiceNumbers = "Invoice " & existingInvoiceNumbers
                                End If

                                ' The customer name is read from the first invoice returned, even
                                ' when a later one was the class match.
                                CommonMethod.LogEntry(logFile, eList(0).CustomerRef.name & " " & existingInvoiceNumbers & " already exists for " & receiptDate.ToShortDateString & ". New Invoice is not added.", False)
                            End If

                            ' The day's build starts as valid. Any failed product item lookup
                            ' below clears it.
                            created = True
                            ' The Adult/Medical split is only pushed into classes or item
                            ' names when the breakout is on. adultMedicalGroupBy, either "Class" or
                            ' "Item", chooses which of the two.
                            Dim adultMedicalBreakout = 0
                            Dim adultMedicalGroupBy As String = Me.entity.GroupAdultMedicalBy
                            If Me.entity.BreakoutAdultMedical IsNot Nothing AndAlso Me.entity.BreakoutAdultMedical Then
                                adultMedicalBreakout = 1
                            End If

                            ' Sales rows for the day, ordered by Medical and then ProductType.
                            ' False sorts before True, so adult rows come first and each tender
                            ' group stays contiguous. One subtotal per group is therefore enough.
                            Dim dtlList = From x In Me.meadowData.SalesSummaryList Where x.BusinessDay = receiptDate
                                          Order By x.Medical, x.ProductType

                            ' A day with no sales rows posts nothing. linked can still be True
                            ' from an existing invoice, but journalPosted stays False, so such a
                            ' day does not move the saved date.
                            If dtlList.Count > 0 Then
                                ' A fresh invoice is built every day, even when one already
                                ' exists. In that case it is never sent: only its Id and DocNumber
                                ' are replaced with the existing invoice's, so the payments and
                                ' journal text refer to that invoice.
                                invoice = New Intuit.Ipp.Data.Invoice
                                Dim invoiceLines As New List(Of Intuit.Ipp.Data.Line)
                                qboDebitTotal = 0
                                exists = False
                                Dim customerRef As New Intuit.Ipp.Data.ReferenceType
                                customerRef.Value = Me.entity.QBReceiptCustomerItemID
                                invoice.CustomerRef = customerRef

                                ' The class used on fees, credits, taxes and other lines outside a
                                ' tender group. It is set straight from the
                                ' ClassTrackingPerTxnLine preference. When the company has both
                                ' modes on, lines therefore carry the class as well as the header
                                ' ClassRef set below.
                                Dim TxLineClassID As String = ""
                                If classTrackingEnabled Then
                                    If Not String.IsNullOrEmpty(entity.QBClassID) Then
                                        If companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxnLine Then
                                            TxLineClassID = Me.entity.QBClassID
                                        End If
                                    End If
                                End If
                                ' Per-transaction mode puts the class on the invoice header.
                                ' Per-line mode puts it in TxLineClassID instead.
                                If classTrackingPerTxn Then
                                    If Not String.IsNullOrEmpty(Me.entity.QBClassID) Then
                                        Dim classRef As New Intuit.Ipp.Data.ReferenceType
                                        classRef.Value = Me.entity.QBClassID
                                        invoice.ClassRef = classRef
                                    End If
                                ElseIf classTrackingPerLine Then
                                    If String.IsNullOrEmpty(Me.entity.QBClassID) Then
                                        TxLineClassID = ""
                                    Else
                                        TxLineClassID = Me.entity.QBClassID
                                    End If
                                End If
                                ' The department goes on the header only when department tracking
                                ' was turned on from the preferences.
                                If Me.departmentTrackingEnabled Then
                                    If Not String.IsNullOrEmpty(Me.entity.QBDepartmentID) Then
                                        Dim refDept As New Intuit.Ipp.Data.ReferenceType
                                        refDept.Value = Me.entity.QBDepartmentID
                                        invoice.DepartmentRef = refDept
                                    End If
                                End If
                                ' TxnDateSpecified must be True, or the serializer leaves the date
                                ' out of the request.
                                invoice.TxnDate = receiptDate.Date
                                invoice.TxnDateSpecified = True

                                'Add item lines
                                Dim posDiscounts As Decimal = 0
                                Dim returnsTotal As Decimal = 0

                                ' Discount and return amounts are gathered per tender head through
                                ' UpdateDiscountsReturnsList, and the returned list replaces the
                                ' old one each time. Entries are read back later by MeadowValue
                                ' and Amount to build separate negative lines after the product
                                ' lines.
                                Dim ordDiscList As New List(Of MeadowXref)
                                Dim ordRetList As New List(Of MeadowXref)

                                Dim txLineTenderHead As String
                                Dim txLine As Intuit.Ipp.Data.Line
                                Dim phyProdType As String
                                Dim prodXref As String
                                Dim prodListID As String

                                ' Each sales row becomes one product line. When a row's tender
                                ' head differs from the open group, the open group gets its
                                ' subtotal line first. For rows Adult 100, Adult 50 and Medical
                                ' 80, the lines run Adult 100, Adult 50, subtotal 150, Medical 80,
                                ' and then subtotal 80 after the loop.
                                For Each SRec In dtlList
                                    If Me.entity.BreakoutAdultMedical IsNot Nothing AndAlso Me.entity.BreakoutAdultMedical Then
                                        If SRec.Medical Then
                                            txLineTenderHead = "Medical Use"
                                        Else
                                            txLineTenderHead = "Adult Use"
                                        End If
                                    Else
                                        txLineTenderHead = ""
                                    End If
                                    If txLineTenderHead <> currentTenderHead Then
                                        'add subtotal line if different
                                        If invoiceLines.Count > 0 And Not String.IsNullOrEmpty(currentTenderHead) Then
                                            recLineNumber += 1
                                            txLine = CreateTxnSubtotalLine(recLineNumber, currentTenderBreakout, currentTenderHead)
                                            invoiceLines.Add(txLine)
                                        End If
                                        If Me.entity.BreakoutAdultMedical IsNot Nothing AndAlso Me.entity.BreakoutAdultMedical Then
                                            If SRec.Medical Then
                                                currentTenderHead = "Medical Use"
                                            Else
                                                currentTenderHead = "Adult Use"
                                            End If
                                        Else
                                            currentTenderHead = ""
                                        End If
                                        currentTenderBreakout = 0
                                        'Check class name exists
                                        txName = ""
                                        ' The subtotal restarts for the new group. refID falls
                                        ' back to TxLineClassID before any group class is looked
                                        ' up, so a failed group lookup leaves the line class in
                                        ' place.
                                        refID = New Intuit.Ipp.Data.ReferenceType
                                        refID.Value = TxLineClassID
                                        ' Grouping by class maps each tender head to a QuickBooks
                                        ' class named after it. That is "Adult Use" alone when
                                        ' there is no line class, or the parent class's full name
                                        ' joined with a colon when there is one. For example, a
                                        ' parent named Stores gives "Stores:Adult Use". A failed
                                        ' parent lookup falls back to the bare head name.
                                        If adultMedicalBreakout = 1 And adultMedicalGroupBy = "Class" Then
                                            If String.IsNullOrEmpty(TxLineClassID) Then
                                                txName = currentTenderHead
                                            Else
                                                classList = New List(Of Intuit.Ipp.Data.Class)
                                                Try
                                                    If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                        Dim fQBClass As String = "SELECT * FROM Class WHERE Id = '" & TxLineClassID & "'"
                                                        classList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Class)(fQBClass, _authTicketInfo, "Class")
                                                        If classList.Count <> 1 Then
                                                            txName = currentTenderHead
                                                        Else
                                                            txName = classList(0).FullyQualifiedName & ":" & currentTenderHead
                                                        End If
                                                    End If
                                                Catch ex As Exception
                                                    txName = currentTenderHead
                                                End Try
                                            End If
                                            classList = New List(Of Intuit.Ipp.Data.Class)
                                            Try
                                                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                    ' Single quotes in the name are escaped with a
                                                    ' backslash for the query. Only an exact single
                                                    ' match replaces refID. Otherwise, and on any
                                                    ' exception, which is swallowed, the lines keep
                                                    ' TxLineClassID.
                                                    Dim fQBClass As String = "SELECT * FROM Class WHERE FullyQualifiedName = '" & Replace(txName, "'", "\'") & "'"
                                                    classList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Class)(fQBClass, _authTicketInfo, "Class")
                                                    If classList.Count = 1 Then
                                                        refID = New Intuit.Ipp.Data.ReferenceType
                                                        refID.Value = classList(0).Id
                                                    End If
                                                End If
                                            Catch ex As Exception
                                            End Try

                                        End If
                                    End If

                                    Dim plItemList As New List(Of Intuit.Ipp.Data.Item)
                                    Dim pItem As New Intuit.Ipp.Data.Item
                                    ' Only used in the line description, which reads "Meadow"
                                    ' followed by the product type.
                                    phyProdType = _qBOnlineHelper.EscapeText(SRec.ProductType)
                                    'Get the product xref to get the QB Item
                                    prodXref = ""
                                    ' The product type is mapped to a QuickBooks item through the
                                    ' location's ProductXref. The item is read by Id only to get
                                    ' its full name, because that name, possibly with a tender
                                    ' suffix, is what the next lookup uses. Without a
                                    ' cross-reference entry, the name stays blank apart from any
                                    ' suffix.
                                    Dim productXref = entity.ProductXref.Find(Function(p) p.MeadowValue = SRec.ProductType)
                                    If Not productXref Is Nothing Then
                                        prodListID = productXref.QBItemListID
                                        plItemList = New List(Of Intuit.Ipp.Data.Item)
                                        pItem = New Intuit.Ipp.Data.Item
                                        Try
                                            If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                Dim fQBItem As String = "SELECT * FROM Item WHERE Id = '" & prodListID & "'"
                                                plItemList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Item)(fQBItem, _authTicketInfo, "Item")
                                                If plItemList.Count = 1 Then
                                                    'we have an Item object
                                                    prodXref = plItemList(0).FullyQualifiedName
                                                End If
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    End If
                                    ' Grouping by item appends the tender head to the item name.
                                    ' An item named Flower becomes "Flower Adult Use", and that
                                    ' separate item must exist in QuickBooks.
                                    If adultMedicalBreakout = 1 And adultMedicalGroupBy = "Item" Then
                                        prodXref &= " " & currentTenderHead
                                    End If

                                    Try
                                        If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                            ' The final item must match exactly once by full name.
                                            ' A miss or an exception clears created and okToLink
                                            ' and is logged. The row still becomes a line with no
                                            ' item Id, and its amounts still count, so the loop
                                            ' finishes and reports every missing item for the day.
                                            Dim fQBItem As String = "SELECT * FROM Item WHERE FullyQualifiedName = '" & Replace(prodXref, "'", "\'") & "'"
                                            plItemList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Item)(fQBItem, _authTicketInfo, "Item")
                                            If plItemList.Count <> 1 Then
                                                'FQN was not found as QB Item; fail it
                                                created = False
                                                okToLink = False
                                                CommonMethod.LogEntry(logErrorFile, Me.entity.EntityName & " Invoice for " & receiptDate.ToShortDateString, True)
                                                CommonMethod.LogEntry(logErrorFile, "Product Type '" & prodXref & "' is not set up as a QuickBooks Item.", True)
                                                CommonMethod.LogEntry(logFile, "Product Type '" & prodXref & "' is not set up as a QuickBooks Item.", True)
                                            Else
                                                'we have an Item object
                                                pItem = plItemList(0)
                                            End If
                                        End If
                                    Catch ex As Exception
                                        'Invoice cannot be created because FQN is not QB Item
                                        created = False
                                        okToLink = False
                                        CommonMethod.LogEntry(logErrorFile, Me.entity.EntityName & " Invoice for " & receiptDate.ToShortDateString, True)
                                        CommonMethod.LogEntry(logErrorFile, "Meadow Product Type '" & SRec.ProductType & "' is not set up as a QuickBooks Item.", True)
                                        CommonMethod.LogEntry(logFile, "Meadow Product Type '" & SRec.ProductType & "' is not set up as a QuickBooks Item.", True)
                                    End Try

                                    ' Sums line discounts for the day whether or not ShowDiscount
                                    ' is on.
                                    posDiscounts += SRec.TxnLineDiscount
                                    recLineNumber += 1

                                    ' With ShowDiscount on, the product line carries gross sales,
                                    ' and the row's discount goes to ordDiscList under the current
                                    ' head. With it off, the line is sales minus discount, and no
                                    ' discount entry is made from the row. Both round to cents
                                    ' away from zero, so 12.345 becomes 12.35.
                                    If entity.ShowDiscount IsNot Nothing AndAlso
                                    entity.ShowDiscount Then
                                        ' Create a Transaction Sales Item Line record
                                        txLine = CreateTxnSalesItemLine(pItem.Id, Math.Round(SRec.TxnSales, 2, MidpointRounding.AwayFromZero), refID.Value, recLineNumber, "Meadow " & phyProdType)
                                        ordDiscList = UpdateDiscountsReturnsList(ordDiscList, currentTenderHead, SRec.TxnLineDiscount)
                                    Else
                                        ' Create a Transaction Sales Item Line record
                                        txLine = CreateTxnSalesItemLine(pItem.Id, Math.Round(SRec.TxnSales - SRec.TxnLineDiscount, 2, MidpointRounding.AwayFromZero), refID.Value, recLineNumber, "Meadow " & phyProdType)
                                    End If

                                    'Add conditional transaction sales item line
                                    If txLine.Amount <> 0 Then invoiceLines.Add(txLine)

                                    ' Returns are gathered per head for every row, whatever
                                    ' ShowDiscount is, and become return lines later.
                                    returnsTotal += SRec.TxnReturns
                                    ordRetList = UpdateDiscountsReturnsList(ordRetList, currentTenderHead, SRec.TxnReturns)

                                    ' The line amount counts toward the sales total, the open
                                    ' balance and the group subtotal even when the line was
                                    ' dropped for being zero, since that adds nothing. COGS is
                                    ' summed from the raw rows for the journal entry.
                                    reportTotalSales += txLine.Amount
                                    netPayments += txLine.Amount
                                    currentTenderBreakout += txLine.Amount
                                    'Add the COGS to total cost value
                                    totalCOGS += SRec.TxnLineCOGS

                                Next

                                ' Any failed product item lookup stops the day here: nothing is
                                ' posted. linked keeps whatever the existing-invoice lookup set,
                                ' and okToLink is already False, so the saved date stays.
                                If Not created Then
                                    CommonMethod.LogEntry(logErrorFile, Me.entity.EntityName & " Sales Receipt for " & receiptDate.ToShortDateString, True)
                                    CommonMethod.LogEntry(logErrorFile, "Sales Receipt was not created", True)
                                    CommonMethod.LogEntry(logFile, "Invoice was not created", True)
                                Else

                                    'add subtotal line if different
                                    If invoiceLines.Count > 0 And Not String.IsNullOrEmpty(currentTenderHead) Then
                                        ' Closes the last open group, which the row loop never
                                        ' closes itself.
                                        recLineNumber += 1
                                        txLine = CreateTxnSubtotalLine(recLineNumber, currentTenderBreakout, currentTenderHead)
                                        invoiceLines.Add(txLine)
                                    End If

                                    'Add total Sales line
                                    If invoiceLines.Count > 0 Then
                                        recLineNumber += 1
                                        ' At this point reportTotalSales holds the product lines
                                        ' only; fees, credits, taxes and later lines are added to
                                        ' it after this line is built. The amount is formatted as
                                        ' a two-decimal currency string and converted back to
                                        ' Decimal.
                                        txLine = CreateTxnSubtotalLine(recLineNumber, CDec(reportTotalSales.ToString("C2")), "Total Sales")
                                        invoiceLines.Add(txLine)
                                    End If

                                    ' Exactly one payment summary must exist for the day. None, or
                                    ' several, send the day to the error branch at the end with no
                                    ' invoice posted.
                                    Dim paySummaries = From x In Me.meadowData.PaymentSummaryList Where x.ReceiptDate = receiptDate
                                    If paySummaries.Count = 1 Then

                                        'add POS Discounts
                                        If paySummaries.Single.OrderDiscountsAdult <> 0 Then
                                            ' Order-level discounts join the line discounts under
                                            ' fixed heads, adult then medical, whatever the
                                            ' breakout setting. They become invoice lines only
                                            ' when ShowDiscount is on.
                                            ordDiscList = UpdateDiscountsReturnsList(ordDiscList, "Adult Use", paySummaries.Single.OrderDiscountsAdult)
                                        End If
                                        If paySummaries.Single.OrderDiscountsMedical <> 0 Then
                                            ordDiscList = UpdateDiscountsReturnsList(ordDiscList, "Medical Use", paySummaries.Single.OrderDiscountsMedical)
                                        End If
                                        If entity.ShowDiscount IsNot Nothing AndAlso entity.ShowDiscount Then
                                            salesDiscount += posDiscounts
                                        End If

                                        'Use Fees for QB Fees item
                                        If paySummaries.Single.PayTypeFees <> 0 Then
                                            ' Fees become a positive line on the location's fees
                                            ' item with TxLineClassID and count toward sales and
                                            ' the open balance. Math.Round without a mode rounds
                                            ' half to even, so 0.125 becomes 0.12, unlike the
                                            ' away-from-zero rounding of product lines.
                                            recLineNumber += 1
                                            txLine = CreateTxnSalesItemLine(Me.entity.QBFeesItemID, Math.Round(paySummaries.Single.PayTypeFees, 2), TxLineClassID, recLineNumber, "")
                                            'Add conditional transaction sales item line
                                            If txLine.Amount <> 0 Then invoiceLines.Add(txLine)
                                            reportTotalSales += txLine.Amount
                                            netPayments += txLine.Amount
                                        End If

                                        ' Discount groups are posted in name order, so "Adult Use"
                                        ' comes before "Medical Use". Each group's item and class
                                        ' are resolved the same way as for product lines, starting
                                        ' from the discount item in settings.
                                        If ordDiscList.Count > 0 Then
                                            'sort by tender type adult/medical
                                            ordDiscList.Sort(Function(x, y) x.MeadowValue.CompareTo(y.MeadowValue))

                                            For Each ordDisc In ordDiscList
                                                'Create Sales Discount line
                                                txName = ""
                                                refID = New Intuit.Ipp.Data.ReferenceType
                                                refID.Value = TxLineClassID
                                                ' A group with a zero amount is skipped without any
                                                ' lookups or line.
                                                If ordDisc.Amount <> 0 Then
                                                    phyProdType = "Discounts"
                                                    prodXref = ""
                                                    prodListID = entity.QBDiscountItemID
                                                    Dim discItemList As New List(Of Intuit.Ipp.Data.Item)
                                                    Dim discItem As New Intuit.Ipp.Data.Item
                                                    Try
                                                        If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                            Dim fQBItem As String = "SELECT * FROM Item WHERE Id = '" & prodListID & "'"
                                                            discItemList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Item)(fQBItem, _authTicketInfo, "Item")
                                                            If discItemList.Count = 1 Then
                                                                'we have an Item object
                                                                prodXref = discItemList(0).FullyQualifiedName
                                                            End If
                                                        End If
                                                    Catch ex As Exception
                                                    End Try
                                                    ' Grouping by item expects an item named after the
                                                    ' discount item's full name followed by " Adult Use"
                                                    ' or " Medical Use".
                                                    If adultMedicalBreakout = 1 And adultMedicalGroupBy = "Item" Then
                                                        prodXref &= " " & ordDisc.MeadowValue
                                                    End If
                                                    discItemList = New List(Of Intuit.Ipp.Data.Item)
                                                    discItem = New Intuit.Ipp.Data.Item
                                                    Try
                                                        If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                            Dim fQBItem As String = "SELECT * FROM Item WHERE FullyQualifiedName = '" & Replace(prodXref, "'", "\'") & "'"
                                                            discItemList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Item)(fQBItem, _authTicketInfo, "Item")
                                                            ' A failed match clears created and okToLink, but
                                                            ' created is not checked again for this invoice, so
                                                            ' the invoice is still posted. The line keeps the
                                                            ' discount item Id from settings, and only the saved
                                                            ' date is held back.
                                                            If discItemList.Count <> 1 Then
                                                                'FQN was not found as QB Item; fail it
                                                                created = False
                                                                okToLink = False
                                                                CommonMethod.LogEntry(logErrorFile, Me.entity.EntityName & " Invoice for " & receiptDate.ToShortDateString, True)
                                                                CommonMethod.LogEntry(logErrorFile, "Discount Item '" & prodXref & "' is not a QuickBooks Item.", True)
                                                            Else
                                                                'we have an Item object
                                                                prodListID = discItemList(0).Id
                                                            End If
                                                        End If
                                                    Catch ex As Exception
                                                        'Invoice cannot be created because FQN is not QB Item
                                                        created = False
                                                        okToLink = False
                                                        CommonMethod.LogEntry(logErrorFile, Me.entity.EntityName & " Invoice for " & receiptDate.ToShortDateString, True)
                                                        CommonMethod.LogEntry(logErrorFile, "Discount Item '" & prodXref & "' is not a QuickBooks Item.", True)
                                                    End Try

                                                    If adultMedicalBreakout = 1 And adultMedicalGroupBy = "Class" Then
                                                        If String.IsNullOrEmpty(TxLineClassID) Then
                                                            txName = ordDisc.MeadowValue
                                                        Else
                                                            classList = New List(Of Intuit.Ipp.Data.Class)
                                                            Try
                                                                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                                    Dim fQBClass As String = "SELECT * FROM Class WHERE Id = '" & TxLineClassID & "'"
                                                                    classList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Class)(fQBClass, _authTicketInfo, "Class")
                                                                    If classList.Count <> 1 Then
                                                                        txName = ordDisc.MeadowValue
                                                                    Else
                                                                        txName = classList(0).FullyQualifiedName & ":" & ordDisc.MeadowValue
                                                                    End If
                                                                End If
                                                            Catch ex As Exception
                                                                txName = ordDisc.MeadowValue
                                                            End Try
                                                        End If
                                                        classList = New List(Of Intuit.Ipp.Data.Class)
                                                        Try
                                                            If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                                Dim fQBClass As String = "SELECT * FROM Class WHERE FullyQualifiedName = '" & Replace(txName, "'", "\'") & "'"
                                                                classList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Class)(fQBClass, _authTicketInfo, "Class")
                                                                If classList.Count = 1 Then
                                                                    refID = New Intuit.Ipp.Data.ReferenceType
                                                                    refID.Value = classList(0).Id
                                                                End If
                                                            End If
                                                        Catch ex As Exception
                                                        End Try
                                                    End If
                                                    'Create the discount sales line to invoice
                                                    If entity.ShowDiscount IsNot Nothing AndAlso entity.ShowDiscount Then
                                                        ' Discount lines are negative and lower only
                                                        ' netPayments, not reportTotalSales. Sales therefore
                                                        ' stay at gross while the open balance nets the
                                                        ' discount. Unlike other lines, they are added even
                                                        ' if the rounded amount is zero.
                                                        recLineNumber += 1
                                                        txLine = CreateTxnSalesItemLine(prodListID, Math.Round(-ordDisc.Amount.GetValueOrDefault, 2), refID.Value, recLineNumber, ordDisc.MeadowValue & " Discounts")
                                                        invoiceLines.Add(txLine)
                                                        netPayments += txLine.Amount
                                                    End If
                                                End If
                                            Next
                                        End If

                                        ' Credits and loyalty become negative lines by flipping
                                        ' the summary's sign, while adjustments keep their sign.
                                        ' All three use TxLineClassID and count toward both
                                        ' totals. Credits of 15 and loyalty of 5 add lines of -15
                                        ' and -5.
                                        If paySummaries.Single.Credits <> 0 Then
                                            recLineNumber += 1
                                            Dim creditAmount As Decimal = paySummaries.Single.Credits * -1
                                            txLine = CreateTxnSalesItemLine(Me.entity.QBCreditItemID, Math.Round(creditAmount, 2), TxLineClassID, recLineNumber, "")
                                            'Add conditional transaction sales item line
                                            If txLine.Amount <> 0 Then invoiceLines.Add(txLine)
                                            reportTotalSales += txLine.Amount
                                            netPayments += txLine.Amount
                                        End If

                                        ' Adjustments keep the summary's sign, so a positive
                                        ' adjustment raises sales and the open balance.
                                        If paySummaries.Single.Adjustments <> 0 Then
                                            recLineNumber += 1
                                            txLine = CreateTxnSalesItemLine(entity.QBAdjustmentItemID, Math.Round(paySummaries.Single.Adjustments, 2), TxLineClassID, recLineNumber, "")
                                            'Add conditional transaction sales item line
                                            If txLine.Amount <> 0 Then invoiceLines.Add(txLine)
                                            reportTotalSales += txLine.Amount
                                            netPayments += txLine.Amount
                                        End If

                                        ' Loyalty is negated like credits before it becomes a
                                        ' line.
                                        If paySummaries.Single.Loyalty <> 0 Then
                                            recLineNumber += 1
                                            Dim loyaltyAmount As Decimal = paySummaries.Single.Loyalty * -1
                                            txLine = CreateTxnSalesItemLine(entity.QBLoyaltyItemID, Math.Round(loyaltyAmount, 2), TxLineClassID, recLineNumber, "")
                                            'Add conditional transaction sales item line
                                            If txLine.Amount <> 0 Then invoiceLines.Add(txLine)
                                            reportTotalSales += txLine.Amount
                                            netPayments += txLine.Amount
                                        End If

                                        ' Return groups follow the same path as discounts,
                                        ' starting from the return item in settings. The line is
                                        ' written whatever ShowDiscount is, and its negated amount
                                        ' counts toward sales as well as the open balance.
                                        If ordRetList.Count > 0 Then
                                            'sort by tender type
                                            ordRetList.Sort(Function(x, y) x.MeadowValue.CompareTo(y.MeadowValue))

                                            For Each ordRet In ordRetList
                                                'Create Sales Return line
                                                txName = ""
                                                refID = New Intuit.Ipp.Data.ReferenceType
                                                refID.Value = TxLineClassID
                                                If ordRet.Amount <> 0 Then
                                                    phyProdType = "Returns"
                                                    prodXref = ""
                                                    prodListID = entity.QBReturnItemID
                                                    Dim retItemList As New List(Of Intuit.Ipp.Data.Item)
                                                    Dim retItem As New Intuit.Ipp.Data.Item
                                                    Try
                                                        If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                            Dim fQBItem As String = "SELECT * FROM Item WHERE Id = '" & prodListID & "'"
                                                            retItemList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Item)(fQBItem, _authTicketInfo, "Item")
                                                            If retItemList.Count = 1 Then
                                                                'we have an Item object
                                                                prodXref = retItemList(0).FullyQualifiedName
                                                            End If
                                                        End If
                                                    Catch ex As Exception
                                                    End Try
                                                    ' Grouping by item expects the return item's full
                                                    ' name followed by " Adult Use" or " Medical Use".
                                                    If adultMedicalBreakout = 1 And adultMedicalGroupBy = "Item" Then
                                                        prodXref &= " " & ordRet.MeadowValue
                                                    End If
                                                    retItemList = New List(Of Intuit.Ipp.Data.Item)
                                                    retItem = New Intuit.Ipp.Data.Item
                                                    Try
                                                        If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                            Dim fQBItem As String = "SELECT * FROM Item WHERE FullyQualifiedName = '" & Replace(prodXref, "'", "\'") & "'"
                                                            retItemList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Item)(fQBItem, _authTicketInfo, "Item")
                                                            ' As with discounts, a failed match only clears
                                                            ' okToLink and so holds back the saved date. The
                                                            ' line still goes on the posted invoice with the
                                                            ' return item Id from settings.
                                                            If retItemList.Count <> 1 Then
                                                                'FQN was not found as QB Item; fail it
                                                                created = False
                                                                okToLink = False
                                                                CommonMethod.LogEntry(logErrorFile, Me.entity.EntityName & " Invoice for " & receiptDate.ToShortDateString, True)
                                                                CommonMethod.LogEntry(logErrorFile, "Return Item '" & prodXref & "' is not a QuickBooks Item.", True)
                                                            Else
                                                                'we have an Item object
                                                                prodListID = retItemList(0).Id
                                                            End If
                                                        End If
                                                    Catch ex As Exception
                                                        'Invoice cannot be created because FQN is not QB Item
                                                        created = False
                                                        okToLink = False
                                                        CommonMethod.LogEntry(logErrorFile, Me.entity.EntityName & " Invoice for " & receiptDate.ToShortDateString, True)
                                                        CommonMethod.LogEntry(logErrorFile, "Return Item '" & prodXref & "' is not a QuickBooks Item.", True)
                                                    End Try

                                                    If adultMedicalBreakout = 1 And adultMedicalGroupBy = "Class" Then
                                                        If String.IsNullOrEmpty(TxLineClassID) Then
                                                            txName = ordRet.MeadowValue
                                                        Else
                                                            classList = New List(Of Intuit.Ipp.Data.Class)
                                                            Try
                                                                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                                    Dim fQBClass As String = "SELECT * FROM Class WHERE Id = '" & TxLineClassID & "'"
                                                                    classList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Class)(fQBClass, _authTicketInfo, "Class")
                                                                    If classList.Count <> 1 Then
                                                                        txName = ordRet.MeadowValue
                                                                    Else
                                                                        txName = classList(0).FullyQualifiedName & ":" & ordRet.MeadowValue
                                                                    End If
                                                                End If
                                                            Catch ex As Exception
                                                                txName = ordRet.MeadowValue
                                                            End Try
                                                        End If
                                                        classList = New List(Of Intuit.Ipp.Data.Class)
                                                        Try
                                                            If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                                Dim fQBClass As String = "SELECT * FROM Class WHERE FullyQualifiedName = '" & Replace(txName, "'", "\'") & "'"
                                                                classList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Class)(fQBClass, _authTicketInfo, "Class")
                                                                If classList.Count = 1 Then
                                                                    refID = New Intuit.Ipp.Data.ReferenceType
                                                                    refID.Value = classList(0).Id
                                                                End If
                                                            End If
                                                        Catch ex As Exception
                                                        End Try
                                                    End If
                                                    'Create the return sales line to invoice
                                                    recLineNumber += 1
                                                    txLine = CreateTxnSalesItemLine(prodListID, Math.Round(-ordRet.Amount.GetValueOrDefault, 2), refID.Value, recLineNumber, ordRet.MeadowValue & " Returns")

                                                    'Add conditional transaction sales item line
                                                    If txLine.Amount <> 0 Then invoiceLines.Add(txLine)
                                                    reportTotalSales += txLine.Amount
                                                    netPayments += txLine.Amount
                                                End If
                                            Next
                                        End If

                                        ' Each non-zero tax in the summary becomes a line on its
                                        ' own item, described by its Meadow name. It counts toward
                                        ' sales and the open balance.
                                        For Each tax In paySummaries.Single.TaxList
                                            If tax.Amount <> 0 Then
                                                recLineNumber += 1
                                                txLine = CreateTxnSalesItemLine(tax.QBListID, Math.Round(tax.Amount.GetValueOrDefault, 2), TxLineClassID, recLineNumber, tax.MeadowValue)
                                                'Add conditional transaction sales item line
                                                If txLine.Amount <> 0 Then invoiceLines.Add(txLine)
                                                reportTotalSales += txLine.Amount
                                                netPayments += txLine.Amount
                                            End If
                                        Next

                                        ' Payments are sorted by uppercased name, and this order
                                        ' is reused when they are posted below.
                                        paySummaries.Single.PaymentList.Sort(Function(x, y) x.MeadowValue.ToUpper.CompareTo(y.MeadowValue.ToUpper))
                                        ' Each payment plus its fee is taken off netPayments.
                                        ' Lines totalling 550 against payments of 300 and 240
                                        ' leave netPayments at 10, which is an open balance.
                                        For Each payment In paySummaries.Single.PaymentList
                                            totalPayments += payment.Amount + payment.FeeAmount
                                            netPayments -= payment.Amount + payment.FeeAmount
                                            qboDebitTotal += payment.DebitRoundUpAmount
                                        Next
                                        ' True whenever the invoice lines and the payments
                                        ' disagree, in either direction.
                                        Dim openBalance = netPayments <> 0
                                        'if payments are negative or do not match the sales, add an adjustment line
                                        If totalPayments < 0 OrElse openBalance Then
                                            ' An offset line on the Total Sales Offset item closes
                                            ' the gap, but only when the invoice already has
                                            ' lines. The amount is not rounded, and it counts
                                            ' toward both totals.
                                            If invoiceLines.Count > 0 Then
                                                'Use the Total Sales Offset item
                                                If totalPayments < 0 Then
                                                    recLineNumber += 1
                                                    Dim lineDescription As String = "Sales Adjustment for Negative Payment"

                                                    ' With a negative payment total, the line is
                                                    ' -totalPayments - netPayments. Sales of 100 against
                                                    ' payments of 120 and -140 give totalPayments -20
                                                    ' and netPayments 120. The line is 20 - 120 = -100,
                                                    ' and netPayments ends at 20.
                                                    txLine = CreateTxnSalesItemLine(entity.QBTotalSalesOffsetItemID, -totalPayments - netPayments, TxLineClassID, recLineNumber, lineDescription)
                                                    'Add conditional transaction sales item line
                                                    If txLine.Amount <> 0 Then invoiceLines.Add(txLine)

                                                    reportTotalSales += txLine.Amount
                                                    netPayments += txLine.Amount
                                                Else
                                                    recLineNumber += 1
                                                    Dim lineDescription As String = "Total Sales Adjustment"

                                                    ' A normal gap is closed exactly. With netPayments
                                                    ' at 10, the line is -10 and netPayments ends at 0.
                                                    txLine = CreateTxnSalesItemLine(entity.QBTotalSalesOffsetItemID, -netPayments, TxLineClassID, recLineNumber, lineDescription)
                                                    'Add conditional transaction sales item line
                                                    If txLine.Amount <> 0 Then invoiceLines.Add(txLine)

                                                    reportTotalSales += txLine.Amount
                                                    netPayments += txLine.Amount
                                                End If
                                            End If
                                        End If

                                        invoice.Line = invoiceLines.ToArray
                                        'push Invoice to QBO
                                        If invoiceExists Then
                                            ' When the invoice exists, only its Id and DocNumber
                                            ' are copied in and nothing is sent. The existing
                                            ' invoice keeps its own lines, and the lines built
                                            ' here serve only the payment amounts.
                                            invoice.Id = existingInvoiceId
                                            invoice.DocNumber = docnumber
                                        Else
                                            ' The new invoice is added and replaced by the
                                            ' returned object, whose Id the payments and credit
                                            ' memos link to.
                                            Try
                                                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                    invoice = _qBOnlineHelper.Add(Of Intuit.Ipp.Data.Invoice)(_authTicketInfo, invoice)
                                                    CommonMethod.LogEntry(logFile, "Invoice Added. Invoice amount " & invoice.TotalAmt.ToString("C2"), False)
                                                    exists = True
                                                    linked = True
                                                End If
                                            Catch ex As Exception
                                                Dim errmsg As String
                                                errmsg = "There was an error accessing QuickBooks Online while adding the Invoice" & vbLf & vbLf & ex.Message
                                                If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                                    errmsg &= vbLf & vbLf & "Inner Exception " & ex.InnerException.Message
                                                End If
                                                MessageBox.Show(errmsg, "File Selection", MessageBoxButtons.OK)
                                                ' The date is advanced here because Continue Do
                                                ' skips the advance at the bottom of the loop.
                                                receiptDate = receiptDate.AddDays(1)
                                                okToLink = False
                                                ' The day ends here, before its payments and COGS entry,
                                                ' and the saved date does not move.
                                                linked = False
                                                Continue Do
                                            End Try
                                        End If

                                        'Process payment Receipts if payments are more than credits
                                        Dim netSalesCredit As Decimal = 0
                                        ' Each payment is posted separately, in the sorted order.
                                        For Each payment In paySummaries.Single.PaymentList
                                            ' The payment plus its fee is adjusted by the day's
                                            ' debit round-up total: added for the payment named
                                            ' DEBIT and taken from the one named CASH, in any
                                            ' letter case. For debit 100 and cash 200 with
                                            ' round-ups of 0.75, this gives 100.75 and 199.25.
                                            netSalesCredit = payment.Amount + payment.FeeAmount
                                            If payment.MeadowValue.ToUpper = "DEBIT" Then
                                                netSalesCredit += qboDebitTotal
                                            ElseIf payment.MeadowValue.ToUpper = "CASH" Then
                                                netSalesCredit -= qboDebitTotal
                                            End If
                                            ' A positive result becomes a payment against the
                                            ' invoice, and a negative one becomes a credit memo. A
                                            ' zero result posts nothing.
                                            If netSalesCredit > 0 Then
                                                payExists = False
                                                Dim existsReceipt As New List(Of Intuit.Ipp.Data.Payment)

                                                'delete duplicate payments linked to the invoice
                                                Try
                                                    If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                        ' Earlier payments for the same customer and date
                                                        ' are examined, so a rerun does not leave duplicates
                                                        ' against this invoice. A payment matches when it is
                                                        ' not noted as Voided (any case), uses this payment
                                                        ' method, and has the same reference ignoring case.
                                                        ' Each match linked to this invoice is deleted.
                                                        Dim payFilter As String = "SELECT * FROM Payment WHERE CustomerRef = '" & Me.entity.QBReceiptCustomerItemID & "' AND TxnDate = '" & receiptDate.ToString("yyyy-MM-dd") & "'"
                                                        existsReceipt = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Payment)(payFilter, _authTicketInfo, "")
                                                        If existsReceipt.Count > 0 Then
                                                            For Each fReceipt As Intuit.Ipp.Data.Payment In existsReceipt
                                                                If fReceipt.PrivateNote Is Nothing OrElse fReceipt.PrivateNote.ToUpper <> "Voided".ToUpper Then
                                                                    Dim payInvVal As String = "Meadow " & payment.MeadowValue
                                                                    ' The cap keeps "Meadow " plus at most the first 14
                                                                    ' characters of the name. "Meadow Credit Card Visa"
                                                                    ' becomes "Meadow Credit Card Vi".
                                                                    If payInvVal.Length > 21 Then payInvVal = payInvVal.Substring(0, 21)
                                                                    If fReceipt.PaymentMethodRef?.Value = payment.QBPaymentMethodListID And
                                                                       fReceipt.PaymentRefNum?.ToUpper = payInvVal.ToUpper Then
                                                                        For Each pline As Intuit.Ipp.Data.Line In fReceipt.Line
                                                                            If pline.DetailType = Intuit.Ipp.Data.LineDetailTypeEnum.PaymentLineDetail Then
                                                                                For Each linkedTxn As Intuit.Ipp.Data.LinkedTxn In pline.LinkedTxn
                                                                                    If linkedTxn.TxnId = invoice.Id Then
                                                                                        'Delete the Payment linked to the Invoice
                                                                                        Try
                                                                                            If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                                                                fReceipt = _qBOnlineHelper.Delete(Of Intuit.Ipp.Data.Payment)(_authTicketInfo, fReceipt)
                                                                                                Dim logMessage As String = payInvVal & " payment for " & fReceipt.TotalAmt.ToString("C2") & " deleted."
                                                                                                CommonMethod.LogEntry(logFile, logMessage, False)
                                                                                                Exit For
                                                                                            End If
                                                                                        Catch ex As Exception
                                                                                            ' A failed delete is shown and logged to both files
                                                                                            ' but does not stop the day. The new payment is
                                                                                            ' still added afterwards.
                                                                                            Dim logMessage As String = "Exception error deleting Invoice payment. See logs for more information."
                                                                                            CommonMethod.LogEntry(logFile, logMessage, False)
                                                                                            'Log this error
                                                                                            logMessage = "Exception error deleting Invoice payment." & vbLf & vbLf & ex.Message
                                                                                            If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                                                                                logMessage &= vbLf & vbLf & "Inner Exception: " & ex.InnerException.Message
                                                                                            End If
                                                                                            MessageBox.Show(logMessage, "Exception Error", MessageBoxButtons.OK)
                                                                                            CommonMethod.LogEntry(logFile, logMessage, False)
                                                                                            CommonMethod.LogEntry(logErrorFile, logMessage, True)
                                                                                        End Try
                                                                                    End If

                                                                                Next
                                                                                ' Only the first payment-detail line of each payment
                                                                                ' is examined. This leaves the line loop after it.
                                                                                Exit For
                                                                            End If
                                                                        Next
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    End If
                                                Catch ex As Exception
                                                    ' A failed lookup, unlike a failed delete, ends the
                                                    ' day through the day-level catch.
                                                    okToLink = False
                                                    Throw
                                                End Try

                                                ' Nothing in this branch sets payExists, so after
                                                ' the delete pass a new payment for netSalesCredit
                                                ' is added against the invoice.
                                                If Not payExists Then
                                                    Dim payReceipt As Intuit.Ipp.Data.Payment = CreatePayment(invoice.Id, Me.entity.QBReceiptCustomerItemID, payment, receiptDate, netSalesCredit)
                                                    Try
                                                        If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                            payReceipt = _qBOnlineHelper.Add(Of Intuit.Ipp.Data.Payment)(_authTicketInfo, payReceipt)
                                                            CommonMethod.LogEntry(logFile, "Payment applied for net Meadow payment type '" & payment.MeadowValue & "'. Payment amount " & payReceipt.TotalAmt.ToString("C2"), False)
                                                        End If
                                                    Catch ex As Exception
                                                        ' A failed payment add is shown, but the remaining
                                                        ' payments and the COGS entry are still processed.
                                                        ' paymentsOK and okToLink keep the saved date from
                                                        ' moving.
                                                        paymentsOK = False
                                                        okToLink = False
                                                        Dim errmsg As String
                                                        errmsg = "There was an Error accessing QuickBooks Online for the Meadow payment type '" & payment.MeadowValue & "' payment " & vbLf & vbLf & ex.Message
                                                        If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                                            errmsg &= vbLf & vbLf & "Inner Exception " & ex.InnerException.Message
                                                        End If
                                                        MessageBox.Show(errmsg, "File Selection", MessageBoxButtons.OK)
                                                    End Try
                                                End If
                                            ElseIf netSalesCredit < 0 Then
                                                'add Credit Memo for negative net payment
                                                payExists = False
                                                ' A credit memo counts as already done when any
                                                ' existing memo for the customer and date has a
                                                ' sales line whose class equals txID. The Exit For
                                                ' leaves only that memo's line loop.
                                                Dim existsCreditMemo As New List(Of Intuit.Ipp.Data.CreditMemo)
                                                Try
                                                    If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                        Dim creditFilter As String = "SELECT * FROM CreditMemo WHERE CustomerRef = '" & Me.entity.QBReceiptCustomerItemID & "' AND TxnDate = '" & receiptDate.ToString("yyyy-MM-dd") & "'"
                                                        existsCreditMemo = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.CreditMemo)(creditFilter, _authTicketInfo, "")
                                                        If existsCreditMemo.Count > 0 Then
                                                            For Each fReceipt As Intuit.Ipp.Data.CreditMemo In existsCreditMemo
                                                                For Each pline As Intuit.Ipp.Data.Line In fReceipt.Line
                                                                    If pline.DetailType = Intuit.Ipp.Data.LineDetailTypeEnum.SalesItemLineDetail Then
                                                                        If DirectCast(pline.AnyIntuitObject, Intuit.Ipp.Data.SalesItemLineDetail).ClassRef?.Value = txID Then
                                                                            payExists = True
                                                                            CommonMethod.LogEntry(logFile, "Meadow payment type '" & payment.MeadowValue & "' credit memo already exists for Invoice " & invoice.DocNumber & ". New Credit Memo is not added.", False)
                                                                            Exit For
                                                                        End If
                                                                    End If
                                                                Next
                                                            Next
                                                        End If
                                                    End If
                                                Catch ex As Exception
                                                    okToLink = False
                                                    Throw
                                                End Try
                                                If Not payExists Then

                                                    ' The memo is built from the invoice, the payment,
                                                    ' the negative amount and both class ids, then
                                                    ' added.
                                                    Dim creditReceipt As Intuit.Ipp.Data.CreditMemo = CreateCreditMemo(invoice, payment, Me.entity.QBReceiptCustomerItemID, receiptDate, netSalesCredit, TxLineClassID, Me.entity.QBClassID)
                                                    Try
                                                        If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                            creditReceipt = _qBOnlineHelper.Add(Of Intuit.Ipp.Data.CreditMemo)(_authTicketInfo, creditReceipt)
                                                            CommonMethod.LogEntry(logFile, "Credit Memo For negative Meadow payment type '" & payment.MeadowValue & "' added. Negative cash amount " & netSalesCredit.ToString("C2"), False)
                                                        End If
                                                    Catch ex As Exception
                                                        ' The date is advanced here because Continue Do
                                                        ' skips the bottom of the loop. Any remaining
                                                        ' payments of the day are not posted.
                                                        receiptDate = receiptDate.AddDays(1)
                                                        Dim errmsg As String
                                                        errmsg = "There was an Error accessing QuickBooks Online while adding negative Meadow payment type '" & payment.MeadowValue & "' Credit Memo" & vbLf & vbLf & ex.Message
                                                        If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                                            errmsg &= vbLf & vbLf & "Inner Exception " & ex.InnerException.Message
                                                        End If
                                                        MessageBox.Show(errmsg, "File Selection", MessageBoxButtons.OK)
                                                        ' As for the invoice: the day ends here and the saved date stops.
                                                        okToLink = False
                                                        Continue Do
                                                    End Try
                                                End If
                                            End If
                                        Next

                                        ' The COGS journal is handled only when the day has an
                                        ' invoice, found or added.
                                        If linked Then
                                            Dim cogsExists As Boolean = False
                                            Dim existsJournal As New List(Of Intuit.Ipp.Data.JournalEntry)
                                            Try
                                                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                    ' An existing "Sales COGS" entry for the date counts
                                                    ' as posted. With class tracking on, it must have a
                                                    ' journal line whose class is txID; otherwise any
                                                    ' such entry counts.
                                                    Dim cogsFilter As String = "SELECT * FROM JournalEntry WHERE DocNumber = 'Sales COGS' AND TxnDate = '" & receiptDate.ToString("yyyy-MM-dd") & "'"
                                                    existsJournal = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.JournalEntry)(cogsFilter, _authTicketInfo, "")
                                                    If existsJournal.Count > 0 Then
                                                        If Me.classTrackingEnabled Then
                                                            'Journal Entry has a line with the class
                                                            For Each fReceipt As Intuit.Ipp.Data.JournalEntry In existsJournal
                                                                For Each pline As Intuit.Ipp.Data.Line In fReceipt.Line
                                                                    If pline.DetailType = Intuit.Ipp.Data.LineDetailTypeEnum.JournalEntryLineDetail Then
                                                                        If DirectCast(pline.AnyIntuitObject, Intuit.Ipp.Data.JournalEntryLineDetail).ClassRef?.Value = txID Then
                                                                            cogsExists = True
                                                                            journalPosted = True
                                                                            Exit For
                                                                        End If
                                                                    End If
                                                                Next
                                                            Next
                                                        Else
                                                            cogsExists = True
                                                            journalPosted = True
                                                        End If
                                                    End If
                                                End If
                                            Catch ex As Exception
                                                okToLink = False
                                                Throw
                                            End Try

                                            'For COGS
                                            'Create JournalEntryLineDetail with PostingType Debit for the COGS account
                                            'Create JournalEntryLineDetail with PostingType Credit for the Inventory Asset account
                                            If totalCOGS = 0 Then
                                                ' A day whose costs total zero counts as journaled
                                                ' without posting anything. This includes a day
                                                ' whose row costs cancel out.
                                                journalPosted = True
                                            Else
                                                If cogsExists Then
                                                    CommonMethod.LogEntry(logFile, "COGS Journal Entry already exists for " & receiptDate.ToShortDateString & ". New Sales COGS Journal Entry is not added.", False)
                                                Else
                                                    ' Detail mode posts one debit/credit pair per sales
                                                    ' row, using that product's accounts from
                                                    ' ProductXref. Positive cost debits the COGS account
                                                    ' (medical, adult or plain, by tender head) and
                                                    ' credits inventory asset. Negative cost is made
                                                    ' positive and the sides swap: -12.50 on a medical
                                                    ' row debits the inventory asset account and credits
                                                    ' the medical COGS account.
                                                    If Me.entity.DetailSalesCOGS Then
                                                        Dim missingXref As Boolean = False
                                                        Dim journalEntry As New Intuit.Ipp.Data.JournalEntry
                                                        Dim journalLines As New List(Of Intuit.Ipp.Data.Line)
                                                        journalEntry.TxnDate = receiptDate.Date
                                                        journalEntry.TxnDateSpecified = True
                                                        journalEntry.DocNumber = "Sales COGS"
                                                        'For each product type in Sales; create a Debit and Credit JournalEntryLineDetail pair
                                                        For Each SRec In dtlList
                                                            If Me.entity.BreakoutAdultMedical IsNot Nothing AndAlso Me.entity.BreakoutAdultMedical Then
                                                                If SRec.Medical Then
                                                                    txLineTenderHead = "Medical Use"
                                                                Else
                                                                    txLineTenderHead = "Adult Use"
                                                                End If
                                                            Else
                                                                txLineTenderHead = ""
                                                            End If
                                                            ' The row's own cost. totalCOGS is the day's sum and
                                                            ' is used only for the zero test and the log.
                                                            Dim totalCOGS1 As Decimal = SRec.TxnLineCOGS
                                                            Dim queryProdSpec = From x In entity.ProductXref Where x.MeadowValue = SRec.ProductType
                                                            ' The product must map to exactly one ProductXref
                                                            ' entry. Otherwise missingXref is set, the reason is
                                                            ' logged, and the loop goes on so every unmapped
                                                            ' product is reported.
                                                            If queryProdSpec.Count = 1 Then
                                                                'record with one element
                                                                Dim cogsAccount As String
                                                                Dim invAssetAccount As String

                                                                If totalCOGS1 > 0 Then
                                                                    invAssetAccount = queryProdSpec.Single.QBInventoryAssetListID
                                                                    If Not String.IsNullOrEmpty(txLineTenderHead) Then
                                                                        If txLineTenderHead = "Medical Use" Then
                                                                            cogsAccount = queryProdSpec.Single.QBCOGSMedicalListID
                                                                        Else
                                                                            cogsAccount = queryProdSpec.Single.QBCOGSAdultListID
                                                                        End If
                                                                    Else
                                                                        cogsAccount = queryProdSpec.Single.QBCostOfGoodsSoldListID
                                                                    End If
                                                                Else
                                                                    ' Negating keeps both journal amounts positive, and
                                                                    ' the sign moves into which account is debited. A
                                                                    ' row with zero cost also takes this branch and
                                                                    ' gives a pair of zero lines.
                                                                    totalCOGS1 *= -1
                                                                    invAssetAccount = queryProdSpec.Single.QBCostOfGoodsSoldListID
                                                                    cogsAccount = queryProdSpec.Single.QBInventoryAssetListID

                                                                    If Not String.IsNullOrEmpty(txLineTenderHead) Then
                                                                        If txLineTenderHead = "Medical Use" Then
                                                                            invAssetAccount = queryProdSpec.Single.QBCOGSMedicalListID
                                                                        Else
                                                                            invAssetAccount = queryProdSpec.Single.QBCOGSAdultListID
                                                                        End If
                                                                    End If
                                                                End If

                                                                'Basic default description
                                                                Dim lineDescrip As String = "Invoice " & invoice.DocNumber & " COGS" & " For " & invoice.TxnDate.ToShortDateString
                                                                'Create Debit and Credit JournalEntryLineDetail as a group of 2
                                                                Dim txJLine As Intuit.Ipp.Data.Line = CreateTxnJournalEntryLine(Intuit.Ipp.Data.PostingTypeEnum.Debit, cogsAccount, totalCOGS1, entity.QBClassID, lineDescrip)
                                                                ' Both lines carry the location's class id and a
                                                                ' description built from the invoice's DocNumber and
                                                                ' date. For an existing invoice, that is its own
                                                                ' number.
                                                                journalLines.Add(txJLine)
                                                                txJLine = CreateTxnJournalEntryLine(Intuit.Ipp.Data.PostingTypeEnum.Credit, invAssetAccount, totalCOGS1, entity.QBClassID, lineDescrip)
                                                                journalLines.Add(txJLine)
                                                            Else

                                                                'flag the missing settings so the journal entry is not posted, then continue
                                                                missingXref = True
                                                                'check if it's missing or duplicate record
                                                                If queryProdSpec.Count = 0 Then
                                                                    'missing
                                                                    CommonMethod.LogEntry(logFile, "Inventory Asset and COGS Account settings entry for '" & SRec.ProductType & "' is missing.", False)
                                                                    CommonMethod.LogEntry(logFile, "  COGS Journal entry is not created.", False)
                                                                    CommonMethod.LogEntry(logErrorFile, "Inventory Asset and COGS Account settings entry for '" & SRec.ProductType & "' is missing.", True)
                                                                    CommonMethod.LogEntry(logErrorFile, "  COGS Journal entry is not created.", True)
                                                                Else
                                                                    CommonMethod.LogEntry(logFile, "Multiple Inventory Asset and COGS Account settings entries for '" & SRec.ProductType & "'.", False)
                                                                    CommonMethod.LogEntry(logFile, "  COGS Journal entry is not created.", False)
                                                                    CommonMethod.LogEntry(logErrorFile, "Multiple Inventory Asset and COGS Account settings entries for '" & SRec.ProductType & "'.", True)
                                                                    CommonMethod.LogEntry(logErrorFile, "  COGS Journal entry is not created.", True)
                                                                End If
                                                                'Always add validation error
                                                                msg = "COGS Journal entry is not created"
                                                                ' The shared validation message is added to
                                                                ' meadowData.ValidationErrors once, however many
                                                                ' products are unmapped.
                                                                Dim existsError = From x In meadowData.ValidationErrors Where x = msg
                                                                If existsError.Count = 0 Then
                                                                    meadowData.ValidationErrors.Add(msg)
                                                                End If
                                                            End If
                                                        Next
                                                        'Post the lines in a new Journal Entry
                                                        journalEntry.Line = journalLines.ToArray()
                                                        ' Any unmapped product withholds the whole entry, so
                                                        ' no partial journal is posted, and it holds the
                                                        ' saved date.
                                                        If missingXref Then
                                                            journalPosted = False
                                                            okToLink = False
                                                        Else
                                                            Try
                                                                If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                                    ' The added entry replaces the local one so its
                                                                    ' assigned Id can be logged.
                                                                    journalEntry = _qBOnlineHelper.Add(Of Intuit.Ipp.Data.JournalEntry)(_authTicketInfo, journalEntry)
                                                                    CommonMethod.LogEntry(logFile, "Inventory COGS Journal Entry Ref Number '" & journalEntry.DocNumber & "', ID '" & journalEntry.Id & "' is added. Total COGS: " & totalCOGS.ToString("C2"), False)
                                                                    receiptCreated = True
                                                                    journalPosted = True
                                                                End If
                                                            Catch ex As Exception
                                                                Dim errmsg As String = "QB SDK error adding the Inventory COGS  Journal Entry" & vbLf & vbLf & ex.Message
                                                                If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                                                    errmsg &= vbLf & vbLf & "Inner Exception: " & ex.InnerException.Message
                                                                End If
                                                                MessageBox.Show(errmsg, "SDK Error", MessageBoxButtons.OK)
                                                                CommonMethod.LogEntry(logFile, errmsg, False)
                                                                CommonMethod.LogEntry(logErrorFile, errmsg, True)
                                                                journalPosted = False
                                                                okToLink = False
                                                            End Try
                                                        End If
                                                    Else
                                                        ' Summary mode posts a single pair for the day's
                                                        ' total between the location's inventory-adjustment
                                                        ' COGS and asset accounts. A negative total uses the
                                                        ' same swap: a total of -40 debits the asset account
                                                        ' 40 and credits the COGS account 40.
                                                        Dim journalEntry As New Intuit.Ipp.Data.JournalEntry
                                                        Dim journalLines As New List(Of Intuit.Ipp.Data.Line)
                                                        journalEntry.TxnDate = receiptDate.Date
                                                        journalEntry.TxnDateSpecified = True
                                                        journalEntry.DocNumber = "Sales COGS"

                                                        Dim cogsAmount As Decimal = totalCOGS
                                                        Dim invAssetAccount As String
                                                        Dim cogsAccount As String
                                                        If totalCOGS > 0 Then
                                                            'cost adjustment is a debit of cogs qbo account
                                                            invAssetAccount = Me.entity.QBInvAdjustInvAssetAccountID
                                                            cogsAccount = Me.entity.QBInvAdjustCOGSAccountID
                                                        Else
                                                            'cost adjustment is a credit of cogs qbo account
                                                            cogsAmount *= -1
                                                            cogsAccount = Me.entity.QBInvAdjustInvAssetAccountID
                                                            invAssetAccount = Me.entity.QBInvAdjustCOGSAccountID
                                                        End If
                                                        'Basic default description
                                                        Dim lineDescrip As String = "Invoice " & invoice.DocNumber & " COGS" & " For " & invoice.TxnDate.ToShortDateString
                                                        'Create Debit and Credit JournalEntryLineDetail as a group of 2
                                                        Dim txJLine As Intuit.Ipp.Data.Line = CreateTxnJournalEntryLine(Intuit.Ipp.Data.PostingTypeEnum.Debit, cogsAccount, cogsAmount, entity.QBClassID, lineDescrip)
                                                        journalLines.Add(txJLine)
                                                        txJLine = CreateTxnJournalEntryLine(Intuit.Ipp.Data.PostingTypeEnum.Credit, invAssetAccount, cogsAmount, entity.QBClassID, lineDescrip)
                                                        journalLines.Add(txJLine)

                                                        journalEntry.Line = journalLines.ToArray
                                                        Try
                                                            If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                                journalEntry = _qBOnlineHelper.Add(Of Intuit.Ipp.Data.JournalEntry)(_authTicketInfo, journalEntry)
                                                                CommonMethod.LogEntry(logFile, "Inventory COGS Journal Entry Ref Number '" & journalEntry.DocNumber & "', ID '" & journalEntry.Id & "' is added. Total COGS: " & totalCOGS.ToString("C2"), False)
                                                                receiptCreated = True
                                                                journalPosted = True
                                                            End If
                                                        Catch ex As Exception
                                                            Dim errmsg As String = "QB SDK error adding the Inventory COGS  Journal Entry" & vbLf & vbLf & ex.Message
                                                            If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                                                errmsg &= vbLf & vbLf & "Inner Exception: " & ex.InnerException.Message
                                                            End If
                                                            MessageBox.Show(errmsg, "SDK Error", MessageBoxButtons.OK)
                                                            CommonMethod.LogEntry(logFile, errmsg, False)
                                                            CommonMethod.LogEntry(logErrorFile, errmsg, True)
                                                            journalPosted = False
                                                            okToLink = False
                                                        End Try
                                                    End If
                                                End If
                                            End If
                                        End If

                                    Else
                                        ' No single payment summary for the day: nothing is
                                        ' posted. The error is logged to both files and shown
                                        ' unless hideGUI is set.
                                        okToLink = False
                                        Dim errMsg As String = "Error while processing " & Me.entity.EntityName & " Invoice for " & receiptDate.ToShortDateString & ". Payment information not found. Sales receipt is not added to QuickBooks"
                                        CommonMethod.LogEntry(logFile, errMsg, True)
                                        'Log error in new errorlog file
                                        CommonMethod.LogEntry(logErrorFile, errMsg, True)
                                        If Not Me.hideGUI Then MessageBox.Show(errMsg)
                                    End If
                                End If
                            Else
                                ' The day is only logged as having no sales. Nothing is queried
                                ' beyond the existing-invoice check.
                                exists = False
                                CommonMethod.LogEntry(logFile, "No Sales for customer on " & receiptDate.ToShortDateString & ". Invoice is not added.", False)
                            End If

                            ' The saved date moves only when this day's flags are all set, no
                            ' earlier day in the call cleared okToLink, and the receipts date
                            ' control is unchecked or hidden. With that control checked and
                            ' visible, a run posts documents without moving the date.
                            If okToLink And linked And paymentsOK And journalPosted And (Not Me.dtReceipts.Checked Or Not Me.dtReceipts.Visible) Then
                                ' The entity in settings is found by name and must match exactly
                                ' once, or nothing is saved.
                                Dim tmpEntities = From x In appSettings.MeadowEntitySettings Where x.EntityName = entity.EntityName

                                If tmpEntities.Count = 1 Then
                                    tmpEntities.Single.ReceiptLastProcessed = receiptDate
                                    ' Settings are written to a file named after the product in
                                    ' the common data folder and then reloaded. Later reads of
                                    ' appSettings then see the saved date.
                                    strXMLAppSettingsFullFileName = System.IO.Path.Combine(My.Settings.CommonDataFolder, My.Application.Info.ProductName & ".XML")

                                    Try
                                        appSettings.Save(strXMLAppSettingsFullFileName)
                                        appSettings = New AppClassHelper.AppSettings(My.Settings.CommonDataFolder)
                                        CommonMethod.LogEntry(logFile, "Last Sales Invoices Processed Date is updated to " & receiptDate.ToShortDateString, False)
                                    Catch ex As Exception
                                        ' A failed save is logged, and shown unless hideGUI is
                                        ' set. The loop goes on to the next day.
                                        CommonMethod.LogEntry(logErrorFile, "Exception while updating Last Process Date: " & ex.Message, True)
                                        If Not Me.hideGUI Then MessageBox.Show("Error saving the updated Settings data", "Settings File Save Error", MessageBoxButtons.OK)
                                        If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                            CommonMethod.LogEntry(logErrorFile, vbTab & "Inner Exception: " & ex.InnerException.Message, True)
                                        End If
                                    End Try
                                End If
                            End If
                        Catch ex As Exception
                            ' Day-level catch. Errors rethrown by the lookups above land here. The
                            ' day is logged and reported, and the loop continues with the next
                            ' date.
                            CommonMethod.LogEntry(logErrorFile, "Exception while processing Invoices on " & receiptDate.ToShortDateString & ": " & ex.Message, True)
                            If Not Me.hideGUI Then MessageBox.Show("Error processing Invoices on " & receiptDate.ToShortDateString & ":" & vbLf & vbLf & ex.Message)
                            If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                CommonMethod.LogEntry(logErrorFile, vbTab & "Inner Exception: " & ex.InnerException.Message, True)
                            End If
                        End Try
                        ' Normal advance. The two Continue Do paths advance the date themselves.
                        receiptDate = receiptDate.AddDays(1)
                    Loop
                    CommonMethod.LogEntry(logFile, Me.entity.EntityName & " Invoice processing completed.", False)

                    ' After the loop, the active realm is forgotten and the label ends on "Not
                    ' connected", so the next call starts from a closed state.
                    Me.lblQBFileStatus.ForeColor = Color.Red
                    Me.lblQBFileStatus.Text = "Closing Connection to " & Path.GetFileName(ActiveQBORealmID)
                    Me.lblQBFileStatus.Refresh()
                    ActiveQBORealmID = ""
                    Me.lblQBFileStatus.ForeColor = Color.Red
                    Me.lblQBFileStatus.Text = "Not connected to QuickBooks"
                    Me.lblQBFileStatus.Refresh()
                End If
            End If

            ' The status line is cleared whether or not the location had a realm or connected.
            Me.lblStatus.Text = ""
            Me.lblStatus.Refresh()
        Catch ex As Exception
            ' Errors outside the day loop, such as a failed preferences read or account list
            ' query, end the run here after logging.
            CommonMethod.LogEntry(logErrorFile, "Exception while processing Sales Receipts: " & ex.Message, True)
            If Not Me.hideGUI Then MessageBox.Show("Error processing Sales Receipts:" & vbLf & vbLf & ex.Message)
            If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                CommonMethod.LogEntry(logErrorFile, vbTab & "Inner Exception: " & ex.InnerException.Message, True)
            End If
        End Try

    End Function

End Class
