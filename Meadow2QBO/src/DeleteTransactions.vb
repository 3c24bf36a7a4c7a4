' Deletes, from a connected QuickBooks Online company, the invoices and their linked payments and
' the "Sales COGS" journal entries that belong to one selected entity within a date or date range.
' LoadSettings fills the entity list and disables the inputs. Choosing an entity awaits ConnectQBO
' and then reads the company preferences, which set the class-tracking flags and the book close
' date. The date handlers keep the start date after the close date and the end date no earlier
' than the start. btnProcess_Click runs the delete methods, which query by customer or document
' number and date, filter the results by class, and delete item by item. The `initializing` flag
' keeps the checkbox and location handlers from acting while LoadSettings sets control values.
Imports Intuit.Ipp.Data
Imports QBOnlineHelper

Public Class DeleteTransactions
    Private selectedMeadowLocation As String
    Private meadowEntityList As List(Of AppClassHelper.MeadowEntity)
    ''' <summary>
    ''' Captured once per LoadSettings call and used as the initial value of both date pickers.
    ''' </summary>
    Dim defaultProcessDate As Date
    ''' <summary>
    ''' True only while LoadSettings assigns control values, so the checkbox, start-date and
    ''' location handlers skip their logic for those programmatic changes.
    ''' </summary>
    Dim initializing As Boolean
    Dim lbEntityLastIndex As Integer
    Dim companyPreferences As Preferences
    ''' <summary>
    ''' Nothing means no closed period is known, so dtStartDelete_ValueChanged accepts any start
    ''' date; set from the company preferences when an entity is selected.
    ''' </summary>
    Dim bookCloseDate As Date?
    ''' <summary>
    ''' At most one of the per-transaction and per-line flags is set, and only together with
    ''' classTrackingEnabled. The invoice filter tests classTrackingPerTxn and treats every other
    ''' tracked case as per-line.
    ''' </summary>
    Dim classTrackingEnabled As Boolean
    Dim classTrackingPerTxn As Boolean
    Dim classTrackingPerLine As Boolean
    Dim classID As String
    Dim departmentTrackingEnabled As Boolean
    Dim departmentLabel As String
    Dim departmentID As String

    ''' <summary>
    ''' Returns the form to its unconnected state; any exception is shown in a message box rather
    ''' than propagated to the caller.
    ''' </summary>
    Friend Sub LoadSettings()

        Try

            defaultProcessDate = Date.Now
            bookCloseDate = Nothing
            lblStatus.Text = ""
            lblQBFileStatus.ForeColor = Color.Red
            lblQBFileStatus.Text = "Not Connected"
            ' The entity list is bound before `initializing` is raised, so selection events that
            ' the binding raises reach cmbSelectLocation_SelectedIndexChanged normally.
            SetupLocationSelection()
            lbEntityLastIndex = -1

            initializing = True
            dtStartDelete.Value = defaultProcessDate
            ' The start date stays disabled until an entity is selected; with the end date
            ' unchecked, a run covers only the single start day.
            dtStartDelete.Enabled = False
            dtEndDelete.Value = defaultProcessDate
            dtEndDelete.Checked = False
            gbTransactions.Enabled = False

            cbSales.Checked = False
            cbCOGS.Checked = False
            btnProcess.Enabled = False

            initializing = False


        Catch ex As Exception

            MessageBox.Show("Error Initializing Delete Transactions Form: " & vbLf & vbLf & ex.Message,
                            "Initialize Error",
                            MessageBoxButtons.OK)

        End Try

    End Sub

    ''' <summary>
    ''' Copies the configured entities into a new list so that inserting the placeholder does not
    ''' change the settings collection, then binds that list to the combo box.
    ''' </summary>
    Private Sub SetupLocationSelection()

        meadowEntityList = New System.Collections.Generic.List(Of AppClassHelper.MeadowEntity)

        Dim newItem As AppClassHelper.MeadowEntity

        If Not appSettings.MeadowEntitySettings Is Nothing Then

            For Each location As AppClassHelper.MeadowEntity In appSettings.MeadowEntitySettings

                meadowEntityList.Add(location)

            Next

        End If

        ' The placeholder has only a name, and index 0 is treated as "no entity" by
        ' cmbSelectLocation_SelectedIndexChanged and ResetLocation.
        newItem = New AppClassHelper.MeadowEntity

        newItem.EntityName = "<Select Entity>"

        meadowEntityList.Insert(0, newItem)
        cmbSelectLocation.DisplayMember = "EntityName"
        cmbSelectLocation.ValueMember = "EntityName"
        cmbSelectLocation.DataSource = meadowEntityList
        cmbSelectLocation.SelectedIndex = 0

        ' The count includes the placeholder, so this branch runs only when the settings supplied
        ' no entities.
        If meadowEntityList.Count = 1 Then

            ' Set the QBO file to be used
            Dim selectedEntity As AppClassHelper.MeadowEntity = DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity)

            Dim qboFileInfo = From x In appSettings.QBOFileInfoList
                              Where x.QBPathOrRealm = selectedEntity.QBRealmID
                              Select x

            ' Exactly one QBO file entry with the matching realm counts as success; zero or
            ' several matches show the error message.
            If qboFileInfo.Count = 1 Then

                lblStatus.Text = ""

            Else

                lblStatus.Text = ""

                MessageBox.Show("Error looking up QBO file informtion." & vbLf & vbLf _
                & "Verify QBO File and Entity settings.",
                "QBO Error",
                MessageBoxButtons.OK)

            End If


        End If

    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Clears the per-entity state and disables the inputs. Setting SelectedIndex to 0 returns the
    ''' combo to the placeholder, so the next real selection starts from a disconnected state.
    ''' </summary>
    Private Sub ResetLocation()

        bookCloseDate = Nothing
        gbTransactions.Enabled = False
        btnProcess.Enabled = False
        dtStartDelete.Enabled = False
        dtEndDelete.Enabled = False
        dtEndDelete.Checked = False
        cbSales.Checked = False
        cbCOGS.Checked = False
        ' With the active realm cleared, ConnectQBO finds it different from the ticket's realm on
        ' the next selection and reconnects.
        ActiveQBORealmID = ""
        cmbSelectLocation.SelectedIndex = 0

    End Sub

    Private Sub NormalCursor()

        Me.UseWaitCursor = False
        Me.Cursor = Cursors.Default
        ' DoEvents lets the cursor change repaint before the synchronous delete calls block the UI
        ' thread.
        Application.DoEvents()


    End Sub

    Private Sub WaitCursor()

        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Handles both checkboxes: Process is enabled when at least one is checked. For example,
    ''' unchecking Sales while COGS stays checked leaves it enabled.
    ''' </summary>
    Private Sub cbSales_CheckedChanged(sender As Object, e As EventArgs) Handles cbSales.CheckedChanged, cbCOGS.CheckedChanged
        If Not initializing Then
            If cbSales.Checked Or cbCOGS.Checked Then
                btnProcess.Enabled = True
            Else
                btnProcess.Enabled = False
            End If
        End If
    End Sub

    Private Sub dtStartDelete_ValueChanged(sender As Object, e As EventArgs) Handles dtStartDelete.ValueChanged
        If Not initializing Then
            'Check to see if we have a proper start date
            If bookCloseDate.HasValue Then
                ' Example: with the books closed on the 31st of a month, picking the 15th moves
                ' the start to the 1st of the next month. The assignment raises this handler
                ' again, but the new value is past the close date, so it does not loop.
                If dtStartDelete.Value.Date <= bookCloseDate Then
                    dtStartDelete.Value = bookCloseDate.Value.AddDays(1)
                    MessageBox.Show("Start Date is in a closed period. Setting the date outside of the closed period date.", "Invalid Start Date", MessageBoxButtons.OK)
                End If
            End If
        End If

        ' This end-date clamp and the enabling below run even while initializing, unlike the
        ' close-date check.
        If dtEndDelete.Checked And dtEndDelete.Value < dtStartDelete.Value Then
            dtEndDelete.Value = dtStartDelete.Value
        End If
        gbTransactions.Enabled = True
    End Sub


    Private Sub dtEndDelete_ValueChanged(sender As Object, e As EventArgs) Handles dtEndDelete.ValueChanged

        ' An unchecked end date is ignored everywhere, so only a checked end date earlier than the
        ' start is pulled forward to match it.
        If dtEndDelete.Checked And dtEndDelete.Value < dtStartDelete.Value Then
            dtEndDelete.Value = dtStartDelete.Value
        End If

    End Sub

    ''' <summary>
    ''' Sales are processed before COGS. Each delete method catches the errors of single deletes, so
    ''' the completion message appears even when individual deletes failed and were reported in their
    ''' own message boxes; a failed query ends the run with the error message instead.
    ''' </summary>
    Private Sub btnProcess_Click(sender As Object, e As EventArgs) Handles btnProcess.Click

        ' Wait cursor started and to return to normal when done
        WaitCursor()

        Try

            If cbSales.Checked Then
                DeletePaymentAndInvoiceTransactions()
            End If

            If cbCOGS.Checked Then
                DeleteJournalEntryTransactions("Sales COGS", "Sales COGS")
            End If
            MessageBox.Show("Processing is completed.", "Delete Transactions", MessageBoxButtons.OK)

        Catch ex As Exception
            MessageBox.Show("Error deleting transactions. " & vbLf & vbLf & ex.Message, "Delete Transactions", MessageBoxButtons.OK)
        Finally
            NormalCursor()
        End Try

        ' Runs after success or failure alike, clearing the selection so each run requires a fresh
        ' entity choice and connection.
        ResetLocation()


    End Sub

    ''' <summary>
    ''' Queries the selected entity's invoices for the date range and filters them by class. It then
    ''' deletes every payment that links to a kept invoice before deleting the invoices themselves.
    ''' Failures of single deletes are reported and skipped; a failed query is rethrown to the
    ''' caller.
    ''' </summary>
    Private Sub DeletePaymentAndInvoiceTransactions()

        Dim tmpInvoiceList As New System.Collections.Generic.List(Of Intuit.Ipp.Data.Invoice)
        Dim tmpPaymentList As New System.Collections.Generic.List(Of Intuit.Ipp.Data.Payment)
        Dim sqlQuery As String

        LogEntry(logFile, "Deleting Invoices and Payments...", False)

        Try

            ' An empty realm means no connection, and the method returns after the opening log
            ' entry without deleting anything.
            If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then

                ' The range form is used only when the end date is checked and later than the
                ' start. An end equal to the start falls to the single-day equality query. For
                ' example, a start on the 1st and an end on the 5th give TxnDate >= the 1st AND <=
                ' the 5th.
                If dtEndDelete.Checked And dtEndDelete.Value > dtStartDelete.Value Then
                    ' Single quotes in the customer reference are backslash-escaped so that they
                    ' cannot end the query's string literal.
                    sqlQuery = "SELECT * FROM Invoice WHERE CustomerRef = '" & Replace(DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity).QBReceiptCustomerItemID, "'", "\'") & "' AND TxnDate >= '" & dtStartDelete.Value.ToString("yyyy-MM-dd") & "' AND TxnDate <= '" & dtEndDelete.Value.ToString("yyyy-MM-dd") & "'"
                Else
                    sqlQuery = "SELECT * FROM Invoice WHERE CustomerRef = '" & Replace(DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity).QBReceiptCustomerItemID, "'", "\'") & "' AND TxnDate = '" & dtStartDelete.Value.ToString("yyyy-MM-dd") & "'"
                End If

                tmpInvoiceList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Invoice)(sqlQuery, _authTicketInfo, "")

                If tmpInvoiceList.Count > 0 Then

                    lblStatus.Text = "Deleting Invoices and Payments..."
                    lblStatus.Refresh()

                    ' In the filter, keepMatch True means the invoice stays in the list and is
                    ' deleted, False means it is dropped and left untouched. With class tracking
                    ' on, an invoice stays only if its header class (per-transaction mode) or any
                    ' sales line class (per-line mode) equals the entity's class.
                    If classTrackingEnabled Then
                        'Cycle through the invoices in the list and remove and matches that do not meet the class requirements
                        For idx As Integer = tmpInvoiceList.Count - 1 To 0 Step -1

                            ' The loop walks from the last index to the first, so RemoveAt never
                            ' shifts an element that has not been examined yet.
                            Dim qboInvoice As Intuit.Ipp.Data.Invoice = tmpInvoiceList(idx)
                            Dim keepMatch As Boolean = False

                            If classTrackingPerTxn Then

                                If Not qboInvoice.ClassRef Is Nothing Then
                                    If qboInvoice.ClassRef.Value = DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity).QBClassID Then
                                        'We wil be keeping this invoice
                                        keepMatch = True
                                    End If
                                End If

                            Else

                                ' Only SalesItemLineDetail lines are inspected; other line types,
                                ' such as subtotal lines, carry no class here and cannot make the
                                ' invoice match.
                                For Each lineItem In qboInvoice.Line
                                    If lineItem.DetailType = LineDetailTypeEnum.SalesItemLineDetail Then
                                        Dim specifiedItemDetail = CType(lineItem.AnyIntuitObject, SalesItemLineDetail)
                                        If Not specifiedItemDetail.ClassRef Is Nothing Then
                                            If specifiedItemDetail.ClassRef.Value = DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity).QBClassID Then
                                                'We wil be keeping this invoice
                                                keepMatch = True
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next

                            End If

                            If Not keepMatch Then
                                'This invoice is being removed because it does not have the selected class
                                tmpInvoiceList.RemoveAt(idx)
                            End If

                        Next

                    Else

                        'Cycle through the invoices in the list and remove and matches that have a class ref on the transaction or any of the lines
                        For idx As Integer = tmpInvoiceList.Count - 1 To 0 Step -1

                            ' Without class tracking, only invoices with no class anywhere are
                            ' kept. Example: a header without a class but one sales line classed
                            ' to anything drops the invoice, and so does any header class.
                            Dim qboInvoice As Intuit.Ipp.Data.Invoice = tmpInvoiceList(idx)
                            Dim keepMatch As Boolean = True

                            If qboInvoice.ClassRef Is Nothing Then
                                For Each lineItem In qboInvoice.Line
                                    If lineItem.DetailType = LineDetailTypeEnum.SalesItemLineDetail Then
                                        Dim specifiedItemDetail = CType(lineItem.AnyIntuitObject, SalesItemLineDetail)
                                        If Not specifiedItemDetail.ClassRef Is Nothing Then
                                            keepMatch = False
                                            Exit For
                                        End If
                                    End If
                                Next

                            Else
                                keepMatch = False

                            End If

                            If Not keepMatch Then
                                tmpInvoiceList.RemoveAt(idx)
                            End If

                        Next

                    End If

                End If

                ' All payment deletions run for every kept invoice before the invoice loop below
                ' begins.
                If tmpInvoiceList.Count > 0 Then

                    For Each invoiceInfo In tmpInvoiceList
                        ' A fresh list is made per invoice so that a failed query cannot leave the
                        ' previous invoice's payments in place.
                        tmpPaymentList = New System.Collections.Generic.List(Of Intuit.Ipp.Data.Payment)
                        Try
                            If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then

                                ' Payments are found by the same customer and the invoice's own
                                ' transaction date, then matched to the invoice through their
                                ' linked transactions.
                                sqlQuery = "SELECT * FROM Payment WHERE CustomerRef = '" & Replace(DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity).QBReceiptCustomerItemID, "'", "\'") & "' AND TxnDate = '" & invoiceInfo.TxnDate.ToString("yyyy-MM-dd") & "'"
                                tmpPaymentList = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.Payment)(sqlQuery, _authTicketInfo, "")

                                If tmpPaymentList.Count > 0 Then
                                    For Each paymentInfo In tmpPaymentList

                                        For Each lineItem In paymentInfo.Line

                                            ' A payment qualifies when any of its payment lines
                                            ' links to this invoice's Id; the whole payment is
                                            ' then deleted, not just that line.
                                            If lineItem.DetailType = LineDetailTypeEnum.PaymentLineDetail Then
                                                For Each linkedTxn In lineItem.LinkedTxn
                                                    If linkedTxn.TxnId = invoiceInfo.Id Then
                                                        Try

                                                            If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                                                ' The amount and type are read before Delete,
                                                                ' because paymentInfo is replaced by the call's
                                                                ' return value.
                                                                Dim amt As Decimal = lineItem.Amount
                                                                Dim paymentType As String = paymentInfo.PaymentType.ToString

                                                                paymentInfo = _qBOnlineHelper.Delete(_authTicketInfo, paymentInfo)

                                                                Dim logMessage As String = paymentType & " payment for " & amt.ToString("C2") & " deleted from Invoice'" & invoiceInfo.DocNumber & "' from " & invoiceInfo.TxnDate.ToShortDateString & "."
                                                                LogEntry(logFile, logMessage, False)
                                                            End If

                                                        Catch ex As Exception
                                                            ' Each failed payment delete is logged, shown and
                                                            ' written to the error log, and the remaining linked
                                                            ' transactions are still processed.
                                                            Dim msg As String = "Exception error deleting payment from Invoice '" & invoiceInfo.DocNumber & "', See logs for more information."
                                                            LogEntry(logFile, msg, False)

                                                            msg = "Exception error deleting payment from Invoice '" & invoiceInfo.DocNumber & "'" & vbLf & vbLf & ex.Message
                                                            If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                                                msg += vbLf & vbLf & "Inner Exception: " & ex.InnerException.Message
                                                            End If
                                                            MessageBox.Show(msg, "Exception Error", MessageBoxButtons.OK)
                                                            LogEntry(logFile, msg, False)
                                                            LogEntry(logErrorFile, msg, True)
                                                        End Try
                                                    End If
                                                Next linkedTxn
                                            End If
                                        Next lineItem

                                    Next
                                Else
                                    Dim logMessage As String = "There are no linked payments to delete for Invoice " & invoiceInfo.DocNumber & " on " & invoiceInfo.TxnDate.ToShortDateString
                                    LogEntry(logFile, logMessage, False)
                                End If

                            End If

                        Catch ex As Exception
                            ' Catches failures of the per-invoice payment query, so one invoice's
                            ' problem does not stop payment processing for the others.
                            Dim msg As String = "Exception error deleting payment for Invoice '" & invoiceInfo.DocNumber & "', See logs for more information."
                            LogEntry(logFile, msg, False)

                            msg = "Exception error deleting payment for Invoice '" & invoiceInfo.DocNumber & "'" & vbLf & vbLf & ex.Message
                            If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                msg += vbLf & vbLf & "Inner Exception: " & ex.InnerException.Message
                            End If
                            MessageBox.Show(msg, "Exception Error", MessageBoxButtons.OK)
                            LogEntry(logFile, msg, False)
                            LogEntry(logErrorFile, msg, True)
                        End Try

                    Next

                    For Each invoiceInfo In tmpInvoiceList

                        Try

                            If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                ' The document number, date and total are copied before Delete
                                ' replaces invoiceInfo, so the log message uses the values from
                                ' before the delete.
                                Dim invoiceDocNum As String = invoiceInfo.DocNumber
                                Dim invoiceDateUsed As Date = invoiceInfo.TxnDate
                                Dim amt As Decimal = invoiceInfo.TotalAmt

                                invoiceInfo = _qBOnlineHelper.Delete(_authTicketInfo, invoiceInfo)

                                Dim logMessage As String = "Invoice '" & invoiceDocNum & "' for " & amt.ToString("C2") & " from " & invoiceDateUsed.ToShortDateString & " is deleted."
                                LogEntry(logFile, logMessage, False)
                            End If

                        Catch ex As Exception
                            ' A failed invoice delete is reported and the loop moves on to the
                            ' next invoice.
                            Dim msg As String = "Exception error deleting Invoice, See logs for more information."
                            LogEntry(logFile, msg, False)

                            msg = "Exception error deleting Invoice" & vbLf & vbLf & ex.Message
                            If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                msg += vbLf & vbLf & "Inner Exception: " & ex.InnerException.Message
                            End If
                            MessageBox.Show(msg, "Exception Error", MessageBoxButtons.OK)
                            LogEntry(logFile, msg, False)
                            LogEntry(logErrorFile, msg, True)
                        End Try

                    Next
                Else
                    ' Reached when the query returned no invoices or the class filter removed all
                    ' of them; the message follows the same range-or-single-day rule as the query.
                    Dim logMessage As String = "There are no invoices to delete for "
                    If dtEndDelete.Checked And dtEndDelete.Value > dtStartDelete.Value Then
                        logMessage = logMessage & "dates " & dtStartDelete.Value.ToShortDateString & " - " & dtEndDelete.Value.ToShortDateString
                    Else
                        logMessage = logMessage & dtStartDelete.Value.ToShortDateString
                    End If
                    LogEntry(logFile, logMessage, False)
                End If

            End If

        Catch ex As Exception
            ' A failed query is reported by btnProcess_Click instead of the completion message.
            Throw
        End Try


        ' Cleared only when the method completes normally; a rethrown query failure skips these
        ' lines.
        lblStatus.Text = ""
        lblStatus.Refresh()

    End Sub

    ''' <summary>
    ''' docRef is matched against the journal entry's DocNumber, while txnType appears only in log
    ''' and error messages. The query, filter and delete steps follow the invoice method, but
    ''' without any payment step.
    ''' </summary>
    Private Sub DeleteJournalEntryTransactions(docRef As String, txnType As String)

        Dim tmpJournalEntryTxns As New System.Collections.Generic.List(Of Intuit.Ipp.Data.JournalEntry)
        Dim sqlQuery As String

        LogEntry(logFile, "Deleting Sales COGS journal entries...", False)

        Try

            ' With no realm the method returns after its opening log entry, and the caller still
            ' shows the completion message.
            If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then

                'Get the Sales COGS Journal Entry transactions for the date range
                If dtEndDelete.Checked And dtEndDelete.Value > dtStartDelete.Value Then
                    ' Same range rule as the invoice query: the range form is used only when a
                    ' checked end date is later than the start.
                    sqlQuery = "SELECT * FROM JournalEntry WHERE DocNumber = '" & Replace(docRef, "'", "\'") & "' AND TxnDate >= '" & dtStartDelete.Value.ToString("yyyy-MM-dd") & "' AND TxnDate <= '" & dtEndDelete.Value.ToString("yyyy-MM-dd") & "'"
                Else
                    sqlQuery = "SELECT * FROM JournalEntry WHERE DocNumber = '" & Replace(docRef, "'", "\'") & "' AND TxnDate = '" & dtStartDelete.Value.ToString("yyyy-MM-dd") & "'"
                End If

                tmpJournalEntryTxns = _qBOnlineHelper.GetList(Of Intuit.Ipp.Data.JournalEntry)(sqlQuery, _authTicketInfo, "")

                If tmpJournalEntryTxns.Count > 0 Then

                    lblStatus.Text = "Deleting " & docRef & " journal entries..."
                    lblStatus.Refresh()

                    If classTrackingEnabled Then

                        'Cycle through the Sales COGS journal entries in the list and remove and matches that do not meet the class requirements
                        For idx As Integer = tmpJournalEntryTxns.Count - 1 To 0 Step -1
                            ' Journal entries have no header class here, so with tracking on an
                            ' entry is kept when any of its journal lines is classed to the
                            ' entity's class.
                            Dim qboSalesCOGS As Intuit.Ipp.Data.JournalEntry = tmpJournalEntryTxns(idx)
                            Dim keepMatch As Boolean = False

                            For Each lineItem In qboSalesCOGS.Line
                                If lineItem.DetailType = LineDetailTypeEnum.JournalEntryLineDetail Then
                                    Dim specifiedItemDetail = CType(lineItem.AnyIntuitObject, JournalEntryLineDetail)
                                    If Not specifiedItemDetail.ClassRef Is Nothing Then
                                        If specifiedItemDetail.ClassRef.Value = DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity).QBClassID Then
                                            'We wil be keeping this journal entry
                                            keepMatch = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next


                            If Not keepMatch Then
                                'This journal entry is being removed because the required line was not found
                                tmpJournalEntryTxns.RemoveAt(idx)
                            End If

                        Next

                    Else

                        'No Class Tranking Specified
                        For idx As Integer = tmpJournalEntryTxns.Count - 1 To 0 Step -1
                            ' Without class tracking, an entry is kept when any journal line has
                            ' no class or has the entity's class. Example: an entry whose lines
                            ' are classed to another class only is dropped, while adding one
                            ' unclassed line keeps it.
                            Dim qboSalesCOGS As Intuit.Ipp.Data.JournalEntry = tmpJournalEntryTxns(idx)
                            Dim keepMatch As Boolean = False

                            For Each lineItem In qboSalesCOGS.Line

                                If lineItem.DetailType = LineDetailTypeEnum.JournalEntryLineDetail Then
                                    Dim specifiedItemDetail = CType(lineItem.AnyIntuitObject, JournalEntryLineDetail)
                                    If specifiedItemDetail.ClassRef Is Nothing OrElse specifiedItemDetail.ClassRef.Value = DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity).QBClassID Then

                                        keepMatch = True
                                        Exit For

                                    End If
                                End If


                            Next

                            If Not keepMatch Then
                                tmpJournalEntryTxns.RemoveAt(idx)
                            End If

                        Next

                    End If

                End If

                ' Each kept entry is deleted separately, so one failure does not stop the rest.
                If tmpJournalEntryTxns.Count > 0 Then

                    For Each txnInfo In tmpJournalEntryTxns

                        Try

                            If Not String.IsNullOrEmpty(_authTicketInfo.realmId) Then
                                Dim txnDocNum As String = txnInfo.DocNumber
                                Dim txnID As String = txnInfo.Id
                                Dim txnDateUsed As Date = txnInfo.TxnDate

                                txnInfo = _qBOnlineHelper.Delete(_authTicketInfo, txnInfo)
                                ' Id and date were captured before Delete replaced txnInfo, so the
                                ' log message reflects the entry as it was found.
                                Dim logMessage As String = txnType & " Journal Entry Ref Number '" & txnDocNum & "', ID '" & txnID & "' with Journal Date " & txnDateUsed.ToShortDateString & " is deleted."
                                LogEntry(logFile, logMessage, False)
                            End If

                        Catch ex As Exception
                            Dim msg As String = "Exception error deleting the " & txnType & " Journal Entry, See logs for more information."
                            LogEntry(logFile, msg, False)

                            msg = "Exception error deleting the " & txnType & " Journal Entry" & vbLf & vbLf & ex.Message
                            If Not ex.InnerException Is Nothing AndAlso Not String.IsNullOrEmpty(ex.InnerException.Message) Then
                                msg += vbLf & vbLf & "Inner Exception: " & ex.InnerException.Message
                            End If
                            MessageBox.Show(msg, "Exception Error", MessageBoxButtons.OK)
                            LogEntry(logFile, msg, False)
                            LogEntry(logErrorFile, msg, True)
                        End Try

                    Next
                Else
                    ' Covers both an empty query result and a filter that removed every entry.
                    Dim logMessage As String = "There are no Sales COGS journal entries to delete for "
                    If dtEndDelete.Checked And dtEndDelete.Value > dtStartDelete.Value Then
                        logMessage = logMessage & "dates " & dtStartDelete.Value.ToShortDateString & " - " & dtEndDelete.Value.ToShortDateString
                    Else
                        logMessage = logMessage & dtStartDelete.Value.ToShortDateString
                    End If
                    LogEntry(logFile, logMessage, False)

                End If

            End If

        Catch ex As Exception
            ' Rethrows to btnProcess_Click, which shows the error instead of the completion
            ' message.
            Throw
        End Try

        lblStatus.Text = ""
        lblStatus.Refresh()

    End Sub


    ''' <summary>
    ''' Async event handler: the Await returns control to the message loop while connecting, and the
    ''' rest runs on the UI thread once the connection task finishes.
    ''' </summary>
    Private Async Sub cmbSelectLocation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSelectLocation.SelectedIndexChanged

        If Not initializing Then

            ' Check to see if no QB file is selected and if there is other than the <Select FIle> in the list.

            If cmbSelectLocation.SelectedIndex <= 0 And cmbSelectLocation.Items.Count > 1 Then

                ' No QBO choosen, so just RESET
                ResetLocation()
                Exit Sub

            End If

            selectedMeadowLocation = cmbSelectLocation.Text

            ' The inputs are enabled before the connection is made, so they are available even if
            ' the connection fails.
            dtStartDelete.Enabled = True
            dtEndDelete.Enabled = True

            gbTransactions.Enabled = True


            ' A task list with one entry, awaited together through Task.WhenAll.
            Dim listOfTasks As New List(Of Task)

            'Make sure we are connected to the selected Meadow file
            listOfTasks.Add(ConnectQBO(DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity)))

            'Wait to next step until all tasks are complete
            Await Task.WhenAll(listOfTasks)

            'Get the Company Preferences
            companyPreferences = _qBOnlineHelper.GetQBOCompanyPreferences(_authTicketInfo)

            ' A missing preferences object is logged only; class tracking then stays off and no
            ' close date applies.
            If companyPreferences Is Nothing Then
                Dim logMessage As String = "QB Company Preferences not found. period Closing Date cannot be determined."
                LogEntry(logFile, logMessage, False)
            End If

            ' Reset before reading preferences so that flags and the close date from a previously
            ' selected entity cannot carry over.
            bookCloseDate = Nothing
            'Get the invoice and payment preferences for the selected Meadow Location
            classTrackingEnabled = False
            classTrackingPerTxn = False
            classTrackingPerLine = False
            classID = ""
            departmentTrackingEnabled = False
            departmentLabel = ""
            departmentID = ""

            If Not companyPreferences Is Nothing AndAlso Not companyPreferences.AccountingInfoPrefs Is Nothing Then
                Try

                    ' Class tracking is considered only when the entity has a class ID; otherwise
                    ' both filters run in their untracked mode.
                    If Not String.IsNullOrEmpty(cmbSelectLocation.SelectedItem.QBClassID) Then
                        'Verify the class tracking specification in the company Preferences
                        'Note: Only one can be true so the if stops on the first true                
                        If companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxnSpecified And companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxn Then
                            classTrackingEnabled = True
                            classTrackingPerTxn = True
                            classID = cmbSelectLocation.SelectedItem.QBClassID

                        ElseIf companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxnLineSpecified And companyPreferences.AccountingInfoPrefs.ClassTrackingPerTxnLine Then
                            classTrackingEnabled = True
                            classTrackingPerLine = True
                            classID = cmbSelectLocation.SelectedItem.QBClassID

                        End If
                    End If


                    ' Time is stripped so the close-date comparison in dtStartDelete_ValueChanged
                    ' works on whole days.
                    If companyPreferences.AccountingInfoPrefs.BookCloseDateSpecified Then
                        bookCloseDate = companyPreferences.AccountingInfoPrefs.BookCloseDate.Date
                    End If

                Catch ex As Exception

                    MessageBox.Show("There was an error accessing QuickBooks Online Company Preferences" & vbLf & vbLf & ex.Message,
                                       "Company Preferences",
                                       MessageBoxButtons.OK)
                End Try

            End If

        End If

    End Sub

    ''' <summary>
    ''' Reuses the current connection when its realm is still active, and otherwise builds a new
    ''' helper and ticket from the stored file entry. QBORealmID, as it stands after the attempt,
    ''' decides the status label and the new active realm.
    ''' </summary>
    Private Async Function ConnectQBO(entity As AppClassHelper.MeadowEntity) As Task

        ' Switching to an entity in another realm clears the active realm, which forces the
        ' reconnect below. Example: with realm A active and entity B selected, the active realm
        ' becomes empty, no longer equals the ticket's realm A, and a new connection is made.
        If Not String.Equals(entity.QBRealmID, ActiveQBORealmID) AndAlso Not String.IsNullOrEmpty(ActiveQBORealmID) Then
            lblQBFileStatus.ForeColor = Color.Red
            lblQBFileStatus.Text = "Closing Connection"
            lblQBFileStatus.Refresh()
            ActiveQBORealmID = ""
        End If

        ' Skipped when a ticket exists and its realm is still the active one, such as when the
        ' same entity is chosen again.
        If _authTicketInfo Is Nothing OrElse ActiveQBORealmID <> _authTicketInfo.realmId Then

            lblQBFileStatus.ForeColor = Color.Red
            lblQBFileStatus.Text = "Connecting to " & DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity).EntityName
            lblQBFileStatus.Refresh()

            _authTicketInfo = New QBOnlineHelper.QBOnlineHelper.AuthTicketInfo
            _qBOnlineHelper = New QBOnlineHelper.QBOnlineHelper(qboConnection.ClientID, qboConnection.ClientSecret, qboConnection.RedirectURL, qboEnvironment, qboConnection.QueryBaseURL, "", "")

            Dim realmID As String = DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity).QBRealmID
            Dim qboFileInfoList As List(Of AppClassHelper.QBFileInfo) = appSettings.QBOFileInfoList

            Dim qboFileInfo = From x In qboFileInfoList
                              Where x.QBPathOrRealm = realmID
                              Select x

            ' Credentials are copied only when exactly one stored file matches the realm;
            ' otherwise QBORealmID is cleared and the status reads not connected.
            If qboFileInfo.Count = 1 Then
                _authTicketInfo.realmId = qboFileInfo.Single.QBPathOrRealm
                _authTicketInfo.refreshToken = qboFileInfo.Single.RefreshToken
                _authTicketInfo.authTicket = qboFileInfo.Single.AuthTicket

                Await ConnectToQBO(qboFileInfoList, qboFileInfo)
            Else
                QBORealmID = ""
            End If

            If String.IsNullOrEmpty(QBORealmID) Then
                lblQBFileStatus.ForeColor = Color.Red
                lblQBFileStatus.Text = "Not connected"
                lblQBFileStatus.Refresh()
            Else
                ' The active realm is recorded so that later selections of this entity skip
                ' reconnecting.
                ActiveQBORealmID = QBORealmID

                Dim activeFileInfo = From x In appSettings.QBOFileInfoList
                                     Where x.QBPathOrRealm = ActiveQBORealmID
                                     Select x

                Dim companyName As String = ""
                ' The company name is shown only for a single matching file entry; otherwise the
                ' label turns green with an empty name.
                If activeFileInfo.Count = 1 Then
                    companyName = activeFileInfo.Single.QBCompanyname
                End If

                lblQBFileStatus.ForeColor = Color.Green
                lblQBFileStatus.Text = companyName
                lblQBFileStatus.Refresh()
            End If

        End If

    End Function


End Class
