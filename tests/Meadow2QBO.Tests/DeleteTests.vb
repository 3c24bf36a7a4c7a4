Imports Intuit.Ipp.Data
Imports Meadow2QBO

''' <summary>
''' File › Delete Transactions and Disconnect QBO behind the licence check, against the QuickBooks
''' Online stand-in.
''' </summary>
<Collection("UI")>
Public Class DeleteTests

    ''' <summary>
    ''' Class tracking is on, so the delete can tell the entity's transactions from another class's,
    ''' and the test can keep one invoice and one COGS entry that differ from the deleted ones only
    ''' by class.
    ''' </summary>
    Private ReadOnly shop As New Shop(classTracking:=True)
    ''' <summary>
    ''' Every transaction is dated two days back, and the form's start date is set to the same day,
    ''' so that one day's range catches them all.
    ''' </summary>
    Private ReadOnly day As Date = Date.Today.AddDays(-2)

    Private Function Ref(id As String) As ReferenceType
        Return New ReferenceType With {.Value = id}
    End Function

    ''' <summary>
    ''' Posts one $50 Flower invoice and a $50 cash payment linked to it by TxnId. The link lets a
    ''' payment be traced back to the invoice it pays, and the invoice is returned for its Id.
    ''' </summary>
    Private Function AddInvoice(customerId As String, classId As String) As Invoice
        Dim invoice = shop.Qbo.Add(New Invoice With {.CustomerRef = Ref(customerId), .ClassRef = Ref(classId), .TxnDate = day,
            .Line = {New Line With {.Amount = 50D, .DetailType = LineDetailTypeEnum.SalesItemLineDetail, .AnyIntuitObject = New SalesItemLineDetail With {.ItemRef = Ref(shop.Ids("Flower"))}}}})
        shop.Qbo.Add(New Payment With {.CustomerRef = Ref(customerId), .TxnDate = day, .TotalAmt = 50D, .PaymentRefNum = "Meadow Cash",
            .PaymentMethodRef = Ref(shop.Ids("Cash")), .Line = {New Line With {.Amount = 50D, .LinkedTxn = {New LinkedTxn With {.TxnId = invoice.Id, .TxnType = "Invoice"}}}}})
        Return invoice
    End Function

    ''' <summary>
    ''' Adds a Sales COGS journal entry whose single $20 debit line carries the given class. That
    ''' class is the only thing that tells one such entry from another in the delete test.
    ''' </summary>
    Private Sub AddCogs(classId As String)
        shop.Qbo.Add(New JournalEntry With {.DocNumber = "Sales COGS", .TxnDate = day, .Line = {New Line With {.Amount = 20D, .DetailType = LineDetailTypeEnum.JournalEntryLineDetail,
            .AnyIntuitObject = New JournalEntryLineDetail With {.PostingType = PostingTypeEnum.Debit, .AccountRef = Ref(shop.Ids("Cost of Goods Sold")), .ClassRef = Ref(classId)}}}})
    End Sub

    ''' <summary>Opens Delete Transactions from Main's File menu and lets work drive the open form.</summary>
    Private Function OpenDeleteTransactions(work As Action(Of DeleteTransactions)) As Dialogs
        Dim main = shop.ShowMain()
        ' The callback answers every message box with OK. For the Delete Transactions form itself,
        ' it picks the second location, waits for the company name, runs work and then exits.
        Dim dialogs As New Dialogs(Function(dialog, text)
                                       Dim form = TryCast(dialog, DeleteTransactions)
                                       If form Is Nothing Then Return DialogResult.OK
                                       form.cmbSelectLocation.SelectedIndex = 1
                                       ' Waiting for the company name to show means the QuickBooks
                                       ' connection for that location has loaded before work
                                       ' touches any control.
                                       PumpUntil(Function() form.lblQBFileStatus.Text = "Green Leaf LLC")
                                       work(form)
                                       form.btnExit.PerformClick()
                                       Return DialogResult.None
                                   End Function)
        main.menuFileDeleteTransactions.PerformClick()
        main.Close()
        ' The tests still read Messages from the returned object after it is disposed.
        dialogs.Dispose()
        Return dialogs
    End Function

    <Fact>
    Public Sub Delete_RemovesTheEntitysInvoicesPaymentsAndCogsOfTheDay()
        ' Of the three invoices, only the first matches both the entity's customer and its class.
        ' The other two differ by class and by customer and must survive, as must the COGS entry
        ' of the other class.
        Dim otherClass = shop.Qbo.Add(New [Class] With {.FullyQualifiedName = "Store 2", .Active = True}).Id
        Dim otherCustomer = shop.Qbo.Add(New Customer With {.FullyQualifiedName = "Wholesale", .Active = True}).Id
        AddInvoice(shop.Ids("Customer"), shop.Ids("Class"))
        Dim keptInvoices = {AddInvoice(shop.Ids("Customer"), otherClass).Id, AddInvoice(otherCustomer, shop.Ids("Class")).Id}
        AddCogs(shop.Ids("Class"))
        AddCogs(otherClass)

        Dim dialogs = OpenDeleteTransactions(Sub(form)
                                                 form.dtStartDelete.Value = day
                                                 form.cbSales.Checked = True
                                                 form.cbCOGS.Checked = True
                                                 form.btnProcess.PerformClick()
                                             End Sub)

        Assert.Equal("Processing is completed.", dialogs.Messages.Single())
        ' The ids are compared as a sequence, so the kept invoices come back in the order they
        ' were added.
        Assert.Equal(keptInvoices, shop.Qbo.Query(Of Invoice)("SELECT * FROM Invoice").Select(Function(i) i.Id))
        ' Each remaining payment links to a kept invoice, which shows that the deleted invoice's
        ' payment went with it.
        Assert.Equal(keptInvoices, shop.Qbo.Query(Of Payment)("SELECT * FROM Payment").Select(Function(p) p.Line(0).LinkedTxn(0).TxnId))
        Assert.Equal({otherClass}, shop.Qbo.Query(Of JournalEntry)("SELECT * FROM JournalEntry").Select(Function(j) CType(j.Line(0).AnyIntuitObject, JournalEntryLineDetail).ClassRef.Value))
        ' The log shows amounts with the culture's currency sign. Replacing the generic "¤" sign
        ' lets the check also hold under the invariant culture.
        Assert.Contains("Cash payment for $50.00 deleted from Invoice", shop.Program.Log().Replace("¤", "$"))
    End Sub

    <Fact>
    Public Sub StartDateInTheClosedPeriodIsMoved_AndADayWithoutInvoicesIsLogged()
        ' movedTo is read back straight after a date inside the closed period is set. It captures
        ' where the form moved that date before the real day is entered.
        Dim movedTo As Date
        Dim dialogs = OpenDeleteTransactions(Sub(form)
                                                 form.dtStartDelete.Value = #2020-06-01#
                                                 movedTo = form.dtStartDelete.Value.Date
                                                 form.dtStartDelete.Value = day
                                                 form.cbSales.Checked = True
                                                 form.btnProcess.PerformClick()
                                             End Sub)

        Assert.Equal(#2021-01-01#, movedTo)
        Assert.Equal("Start Date is in a closed period. Setting the date outside of the closed period date.", dialogs.Messages(0))
        ' Only Sales is ticked and no invoice exists on that day, so the run logs that there is
        ' nothing to delete.
        Assert.Contains("There are no invoices to delete for", shop.Program.Log())
    End Sub

    <Fact>
    Public Sub DisconnectQBO_ClearsTheTokensSoTheNextConnectionSignsIn()
        Dim main = shop.ShowMain()

        main.btnDisconnectQBO.PerformClick()
        main.Close()

        ' A new AppSettings rereads the saved file, so the check sees what Disconnect wrote and
        ' not an in-memory copy.
        Dim file = New AppClassHelper.AppSettings(appFolder).QBOFileInfoList.Single()
        ' If(..., "") folds Nothing into "", so a cleared token passes whether it was blanked or
        ' removed.
        Assert.Equal({"", ""}, {If(file.AuthTicket, ""), If(file.RefreshToken, "")})

        ' An empty order list still makes Process Receipts open a QuickBooks connection, and after
        ' the disconnect that connection has to sign in afresh.
        shop.Meadow.Write("orders", New Object() {})
        shop.Click("btnProcessReceipts", "Invoice processing is completed")

        file = New AppClassHelper.AppSettings(appFolder).QBOFileInfoList.Single()
        Assert.False(String.IsNullOrEmpty(file.AuthTicket))
        ' A refresh token that differs from "refresh" shows the tokens were issued anew rather
        ' than reused.
        Assert.NotEqual("refresh", file.RefreshToken)
    End Sub

End Class
