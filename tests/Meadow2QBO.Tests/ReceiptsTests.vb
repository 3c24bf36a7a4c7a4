Imports Intuit.Ipp.Data
Imports Meadow2QBO

''' <summary>
''' Process Receipts and Process Selected behind the licence check, against the QuickBooks Online and
''' Meadow stand-ins.
''' </summary>
<Collection("UI")>
Public Class ReceiptsTests

    ''' <summary>
    ''' This is the default shop, without class tracking.
    ''' </summary>
    Private ReadOnly shop As New Shop
    ''' <summary>
    ''' The two days are the day before yesterday and yesterday, so both are already past.
    ''' </summary>
    Private ReadOnly day1 As Date = Date.Today.AddDays(-2)
    Private ReadOnly day2 As Date = Date.Today.AddDays(-1)

    ''' <summary>Noon on a business day, in UTC.</summary>
    Private Shared Function Noon(day As Date) As Date
        ' 19:00 UTC is noon in Arizona, which is UTC−7 all year, so each order lands well inside
        ' its business day.
        Return day.AddHours(19)
    End Function

    Private Sub WriteTwoDays()
        ' Day 1 has adult Flower at 100, less 10 discount plus 8.50 tax, paid 98.50 in cash, and
        ' medical Edible at 50 plus 4.25 tax, paid 54.25 by debit. Day 2 has Flower at 60 plus
        ' 5.10 tax, paid 65.10 by debit.
        shop.Meadow.Write("orders", {
            Shop.Order(1, Noon(day1), lines:={Shop.Line("Flower", 100D, 10D, 40D)}, payments:={Shop.Payment("Cash", 98.5D)}, taxes:={Shop.SalesTax(8.5D)}),
            Shop.Order(2, Noon(day1), isMedical:=True, lines:={Shop.Line("Edible", 50D, 0D, 20D)}, payments:={Shop.Payment("Debit", 54.25D)}, taxes:={Shop.SalesTax(4.25D)}),
            Shop.Order(3, Noon(day2), lines:={Shop.Line("Flower", 60D, 0D, 25D)}, payments:={Shop.Payment("Debit", 65.1D)}, taxes:={Shop.SalesTax(5.1D)})})
        ' The day-2 return gives back $30 of Flower costing $12, with $2.55 tax, and refunds
        ' $32.55 in cash. So only day 2 gets a credit memo.
        shop.Meadow.Write("order-returns", {Shop.OrderReturn(7, Noon(day2), "Cash", 32.55D, "Flower", 30D, 12D, Shop.SalesTax(2.55D))})
    End Sub

    ''' <summary>Sets Main to process day1 alone.</summary>
    Private Sub PickDay1(main As MainBehindLicence)
        ' Ticking the single-date box and the receipts picker together limits the run to day1.
        main.cbSingleDate.Checked = True
        main.dtReceipts.Value = day1
        main.dtReceipts.Checked = True
    End Sub

    Private Function Invoices() As List(Of Invoice)
        Return shop.Qbo.Query(Of Invoice)("SELECT * FROM Invoice")
    End Function

    <Fact>
    Public Sub ProcessReceipts_PostsEachDayAndMovesTheSavedDate()
        WriteTwoDays()

        Dim dialogs = shop.Click("btnProcessReceipts", "Invoice processing is completed")

        Assert.Equal("Invoice processing is completed", dialogs.Messages.Last())
        Dim posted = Invoices().OrderBy(Function(i) i.TxnDate).ToList()
        Assert.Equal({day1, day2}, posted.Select(Function(i) i.TxnDate))
        ' Day 1's invoice totals 98.50 + 54.25 = 152.75, holding adult and medical sales with
        ' their taxes in one invoice.
        Assert.Equal(152.75D, posted(0).TotalAmt)
        Dim payments = shop.Qbo.Query(Of Payment)("SELECT * FROM Payment")
        ' There is one payment per payment type per day. Each has PaymentRefNum "Meadow " plus the
        ' type, and that type's total for the day.
        Assert.Equal({"1:Meadow Cash:98.5", "1:Meadow Debit:54.25", "2:Meadow Debit:65.1"},
                     payments.Select(Function(p) If(p.TxnDate = day1, "1", "2") & ":" & p.PaymentRefNum & ":" & p.TotalAmt).OrderBy(Function(s) s))
        ' Each payment is linked to its own day's invoice.
        Assert.Equal(posted(1).Id, payments.Single(Function(p) p.TxnDate = day2).Line(0).LinkedTxn(0).TxnId)
        Dim memo = shop.Qbo.Query(Of CreditMemo)("SELECT * FROM CreditMemo").Single()
        Assert.Equal(day2, memo.TxnDate)
        ' The credit memo carries the 32.55 refund and an equal negative line.
        Assert.Equal({32.55D, -32.55D}, memo.Line.Select(Function(l) l.Amount))
        Dim cogs = shop.Qbo.Query(Of JournalEntry)("SELECT * FROM JournalEntry WHERE DocNumber = 'Sales COGS'").OrderBy(Function(j) j.TxnDate).ToList()
        Assert.Equal({day1, day2}, cogs.Select(Function(j) j.TxnDate))
        ' After a full run, the saved last-processed date is the last day posted.
        Assert.Equal(day2, shop.SavedEntity().ReceiptLastProcessed)
    End Sub

    <Fact>
    Public Sub ProcessSelected_PostsTheTickedReceipts()
        WriteTwoDays()

        ' With the receipts row ticked, Process Selected posts both days and moves the saved date,
        ' just as Process Receipts does.
        shop.Click("btnProcessSelected", "Processing is completed", Sub(main) main.cbProcessReceipts.Checked = True)

        Assert.Equal(2, Invoices().Count)
        Assert.Equal(day2, shop.SavedEntity().ReceiptLastProcessed)
    End Sub

    <Fact>
    Public Sub CutoffOnTheLastProcessedDate_FetchesAndPostsNothing()
        WriteTwoDays()

        Dim dialogs = shop.Click("btnProcessReceipts", "Invoice processing is completed",
                            Sub(main)
                                main.cbCutoffDate.Checked = True
                                ' A cutoff equal to the last processed date leaves no day to
                                ' process.
                                main.dtCutoffDate.Value = shop.Entity.ReceiptLastProcessed
                            End Sub)

        ' The run ends with this message, posts nothing and leaves the saved date as it was.
        Assert.Equal("Cutoff Date is on or before the last processed Date (" & shop.Entity.ReceiptLastProcessed.ToShortDateString & ")", dialogs.Messages(0))
        Assert.Empty(Invoices())
        Assert.Equal(shop.Entity.ReceiptLastProcessed, shop.SavedEntity().ReceiptLastProcessed)
    End Sub

    <Fact>
    Public Sub UnmappedPaymentType_IsReportedAndNothingIsPosted()
        WriteTwoDays()
        ' The orders are rewritten so that one pays with Gift Card, a type with no QuickBooks
        ' mapping.
        shop.Meadow.Write("orders", {Shop.Order(1, Noon(day1), lines:={Shop.Line("Flower", 10D)}, payments:={Shop.Payment("Gift Card", 10D)})})

        Dim dialogs = shop.Click("btnProcessReceipts", "Invoice processing is completed with errors.")

        Assert.Contains("- Meadow Payment Type 'Gift Card' is not mapped", dialogs.MessageContaining("validation error(s)"))
        ' One unmapped type stops the whole run: there is no invoice and no credit memo on either
        ' day.
        Assert.Empty(Invoices())
        Assert.Empty(shop.Qbo.Query(Of CreditMemo)("SELECT * FROM CreditMemo"))
    End Sub

    <Fact>
    Public Sub SecondRunOfADay_AddsNoSecondInvoice()
        WriteTwoDays()
        ' The first run posts day1's invoice. The second run finds it and logs that no new invoice
        ' is added.
        shop.Click("btnProcessReceipts", "Invoice processing is completed", AddressOf PickDay1)

        shop.Click("btnProcessReceipts", "Invoice processing is completed", AddressOf PickDay1)

        Assert.Equal({day1}, Invoices().Select(Function(i) i.TxnDate))
        Assert.Contains("already exists for " & day1.ToShortDateString & ". New Invoice is not added.", shop.Program.Log())
        ' Single-date runs leave the saved last-processed date where it was.
        Assert.Equal(shop.Entity.ReceiptLastProcessed, shop.SavedEntity().ReceiptLastProcessed)
    End Sub

    <Fact>
    Public Sub ReturnsOnlyDayWithAdultMedicalBreakout_CreditsCogsBackToInventory()
        ' Breaking out by Item needs an adult-use variant of the Flower item in the company.
        shop.Qbo.Add(New Item With {.FullyQualifiedName = "Flower Adult Use", .Type = ItemTypeEnum.NonInventory, .Active = True})
        shop.Entity.BreakoutAdultMedical = True
        shop.Entity.GroupAdultMedicalBy = "Item"
        ' With day1 marked done, the run covers day2 alone, which has only the return.
        shop.Entity.ReceiptLastProcessed = day1
        shop.SaveSettings()
        shop.Meadow.Write("order-returns", {Shop.OrderReturn(7, Noon(day2), "Cash", 32.55D, "Flower", 30D, 12D, Shop.SalesTax(2.55D))})

        shop.Click("btnProcessReceipts", "Invoice processing is completed")

        Dim lines = shop.Qbo.Query(Of JournalEntry)("SELECT * FROM JournalEntry WHERE DocNumber = 'Sales COGS'").Single().Line _
            .Select(Function(l) CType(l.AnyIntuitObject, JournalEntryLineDetail)).ToList()
        ' With only a returned cost of 12 on the day, the entry reverses the usual direction:
        ' inventory is debited and cost of goods sold is credited.
        Assert.Equal({"Debit " & shop.Ids("Inventory Asset"), "Credit " & shop.Ids("Cost of Goods Sold")},
                     lines.Select(Function(l) l.PostingType.ToString & " " & l.AccountRef.Value))
    End Sub

    <Fact>
    Public Sub InvoiceAddRefused_EachDayEndsBeforeItsPaymentsAndTheDateStays()
        WriteTwoDays()
        ' With this customer reference, the company refuses the invoice on both days.
        shop.Entity.QBReceiptCustomerItemID = "999"
        shop.SaveSettings()

        Dim dialogs = shop.Click("btnProcessReceipts", "Invoice processing is completed")

        ' Each day reports its invoice failure and stops there. So no payment is attempted, and
        ' the saved date does not move.
        Assert.Equal(2, dialogs.Messages.Where(Function(m) m.Contains("while adding the Invoice")).Count())
        Assert.Null(dialogs.MessageContaining("payment type"))
        Assert.Empty(shop.Qbo.Query(Of Payment)("SELECT * FROM Payment"))
        Assert.Equal(shop.Entity.ReceiptLastProcessed, shop.SavedEntity().ReceiptLastProcessed)
    End Sub

    <Fact>
    Public Sub CreditMemoAddRefused_DayEndsThereAndTheDateStaysBeforeIt()
        WriteTwoDays()
        ' The Cash offset reference is changed so that day 2's credit memo is refused. Day 1 has
        ' no return and posts fully.
        shop.Entity.PaymentItemXref.Single(Function(p) p.MeadowValue = "Cash").QBCMPaymentOffsetListID = "999"
        shop.SaveSettings()

        Dim dialogs = shop.Click("btnProcessReceipts", "Invoice processing is completed")

        Assert.NotNull(dialogs.MessageContaining("Credit Memo"))
        ' Day 2 stops at the credit memo, before its COGS entry. So only day 1's journal entry
        ' exists, and the saved date stays on day 1.
        Assert.Equal({day1}, shop.Qbo.Query(Of JournalEntry)("SELECT * FROM JournalEntry").Select(Function(j) j.TxnDate))
        Assert.Equal(day1, shop.SavedEntity().ReceiptLastProcessed)
    End Sub

    <Fact>
    Public Sub ReturnsFetchFails_NothingIsPostedAndTheRunEndsWithErrors()
        WriteTwoDays()
        ' refundTotal "n/a" is not a number, so fetching the returns fails.
        shop.Meadow.Write("order-returns", {New With {.id = 7, .createdAt = Noon(day2).ToString("yyyy-MM-dd'T'HH:mm:ss'Z'"), .refundTotal = "n/a"}})

        Dim dialogs = shop.Click("btnProcessReceipts", "Invoice processing is completed with errors.")

        ' The failure is reported as a validation error. Nothing is posted for either day, so the
        ' saved date stays.
        Assert.NotNull(dialogs.MessageContaining("validation error(s)"))
        Assert.Empty(Invoices())
        Assert.Equal(shop.Entity.ReceiptLastProcessed, shop.SavedEntity().ReceiptLastProcessed)
    End Sub

    <Fact>
    Public Sub SecondRunWithClassTracking_DocumentsWithoutClassOrReferenceAddNoDuplicates()
        ' Class tracking is on, and day1 already holds an invoice, a payment and a COGS entry.
        ' None of them carries a class, and the payment has no reference number.
        Dim classShop As New Shop(classTracking:=True)
        ' Order 1's 108.50, made up of 100 plus 8.50 tax, is split into 60 cash and 48.50 debit.
        classShop.Meadow.Write("orders", {
            Shop.Order(1, Noon(day1), lines:={Shop.Line("Flower", 100D, 0D, 40D)}, payments:={Shop.Payment("Cash", 60D), Shop.Payment("Debit", 48.5D)}, taxes:={Shop.SalesTax(8.5D)})})
        Dim customer As New ReferenceType With {.Value = classShop.Ids("Customer")}
        classShop.Qbo.Add(New Invoice With {.CustomerRef = customer, .TxnDate = day1})
        classShop.Qbo.Add(New Payment With {.CustomerRef = customer, .TxnDate = day1, .TotalAmt = 5D})
        classShop.Qbo.Add(New JournalEntry With {.DocNumber = "Sales COGS", .TxnDate = day1, .Line = {New Line With {.Amount = 5D,
            .DetailType = LineDetailTypeEnum.JournalEntryLineDetail, .AnyIntuitObject = New JournalEntryLineDetail With {.PostingType = PostingTypeEnum.Debit}}}})

        classShop.Click("btnProcessReceipts", "Invoice processing is completed", AddressOf PickDay1)
        classShop.Click("btnProcessReceipts", "Invoice processing is completed", AddressOf PickDay1)

        ' Two runs add one invoice and one COGS entry beside the pre-existing ones, plus one
        ' payment per type. So the documents without class or reference neither block the first
        ' posting nor let the second run duplicate it.
        Assert.Equal(2, classShop.Qbo.Query(Of Invoice)("SELECT * FROM Invoice").Count)
        Assert.Equal({"Meadow Cash", "Meadow Debit"}, classShop.Qbo.Query(Of Payment)("SELECT * FROM Payment").Where(Function(p) p.PaymentRefNum IsNot Nothing).Select(Function(p) p.PaymentRefNum).OrderBy(Function(r) r))
        Assert.Equal(2, classShop.Qbo.Query(Of JournalEntry)("SELECT * FROM JournalEntry").Count)
    End Sub

End Class
